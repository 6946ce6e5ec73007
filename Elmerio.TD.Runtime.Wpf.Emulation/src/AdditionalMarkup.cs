using System.Drawing.Design;
using System.Windows;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    // Property Grid
    
    public enum AutoSizeMode : int
    {
        //
        // Summary:
        //     The control grows and shrinks to fit its contents. The control cannot be resized
        //     by the user.
        GrowAndShrink = 0,
        //
        // Summary:
        //     The control can grow to fit its contents, but cannot shrink to the smallest
        //     size. The control cannot be resized by the user.
        GrowOnly = 1,
        // The control keeps the size it is given.
        No = 2,
    }

    /// <summary>
    /// The numeric values are explicit. Code that stores or compares these numbers relies on them,
    /// so members must not be renumbered.
    /// </summary>
    public enum BorderStyle : int
    {
        //
        // Summary:
        //     Specifies no border.
        None = 0,
        //
        // Summary:
        //     Specifies a single line border.
        FixedSingle = 1,
        //
        // Summary:
        //     Specifies a three dimensional border.
        Fixed3D = 2,
        //
        // Summary:
        //     Specifies a solid border.
        Solid = 3,
        //
        // Summary:
        //     Specifies a drop-shadow border.
        DropShadow = 4,
        //
        // Summary:
        //     Specifies a three-dimensional raised effect.
        RaisedShadow = 5,
        //
        // Summary:
        //     Specifies a three-dimensional etched shadow effect.
        Etched = 6,
        //
        // Summary:
        //     A flat border.
        Flat = 7,
        Line = 8,
        RoundedRectangle2D = 9,
        InsetRectangle3D = 10,
        SunkenRectangle3D = 11,
    }

    // DataGrid

    public enum BtnStyle : int
    {
        //
        // Summary:
        //     Draws data field check boxes as a toggle button that appear in a pressed or
        //     unpressed state.
        Palette = 1,
        //
        // Summary:
        //     Draws data field check boxes as a radio buttons.
        Radio = 2,
        //
        // Summary:
        //     Draws data field check boxes as a traditional check boxes with a check mark
        //     when selected.
        Check = 3,
    }

    
    public enum ColumnHeaderStyle : int
    {
        //
        // Summary:
        //     Column headers are not displayed.
        None = 0,
        //
        // Summary:
        //     Column headers are displayed but cannot be clicked.
        Nonclickable = 1,
        //
        // Summary:
        //     Column headers are displayed and can be clicked.
        Clickable = 2,
    }

    public enum ComboBoxStyle : int
    {
        //
        // Summary:
        //     Specifies that the editable text box and list part is always visible. The user
        //     can type text into the text box portion to either search a value matching the
        //     one typed or select an item from the list box portion of the combo box.
        Simple = 0,
        //
        // Summary:
        //     Specifies that the editable text box and list part are shown when the combo
        //     box is active. The user can change the selected value by either typing the
        //     text or selecting an item from the list.
        DropDown = 1,
        //
        // Summary:
        //     Specifies that the text box is replaced by an item display area. You cannot
        //     type a value in the display area; a value is selected from the list associated
        //     with the combo box.
        DropDownList = 2,
        ddList = DropDownList,
    }
    /// <summary>
    /// None is 8, not 0, so default(Corner) is Top.
    /// </summary>
    internal enum Corner : int
    {
        Top = 0,
        TopRight = 1,
        TopLeft = 2,
        Left = 3,
        Right = 4,
        Bottom = 5,
        BottomLeft = 6,
        BottomRight = 7,
        None = 8,
    }

    /// <summary>
    /// default(Corners) is Square.
    /// </summary>
    public enum Corners : int
    {
        Square = 0,
        Round = 1,
        Corner = 2,
    }
}
