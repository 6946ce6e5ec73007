namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    // These two enums are shared by the WPF emulation and the chart engine it hosts, so they live
    // in the assembly both reference.

    /// <summary>Where content sits in its box: a SAL alignment value, Dflt for the control's own.</summary>
    public enum Alignment
    {
        Dflt = 0,
        TopLeft,
        TopCenter,
        TopRight,
        MiddleLeft,
        MiddleCenter,
        MiddleRight,
        BottomLeft,
        BottomCenter,
        BottomRight,
    }

    /// <summary>The dash pattern of a drawn line.</summary>
    public enum LineStyle
    {
        Solid = 0,
        Dash,
        Dot,
        DashDot,
        DashDotDot,
    }
}
