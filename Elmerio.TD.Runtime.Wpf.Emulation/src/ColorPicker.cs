/*
 * Builds color palettes that apply a chosen brush to the current selection of a RichTextBox.
 * ColorPicker fills a wrapping panel with one toggle tile per SolidColorBrush on Brushes, and a
 * tile click sets the picker's dependency property on the selection. ButtonColorPicker also stores
 * that brush on its ColorButton and closes the button's popup, so a later click on the ColorButton
 * face reapplies the last color; PopupColorPicker instead closes a plain Popup. ColorButton hosts
 * a ButtonColorPicker as popup content and passes its TextBox through to it, so the text box must
 * be set before either is clicked. Message is a value type holding window message fields.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Documents;
using System.Windows.Media;
using ActiproSoftware.Windows.Controls;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    internal class StringComboBoxItem : ComboBoxItem
    {
        internal StringComboBoxItem(string str)
        {
            Content = str;
        }
    }

    public class ColorPicker : Border
    {
        /// <summary>
        /// Edge length of each square tile and the wrap panel's item width; with MaxWidth 200 a row
        /// holds 13 tiles, since 13 × 15 = 195 fits and 14 × 15 = 210 does not.
        /// </summary>
        private const int BUTTON_WIDTH = 15;

        protected RichTextBox textbox;
        protected DependencyProperty property;

        public ColorPicker(RichTextBox textbox, DependencyProperty property)
        {
            List<SolidColorBrush> list = new List<SolidColorBrush>();
            SolidColorBrush[] brushes;

            // Reflection over the public static properties of Brushes; only those typed
            // SolidColorBrush become tiles, and each property name is kept as that tile's tooltip.
            System.Type colors = typeof(Brushes);
            PropertyInfo[] properties = colors.GetProperties();
            IDictionary<SolidColorBrush, string> dict = new Dictionary<SolidColorBrush, string>();
            WrapPanel panel = new WrapPanel();
            Child = panel;

            this.textbox = textbox;
            this.property = property;
            this.MaxWidth = 200;
            panel.ItemWidth = BUTTON_WIDTH;
            SolidColorBrush brush;
            foreach (PropertyInfo p in properties)
            {
                if (p.PropertyType == typeof(SolidColorBrush))
                {
                    brush = p.GetValue(null, null) as SolidColorBrush;
                    list.Add(brush);
                    // Indexer assignment rather than Add, so a brush reached through two
                    // properties keeps the last name instead of throwing.
                    dict[brush] = p.Name;
                }
            }

            brushes = list.ToArray();
            // Sorted with SolidColorBrushComparer before the tiles are built, so panel order
            // follows that comparer and not the declaration order of Brushes.
            System.Array.Sort(brushes, new SolidColorBrushComparer());

            for (int ii = 0; ii < brushes.Length; ii++)
            {
                var button = new MiniTile();
                button.Background = brushes[ii];
                button.ToolTip = dict[brushes[ii]];
                button.Width = BUTTON_WIDTH;
                button.Height = BUTTON_WIDTH;
                button.Click += Click;
                panel.Children.Add(button);
            }

        }

        internal RichTextBox TextBox { get { return this.textbox; } set { textbox = value; } }

        /// <summary>
        /// The tile's own Background is the brush that gets applied; subclasses override this to
        /// run extra steps after the selection is updated.
        /// </summary>
        protected virtual void Click(object sender, RoutedEventArgs e)
        {
            var button = sender as ToggleButton;
            textbox.SetPropertyForSelection(property, button.Background);
        }
    }

    public class ButtonColorPicker : ColorPicker
    {
        private ColorButton button;
        private DependencyProperty buttonProperty;

        internal ButtonColorPicker(ColorButton button, RichTextBox textbox, DependencyProperty textProperty, DependencyProperty buttonProperty)
            : base(textbox, textProperty)
        {
            this.button = button;
            this.buttonProperty = buttonProperty;
        }

        /// <summary>
        /// Applies the brush to the selection first, then records it on the ColorButton under
        /// buttonProperty, where ColorButton.OnClick reads it back, and closes the button's popup.
        /// </summary>
        protected override void Click(object sender, RoutedEventArgs e)
        {
            var tb = sender as ToggleButton;
            base.Click(sender, e);
            button.SetValue(buttonProperty, tb.Background);
            button.IsPopupOpen = false;
        }

    }

    public class PopupColorPicker : ColorPicker
    {
        System.Windows.Controls.Primitives.Popup popup;

        internal PopupColorPicker(System.Windows.Controls.Primitives.Popup popup, RichTextBox textbox, DependencyProperty property)
            : base(textbox, property)
        {
            this.popup = popup;
        }

        protected override void Click(object sender, RoutedEventArgs e)
        {
            base.Click(sender, e);
            popup.IsOpen = false;
        }

    }


    public class ColorButton : PopupButton
    {
        private string text;
        private TextBlock textBlock;
        private DependencyProperty textProperty;
        private DependencyProperty buttonProperty;
        private RichTextBox textbox;
        private ButtonColorPicker picker;

        public ColorButton(DependencyProperty textProperty, DependencyProperty buttonProperty)
        {
            this.textProperty = textProperty;
            this.buttonProperty = buttonProperty;
            picker = new ButtonColorPicker(this, null, textProperty, buttonProperty);
            PopupContent = picker;
            textBlock = new TextBlock();
            textBlock.FontFamily = new FontFamily("Palatino Linotype");
            textBlock.FontSize = 14;
            textBlock.VerticalAlignment = VerticalAlignment.Center;
            Content = textBlock;
            Height = 18;

        }

        /// <summary>
        /// Setting this also points the popup picker at the same text box, so both click paths act
        /// on one selection.
        /// </summary>
        internal RichTextBox TextBox { get { return textbox; } set { this.textbox = value; picker.TextBox = value; } }

        public string Text
        {
            get { return text; }
            set
            {
                text = value;
                textBlock.Text = value;
            }
        }

        /// <summary>
        /// Clicking the button face, not a popup tile, reapplies the brush last stored on the
        /// button under buttonProperty to the selection's textProperty.
        /// </summary>
        protected override void OnClick()
        {
            var brush = GetValue(this.buttonProperty);
            this.TextBox.SetPropertyForSelection(this.textProperty, brush);
            base.OnClick();
        }
    }

    public class ForegroundButton : ColorButton
    {
        /// <summary>
        /// The selection receives TextElement.Foreground while the button's own Control.Foreground
        /// holds the chosen color, so the caption is drawn in it.
        /// </summary>
        public ForegroundButton()
            : base(TextElement.ForegroundProperty, System.Windows.Controls.Control.ForegroundProperty)
        { }
    }

    public class BackgroundButton : ColorButton
    {
        public BackgroundButton()
            : base(TextElement.BackgroundProperty, System.Windows.Controls.Control.BackgroundProperty)
        { }
    }

    public class MiniTile : ToggleButton
    {
    }

    /// <summary>
    /// A structure representing a message.
    /// </summary>
    public struct Message
    {
        /// <summary>
        /// Both operators box their operands and defer to the Equals override, which compares all
        /// five fields.
        /// </summary>
        public static bool operator !=(Message a, Message b) { return !object.Equals(a, b); }
        public static bool operator ==(Message a, Message b) { return object.Equals(a, b); }
        /// <summary>
        /// A constant hash stays consistent with Equals for any field values, since equal messages
        /// always get equal hashes.
        /// </summary>
        public override int GetHashCode() { return 1; }
        public override bool Equals(object obj) { if (!(obj is Message)) return false; Message m = (Message)obj; return HWnd == m.HWnd && LParam == m.LParam && Msg == m.Msg && Result == m.Result && WParam == m.WParam; }

        /// <summary>
        /// The WindowHandle (HWND) to which the message is directed.
        /// </summary>
        public IntPtr HWnd { get; set; }

        /// <summary>
        /// Numeric code indicating the contents of the LParam field.
        /// </summary>
        public IntPtr LParam { get; set; }

        /// <summary>
        /// Numeric code indicating the window message encapsulated in this message.
        /// </summary>
        public int Msg { get; set; }

        /// <summary>
        /// Indicates the result of processing the message as handled by the target window.
        /// </summary>
        public IntPtr Result { get; set; }

        /// <summary>
        /// Numeric code indicating the contents of the WParam field.
        /// </summary>
        public IntPtr WParam { get; set; }

        public static Message Create(int hWnd, int msg, IntPtr wparam, IntPtr lparam)
        {
            return new Message();
        }

        public object GetLParam(Type cls)
        {
            return null;
        }
    }
}
