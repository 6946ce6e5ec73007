/*
 * Border that shows a grid of swatches for each public SolidColorBrush property of the WPF Brushes
 * class, sorted with SolidColorBrushComparer. Each swatch is a MiniTile whose tooltip is the
 * brush's property name. Clicking a swatch sets the owning control's TableBorderBrush, closes the
 * given button's popup and colors that button's foreground with the chosen brush.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Controls;
using System.Windows.Media;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public class TableColorPicker : Border
    {
        const int BUTTON_WIDTH = 15;

        private TablePropertiesControl control;
        private ActiproSoftware.Windows.Controls.PopupButton button;

        public TableColorPicker( TablePropertiesControl control, ActiproSoftware.Windows.Controls.PopupButton button )
        {
            List<SolidColorBrush> brushList = new List<SolidColorBrush>();
            SolidColorBrush[] sortedBrushes;
            Type brushesType = typeof( Brushes );
            // Maps each brush object back to its property name for the tooltip; keys compare by
            // reference, so if two properties returned the same brush object, the later name would
            // overwrite the earlier one.
            IDictionary<SolidColorBrush, string> propDict = new Dictionary<SolidColorBrush, string>();
            WrapPanel wrapPanel = new WrapPanel();

            this.control = control;
            this.button = button;

            this.Child = wrapPanel;
            this.MaxWidth = 200;

            // Items are 15 units wide in a border at most 200 wide, so a row holds 13 swatches
            // (200 / 15 = 13.3, rounded down).
            wrapPanel.ItemWidth = BUTTON_WIDTH;

            foreach (PropertyInfo prop in brushesType.GetProperties())
            {
                if (prop.PropertyType == typeof( SolidColorBrush ))
                {
                    SolidColorBrush br = prop.GetValue( null, null ) as SolidColorBrush;
                    brushList.Add( br );
                    propDict[br] = prop.Name;
                }
            }

            sortedBrushes = brushList.ToArray();
            Array.Sort( sortedBrushes, new SolidColorBrushComparer() );

            for (int i = 0; i < sortedBrushes.Length; i++)
            {
                MiniTile b = new MiniTile();

                b.Background = sortedBrushes[i];
                b.ToolTip = propDict[sortedBrushes[i]];
                b.Width = BUTTON_WIDTH;
                b.Height = BUTTON_WIDTH;

                b.Click += Click;

                wrapPanel.Children.Add( b );
            }
        }

        protected virtual void Click( object sender, System.Windows.RoutedEventArgs e )
        {
            // Reads the chosen brush back from the swatch's Background, which the constructor set;
            // the sender must be a ToggleButton for this cast to succeed.
            System.Windows.Controls.Primitives.ToggleButton button = sender as System.Windows.Controls.Primitives.ToggleButton;
			SolidColorBrush brush = button.Background as SolidColorBrush;
			control.TableBorderBrush = brush;
            this.button.IsPopupOpen = false;

            this.button.Foreground = brush;
        }
    }
}
