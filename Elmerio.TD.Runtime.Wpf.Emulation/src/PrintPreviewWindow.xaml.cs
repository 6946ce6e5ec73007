/*
 * Shows a FlowDocument in a print preview window centered on the screen, with handlers to print it
 * through a PrintDialog and to close the window. A static field tracks the single open preview:
 * Show closes any earlier one before opening a new one, and OnClosed clears the field however the
 * window is closed, so IsPreviewWindowOpen reports the current state.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>
    /// Interaction logic for PrintPreviewWindow.xaml
    /// </summary>
    public partial class PrintPreviewWindow : Window
    {
        private RichTextBox textbox;
        private static PrintPreviewWindow theWindow = null;

        public PrintPreviewWindow(RichTextBox textbox, FlowDocument doc)
            : base()
        {
            InitializeComponent();
            this.textbox = textbox;
            this.Viewer.Document = doc;
            // A resource reference rather than a fixed brush, so the background follows later
            // changes to FormBackgroundBrush.
            this.SetResourceReference(Control.BackgroundProperty, "FormBackgroundBrush");
        }

        protected override void  OnClosed(EventArgs e)
        {
 	        base.OnClosed(e);
            PrintPreviewWindow.theWindow = null;
        }

        internal static void Show(RichTextBox textbox, FlowDocument doc)
        {
            PrintPreviewWindow.Hide();
            PrintPreviewWindow.theWindow = new PrintPreviewWindow(textbox, doc);
            PrintPreviewWindow.theWindow.WindowStartupLocation = WindowStartupLocation.CenterScreen;
            PrintPreviewWindow.theWindow.Show();
        }

        internal static void Hide()
        {
            if (PrintPreviewWindow.theWindow != null)
            {
                PrintPreviewWindow.theWindow.Close();
                PrintPreviewWindow.theWindow = null;
            }
        }

        internal static bool IsPreviewWindowOpen
        {
            get
            {
                return PrintPreviewWindow.theWindow != null && PrintPreviewWindow.theWindow.Visibility == Visibility.Visible;
            }
        }

        private void DoPrint(object sender, RoutedEventArgs e)
        {
            PrintDialog dlg = new PrintDialog();
            // Sends the viewer document's paginator to the dialog's print queue under the job name
            // "Document".
            dlg.PrintDocument(this.Viewer.Document.DocumentPaginator, "Document");
        }

        private void DoClose(object sender, RoutedEventArgs e)
        {
            this.Close();
        }
    }
}
