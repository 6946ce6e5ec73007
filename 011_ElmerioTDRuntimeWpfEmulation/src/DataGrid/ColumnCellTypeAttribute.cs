using System;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
    /// <summary>
    /// The cell type of a compiled table column class, as the program states it: "Standard",
    /// "Drop Down List", "Popup Edit" or "Check Box". The grid makes the column of that type.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = false)]
    public class ColumnCellTypeAttribute : Attribute
    {
        public ColumnCellTypeAttribute(string cellType) { CellType = cellType; }

        public string CellType { get; private set; }
    }
}
