/*
 * A top-level tool window that hosts a floating toolbar as its content and passes its moves and
 * double-clicks back to the toolbar.
 */
using System.Windows;
using Elmerio.TD.Runtime.Wpf.Emulation;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    internal class ToolBarWindow : Window, IToolBarWindow
    {
        private bool shown;
        private Form form;

        /// <summary>
        /// Sizes itself to the toolbar and registers itself as the toolbar's ToolBarWindow, which
        /// is how the toolbar knows it is floating.
        /// </summary>
        internal ToolBarWindow(IToolBar toolbar)
        {
            form = Form.FindForm(toolbar);

            Content = toolbar;

            ShowInTaskbar = false;
            WindowStyle = WindowStyle.ToolWindow;
            SizeToContent = SizeToContent.WidthAndHeight;
            ResizeMode = toolbar.Resizable ? ResizeMode.CanResize : ResizeMode.NoResize;
            toolbar.ToolBarWindow = this;
        }

        internal Form Form { get { return form; } }

        #region IToolBarWindow

        public double WindowLeft { get { return Left; } set { Left = value; } }
        public double WindowTop { get { return Top; } set { Top = value; } }

        public System.Windows.Controls.Control WindowOwner
        {
            get { return Owner; }
            // A non-Window control becomes a null owner.
            set { Owner = value as Window; }
        }
        #endregion

        protected override void OnLocationChanged(System.EventArgs e)
        {
            // Each move lets the toolbar check whether it should dock into a tray.
            base.OnLocationChanged(e);
            (Content as IToolBar).WindowLocationChanged();
        }
        protected override void OnPreviewMouseDoubleClick(System.Windows.Input.MouseButtonEventArgs e)
        {
            base.OnPreviewMouseDoubleClick(e);
            if (Content is ToolBar) (Content as ToolBar).HandleDoubleClick();
        }
        protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
        {
            base.OnRenderSizeChanged(sizeInfo);
            // Before Open, shown is false, so the initial size-to-content pass is left alone.
            // Later resizes stretch the toolbar to the window's first visual child.
            if (shown)
            {
                FrameworkElement element = Content as FrameworkElement;
                FrameworkElement client = System.Windows.Media.VisualTreeHelper.GetChild(this, 0) as FrameworkElement;
                element.Width = client.ActualWidth;
                element.Height = client.ActualHeight;
            }
        }
        public void CloseAndReleaseToolBar()
        {
            Close();
            // Clearing Content after Close frees the toolbar from this window so a tray can take
            // it as a child.
            Content = null;
        }

        public void Open()
        {
            Show();
            shown = true;
        }

        bool IToolBarWindow.Activate()
        {
            // Forwards to Window.Activate and returns whether the window became active.
            return Activate();
        }
    }
}
