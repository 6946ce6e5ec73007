using System;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    // The WinForms enums that compiled programs and the runtime use, with the WinForms values
    // where a program may hold them as numbers.

    [Flags]
    public enum AnchorStyles { None = 0, Top = 1, Bottom = 2, Left = 4, Right = 8 }

    public enum CloseReason { None = 0, WindowsShutDown, MdiFormClosing, UserClosing, TaskManagerClosing, FormOwnerClosing, ApplicationExitCall }

    [Flags]
    public enum ControlStyles { None = 0, Selectable = 0x10, StandardDoubleClick = 0x1000 }

    public enum DialogResult { None = 0, OK = 1, Cancel = 2 }

    /// <summary>The border and frame styles of panels, toolbars, frames and forms.</summary>
    public enum DisplayStyle
    {
        None = 0, Standard, System, Flat, FixedSingle, Fixed3D, Double, Etched, Etched2, Rounded,
        RoundedSingle, RoundedEtched, RoundedDropShadow, RoundedRaisedShadow, DropShadow, RaisedShadow,
        Shaded, Caption, Top, Bottom, Left, Right, TopShaded, BottomShaded, LeftShaded, RightShaded,
        Box, Box3D, Box3DRC, BoxCorner, BoxCorner3D, BoxCorner3DRC, Well,
    }

    public enum DockStyle { None = 0, Top, Bottom, Left, Right, Fill }

    public enum FlatStyle { Flat = 0, Popup, Standard, System }

    public enum FormWindowState { Normal = 0, Minimized, Maximized }

    public enum ImgStyle { ImageSingle = 0, ImageMultiple, Zoom }

    public enum MdiLayout { None = -1, Cascade = 0, TileHorizontal, TileVertical, ArrangeIcons }

    /// <summary>The kind of window that holds a form.</summary>
    public enum ParentFormType { None = 0, StandardForm, MdiChildForm, DockingForm, BrowserForm }

    public enum StartPosition { Manual = 0, CenterScreen, WindowsDefaultLocation, WindowsDefaultBounds, CenterParent }

    public enum TextImageRelation { Dflt = 0, Overlap, ImageBefore, TextBefore, ImageAbove, TextAbove }

    /// <summary>How many clicks a control takes to act.</summary>
    public enum MouseMode { None = 0, SingleClick, DoubleClick }

    /// <summary>The sides a docking form may be docked to.</summary>
    public enum DockingOrientationEnum { None = 0, Top, Bottom, Left, Right, All }

    public enum ToolBarPosition { Top = 0, Bottom, Left, Right }

    [Flags]
    public enum Keys
    {
        None = 0, Tab = 9, ShiftKey = 16, Space = 32, Left = 37, Up = 38, Right = 39, Down = 40, Help = 47,
        Shift = 0x10000, Control = 0x20000, Alt = 0x40000,
    }

    [Flags]
    public enum MouseButtons { None = 0, Left = 0x100000, Right = 0x200000, Middle = 0x400000, XButton1 = 0x800000, XButton2 = 0x1000000 }

    public enum View { LargeIcon = 0, Details, SmallIcon, List, Tile }

    public enum SortOrder { None = 0, Ascending, Descending }

    public enum FormBorderStyle { None = 0, FixedSingle, Fixed3D, FixedDialog, Sizable, FixedToolWindow, SizableToolWindow }

    public enum TreeViewAction { None = 0, ByKeyboard, ByMouse, Collapse, Expand }
}
