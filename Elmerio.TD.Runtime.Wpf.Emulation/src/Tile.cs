/*
 * Toggle button subclass whose static constructor points its default style key at ToggleButton, so
 * it takes the ToggleButton theme style.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public class Tile : ToggleButton
    {
        static Tile()
        {
            DefaultStyleKeyProperty.OverrideMetadata(
                typeof(Tile), new FrameworkPropertyMetadata(typeof(ToggleButton))
            );
        }
    }
}
