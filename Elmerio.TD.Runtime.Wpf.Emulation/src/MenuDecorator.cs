/*
 * Combines a form's menu with a strip of MDI window buttons loaded from XAML in one DockPanel. The
 * strip is added first and the menu last, so the menu fills the remaining space. The strip starts
 * hidden and is visible only while the host's windows are maximized, as checked on each
 * WindowStateChanged.
 */
using System.Windows;
using System.Windows.Controls;
using ActiproSoftware.Windows.Controls.Docking;
using System.Windows.Controls.Primitives;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
  /// <summary>
  /// Decorator for form menu panels
  /// </summary>
  internal class MenuDecorator : DockPanel
  {
    private StackPanel buttons;
    private StandardMdiHost host;

    internal MenuDecorator(StandardMdiHost host, FrameworkElement control)
    {
      buttons = Application.LoadXaml("MdiButtonsXaml.xaml") as StackPanel;
      this.host = host;

      this.host.WindowStateChanged += WindowStateChanged;
      AreButtonsVisible = false;

      Children.Add(buttons);
      if (control != null)
      {
        Height = control.Height;
        LastChildFill = true;
        // LastChildFill applies to this last child, so the menu takes whatever width the button
        // strip leaves.
        Children.Add(control);
        if (control is Control) (control as Control).BorderThickness = new Thickness(0);
      }

      // Every child of the loaded strip must be a ButtonBase, or the foreach cast throws.
      foreach (ButtonBase item in buttons.Children)
      {
        // Commands go to the host. Buttons named Minimize, Restore or Close get the matching
        // window command, and any other name keeps no command.
        item.CommandTarget = host;

        switch (item.Name)
        {
          case "Minimize":
            item.Command = WindowCommands.Minimize;
            break;
          case "Restore":
            item.Command = WindowCommands.Restore;
            break;
          case "Close":
            item.Command = WindowCommands.Close;
            break;
        }
      }
    }

    internal bool AreButtonsVisible
    {
      get { return buttons.Visibility == Visibility.Visible; }
      set { buttons.Visibility = value ? Visibility.Visible : Visibility.Collapsed; }
    }

    private void WindowStateChanged(object sender, DockingWindowEventArgs e)
    {
      AreButtonsVisible = host.AreWindowsMaximized;
    }
  }
}
