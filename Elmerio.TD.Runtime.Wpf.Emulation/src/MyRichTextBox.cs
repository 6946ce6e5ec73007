/*
 * A WPF rich text box that reports its text changes to an owning RichTextBox, except while that
 * owner's loading flag is set.
 */
using System.Windows;

using System.Windows.Controls;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public class MyRichTextBox : System.Windows.Controls.RichTextBox
    {

        static MyRichTextBox()
        {
            // Points the default style key at the base class, so this subclass uses the
            // RichTextBox theme style.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(MyRichTextBox),
                new FrameworkPropertyMetadata(typeof(System.Windows.Controls.RichTextBox)));
        }

        public MyRichTextBox()
        {
            Application.InitializeStyle(this);
            this.Margin = new Thickness(0);
            this.AcceptsTab = true;
        }

        internal RichTextBox TextBox { get; set; }

        #region overrides
        
        protected override void OnTextChanged(System.Windows.Controls.TextChangedEventArgs arg)
        {
            base.OnTextChanged(arg);
            if (this.TextBox != null && !this.TextBox.loading)
            {
                TextBox.OnTextChanged(arg);
            }

        }
        #endregion
    }
}
