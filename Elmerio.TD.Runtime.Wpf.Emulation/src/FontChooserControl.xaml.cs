/*
 * Provides the content of a font dialog that lets the user pick a System.Drawing.Font. The
 * constructor fills three list boxes with installed family names, a fixed set of sizes and four
 * style names. Each list has a text box beside it: picking an item copies its text into the box,
 * and typing in the box selects the item with exactly that text. The inHandler flag breaks the
 * loop between the two. Every selection or check-box change rebuilds the font from the current
 * choices, shows it on the sample text and enables OK only when a font could be built. OK and
 * Cancel record the outcome on the owning dialog and close it.
 */
namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    using System;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Documents;
    using System.Windows.Media;

    using sdg = System.Drawing;
    using System.Windows.Media.TextFormatting;

    public partial class FontChooserControl : UserControl
    {
        /// <summary>
        /// Owning dialog. OK and Cancel set its Cancelled flag before closing it.
        /// </summary>
        private FontDialog dialog;
        /// <summary>
        /// Must stay in the same order as styles. The Font getter uses the style list's selected
        /// index into styles, so index 3, "Bold Italic", becomes Bold | Italic.
        /// </summary>
        private string[] styleStrings = new string[]{
			"Regular",
			"Italic",
			"Bold",
			"Bold Italic"
		};
        private System.Drawing.FontStyle[] styles = new System.Drawing.FontStyle[] {
            System.Drawing.FontStyle.Regular,
            System.Drawing.FontStyle.Italic,
            System.Drawing.FontStyle.Bold,
            System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic
        };
        /// <summary>
        /// Sizes are matched as exact strings by SetSelectedItem, so a font size such as 10.5
        /// matches no entry.
        /// </summary>
        private static String[] sizes = new String[] {
			"8",
			"9",
			"10",
			"11",
			"12",
			"14",
			"16",
			"18",
			"20",
			"22",
			"24",
			"26",
			"28",
			"36",
			"48",
			"72"
		};
        /// <summary>
        /// True while a text box handler is selecting a list item, so the list's selection handler
        /// does not rewrite the box the user is typing in.
        /// </summary>
        private bool inHandler;

        public FontChooserControl(FontDialog dialog)
        {
            InitializeComponent();
            this.dialog = dialog;
            // Uses the installed font families from System.Drawing so that the names listed are
            // ones the Font constructor can use.
            foreach (var f in System.Drawing.FontFamily.Families)
            {
                FontList.Items.Add(new StringListBoxItem(f.Name));
            }
            foreach (var s in sizes)
            {
                FontSizeList.Items.Add(new StringListBoxItem(s));
            }
            foreach (var s in styleStrings)
            {
                FontStyleList.Items.Add(new StringListBoxItem(s));
            }
            Sample.Text = "AaBbYyZz";
            Utils.Localize(this, "Font");
        }

        public sdg.Font Font
        {
            get
            {
                var fontName = GetSelectedText(FontList);
                var fontSize = GetSelectedText(FontSizeList);
                var fontStyle = FontStyleList.SelectedIndex;
                // SelectedIndex is -1 when no style is selected, and that case falls back to
                // Regular.
                sdg.FontStyle style = (fontStyle == -1 ? System.Drawing.FontStyle.Regular : styles[fontStyle]);
                if (Underline.IsChecked == true)
                {
                    style |= System.Drawing.FontStyle.Underline;
                }
                if (StrikeThrough.IsChecked == true)
                {
                    style |= System.Drawing.FontStyle.Strikeout;
                }
                float sz;

                // No size selected gives null here, and the parse fails. So does text that is not
                // a number in the current culture; both cases fall back to 10.
                if (!float.TryParse(fontSize, out sz))
                {
                    sz = 10f;
                }
                sdg.Font result;
                // Any exception from the Font constructor is caught. default(sdg.Font) is null for
                // this class type, and SetSample then disables OK.
                try
                {
                    result = new sdg.Font(fontName, sz, style);

                }
                catch
                {
                    result = default(sdg.Font);
                }
                return result;
            }
            set
            {
                string fontStyle;
                // Reduces the font's style flags to one of the four list names. Underline and
                // Strikeout go to the check boxes instead.
                if (value.Bold && value.Italic)
                {
                    fontStyle = "Bold Italic";
                }
                else if (value.Bold)
                {
                    fontStyle = "Bold";
                }
                else if (value.Italic)
                {
                    fontStyle = "Italic";
                }
                else
                {
                    fontStyle = "Regular";
                }
                SetSelectedItem(FontList, value.FontFamily.Name);
                // Size is matched through its default ToString, so 12 gives "12" and is found,
                // while 10.5 gives "10.5", clears the size selection and makes the getter fall
                // back to 10.
                SetSelectedItem(FontSizeList, value.Size.ToString());
                SetSelectedItem(FontStyleList, fontStyle);
                Underline.IsChecked = value.Underline;
                StrikeThrough.IsChecked = value.Strikeout;
            }
        }

        private void SetSample()
        {
            var f = Font;

            // OK is enabled only while the current selections produce a font.
            OKButton.IsEnabled = (f != null);
            if (f != null)
            {
                // WPF keeps italic and bold as separate style and weight values, so each
                // System.Drawing flag is mapped on its own.
                System.Windows.FontStyle s = f.Italic ? FontStyles.Italic : FontStyles.Normal;
                System.Windows.FontWeight w = f.Bold ? FontWeights.Bold : FontWeights.Normal;

                Sample.FontFamily = new FontFamily(f.FontFamily.Name);
                Sample.FontStyle = s;
                Sample.FontWeight = w;
                Sample.FontSize = f.Size;
                // A fresh collection is used each time, so decorations from an earlier sample do
                // not build up.
                Sample.TextDecorations = new TextDecorationCollection();
                if (f.Underline)
                {
                    foreach (var td in System.Windows.TextDecorations.Underline)
                    {
                        Sample.TextDecorations.Add(td);
                    }
                }
                if (f.Strikeout)
                {
                    foreach (var td in System.Windows.TextDecorations.Strikethrough)
                    {
                        Sample.TextDecorations.Add(td);
                    }
                }
            }
        }

        private void FontSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // When this change came from typing in FontText, the box is left as typed; otherwise
            // it takes the chosen family name. The sample is refreshed either way.
            if (!inHandler)
            {
                StringListBoxItem item = (StringListBoxItem)FontList.SelectedItem;

                FontText.Text = (string)item.Content;
            }
            SetSample();
        }

        private void DoChecked(object sender, RoutedEventArgs e)
        {
            SetSample();
        }


        private void FontStyleSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!inHandler)
            {
                StringListBoxItem item = (StringListBoxItem)FontStyleList.SelectedItem;

                // SelectedItem is null when typing cleared the selection, and the text box then
                // keeps what was typed.
                if (item != null) FontStyleText.Text = (string)item.Content;
            }
            SetSample();
        }


        private void FontSizeSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!inHandler)
            {
                StringListBoxItem item = (StringListBoxItem)FontSizeList.SelectedItem;

                if (item != null) FontSizeText.Text = (string)item.Content;
            }
            SetSample();
        }

        private void DoOK(object sender, RoutedEventArgs e)
        {
            dialog.Cancelled = false;
            dialog.Close();
        }

        private void DoCancel(object sender, RoutedEventArgs e)
        {
            dialog.Cancelled = true;
            dialog.Close();
        }

        /// <summary>
        /// Selects the family whose name equals the typed text, or clears the selection when none
        /// does. The flag stops FontSelectionChanged from writing back into this box meanwhile.
        /// </summary>
        private void FontTextChanged(object sender, TextChangedEventArgs e)
        {
            if (!inHandler)
            {
                inHandler = true;
                SetSelectedItem(FontList, FontText.Text);
                inHandler = false;
            }
        }

        private void FontSizeTextChanged(object sender, TextChangedEventArgs e)
        {
            if (!inHandler)
            {
                inHandler = true;
                SetSelectedItem(FontSizeList, FontSizeText.Text);
                inHandler = false;
            }
        }

        private void FontStyleTextChanged(object sender, TextChangedEventArgs e)
        {
            if (!inHandler)
            {
                inHandler = true;
                SetSelectedItem(FontStyleList, FontStyleText.Text);
                inHandler = false;
            }
        }

        private string GetSelectedText(ListBox listbox)
        {
            // Returns null when nothing is selected, and callers treat that as a missing value.
            var selected = listbox.SelectedItem as ListBoxItem;
            if (selected != null)
            {
                return selected.Content as string;
            }
            return null;
        }

        /// <summary>
        /// Compares case-sensitively against each item's content and selects the first exact match.
        /// Every item must be a ListBoxItem, and with no match the selection is cleared.
        /// </summary>
        private void SetSelectedItem(ListBox listbox, string str)
        {
            foreach (var item in listbox.Items)
            {
                var lbitem = item as ListBoxItem;
                if (str.Equals(lbitem.Content))
                {
                    listbox.SelectedItem = item;
                    return;
                }
            }
            listbox.SelectedItem = null;
        }
    }

    /// <summary>
    /// List item whose content is the given string, which GetSelectedText and SetSelectedItem read
    /// back.
    /// </summary>
    class StringListBoxItem : ListBoxItem
    {
        internal StringListBoxItem(string str)
        {
            Content = str;
        }
    }
}
