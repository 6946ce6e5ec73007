/*
 * Emulates a desktop inside a WPF grid. Windows (BrowserForm) sit on a canvas in the top row, and
 * a 25-pixel taskbar row below holds one toggle button per window. AddWindow places each window
 * and records its button in a dictionary, which removal, resizing, title and taskbar updates use
 * later. ActiveWindow keeps the z-order and the checked button in step, and a flag stops its own
 * button changes from being handled as clicks. Preview mouse handlers activate the clicked window
 * and act on its title-bar buttons. When the taskbar empties and a startup page exists, a Restart
 * button relaunches forms by reflection; the remaining types wrap WPF drag data and convert text
 * to image lists.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using ActiproSoftware.Windows.Controls.Docking.Primitives;
using Point = System.Windows.Point;
using Visibility = System.Windows.Visibility;

namespace Elmerio.TD.Runtime.Wpf.Emulation {

  internal class BrowserDesktop : Grid {
    Canvas canvas = new Canvas();
    TaskBar taskbar = new TaskBar();
    /// <summary>
    /// Pointer position relative to the desktop, taken at the last mouse press inside a window.
    /// </summary>
    System.Windows.Point lastPoint;
    /// <summary>
    /// Maps each added window to its taskbar button. Minimized windows stay in it and only
    /// RemoveWindow drops them, so its keys are also the set of windows re-fitted on every resize.
    /// </summary>
    IDictionary<BrowserForm,TaskBarButton> buttons = new Dictionary<BrowserForm,TaskBarButton>();
    /// <summary>
    /// True only while the ActiveWindow setter changes IsChecked, so ButtonChanged ignores the
    /// Checked and Unchecked events those writes raise.
    /// </summary>
    private bool settingActive;
    private BrowserForm activeWindow;
    /// <summary>
    /// Cascade offset for the next auto-placed window, used for both x and y; it grows by 38 per
    /// window and falls back to 0 when a window would overflow the canvas.
    /// </summary>
    private int nextPosition;
    /// <summary>
    /// Has no window, so its content is null until it is set to "Restart"; it is shown only while
    /// the taskbar has no window buttons.
    /// </summary>
    private TaskBarButton restartButton;

    internal BrowserDesktop () {
      RowDefinition row1= new RowDefinition();
      RowDefinition row2 = new RowDefinition();
      ColumnDefinition col1 = new ColumnDefinition();

      // The single star row takes all height left over from the fixed 25-pixel taskbar row; with
      // only one star row and one column the star weights have no visible effect.
      row1.Height = new GridLength(100, GridUnitType.Star);
      row2.Height = new GridLength(25, GridUnitType.Pixel);
      col1.Width = new GridLength(400, GridUnitType.Star);

      VerticalAlignment = VerticalAlignment.Stretch;
      HorizontalAlignment = HorizontalAlignment.Stretch;
      RowDefinitions.Add(row1);
      RowDefinitions.Add(row2);
      ColumnDefinitions.Add(col1);
      Grid.SetRow(canvas, 0);
      Grid.SetColumn(canvas, 0);
      Grid.SetRow(taskbar, 1);
      Grid.SetColumn(taskbar, 0);
      taskbar.Orientation = System.Windows.Controls.Orientation.Vertical;
      Children.Add(canvas);
      Children.Add(taskbar);
      // Resizing the desktop re-fits every registered window, so maximized windows keep filling
      // the canvas.
      SizeChanged += DoSizeChanged;
      restartButton = new TaskBarButton(null);
      restartButton.Content = "Restart";
      restartButton.Click += RestartApplication;
    }

    internal static void AddFormType (Form form) {
    }

    internal void AddWindow (BrowserForm window) {
      TaskBarButton button = new TaskBarButton (window);
      int left = this.nextPosition;
      Form form = window.Form;

      // Taking the restart button out first means it never sits beside real window buttons once
      // forms are launched again.
      taskbar.Children.Remove(restartButton);
      canvas.Children.Add (window);
      taskbar.Children.Add (button);
      button.Checked += ButtonChanged;
      button.Unchecked += ButtonChanged;
      this.buttons [window] = button;
      button.Visibility = window.ShowInTaskbar ? Visibility.Visible : Visibility.Collapsed;
      // Tool bar windows get a button but skip activation, positioning and sizing here.
      if (!window.IsToolBar) {
        if (form.WindowState != FormWindowState.Minimized) {
          this.ActiveWindow = window;
        }
        // Placement order: manual start uses the form's own coordinates; a form owned by a
        // BrowserForm-hosted form is offset from its owner's canvas position; anything else
        // cascades.
        if (form.StartPosition == StartPosition.Manual) {
          Canvas.SetTop (window,form.Top);
          Canvas.SetLeft (window,form.Left);
        } else if (form.Owner != null && form.Owner.containingForm != null && form.Owner.containingForm.FormType == ParentFormType.BrowserForm) {
          Canvas.SetTop (window,Canvas.GetTop (form.Owner.containingForm as BrowserForm) + form.Top);
          Canvas.SetLeft (window,Canvas.GetLeft (form.Owner.containingForm as BrowserForm) + form.Left);
        } else {
          // Example: with nextPosition 76, a 400x300 window on an 800x350 canvas gives 76+300 >
          // 350, so the window goes to (0,0) and nextPosition becomes 38.
          if (left + window.Width > canvas.ActualWidth || left + window.Height > canvas.ActualHeight) {
            left = 0;
          }
          this.nextPosition = left + 38;
          Canvas.SetLeft (window,left);
          Canvas.SetTop (window,left);
        }
        // Records the normal bounds before AdjustWindowSize, which reads them back for the Normal
        // state and replaces the size for Maximized.
        window.RealRestoreBounds = new Rect (Canvas.GetLeft (window),Canvas.GetTop (window),window.Width,window.Height);
        this.AdjustWindowSize (window);
      }
    }

    /// <summary>
    /// Minimized windows are collapsed but stay on the canvas; Maximized fills the canvas from the
    /// origin; Normal returns to RealRestoreBounds with the top clamped at 0 so the title bar stays
    /// reachable.
    /// </summary>
    internal void AdjustWindowSize (BrowserForm window) {
      if (window.WindowState == WindowState.Minimized) {
        window.Visibility = Visibility.Collapsed;
        return;
      }
      else {
        window.Visibility = Visibility.Visible;
        if (window.WindowState == WindowState.Maximized) {
          Canvas.SetTop (window,0);
          Canvas.SetLeft (window,0);
          window.Width = canvas.ActualWidth;
          window.Height = canvas.ActualHeight;
        } else if (window.WindowState == WindowState.Normal) {
          Canvas.SetTop (window,Math.Max(0,window.RealRestoreBounds.Top));
          Canvas.SetLeft (window,window.RealRestoreBounds.Left);
          window.Width = window.RealRestoreBounds.Width;
          window.Height = window.RealRestoreBounds.Height;
        }
      }
    }

    /// <summary>
    /// Unlike a Minimized state, this takes the window off the canvas while its button stays; the
    /// last remaining canvas child, by child order rather than z-index, becomes active.
    /// </summary>
    private void MinimizeWindow (BrowserForm window) {
      canvas.Children.Remove (window);
      int count = canvas.Children.Count;
      if (count == 0) {
        this.ActiveWindow = null;
      } else
        this.ActiveWindow = canvas.Children [count - 1] as BrowserForm;
    }

    /// <summary>
    /// A window that was never added makes the dictionary lookup throw KeyNotFoundException.
    /// </summary>
    internal void RemoveWindow (BrowserForm window) {
      TaskBarButton button = buttons [window];

      canvas.Children.Remove (window);
      taskbar.Children.Remove(button);
      if (taskbar.Children.Count == 0 && Form.StartupPage != null) {
        restartButton.IsChecked = true;
        taskbar.Children.Add (restartButton);
      }
      int count = canvas.Children.Count;
      if (count == 0) {
        this.ActiveWindow = null;
      } else {
        this.ActiveWindow = canvas.Children [count - 1] as BrowserForm;
      }
      // The dictionary entry is dropped last so the ActiveWindow setter above can still find and
      // uncheck the removed window's button.
      this.buttons.Remove(window);
    }

    /// <summary>
    /// Scans every type in the startup page's assembly. For each Form subclass with a static
    /// non-public _myrefs field, it calls Clear on that field's value when its type has such a
    /// method. It also remembers the first static non-public LaunchAutoForms found on any type, and
    /// invokes it only after all clears have run.
    /// </summary>
    private void RestartApplication (Object sender, RoutedEventArgs e) {
      Assembly assembly = Form.StartupPage.GetType().Assembly;
      MethodInfo initialize = null;
      FieldInfo refs;
      MethodInfo clear;
      Object obj;
      
      foreach (Type type in assembly.GetTypes()) {
        if (typeof(Form).IsAssignableFrom (type)) {
          refs = type.GetField("_myrefs",BindingFlags.Static|BindingFlags.NonPublic);
          if (refs != null) {
            clear = refs.FieldType.GetMethod("Clear");
            if (clear != null) {
              obj = refs.GetValue(null);
              if (obj != null) {
                clear.Invoke(obj,new Object[] {});
              }
            }
          }
        }
        if (initialize == null) {
          initialize = type.GetMethod("LaunchAutoForms",BindingFlags.Static|BindingFlags.NonPublic);
        }
      }
      if (initialize != null) {
       initialize.Invoke (null,new Object[] {}); 
      }
    }

    /// <summary>
    /// Handles both ways a window can be hidden: collapsed windows are re-fitted, then forced
    /// visible even if their state is still Minimized, and windows taken off the canvas are added
    /// back.
    /// </summary>
    private void RestoreWindow (BrowserForm window) {
      if (window.Visibility == Visibility.Collapsed) {
        this.AdjustWindowSize (window);
        window.Visibility = Visibility.Visible;
      }
      if (!canvas.Children.Contains (window)) {
        canvas.Children.Add (window);
      }
    }

    /// <summary>
    /// Stacks a window, then its toolbar, then recursively each owned form hosted in a BrowserForm.
    /// Example: window 0 and toolbar 1, then every owned form starts at 2, so sibling owned forms
    /// share 2 and their toolbars 3. Every window stacked is added to windowsSeen.
    /// </summary>
    private void SetZIndex (BrowserForm window,int zIndex,HashSet<BrowserForm> windowsSeen) {
      int thisIndex = zIndex;

      Panel.SetZIndex (window,thisIndex++);
      windowsSeen.Add (window);
      if (window.ToolBarWindow != null) {
        Panel.SetZIndex (window.ToolBarWindow,thisIndex++);
        windowsSeen.Add (window.ToolBarWindow);
      }
      if (window.Form != null) {
        foreach (Form owned in window.Form.OwnedForms) {
          if (owned.containingForm != null && owned.containingForm.FormType == ParentFormType.BrowserForm) {
            this.SetZIndex (owned.containingForm as BrowserForm,thisIndex,windowsSeen);
          }
        }
      }
    }

    /// <summary>
    /// A new value is stacked from 0 upward with its owned chain, every other canvas window drops
    /// to -1, and the checked button moves to it. Assigning the current value does nothing.
    /// </summary>
    internal BrowserForm ActiveWindow {
      get { return this.activeWindow; }
      set {
        if (value != this.activeWindow) {
          settingActive = true;
          if (this.activeWindow != null && this.buttons.ContainsKey (this.activeWindow)) {
            this.buttons [this.activeWindow].IsChecked = false;
          }
          if (value != null) {
            HashSet<BrowserForm> windowsSeen = new HashSet<BrowserForm>();

            this.SetZIndex (value,0,windowsSeen);
            // Every canvas child is cast to BrowserForm here, so any other child type would throw.
            foreach (BrowserForm window in canvas.Children) {
              if (!windowsSeen.Contains (window)) {
                Panel.SetZIndex (window,-1);
              }
            }
            this.activeWindow = value;
            // The new active window must have been registered through AddWindow, or this lookup
            // throws.
            this.buttons [this.activeWindow].IsChecked = true;
          }
          settingActive = false;
        }
      }
    }

    /// <summary>
    /// Runs for both Checked and Unchecked. Toggling the button of the active window while it is on
    /// the canvas hides it and activates the last remaining child; toggling any other button
    /// restores that window and activates it.
    /// </summary>
    private void ButtonChanged (Object sender,RoutedEventArgs arg) {
      if (!settingActive) {
        TaskBarButton button = sender as TaskBarButton;
        BrowserForm window = button.Window;

        if (window == this.ActiveWindow && canvas.Children.Contains (window)) {
          canvas.Children.Remove (window);
          if (canvas.Children.Count == 0) {
            this.ActiveWindow = null;
          } else
            this.ActiveWindow = canvas.Children [canvas.Children.Count - 1] as BrowserForm;
        } else {
          this.RestoreWindow (window);
          this.ActiveWindow = window;
        }
      }
    }

    void DoSizeChanged (Object sender,SizeChangedEventArgs e) {
      foreach (BrowserForm window in this.buttons.Keys) {
        this.AdjustWindowSize (window);
      }
    }

    /// <summary>
    /// Using the preview pass means a press anywhere inside a window activates it before its own
    /// controls handle it; a press in a toolbar window activates its owner instead.
    /// </summary>
    protected override void OnPreviewMouseDown (MouseButtonEventArgs arg) {
      base.OnPreviewMouseDown(arg);
      BrowserForm window = Form.GetAncestorOfType (arg.OriginalSource,typeof(BrowserForm),false) as BrowserForm;

      if (window != null) {
        Point pointInWindow = arg.GetPosition(window);
        TitleBarButton titleBarButton = Form.GetAncestorOfType(arg.OriginalSource,typeof(TitleBarButton),false) as TitleBarButton;
        this.ActiveWindow = window is ToolBarInternalWindow ? window.Owner : window;
        this.lastPoint = arg.GetPosition(this);
      }
    }

    /// <summary>
    /// Only title-bar buttons whose templated parent is this window count, so a title-bar button
    /// belonging to a different window's template is not acted on here.
    /// </summary>
    protected override void OnPreviewMouseUp (MouseButtonEventArgs arg) {
      BrowserForm window = Form.GetAncestorOfType (arg.OriginalSource,typeof(BrowserForm),false) as BrowserForm;
      TitleBarButton titleBarButton = Form.GetAncestorOfType(arg.OriginalSource,typeof(TitleBarButton),false) as TitleBarButton;

      base.OnPreviewMouseUp(arg);
      if (window != null && titleBarButton != null && titleBarButton.TemplatedParent == window) {
        string buttonName = titleBarButton.Name;

        if (buttonName.Equals ("closeButton")) {
          Form form = window.Form;
          if (form != null) {
            // A true result from HandleWindowClosing cancels the close: the window stays and the
            // event is still marked handled.
            if (form.HandleWindowClosing()) {
              arg.Handled = true;
              return;
            }
            form.HandleWindowClosed();
          }
          this.RemoveWindow (window);
          arg.Handled = true;
        } else if (buttonName.Equals ("minimizeButton")) {
          this.MinimizeWindow (window);
          arg.Handled = true;
        } else if (buttonName.Equals ("restoreButton")) {
          window.WindowState = WindowState.Normal;
        } else if (buttonName.Equals ("maximizeButton")) {
          // Width comes from the whole desktop but height from the canvas, since only the taskbar
          // row takes space from the height.
          window.WindowState = WindowState.Maximized;
          window.Top = 0;
          window.Left = 0;
          window.Width = this.ActualWidth;
          window.Height = canvas.ActualHeight;
        }
      }
    }

    /// <summary>
    /// Windows without a registered button are ignored here, unlike RemoveWindow.
    /// </summary>
    internal void SetShowInTaskBar (BrowserForm window) {
      TaskBarButton button;

      if (this.buttons.TryGetValue(window, out button)) {
        button.Visibility = window.ShowInTaskbar ? Visibility.Visible : Visibility.Collapsed;
      }
    }

    internal void UpdateTitle (BrowserForm window) {
      TaskBarButton button;

      if (this.buttons.TryGetValue(window, out button)) {
        button.UpdateContent();
      }
    }
  }



  public class TaskBar : WrapPanel {
  }

  public class TaskBarButton : ToggleButton {
    private BrowserForm window;

    /// <summary>
    /// The fixed 20-pixel height fits inside the 25-pixel taskbar row.
    /// </summary>
    public TaskBarButton (BrowserForm window) {
      this.window = window;
      this.UpdateContent();
      this.Width = 100;
      this.Height = 20;
    }

    /// <summary>
    /// Builds an icon-and-title panel only when both are set; otherwise the title text alone is
    /// used. UpdateTitle calls this again to rebuild the content.
    /// </summary>
    internal void UpdateContent () {
      if (this.window == null) {
        Content = null;
      } else if (window.Icon != null && window.Title != null) {
        StackPanel panel = new StackPanel();
        Image img = new Image();
        TextBlock label = new TextBlock();

        img.Source = window.Icon;
        img.Width = 20;
        img.Height = 20;
        label.Text = window.Title;
        panel.Orientation = Orientation.Horizontal;
        panel.Children.Add (img);
        panel.Children.Add (label);
        Content = panel;
      } else {
        Content = window.Title;
      }
    }

    internal BrowserForm Window {
      get {
        return window;
      }
    }
  
  }

  /// <summary>
  /// Carries the index of the clicked column.
  /// </summary>
  public class ColumnClickEventArgs : EventArgs {
      public ColumnClickEventArgs(Int32 column) {
          Column = column;
      }

      public int Column { get; set; }
  }

  /// <summary>
  /// Wraps the WPF drag-continue arguments; setting Action writes through to them so the drag
  /// operation sees the change.
  /// </summary>
  [ComVisible(true)]
  public class QueryContinueDragEventArgs : System.EventArgs {
    System.Windows.QueryContinueDragEventArgs args;

    internal QueryContinueDragEventArgs (System.Windows.QueryContinueDragEventArgs args) {
      this.args = args;
    }

    public System.Windows.DragAction Action {
      get { return args.Action; }
      set { args.Action = value; }
    }


    public bool EscapePressed {
      get { return args.EscapePressed; }
    }

    public int KeyState {
      get {
        return 0;
      }
    }
  }

  /// <summary>
  /// Converts only from strings. Each semicolon-separated segment is loaded through Utils.LoadImage
  /// into an ObservableCollection, so "a.png;b.png" gives two items.
  /// </summary>
  public class ObservableIconListConverter : System.ComponentModel.TypeConverter {

    public ObservableIconListConverter() : base() { }

    public override bool CanConvertFrom(System.ComponentModel.ITypeDescriptorContext context, Type sourceType) {
        return sourceType == typeof(string);
    }

    public override bool CanConvertTo(System.ComponentModel.ITypeDescriptorContext context, Type destinationType) {
        return false;
    }

    public override object ConvertFrom(System.ComponentModel.ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value) {
        string[] strings = (value as string).Split(';');
        System.Collections.ObjectModel.ObservableCollection<object> objects = new System.Collections.ObjectModel.ObservableCollection<object>();

        foreach (string s in strings) {
            objects.Add(Utils.LoadImage(s));
        }

        return objects;
    }

    public override object ConvertTo(System.ComponentModel.ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType) {
        return null;
    }
  }

  /// <summary>
  /// Wraps WPF drag arguments and packs the pressed buttons and keys into bit flags. Example: left
  /// button plus Ctrl gives 1 | 8 = 9.
  /// </summary>
  [ComVisible(true)]
  public class DragEventArgs : System.EventArgs {
    const int LEFT = 1;
    const int RIGHT = 2;
    const int SHIFT = 4;
    const int CTRL = 8;
    const int MIDDLE = 16;
    const int ALT = 32;
    System.Windows.DragEventArgs args;
    int keyState;

    internal DragEventArgs (IInputElement control,System.Windows.DragEventArgs args) {
      // X and Y hold the drag position relative to the given control, truncated to whole numbers.
      Point point = args.GetPosition(control);

      this.args = args;
      this.X = (int)point.X;
      this.Y = (int)point.Y;
      this.keyState = 0;
      if ((args.KeyStates & DragDropKeyStates.LeftMouseButton) != 0) {
        this.keyState |= LEFT;
      }
      if ((args.KeyStates & DragDropKeyStates.RightMouseButton) != 0) {
        this.keyState |= RIGHT;
      }
      if ((args.KeyStates & DragDropKeyStates.ShiftKey) != 0) {
        this.keyState |= SHIFT;
      }
      if ((args.KeyStates & DragDropKeyStates.ControlKey) != 0) {
        this.keyState |= CTRL;
      }
      if ((args.KeyStates & DragDropKeyStates.AltKey) != 0) {
        this.keyState |= ALT;
      }
    }

    public DragDropEffects AllowedEffect {
      get { return args.AllowedEffects; }
    }

    public IDataObject Data {
      get { return args.Data; }
    }

    /// <summary>
    /// Setting Effect writes through to the wrapped WPF arguments.
    /// </summary>
    public DragDropEffects Effect {
      get { return args.Effects; }
      set { args.Effects = value; }
    }

    public int KeyState {
      get { return this.keyState; }
    }

    public int X {
      get;
      set;
    }

    public int Y {
      get;
      set;
    }
  }

}
