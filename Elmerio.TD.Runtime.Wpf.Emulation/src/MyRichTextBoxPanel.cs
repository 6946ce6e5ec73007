/*
 * Stacks a MyRichTextBox over a 20-pixel status bar on a canvas and resizes both whenever the
 * panel's rendered size changes.
 */
using System.Windows;
using System.Windows.Controls;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public class MyRichTextBoxPanel : Canvas
    {
        MyRichTextBox textbox;
        StatusBar statusBar;
        public MyRichTextBoxPanel()
        {
            textbox = new MyRichTextBox();
            statusBar = new StatusBar();
            SetTop(textbox, 0);
            SetLeft(textbox, 0);

            SetLeft(statusBar, 0);
            statusBar.Height = 20;

            this.Children.Add(textbox);
            this.Children.Add(statusBar);

        }


        internal MyRichTextBox TextBox
        {
            get { return textbox; }
        }

        internal bool StatusBarVisible
        {
            get { return statusBar.Visibility != Visibility.Collapsed; }
            set
            {
                statusBar.Visibility = value ? Visibility.Visible : Visibility.Collapsed;
                InvalidateVisual();
            }
        }

        protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
        {
            base.OnRenderSizeChanged(sizeInfo);

            // The status bar's height is taken off only while it is visible. Example: a panel 300
            // pixels tall gives a 280-pixel text box, with the status bar placed at 280.
            var newHeight = (statusBar.Visibility == Visibility.Collapsed) ? ActualHeight : (ActualHeight - statusBar.Height);
            // At 20 pixels or less nothing is resized, so a very small panel keeps its previous
            // sizes.
            if (newHeight > 20)
            {
                textbox.Height = newHeight;
                textbox.Width = ActualWidth;
                statusBar.Width = ActualWidth;
                SetTop(statusBar, textbox.Height);
            }
        }

    }
}
