/*
 * Hosts an emulated Form inside an Actipro WindowControl placed on a canvas, and exposes it to
 * callers through IFormContainer. The preview mouse handlers capture the mouse on a press over an
 * edge or the title bar, and later moves resize or drag the window by changing its canvas position
 * and size. Changes to canvas position are forwarded to the form's dock site, and size changes
 * refit the form inside the window chrome. Initialize builds the content, sizes the window, parks
 * it off screen until MoveOnScreen, and routes the window's input events to the form. The same
 * file also holds a floating toolbar window built on BrowserForm, an etched toolbar separator and
 * a bordered toolbar tray.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;

using ActiproSoftware.Windows.Controls.Docking;
using ActiproSoftware.Windows.Controls.Docking.Primitives;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
   public class BrowserForm : WindowControl, IFormContainer
   {
      /// <summary>
      /// Fallback icon path, used when the wrapped form has no icon of its own and by the
      /// parameterless constructor.
      /// </summary>
      private const string DEFAULT_ICON = "images\\Vallara.ico";

      /// <summary>
      /// Serves three purposes: it is the width of the left-edge grab zone (the other edges use 4),
      /// the minimum width in a resize, and the horizontal chrome added around the form.
      /// </summary>
      internal const int BORDER_WIDTH = 10;
      /// <summary>
      /// Presses with Y between 0 and this value count as title bar presses. Initialize also adds
      /// it, plus 7, to the form height.
      /// </summary>
      internal const int TITLE_BAR_HEIGHT = 38;
      /// <summary>
      /// Backing field for ShowInTaskbar.
      /// </summary>
      private bool showInToolbar = true;

      private Form formContent;
      /// <summary>
      /// Pointer position relative to this window, set when a drag starts and again on each drag
      /// move. It is protected so that ToolBarInternalWindow can expose it through LastPoint.
      /// </summary>
      protected Point lastPoint;
      /// <summary>
      /// Pointer position in parent coordinates. Drag deltas are measured against it because the
      /// window itself moves, so coordinates relative to the window would shift along with it.
      /// </summary>
      private Point lastParentPoint;

      /// <summary>
      /// Sequential instance number taken from the static counter below, so the first instance gets
      /// 0.
      /// </summary>
      internal int objId;

      private static int nextId;

      /// <summary>
      /// Hit-test results recorded at mouse down. During the captured drag they decide which edges
      /// move or whether the whole window moves.
      /// </summary>
      bool mouseDownOnLeft;
      bool mouseDownOnRight;
      bool mouseDownOnTop;
      bool mouseDownOnBottom;
      bool mouseDownOnTitle;
      bool capturing;

      /// <summary>
      /// Position saved by MoveOffScreen and put back by MoveOnScreen.
      /// </summary>
      private double savedTop;
      private double savedLeft;
      private bool offScreen;

      public BrowserForm()
      {
         objId = nextId++;

         this.SizeChanged += new SizeChangedEventHandler(InternalWindow_SizeChanged);
         Icon = Utils.GetImageSource(DEFAULT_ICON);
         IsToolBar = false;

         HasRestoreButton = true;
      }

      /// <summary>
      /// Wraps the given form: copies its title and icon, binds Background to the form's Background
      /// so the window follows it, and under the Aero theme swaps in glass resources.
      /// </summary>
      public BrowserForm(Form form)
      {
         showInToolbar = true;

         Binding binding = new Binding("Background");
         System.Drawing.Image img = form.Icon;
         formContent = form;

         objId = nextId++;

         Title = formContent.Title;

         this.SizeChanged += new SizeChangedEventHandler(InternalWindow_SizeChanged);
         IsToolBar = false;

         // A form without an icon falls back to DEFAULT_ICON. Otherwise the System.Drawing image
         // is converted to a WPF image source.
         Icon = img == null ? Utils.GetImageSource(DEFAULT_ICON) : Utils.GetIconSource(img);
         HasRestoreButton = true;

         binding.Source = form;
         SetBinding(Control.BackgroundProperty, binding);

         if (Application.IsAeroTheme)
         {
            // The two key arrays are read in parallel by index. Each Actipro window resource key
            // gets the glass resource at the same position.
            for (int i = 0; i < Form.actiproWindowKeys.Length; i++)
               Resources[Form.actiproWindowKeys[i]] = System.Windows.Application.Current.TryFindResource(Form.glassWindowKeys[i]);
         }
      }

      internal bool IsToolBar
      {
         get; set;
      }

      /// <summary>
      /// The left zone is BORDER_WIDTH wide, so with a width of 10, X = -9 through 9 counts as the
      /// left edge.
      /// </summary>
      bool IsOnLeftEdge(Point point)
      {
         return Math.Abs(point.X) < BrowserForm.BORDER_WIDTH;
      }

      bool IsOnTopEdge(Point point)
      {
         return Math.Abs(point.Y) < 4;
      }

      bool IsOnRightEdge(Point point)
      {
         // Measured from ActualWidth. For a 300-wide window, X = 297 lies within 4 of the right
         // edge.
         return Math.Abs(ActualWidth - point.X) < 4;
      }

      bool IsOnBottomEdge(Point point)
      {
         return Math.Abs(ActualHeight - point.Y) < 4;
      }

      bool IsOnTitleBar(Point point)
      {
         // Strictly between 0 and 38. This overlaps the top-edge zone for small Y, and the move
         // handler resolves that overlap in favour of resizing.
         return point.Y > 0 && point.Y < BrowserForm.TITLE_BAR_HEIGHT;
      }

      internal BrowserForm ToolBarWindow
      {
         get; set;
      }

      internal BrowserForm Owner
      {
         get; set;
      }

      internal Rect RealRestoreBounds
      {
         get; set;
      }

      internal Form Form
      {
         get
         {
            return formContent;
         }
      }

      internal BrowserDesktop Desktop
      {
         get; set;
      }

      internal bool ShowInTaskbar
      {
         get
         {
            return showInToolbar;
         }

         set
         {
            showInToolbar = value;
         }
      }

      /// <summary>
      /// Records all five hit tests and starts a drag only for a single click in Normal state,
      /// outside title bar buttons and outside any rafting window. When a drag starts, the press is
      /// not passed to base, so WindowControl never sees it.
      /// </summary>
      protected override void OnPreviewMouseDown(MouseButtonEventArgs e)
      {
         Point point = e.GetPosition(this);
         // Null unless the press landed inside a TitleBarButton. This lets the minimize, maximize
         // and close buttons keep their default handling.
         TitleBarButton button = Form.GetAncestorOfType(e.OriginalSource, typeof(TitleBarButton)) as TitleBarButton;

         mouseDownOnBottom = IsOnBottomEdge(point);
         mouseDownOnTop = IsOnTopEdge(point);
         mouseDownOnLeft = IsOnLeftEdge(point);
         mouseDownOnRight = IsOnRightEdge(point);
         mouseDownOnTitle = IsOnTitleBar(point);

         if (button == null && e.ClickCount == 1 && WindowState == WindowState.Normal && !Form.HasAncestorOfType(e.OriginalSource, typeof(IRaftingWindow)))
         {
            if (mouseDownOnLeft || mouseDownOnRight || mouseDownOnTop || mouseDownOnBottom || mouseDownOnTitle)
            {
               lastParentPoint = e.GetPosition(Parent as IInputElement);
               lastPoint = e.GetPosition(this);

               capturing = true;
               CaptureMouse();
               capturing = false;
               return;
            }
         }

         base.OnPreviewMouseDown(e);
      }

      /// <summary>
      /// Ends a drag started in OnPreviewMouseDown: releases capture, resets the cursor, and stores
      /// the final canvas position and size as RealRestoreBounds. Releases not tied to a capture go
      /// to base.
      /// </summary>
      protected override void OnPreviewMouseUp(MouseButtonEventArgs e)
      {
         if (IsMouseCaptured)
         {
            ReleaseMouseCapture();
            Cursor = Cursors.Arrow;
            RealRestoreBounds = new Rect(Canvas.GetLeft(this), Canvas.GetTop(this), Width, Height);
         }
         else
            base.OnPreviewMouseUp(e);
      }

      /// <summary>
      /// While the left button is held during a capture, applies the pointer delta in parent
      /// coordinates. A left or top drag moves that edge and changes the size by the opposite
      /// amount, so the far edge stays put. A right or bottom drag only grows or shrinks the size.
      /// A title bar drag moves the whole window. Toolbar windows skip this path.
      /// </summary>
      protected override void OnPreviewMouseMove(System.Windows.Input.MouseEventArgs e)
      {
         Point point = e.GetPosition(this);

         if (IsMouseCaptured && e.LeftButton == MouseButtonState.Pressed && !IsToolBar)
         {
            Point position = e.GetPosition(Parent as IInputElement);
            double width = ActualWidth;
            double height = ActualHeight;

            double dx = position.X - lastParentPoint.X;
            double dy = position.Y - lastParentPoint.Y;
            bool isResized = false;

            if (mouseDownOnLeft)
            {
               // Example: with ActualWidth 300 and dx = +20, newWidth is 280 and Left grows by 20,
               // so the right edge does not move.
               double newWidth = ActualWidth - dx;
               double minWidth = double.IsNaN(MinWidth) ? 0 : MinWidth;

               if (newWidth > BrowserForm.BORDER_WIDTH && newWidth > minWidth && formContent.Resizable)
               {
                  Canvas.SetLeft(this, Canvas.GetLeft(this) + dx);
                  this.Width = newWidth;
                  width = newWidth;
               }
               // Set even when the limits block the change. A press that started on the left edge
               // therefore never falls through to moving the window.
               isResized = true;
            }
            else if (mouseDownOnRight && formContent.Resizable)
            {
               // Width is clamped to BORDER_WIDTH. For a 100-wide window, dx = -95 gives 10, not
               // 5.
               this.Width = Math.Max(BrowserForm.BORDER_WIDTH, this.Width + dx);
               width = Math.Max(BrowserForm.BORDER_WIDTH, width + dx);
               isResized = true;
            }

            if (mouseDownOnTop)
            {
               double newHeight = ActualHeight - dy;
               double minHeight = double.IsNaN(MinHeight) ? 0 : MinHeight;

               // The height floor is 40, together with MinHeight, and the form must be resizable.
               if (newHeight > 40 && newHeight > minHeight && formContent.Resizable)
               {
                  Canvas.SetTop(this, Canvas.GetTop(this) + dy);
                  this.Height = newHeight;
                  this.Height = newHeight;
               }
               isResized = true;
            }
            else if (mouseDownOnBottom && formContent.Resizable)
            {
               this.Height = Math.Max(40, this.Height + dy);
               height = Math.Max(40, height + dy);
               isResized = true;
            }

            if (!isResized && mouseDownOnTitle)
            {
               // The new top is clamped at -BORDER_WIDTH, so the window can be pushed at most 10
               // units above the canvas.
               double y = Math.Max(-BrowserForm.BORDER_WIDTH, Canvas.GetTop(this) + dy);
               Canvas.SetLeft(this, Canvas.GetLeft(this) + dx);
               Canvas.SetTop(this, y);
            }

            // Both points advance on every move, so each delta is measured from the previous move
            // rather than from the original press.
            lastPoint = point;
            lastParentPoint = position;

            e.Handled = true;
         }
         else
         {
            // When no drag is running, the cursor shape follows what the pointer is hovering over.
            SetCursor(point);
            base.OnMouseMove(e);
         }
      }

      protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
      {
         base.OnPropertyChanged(e);

         if (e.Property == WindowControl.WindowStateProperty)
         {
            // Any change to a state other than Minimized lets the desktop refit the window.
            if (WindowState != WindowState.Minimized && Desktop != null)
               Desktop.AdjustWindowSize(this);
         }
         else if (e.Property == Canvas.TopProperty)
         {
            double dy;

            double? oldValue = e.OldValue as double?;

            // A NaN or missing old value means the position was unset before. Those changes are
            // not forwarded, so the dock site only gets real deltas. For example, Top going from
            // 100 to 130 calls DockSiteMoved(0, 30).
            if (oldValue.HasValue && !double.IsNaN(oldValue.Value) && formContent != null && formContent.dockSite != null)
            {
               dy = (double)e.NewValue - (double)e.OldValue;
               formContent.dockSite.DockSiteMoved(0, dy);
            }
         }
         else if (e.Property == Canvas.LeftProperty)
         {
            double dx;

            double? oldValue = e.OldValue as double?;

            if (oldValue.HasValue && !double.IsNaN(oldValue.Value) && formContent != null && formContent.dockSite != null)
            {
               dx = (double)e.NewValue - (double)e.OldValue;
               formContent.dockSite.DockSiteMoved(dx, 0);
            }
         }
      }

      internal void Rearrange()
      {
         Rearrange(new Size(this.ActualWidth, this.ActualHeight));
      }

      /// <summary>
      /// Fits the form inside the window by subtracting BORDER_WIDTH horizontally, 35 vertically,
      /// and the status bar height when it is visible, with both results clamped to BORDER_WIDTH.
      /// Example: a 400x300 window with a 22-high status bar gives a 390x243 form. Nothing happens
      /// without a form.
      /// </summary>
      private void Rearrange(Size size)
      {
         if (formContent != null)
         {
            double width = size.Width - BrowserForm.BORDER_WIDTH;
            double height = size.Height - 35;

            if (formContent.statusBar.Visibility == Visibility.Visible)
            {
               height -= formContent.statusBar.ActualHeight;
            }

            formContent.Height = Math.Max(height, BrowserForm.BORDER_WIDTH);
            formContent.Width = Math.Max(width, BrowserForm.BORDER_WIDTH);

            Utils.GetTree(this, 0);
         }
      }

      /// <summary>
      /// Runs on every size change, including each drag step, so the form keeps fitting the window.
      /// </summary>
      private void InternalWindow_SizeChanged(object sender, SizeChangedEventArgs e)
      {
         Rearrange(e.NewSize);
      }

      /// <summary>
      /// Outside the Maximized state, sizes the window from the form. Width is form width + 2*10 +
      /// 2, so 300 gives 322. Height is the form's InitialHeight plus the status bar Height when it
      /// is visible.
      /// </summary>
      internal void AdjustSizeToForm()
      {
         if (WindowState != WindowState.Maximized)
         {
            double actualheight = formContent.InitialHeight;

            if (formContent.statusBar.Visibility == Visibility.Visible)
            {
               actualheight += formContent.statusBar.Height;
            }

            this.Width = formContent.Width + 2 * BrowserForm.BORDER_WIDTH + 2;
            this.Height = actualheight;
         }
      }

      /// <summary>
      /// Hides the window by moving it to -2000, -2000. The offScreen guard stops a second call
      /// from saving -2000 over the real position.
      /// </summary>
      internal void MoveOffScreen()
      {
         if (!offScreen)
         {
            savedLeft = Left;
            savedTop = Top;
            Left = -2000;
            Top = -2000;
            offScreen = true;
         }
      }

      /// <summary>
      /// Restores the position saved by MoveOffScreen, and does nothing if the window was not moved
      /// off.
      /// </summary>
      internal void MoveOnScreen()
      {
         if (offScreen)
         {
            Left = savedLeft;
            Top = savedTop;
            offScreen = false;
         }
      }

      /// <summary>
      /// Corner tests come before single-edge tests so that corners get diagonal cursors. Top-left
      /// and bottom-right use SizeNWSE, the other two corners use SizeNESW.
      /// </summary>
      private void SetCursor(Point point)
      {
         if (IsOnLeftEdge(point) && IsOnTopEdge(point))
            Cursor = Cursors.SizeNWSE;
         else if (IsOnRightEdge(point) && IsOnTopEdge(point))
            Cursor = Cursors.SizeNESW;
         else if (IsOnLeftEdge(point) && IsOnBottomEdge(point))
            Cursor = Cursors.SizeNESW;
         else if (IsOnRightEdge(point) && IsOnBottomEdge(point))
            Cursor = Cursors.SizeNWSE;
         else if (IsOnLeftEdge(point) || IsOnRightEdge(point))
            Cursor = Cursors.SizeWE;
         else if (IsOnTopEdge(point) || IsOnBottomEdge(point))
            Cursor = Cursors.SizeNS;
         else if (IsOnTitleBar(point))
            Cursor = Cursors.Arrow;
         else
            Cursor = Cursors.Arrow;
      }

      #region IFormContainer interface implementation.

      bool IFormContainer.Activate()
      {
         return base.Activate();
      }

      double IFormContainer.ActualHeight
      {
         get { return base.ActualHeight; }
      }

      double IFormContainer.ActualWidth
      {
         get { return base.ActualWidth; }
      }

      void IFormContainer.AdjustSizeToForm()
      {
         this.AdjustSizeToForm();
      }

      /// <summary>
      /// Closes through WindowControl and reports true in every case.
      /// </summary>
      bool IFormContainer.Close()
      {
         base.Close();
         return true;
      }

      ParentFormType IFormContainer.FormType
      {
         get { return ParentFormType.BrowserForm; }
      }

      /// <summary>
      /// The setter only replaces the field. The Background binding and event handlers made earlier
      /// stay on the previous form.
      /// </summary>
      Form IFormContainer.FormContent
      {
         get
         {
           return formContent; 
         }
         set
         {
           formContent = value; 
         }
      }

      double IFormContainer.Height
      {
         get
         {
            return base.Height;
         }
         set
         {
            base.Height = value;
         }
      }

      ImageSource IFormContainer.Icon
      {
         get
         {
            return base.Icon;
         }
         set
         {
            base.Icon = value;
         }
      }

      /// <summary>
      /// Sets the canvas position to 0,0, sizes the window from the form plus chrome, and copies
      /// the title and caption button settings. It then puts the form and its status bar into a
      /// LayoutGrid as content. AdjustSizeToForm then replaces the first size, and MoveOffScreen
      /// saves the position and parks the window until MoveOnScreen. Finally, the window's preview
      /// input, focus, size and drag events are routed to the form, so the form also receives input
      /// over the chrome.
      /// </summary>
      void IFormContainer.Initialize(Form parent)
      {
         Canvas.SetLeft(this, 0);
         Canvas.SetTop(this, 0);
         LayoutGrid layoutGrid = new LayoutGrid(Brushes.Purple) { Margin = new Thickness(0) };

         Desktop = Form.desktop;

         Width = parent.Width + BrowserForm.BORDER_WIDTH;
         // First estimate: a 300-high form gives 345. AdjustSizeToForm below replaces it.
         Height = parent.Height + (BrowserForm.TITLE_BAR_HEIGHT + 7);
         Title = parent.Text ?? string.Empty;

         // A dialog appears in the taskbar only when it has no owner. Any other form follows its
         // own ShowInTaskbar setting.
         ShowInTaskbar = parent.IsDialog ? parent.Owner == null : parent.ShowInTaskbar;
         HasMaximizeButton = parent.MaximizeBox;
         HasMinimizeButton = parent.MinimizeBox;

         parent.IsContentRendered = true;
         parent.SetBorderStyle();

         layoutGrid.Add(parent, true);
         layoutGrid.Add(parent.CreateStatusBar(), false);
         Content = layoutGrid;

         this.AdjustSizeToForm();
         MoveOffScreen();

         this.PreviewKeyDown += parent.HandlePreviewKeyDown;
         this.PreviewKeyUp += parent.HandlePreviewKeyUp;
         this.PreviewMouseDown += parent.HandlePreviewMouseDown;
         this.PreviewMouseUp += parent.HandlePreviewMouseUp;
         this.PreviewMouseDoubleClick += parent.HandlePreviewMouseDoubleClick;
         this.PreviewMouseMove += parent.HandlePreviewMouseMove;
         this.GotFocus += parent.HandleGotFocus;
         this.SizeChanged += parent.OnSizeChanged;
         this.PreviewDragEnter += parent.HandlePreviewDragEnter;
         this.PreviewDragLeave += parent.HandlePreviewDragLeave;
         this.PreviewDragOver += parent.HandlePreviewDragOver;
         this.PreviewDrop += parent.HandlePreviewDrop;
         this.PreviewQueryContinueDrag += parent.HandlePreviewQueryContinueDrag;
         this.PreviewGiveFeedback += parent.HandlePreviewGiveFeedback;
      }

      double IFormContainer.Left
      {
         get
         {
            return base.Left;
         }
         set
         {
            base.Left = value;
         }
      }

      void IFormContainer.MoveOffScreen()
      {
         this.MoveOffScreen();
      }

      void IFormContainer.MoveOnScreen()
      {
         this.MoveOnScreen();
      }

      void IFormContainer.Rearrange()
      {
         this.Rearrange();
      }

      void IFormContainer.SetPosition(double left, double top)
      {
      }

      string IFormContainer.Title
      {
         get
         {
            return base.Title;
         }
         set
         {
            base.Title = value;
         }
      }

      double IFormContainer.Top
      {
         get
         {
            return base.Top;
         }
         set
         {
            base.Top = value;
         }
      }

      double IFormContainer.Width
      {
         get
         {
            return base.Width;
         }
         set
         {
            base.Width = value;
         }
      }

      WindowState IFormContainer.WindowState
      {
         get
         {
            return base.WindowState;
         }
         set
         {
            base.WindowState = value;
         }
      }
      #endregion
   }

   /// <summary>
   /// Floating window that hosts a toolbar. It reuses BrowserForm, but with IsToolBar set, so the
   /// drag-resize path in OnPreviewMouseMove is skipped.
   /// </summary>
   internal class ToolBarInternalWindow : BrowserForm, IToolBarWindow, IInputElement
   {
      /// <summary>
      /// These hide BrowserForm's constants for unqualified uses in this class. OnRenderSizeChanged
      /// uses this 35, but it names BrowserForm.BORDER_WIDTH (10) explicitly.
      /// </summary>
      internal const int TITLE_BAR_HEIGHT = 35;
      internal const int BORDER_WIDTH = 2;

      private bool shown;

      private Form form;

      /// <summary>
      /// Finds the toolbar's form and makes the toolbar the content. The resize mode follows the
      /// toolbar, and the toolbar gets a link back to this window.
      /// </summary>
      internal ToolBarInternalWindow(IToolBar toolbar)
      {
         form = Form.FindForm(toolbar);

         Content = toolbar;

         ShowInTaskbar = false;
         WindowStyle = System.Windows.WindowStyle.ToolWindow;
         ResizeMode = toolbar.Resizable ? ResizeMode.CanResize : ResizeMode.NoResize;
         IsToolBar = true;
         toolbar.ToolBarWindow = this;
      }

      internal Form Form
      {
         get
         {
            return form;
         }
      }

      public Control WindowOwner
      {
         get
         {
            return Owner;
         }
         set
         {
            // Any owner that is not a BrowserForm becomes null through the cast.
            Owner = value as BrowserForm;
         }
      }

      /// <summary>
      /// Reads and writes the Canvas.Left attached property, not the window's Left.
      /// </summary>
      public double WindowLeft
      {
         get
         {
            return Canvas.GetLeft(this);
         }
         set
         {
            Canvas.SetLeft(this, value);
         }
      }

      public double WindowTop
      {
         get
         {
            return Canvas.GetTop(this);
         }
         set
         {
            Canvas.SetTop(this, value);
         }
      }

      internal Point LastPoint
      {
         get
         {
            return lastPoint;
         }
         set
         {
            lastPoint = value;
         }
      }

      protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
      {
         base.OnRenderSizeChanged(sizeInfo);

         // The shown guard skips sizing before Open. A rotated toolbar takes ActualHeight - 35.
         // Otherwise the width is ActualWidth - 4 - 10, so a 200-wide window gives a 186-wide
         // toolbar.
         if (shown && Content is ToolBar)
         {
            ToolBar toolbar = Content as ToolBar;

            if (toolbar.rotated)
            {
               toolbar.Height = ActualHeight - TITLE_BAR_HEIGHT;
            }
            else
            {
               toolbar.Width = ActualWidth - 4 - BrowserForm.BORDER_WIDTH;
            }
         }
      }

      /// <summary>
      /// Removes the window from the desktop, closes it, then clears Content so the toolbar is no
      /// longer parented here.
      /// </summary>
      public void CloseAndReleaseToolBar()
      {
         Form.desktop.RemoveWindow(this);
         this.Close();
         Content = null;
      }

      public void Open()
      {
         Show();
         // Set after Show, so size changes during the first display do not resize the toolbar.
         shown = true;
      }
   }

   /// <summary>
   /// Six-unit-wide panel that draws an etched divider: a dark gray line with a white line one unit
   /// to its right.
   /// </summary>
   public class ToolBarSeparator : Panel
   {
      public ToolBarSeparator()
      {
         this.Width = 6;
      }

      protected override void OnRender(DrawingContext context)
      {
         double actualWidth = ActualWidth;
         double actualHeight = ActualHeight;

         // Centers the two-unit line pair. With a width of 6, x is 2 and the line runs from y 2
         // down to height - 2.
         double x = (actualWidth - 2) / 2;
         double y = 2;
         double length = actualHeight - 4;

         Pen shadowPen = new Pen(Brushes.DarkGray, 1);
         Pen highlightPen = new Pen(Brushes.White, 1);

         ToolBar toolbar = Form.GetAncestorOfType(this, typeof(ToolBar)) as ToolBar;

         // Draws nothing outside a ToolBar or when the height is NaN or below 4, which would make
         // the length negative.
         if (toolbar == null || double.IsNaN(actualHeight) || actualHeight < 4)
            return;

         // In a rotated toolbar the line runs horizontally, with length taken from the height.
         if (toolbar.Rotated)
         {
            context.DrawLine(shadowPen, new Point(x, y), new Point(x + length, y));
            context.DrawLine(highlightPen, new Point(x + 1, y), new Point(x + length + 1, y));
         }
         else
         {
            context.DrawLine(shadowPen, new Point(x, y), new Point(x, y + length));
            context.DrawLine(highlightPen, new Point(x + 1, y), new Point(x + 1, y + length));
         }
      }
   }

   /// <summary>
   /// Transparent Border around a ToolBarTray. It draws a one-unit dark gray line on the side
   /// facing the content, and lays the tray out vertically for the Left and Right docks.
   /// </summary>
   internal class NamedToolBarTray : Border
   {
      private ToolBarTray tray = new ToolBarTray() { Background = Brushes.Transparent, IsLocked = false, AllowDrop = true };

      internal NamedToolBarTray(Dock dock)
      {
         switch (dock)
         {
            case Dock.Top:
               BorderThickness = new Thickness(0, 0, 0, 1);
               break;
            case Dock.Left:
               tray.Orientation = Orientation.Vertical;
               BorderThickness = new Thickness(0, 0, 1, 0);
               break;
            case Dock.Bottom:
               BorderThickness = new Thickness(0, 1, 0, 0);
               break;
            case Dock.Right:
               tray.Orientation = Orientation.Vertical;
               BorderThickness = new Thickness(1, 0, 0, 0);
               break;
         }
         Dock = dock;
         Background = Brushes.Transparent;
         BorderBrush = Brushes.DarkGray;
         Child = tray;
      }

      internal Dock Dock
      {
         get; private set;
      }

      internal void Add(NamedToolBar toolbar)
      {
         tray.ToolBars.Add(toolbar);
      }

      internal void Remove(NamedToolBar toolbar)
      {
         tray.ToolBars.Remove(toolbar);
      }

      /// <summary>
      /// Compares against the tray's screen rectangle, so the point must be in screen coordinates.
      /// </summary>
      internal bool Contains(Point point)
      {
         return Utils.GetScreenRect(this).Contains(point);
      }
   }
}
