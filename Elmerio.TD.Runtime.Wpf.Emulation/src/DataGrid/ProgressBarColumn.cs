/*
 * Defines a grid column whose cells show a GridProgressBar. Setting BindingPath builds the cell
 * template that binds the bar's Value; CreateCellElement then takes the bar made from that
 * template and configures it from the per-cell properties the parent ExtendedDataGrid returns, so
 * the column works only inside such a grid. The remaining members implement IDataGridColumn by
 * mapping onto the grid column's own properties.
 */
using System;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using Elmerio.TD.Common;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
    public class ProgressBarColumn : GridViewDataColumn , IDataGridColumn
    {
        public ProgressBarColumn()
        {
            // Cells are display-only: skipped by Tab, read-only, neither groupable nor filterable,
            // with custom sorting switched on.
            TabStopMode = GridViewTabStop.Skip;
            IsGroupable = false;
            DataType = typeof(double);
            IsReadOnly = true;
            IsFilterable = false;
            IsCustomSortingEnabled = true;
            HeaderTextAlignment = TextAlignment.Center;
        }

        public override FrameworkElement CreateCellElement(GridViewCell cell, object dataItem)
        {
            // The element comes from the template built in BindingPath, so BindingPath has to be
            // set before cells are created.
            var element = base.CreateCellElement(cell, dataItem) as GridProgressBar;
            ExtendedDataGrid dg = Parent as ExtendedDataGrid;
            CellProperties localProperties = dg.GetCellProperties(cell);

            System.Drawing.Color color = (System.Drawing.Color)localProperties[CellProperty.CellColor];
            color = (System.Drawing.Color)localProperties[CellProperty.CellColor];
            // An empty CellColor leaves the cell background untouched.
            if (color != System.Drawing.Color.Empty)
            {
                cell.Background = new SolidColorBrush(System.Windows.Media.Color.FromRgb(color.R, color.G, color.B));
            }

            // Each of these setters calls the bar's Configure, which draws only once the bar is
            // loaded.
            element.Minimum = (double)localProperties[CellProperty.Min];
            element.Maximum = (double)localProperties[CellProperty.Max];
            element.BeginRGB = (int)localProperties[CellProperty.CellStartColor];

            element.EndRGB = (int)localProperties[CellProperty.CellEndColor];

            element.Reversed = (bool)localProperties[CellProperty.Reversed];
            element.Value = System.Convert.ToDouble(localProperties[CellProperty.CellContext]);

            if (!string.IsNullOrEmpty(ToolTip as string))
                element.ToolTip = ToolTip;

            // Zero padding and stretched content let the bar span the full cell width.
            cell.Padding = new Thickness(0.0);
            cell.HorizontalContentAlignment = System.Windows.HorizontalAlignment.Stretch;

            return element;

        }

        public bool ShowHeaderIcons { get; set; }

        public object GetCellValue(int rowIdx)
        {
            return (Parent as ExtendedDataGrid).GetCellValue(this, rowIdx);
        }

        public string ColumnId { get; set; }
        public VerticalAlignment VerticalAlignment { get; set; }

        public bool Visible
        {
            get { return IsVisible; }
            set { IsVisible = value; }
        }

        private EventHandler ca;
        public event EventHandler OnChange
        {
            // Synchronized accessors lock on the column instance while combining or removing
            // handlers.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { ca = (EventHandler)Delegate.Combine(ca, value); }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { ca = (EventHandler)Delegate.Remove(ca, value); }
        }

        private string bindPath;

        public string BindingPath
        {
            get
            {
                return bindPath;
            }
            set
            {
                bindPath = value;

                // Each set builds a new sealed template, a GridProgressBar 20 pixels high whose
                // Value is bound to the given path, and replaces the previous one.
                FrameworkElementFactory factory = new FrameworkElementFactory(typeof(GridProgressBar));
                Binding binding = new Binding(value);
                factory.SetBinding(GridProgressBar.ValueProperty, binding);
                factory.SetValue(FrameworkElement.HeightProperty, 20D);

                DataTemplate fetempl = new DataTemplate();
                fetempl.VisualTree = factory;
                this.CellTemplate = fetempl;
                this.CellTemplate.Seal();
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

        /// <summary>
        /// Width of this column in pixels
        /// </summary>
        public double ColumnWidth
        {
            get
            {
                // Reads the length's numeric value; setting creates a new GridViewLength from the
                // pixel count.
                return Width.Value;
            }
            set
            {
                Width = new GridViewLength(value);
            }
        }

        public string Format { get; set; }

        private Font font;
        public Font Font
        {
            get
            {
                return font;
            }
            set
            {
                if (ReferenceEquals(value, font))
                    return;

                font = value;
            }
        }

        public FlowDirection FlowDirection { get; set; }

        /// <summary>
        /// Explicit implementations route the interface's TextAlignment, IsFrozen and ToolTip to
        /// the base column; IsFrozen is read-only through the interface.
        /// </summary>
        TextAlignment IDataGridColumn.TextAlignment { get { return base.TextAlignment; } set { base.TextAlignment = value; } }
        bool IDataGridColumn.IsFrozen { get { return base.IsFrozen; } }
        object IDataGridColumn.ToolTip { get { return base.ToolTip; } set { base.ToolTip = value; } }
    }
}
