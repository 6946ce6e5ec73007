using System;
using System.Globalization;
using System.Windows.Data;
using Elmerio.TD.Common;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
    /// <summary>A cell element of a grid column that the form can select, as a click would.</summary>
    public interface ICellControl
    {
        void Select();
    }

    /// <summary>
    /// Converts a text column's cell value to the text shown and back. The display text takes the
    /// column's format; the edit text is the plain value. The column's text format changes the
    /// case of what is typed.
    /// </summary>
    public class TextValueConverter : IValueConverter
    {
        private readonly IDataGridColumn column;
        private readonly bool forEditing;

        public TextValueConverter(IDataGridColumn column, bool forEditing)
        {
            this.column = column;
            this.forEditing = forEditing;
        }

        /// <summary>The converter of a popup editor: it shows and gives back the plain text.</summary>
        public bool ForPopupEdit { get; set; }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value == null || value == DBNull.Value)
                return string.Empty;
            string format = column.Format;
            if (!forEditing && !ForPopupEdit && !string.IsNullOrEmpty(format))
                return string.Format(culture, format.Contains("{") ? format : "{0:" + format + "}", value);
            return System.Convert.ToString(value, culture);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            string text = value as string;
            var textColumn = column as IDataGridTextColumn;
            if (text != null && textColumn != null)
            {
                if (textColumn.TextFormat == TextFormat.Uppercase) text = text.ToUpper(culture);
                else if (textColumn.TextFormat == TextFormat.Lowercase) text = text.ToLower(culture);
            }
            if (ForPopupEdit || targetType == typeof(string) || targetType == typeof(object))
                return text;
            if (string.IsNullOrEmpty(text))
                return DBNull.Value;
            return System.Convert.ChangeType(text, Nullable.GetUnderlyingType(targetType) ?? targetType, culture);
        }
    }
}
