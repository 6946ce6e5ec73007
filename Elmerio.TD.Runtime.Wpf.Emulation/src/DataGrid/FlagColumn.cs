/*
 * Shows one narrow column of row-state icons in a Telerik grid, read from each row's
 * "colSalRowFlags" bit field. The constructor builds a sealed cell template whose Image source
 * comes from a MultiBinding of that field and the Image itself, both passed to the nested
 * FlagToImageConverter. The converter turns the flags into a deleted, added or edited icon and
 * also enables or disables the row that contains the image. CreateCellElement either uses that
 * template or, when MirrorColumn is set, shows another column's text instead. The remaining
 * members hold or forward the column settings that IDataGridColumn requires.
 */
using System;
using System.Windows.Data;
using System.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using Elmerio.TD.Common;
using System.Windows;
using System.Windows.Media.Imaging;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
    public class FlagColumn : Telerik.Windows.Controls.GridViewColumn, IDataGridColumn
    {
        /// <summary>
        /// Index into DataControl.Columns of the column whose text is shown instead of icons; -1
        /// means icons are shown.
        /// </summary>
        int mCol = -1;
        private System.Drawing.Font font = null;

        /// <summary>
        /// Sets up a fixed 20-unit column that tab navigation skips and that cannot be grouped or
        /// resized. It then builds the icon template and presets the column filter on the flags
        /// value.
        /// </summary>
        public FlagColumn(Telerik.Windows.Controls.RadGridView grid)
        {
            TabStopMode = Telerik.Windows.Controls.GridView.GridViewTabStop.Skip;
            Width = new Telerik.Windows.Controls.GridViewLength(20);
            IsGroupable = false;
            IsFilterable = false;
            IsResizable = false;

            //setup cell template
            FrameworkElementFactory image = new FrameworkElementFactory(typeof(Image));
            MultiBinding multipleBindings = new MultiBinding();

            // First binding: the row's flag value, which the converter reads as values[0].
            multipleBindings.Bindings.Add(new System.Windows.Data.Binding("colSalRowFlags"));

            // Second binding: the Image element itself, which the converter reads as values[1] to
            // find the row that holds it.
            System.Windows.Data.Binding selfBinding = new System.Windows.Data.Binding();
            selfBinding.RelativeSource = RelativeSource.Self;
            multipleBindings.Bindings.Add(selfBinding);

            // The next line statically binds IMultiValueConverter to Image add the source property
            // So we wont have to do that in each konkrete cell binding.
            multipleBindings.Converter = new FlagToImageConverter(this);

            image.SetBinding(Image.SourceProperty, multipleBindings);
            DataTemplate dataTemplate = new DataTemplate();
            dataTemplate.VisualTree = image;
            CellTemplate = dataTemplate;
            // The template is already assigned, so sealing it keeps later code from changing the
            // VisualTree or the bindings it shares with every cell.
            CellTemplate.Seal(); //Locks this object to disallow modification

            IsCustomSortingEnabled = true;

            // The header background, when the resource is found, is reused as the background of
            // every cell in this column.
            object resource = TryFindResource("GridViewHeaderBackground");
            if (resource != null)
            {
                Style headerStyle = new Style();
                headerStyle.Setters.Add(new Setter(Control.BackgroundProperty, resource));
                CellStyle = headerStyle;
            }

            FilterMemberPath = "colSalRowFlags";
            FilterMemberType = typeof(int);

            // Notifications are suspended while both conditions and the operator are set, and
            // resumed once the filter is complete. The filter keeps flag values below 8192 or at
            // least 32768. For example, 4 and 32772 pass, but 8196 is filtered out.
            Telerik.Windows.Controls.GridView.IColumnFilterDescriptor filter = ColumnFilterDescriptor;

            filter.SuspendNotifications();

            filter.FieldFilter.Filter1.Operator = Telerik.Windows.Data.FilterOperator.IsLessThan;
            filter.FieldFilter.Filter1.Value = 8192;
            filter.FieldFilter.LogicalOperator = Telerik.Windows.Data.FilterCompositionLogicalOperator.Or;
            filter.FieldFilter.Filter2.Operator = Telerik.Windows.Data.FilterOperator.IsGreaterThanOrEqualTo;
            filter.FieldFilter.Filter2.Value = 32768;

            filter.ResumeNotifications();
        }

        public event System.EventHandler OnChange;


        /// <summary>
        /// A value of -1 is the default and means icons are shown; any other value must be a valid
        /// index of an IDataGridColumn in DataControl.Columns.
        /// </summary>
        public int MirrorColumn
        {
            get
            {
                return mCol;
            }
            set
            {
                mCol = value;
            }
        }

        public bool ShowHeaderIcons { get; set; }

        /// <summary>
        /// Maps a row's flag bits to an icon image and keeps the row's IsEnabled state in step with
        /// the disabled bit.
        /// </summary>
        public class FlagToImageConverter : IMultiValueConverter
        {
            FlagColumn flagCol;

            private static int ROW_Edited = 4;
            private static int ROW_New = 8;
            private static int ROW_HideMarks = 0x40;
            private static int ROW_MarkDeleted = 32;

            private static int ROW_Hidden = 8192;
            private static int ROW_Disabled = 32768;

            public FlagToImageConverter(FlagColumn flagCol)
            {
                this.flagCol = flagCol;
            }

            /// <summary>
            /// values[0] is the raw flag value as an int or a numeric string; values[1] is the
            /// Image being bound. When ShowHeaderIcons is false, the raw value is returned
            /// unchanged and the row is not touched. A null or DBNull value is also returned
            /// unchanged.
            /// </summary>
            public object Convert(object[] values, System.Type targetType, object parameter, System.Globalization.CultureInfo culture)
            {
                if (!flagCol.ShowHeaderIcons)
                {
                    return values[0];
                }

                Object value = values[0];
                if (!(value is System.DBNull) && value != null)
                {
                    int i = 0;
                    if (value is int)
                    {
                        i = (int)value;
                    }
                    else if (value is string)
                    {
                        // If the string does not parse, i stays 0, so no icon is chosen and the
                        // row is enabled.
                        int.TryParse((string)value, out i);
                    }

                    // With the 0x40 bit set no icon is chosen, but the enabled state below is
                    // still applied.
                    if ((i & ROW_HideMarks) != ROW_HideMarks)
                    {
                        string resource = null;
                        // first flags, then changes!!!
                        if ((i & ROW_MarkDeleted) == ROW_MarkDeleted)
                        {
                            resource = "deleted";
                        }
                        else if ((i & ROW_New) == ROW_New)
                        {
                            resource = "added";
                        }
                        else if ((i & ROW_Edited) == ROW_Edited)
                        {
                            resource = "edited";
                        }

                        if (resource != null)
                        {
                            BitmapImage bitmap = new BitmapImage();
                            bitmap.BeginInit();
                            // Loads the matching gif from this assembly's datagrid/images
                            // resources through a pack URI.
                            bitmap.UriSource = new System.Uri(@"pack://application:,,,/Elmerio.TD.Runtime.Wpf.Emulation;component/datagrid/images/" + resource + ".gif");
                            bitmap.EndInit();
                            value = bitmap;
                        }
                    }

                    // Walks up from the bound Image to its GridViewRow so that a set disabled bit
                    // (32768) makes the whole row read-only. For example, i = 32772 shows the
                    // edited icon and disables the row.
                    System.Windows.FrameworkElement fe = (values[1] as System.Windows.FrameworkElement);
                    GridViewRow row = Utils.FindVisualParent<GridViewRow>(fe);
                    if (row != null)
                    {
                        row.IsEnabled = !((i & ROW_Disabled) == ROW_Disabled);
                    }
                }

                // When no icon was chosen, the original flag value is returned.
                return value;
            }

            public object[] ConvertBack(object value, System.Type[] targetType, object parameter, System.Globalization.CultureInfo culture)
            {
                throw new System.NotSupportedException();
            }
        }

        /// <summary>
        /// Creates a cell using the cell template.
        /// </summary>
        public override System.Windows.FrameworkElement CreateCellElement(GridViewCell cell, object dataItem)
        {
            // Mirror mode skips the icon template and binds a TextBlock to the mirrored column's
            // BindingPath on the same data item.
            if (MirrorColumn != -1)
            {
                // when configured with a mirror column, just display its text.
                TextBlock txt = new TextBlock();
                IDataGridColumn c = this.DataControl.Columns[MirrorColumn] as IDataGridColumn;
                Binding binding = new Binding(c.BindingPath);
                txt.SetBinding(TextBlock.TextProperty, binding);
                return txt;
            }
            else
            {
                FrameworkElement e = base.CreateCellElement(cell, dataItem);
                Image img = e as Image;
                if (img != null)
                {
                    // The height can only be clamped once the image is in the visual tree and its
                    // cell has an ActualHeight.
                    img.Loaded += new RoutedEventHandler(img_Loaded);
                }

                return e;
            }
        }

        /// <summary>
        /// Limits the icon to 16 units, or to the cell height if that is smaller. Nothing happens
        /// when the image's direct parent is not a GridViewCell.
        /// </summary>
        void img_Loaded(object sender, RoutedEventArgs e)
        {
            Image img = sender as Image;
            GridViewCell cell = img.Parent as GridViewCell;
            if(cell != null)
            {
                img.Height = System.Math.Min(16, cell.ActualHeight);
            }
        }

        /// <summary>
        /// Delegates to the owning grid, so this column must sit inside an ExtendedDataGrid.
        /// </summary>
        public object GetCellValue(int rowIdx)
        {
            return (this.Parent as ExtendedDataGrid).GetCellValue(this, rowIdx);
        }
        public string ColumnId
        {
            get;
            set;
        }

        

        public string BindingPath
        {
            get;
            set;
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

        public bool Visible
        {
            get
            {
                return this.IsVisible;
            }
            set
            {
                this.IsVisible = value;
            }
        }

        public double ColumnWidth
        {
            get
            {
                // Returns only the numeric part of Width, whatever its unit type.
                return this.Width.Value;
            }
            set
            {
                this.Width = new Telerik.Windows.Controls.GridViewLength(value);
            }
        }

        public string Format { get; set; }

        /// <summary>
        /// The font is only stored. The cell template uses no font, so setting it changes nothing
        /// on screen.
        /// </summary>
        public System.Drawing.Font Font
        {
            get
            {
                return font;
            }
            set
            {
                if (value != font)
                {
                    font = value;
                }
            }
        }
        public System.Windows.FlowDirection FlowDirection { get; set; }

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

        bool IDataGridColumn.IsFrozen => this.IsFrozen;

        public VerticalAlignment VerticalAlignment { get; set; }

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
