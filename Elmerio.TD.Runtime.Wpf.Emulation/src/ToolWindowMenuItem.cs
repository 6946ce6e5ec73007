/*
 * A checkable menu item bound to a Form. Checking it shows the form and unchecking hides it, each
 * after the base handler runs. The header is the form's Title, or its Name when Title is null or
 * empty.
 */
using System.Windows;
using System.Windows.Controls;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
  /// <summary>
  /// A menu item linked to a tool window
  /// </summary>
  internal class ToolWindowMenuItem : MenuItem
  {
    internal ToolWindowMenuItem(Form form)
    {
      Form = form;
      Header = string.IsNullOrEmpty(form.Title) ? form.Name : form.Title;
      IsCheckable = true;
    }

    protected override void OnChecked(RoutedEventArgs e)
    {
      base.OnChecked(e);
      Form.ShowInternal();
    }

    protected override void OnUnchecked(RoutedEventArgs e)
    {
      base.OnUnchecked(e);
      Form.HideInternal();
    }

    internal Form Form { get; private set; }
  }
}
