/*
 * Places a form's content and one toolbar together on a Canvas. The form's four toolbar trays and
 * the content element go into a 3x3 Grid, with trays on the edges and content in the centre, and
 * that grid is placed beside the toolbar according to the dock direction. Arrange computes every
 * position and size from the site's size. It runs at construction, on each render-size change, and
 * from Dock and Float. Float takes the toolbar out, switches to Content so the grid fills the
 * site, and opens a floating window. Dock puts a toolbar back on a given side.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using Elmerio.TD.Runtime.Wpf.Emulation;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    internal class ToolBarDockSite : Canvas
    {
        private ToolBar toolbar;
        /// <summary>
        /// Side the toolbar occupies. Content means the toolbar is not laid out here and the grid
        /// takes the whole site.
        /// </summary>
        private ActiproSoftware.Windows.Controls.Docking.Direction direction = ActiproSoftware.Windows.Controls.Docking.Direction.Top;
        /// <summary>
        /// Holds the wrapping grid built in the constructor, not the content element passed in.
        /// </summary>
        private FrameworkElement content;
        /// <summary>
        /// False for dialog forms.
        /// </summary>
        private bool canFloat;

        internal ToolBarDockSite(Form form, FrameworkElement content)
        {
            Grid g = new Grid();

            // All four trays are assumed to share the top tray's parent grid. They are removed so
            // the new grid can take them, since each element may have only one parent.
            if (form.TopToolbarTray.Parent != null)
            {
                Grid parent = form.TopToolbarTray.Parent as Grid;
                parent.Children.Remove(form.TopToolbarTray);
                parent.Children.Remove(form.LeftToolbarTray);
                parent.Children.Remove(form.BottomToolbarTray);
                parent.Children.Remove(form.RightToolbarTray);
            }

            // Auto rows and columns shrink to the trays' sizes and the star middle takes the rest.
            // The top and bottom trays span all three columns and so cover the corners; the left
            // and right trays sit only in the middle row.
            g.RowDefinitions.Add(new RowDefinition() { Height = new GridLength(0, GridUnitType.Auto) });
            g.RowDefinitions.Add(new RowDefinition() { Height = new GridLength(1, GridUnitType.Star) });
            g.RowDefinitions.Add(new RowDefinition() { Height = new GridLength(0, GridUnitType.Auto) });

            g.ColumnDefinitions.Add(new ColumnDefinition() { Width = new GridLength(0, GridUnitType.Auto) });
            g.ColumnDefinitions.Add(new ColumnDefinition() { Width = new GridLength(1, GridUnitType.Star) });
            g.ColumnDefinitions.Add(new ColumnDefinition() { Width = new GridLength(0, GridUnitType.Auto) });

            Grid.SetRow(form.TopToolbarTray, 0);
            Grid.SetColumn(form.TopToolbarTray, 0);
            Grid.SetColumnSpan(form.TopToolbarTray, 3);


            Grid.SetRow(form.BottomToolbarTray, 2);
            Grid.SetColumn(form.BottomToolbarTray, 0);
            Grid.SetColumnSpan(form.BottomToolbarTray, 3);

            Grid.SetRow(form.LeftToolbarTray, 1);
            Grid.SetColumn(form.LeftToolbarTray, 0);

            Grid.SetRow(form.RightToolbarTray, 1);
            Grid.SetColumn(form.RightToolbarTray, 2);

            Grid.SetRow(content, 1);
            Grid.SetColumn(content, 1);

            g.Children.Add(form.TopToolbarTray);
            g.Children.Add(form.BottomToolbarTray);
            g.Children.Add(form.LeftToolbarTray);
            g.Children.Add(form.RightToolbarTray);
            g.Children.Add(content);


            toolbar = form.toolbar;
            toolbar.direction = form.ToolBarDirection;
            this.content = g;
            direction = form.ToolBarDirection;
            // Lets the toolbar find this site, for example to float or re-dock itself.
            toolbar.DockSite = this;
            this.canFloat = !form.IsDialog;

            ClipToBounds = true;
            Children.Add(this.toolbar);
            Children.Add(this.content);

            // Lays out once from the form's size, before the first render-size change arrives.
            Arrange(form.Width, form.Height);
        }

        internal ActiproSoftware.Windows.Controls.Docking.Direction Direction
        {
            get { return direction; }
        }

        internal bool CanFloat
        {
            get { return canFloat; }
        }

        protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
        {
            Arrange(sizeInfo.NewSize.Width, sizeInfo.NewSize.Height);
            base.OnRenderSizeChanged(sizeInfo);
        }

        internal void Arrange()
        {
            Arrange(ActualWidth, ActualHeight);
        }

        /// <summary>
        /// A zero width or height is ignored, as happens before the first layout. A toolbar with no
        /// explicit width takes its height as its width, which sets the strip width when it is
        /// docked on a side.
        /// </summary>
        private void Arrange(double width, double height)
        {
            if (width == 0 || height == 0) return;
            if (Double.IsNaN(toolbar.Width)) toolbar.Width = toolbar.Height;
            // A collapsed toolbar takes no space, whatever the direction.
            if (toolbar.Visibility == Visibility.Collapsed)
            {
                SetTop(content, 0);
                SetLeft(content, 0);
                content.Width = width;
                content.Height = height;
                return;
            }

            switch (direction)
            {
                case ActiproSoftware.Windows.Controls.Docking.Direction.Content:
                    SetTop(content, 0);
                    SetLeft(content, 0);
                    content.Width = width;
                    content.Height = height;
                    break;
                // Example: site 800x600, toolbar width 28. The toolbar goes at (0,0) and is 600
                // tall; the grid goes at (28,0) and is 772x600.
                case ActiproSoftware.Windows.Controls.Docking.Direction.Left:
                    SetTop(toolbar, 0);
                    SetLeft(toolbar, 0);
                    SetTop(content, 0);
                    SetLeft(content, toolbar.Width);
                    content.Height = height;
                    toolbar.Height = height;
                    if (width != 0) content.Width = width - toolbar.Width;
                    break;
                // The toolbar's left edge is the site width minus its width, so it hugs the right
                // edge and the grid fills the rest from x = 0.
                case ActiproSoftware.Windows.Controls.Docking.Direction.Right:
                    SetTop(toolbar, 0);
                    SetTop(content, 0);
                    SetLeft(content, 0);
                    content.Height = height;
                    toolbar.Height = height;
                    if (width != 0)
                    {
                        content.Width = width - toolbar.Width;
                        SetLeft(toolbar, width - toolbar.Width);
                    }
                    break;
                // Example: site 800x600, toolbar height 30. The toolbar spans the full width at
                // the top; the grid starts at y = 30 and is 570 tall.
                case ActiproSoftware.Windows.Controls.Docking.Direction.Top:
                    SetTop(toolbar, 0);
                    SetLeft(toolbar, 0);
                    SetTop(content, toolbar.Height);
                    SetLeft(content, 0);
                    content.Width = width;
                    toolbar.Width = width;
                    if (height != 0) content.Height = height - toolbar.Height;
                    Utils.GetTree(this, 0, true);
                    break;
                // The toolbar's top is the site height minus its height; the grid fills from y = 0
                // above it.
                case ActiproSoftware.Windows.Controls.Docking.Direction.Bottom:
                    SetLeft(toolbar, 0);
                    SetTop(content, 0);
                    SetLeft(content, 0);
                    content.Width = width;
                    toolbar.Width = width;
                    if (height != 0)
                    {
                        SetTop(toolbar, height - toolbar.Height);
                        content.Height = height - toolbar.Height;
                    }
                    break;
            }
            InvalidateArrange();
        }

        /// <summary>
        /// The order matters. The direction becomes Content and the toolbar is removed, then the
        /// layout is redone so the grid fills the site before the window takes the toolbar as its
        /// content. The owner is the nearest ancestor Window, so the floating window stays with the
        /// form. The window is returned to the caller.
        /// </summary>
        internal IToolBarWindow Float(Point point)
        {
            direction = ActiproSoftware.Windows.Controls.Docking.Direction.Content;
            Children.Remove(toolbar);
            InvalidateMeasure();
            InvalidateArrange();
            Arrange(ActualWidth, ActualHeight);
            IToolBarWindow window = (Form.desktop != null) ? new ToolBarInternalWindow(toolbar) as IToolBarWindow :
                                                             new ToolBarWindow(toolbar);
            window.WindowLeft = point.X;
            window.WindowTop = point.Y;
            window.WindowOwner = Form.GetAncestorOfType(this, typeof(Window), false) as Window;

            if (window is ToolBarInternalWindow)
            {
                ToolBarInternalWindow iwindow = window as ToolBarInternalWindow;
                // Same margins as NamedToolBar's size handler: 4 extra units wide and 35 extra
                // tall for the window frame.
                iwindow.Width = toolbar.Width + 2 + 2;
                iwindow.Height = toolbar.Height + 35;
                Form.desktop.AddWindow(iwindow);
            }        

            window.Open();
            return window;
        }

        /// <summary>
        /// Adds the toolbar back as a child, so it must already be out of any floating window. It
        /// then lays out for the given side.
        /// </summary>
        internal void Dock(ToolBar toolbar, ActiproSoftware.Windows.Controls.Docking.Direction direction)
        {
            this.toolbar = toolbar;
            this.direction = direction;
            Children.Add(toolbar);
            Arrange(ActualWidth, ActualHeight);
        }
    }
}
