/*
 * Holds one theme's settings: name and folder, the Actipro common theme, the Telerik theme name,
 * resource names, Windows theme name, and Aero and internal flags.
 */
using ActiproSoftware.Windows.Themes;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    class ThemeInfo
    {
        internal ThemeInfo()
        {
            // Both flags are false unless a caller sets them.
            IsAero = false;
            IsInternal = false;
        }
        internal string Name { get; set; }
        internal string Folder { get; set; }
        internal CommonThemeName Actipro { get; set; }
        internal string Telerik { get; set; }
        internal string[] Resources { get; set; }

        internal string WindowsTheme { get; set; }
        internal bool IsAero { get; set; }
        internal bool IsInternal { get; set; }
    }
}
