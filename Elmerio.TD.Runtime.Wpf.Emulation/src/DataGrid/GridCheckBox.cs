/*
 * Supplies the check box used in data grid check box cells and the converter that maps cell values
 * to and from its checked state. GridCheckBox refuses the indeterminate state and flags changes
 * that come from a user click. CheckBoxValueConverter reads strings, numbers and other values as
 * booleans and, when the owning CheckBoxColumn has a CheckedValue, converts back to that column's
 * checked or unchecked value.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Telerik.Windows.Controls.GridView;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
    public class GridCheckBox : CheckBox
    {
        internal GridViewCell GridCell { get; set; }
        internal bool ClickInitiatedChange { get; set; }

        public GridCheckBox()
        {
            Application.InitializeStyle(this);
            Margin = new Thickness(2, 0, 0, 0);
            IsTabStop = false;
        }

        protected override void OnIndeterminate(RoutedEventArgs e)
        {
            base.OnIndeterminate(e);
            // CheckBox columns do not support indeterminate state. Set to false when indeterminate state is detected.
            IsChecked = false;
        }

        protected override void OnClick()
        {
            // setting if a checkbox property has been changed made by the user or programmatically
            // can be useful when depending on change events in the checkbox, such as csm command binding,
            // which fires only when there are bound commands
            ClickInitiatedChange = true;
            // Handlers raised synchronously while the base toggles the state see the flag as true;
            // afterwards it reads false again.
            base.OnClick();
            ClickInitiatedChange = false;
        }
    }

    public class CheckBoxValueConverter : IValueConverter
    {
        CheckBoxColumn column;

        internal CheckBoxValueConverter(CheckBoxColumn col)
        {
            column = col;
        }

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // DBNull and null both read as unchecked.
            if (value is DBNull || value == null)
            {
                return false;
            }

            if (value is string)
            {
                Boolean bv;
                Decimal dv;
                string valueString = (value as string);
                // Parsing order matters: "true" or "False" parse as booleans first, then any
                // number counts as checked when nonzero ("0.00" gives false), and only otherwise
                // is the text compared with CheckedValue; the decimal parse uses the current
                // culture.
                if (Boolean.TryParse(valueString, out bv))
                {
                    return bv;
                }
                else if (Decimal.TryParse(valueString, out dv))
                {
                    return dv != 0;
                }
                else if (!string.IsNullOrEmpty(column.CheckedValue))
                {
                    return valueString == column.CheckedValue;
                }
            }
            else
            {
                // For non-strings a configured CheckedValue wins: an int 1 with CheckedValue "1"
                // is checked through ToString.
                if (!string.IsNullOrEmpty(column.CheckedValue))
                {
                    var str = value.ToString();
                    return str == column.CheckedValue;
                }
                else if (value is System.IConvertible)
                {
                    return System.Convert.ToBoolean(value);
                }
            }

            return false;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // The incoming value must be a bool; with no CheckedValue it is converted to the
            // target type, so an int column receives 1 or 0.
            var bv = (bool)value;
            if (!string.IsNullOrEmpty(column.CheckedValue))
            {
                if (!bv)
                {
                    return column.UncheckedValue;
                }
                else
                {
                    return column.CheckedValue;
                }
            }
            else
            {
                return System.Convert.ChangeType(bv, targetType);
            }
        }
    }
}
