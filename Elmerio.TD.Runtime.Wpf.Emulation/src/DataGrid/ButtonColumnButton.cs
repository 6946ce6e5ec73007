/*
 * A grid-cell button that rebuilds its own content whenever Content is set to something other than
 * a visual element. It asks the owning ExtendedDataGrid for the picture and cell properties of
 * Cell and builds one of four layouts: image with optional caption, check box with label, wrapping
 * text block, or plain aligned text. OnPropertyChanged expects Cell to be set whenever Content
 * changes. Select moves the grid's selection to the cell's row and marks the cell current.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Telerik.Windows.Controls.GridView;
using Elmerio.TD.Runtime.Wpf.Emulation;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
    public class ButtonColumnButton : System.Windows.Controls.Button, ICellControl
    {
        /// <summary>
        /// One zero thickness, shared by the button and by the labels built below, so content sits
        /// against the cell edge.
        /// </summary>
        static Thickness PaddingZero = new Thickness(0);

        public ButtonColumnButton()
        {
            Padding = PaddingZero;
            // Height is set on Loaded rather than here, because Cell is assigned after
            // construction and its ActualHeight only reflects layout by then.
            Loaded += new RoutedEventHandler(ButtonColumnButton_Loaded);
        }

        void ButtonColumnButton_Loaded(object sender, RoutedEventArgs e)
        {
            // Example: a cell 22 units high gives a 20-unit button; a null Cell leaves Height
            // untouched.
            if (Cell != null)
                Height = Cell.ActualHeight - 2;
        }

        internal GridViewCell Cell { get; set; }

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);
            
            // The FrameworkElement test ends recursion. Each branch below assigns a StackPanel,
            // TextBlock or Image to Content, which raises this override again, and that new value
            // passes through untouched.
            if (e.Property == ContentProperty &&
                !(e.NewValue is FrameworkElement) &&
                Cell.Column != null)
            {
                var column = Cell;
                var grid = column.Column.DataControl as ExtendedDataGrid;

                var picture = grid.GetCellPicture(column);
                var properties = grid.GetCellProperties(column);
                var wordWrap = (bool)properties[Elmerio.TD.Common.CellProperty.WordWrap];
                // With no picture the text layouts apply; with a picture the image layout at the
                // end applies instead.
                if (picture == null)
                {
                    var align = (Elmerio.TD.Common.ButtonTextAlign)properties[Elmerio.TD.Common.CellProperty.ButtonTextAlign];
                    // The check-box layout takes priority over word wrap, and the label gets the
                    // raw new value, so non-string content still shows.
                    if ((bool)properties[Elmerio.TD.Common.CellProperty.HasCheckBox])
                    {
                        var panel = new StackPanel();
                        var checkBox = new System.Windows.Controls.CheckBox();
                        var label = new System.Windows.Controls.Label();

                        panel.Orientation = Orientation.Horizontal;
                        label.Content = e.NewValue;
                        label.Padding = PaddingZero;
                        panel.Children.Add(checkBox);
                        panel.Children.Add(label);

                        // An alignment outside these three cases leaves the label at its default
                        // alignment.
                        switch (align)
                        {
                            case Elmerio.TD.Common.ButtonTextAlign.Center:
                                label.HorizontalAlignment = System.Windows.HorizontalAlignment.Center;
                                break;
                            case Elmerio.TD.Common.ButtonTextAlign.Left:
                                label.HorizontalAlignment = System.Windows.HorizontalAlignment.Left;
                                break;
                            case Elmerio.TD.Common.ButtonTextAlign.Right:
                                label.HorizontalAlignment = System.Windows.HorizontalAlignment.Right;
                                break;
                        }

                        Content = panel;
                        return;
                    }

                    if (wordWrap)
                    {
                        var label = new TextBlock();

                        label.TextWrapping = TextWrapping.Wrap;
                        // The `as string` cast gives null for non-string content, which leaves the
                        // text block empty.
                        label.Text = e.NewValue as string;

                        switch (align)
                        {
                            case Elmerio.TD.Common.ButtonTextAlign.Center:
                                label.TextAlignment = TextAlignment.Center;
                                break;
                            case Elmerio.TD.Common.ButtonTextAlign.Left:
                                label.TextAlignment = TextAlignment.Left;
                                break;
                            case Elmerio.TD.Common.ButtonTextAlign.Right:
                                label.TextAlignment = TextAlignment.Right;
                                break;
                        }

                        Content = label;
                        return;
                    }

                    // Plain text stays as the button's own content, so only
                    // HorizontalContentAlignment changes and Content is not reassigned.
                    switch (align)
                    {
                        case Elmerio.TD.Common.ButtonTextAlign.Center:
                            HorizontalContentAlignment = System.Windows.HorizontalAlignment.Center;
                            break;
                        case Elmerio.TD.Common.ButtonTextAlign.Left:
                            HorizontalContentAlignment = System.Windows.HorizontalAlignment.Left;
                            break;
                        case Elmerio.TD.Common.ButtonTextAlign.Right:
                            HorizontalContentAlignment = System.Windows.HorizontalAlignment.Right;
                            break;
                    }

                    return;
                }

                var text = e.NewValue as string;
                // The image is capped at 24 units high and scaled uniformly, so it never stretches
                // the row.
                var image = new System.Windows.Controls.Image { Source = picture, MaxHeight = 24, Stretch = Stretch.Uniform };

                // A StackPanel stacks vertically by default, so a non-empty caption sits below the
                // image; null or empty text shows the image alone.
                if (!string.IsNullOrEmpty(text))
                {
                    var label = new System.Windows.Controls.Label { Content = text, Padding = PaddingZero };
                    var panel = new StackPanel();
                    
                    panel.Children.Add(image);
                    panel.Children.Add(label);

                    Content = panel;
                }
                else
                {
                    Content = image;
                }
            }
        }

        #region ICellControl Members

        public void Select()
        {
            var row = Cell.ParentRow;
            var grid = ((GridViewRowItem)row).GridViewDataControl as ExtendedDataGrid;

            // The row index comes from searching the grid's Items for the row's data item, so it
            // follows the current item order.
            grid.SelectedIndex = grid.Items.IndexOf(row.Item);
            Cell.IsCurrent = true;
        }

        #endregion
    }
}
