namespace Elmerio.TD.Common
{
    /// <summary>
    /// A menu, menu item, ribbon part or context menu as the runtime walks it: a tree of items
    /// reached by index, each with text, check and enabled state.
    /// </summary>
    public interface IMenuItem
    {
        string Text { get; set; }
        bool Enabled { get; set; }
        bool Checked { get; set; }
        /// <summary>True where the item holds sub-items.</summary>
        bool IsMenu { get; }
        IMenuItem this[int idx] { get; set; }
        int Count { get; }
        void RemoveAt(int idx);
        /// <summary>Inserts a new item with the text at idx and returns it.</summary>
        IMenuItem Insert(int idx, string text, object tag);
        object Tag { get; set; }
    }

    /// <summary>A control that rebuilds its look when the application theme changes.</summary>
    public interface IThemeable
    {
        void RefreshTheme();
    }
}
