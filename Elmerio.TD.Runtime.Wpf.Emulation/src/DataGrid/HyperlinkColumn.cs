/*
 * Wraps a grid hyperlink column so the host grid can drive it through IDataGridColumn. The
 * constructor fixes it as a read-only, unfilterable, custom-sorted string column with centred
 * headers. Most members map interface properties straight onto the base column's own properties.
 * Setting BindingPath replaces DataMemberBinding with a plain path binding. GetCellValue asks the
 * parent ExtendedDataGrid for a row's value, and assigning a new Font makes that grid rebind.
 */
using System;
using System.Drawing;
using System.Windows;
using System.Windows.Data;
using Elmerio.TD.Common;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
    public class HyperlinkColumn : Telerik.Windows.Controls.GridViewHyperlinkColumn, IDataGridColumn
    {
        /// <summary>
        /// Kept only so the getter can return the path string; the live binding is the
        /// DataMemberBinding built in the setter.
        /// </summary>
        private string bindPath;
        private Font font;
        private EventHandler finishEditing;

        public HyperlinkColumn()
        {
            // Declares the values as strings, so the column treats cell contents as text.
            this.DataType = typeof( string );

            this.IsReadOnly = true;
            IsFilterable = false;
            IsCustomSortingEnabled = true;
            this.HeaderTextAlignment = TextAlignment.Center;
        }

        public bool ShowHeaderIcons { get; set; }

        public object GetCellValue( int rowIdx )
        {
            // Works only when the column sits in an ExtendedDataGrid; with any other parent or
            // none, the as-cast yields null and the call throws NullReferenceException.
            return ( this.Parent as ExtendedDataGrid ).GetCellValue( this, rowIdx );
        }

        public string ColumnId { get; set; }

        public VerticalAlignment VerticalAlignment { get; set; }

        public event EventHandler OnChange
        {
            add
            {
                finishEditing += value;
            }
            remove
            {
                finishEditing -= value;
            }
        }

        public bool Visible
        {
            get
            {
                // Maps onto the base IsVisible, so hiding the column through the interface hides
                // it in the grid.
                return base.IsVisible;
            }
            set
            {
                base.IsVisible = value;
            }
        }

        public string BindingPath
        {
            get
            {
                return this.bindPath;
            }
            set
            {
                Binding b;

                this.bindPath = value;

                // Every set builds a new Binding and replaces the earlier one; no converter is
                // attached, so values reach the hyperlink exactly as the source property yields
                // them.
                b = new Binding( value );
                this.DataMemberBinding = b;
            }
        }

        public string HeaderText
        {
            get
            {
                return this.Header as string;
            }
            set
            {
                this.Header = value;
            }
        }

        public double ColumnWidth
        {
            get
            {
                // Returns the numeric Value of the stored GridViewLength: setting 120 stores a
                // length of 120, which reads back as 120.
                return this.Width.Value;
            }
            set
            {
                this.Width = new Telerik.Windows.Controls.GridViewLength( value );
            }
        }

        public string Format { get; set; }

        public Font Font
        {
            get
            {
                return font;
            }
            set
            {
                // Reference comparison; assigning a different Font object rebinds the parent
                // grid when the column is in an ExtendedDataGrid.
                if (value != font)
                {
                    font = value;
                    ( this.Parent as ExtendedDataGrid )?.Rebind();
                }
            }
        }

        public FlowDirection FlowDirection { get; set; }

        /// <summary>
        /// The explicit interface members forward to the base column's properties, so the interface
        /// and the column share one value.
        /// </summary>
        TextAlignment IDataGridColumn.TextAlignment
        {
            get
            {
                return this.TextAlignment;
            }
            set
            {
                this.TextAlignment = value;
            }
        }

        bool IDataGridColumn.IsFrozen
        {
            // Only a getter is exposed through the interface.
            get { return this.IsFrozen; }
        }

        object IDataGridColumn.ToolTip
        {
            get
            {
                return this.ToolTip;
            }
            set
            {
                this.ToolTip = value;
            }
        }
    }
}
