using System;
using System.Windows;
using System.Windows.Media;
using System.Windows.Controls;
using Telerik.Windows;
using Telerik.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using Elmerio.TD.Common;
using System.Collections.Generic;
using System.Linq;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
  /// <summary>
  /// Ribbon control. This will be cosmetically connected to the WinForm's server window.
  /// However, if is really aggregated in server window's menu collection. There are few
  /// unique attributes as:
  /// 1) it takes more vertical space
  /// 2) it may be resized (on the UI) to be expanded or collapsed.
  /// 3) expanded ribbon may overlate on top of the application window
  /// 4) The ribbon should appear above the workspace border, yet the border space reserved
  /// is within the same window as the workspace.
  /// 
  /// Still, if we choose to display ribbon in the docked screen area, main menu bar may 
  /// disappear. So maybe we should display ribbon in the docked screen area if the 
  /// text of the menu buttons are not visible.
  /// </summary>
  public class Ribbon : Grid, IMenuItem, IThemeable
  {
    public enum ExpandStateType
    {
      Expanded,
      Collapsed
    }

    // Decorator for the MDI-buttons
    private MenuDecorator decorator;
    private const int DECORATOR_WIDTH = 50;
    private const int DECORATOR_HEIGHT = 21;

    // Constant thats used.
    internal const int RIBBON_HEIGHT = 110;

    // Expand state
    protected ExpandStateType expandState;

    public Ribbon() : base()
    {
    }
    /// <summary>
    /// Convert a Form and a Menu Object into Ribbon object.
    /// 
    /// Sorry, it is not a copy. 
    /// </summary>
    /// <param name="form"></param>
    /// <param name="menuBar"></param>
    public Ribbon(Form form, System.Windows.Controls.Menu menuBar) : base()
    {
      // Hide the application button
      ribbonBar.ApplicationButtonVisibility = Visibility.Collapsed;

      // Hide the title bar
      ribbonBar.TitleBarVisibility = Visibility.Collapsed;

      // Initialize the ribbonBar objects
      // Allow user to double-click at the ribbon button to hide ribbon
      ribbonBar.PreviewMouseDoubleClick += new MouseButtonEventHandler(ribbonBar_PreviewMouseDoubleClick);
      ribbonBar.MinimizedPopupOpenStateChanged += new EventHandler<RadRoutedEventArgs>(ribbonBar_MinimizedPopupOpenStateChanged);
      ribbonBar.IsMinimizable = true;

      // The ribbon goes in first so that the decorator added after it draws on top at the upper
      // right.
      this.Children.Add(ribbonBar);

      // Create MDI Decorator
      if (form.IsMdiContainer && form.ControlBox)
      {
        decorator = form.CreateMenuDecorator(null);
        decorator.Width = DECORATOR_WIDTH;
        decorator.Height = DECORATOR_HEIGHT;
        decorator.Background = Brushes.Transparent;
        decorator.VerticalAlignment = System.Windows.VerticalAlignment.Top;
        decorator.HorizontalAlignment = System.Windows.HorizontalAlignment.Right;
        this.Children.Add(decorator);
        // Hidden at first; set to visible elsewhere, for instance when a child window is
        // maximized.
        this.AreMdiButtonsVisible = false;
      }

      // Iterate through the famous objects.
      foreach (ImageMenuItem item in menuBar.Items)
      {
        // Each item must know its form before its RibbonTab is built from it.
        item.ParentForm = form;
        ribbonBar.Items.Add(new RibbonTab(form, item));
      }

      // Refresh the theme
      RefreshTheme();
    }

    public ExpandStateType ExpandState
    {
      get { return (expandState); }
      set
      {
        expandState = value;
        ribbonBar.IsMinimized = expandState == ExpandStateType.Expanded ? false : true;
      }
    }

    private void ribbonBar_MinimizedPopupOpenStateChanged(object sender, RadRoutedEventArgs e)
    {
      if (ribbonBar.IsMinimizedPopupOpen)
      {
        // Puts the minimized popup 25 pixels below the ribbon's top edge so the tab strip stays
        // visible; with a 110-pixel ribbon the popup is 85 high.
        Popup popup = Utils.FindVisualChild<Popup>(ribbonBar);

        // Calculate to position to be just below the active area
        popup.PlacementTarget = ribbonBar;
        popup.Placement = PlacementMode.RelativePoint;
        popup.PlacementRectangle = new Rect(
          0,
          25,
          this.ActualWidth,
          this.ActualHeight - 25);
      }
    }

    private void ribbonBar_PreviewMouseDoubleClick(object sender, MouseButtonEventArgs e)
    {
      ribbonBar.IsMinimized = !ribbonBar.IsMinimized;
      // Marked handled so the bar's own double-click handling does not undo the toggle.
      e.Handled = true;
    }

    internal void ReplaceRibbonItems(Ribbon fromRibbon)
    {
      // Clear the existing tabs
      ribbonBar.Items.Clear();
      // Tabs are copied, so later changes to fromRibbon do not reach this ribbon.
      foreach (RibbonTab tab in fromRibbon.ribbonBar.Items.OfType<RibbonTab>())
        ribbonBar.Items.Add(new RibbonTab(tab));
    }

    /// <summary>
    /// Refresh so the theme may be updated due to bottom-up addition of new drop down
    /// buttons. The group colours are not updated for newly added items.
    /// </summary>
    public void RefreshTheme()
    {
      ribbonBar.ResetTheme();
      // The style is looked up again so tabs and drop-downs added after construction are themed
      // too.
      if (this.DefaultStyleKey != null)
        this.Style = System.Windows.Application.Current.TryFindResource(this.DefaultStyleKey) as Style;
      // Call it again
      foreach (RibbonTab tab in Tabs.OfType<RibbonTab>())
        tab.RefreshTheme();
    }

    #region Property
    internal ItemCollection Tabs
    {
      get { return ribbonBar.Items; }
    }

    internal bool AreMdiButtonsVisible
    {
      set
      {
        if (decorator != null)
        {
          decorator.AreButtonsVisible = value;
        }
      }
      get { return decorator != null && decorator.AreButtonsVisible; }
    }

    internal RadRibbonTab SelectedTab
    {
      get { return ribbonBar.SelectedTab; }
      set { ribbonBar.SelectedTab = value; }
    }

    /// <summary>
    /// Reading this property takes the decorator out of the grid so the caller can host it
    /// elsewhere; setting it adds the new one back.
    /// </summary>
    internal MenuDecorator Decorator
    {
      get
      {
        Children.Remove(decorator);
        return decorator;
      }
      set
      {
        decorator = value;
        Children.Add(value);
      }
    }
    #endregion

    #region Master Code

    internal bool HandleMnemonics(System.Windows.Input.KeyEventArgs args)
    {
      // First check if it is ALT-key only
      if (args.KeyboardDevice.Modifiers == ModifierKeys.Alt)
      {
        // We have alt keys
        if ((ribbonBar.SelectedTab as RibbonTab)?.HandleMnemonics(args) == true)
          return true;
        foreach (RibbonTab tab in ribbonBar.Items.OfType<RibbonTab>())
        {
          if (tab.SelectIfMatchMnemonic(args))
            return true;
        }
      }

      // Nope, not handled
      return false;
    }

    #endregion

#region IMenuItem Members

    public string Text
    {
      get;set;
    }

    public bool Enabled
    {
      get { return (this.IsEnabled); }
      set { this.IsEnabled = value; }
    }

    public bool Checked
    {
      get;set;
    }

    public bool IsMenu
    {
      get{return(true);}
    }

    public object Tag
    {
      get;set;
    }

    public IMenuItem this[int idx]
    {
      get
      {
        return (ribbonBar.Items[idx] as IMenuItem);
      }
      set
      {
        ribbonBar.Items[idx] = value;
      }
    }

    public int Count
    {
      get { return (ribbonBar.Items.Count); }
    }

    public void RemoveAt(int idx)
    {
      ribbonBar.Items.RemoveAt(idx);
    }

    public IMenuItem Insert(int idx, string text, object tag)
    {
      ImageMenuItem item=new ImageMenuItem();
      item.Text=text;
      item.Tag=tag;
      ribbonBar.Items.Insert(idx,item);
      return(item);
    }

#endregion

    private RadRibbonBar ribbonBar = new RadRibbonBar();

    internal static readonly ImageSource _blank16 = Utils.GetImageSource("Images/blank16.png");
    internal static readonly ImageSource _blank32 = Utils.GetImageSource("Images/blank32.png");


  }
}
