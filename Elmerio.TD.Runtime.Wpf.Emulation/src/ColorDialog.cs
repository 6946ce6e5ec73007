/*
 * Shows a modal color picker window that hosts a ColorDialogControl in a horizontal StackPanel.
 * The window can widen to show a CustomColorsControl beside the picker. The Color property reads
 * and writes the hosted control directly, so the picker is the only place the chosen value lives.
 * Cancelled starts true. ShowDialog reads it after Form.ShowDialog returns and turns the close
 * into OK or Cancel.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Drawing;
using System.Windows.Automation.Peers;
using System.Windows.Automation.Provider;
using System.Collections.Generic;
using System.Windows.Threading;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
  public class ColorDialog : Window
  {
    private ColorDialogControl control;
    private CustomColorsControl custom;
    private StackPanel stack;

    public ColorDialog()
    {
      control = new ColorDialogControl(this);
      // The custom colors panel is bound to the picker here but stays out of the layout until
      // ShowCustom is set to true.
      custom = new CustomColorsControl(control);
      stack = new StackPanel();
      Content = stack;
      stack.Children.Add(control);

      // The window and the panel are sized from the picker. The window is 30 units taller than the
      // control's own height.
      Width = control.Width;
      Height = control.Height + 30;

      stack.Width= control.Width;;
      stack.Height = control.Height + 30;
      stack.Orientation = Orientation.Horizontal;
      this.Cancelled = true;
      ResizeMode = System.Windows.ResizeMode.NoResize;
      Title = "Color";
      // FindResource throws if the key cannot be resolved. The `as` cast leaves Background null if
      // the resource is not a Brush.
      Background = FindResource("DialogBackgroundBrush") as System.Windows.Media.Brush;
    }

    #region Properties

    /// <summary>
    /// These flags, like ShowHelp below, are only stored; nothing in this class reads them.
    /// </summary>
    public bool AllowScriptChange { get; set; }
    public bool AllowSimulations { get; set; }
    public bool AllowVectorFonts { get; set; }
    public bool AllowVerticalFonts { get; set; }
    public bool AllowFullOpen { get; set; }
    public bool FullOpen { get; set; }
    public bool AnyColor { get; set; }
    /// <summary>
    /// The property is write-only, and each call shifts Width by custom.Width without checking the
    /// current state. True and false must alternate: for example, true then false returns the
    /// window to control.Width.
    /// </summary>
    internal bool ShowCustom 
    { 
      set 
      {
        if (value)
        {
          stack.Children.Add(custom);
          Width += custom.Width;
          stack.Width += custom.Width; 
        }
        else
        {
          stack.Children.Remove(custom);
          Width -= custom.Width;
          stack.Width -= custom.Width;
        }
      }
    }

    public bool ShowHelp { get; set; }

    /// <summary>
    /// Has no storage of its own; both accessors pass through to the hosted picker control.
    /// </summary>
    public System.Drawing.Color Color
    {
      get
      {
        return control.Color;
      }
      set
      {
        control.Color = value;
      }
    }

    internal bool Cancelled { get; set; }

    /// <summary>
    /// A null owner falls back to the active window. The result depends only on Cancelled, which
    /// stays set unless OK or a double-click closed the dialog, so the close button reports Cancel.
    /// </summary>
    public DialogResult ShowDialog(Window window)
    {
      if (window == null)
        window = Form.ActiveWindow;
      Form.ShowDialog(this, window);
      if (Cancelled == false)
        return Emulation.DialogResult.OK;
      else  
        return Emulation.DialogResult.Cancel;
    }

    #endregion
  }
}
