// Stand-in for the ActiproSoftware WPF docking, navigation and theme controls (outside code no
// registry serves): called members only, written from the callers. Each is a plain WPF control of
// the same role; docking windows are shown in place, not docked or floated.
using System;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using ActiproSoftware.Windows.Controls.Docking.Primitives;
using ActiproSoftware.Windows.Controls.Docking;

namespace ActiproSoftware.Windows.Themes
{
    public enum CommonThemeName { NativeWindows, Office, Office2010Blue, Office2010Silver, Office2010Black, AeroNormalColor, ClassicNormalColor, Generic }

    /// <summary>
    /// Setting CurrentTheme only stores the name in this stub and restyles nothing, whereas
    /// Actipro's ThemeManager applies the named theme to its controls.
    /// </summary>
    public static class ThemeManager
    {
        /// <summary>The name of the theme the controls take.</summary>
        public static string CurrentTheme { get; set; }
    }
}

namespace ActiproSoftware.Windows.Controls
{
    /// <summary>A button that opens its popup content below itself.</summary>
    public class PopupButton : ToggleButton
    {
        private readonly Popup popup = new Popup { StaysOpen = false, Placement = PlacementMode.Bottom };

        public PopupButton()
        {
            popup.PlacementTarget = this;
            popup.Closed += (s, e) => IsChecked = false;
        }

        public object PopupContent
        {
            get { return popup.Child; }
            set { popup.Child = value as UIElement; }
        }

        public bool IsPopupOpen
        {
            get { return popup.IsOpen; }
            set { popup.IsOpen = value; IsChecked = value; }
        }

        protected override void OnChecked(RoutedEventArgs e)
        {
            base.OnChecked(e);
            popup.IsOpen = true;
        }
    }
}

namespace ActiproSoftware.Windows.Controls.Docking.Primitives
{
    public interface IRaftingWindow
    {
        DockSite DockSite { get; }
        Point Location { get; }
        event EventHandler Closed;
    }

    /// <summary>The floating window docking windows are moved to.</summary>
    public class RaftingWindow : WindowControl, IRaftingWindow
    {
        private EventHandler closed;

        public DockSite DockSite { get; set; }

        public Point Location { get { return new Point(Left, Top); } }

        event EventHandler IRaftingWindow.Closed
        {
            add { closed += value; }
            remove { closed -= value; }
        }

        public override bool Close()
        {
            base.Close();
            if (closed != null)
                closed(this, EventArgs.Empty);
            return true;
        }
    }

    public class RaftingHost : ContentControl { }

    public class TitleBarButton : Button { }

    public class DockHost : ContentControl { }
}

namespace ActiproSoftware.Windows.Controls.Docking
{
    public enum Direction { Unknown = -1, None, Top, Bottom, Left, Right, Content }

    /// <summary>The commands of a window's title bar buttons.</summary>
    public static class WindowCommands
    {
        public static readonly RoutedUICommand Minimize = new RoutedUICommand("Minimize", "Minimize", typeof(WindowCommands));
        public static readonly RoutedUICommand Maximize = new RoutedUICommand("Maximize", "Maximize", typeof(WindowCommands));
        public static readonly RoutedUICommand Restore = new RoutedUICommand("Restore", "Restore", typeof(WindowCommands));
        public static readonly RoutedUICommand Close = new RoutedUICommand("Close", "Close", typeof(WindowCommands));
    }

    /// <summary>
    /// A window-like control with a title, drawn inside its host at its own position; the window
    /// commands minimise, maximise, restore and close it.
    /// </summary>
    public class WindowControl : ContentControl
    {
        public static readonly RoutedEvent ClosedEvent = EventManager.RegisterRoutedEvent(
            "Closed", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(WindowControl));

        public static readonly DependencyProperty WindowStateProperty = DependencyProperty.Register(
            "WindowState", typeof(WindowState), typeof(WindowControl), new PropertyMetadata(WindowState.Normal));

        public WindowControl()
        {
            CommandBindings.Add(new CommandBinding(WindowCommands.Minimize, (s, e) => WindowState = WindowState.Minimized));
            CommandBindings.Add(new CommandBinding(WindowCommands.Maximize, (s, e) => WindowState = WindowState.Maximized));
            CommandBindings.Add(new CommandBinding(WindowCommands.Restore, (s, e) => WindowState = WindowState.Normal));
            CommandBindings.Add(new CommandBinding(WindowCommands.Close, (s, e) => Close()));
        }

        public event RoutedEventHandler Closed
        {
            add { AddHandler(ClosedEvent, value); }
            remove { RemoveHandler(ClosedEvent, value); }
        }

        public string Title { get; set; }
        public System.Windows.Media.ImageSource Icon { get; set; }
        public System.Windows.Media.ImageSource ImageSource { get { return Icon; } set { Icon = value; } }
        public WindowStyle WindowStyle { get; set; } = WindowStyle.SingleBorderWindow;
        public ResizeMode ResizeMode { get; set; } = ResizeMode.CanResize;
        public bool HasMinimizeButton { get; set; } = true;
        public bool HasMaximizeButton { get; set; } = true;
        public bool HasRestoreButton { get; set; } = true;

        public WindowState WindowState
        {
            get { return (WindowState)GetValue(WindowStateProperty); }
            set { SetValue(WindowStateProperty, value); }
        }

        /// <summary>The position in the host's canvas.</summary>
        public double Left
        {
            get { double v = Canvas.GetLeft(this); return double.IsNaN(v) ? 0 : v; }
            set { Canvas.SetLeft(this, value); }
        }

        public double Top
        {
            get { double v = Canvas.GetTop(this); return double.IsNaN(v) ? 0 : v; }
            set { Canvas.SetTop(this, value); }
        }

        public void Show()
        {
            Visibility = Visibility.Visible;
        }

        public virtual bool Activate()
        {
            return Focus();
        }

        public virtual bool Close()
        {
            RaiseEvent(new RoutedEventArgs(ClosedEvent, this));
            return true;
        }
    }

    /// <summary>Something a docking window can be docked against: the dock site or another window.</summary>
    public interface IDockTarget { }

    public enum DockingWindowState { Docked, Document, Floating, AutoHide }

    public class DockingWindowEventArgs : RoutedEventArgs
    {
        public DockingWindowEventArgs(DockingWindow window) { Window = window; }
        public DockingWindow Window { get; private set; }
        /// <summary>Set by a closing handler to keep the window open.</summary>
        public bool Cancel { get; set; }
    }

    public class DockingWindowPropertyChangedRoutedEventArgs : RoutedEventArgs
    {
        public DockingWindow Window { get; set; }
    }

    /// <summary>A window of a dock site: docked beside the workspace, floating, or a document in it.</summary>
    public class DockingWindow : WindowControl, IDockTarget
    {
        public static readonly DependencyProperty StandardMdiLeftProperty =
            DependencyProperty.RegisterAttached("StandardMdiLeft", typeof(double), typeof(DockingWindow), new PropertyMetadata(0.0));
        public static readonly DependencyProperty StandardMdiTopProperty =
            DependencyProperty.RegisterAttached("StandardMdiTop", typeof(double), typeof(DockingWindow), new PropertyMetadata(0.0));
        public static readonly DependencyProperty IsOpenProperty =
            DependencyProperty.Register("IsOpen", typeof(bool), typeof(DockingWindow), new PropertyMetadata(false));

        private DockingWindowState state;
        internal Direction direction = Direction.None;

        public DockingWindowState State
        {
            get { return state; }
            set
            {
                var old = state;
                state = value;
                if (old != value)
                    OnStateChanged(old, value);
            }
        }

        protected virtual void OnStateChanged(DockingWindowState oldValue, DockingWindowState newValue) { }

        public DockSite DockSite { get; set; }

        public bool IsOpen
        {
            get { return (bool)GetValue(IsOpenProperty); }
            set { SetValue(IsOpenProperty, value); }
        }

        public bool IsSelected { get; set; }
        public bool HasTitleBar { get; set; } = true;
        public bool HasOptions { get; set; }
        public bool CanClose { get; set; } = true;
        public bool CanDrag { get; set; } = true;
        public bool CanRaft { get; set; } = true;
        public bool CanAutoHide { get; set; } = true;
        public bool CanDockTop { get; set; } = true;
        public bool CanDockBottom { get; set; } = true;
        public bool CanDockLeft { get; set; } = true;
        public bool CanDockRight { get; set; } = true;
        public bool CanStandardMdiMaximize { get; set; } = true;
        public bool CanStandardMdiMinimize { get; set; } = true;
        public double StandardMdiWidth { get; set; } = 300;
        public double StandardMdiHeight { get; set; } = 200;

        public double StandardMdiLeft
        {
            get { return (double)GetValue(StandardMdiLeftProperty); }
            set { SetValue(StandardMdiLeftProperty, value); Left = value; }
        }

        public double StandardMdiTop
        {
            get { return (double)GetValue(StandardMdiTopProperty); }
            set { SetValue(StandardMdiTopProperty, value); Top = value; }
        }

        /// <summary>Where the window floats; null while it is not floating.</summary>
        public Point? RaftingLocation { get; set; }

        /// <summary>Where the window sits beside the workspace of its dock site.</summary>
        public Direction GetDirectionRelativeToWorkspace()
        {
            return State == DockingWindowState.Document ? Direction.Content : direction;
        }

        public virtual void Open()
        {
            IsOpen = true;
            Visibility = Visibility.Visible;
        }

        public bool Activate(bool focus)
        {
            Open();
            if (DockSite != null) DockSite.ActiveWindow = this;
            return focus ? Activate() : true;
        }

        public override bool Close()
        {
            var args = new DockingWindowEventArgs(this);
            if (DockSite != null)
                DockSite.RaiseWindowClosing(args);
            if (args.Cancel)
                return false;
            IsOpen = false;
            Visibility = Visibility.Collapsed;
            base.Close();
            if (DockSite != null)
                DockSite.RaiseWindowClosed(new DockingWindowEventArgs(this));
            return true;
        }

        /// <summary>Docks the window on the side of the target.</summary>
        public void Dock(IDockTarget target, Direction side)
        {
            var window = target as DockingWindow;
            DockSite = target as DockSite ?? (window == null ? DockSite : window.DockSite);
            // When the target is another docking window, this stub copies that window's side and
            // ignores the side passed in, whereas Actipro places the window on the given side of
            // the target.
            direction = window == null ? side : window.direction;
            State = DockingWindowState.Docked;
            Open();
        }

        public void Float() { Float(RaftingLocation ?? new Point(Left, Top)); }
        public void Float(Size size) { Float(RaftingLocation ?? new Point(Left, Top), size); }
        public void Float(Point location) { Float(location, new Size(StandardMdiWidth, StandardMdiHeight)); }

        /// <summary>Lets the window float at the location with the size.</summary>
        public void Float(Point location, Size size)
        {
            RaftingLocation = location;
            Left = location.X;
            Top = location.Y;
            Width = size.Width;
            Height = size.Height;
            State = DockingWindowState.Floating;
            Open();
        }

        /// <summary>Hides the window at its side, to slide out when pointed at.</summary>
        public void AutoHide()
        {
            // Only State changes here, so the window stays where it is shown. Actipro instead
            // collapses an auto-hidden window to a tab on the dock site's edge.
            State = DockingWindowState.AutoHide;
        }
    }

    public class ToolWindow : DockingWindow
    {
        public ToolWindow() { }
        public ToolWindow(DockSite dockSite) { DockSite = dockSite; }
    }

    public class DocumentWindow : DockingWindow
    {
        public DocumentWindow() { State = DockingWindowState.Document; }
        public DocumentWindow(DockSite dockSite) : this() { DockSite = dockSite; }
    }

    public class ToolWindowContainer : Selector
    {
        public ToolWindow SelectedToolWindow { get { return SelectedItem as ToolWindow; } }
    }

    /// <summary>Two or more docked panes side by side.</summary>
    public class SplitContainer : Grid
    {
        public Orientation Orientation { get; set; }
    }

    /// <summary>The MDI area: its document windows lie on a canvas at their own positions, or all maximised.</summary>
    public class StandardMdiHost : Selector
    {
        private bool maximized;

        public StandardMdiHost()
        {
            ItemsPanel = new ItemsPanelTemplate(new FrameworkElementFactory(typeof(Canvas)));
        }

        public bool IsAutoCascadeEnabled { get; set; } = true;
        public bool AreMaximizedWindowFramesVisible { get; set; } = true;
        public bool IsScrollingEnabled { get; set; }

        public event EventHandler<DockingWindowEventArgs> WindowStateChanged;
        public event EventHandler<DockingWindowPropertyChangedRoutedEventArgs> PrimaryWindowChanged;

        /// <summary>Shows every window maximised over the whole host while set.</summary>
        public bool AreWindowsMaximized
        {
            get { return maximized; }
            set
            {
                if (maximized == value) return;
                maximized = value;
                foreach (object item in Items)
                {
                    var window = item as WindowControl;
                    if (window == null) continue;
                    window.WindowState = value ? WindowState.Maximized : WindowState.Normal;
                    if (WindowStateChanged != null && window is DockingWindow)
                        WindowStateChanged(this, new DockingWindowEventArgs((DockingWindow)window));
                }
            }
        }

        protected override void OnSelectionChanged(SelectionChangedEventArgs e)
        {
            base.OnSelectionChanged(e);
            if (PrimaryWindowChanged != null)
                PrimaryWindowChanged(this, new DockingWindowPropertyChangedRoutedEventArgs { Window = SelectedItem as DockingWindow });
        }

        /// <summary>Lines the minimised windows up along the bottom edge.</summary>
        public void ArrangeMinimizedWindows()
        {
            double left = 0;
            foreach (object item in Items)
            {
                var window = item as WindowControl;
                if (window == null || window.WindowState != WindowState.Minimized) continue;
                window.Left = left;
                window.Top = ActualHeight - 28;
                left += 160;
            }
        }

        /// <summary>Places each window a title bar lower and further right than the one before.</summary>
        public void Cascade()
        {
            double offset = 0;
            foreach (object item in Items)
            {
                var window = item as WindowControl;
                if (window == null) continue;
                window.Left = offset;
                window.Top = offset;
                offset += 24;
            }
        }

        public void TileHorizontally() { Tile(false); }
        public void TileVertically() { Tile(true); }

        private void Tile(bool vertical)
        {
            int n = Items.Count;
            if (n == 0) return;
            double w = vertical ? ActualWidth / n : ActualWidth;
            double h = vertical ? ActualHeight : ActualHeight / n;
            for (int i = 0; i < n; i++)
            {
                var window = Items[i] as WindowControl;
                if (window == null) continue;
                window.Left = vertical ? i * w : 0;
                window.Top = vertical ? 0 : i * h;
                window.Width = w;
                window.Height = h;
            }
        }
    }

    /// <summary>The centre of a dock site, holding the MDI host.</summary>
    public class Workspace : ContentControl { }

    /// <summary>The root of a docking layout: the workspace in the centre and the windows around it.</summary>
    public class DockSite : ContentControl, IDockTarget
    {
        private static readonly DependencyProperty ControlSizeProperty =
            DependencyProperty.RegisterAttached("ControlSize", typeof(Size), typeof(DockSite), new PropertyMetadata(Size.Empty));

        /// <summary>The size a docking window takes when docked.</summary>
        public static void SetControlSize(DependencyObject window, Size size) { window.SetValue(ControlSizeProperty, size); }

        /// <summary>The size a docking window takes in the state.</summary>
        public static void SetControlSizeForState(DependencyObject window, Size size, DockingWindowState state)
        {
            if (state == DockingWindowState.Docked) SetControlSize(window, size);
            var element = window as FrameworkElement;
            if (element != null && (window as DockingWindow)?.State == state)
            {
                element.Width = size.Width;
                element.Height = size.Height;
            }
        }

        /// <summary>The size a window takes when docked with no size of its own.</summary>
        public Size DefaultControlSize { get; set; }
        /// <summary>The element floating windows are placed in, instead of windows of their own.</summary>
        public FrameworkElement HostedRaftingWindowContainer { get; set; }

        public void AddWindow(DockingWindow window)
        {
            window.DockSite = this;
            if (window is ToolWindow && !ToolWindows.Contains((ToolWindow)window)) ToolWindows.Add((ToolWindow)window);
        }

        private StandardMdiHost MdiHost { get { return Workspace == null ? null : Workspace.Content as StandardMdiHost; } }

        public void CascadeDocuments() { if (MdiHost != null) MdiHost.Cascade(); }
        public void TileDocumentsHorizontally() { if (MdiHost != null) MdiHost.TileHorizontally(); }
        public void TileDocumentsVertically() { if (MdiHost != null) MdiHost.TileVertically(); }

        /// <summary>Fits the floating-window container to the dock site.</summary>
        public void UpdateHostedWindowContainerBounds()
        {
            if (HostedRaftingWindowContainer == null) return;
            HostedRaftingWindowContainer.Width = ActualWidth;
            HostedRaftingWindowContainer.Height = ActualHeight;
        }

        public DockSite()
        {
            ToolWindows = new ObservableCollection<ToolWindow>();
        }

        public Workspace Workspace
        {
            get { return Content as Workspace; }
            set { Content = value; }
        }

        public ObservableCollection<ToolWindow> ToolWindows { get; private set; }
        public DockingWindow ActiveWindow { get; set; }

        public event EventHandler<RoutedEventArgs> RaftingWindowClosed;

        internal void RaiseWindowClosing(DockingWindowEventArgs e) { OnWindowClosing(e); }
        internal void RaiseWindowClosed(DockingWindowEventArgs e) { OnWindowClosed(e); }

        /// <summary>Called before a window of the site closes; setting Cancel keeps it open.</summary>
        protected virtual void OnWindowClosing(DockingWindowEventArgs e) { }

        /// <summary>Called after a window of the site has closed.</summary>
        protected virtual void OnWindowClosed(DockingWindowEventArgs e) { }

        /// <summary>Makes the floating window that holds windows dragged out of the site.</summary>
        protected virtual IRaftingWindow CreateRaftingWindow(RaftingHost raftingHost)
        {
            var window = new RaftingWindow { DockSite = this, Content = raftingHost };
            window.Closed += (s, e) =>
            {
                if (RaftingWindowClosed != null) RaftingWindowClosed(this, e);
            };
            return window;
        }
    }
}

namespace ActiproSoftware.Windows.Controls.Docking.Serialization
{
    /// <summary>Saves and restores which docking windows are open and where.</summary>
    public class DockSiteLayoutSerializer
    {
        public void SaveToFile(string path, DockSite dockSite)
        {
            System.IO.File.WriteAllText(path, SaveToString(dockSite));
        }

        public void LoadFromFile(string path, DockSite dockSite)
        {
            LoadFromString(System.IO.File.ReadAllText(path), dockSite);
        }

        /// <summary>
        /// Each tool window is written as Name, '=', State and ';', so two windows give text like
        /// "Output=Docked;Tasks=AutoHide;". Document windows, sizes and positions are left out,
        /// whereas Actipro's serializer writes an XML layout.
        /// </summary>
        private string SaveToString(DockSite dockSite)
        {
            var sb = new System.Text.StringBuilder();
            foreach (var w in dockSite.ToolWindows)
                sb.Append(w.Name).Append('=').Append(w.State).Append(';');
            return sb.ToString();
        }

        /// <summary>
        /// Only State is restored, through its setter, so OnStateChanged runs for each window whose
        /// state differs. Parts whose name matches no tool window are skipped.
        /// </summary>
        private void LoadFromString(string layout, DockSite dockSite)
        {
            foreach (string part in (layout ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string[] kv = part.Split('=');
                foreach (var w in dockSite.ToolWindows)
                    if (w.Name == kv[0])
                        w.State = (DockingWindowState)Enum.Parse(typeof(DockingWindowState), kv[1]);
            }
        }
    }
}

namespace ActiproSoftware.Windows.Controls.Docking.Themes
{
    public static class DockingCommonDictionary
    {
        public static readonly ComponentResourceKey WindowTitleBarBackgroundActiveBrushKey = new ComponentResourceKey(typeof(DockingCommonDictionary), "WindowTitleBarBackgroundActiveBrushKey");
        public static readonly ComponentResourceKey WindowTitleBarBackgroundInactiveBrushKey = new ComponentResourceKey(typeof(DockingCommonDictionary), "WindowTitleBarBackgroundInactiveBrushKey");
    }
}

namespace ActiproSoftware.Windows.Controls.Navigation
{
    /// <summary>A bar of stacked panes; the selected pane's content is shown.</summary>
    public class NavigationBar : Selector
    {
        private bool isMinimized;

        public NavigationPane SelectedPane { get { return SelectedItem as NavigationPane; } }
        public bool IsMinimizable { get; set; } = true;

        /// <summary>Shows the bar as a narrow strip while set.</summary>
        public bool IsMinimized
        {
            get { return isMinimized; }
            set
            {
                if (isMinimized == value) return;
                isMinimized = value;
                if (value) OnMinimized(new RoutedEventArgs());
                else OnExpanded(new RoutedEventArgs());
            }
        }

        protected virtual void OnExpanded(RoutedEventArgs e) { }
        protected virtual void OnMinimized(RoutedEventArgs e) { }
    }

    /// <summary>A pane of a navigation bar, with a title and content.</summary>
    public class NavigationPane : HeaderedContentControl
    {
        public string Title { get { return Header as string; } set { Header = value; } }
        public System.Windows.Media.ImageSource ImageSourceLarge { get; set; }
        public System.Windows.Media.ImageSource ImageSourceSmall { get; set; }
        public bool IsSelected { get; set; }

        /// <summary>The bar the pane is in.</summary>
        public NavigationBar NavigationBar { get { return ItemsControl.ItemsControlFromItemContainer(this) as NavigationBar ?? Parent as NavigationBar; } }
    }
}

namespace ActiproSoftware.Products.Navigation
{
    /// <summary>The texts the navigation bar shows of its own.</summary>
    public enum SRName
    {
        NavigationBarOptionsButtonToolTip,
        NavigationBarShowMoreButtons,
        NavigationBarShowFewerButtons,
        NavigationBarMinimizeButtonToolTip,
        NavigationBarExpandButtonToolTip,
    }

    /// <summary>The navigation bar's texts; a program may put its own text in place of one.</summary>
    public static class SR
    {
        private static readonly System.Collections.Generic.Dictionary<string, string> custom = new System.Collections.Generic.Dictionary<string, string>();

        public static void SetCustomString(string name, string text) { custom[name] = text; }

        /// <summary>
        /// With no custom text set, this stub returns the member's own name, such as
        /// "NavigationBarShowMoreButtons", whereas Actipro returns its built-in display text.
        /// </summary>
        public static string GetString(SRName name)
        {
            string text;
            return custom.TryGetValue(name.ToString(), out text) ? text : name.ToString();
        }
    }
}

namespace ActiproSoftware.Windows.Controls.Navigation.Themes
{
    public static class NavigationBarCommonDictionary
    {
        public static readonly ComponentResourceKey ExpanderStyleKey = new ComponentResourceKey(typeof(NavigationBarCommonDictionary), "ExpanderStyleKey");
    }
}
