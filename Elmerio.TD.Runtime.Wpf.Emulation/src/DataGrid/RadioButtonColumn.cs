/*
 * Telerik grid column that shows a bound boolean as a radio button with a text label beside it.
 * Setting BindingPath builds a cell template of GridRadioButton bound to that path and reuses the
 * binding as the column's data member. CreateCellElement styles each generated button from the
 * parent ExtendedDataGrid's cell properties and wraps it in a horizontal panel with a label bound
 * through LabelConverter. It also wires change events to OnChange, and clicking a checked button
 * unchecks it, so it toggles like a check box. The remaining members adapt the column to
 * IDataGridColumn.
 */
using System;
using Telerik.Windows.Controls;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Drawing;
using System.Windows.Media;
using Elmerio.TD.Common;
using Telerik.Windows.Controls.GridView;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
    public class RadioButtonColumn : GridViewBoundColumnBase, IDataGridColumn
    {
        /// <summary>
        /// One converter is shared by every cell's label; it reads OnValue and OffValue from this
        /// column each time it converts.
        /// </summary>
        LabelConverter lblConverter;

        #region Constructors
        public RadioButtonColumn()
        {
            IsFilterable = false;
            HeaderTextAlignment = TextAlignment.Center;

            lblConverter = new LabelConverter(this);
        }
        #endregion

        #region CreateElement
        public override System.Windows.FrameworkElement CreateCellElement(Telerik.Windows.Controls.GridView.GridViewCell cell, object dataItem)
        {
            // The base call builds the cell content from the template set by BindingPath, so the
            // result is expected to be a GridRadioButton; the parent must be an ExtendedDataGrid.
            RadioButton radioBtn = base.CreateCellElement(cell, dataItem) as RadioButton;
            ExtendedDataGrid ctrl = this.Parent as ExtendedDataGrid;
            CellProperties cellProps = ctrl.GetCellProperties(cell);
            radioBtn.Focusable = true;
            

            // text color...
            System.Drawing.Color c;
            // Empty means no per-cell color; otherwise R, G and B are copied and alpha is dropped.
            // Text color goes on the button, background on the whole cell.
            if ((c = (System.Drawing.Color)cellProps[CellProperty.TextColor]) != System.Drawing.Color.Empty)
                radioBtn.Foreground = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(c.R, c.G, c.B));

            // background color...
            if ((c = (System.Drawing.Color)cellProps[CellProperty.BackgroundColor]) != System.Drawing.Color.Empty)
                cell.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(c.R, c.G, c.B));

            // tooltip...
            if (!string.IsNullOrEmpty(this.ToolTip as string))
                radioBtn.ToolTip = this.ToolTip;

            // unchecked...
            radioBtn.IsChecked = false;
            radioBtn.VerticalAlignment = System.Windows.VerticalAlignment.Center;
            radioBtn.VerticalContentAlignment = VerticalAlignment.Center;
            radioBtn.Margin = new System.Windows.Thickness(2, 0, 0, 0);
            // The handlers are attached only after the button is set unchecked, so that initial
            // set does not reach OnChange.
            radioBtn.PreviewMouseLeftButtonDown += radioBtn_PreviewMouseLeftButtonDown;
            radioBtn.Unchecked += new System.Windows.RoutedEventHandler(this.ValueChanged);
            radioBtn.Checked += new System.Windows.RoutedEventHandler(this.ValueChanged);
            // The panel takes the column's FlowDirection, so in right-to-left columns the label
            // appears to the left of the button.
            StackPanel stack = new StackPanel() { Orientation = Orientation.Horizontal, FlowDirection = FlowDirection };
            Label lbl = new Label();
            // The label binds to the same path as the button and shows the converter's On or Off
            // text.
            lbl.SetBinding(Label.ContentProperty, new System.Windows.Data.Binding(bindPath)
            {
                Converter = lblConverter
            });
            stack.Children.Add(radioBtn);
            stack.Children.Add(lbl);
            // text alignment...
            switch (this.TextAlignment)
            {
                // Column text alignment becomes the cell's horizontal content alignment; Justify
                // falls through to Left.
                case System.Windows.TextAlignment.Center:
                    cell.HorizontalContentAlignment = System.Windows.HorizontalAlignment.Center;
                    break;
                case System.Windows.TextAlignment.Right:
                    cell.HorizontalContentAlignment = System.Windows.HorizontalAlignment.Right;
                    break;
                default:
                    cell.HorizontalContentAlignment = System.Windows.HorizontalAlignment.Left;
                    break;
            }

            return stack;
        }

        void radioBtn_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            RadioButton radioBtn = sender as RadioButton;
            // A click normally cannot uncheck a radio button. When it is already checked, the
            // click is marked handled so the default handling does not check it again, and it is
            // unchecked directly, which raises Unchecked and so OnChange.
            if (radioBtn.IsChecked ?? false)
            {
                e.Handled = true;
                radioBtn.IsChecked = false;
            }
        }
        #endregion

        #region events

        private void ValueChanged(object sender, RoutedEventArgs e)
        {
            // Forwards both Checked and Unchecked, with the radio button as sender; nothing
            // happens when there are no subscribers.
            if (OnChange != null)
                OnChange(sender, e);
        }
        #endregion

        #region IGridColumn methods

        public string OnValue { get; set; }
        public string OffValue { get; set; }

        public object GetCellValue(int rowIdx)
        {
            // Delegates to the parent ExtendedDataGrid, so the column must belong to one.
            return (this.Parent as ExtendedDataGrid).GetCellValue(this, rowIdx);
        }

        #endregion


        /// <summary>
        /// Maps the bound value to OnValue or OffValue text; null or DBNull, or any value while
        /// OnValue is empty, gives an empty string. With OnValue "Yes" and OffValue "No": "true" or
        /// "Yes" gives Yes, "maybe" gives No, 1 gives Yes, and a value Convert.ToBoolean cannot
        /// handle gives No.
        /// </summary>
        internal class LabelConverter : System.Windows.Data.IValueConverter
        {
            RadioButtonColumn radioColumn;

            internal LabelConverter(RadioButtonColumn radioCol)
            {
                radioColumn = radioCol;
            }

            public object Convert(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture)
            {
                if (value == null || value is DBNull)
                    return "";
                if (!string.IsNullOrEmpty(radioColumn.OnValue))
                {
                    bool boolValue = false;
                    if (value is string)
                    {
                        string s = value as string;
                        // bool.TryParse accepts True or False in any case first; only other
                        // strings are compared with OnValue, exactly and case-sensitively.
                        if (!bool.TryParse(s, out boolValue))
                        {
                            boolValue = s.Equals(radioColumn.OnValue);
                        }
                    }
                    else
                    {
                        try
                        {
                            boolValue = System.Convert.ToBoolean(value);
                        }
                        catch(Exception e) { }
                    }
                    if (!boolValue)
                        return radioColumn.OffValue;
                    else
                        return radioColumn.OnValue;
                }
                return "";
            }

            public object ConvertBack(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture)
            {
                return value;
            }
        }

        #region properties

        /// <summary>
        /// Raised for each Checked or Unchecked event on any cell's radio button.
        /// </summary>
        public event System.EventHandler OnChange;

        public string ColumnId { get; set; }
        public VerticalAlignment VerticalAlignment { get; set; }
        bool IDataGridColumn.IsFrozen
        {
            get
            {
                return this.IsFrozen;
            }
        }
        /// <summary>
        /// Maps straight to the column's IsVisible.
        /// </summary>
        public bool Visible
        {
            get
            {
                return IsVisible;
            }
            set
            {
                IsVisible = value;
            }
        }

        /// <summary>
        /// THIS IS ALSO KNOWN AS BINDPATH
        /// </summary>
        string bindPath;
        /// <summary>
        /// Setting the path rebuilds the cell template: each cell gets a GridRadioButton whose
        /// IsChecked is bound to the path, and the same binding becomes DataMemberBinding.
        /// CreateCellElement also uses bindPath for the label, so it must be set before cells are
        /// created.
        /// </summary>
        public string BindingPath
        {
            get
            {
                return bindPath;
            }
            set
            {
                bindPath = value;

                // build an XAML template that has a radio button bound to the
                // data property
                FrameworkElementFactory chkBoxFactory = new FrameworkElementFactory(typeof(GridRadioButton));

                // instantiate the binding
                Binding isCheckedBinding = new Binding(value);

                // bind the radio button IsChecked to the specified property
               chkBoxFactory.SetBinding(RadioButton.IsCheckedProperty, isCheckedBinding);

                // instantiate the template and assign the XAML tree
                DataTemplate template = new DataTemplate();
                template.VisualTree = chkBoxFactory;
                this.CellTemplate = template;
                // Sealing makes the assigned template read-only.
                this.CellTemplate.Seal();
                this.DataMemberBinding = isCheckedBinding;
            }
        }

        /// <summary>
        /// Radio button that does not stay indeterminate: when IsChecked becomes null it is reset
        /// to false, and InternalSetChecked is true only while that reset runs.
        /// </summary>
        internal class GridRadioButton : RadioButton
        { 
            internal bool InternalSetChecked { get; set; }

            protected override void OnPropertyChanged(System.Windows.DependencyPropertyChangedEventArgs e)
            {
                base.OnPropertyChanged(e);

                if (e.Property.Equals(RadioButton.IsCheckedProperty) && e.NewValue == null)
                {
                    InternalSetChecked = true;
                    IsChecked = false;
                    InternalSetChecked = false;
                }
            }
        }

        System.Windows.TextAlignment IDataGridColumn.TextAlignment
        {
            get
            {
                return TextAlignment;
            }
            set
            {
                TextAlignment = value;
            }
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

        public string HeaderText
        {
            get
            {
                // Returns null when the header is not a string.
                return this.Header as string;
            }
            set
            {
                this.Header = value;
            }
        }
       
        /// <summary>
        /// Reads Width.Value, and sets the width as a new GridViewLength built from the number.
        /// </summary>
        public double ColumnWidth
        {
            get
            {
                return this.Width.Value;
            }
            set
            {
                this.Width = new GridViewLength(value);
            }
        }
        public string Format { get; set; }
        System.Drawing.Font font;
        public Font Font
        {
            get { return font; }
            set
            {
                if (value != font)
                {
                    font = value;
                }
            }
        }
        /// <summary>
        /// Applied to the stack panel of each cell created after it is set.
        /// </summary>
        public FlowDirection FlowDirection { get; set; }

        

        #endregion
    }
}
