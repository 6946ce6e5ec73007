using System.Collections.Generic;
using System.Drawing;

namespace Elmerio.TD.Common
{
    /// <summary>The display properties a grid keeps for one cell. Several callers name the same
    /// property differently; those names share one value.</summary>
    public enum CellProperty
    {
        None = 0,
        TextColor,
        ForeColor = TextColor,
        CellForeColor = TextColor,
        TEXT_COLOR = TextColor,
        Color = TextColor,
        BackgroundColor,
        BackColor = BackgroundColor,
        CellBackColor = BackgroundColor,
        BACKGROUND_COLOR = BackgroundColor,
        /// <summary>The fill colour of a progress-bar cell.</summary>
        CellColor,
        CellStartColor,
        CellEndColor,
        Min,
        Max,
        Reversed,
        Stretched,
        WordWrap,
        HasCheckBox,
        ButtonTextAlign,
        /// <summary>The cell's value as its control shows it.</summary>
        CellContext,
    }

    public enum ButtonTextAlign
    {
        Left,
        Center,
        Right,
    }

    /// <summary>Cell types of a grid column, numbered as the SAL column cell-type query reports them.</summary>
    public enum CellType
    {
        Text = 1,
        CheckBox = 2,
        DropDown = 3,
        PopupEdit = 4,
    }

    /// <summary>How a text column changes the case of what is typed.</summary>
    public enum TextFormat
    {
        None = 0,
        Unformatted,
        Lowercase,
        Uppercase,
    }

    /// <summary>
    /// The properties of one cell. A property never set reads as its default: an empty colour,
    /// 0 and 100 for the range, false for the switches, centred button text.
    /// </summary>
    public class CellProperties
    {
        private readonly Dictionary<CellProperty, object> values = new Dictionary<CellProperty, object>();

        public object this[CellProperty property]
        {
            get
            {
                object value;
                return values.TryGetValue(property, out value) ? value : DefaultOf(property);
            }
            set { values[property] = value; }
        }

        private static object DefaultOf(CellProperty property)
        {
            switch (property)
            {
                case CellProperty.TextColor:
                case CellProperty.BackgroundColor:
                case CellProperty.CellColor:
                    return System.Drawing.Color.Empty;
                case CellProperty.CellStartColor:
                case CellProperty.CellEndColor:
                    return 0;
                case CellProperty.Min:
                    return 0.0;
                case CellProperty.Max:
                    return 100.0;
                case CellProperty.Reversed:
                case CellProperty.Stretched:
                case CellProperty.WordWrap:
                case CellProperty.HasCheckBox:
                    return false;
                case CellProperty.ButtonTextAlign:
                    return ButtonTextAlign.Center;
                default:
                    return null;
            }
        }
    }
}
