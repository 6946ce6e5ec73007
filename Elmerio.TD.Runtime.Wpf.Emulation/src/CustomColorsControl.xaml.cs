/*
 * Lets the user mix a color from red, green and blue values shown in a swatch, and hands it to the
 * owning ColorDialogControl as a custom color.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;


namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>
    /// Interaction logic for CustomColorsControl.xaml
    /// </summary>
    public partial class CustomColorsControl : UserControl
    {
        private Color color;
        private ColorDialogControl control;

        public CustomColorsControl(ColorDialogControl control)
        {
            InitializeComponent();
            this.control = control;
            // All three channels start at 255.
            CustomRed.Value = 255;
            CustomGreen.Value = 255;
            CustomBlue.Value = 255;
        }


            private void DoValueChanged(object sender, System.EventArgs e)
        {
            // Casting to byte drops the fraction, so 200.7 becomes 200.
            byte r = (byte)CustomRed.Value;
            byte g = (byte) CustomGreen.Value;
            byte b = (byte) CustomBlue.Value;

            this.color = Color.FromRgb(r, g, b);
            Swatch.Background = new SolidColorBrush(color);
        }

        private void DoAddColor(object sender, RoutedEventArgs e)
        {
            control.AddCustomColor(this.color);

        }


    }
}
