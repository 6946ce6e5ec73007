/*
 * Provides a Telerik grid column whose cells are ButtonColumnButton controls showing the bound
 * value as their content. Assigning BindingPath creates one Binding, uses it as the column's data
 * binding and as the button content binding, and installs a sealed cell template that builds the
 * button. For each generated cell, CreateCellElement styles the button from the owning
 * ExtendedDataGrid's per-cell properties, the column font, text alignment, tooltip and flow
 * direction, and gives the button its cell. Changing Font asks the parent grid to rebind. The
 * column is read-only, not filterable and uses custom sorting.
 */
using Elmerio.TD.Common;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using Telerik.Windows.Controls.GridView;
using System.Drawing;
using Color = System.Drawing.Color;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
    public class ButtonColumn : Telerik.Windows.Controls.GridViewDataColumn, IDataGridColumn
    {
        /// <summary>
        /// Path last given to BindingPath, returned unchanged by its getter.
        /// </summary>
        private string bindPath;
        /// <summary>
        /// Font applied to every button built by CreateCellElement; while null the buttons keep
        /// their default font.
        /// </summary>
        private System.Drawing.Font font;

        public ButtonColumn()
            : base()
        {
            IsReadOnly = true;
            IsFilterable = false;
            IsCustomSortingEnabled = true;
            HeaderTextAlignment = TextAlignment.Center;
        }

        public override FrameworkElement CreateCellElement(GridViewCell cell, object dataItem)
        {
            // Every cell gets the same one-unit padding around its button before the button is
            // styled.
            cell.Padding = new Thickness(1);
            // The base class builds the element from the cell template, and the 'as' cast yields
            // null whenever that element is not a ButtonColumnButton.
            ButtonColumnButton btnc = base.CreateCellElement(cell, dataItem) as ButtonColumnButton;
            // The column must belong to an ExtendedDataGrid, because the per-cell colours below
            // are read from it.
            ExtendedDataGrid parent = Parent as ExtendedDataGrid;
            CellProperties cp = parent.GetCellProperties(cell);

            // With no button there is nothing to style, so null is returned and none of the cell
            // settings below are applied.
            if (btnc == null)
                return btnc;

            Color c;
            // Color.Empty marks an unset colour. Only R, G and B are copied, so FromRgb makes the
            // brush opaque: a stored ARGB of (128, 255, 0, 0) is drawn as solid (255, 0, 0).
            if ((c = (Color)cp[CellProperty.ForeColor]) != Color.Empty)
            {
                btnc.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromRgb(c.R, c.G, c.B));
            }
            c = (Color)cp[CellProperty.BackColor];                             
            // The back colour goes on the cell rather than the button, so it also fills the
            // padding around the button.
            if ((c = (Color)cp[CellProperty.BackColor]) != Color.Empty)
            {
                cell.Background = new SolidColorBrush(System.Windows.Media.Color.FromRgb(c.R, c.G, c.B));
            }
            if (font != null)
            {
                Utils.SetFont(btnc, font);
            }
            // Maps the column's text alignment onto the button's content. Justify matches no case
            // and leaves the button's own alignment unchanged.
            switch (this.TextAlignment)
            {
                case TextAlignment.Left:
                    btnc.HorizontalContentAlignment = HorizontalAlignment.Left;
                    break;
                case TextAlignment.Center:
                    btnc.HorizontalContentAlignment = HorizontalAlignment.Center;
                    break;
                case TextAlignment.Right:
                    btnc.HorizontalContentAlignment = HorizontalAlignment.Right;
                    break;
            }
            // Stretching the cell content makes the button fill the cell width, so the content
            // alignment chosen above has room to take effect.
            cell.HorizontalContentAlignment = HorizontalAlignment.Stretch;

            // Gives the button a reference back to the grid cell that hosts it.
            btnc.Cell = cell;

            // Only a non-empty string tooltip is copied to the button; any other tooltip object
            // stays on the column alone.
            if (!System.String.IsNullOrEmpty(ToolTip as string))
            {
                btnc.ToolTip = ToolTip;
            }
            // Uses this column's own FlowDirection property, declared below, and not a value
            // inherited from the grid.
            btnc.FlowDirection = FlowDirection;

            return btnc;
        }

        /// <summary>
        /// Maps the interface's Visible onto the Telerik column's IsVisible.
        /// </summary>
        public bool Visible
        {
            get { return IsVisible; }
            set { IsVisible = value; }
        }

        public object GetCellValue(int rowIdx)
        {
            // Throws NullReferenceException if the column is not inside an ExtendedDataGrid.
            return (Parent as ExtendedDataGrid).GetCellValue(this, rowIdx);
        }

        public event EventHandler OnChange;

        public string ColumnId { get; set; }

        public VerticalAlignment VerticalAlignment { get; set; }

        public string BindingPath
        {
            get
            {
                return bindPath;
            }
            set
            {
                // The same Binding object drives both DataMemberBinding and the button content, so
                // the cell shows the value the column binds to.
                Binding b = new Binding(value);
                this.DataMemberBinding = b;
                this.bindPath = value;

                FrameworkElementFactory template = new FrameworkElementFactory(typeof(ButtonColumnButton));
                template.SetBinding(ButtonColumnButton.ContentProperty, b);
                DataTemplate dt = new DataTemplate();
                dt.VisualTree = template;
                base.CellTemplate = dt;
                // Sealing freezes the template. A later assignment builds and seals a new template
                // instead of editing this one.
                base.CellTemplate.Seal();
            }
        }

        public string HeaderText
        {
            get
            {
                return Header as string;
            }
            set
            {
                Header = value;
            }
        }

        public double ColumnWidth
        {
            get
            {
                // Returns only the numeric part of the Telerik length and drops its unit type.
                return Width.Value;
            }
            set
            {
                // The stored width is a fixed GridViewLength built from the given number.
                Width = new Telerik.Windows.Controls.GridViewLength(value);
            }
        }

        public string Format { get; set; }

        public System.Drawing.Font Font
        {
            get
            {
                return font;
            }
            set
            {
                // This is a reference comparison, so assigning the same Font object does nothing.
                // Without a parent grid only the field changes, and the font is used by later
                // CreateCellElement calls.
                if (value != this.font)
                {
                    this.font = value;
                    ExtendedDataGrid grid = Parent as ExtendedDataGrid;
                    if (grid != null)
                        grid.Rebind();
                }
            }
        }

        /// <summary>
        /// Column-wide value copied onto each button in CreateCellElement.
        /// </summary>
        public FlowDirection FlowDirection { get; set; }

        /// <summary>
        /// The explicit interface members below pass straight through to the Telerik base column.
        /// </summary>
        TextAlignment IDataGridColumn.TextAlignment
        {
            get
            {
                return base.TextAlignment;
            }
            set
            {
                base.TextAlignment = value;
            }
        }

        bool IDataGridColumn.IsFrozen
        {
            get
            {
                return base.IsFrozen;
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
