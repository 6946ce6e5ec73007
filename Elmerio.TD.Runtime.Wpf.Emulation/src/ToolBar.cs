/*
 * Emulates a dockable toolbar as a WPF panel that can sit on an edge of a dock site or be dragged
 * off into a floating window and dropped back onto an edge. Grabber mouse handlers are attached
 * only while DockingToolbar is true. A drag that leaves the dock band calls DockSite.Float and
 * hooks the floating window's preview mouse events. Those events move the window and, through
 * WindowLocationChanged and GetDirection, call DoDock once the toolbar approaches an allowed edge.
 * The field direction (None while floating), the saved screen points and dockedSinceMouseDown are
 * shared across these handlers and must be updated in the order the handlers set them. Screen
 * coordinates are the owning Window's Left/Top plus window-relative points when Form.desktop is
 * null, and positions relative to Form.desktop otherwise.
 */
using System;
using System.Windows.Controls;
using System.Windows;
using System.ComponentModel;
using System.Text;
using System.Windows.Input;
using System.Windows.Media;
using ActiproSoftware.Windows.Controls.Docking;
using System.Windows.Controls.Primitives;
using System.Collections.Generic;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public class ToolBar : Panel, IToolBar, IControl, ILoaded
    {
        const bool RESIZE = false;

        #region Static constructors...

        /// <summary>
        /// Looks up the default style under the Canvas type key, so the toolbar is styled like a
        /// Canvas. It adds itself as an owner of Control's font properties, so fonts set on
        /// ancestors reach the toolbar and its children the same way they reach a Control.
        /// </summary>
        static ToolBar()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(ToolBar), new FrameworkPropertyMetadata(typeof(System.Windows.Controls.Canvas)));

            FontFamilyProperty = Control.FontFamilyProperty.AddOwner(typeof(ToolBar));
            FontSizeProperty = Control.FontSizeProperty.AddOwner(typeof(ToolBar));
            FontWeightProperty = Control.FontWeightProperty.AddOwner(typeof(ToolBar));
        }

        #endregion

        #region Constructors...

        /// <summary>
        /// Holds the edge names that GetDirection accepts ("Left", "Right", "Top", "Bottom").
        /// Membership tests use the default case-sensitive string comparer, so "left" would never
        /// match.
        /// </summary>
        private HashSet<string> dockingOrientations = new HashSet<string>();
        private DisplayStyle displayStyle = DisplayStyle.Etched;

        /// <summary>
        /// The handler delegates are built before DisplayStyle is assigned, because that setter
        /// calls ConfigureEventHandlers, which returns early while the grabber handler is still
        /// null.
        /// </summary>
        public ToolBar()
        {
            DockingOrientation = "All";
            ToolBarWindowMoveHandler = new System.Windows.Input.MouseEventHandler(HandlePreviewToolBarWindowMouseMove);
            ToolBarWindowUpHandler = new MouseButtonEventHandler(HandlePreviewToolBarWindowMouseUp);
            ToolBarWindowDownHandler = new MouseButtonEventHandler(HandlePreviewToolBarWindowMouseDown);
            grabberMouseDownHandler = new MouseButtonEventHandler(HandleGrabberPreviewMouseDown);
            grabberMouseUpHandler = new MouseButtonEventHandler(HandleGrabberPreviewMouseUp);
            grabberMouseMoveHandler = new System.Windows.Input.MouseEventHandler(HandleGrabberPreviewMouseMove);
            controls = new ControlList(this);

            Application.InitializeStyle(this);
            // Runs the DisplayStyle setter, which updates the base style for the current
            // (undocked) direction and detaches the grabber handlers, since dockingToolbar is
            // still false here.
            DisplayStyle = DisplayStyle.None;
            // Sets the inherited TextElement foreground so that text in child elements defaults to
            // black unless it sets its own colour.
            SetValue(System.Windows.Documents.TextElement.ForegroundProperty, Brushes.Black);
        }

        
        #endregion

        #region Instance variables...

        #region XML element definition...

        public static DependencyProperty FontFamilyProperty;
        public static DependencyProperty FontSizeProperty;
        public static DependencyProperty FontWeightProperty;
        
        /// <summary>
        /// True only between a single-click grabber press and its release. The grabber move handler
        /// does nothing while it is false.
        /// </summary>
        bool isMouseDown;
        /// <summary>
        /// Mouse position relative to the floating window at the start of a window drag. Because
        /// the window follows the mouse, each move's offset from this point is the step since the
        /// last move. Example: start (20,5), mouse now at (23,5) gives a 3-unit step right, after
        /// which the mouse is back at (20,5) relative to the window.
        /// </summary>
        Point toolbarWindowStartPosition;

        System.Windows.Input.MouseEventHandler ToolBarWindowMoveHandler;
        MouseButtonEventHandler ToolBarWindowUpHandler;
        MouseButtonEventHandler ToolBarWindowDownHandler;

        MouseButtonEventHandler grabberMouseDownHandler;
        MouseButtonEventHandler grabberMouseUpHandler;
        System.Windows.Input.MouseEventHandler grabberMouseMoveHandler;

        /// <summary>
        /// Screen origin of the toolbar. It is captured at mouse down and replaced after every
        /// WindowLocationChanged, so GetDirection always compares the current position with the
        /// previous one.
        /// </summary>
        Point toolbarScreenPoint;
        /// <summary>
        /// Set by DoDock so that the rest of the same grabber press cannot immediately float the
        /// toolbar again. Cleared on the next grabber press.
        /// </summary>
        bool dockedSinceMouseDown;
        Point mouseScreenPoint;
        /// <summary>
        /// Previous distinct mouse screen position. It changes only when the current position
        /// actually moves, so repeated identical move events do not collapse it onto
        /// mouseScreenPoint.
        /// </summary>
        Point lastMouseScreenPoint;

        /// <summary>
        /// Static, so every toolbar instance shares one log. It is cleared at each mouse-down and
        /// appended to on each floating-window relocation.
        /// </summary>
        static List<String> log = new List<string> ();

        #endregion

        #region General declarations...

        Point mouseDownPoint;
        /// <summary>
        /// Computed in Loaded: true when Width is unset (NaN) or wider than tall.
        /// </summary>
        bool initiallyHorizontal;
        ControlList controls;
        /// <summary>
        /// Stays Color.Empty until ForeColor is assigned; the ForeColor getter then falls back to
        /// Utils.
        /// </summary>
        System.Drawing.Color foreColor;
        bool dockingToolbar;
        /// <summary>
        /// Edge the toolbar was docked on when it last floated; HandleDoubleClick docks it back
        /// there.
        /// </summary>
        Direction lastDockedDirection;

        #endregion

        #endregion

        #region Properties...

        /// <summary>
        /// The requested style is kept in displayStyle, while the base class receives an
        /// edge-specific variant from SetBaseDisplayStyle. Background choice: Shaded uses the
        /// "ToolBarBrush" resource; otherwise an explicit BackColor wins, with its alpha channel
        /// dropped by FromRgb; otherwise Standard gets white, and any other style keeps the
        /// existing background.
        /// </summary>
        public override DisplayStyle DisplayStyle
        {
            get
            {
                return displayStyle;
            }
            set
            {
                DisplayStyle oldValue = base.DisplayStyle;
                displayStyle = value;
                SetBaseDisplayStyle();

                if (value == DisplayStyle.Shaded)
                    SetResourceReference(ToolBar.BackgroundProperty, "ToolBarBrush");
                else if (!backColor.IsEmpty)
                    this.Background = new SolidColorBrush(Color.FromRgb(backColor.R, backColor.G, backColor.B));
                else if (value == DisplayStyle.Standard)
                    Background = Brushes.White;

                // Re-applies the grabber handlers according to DockingToolbar; this detaches and
                // re-adds them rather than stacking a second set.
                ConfigureEventHandlers();
            }
        }

        /// <summary>
        /// Only a docking toolbar reacts to grabber drags. Changing this flag re-attaches or
        /// detaches the mouse handlers immediately.
        /// </summary>
        public bool DockingToolbar
        {
            get
            {
                return dockingToolbar;
            }
            set
            {
                dockingToolbar = value;
                ConfigureEventHandlers();
            }
        }

        public string BaseTypeName { get; set; }

        public string StatusText { get; set; }

        public bool FontUnderline
        {
            get;
            set;
        }

        public bool FontStrikethrough
        {
            get;
            set;
        }

        #region Mistransitioned

        /// <summary>
        /// Backed by the font dependency properties registered through AddOwner in the static
        /// constructor, so values can come from inheritance as well as from this setter.
        /// </summary>
        public System.Windows.Media.FontFamily FontFamily
        {
            get
            {
                return (System.Windows.Media.FontFamily)GetValue(FontFamilyProperty);
            }
            set
            {
                SetValue(FontFamilyProperty, value);
            }
        }
        public double FontSize
        {
            get
            {
                return (double)GetValue(FontSizeProperty);
            }
            set
            {
                SetValue(FontSizeProperty, value);
            }
        }
        public FontWeight FontWeight
        {
            get
            {
                return (FontWeight)GetValue(FontWeightProperty);
            }
            set
            {
                SetValue(FontWeightProperty, value);
            }
        }



        #endregion


        /// <summary>
        /// The left edge allows 10 units of tolerance, while the other three edges allow 4.
        /// </summary>
        bool IsOnLeftEdge(Point point)
        {
            return Math.Abs(point.X) < 10;
        }

        bool IsOnTopEdge(Point point)
        {
            return Math.Abs(point.Y) < 4;
        }

        /// <summary>
        /// Uses the rendered width. Example: ActualWidth 200 and X 197 gives |3| &lt; 4, so the
        /// point counts as on the right edge.
        /// </summary>
        bool IsOnRightEdge(Point point)
        {
            return Math.Abs(ActualWidth - point.X) < 4;
        }

        /// <summary>
        /// Compares with the assigned Height, not ActualHeight; when Height is unset (NaN) the
        /// difference is NaN and the test is false.
        /// </summary>
        bool IsOnBottomEdge(Point point)
        {
            return Math.Abs(Height - point.Y) < 4;
        }

        /// <summary>
        /// The getter joins the stored names with '|' and reports "All" only when the set is empty,
        /// so after assigning "All" it returns the four names joined instead. The setter expands
        /// null or "All" to all four edges; any other value is split on '|' and each part trimmed,
        /// so " Top | Left" stores {"Top", "Left"} and duplicates collapse.
        /// </summary>
        public string DockingOrientation
        {
            get
            {
                StringBuilder orientation = new StringBuilder();
                foreach (string o in dockingOrientations)
                {
                    if (orientation.Length != 0)
                        orientation.Append("|");
                    orientation.Append(o);
                }
                if (orientation.Length == 0)
                    return "All";
                else
                    return orientation.ToString();
            }
            set
            {
                dockingOrientations.Clear();
                if (value == null || value == "All")
                {
                    dockingOrientations.Add("Left");
                    dockingOrientations.Add("Right");
                    dockingOrientations.Add("Top");
                    dockingOrientations.Add("Bottom");
                }
                else
                {
                    foreach (string orientation in value.Split('|'))
                        dockingOrientations.Add(orientation.Trim());
                }
            }
        }

        /// <summary>
        /// Returns the live set, not a copy, so changes made by a caller affect docking
        /// immediately.
        /// </summary>
        internal HashSet<string> DockingOrientations
        {
            get
            {
                return dockingOrientations;
            }
        }

        public IToolBarWindow ToolBarWindow { get; set; }

        public bool Resizable { get; set; }

        /// <summary>
        /// Must be set before a drag begins; DockStyle, GetDirection and the float and dock paths
        /// all dereference it.
        /// </summary>
        internal ToolBarDockSite DockSite { get; set; }

        /// <summary>
        /// Current docked edge of this toolbar; None means floating. WindowLocationChanged only
        /// docks while this is None.
        /// </summary>
        internal Direction direction;

        /// <summary>
        /// Maps the dock site's direction rather than this toolbar's own direction field; any value
        /// other than the four edges reports DockStyle.None.
        /// </summary>
        public DockStyle DockStyle
        {
            get
            {
                switch (DockSite.Direction)
                {
                    case Direction.Left: return DockStyle.Left;
                    case Direction.Top: return DockStyle.Top;
                    case Direction.Right: return DockStyle.Right;
                    case Direction.Bottom: return DockStyle.Bottom;
                    default: return DockStyle.None;
                }
            }
        }
        #endregion

        #region Event handling...

        /// <summary>
        /// Only the first click of a press sequence starts a drag. A double-click's second press
        /// (ClickCount 2) leaves the recorded state untouched. The snapshot taken here is the
        /// reference that later moves measure against.
        /// </summary>
        void HandleGrabberPreviewMouseDown(object sender, MouseButtonEventArgs arg)
        {
            log.Clear ();
            if (arg.ClickCount == 1)
            {
                isMouseDown = true;
                dockedSinceMouseDown = false;  
                mouseDownPoint = arg.GetPosition (this);
                toolbarScreenPoint = GetScreenPoint (this);
                mouseScreenPoint = GetScreenPoint (arg);
                lastMouseScreenPoint = mouseScreenPoint;
                mouseDownOnBottom = IsOnBottomEdge (mouseDownPoint);
                mouseDownOnTop = IsOnTopEdge (mouseDownPoint);
                mouseDownOnLeft = IsOnLeftEdge (mouseDownPoint);
                mouseDownOnRight = IsOnRightEdge (mouseDownPoint);
                mouseDownWidth = Width;
                mouseDownHeight = Height;

                // Capturing the mouse here helps preserve the original transition size
                // during transitions to resize mode and back.  But it screws up docking
                // behavior, so we don't capture unless this looks like a resize action.
                if (direction == Direction.Top && mouseDownOnBottom ||
                   direction == Direction.Bottom && mouseDownOnTop ||
                   direction == Direction.Left && mouseDownOnRight ||
                   direction == Direction.Right && mouseDownOnLeft)
                {
                    CaptureMouse();
                }
            }
        }

        void HandleGrabberPreviewMouseUp(object sender, MouseButtonEventArgs arg)
        {
            isMouseDown = false;
            mouseDownOnBottom = false;
            mouseDownOnTop = false;
            mouseDownOnLeft = false;
            mouseDownOnRight = false;
            Cursor = System.Windows.Input.Cursors.Arrow;
            ReleaseMouseCapture();
        }

        /// <summary>
        /// Projects where the toolbar would be if it followed the mouse: its screen origin plus the
        /// mouse's offset from the press point. Example: toolbar at screen (100,50), press at
        /// (8,6), mouse now at (8,20) gives dy = 14 and toolBarPoint (100,64).
        /// </summary>
        void HandleGrabberPreviewMouseMove(object sender, System.Windows.Input.MouseEventArgs arg)
        {
            Point mousePoint = arg.GetPosition(this);
            Point screenPoint = GetScreenPoint(arg);
            double dx = mousePoint.X - mouseDownPoint.X;
            double dy = mousePoint.Y - mouseDownPoint.Y;
            Point toolBarPoint = new Point(toolbarScreenPoint.X + dx, toolbarScreenPoint.Y + dy);

            // Runs on every move, even when no button is down, so a hover cursor can be set here.
            SetCursor(mousePoint);

            if (!isMouseDown)
                return;

            var dockSite = DockSite;

            if (dockedSinceMouseDown)
                return;

            // Floats only when the site allows floating, the site is on an edge, and the projected
            // move is not heading into a 6-unit band of an allowed edge (GetDirection returns
            // None).
            if (DockSite != null && DockSite.CanFloat &&
                DockSite.Direction != Direction.None &&
                GetDirection(toolBarPoint, toolbarScreenPoint) == Direction.None)
            {
                Window parentWindow = Form.GetAncestorOfType(arg.OriginalSource, typeof(Window)) as Window;
                var window = arg.GetPosition(parentWindow);
                var screen = GetScreenPoint(arg);
                var desktop = arg.GetPosition(this);
                // The floating window is placed at the mouse's screen position.
                var where = new Point(screen.X, screen.Y);
                var dir = direction;
                Form form = Form.FindForm(this);

                // A vertical (Left or Right) toolbar is turned horizontal before floating. Each
                // child's Left and Top are swapped and the toolbar's width and height are
                // exchanged. Example: a 30x200 bar with a child at Left 3, Top 40 becomes 200x30
                // with the child at Left 40, Top 3. Separators are invalidated so they redraw for
                // the new orientation.
                if (dir == Direction.Left || dir == Direction.Right)
                {
                    var w = ActualWidth;
                    var h = ActualHeight;

                    Rotated = false;
                    double l, t;
                    foreach (UIElement ch in Children)
                    {
                        l = Canvas.GetLeft(ch);
                        t = Canvas.GetTop(ch);
                        Canvas.SetTop(ch, l);
                        Canvas.SetLeft(ch, t);
                        if (ch is ToolBarSeparator)
                            ch.InvalidateVisual();
                    }
                    Height = w;
                    Width = h;
                }

                // Without a desktop element the float is a top-level ToolBarWindow. Its preview
                // events drive the drag, and the toolbar takes mouse capture so the press carries
                // on into the new window.
                if (Form.desktop == null)
                {
                    var floatingWindow = DockSite.Float(where) as ToolBarWindow;
                    floatingWindow.PreviewMouseMove += ToolBarWindowMoveHandler;
                    floatingWindow.PreviewMouseUp += ToolBarWindowUpHandler;
                    floatingWindow.PreviewMouseDown += ToolBarWindowDownHandler;

                    // Track movements of the mouse over the floating window.
                    toolbarWindowStartPosition = arg.GetPosition(floatingWindow);

                    // Marks the toolbar as floating; WindowLocationChanged relies on this to allow
                    // redocking.
                    direction = Direction.None;
                    floatingWindow.Activate();
                    floatingWindow.Focus();
                    CaptureMouse();
                }
                else
                { 
                    // With a desktop element the float is an internal window, and that window
                    // takes mouse capture itself.
                    var floatingWindow = DockSite.Float(where) as ToolBarInternalWindow;
                    floatingWindow.PreviewMouseMove += ToolBarWindowMoveHandler;
                    floatingWindow.PreviewMouseUp += ToolBarWindowUpHandler;
                    floatingWindow.PreviewMouseDown += ToolBarWindowDownHandler;
                                 
                    direction = Direction.None;
                    floatingWindow.CaptureMouse();
                    floatingWindow.Activate();
                    floatingWindow.Focus();
                }

                // After undocking, the form is told the toolbar is now undocked and is given its
                // current rendered size.
                var size = new Size (ActualWidth, ActualHeight);
                form.OnDock ("None");
                form.OnDoDockResize (size);
                form.OnDoDockResizeNotify (size);
                
                // Direction is now None, so the base style switches to its floating variant.
                SetBaseDisplayStyle ();
                lastDockedDirection = dir;
            }
        }

        bool mouseDownOnLeft;
        bool mouseDownOnRight;
        bool mouseDownOnTop;
        bool mouseDownOnBottom;
        /// <summary>
        /// Size at the moment of the press, kept with the edge flags above.
        /// </summary>
        double mouseDownWidth;
        double mouseDownHeight;

        /// <summary>
        /// Ends a floating-window drag; isMouseDown is cleared whether or not the toolbar held
        /// capture.
        /// </summary>
        void HandlePreviewToolBarWindowMouseUp(object sender, MouseButtonEventArgs arg)
        {
            if (IsMouseCaptured)
            {
                this.ReleaseMouseCapture();
                GetDirection(mouseScreenPoint, lastMouseScreenPoint);
            }
            isMouseDown = false;
        }

        // Handle the MouseDown of a floating window.
        void HandlePreviewToolBarWindowMouseDown(object sender, MouseButtonEventArgs arg)
        {
            // Presses that land inside a Button are left alone, so buttons on a floating toolbar
            // still click instead of starting a window drag.
            if (!Form.HasAncestorOfType(arg.OriginalSource, typeof (System.Windows.Controls.Button)))
            {
                this.CaptureMouse ();
                toolbarScreenPoint = GetScreenPoint (this);        // The position of the window at the break point of the drag.
                mouseScreenPoint = GetScreenPoint (arg);           // The position of the mouse at the break point of the drag.
                lastMouseScreenPoint = mouseScreenPoint;
                // Position relative to the floating window, used as the fixed reference for the
                // step calculation in the move handler.
                toolbarWindowStartPosition = arg.GetPosition (ToolBarWindow);
                log.Clear ();
            }
        }

        // Handle the MouseMove of a floating window.
        void HandlePreviewToolBarWindowMouseMove(object sender, System.Windows.Input.MouseEventArgs arg)
        {
            // Moves the window only while the toolbar or the window holds capture and the left
            // button is down.
            if (IsMouseCaptured || ToolBarWindow.IsMouseCaptured)
                if (arg.LeftButton == MouseButtonState.Pressed)
                {
                    Point mouse = arg.GetPosition(ToolBarWindow);
                    double dx = mouse.X - toolbarWindowStartPosition.X;
                    double dy = mouse.Y - toolbarWindowStartPosition.Y;

                    // This is to account for WPF mouse move event args when the mouse moves off the screen.
                    Point oldMouseScreenPoint = mouseScreenPoint;
                    mouseScreenPoint = GetScreenPoint(arg);
                    if (!mouseScreenPoint.Equals(oldMouseScreenPoint))
                        lastMouseScreenPoint = oldMouseScreenPoint;

                    // Shifts the window by the step since the last move; see
                    // toolbarWindowStartPosition for a worked example.
                    ToolBarWindow.WindowLeft += dx;
                    ToolBarWindow.WindowTop += dy;
                    // With a desktop element, the redock check runs here after each move.
                    if (Form.desktop != null)
                        WindowLocationChanged();
                }
        }

        /// <summary>
        /// Records the initial orientation, replaces the ControlList created in the constructor
        /// with a fresh one, and re-applies the grabber handlers for the current DockingToolbar
        /// value.
        /// </summary>
        public void Loaded()
        {
            initiallyHorizontal = double.IsNaN(Width) || Width > Height;

            controls = new ControlList(this);
            ConfigureEventHandlers();
        }

        /// <summary>
        /// Docks back onto the edge the toolbar last left. It expects the toolbar to be floating,
        /// because DoDock dereferences ToolBarWindow.
        /// </summary>
        internal void HandleDoubleClick()
        {
            DoDock(lastDockedDirection);
        }

        /// <summary>
        /// Separators span the toolbar's cross dimension: its width when rotated, otherwise its
        /// height. Example: an unrotated 200x30 bar gives 30-unit separators.
        /// </summary>
        protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
        {
            base.OnRenderSizeChanged(sizeInfo);
            foreach (object child in Children)
            {
                if (child is ToolBarSeparator)
                    (child as ToolBarSeparator).Height = Rotated ? ActualWidth : ActualHeight;
            }
        }


        #region Floating Windows...

        // Handle the LocationChanged of a floating window.  This differs from the move handler
        // above.  The move handler allows us to capture movement when the mouse moves off
        // the screen, in which case we won't get to redock.  Here we determine if it's time to redock.
        public void WindowLocationChanged()
        {
            // Compares the toolbar's new screen origin with the one from the previous call. The
            // local direction shadows the field; this.direction is the docked state.
            Point point = GetScreenPoint(this);
            Direction direction = GetDirection(point, toolbarScreenPoint);

            log.Add(mouseScreenPoint + " " + lastMouseScreenPoint + " " + direction);

            if (this.direction == Direction.None && direction != Direction.None)
                DoDock(direction);

            // Updated after the check, so the next call measures movement from this position.
            toolbarScreenPoint = point;
        }

        /// <summary>
        /// Detaches the floating-window handlers and closes the window before docking, so no
        /// further window moves reach this toolbar. The toolbar is rotated when its shape does not
        /// suit the edge: wider than tall for Left or Right, or taller than wide for Top or Bottom.
        /// Example: a floating 200x30 bar docking Left gets Rotated = true and becomes 30x200, with
        /// each child's Left and Top swapped.
        /// </summary>
        void DoDock(Direction direction)
        {
            var dockSite = DockSite;
            var ToolBarWindowControl = ToolBarWindow as System.Windows.Controls.Control;
            this.ReleaseMouseCapture ();
            ToolBarWindowControl.PreviewMouseMove -= ToolBarWindowMoveHandler;
            ToolBarWindowControl.PreviewMouseUp -= ToolBarWindowUpHandler;
            ToolBarWindowControl.PreviewMouseDown -= ToolBarWindowDownHandler;
            ToolBarWindow.CloseAndReleaseToolBar();
            if ((direction == Direction.Left || direction == Direction.Right) && ActualWidth > ActualHeight ||
                (direction == Direction.Top || direction == Direction.Bottom) && ActualWidth < ActualHeight)
            {
                double w = ActualWidth;
                double h = ActualHeight;

                Rotated = Width > Height;
                double l, t;
                foreach (UIElement ch in Children)
                {
                    l = Canvas.GetLeft(ch);
                    t = Canvas.GetTop(ch);
                    Canvas.SetTop(ch, l);
                    Canvas.SetLeft(ch, t);
                    if (ch is ToolBarSeparator)
                        ch.InvalidateVisual();
                }
                Height = w;
                Width = h;
            }
            dockSite.Dock(this, direction);
            // Blocks the grabber move handler from floating the toolbar again during the same
            // press.
            dockedSinceMouseDown = true;
            this.direction = direction;
            // Runs after direction is updated, so the border style matches the new edge.
            SetBaseDisplayStyle();
        }

        #endregion

        #endregion

        #region Methods...
        internal void Close()
        {
            if (ToolBarWindow != null)
                ToolBarWindow.CloseAndReleaseToolBar();
        }
        /// <summary>
        /// Always detaches the handlers first, so repeated calls never subscribe twice. The early
        /// return covers calls made before the constructor has built the delegates.
        /// </summary>
        void ConfigureEventHandlers()
        {
            if (grabberMouseDownHandler == null)
                return;
            MouseDown -= grabberMouseDownHandler;
            MouseUp -= grabberMouseUpHandler;
            MouseMove -= grabberMouseMoveHandler;
            if (dockingToolbar)
            {
                MouseDown += grabberMouseDownHandler;
                MouseUp += grabberMouseUpHandler;
                MouseMove += grabberMouseMoveHandler;
            }
        }
        /// <summary>
        /// Without a desktop element, adds the owning Window's Left/Top to the window-relative
        /// position. If no Window ancestor is found it returns (-1,-1).
        /// </summary>
        Point GetScreenPoint(System.Windows.Input.MouseEventArgs arg)
        {
            if (Form.desktop == null)
            {
                Window parent = Form.GetAncestorOfType(arg.OriginalSource, typeof(Window)) as Window;
                Point pt = arg.GetPosition(parent);
                if (parent != null)
                    return new Point(pt.X + parent.Left, pt.Y + parent.Top);
                else
                    return new Point(-1, -1);
            }
            else
                return arg.GetPosition(Form.desktop);
        }
        /// <summary>
        /// Returns the element's top-left corner in the same coordinate space as the mouse
        /// overload, so the two can be compared directly.
        /// </summary>
        Point GetScreenPoint(FrameworkElement element)
        {
            if (Form.desktop == null)
            {
                Window parent = Form.GetAncestorOfType(element, typeof(Window)) as Window;
                Point pt = element.TranslatePoint(new Point(0, 0), parent);
                return new Point(pt.X + parent.Left, pt.Y + parent.Top);
            }
            else
                return element.TranslatePoint(new Point(0, 0), Form.desktop);
        }

        /// <summary>
        /// Uses the element's rendered size, so the rectangle reflects the current layout.
        /// </summary>
        Rect GetScreenRect(FrameworkElement element)
        {
            if (Form.desktop == null)
            {
                Window parent = Form.GetAncestorOfType(element, typeof(Window)) as Window;
                Point pt = element.TranslatePoint(new Point(0, 0), parent);
                return new Rect(pt.X + parent.Left, pt.Y + parent.Top, element.ActualWidth, element.ActualHeight);
            }
            else
            {
                Point pt = element.TranslatePoint(new Point(0, 0), Form.desktop);
                return new Rect(pt.X, pt.Y, element.ActualWidth, element.ActualHeight);
            }
        }

        /// <summary>
        /// Returns an edge only when the point lies inside the dock site's rectangle. The checks
        /// run Top, Bottom, Left, Right with a 30-unit threshold, and the first that holds wins.
        /// </summary>
        Direction GetDirection(Point point)
        {
            ToolBarDockSite dockSite = DockSite;
            Rect bounds = GetScreenRect(dockSite);
            double threshold = 30;

            if (bounds.Contains(point))
            {
                if (point.Y > bounds.Y && bounds.Y - point.Y < threshold)
                    return Direction.Top;
                if (point.Y < bounds.Y + bounds.Height && bounds.Y + bounds.Height - point.Y < threshold)
                    return Direction.Bottom;
                if (point.X > bounds.X && bounds.X - point.X < threshold)
                    return Direction.Left;
                if (point.X < bounds.X + bounds.Height && bounds.X + bounds.Width - point.X < threshold)
                    return Direction.Right;
            }
            return Direction.None;
        }

        /// <summary>
        /// Chooses the axis by the larger component of the movement; a tie counts as vertical. On
        /// that axis it returns an allowed edge when the point moves toward the edge and lies
        /// strictly within 6 units of it on either side. Example: bounds Left 0, Right 800, point X
        /// 797 after 790 means moving right, and 794 &lt; 797 &lt; 800, so the result is Right if
        /// "Right" is allowed. A point exactly on an edge matches nothing.
        /// </summary>
        Direction GetDirection(Point point, Point lastPoint)
        {
            ToolBarDockSite dockSite = DockSite;
            Rect bounds = GetScreenRect(dockSite);
            double threshold = 6;
            bool movingHorizontally = (Math.Abs(point.X - lastPoint.X) > Math.Abs(point.Y - lastPoint.Y));

            if (movingHorizontally)
            {
                if (dockingOrientations.Contains("Right") && point.X > lastPoint.X &&
                    point.X < bounds.Right && point.X > bounds.Right - threshold)
                    return Direction.Right;

                if (dockingOrientations.Contains("Right") && point.X < lastPoint.X &&
                    point.X > bounds.Right && point.X < bounds.Right + threshold)
                    return Direction.Right;

                if (dockingOrientations.Contains("Left") && point.X > lastPoint.X &&
                    point.X < bounds.Left && point.X > bounds.Left - threshold)
                    return Direction.Left;

                if (dockingOrientations.Contains("Left") && point.X < lastPoint.X &&
                    point.X > bounds.Left && point.X < bounds.Left + threshold)
                    return Direction.Left;
            }
            else
            {
                if (dockingOrientations.Contains("Top") && point.Y > lastPoint.Y &&
                    point.Y < bounds.Top && point.Y > bounds.Top - threshold)
                    return Direction.Top;

                if (dockingOrientations.Contains("Top") && point.Y < lastPoint.Y &&
                    point.Y > bounds.Top && point.Y < bounds.Top + threshold)
                    return Direction.Top;

                if (dockingOrientations.Contains("Bottom") && point.Y > lastPoint.Y &&
                    point.Y < bounds.Bottom && point.Y > bounds.Bottom - threshold)
                    return Direction.Bottom;

                if (dockingOrientations.Contains("Bottom") && point.Y < lastPoint.Y &&
                    point.Y > bounds.Bottom && point.Y < bounds.Bottom + threshold)
                    return Direction.Bottom;
            }
            return Direction.None;
        }

        internal void ResizeToForm(Form form)
        {
        }

        /// <summary>
        /// Chooses the base style from the edge. FixedSingle draws its line on the side away from
        /// the docked edge: Top gets Bottom, Left gets Right, and a floating toolbar gets Bottom.
        /// Shaded uses the matching shaded variants, and a floating toolbar keeps plain Shaded. Any
        /// other style is passed through unchanged, and a direction outside these five leaves the
        /// base style as it was.
        /// </summary>
        void SetBaseDisplayStyle()
        {
            if (displayStyle == DisplayStyle.FixedSingle)
            {
                switch (direction)
                {
                    case Direction.None:
                        base.DisplayStyle = DisplayStyle.Bottom;
                        break;
                    case Direction.Top:
                        base.DisplayStyle = DisplayStyle.Bottom;
                        break;
                    case Direction.Bottom:
                        base.DisplayStyle = DisplayStyle.Top;
                        break;
                    case Direction.Left:
                        base.DisplayStyle = DisplayStyle.Right;
                        break;
                    case Direction.Right:
                        base.DisplayStyle = DisplayStyle.Left;
                        break;
                }
            }
            else if (displayStyle == DisplayStyle.Shaded)
            {
                switch (direction)
                {
                    case Direction.None:
                        base.DisplayStyle = DisplayStyle.Shaded;
                        break;
                    case Direction.Top:
                        base.DisplayStyle = DisplayStyle.BottomShaded;
                        break;
                    case Direction.Bottom:
                        base.DisplayStyle = DisplayStyle.TopShaded;
                        break;
                    case Direction.Left:
                        base.DisplayStyle = DisplayStyle.RightShaded;
                        break;
                    case Direction.Right:
                        base.DisplayStyle = DisplayStyle.LeftShaded;
                        break;
                }
            }
            else
                base.DisplayStyle = displayStyle;
        }

        void SetCursor(Point point)
        {
        }


        
        #region IEmulationControl Members

        /// <summary>
        /// Most control members below read and write through the Utils helpers, so the toolbar
        /// behaves like the other emulated controls.
        /// </summary>
        [Browsable(false)]
        public double Bottom
        {
            get
            {
                return Utils.GetBottom(this);
            }
            set
            {
                Utils.SetBottom(this, value);
            }
        }

        [Browsable(false)]
        public ControlList Controls
        {
            get
            {
                return controls;
            }
        }

        /// <summary>
        /// An explicitly set colour takes priority over the Utils lookup. The stored value is also
        /// what the DisplayStyle setter uses to paint the background.
        /// </summary>
        [Browsable(false)]
        [TypeConverter(typeof(System.Drawing.ColorConverter))]
        public System.Drawing.Color BackColor
        {
            get
            {
                if (!backColor.IsEmpty)
                    return backColor;
                return Utils.GetBackColor(this);
            }
            set
            {
                backColor = value;
                Utils.SetBackColor(this, value);
            }
        }

        [Browsable(false)]
        public bool Enabled
        {
            get
            {
                return Utils.GetEnabled(this);
            }
            set
            {
                Utils.SetEnabled(this, value);
            }
        }

        [Browsable(false)]
        public bool Focused { get; set; }

        [Browsable(false)]
        public System.Drawing.Font Font
        {
            get
            {
                return Utils.GetFont(this);
            }
            set
            {
                Utils.SetFont(this, value);
            }
        }

        /// <summary>
        /// Same pattern as BackColor: a colour set through this property overrides the value read
        /// from the element.
        /// </summary>
        [Browsable(false)]
        [TypeConverter(typeof(System.Drawing.ColorConverter))]
        public System.Drawing.Color ForeColor
        {
            get
            {
                if (!foreColor.IsEmpty)
                    return foreColor;
                return Utils.GetForeColor(this);
            }
            set
            {
                foreColor = value;
                Utils.SetForeColor(this, value);
            }
        }

        public string InternalName { get; set; }

        /// <summary>
        /// Reports a zero handle; no native window handle is created for this control.
        /// </summary>
        [Browsable(false)]
        public IntPtr Handle
        {
            get
            {
                return new IntPtr(0);
            }
        }

        [Browsable(false)]
        public bool IsDisposed { get; set; }

        [Browsable(false)]
        public double Left
        {
            get
            {
                return Utils.GetLeft(this);
            }
            set
            {
                Utils.SetLeft(this, value);
            }
        }

        [Browsable(false)]
        public IControl ParentControl
        {
            get
            {
                return Utils.GetParentControl(this);
            }
            set
            {
                Utils.SetParentControl(this, value);
            }
        }

        [Browsable(false)]
        public Form ParentForm
        {
            get { return FindForm(); }
        }

        [Browsable(false)]
        public double Right
        {
            get
            {
                return Utils.GetRight(this);
            }
            set
            {
                Utils.SetRight(this, value);
            }
        }

        [Browsable(false)]
        public System.Windows.Size Size
        {
            get
            {
                return Utils.GetSize(this);
            }
            set
            {
                Utils.SetSize(this, value);
            }
        }

        [Browsable(false)]
        public bool TabStop
        {
            get
            {
                return Utils.GetTabStop(this);
            }
            set
            {
                Utils.SetTabStop(this, value);
            }
        }

        [Browsable(false)]
        public virtual string Text
        {
            get
            {
                return Utils.GetText(this);
            }
            set
            {
                Utils.SetText(this, value);
            }
        }

        [Browsable(false)]
        public double Top
        {
            get
            {
                return Utils.GetTop(this);
            }
            set
            {
                Utils.SetTop(this, value);
            }
        }

        [Browsable(false)]
        public bool Visible
        {
            get
            {
                return Utils.GetVisible(this);
            }
            set
            {
                Utils.SetVisible(this, value);
            }
        }

        public void BringToFront()
        {
            Utils.BringToFront(this);
        }

        public void DoDragDrop(object value, System.Windows.DragDropEffects effects)
        {
            DragDrop.DoDragDrop(this, value, effects);
        }
        /// <summary>
        /// Only sets IsDisposed; no handlers are detached and no floating window is closed here.
        /// </summary>
        public void Dispose()
        {
            IsDisposed = true;
        }

        public Form FindForm()
        {
            return Form.FindForm(this);
        }

        /// <summary>
        /// Hide and Show both go through the Visible property, and so through Utils.SetVisible.
        /// </summary>
        public void Hide()
        {
            Visible = false;
        }

        public void Invalidate()
        {
        }

        public void Select()
        {
            Utils.Select(this);
        }

        protected void SetStyle(ControlStyles flag, bool value)
        {
        }

        public void Refresh()
        {
        }

        public void Show()
        {
            Visible = true;
        }

        public void Update()
        {
        }


        /// <summary>
        /// Empty virtual hooks; derived controls override them to supply behaviour.
        /// </summary>
        public virtual void OnClick(EventArgs e)
        {
        }

        public virtual void OnDragDrop(DragEventArgs arg)
        {
        }

        public virtual void OnDragEnter(DragEventArgs arg)
        {
        }

        public virtual void OnDragLeave(DragEventArgs arg)
        {
        }

        public virtual void OnDragOver(DragEventArgs arg)
        {
        }
        public virtual void OnDragStart(DragEventArgs arg)
        {
        }
        public virtual void OnGotFocus(EventArgs arg)
        {
        }
        public virtual void OnEnter(EventArgs arg)
        {
        }

        public virtual void OnGiveFeedback(GiveFeedbackEventArgs gfbevent)
        {
        }

        public virtual void OnLeave(EventArgs arg)
        {
        }
        public virtual void OnLostFocus(EventArgs arg)
        {
        }
        public virtual void OnKeyDown(KeyEventArgs args)
        {
        }

        public virtual void OnKeyPress(KeyEventArgs args)
        {
        }

        public virtual void OnKeyUp(KeyEventArgs args)
        {
        }

        public virtual void OnMouseDown(MouseEventArgs arg)
        {
        }
        public virtual void OnMouseEnter(EventArgs arg)
        {
        }

        public virtual void OnMouseMove(MouseEventArgs arg)
        {
        }

        public virtual void OnMouseUp(MouseEventArgs arg)
        {
        }

        public virtual void OnDoubleClick(EventArgs arg)
        {
        }

        public virtual void OnQueryContinueDrag(QueryContinueDragEventArgs args)
        {
        }

        public virtual void OnValidating(CancelEventArgs args)
        {
        }
        #endregion

        #region IControl Members

        /// <summary>
        /// The explicit IControl property forwards to the FrameworkElement ToolTip, so both views
        /// share a single value.
        /// </summary>
        object IControl.ToolTip
        {
            get
            {
                return this.ToolTip;
            }
            set
            {
                this.ToolTip = value;
            }
        }
        #endregion

        #endregion
    }
}
