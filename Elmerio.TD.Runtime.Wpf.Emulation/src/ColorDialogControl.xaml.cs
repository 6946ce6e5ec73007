/*
 * Color-picking control for a ColorDialog. On initialization it fills the basic-color buttons with
 * every SolidColorBrush property of the WPF Brushes class, sorted by hue, brightness and
 * saturation. It fills the custom-color buttons from a ColorChooser.dat file beside the startup
 * assembly. When a button is checked, its color is recorded and the previous button is unchecked;
 * the Color property converts to and from System.Drawing.Color and checks the matching button.
 * AddCustomColor fills custom slots round-robin and rewrites the file, while OK, Cancel and
 * double-click set the dialog's Cancelled flag and close it.
 */
using System;
using System.Collections.Generic;
using System.Drawing.Design;
using System.Windows.Media;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows;


namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public partial class ColorDialogControl : UserControl
    {
        /// <summary>
        /// Owning dialog; the button handlers report the result through its Cancelled flag and then
        /// close it.
        /// </summary>
        ColorDialog dialog;
        /// <summary>
        /// Currently checked button, or null; kept so that checking another button can uncheck this
        /// one.
        /// </summary>
        ToggleButton selectedButton = null;

        /// <summary>
        /// Chosen color, white until a button is checked or Color is set; alpha plays no part.
        /// </summary>
        Color color = System.Windows.Media.Color.FromRgb(0xFF, 0xFF, 0xFF);
        /// <summary>
        /// buttons holds every toggle from both panels; customButtons and basicButtons split the
        /// same buttons by panel, in tree order.
        /// </summary>
        List<ToggleButton> buttons = new List<ToggleButton>();
        List<ToggleButton> customButtons = new List<ToggleButton>();
        List<ToggleButton> basicButtons = new List<ToggleButton>();

        /// <summary>
        /// Count of custom colors added so far, from the file and from AddCustomColor; it keeps
        /// growing past the number of custom buttons so the modulo in AddCustomColor wraps around.
        /// </summary>
        int ncustom = 0;
        String preferencesPath;

        public ColorDialogControl(ColorDialog dialog)
        {
            InitializeComponent();
            this.dialog = dialog;
            Utils.Localize(this, "Color");
        }

        // Store all ToggleButtons in a list.
        void AddButtons(System.Windows.Controls.Panel panel, bool custom) {
            // Walks the children depth-first, so buttons in nested panels are appended in layout
            // order; elements that are neither toggles nor panels are skipped.
            foreach (UIElement elm in panel.Children)
            {
                if (elm is ToggleButton)
                {
                    ToggleButton button = elm as ToggleButton;
                    buttons.Add(button);
                    if (custom)
                        customButtons.Add(button);
                    else
                        basicButtons.Add(button);

                }
                else if (elm is Panel)
                    AddButtons(elm as Panel, custom);
            }
        }

        /// <summary>
        /// Puts the color in the next custom slot, wrapping around: with 16 custom buttons and
        /// ncustom at 17, slot 1 is overwritten. Then the whole file is rewritten with one R,G,B
        /// line per filled slot, up to the number of custom buttons. Any exception while writing is
        /// ignored, leaving the buttons changed but the file as it was.
        /// </summary>
        internal void AddCustomColor(Color color) {
            int n = ncustom % customButtons.Count;
            customButtons[n].Background = new SolidColorBrush(color);
            customButtons[n].ToolTip = color.ToString();
            ncustom++;

            // Write back to preferences file
            try {
                using (System.IO.StreamWriter file = new System.IO.StreamWriter(preferencesPath))
                {
                    for (int i = 0, limit = Math.Min(ncustom, customButtons.Count); i < limit; i++)
                    {
                        SolidColorBrush brush = customButtons[i].Background as SolidColorBrush;
                        Color col = brush.Color;
                        System.Text.StringBuilder sb = new System.Text.StringBuilder();
                        sb.Append(col.R).Append(",").Append(col.G).Append(",").Append(col.B);
                        file.WriteLine(sb.ToString());
                    }
                }
            } catch (Exception) { }
        }

        // This method is called by the framework.
        protected override void OnInitialized(EventArgs arg)
        {
            const String FILE_URI_PREFIX = "file:///";

            // Runs after the XAML content is loaded, so the BasicColors and CustomColors panels
            // can be walked; the button lists must be filled before brushes and saved colors are
            // assigned.
            base.OnInitialized(arg);
            AddButtons(BasicColors, false);
            AddButtons(CustomColors, true);

            // Get all SolidColorBrush from the Brushes class.
            List<SolidColorBrush> list = new List<SolidColorBrush>();
            System.Type type = typeof(Brushes);
            IDictionary<SolidColorBrush, string> colors = new Dictionary<SolidColorBrush, string>();

            // Get all SolidColorBrush and their names from the Brushes class.
            foreach (System.Reflection.PropertyInfo pr in type.GetProperties())
                if (pr.PropertyType == typeof(SolidColorBrush))
                {
                    // The properties are static, so no instance is passed; the brush object itself
                    // is the dictionary key used later to look up the name for the tooltip.
                    SolidColorBrush brush = pr.GetValue(null, null) as SolidColorBrush;
                    list.Add(brush);
                    colors[brush] = pr.Name;
                }

            // Sort SolidColorBrush by hue, brightness, saturation.
            SolidColorBrush[] brushes = list.ToArray();
            Array.Sort(brushes, new SolidColorBrushComparer());

            // Associate SoldColorBrush with ToggleButton
            for (int i = 0; i < Math.Min(basicButtons.Count, brushes.Length); i++)
            {
                // Only as many brushes as there are basic buttons are used; sorted brushes beyond
                // that are dropped, and any extra buttons keep their XAML background.
                ToggleButton button = basicButtons[i];
                button.Background = brushes[i];
                button.ToolTip = colors[brushes[i]];
            }


            // Get preferences file
            object toolkitPath = (Form.StartupPage != null) ? (object)Form.StartupPage : Form.StartupWindow;
            // The preferences file lives beside the assembly that defines the startup page or,
            // when there is none, the startup window; AddCustomColor writes to the path set here.
            System.Reflection.Assembly assembly = toolkitPath.GetType().Assembly;
            String dllPath = assembly.CodeBase;
            dllPath = dllPath.Substring(FILE_URI_PREFIX.Length).Replace('/', '\\');
            String directory = System.IO.Path.GetDirectoryName(dllPath);
            preferencesPath = directory + "\\ColorChooser.dat";

            // Read preferences file
            if (System.IO.File.Exists(preferencesPath)) {
                try {
                    using (System.IO.StreamReader file = new System.IO.StreamReader(preferencesPath)) {
                        String line;
                        while ((line = file.ReadLine()) != null)
                        {
                            // Each line is R,G,B as decimal bytes, the format AddCustomColor
                            // writes. Lines fill custom slots from 0 in order and advance ncustom,
                            // so later additions continue after them. A malformed line ends
                            // reading and keeps the colors loaded before it.
                            String[] tokens = line.Split(new char[] { ',' });
                            Color col = System.Windows.Media.Color.FromRgb(byte.Parse(tokens[0]), byte.Parse(tokens[1]), byte.Parse(tokens[2]));
                            customButtons[ncustom].Background = new SolidColorBrush(col);
                            customButtons[ncustom].ToolTip = col.ToString();
                            ncustom++;
                        }
                    }
                } catch (Exception e) { }
            }  
        }

        private void ColorChecked(object sender, RoutedEventArgs arg) {
            // The button comes from the event source. color changes only when its background is a
            // SolidColorBrush, but the selection moves either way.
            ToggleButton button = arg.Source as ToggleButton;
            SolidColorBrush brush = button.Background as SolidColorBrush;
            if (button != selectedButton && selectedButton != null)
                selectedButton.IsChecked = false;
            selectedButton = button;
            if (brush != null)
                color = brush.Color;
        }

        /// <summary>
        /// Both conversions keep only R, G and B, so the getter always returns an opaque color.
        /// </summary>
        internal System.Drawing.Color Color {
            get {
                return System.Drawing.Color.FromArgb(color.R, color.G, color.B);
            }
            set {
                color = System.Windows.Media.Color.FromRgb(value.R, value.G, value.B);
                // Checks the first button whose background matches the color exactly. If none
                // matches, color still changes but the previously checked button stays checked.
                foreach (ToggleButton button in buttons)
                {
                    SolidColorBrush brush = button.Background as SolidColorBrush;
                    if (brush != null)
                    {
                        if (brush.Color.Equals(color))
                        {
                            if (button != selectedButton && selectedButton != null)
                                selectedButton.IsChecked = false;
                            selectedButton = button;
                            selectedButton.IsChecked = true;
                            break;
                        }
                    }
                }
            }
        }

        private void DoDefineCustom(object sender, RoutedEventArgs e)
        {
            DefineCustom.Enabled = false;
            dialog.ShowCustom = true;
        }

        private void DoOK(object sender, RoutedEventArgs e)
        {
            // Cancelled is set before Close, so code reading it after the dialog closes sees this
            // result.
            dialog.Cancelled = false;
            dialog.Close();
        }

        private void DoCancel(object sender, RoutedEventArgs e)
        {
            dialog.Cancelled = true;
            dialog.Close();
        }

        private void ColorDoubleClick(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            // A double-click accepts the dialog just like OK.
            dialog.Cancelled = false;
            dialog.Close();
        }
    }

    /// <summary>
    /// Orders brushes by System.Drawing hue, then brightness, then saturation, all ascending. Red
    /// (hue 0) sorts before green (hue 120). Black, red and white all have hue 0, so brightness
    /// orders them: black (0), red (0.5), white (1).
    /// </summary>
    class SolidColorBrushComparer : System.Collections.IComparer
    {
        public int Compare(object obj1, object obj2)
        {
            SolidColorBrush brushA = obj1 as SolidColorBrush;
            SolidColorBrush brushB = obj2 as SolidColorBrush;

            Color cA = brushA.Color;
            Color cB = brushB.Color;

            // Convert from media to drawing
            System.Drawing.Color dA = System.Drawing.Color.FromArgb(cA.R, cA.G, cA.B);
            System.Drawing.Color dB = System.Drawing.Color.FromArgb(cB.R, cB.G, cB.B);

            // Compare
            if (dA.GetHue() != dB.GetHue())
                return dA.GetHue().CompareTo(dB.GetHue());
            if (dA.GetBrightness() != dB.GetBrightness())
                return dA.GetBrightness().CompareTo(dB.GetBrightness());
            return dA.GetSaturation().CompareTo(dB.GetSaturation());
        }
    }
}
