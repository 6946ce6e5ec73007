using System;
using System.Windows;

namespace Elmerio.TD.Common
{
    /// <summary>The column of a runtime grid as the runtime drives it, whatever the cell type.</summary>
    public interface IDataGridColumn
    {
        object GetCellValue(int rowIdx);
        event EventHandler OnChange;
        string ColumnId { get; set; }
        VerticalAlignment VerticalAlignment { get; set; }
        bool Visible { get; set; }
        bool IsVisible { get; set; }
        bool IsReadOnly { get; set; }
        int DisplayIndex { get; set; }
        string BindingPath { get; set; }
        string HeaderText { get; set; }
        double ColumnWidth { get; set; }
        string Format { get; set; }
        System.Drawing.Font Font { get; set; }
        FlowDirection FlowDirection { get; set; }
        TextAlignment TextAlignment { get; set; }
        bool IsFrozen { get; }
        object ToolTip { get; set; }
    }

    /// <summary>A column whose cells are edited as text.</summary>
    public interface IDataGridTextColumn : IDataGridColumn
    {
        int MaxLength { get; set; }
        bool WordWrap { get; set; }
        TextFormat TextFormat { get; set; }
    }

    /// <summary>A column whose cells are edited in a drop-down list.</summary>
    public interface IDataGridComboColumn : IDataGridColumn
    {
        int MaxLength { get; set; }
        bool AutoDropDown { get; set; }
        bool AllowTextEditing { get; set; }
    }
}
