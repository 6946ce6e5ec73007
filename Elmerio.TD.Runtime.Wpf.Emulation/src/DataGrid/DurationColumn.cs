/*
 * Defines a Telerik grid column whose cells are RadNumericUpDown editors bound to a Duration-typed
 * property, and exposes it through IDataGridColumn so an owning grid can drive it by header,
 * width, visibility and binding path. Setting BindingPath builds and seals the cell template.
 * CreateCellElement then takes the element the base column creates, expecting a RadNumericUpDown,
 * and applies per-cell colors looked up from the parent grid plus the column's tooltip and flow
 * direction. Cell values are read back through the parent grid, not from the editor, so the column
 * must sit in an ExtendedDataGrid for both paths to work.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Drawing;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
    using System.Windows.Data;
    using System.Windows.Media;
    using Telerik.Windows.Controls;
    using Telerik.Windows.Controls.GridView;
    using Telerik.Windows.Data;
    using Elmerio.TD.Common;

    public class DurationColumn : GridViewDataColumn, IDataGridColumn
    {
        private string bindPath;
        private Font font;

        public DurationColumn()
            : base()
        {
            TabStopMode = GridViewTabStop.Stop;
            IsGroupable = false;
            DataType = typeof(Duration);

            // Custom sorting hands the ordering of this column to custom sort handling instead of
            // the built-in sort, and the header text is centered.
            IsCustomSortingEnabled = true;
            HeaderTextAlignment = TextAlignment.Center;
        }

        public bool ShowHeaderIcons
        {
            get;
            set;
        }

        public override FrameworkElement CreateCellElement(GridViewCell cell, object dataItem)
        {
            // The as-cast yields null unless the base column produced a RadNumericUpDown, which is
            // what the template from BindingPath creates.
            RadNumericUpDown retval = base.CreateCellElement(cell, dataItem) as RadNumericUpDown;

            ExtendedDataGrid dgrid = this.Parent as ExtendedDataGrid;

            // The parent grid supplies the overrides for this particular cell; a slot holding
            // Color.Empty means no override, so the editor and cell keep their default brushes.
            CellProperties props = dgrid.GetCellProperties(cell);

            System.Drawing.Color c;

            if ((c = (System.Drawing.Color)(props[CellProperty.TEXT_COLOR])) != System.Drawing.Color.Empty)
            {
                // Only R, G and B are copied, so the brush is always opaque whatever alpha the
                // stored color has; text color goes on the editor, background color on the cell.
                retval.Foreground = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(c.R, c.G, c.B));
            }

            if ((c = (System.Drawing.Color)(props[CellProperty.BACKGROUND_COLOR])) != System.Drawing.Color.Empty)
            {
                cell.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(c.R, c.G, c.B));
            }

            // The tooltip is forwarded only when it is a non-empty string; tooltip objects of any
            // other type are not copied to the editor.
            if (!string.IsNullOrEmpty(ToolTip as string))
            {
                ((FrameworkElement)retval).ToolTip = ToolTip;
            }
            ((FrameworkElement)retval).FlowDirection = this.FlowDirection;

            // Stretching lets the editor fill the full cell width instead of its own desired
            // width.
            cell.HorizontalContentAlignment = HorizontalAlignment.Stretch;

            return retval;
        }

        #region IDataGridColumn Members

        public object GetCellValue(int rowIdx)
        {
            // The parent grid resolves the value from this column and the row index.
            return (this.Parent as ExtendedDataGrid).GetCellValue(this, rowIdx);
        }

        public string ColumnId
        {
            get;
            set;
        }

        public VerticalAlignment VerticalAlignment
        {
            get;
            set;
        }

        public event EventHandler OnChange;

        public bool Visible
        {
            get
            {
                // Visibility maps straight onto the column's own IsVisible.
                return IsVisible;
            }

            set
            {
                IsVisible = value;
            }
        }

        public string BindingPath
        {
            get
            {
                return bindPath;
            }
            set
            {
                bindPath = value;

                // Each assignment replaces the whole cell template with a new RadNumericUpDown
                // whose Value is bound to the given path, relative to each row's data item.
                FrameworkElementFactory cellTemplate = new FrameworkElementFactory(typeof(RadNumericUpDown));
                Binding b = new Binding(value);

                cellTemplate.SetBinding(RadRangeBase.ValueProperty, b);

                DataTemplate template = new DataTemplate();
                template.VisualTree = cellTemplate;

                CellTemplate = template;
                // Sealing makes the template read-only, so it cannot be altered after this point.
                CellTemplate.Seal();
            }
        }
        public string HeaderText
        {
            get
            {
                return Header as String;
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
                // Reading returns only Width.Value, the numeric part of the length; writing builds
                // a GridViewLength from the plain number.
                return Width.Value;
            }
            set
            {
                this.Width = new GridViewLength(value);
            }
        }

        public String Format
        {
            get;
            set;
        }

        public Font Font
        {
            get
            {
                return font;
            }
            set
            {
                // The font is only stored; nothing in this class applies it to the cells.
                if (value != font)
                {
                    font = value;
                }
            }
        }

        /// <summary>
        /// CreateCellElement copies this value onto each editor it returns.
        /// </summary>
        public System.Windows.FlowDirection FlowDirection { get; set; }

        #endregion


        System.Windows.TextAlignment IDataGridColumn.TextAlignment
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
            get
            {
                return this.IsFrozen;
            }
        }
        
        object IDataGridColumn.ToolTip
        {
            get
            {
                return base.ToolTip;
            }
            set
            {
                base.ToolTip = value;
            }
        }
    }
}
