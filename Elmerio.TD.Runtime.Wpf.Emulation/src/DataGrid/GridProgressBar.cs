/*
 * Draws a horizontal gradient bar in a grid cell whose width and percentage label track Value
 * between Minimum and Maximum. Every property setter and each Value change call Configure, which
 * does nothing until the control is loaded; the Loaded handler then runs it once, so values set
 * before display still take effect. Begin and end colors are packed integers unpacked by ToColor,
 * and Reversed swaps the gradient and anchors the bar to the right edge.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
using Telerik.Windows.Controls.GridView;



namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
    public class GridProgressBar : Border
    {
        /// <summary>
        /// Each change of Value, set or bound, calls Configure, as the other properties do.
        /// </summary>
        public static readonly DependencyProperty ValueProperty = RangeBase.ValueProperty.AddOwner(typeof(GridProgressBar), new PropertyMetadata((d, e) => ((GridProgressBar)d).Configure()));

        /// <summary>
        /// The range is 0 to 4000 until Minimum and Maximum are set.
        /// </summary>
        private double maximum = 4000.0;
        private Border bar;
        private Label label;
        private double minimum = 0;
        /// <summary>
        /// Each color is held both as a packed 0xRRGGBB integer, as BeginRGB and EndRGB expose it,
        /// and as the unpacked Color the gradient uses.
        /// </summary>
        private int beginRGB = 0xFFFF00;
        private Color beginColor;
        private int endRGB = 0xFF0700;
        private Color endColor;

        public GridProgressBar()
        {
            bar = new Border() { Margin = new Thickness(0), Padding = new Thickness(0), VerticalAlignment = VerticalAlignment.Center, HorizontalAlignment = System.Windows.HorizontalAlignment.Left };

            label = new Label() { Foreground = Brushes.Yellow, VerticalAlignment = VerticalAlignment.Center, VerticalContentAlignment = VerticalAlignment.Center, HorizontalAlignment = HorizontalAlignment.Right };

            bar.Child = label;
            Child = bar;

            beginColor = ToColor(beginRGB);
            endColor = ToColor(endRGB);
            Loaded += new RoutedEventHandler(GridProgressBar_Loaded);

        }

        private void GridProgressBar_Loaded(object sender, RoutedEventArgs e)
        {
            Configure();
        }

        public double Minimum
        {
            set { minimum = value; Configure(); }
            get { return this.minimum; }
        }

        public double Maximum
        {
            set { maximum = value; Configure(); }
            get { return this.maximum; }
        }

        public double Value
        {
            get { return (double)GetValue(ValueProperty); }
            set
            {
                SetValue(ValueProperty, value);
            }
        }

        public int BeginRGB
        {
            get { return beginRGB;}
            set
            {
                beginRGB = value;
                beginColor = ToColor(value);
                Configure();
            }
        }

        public int EndRGB
        {
            get { return endRGB; }
            set
            {
                endRGB = value;
                endColor = ToColor(value);
                Configure();
            }
        }

        private bool reversed;
        public bool Reversed
        {
            get { return reversed; }
            set { reversed = value; Configure();}
        }

        private void Configure()
        {
            //If not yet loaded then return
            if (!this.IsLoaded)
            {   
                return;
            }

            // Value is clamped into the range first, so an out-of-range value draws a full or an
            // empty bar.
            double vv = this.Value;
            if (vv > maximum)
            {
                vv = maximum;
            }
            else if (vv < minimum)
            {
                vv = minimum;
            }


            double range = maximum - minimum;
            double numerator = (vv - minimum);

            // Two pixels are left out of the width. Example: range 0 to 4000, Value 1000 and
            // ActualWidth 202 give 200 × 0.25 = 50 pixels and a label of 25%.
            double barWidth = (this.ActualWidth - 2) * (numerator / range);

            var fill = this.reversed ? new LinearGradientBrush(endColor, beginColor, new Point(0, .5), new Point(1, .5))
                 : new LinearGradientBrush(beginColor, endColor, new Point(0, .5), new Point(1, .5));

            bar.Width = barWidth;
            bar.Background = fill;

            // The cast truncates, so Value 39 of 4000 (0.975%) gives 0 and the bar is collapsed;
            // the label is only rewritten when the percentage is nonzero.
            int percent = (int)(100 * (numerator / range));

            if (percent == 0)
            {
                bar.Visibility = Visibility.Collapsed;
            }
            else
            {
                var cell = Parent as GridViewCell;
                // Height follows the hosting GridViewCell when that is the parent, otherwise the
                // control's own height.
                var height = (cell == null) ? ActualHeight : cell.ActualHeight;
                bar.Visibility = Visibility.Visible;
                label.Content = percent.ToString() + "%";
                bar.Height = height;
            }

            if (reversed)
            {
                bar.HorizontalAlignment = HorizontalAlignment.Right;
                label.HorizontalAlignment = HorizontalAlignment.Left;
            }
            else
            {
                bar.HorizontalAlignment = HorizontalAlignment.Left;
                label.HorizontalAlignment = HorizontalAlignment.Right;
            }
        }

        private Color ToColor(int value)
        {
            // Bits 16 to 23 give red, 8 to 15 green and 0 to 7 blue; higher bits are dropped and
            // FromRgb makes the color opaque.
            return Color.FromRgb((byte)((value >> 16) & 0xFF),
                                 (byte)((value >> 8) & 0xFF),
                                 (byte)(value & 0xFF));
        }

    }
}
