/*
 * Lets a WPF toolbar sit in one of a form's four toolbar trays or float in its own window, and
 * lets the user drag it between those states. Dock and QueryDock map numeric codes to trays and
 * back: 0 is floating, 1 left, 2 top, 4 right and 8 bottom. Float takes the toolbar out of its
 * tray and hosts it either in a top-level ToolBarWindow or, when the form has a desktop, in a
 * ToolBarInternalWindow added to that desktop. The mouse handlers share startPoint and
 * flowPosition. A left press on a Rectangle records where it started, and moving past the system
 * drag distance captures the mouse. Dragging outside the tray floats the toolbar; while it floats,
 * each move either re-docks it through AddToTrayIfInIt or shifts its window by the mouse delta.
 * The IControl members forward to Utils helpers.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;
using Elmerio.TD.Runtime.Wpf.Emulation;
using Point = System.Windows.Point;
using Color = System.Drawing.Color;
using Font = System.Drawing.Font;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public class NamedToolBar : System.Windows.Controls.ToolBar, IToolBar, IControl, ILoaded
    {
        /// <summary>
        /// Point with both coordinates NaN, used as the "no position recorded" marker for
        /// startPoint and flowPosition.
        /// </summary>
        private static Point invalidPoint = new Point(Double.NaN, Double.NaN);
        /// <summary>
        /// Screen position of the press that may start a drag, then of each later drag step. Move
        /// handlers subtract it from the current mouse position to get the distance to move.
        /// </summary>
        private Point startPoint = invalidPoint;
        /// <summary>
        /// Last known floating location: set by Float to the requested point, and by mouse-up to
        /// the host window's left/top, or to invalidPoint when the parent is not a tool window.
        /// </summary>
        private Point flowPosition = invalidPoint;
        private ControlList controls;



        static NamedToolBar()
        {
            // Sets the default style key to typeof(Canvas), so the implicit style WPF looks up for
            // this control is the one keyed by Canvas, not the ToolBar theme style.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(NamedToolBar), new FrameworkPropertyMetadata(typeof(Canvas)));
        }

        public NamedToolBar()
        {
            this.controls = new ControlList(this);
            Application.InitializeStyle(this);
            this.Background = Brushes.Transparent;
            // This handler drives the whole drag state machine: starting a drag, floating out of a
            // tray, and moving or re-docking while floating.
            this.PreviewMouseMove += new MouseEventHandler(NamedToolBar_PreviewMouseMove);
            // Keeps an internal host window sized to the toolbar whenever the toolbar's size
            // changes.
            this.SizeChanged +=new SizeChangedEventHandler(NamedToolBar_SizeChanged);
        }


        #region IToolBar
        /// <summary>
        /// Window hosting the toolbar while it floats, and null while it is docked. Dock and
        /// AddToTrayIfInIt close it and clear it before adding the toolbar to a tray.
        /// </summary>
        public IToolBarWindow ToolBarWindow { get; set; }
        public String BaseTypeName { get; set; }
        /// <summary>
        /// Always false, and assignments are ignored, so a ToolBarWindow built for this toolbar is
        /// never resizable.
        /// </summary>
        public bool Resizable { get { return false; } set { } }
        public String StatusText { get; set; }

        /// <summary>
        /// Owning form whose trays and desktop are used by Dock, Float and AddToTrayIfInIt. It must
        /// be set before any of them runs.
        /// </summary>
        internal Form Form { get; set; }

        public void Loaded()
        {
        }

        /// <summary>
        /// Code 0 floats the toolbar at floatPos (screen coordinates). Codes 2, 1, 4 and 8 pick the
        /// top, left, right or bottom tray, and any other code does nothing. For example, Dock(4,
        /// p) closes any floating window, removes the toolbar from its current tray and adds it to
        /// RightToolbarTray; p is ignored.
        /// </summary>
        public void Dock(long orientation, Point floatPos)
        {
            NamedToolBarTray targetTray = null;
            if (orientation == 0)
            {
                // Already floating: the existing window is left where it is and floatPos is not
                // used.
                if (ToolBarWindow != null) return;
                Float(floatPos);
            }
            else if (orientation == 2) targetTray = Form.TopToolbarTray;
            else if (orientation == 1) targetTray = Form.LeftToolbarTray;
            else if (orientation == 4) targetTray = Form.RightToolbarTray;
            else if (orientation == 8) targetTray = Form.BottomToolbarTray;

            if (targetTray != null)
            {
                if (ToolBarWindow != null)
                {
                    ToolBarWindow.CloseAndReleaseToolBar();
                    ToolBarWindow = null;
                }
                // The toolbar must leave its old tray first, because a WPF element can have only
                // one logical parent at a time.
                if (Parent != null)
                {
                    (Parent as ToolBarTray).ToolBars.Remove(this);
                }
                targetTray.Add(this);
            }
        }
        /// <summary>
        /// Returns the Dock codes for the tray the toolbar is in, e.g. Dock.Left gives 1, and 0
        /// when floating or in no NamedToolBarTray. It looks one level above a ToolBarTray parent
        /// and otherwise tests the parent itself. xPos and yPos are neither read nor written.
        /// </summary>
        public long QueryDock(ref long xPos, ref long yPos)
        {
            DependencyObject parent = (Parent is ToolBarTray) ? (Parent as ToolBarTray).Parent : Parent;
            NamedToolBarTray tray = parent as NamedToolBarTray;
            if (tray != null)
            {
                switch (tray.Dock)
                {
                    case System.Windows.Controls.Dock.Top:
                        return 2;
                    case System.Windows.Controls.Dock.Bottom:
                        return 8;
                    case System.Windows.Controls.Dock.Left:
                        return 1;
                    case System.Windows.Controls.Dock.Right:
                        return 4;
                }
            }

            return 0;
        }

        /// <summary>
        /// Docks the floating toolbar when the screen point is inside the form and either over a
        /// tray or within 10 units of a form edge in form coordinates. Sides are tested top, left,
        /// bottom, then right, so a point 5 units from both the top and left edges goes to the top
        /// tray. Returns true only when it docked, and needs ToolBarWindow to be set in that case.
        /// </summary>
        private bool AddToTrayIfInIt(Point mousePos)
        {
            NamedToolBarTray tray = null;
            if (Utils.GetScreenRect(Form).Contains(mousePos))
            {
                Point relMouse = Form.PointFromScreen(mousePos);

                if (Form.TopToolbarTray.Contains(mousePos) || relMouse.Y < 10)
                {
                    tray = Form.TopToolbarTray;
                }
                else if (Form.LeftToolbarTray.Contains(mousePos) || relMouse.X < 10)
                {
                    tray = Form.LeftToolbarTray;
                }
                else if (Form.BottomToolbarTray.Contains(mousePos) || relMouse.Y > Form.ActualHeight - 10)
                {
                    tray = Form.BottomToolbarTray;
                }
                else if (Form.RightToolbarTray.Contains(mousePos) || relMouse.X > Form.ActualWidth - 10)
                {
                    tray = Form.RightToolbarTray;
                }
            }
            if (tray != null)
            {
                ToolBarWindow.CloseAndReleaseToolBar();
                ToolBarWindow = null;
                tray.Add(this);
                return true;
            }
            return false;
        }
        #endregion

        #region floating and docking
        
        /// <summary>
        /// point is in screen coordinates. The toolbar is removed from its tray before a window
        /// takes it as content, since it can have only one parent.
        /// </summary>
        internal void Float(Point point)
        {
            ToolBarTray tray = Parent as ToolBarTray;
            if (tray != null)
            {
                tray.ToolBars.Remove(this);
            }

            flowPosition = point;

            if (Form.desktop == null)
            {
                // With no desktop, the toolbar floats in a top-level window placed directly at the
                // screen point.
                ToolBarWindow window = new ToolBarWindow(this) { Left = point.X, Top = point.Y };
                window.Open();
                return;
            }

            // Internal windows are positioned within the desktop, so the screen point is converted
            // to desktop coordinates.
            point = Form.desktop.PointFromScreen(point);

            ToolBarInternalWindow iwindow = new ToolBarInternalWindow(this) 
                                            {
                                                WindowLeft = point.X, 
                                                WindowTop = point.Y 
                                            };

            // Dragging the internal window by its own surface moves it and checks for re-docking
            // through HandlePreviewToolBarWindowMouseMove.
            iwindow.PreviewMouseMove += new MouseEventHandler(HandlePreviewToolBarWindowMouseMove);
            Form.desktop.AddWindow(iwindow);
            iwindow.Open();
        }     

        /// <summary>
        /// Called by the host window when it moves. A move that did not come from a captured
        /// toolbar drag, such as dragging the window's title bar, can still dock the toolbar when
        /// the mouse ends over a tray.
        /// </summary>
        public void WindowLocationChanged()
        {
            if (!IsMouseCaptured && IsLoaded) AddToTrayIfInIt(Utils.GetMousePosition());
        }

        protected override void OnPreviewMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            // Only a press whose original source is a Rectangle arms a drag. A press on any other
            // element resets startPoint.
            startPoint = (e.OriginalSource is Rectangle) ? Utils.GetMousePosition() : invalidPoint;
            base.OnPreviewMouseLeftButtonDown(e);
        }

        /// <summary>
        /// Ends a drag. It releases capture, restores the cursor, remembers the host window's
        /// position and clears startPoint.
        /// </summary>
        protected override void OnPreviewMouseLeftButtonUp(MouseButtonEventArgs e)
        {
            if (IsMouseCaptured)
            {
                ReleaseMouseCapture();
                Cursor = Cursors.Arrow;
                IToolBarWindow toolwindow = Parent as IToolBarWindow;
                flowPosition = toolwindow == null ? invalidPoint : new Point(toolwindow.WindowLeft, toolwindow.WindowTop);
                startPoint = invalidPoint;
            }
            base.OnPreviewMouseLeftButtonUp(e);
        }

        /// <summary>
        /// Three cases: captured in a tray (float once outside it), captured while floating
        /// (re-dock or move), and not captured but armed (capture once past the drag threshold).
        /// </summary>
        private void NamedToolBar_PreviewMouseMove(object sender, System.Windows.Input.MouseEventArgs e)
        {
            Point position = Utils.GetMousePosition();
            if (IsMouseCaptured)
            {
                if (Parent is ToolBarTray)
                {
                    ToolBarTray tray = Parent as ToolBarTray;
                    // Once the mouse leaves the tray's screen rectangle, the toolbar floats. The
                    // offsets put the cursor inside the new window's client area. For example,
                    // with the mouse at (300,200), BorderWidth 1 and CaptionHeight 23, the window
                    // goes to (294,167).
                    if (!Utils.GetScreenRect(tray).Contains(position))
                    {
                        Point p = new Point();
                        p.X = position.X - 5 - SystemParameters.BorderWidth;
                        p.Y = position.Y - 10 - SystemParameters.CaptionHeight;
                        Float(p);

                        // Tracking restarts from the current point, and capture is taken again so
                        // the drag continues with the toolbar in its new window.
                        startPoint = position;
                        CaptureMouse();
                    }
                }
                else if (startPoint != position)
                {
                    // If the mouse is not over a tray, the window moves by the delta since the
                    // last step. For example, from (100,100) to (104,97) it moves 4 right and 3
                    // up.
                    if (!AddToTrayIfInIt(position))
                    {
                        Vector distance = position - startPoint;
                        ToolBarWindow.WindowLeft += distance.X;
                        ToolBarWindow.WindowTop += distance.Y;
                    }
                    startPoint = position;
                }
            }
            else if (startPoint != invalidPoint)
            {
                // Capture starts only while the left button is held and the move exceeds the
                // system minimum drag distance on either axis, so small jitters during a click do
                // not start a drag.
                Vector v = startPoint - position;
                if (e.LeftButton == MouseButtonState.Pressed)
                {
                    if (Math.Abs(v.X) > SystemParameters.MinimumHorizontalDragDistance || Math.Abs(v.Y) > SystemParameters.MinimumVerticalDragDistance)
                    {
                        CaptureMouse();
                        Cursor = Cursors.SizeAll;
                    }
                }
            }
        }
        #endregion
        /// <summary>
        /// The internal host window is kept 4 units wider and 35 taller than the toolbar to leave
        /// room for its frame and title area. ToolBarDockSite.Float uses the same margins.
        /// </summary>
        private void NamedToolBar_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            if (Parent is ToolBarInternalWindow)
            {
                ToolBarInternalWindow window = Parent as ToolBarInternalWindow;
                window.Width = Width + 2 + 2;
                window.Height = Height + 35;
            }
        }

        /// <summary>
        /// While the internal window holds capture with the left button down, it moves by the mouse
        /// offset from its LastPoint. It then checks for re-docking at the new location.
        /// </summary>
        private void HandlePreviewToolBarWindowMouseMove(Object sender, System.Windows.Input.MouseEventArgs arg)
        {
            if (ToolBarWindow.IsMouseCaptured && arg.LeftButton == MouseButtonState.Pressed)
            {
                IToolBarWindow window = ToolBarWindow;
                Point currentWindowPoint = arg.GetPosition(window as ToolBarInternalWindow);
                double diffX = currentWindowPoint.X - (window as ToolBarInternalWindow).LastPoint.X;
                double diffY = currentWindowPoint.Y - (window as ToolBarInternalWindow).LastPoint.Y;
                ToolBarWindow.WindowLeft += diffX;
                ToolBarWindow.WindowTop += diffY;
                if (Form.desktop != null) WindowLocationChanged();
            }
        }


        #region properties
        public String InternalName { get; set; }
        public bool FontUnderline { get; set; }
        public bool FontStrikethrough { get; set; }

        #endregion

        #region IControl

        /// <summary>
        /// Derived from Top plus ActualHeight. Setting it moves Top so the bottom edge lands on the
        /// value: with a height of 30, Bottom = 100 gives Top = 70.
        /// </summary>
        [Browsable(false)]
        public double Bottom
        {
            get { return Utils.GetTop(this) + ActualHeight; }
            set { Utils.SetTop(this, value - ActualHeight); }
        }

        [Browsable(false)]
        public ControlList Controls { get { return controls; } }

        [Browsable(false)]        
        [TypeConverter(typeof(System.Drawing.ColorConverter))]
        public Color BackColor
        {
            get { return Utils.GetBackColor(this); }
            set { Utils.SetBackColor(this, value); }
        }

        [Browsable(false)]
        public Boolean Enabled
        {
            get { return Utils.GetEnabled(this); }
            set { Utils.SetEnabled(this, value); }
        }

        [Browsable(false)]
        public Boolean Focused { get; set; }

        [Browsable(false)]
        public Font Font
        {
            get { return Utils.GetFont(this); }
            set { Utils.SetFont(this, value); }
        }

        [Browsable(false)]
        [TypeConverter(typeof(System.Drawing.ColorConverter))]
        public Color ForeColor
        {
            get { return Utils.GetForeColor(this); }
            set { Utils.SetForeColor(this, value); }
        }

        /// <summary>
        /// Always zero: this WPF element has no native window handle of its own.
        /// </summary>
        [Browsable(false)]
        public IntPtr Handle { get { return (IntPtr)0; } }

        [Browsable(false)]
        public Boolean IsDisposed { get; set; }

        [Browsable(false)]
        public double Left
        {
            get { return Utils.GetLeft(this); }
            set { Utils.SetLeft(this, value); }
        }

        [Browsable(false)]
        public IControl ParentControl
        {
            get { return Utils.GetParentControl(this); }
            set { Utils.SetParentControl(this, value); }
        }

        [Browsable(false)]
        public Form ParentForm { get { return FindForm(); } }

        [Browsable(false)]
        public double Right
        {
            get { return Utils.GetRight(this); }
            set { Utils.SetRight(this, value); }
        }

        [Browsable(false)]
        public System.Windows.Size Size
        {
            get { return Utils.GetSize(this); }
            set { Utils.SetSize(this, value); }
        }

        [Browsable(false)]
        public bool TabStop
        {
            get { return Utils.GetTabStop(this); }
            set { Utils.SetTabStop(this, value); }
        }

        [Browsable(false)]
        public virtual String Text
        {
            get { return Utils.GetText(this); }
            set { Utils.SetText(this, value); }
        }

        [Browsable(false)]
        public double Top
        {
            get { return Utils.GetTop(this); }
            set { Utils.SetTop(this, value); }
        }

        [Browsable(false)]
        public Boolean Visible
        {
            get { return Utils.GetVisible(this); }
            set { Utils.SetVisible(this, value); }
        }

        public void BringToFront()
        {
            Utils.BringToFront(this);
        }

        public void DoDragDrop(Object value, DragDropEffects effects)
        {
            System.Windows.DragDrop.DoDragDrop(this, value, effects);
        }

        /// <summary>
        /// Only sets IsDisposed. No resources are released and the toolbar stays in its tray or
        /// window.
        /// </summary>
        public void Dispose()
        {
            IsDisposed = true;
        }

        /// <summary>
        /// Finds the owning form through Form.FindForm; ParentForm returns the same result.
        /// </summary>
        public Form FindForm()
        {
            return Form.FindForm(this);
        }

        /// <summary>
        /// Hide and Show only toggle Visible, which is routed through Utils.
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

        protected void SetStyle(ControlStyles flag, Boolean value)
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
        #endregion

        #region IEventHandling
        /// <summary>
        /// Empty virtual hooks that subclasses can override.
        /// </summary>
        public virtual void OnClick(System.EventArgs e) { }
        public virtual void OnDragDrop(DragEventArgs arg) { }
        public virtual void OnDragEnter(DragEventArgs arg) { }
        public virtual void OnDragLeave(DragEventArgs arg) { }
        public virtual void OnDragOver(DragEventArgs arg) { }
        public virtual void OnDragStart(DragEventArgs arg) { }
        public virtual void OnGotFocus(System.EventArgs arg) { }
        public virtual void OnEnter(System.EventArgs arg) { }
        public virtual void OnGiveFeedback(GiveFeedbackEventArgs gfbevent) { }
        public virtual void OnLeave(System.EventArgs arg) { }
        public virtual void OnLostFocus(System.EventArgs arg) { }
        public virtual void OnKeyDown(KeyEventArgs args) { }
        public virtual void OnKeyPress(KeyEventArgs args) { }
        public virtual void OnKeyUp(KeyEventArgs args) { }
        public virtual void OnMouseDown(MouseEventArgs arg) { }
        public virtual void OnMouseEnter(System.EventArgs arg) { }
        public virtual void OnMouseMove(MouseEventArgs arg) { }
        public virtual void OnMouseUp(MouseEventArgs arg) { }
        public virtual void OnDoubleClick(System.EventArgs arg) { }
        public virtual void OnQueryContinueDrag(QueryContinueDragEventArgs args) { }
        public virtual void OnValidating(System.ComponentModel.CancelEventArgs args) { }

        #endregion

        #region IToolBar, IControl
        /// <summary>
        /// Explicit IControl members that forward to the inherited WPF TabIndex and ToolTip
        /// properties.
        /// </summary>
        int IControl.TabIndex
        {
            get { return TabIndex; }
            set { TabIndex = value; }
        }
        object IControl.ToolTip
        {
            get { return ToolTip; }
            set { ToolTip = value; }
        }
        #endregion
    }
}
