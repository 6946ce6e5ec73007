namespace Elmerio.TD.Compiler.DOM {
    /// <summary>
    /// Values other than zero follow the Win32 resource type numbers shown beside them, so they must not be
    /// renumbered; zero means no header kind.
    /// </summary>
    public enum HeaderType
    {
        None = 0,
        Cursor = 1,// RT_CURSOR = 1,
        Bitmap = 2,// RT_BITMAP = 2,
        Icon = 3,// RT_ICON = 3,
        Menu = 4,// RT_MENU = 4,
        Dialog = 5,// RT_DIALOG = 5,
        StringTable = 6,// RT_STRING = 6,
        FontDirectory = 7,// RT_FONTDIR = 7,
        Font = 8,// RT_FONT = 8,
        GroupIcon = 14,// RT_GROUP_ICON = 14,
        VersionInfo = 16,// RT_VERSION = 16,
        /// <summary>
        /// This member keeps the Win32 name and not the naming style of the ones above it.
        /// </summary>
        RT_MANIFEST = 24,
    }
}
