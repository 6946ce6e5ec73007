/*
 * Draws a bordered frame in one of many display styles and can place a text caption over its top
 * edge. The static constructor registers eight dependency properties, each flagged AffectsRender,
 * so any change to them makes WPF call OnRender again. The public OnRender leaves drawing to the
 * plain Border in design mode. Otherwise it turns the System style into a concrete style based on
 * the application theme and hands the style and line thickness to the private overload. That
 * overload measures the caption, draws the frame for the chosen style, and then paints the caption
 * last so it sits on top of any frame line.
 */
namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    using System;
    using System.ComponentModel;
    using System.Windows;
    using System.Windows.Controls.Primitives;
    using System.Windows.Media;
    using System.Windows.Media.Animation;
    using System.Windows.Media.Effects;

    using System.Windows.Controls;

    using Telerik.Windows.Controls;

    using Brushes = System.Windows.Media.Brushes;
    using ColorConverter = System.Drawing.ColorConverter;
    using FontFamily = System.Windows.Media.FontFamily;
    using FontStyles = System.Windows.FontStyles;
    using FontWeights = System.Windows.FontWeights;

    public class StyledBorder : Border
    {
        /// <summary>
        /// These static fields are assigned once, in the static constructor, before any instance
        /// exists; each property wrapper below reads and writes through one of them.
        /// </summary>
        public static DependencyProperty DisplayStyleProperty;
        public static DependencyProperty LineBrushProperty;
        public static DependencyProperty TextBrushProperty;
        public static DependencyProperty HeaderProperty;
        public static DependencyProperty FontFamilyProperty;
        public static DependencyProperty FontStyleProperty;
        public static DependencyProperty FontSizeProperty;
        public static DependencyProperty LineThicknessProperty;

        /// <summary>
        /// Every registration uses AffectsRender, so setting any of these properties invalidates
        /// the visual and triggers a fresh OnRender pass.
        /// </summary>
        static StyledBorder()
        {
            // The default System does not pick a frame by itself; OnRender replaces it at draw
            // time with Flat or Rounded, depending on the theme.
            DisplayStyleProperty = DependencyProperty.Register("DisplayStyle", typeof(DisplayStyle),
                typeof(StyledBorder), new FrameworkPropertyMetadata(DisplayStyle.System,
                    FrameworkPropertyMetadataOptions.AffectsRender));

            LineBrushProperty = DependencyProperty.Register("LineBrush", typeof(Brush),
                typeof(StyledBorder), new FrameworkPropertyMetadata(Brushes.Black,
                    FrameworkPropertyMetadataOptions.AffectsRender));

            TextBrushProperty = DependencyProperty.Register("TextBrush", typeof(Brush),
                typeof(StyledBorder), new FrameworkPropertyMetadata(Brushes.Black,
                    FrameworkPropertyMetadataOptions.AffectsRender));

            // Header is typed as object, but OnRender only draws text when the value is a string
            // or a TextBlock; the empty-string default draws no caption.
            HeaderProperty = DependencyProperty.Register("Header", typeof(object),
                typeof(StyledBorder), new FrameworkPropertyMetadata("",
                    FrameworkPropertyMetadataOptions.AffectsRender));

            // This FontFamily is registered on StyledBorder with no Inherits option, so a font set
            // on an ancestor element does not flow into the caption.
            FontFamilyProperty = DependencyProperty.Register("FontFamily", typeof(FontFamily),
                typeof(StyledBorder), new FrameworkPropertyMetadata(new FontFamily("Calibri"),
                    FrameworkPropertyMetadataOptions.AffectsRender));

            FontStyleProperty = DependencyProperty.Register("FontStyle", typeof(FontStyle),
                typeof(StyledBorder), new FrameworkPropertyMetadata(FontStyles.Normal,
                    FrameworkPropertyMetadataOptions.AffectsRender));

            // Used as the em size of the caption's FormattedText, in device-independent units.
            FontSizeProperty = DependencyProperty.Register("FontSize", typeof(double),
                typeof(StyledBorder), new FrameworkPropertyMetadata(14.0,
                    FrameworkPropertyMetadataOptions.AffectsRender));

            // Stroke width of the main pen. When it is not set locally and the theme contains
            // "Aero", OnRender draws with 0.5 instead.
            LineThicknessProperty = DependencyProperty.Register("LineThickness", typeof(double),
                typeof(StyledBorder), new FrameworkPropertyMetadata(1.0D,
                    FrameworkPropertyMetadataOptions.AffectsRender));
        }

        public StyledBorder()
        {
        }

        // Public properties.
        public virtual DisplayStyle DisplayStyle
        {
            get
            {
                return (DisplayStyle)GetValue(DisplayStyleProperty);
            }
            set
            {
                SetValue(DisplayStyleProperty, value);
            }
        }

        public FontFamily FontFamily
        {
            get
            {
                return (FontFamily)GetValue(FontFamilyProperty);
            }
            set
            {
                SetValue(FontFamilyProperty, value);
            }
        }

        public FontStyle FontStyle
        {
            get
            {
                return (FontStyle)GetValue(FontStyleProperty);
            }
            set
            {
                SetValue(FontStyleProperty, value);
            }
        }

        public double FontSize
        {
            get
            {
                return (double)GetValue(FontSizeProperty);
            }
            set
            {
                SetValue(FontSizeProperty, value);
            }
        }

        /// <summary>
        /// Only string and TextBlock values produce a visible caption; TextBlock contributes just
        /// its Text, not its formatting.
        /// </summary>
        public object Header
        {
            get
            {
                return GetValue(HeaderProperty);
            }
            set
            {
                SetValue(HeaderProperty, value);
            }
        }

        /// <summary>
        /// BrushConverter lets XAML give this as a colour string; the brush feeds the main pen and
        /// the 1-unit "thin" pen used by most styles.
        /// </summary>
        [TypeConverter(typeof(System.Windows.Media.BrushConverter))]
        public Brush LineBrush
        {
            get
            {
                return (Brush)GetValue(LineBrushProperty);
            }
            set
            {
                SetValue(LineBrushProperty, value);
            }
        }

        /// <summary>
        /// Besides the stroke width, the truncated integer value sets how many nested outlines
        /// FixedSingle and RoundedSingle draw and how deep the shadow bands are.
        /// </summary>
        public double LineThickness
        {
            get
            {
                return (double)GetValue(LineThicknessProperty);
            }
            set
            {
                SetValue(LineThicknessProperty, value);
            }
        }

        /// <summary>
        /// Brush for the caption text only; the frame lines use LineBrush or fixed white, gray and
        /// black pens.
        /// </summary>
        [TypeConverter(typeof(System.Windows.Media.BrushConverter))]
        public Brush TextBrush
        {
            get
            {
                return (Brush)GetValue(TextBrushProperty);
            }
            set
            {
                SetValue(TextBrushProperty, value);
            }
        }

        protected override void OnRender(DrawingContext context)
        {
            // In the designer, the plain Border rendering is used and none of the custom styles
            // are drawn.
            if (DesignerProperties.GetIsInDesignMode(this))
            {
                base.OnRender(context);
                return;
            }

            // Copied into locals so the theme substitution below changes only this render pass,
            // never the stored property values.
            DisplayStyle style = DisplayStyle;
            double thickness = LineThickness;

            // System becomes Flat when the Application.Theme string contains "Aero" (a
            // case-sensitive match), and Rounded for any other theme.
            if (style == DisplayStyle.System)
            {
                string theme = Application.Theme;
                if (theme.IndexOf("Aero") != -1)
                {
                    style = DisplayStyle.Flat;
                    // ReadLocalValue returns UnsetValue when no local value exists, so a thickness
                    // coming from a style setter or the default is replaced by 0.5, while one set
                    // directly on the element is kept.
                    if (ReadLocalValue(LineThicknessProperty) == DependencyProperty.UnsetValue)
                        thickness = 0.5;
                }
                else
                {
                    style = DisplayStyle.Rounded;
                }
            }

            OnRender(context, style, thickness);
        }

        /// <summary>
        /// Builds the pens, works out the caption layout and the top-edge offset "left", draws the
        /// frame chosen by style, and then overlays the caption.
        /// </summary>
        private void OnRender(DrawingContext context, DisplayStyle style, double thickness)
        {
            // Only the Double branch uses this local, which falls back to white below; the other
            // branches pass the Background property itself, so they draw no fill when it is null.
            Brush background = Background;
            Pen pen = new Pen(LineBrush, thickness);

            // The thin pen is always 1 unit wide whatever LineThickness says; the two white pens
            // draw the light half of the etched and shadow effects.
            Pen thin = new Pen(LineBrush, 1.0);

            Pen thickShaded = new Pen(Brushes.White, thickness);
            Pen thinShaded = new Pen(Brushes.White, 1.0);

            object header = Header;
            double left;

            double actualWidth = ActualWidth;
            double actualHeight = ActualHeight;
            // roundSize is both the corner radius for Rounded and the x position of the caption.
            // The caption gap in the top line therefore runs from roundSize - 2 to roundSize +
            // text width + 2.
            double roundSize = 8;
            // Corner radius for RoundedEtched and RoundedSingle, taken as a tenth of the smaller
            // side: a 200 x 120 border gets radius 12.
            double size = Math.Min(actualWidth, actualHeight) / 10;

            Rect rect = new Rect(0, 0, actualWidth, actualHeight);
            // Fixed gray and black pens for Fixed3D, which ignores LineBrush and LineThickness.
            Pen pen3D = new Pen(Brushes.Gray, 1.0);
            Pen pen3DHighLight = new Pen(Brushes.Black, 1.0);

            if (background == null)
                background = Brushes.White;

            // At 20 units or less in either dimension nothing is drawn at all, not even the
            // background or the caption.
            if (actualWidth <= 20 || actualHeight <= 20)
                return;

            // The fill area is inset by the thickness on every side: a 100 x 50 border with
            // thickness 2 gives (2, 2, 96, 46).
            Rect paddedRect = new Rect(thickness, thickness, actualWidth - (thickness * 2), actualHeight - (thickness * 2));
            Rect textRect;
            Point textPoint;

            string headerText = null;
            FormattedText ft = null;
            MatrixTransform flip = null;

            if (header != null)
            {
                // Any header that is neither a string nor a TextBlock leaves headerText null, and
                // the border is then drawn as if it had no caption.
                headerText = (header is string) ? header as string : (header is TextBlock) ? (header as TextBlock).Text : null;
            }

            if (!string.IsNullOrEmpty(headerText))
            {
                // Weight is fixed at Normal, because there is no weight property to pass through.
                Typeface typeface = new Typeface(FontFamily, FontStyle, FontWeights.Normal, new FontStretch());

                ft = new FormattedText(headerText, System.Globalization.CultureInfo.CurrentCulture,
                    FlowDirection, typeface, FontSize, TextBrush);

                // The masking patch starts 2 units left of the text and is 4 units wider, so the
                // frame line stops 2 units short of the text on each side.
                textRect = new Rect(roundSize - 2, 0, ft.Width + 4, ft.Height);
                // The top frame line is drawn at half the caption height, so it runs through the
                // caption's vertical middle: a text height of 18 puts it at y = 9.
                left = textRect.Height / 2;

                if (FlowDirection == System.Windows.FlowDirection.LeftToRight)
                {
                    textPoint = new Point(roundSize, 0);
                }
                else
                {
                    // For right-to-left flow, the text is drawn under a horizontal mirror x →
                    // ft.Width - x. With a text width of 40, the point (32, 0) maps to x = 8, the
                    // same left offset the left-to-right case uses.
                    textPoint = new Point(ft.Width - roundSize, 0);
                    flip = new MatrixTransform(-1, 0, 0, 1, ft.Width, 0);
                }
            }
            else
            {
                // With no caption, Rect.Empty marks the patch as unused, and the framed styles
                // start their top edge 6 units down.
                textRect = Rect.Empty;
                textPoint = new Point();

                left = 6;
            }

            switch (style)
            {
                // Caption hands off to Border's own rendering and returns, so the header text is
                // never drawn in this style.
                case DisplayStyle.Caption:
                    base.OnRender(context);
                    return;

                case DisplayStyle.None:
                    // None fills with Background and returns early, which also skips the caption
                    // overlay.
                    context.DrawRectangle(Background, null, rect);
                    return;

                case DisplayStyle.Standard:
                    {
                        context.DrawRectangle(Background, null, rect);
                        // A single line drawn with the main pen one unit above the bottom edge,
                        // under the background fill.
                        context.DrawLine(pen, new Point(0, actualHeight - 1), new Point(actualWidth - 1, actualHeight - 1));
                    }
                    break;

                case DisplayStyle.Flat:
                    {
                        // With no caption, a plain unfilled rectangle from y = left to the bottom.
                        // With a caption, the top edge is split into two segments that leave the
                        // gap for the text.
                        if (ft == null)
                        {
                            context.DrawRectangle(null, pen, new Rect(0, left, actualWidth, actualHeight - left));
                        }
                        else
                        {
                            context.DrawLine(pen, new Point(0, left), new Point(roundSize - 2, left));
                            context.DrawLine(pen, new Point(roundSize + ft.Width + 2, left), new Point(actualWidth, left));

                            context.DrawLine(pen, new Point(0, left), new Point(0, actualHeight));
                            context.DrawLine(pen, new Point(0, actualHeight), new Point(actualWidth, actualHeight));
                            context.DrawLine(pen, new Point(actualWidth, left), new Point(actualWidth, actualHeight));
                        }
                    }
                    break;

                case DisplayStyle.Double:
                    {
                        // thick spaces two concentric rectangles around the line at "left". With
                        // thickness 1, no caption and width 100: thick = 3, the outer rectangle
                        // starts at (3, 3) and is 90 wide, and the inner starts at (9, 9) and is
                        // 79 wide.
                        double thick = thickness + 2;
                        // This is the only branch that fills with the white-substituted local
                        // rather than the Background property.
                        context.DrawRoundedRectangle(background, null, rect, roundSize, roundSize);

                        context.DrawRectangle(null, pen, new Rect(left - thick, left - thick, actualWidth - (2 * left) + thick - 1, actualHeight - (2 * left) + thick - 1));
                        context.DrawRectangle(null, pen, new Rect(left + thick, left + thick, actualWidth - (2 * left) - (2 * thick) - (2 * thickness) - 1, actualHeight - (2 * left) - (2 * thick) - (2 * thickness) - 1));
                    }
                    break;
                case DisplayStyle.Rounded:
                case DisplayStyle.System:
                    {
                        // Without a caption, a rounded rectangle with radius 8 whose top edge sits
                        // at "left".
                        if (ft == null)
                        {
                            context.DrawRoundedRectangle(null, pen, new Rect(0, left, actualWidth, actualHeight - left), roundSize, roundSize);
                        }
                        else
                        {
                            // The path starts at the right end of the caption gap, runs clockwise
                            // around all four corners using 7-unit arcs, and ends at (7, left).
                            // The figure is not closed, so the span between its end and its start
                            // stays open for the caption.
                            PathGeometry pg = new PathGeometry();

                            double rr = 7;
                            Size cornerSize = new Size(rr, rr);

                            PathFigure border = new PathFigure();
                            border.StartPoint = new Point(roundSize + ft.Width + 2, left);
                            border.Segments.Add(new LineSegment(new Point(actualWidth - rr, left), true));
                            // The 90 passed as rotation angle has no visible effect, because the
                            // arc radii are equal; only the end point, the small-arc flag and the
                            // clockwise sweep shape each corner.
                            border.Segments.Add(new ArcSegment(new Point(actualWidth, left + rr), cornerSize, 90, false, SweepDirection.Clockwise, true));
                            border.Segments.Add(new LineSegment(new Point(actualWidth, actualHeight - rr), true));
                            border.Segments.Add(new ArcSegment(new Point(actualWidth - rr, actualHeight), cornerSize, 90, false, SweepDirection.Clockwise, true));
                            border.Segments.Add(new LineSegment(new Point(rr, actualHeight), true));
                            border.Segments.Add(new ArcSegment(new Point(0, actualHeight - rr), cornerSize, 90, false, SweepDirection.Clockwise, true));
                            border.Segments.Add(new LineSegment(new Point(0, left + rr), true));
                            border.Segments.Add(new ArcSegment(new Point(rr, left), cornerSize, 90, false, SweepDirection.Clockwise, true));

                            pg.Figures.Add(border);
                            context.DrawGeometry(null, pen, pg);
                        }
                    }
                    break;

                case DisplayStyle.Etched:
                    {
                        // Each edge pairs a dark thin line with a white line offset by the
                        // thickness, which reads as a groove. The top pair leaves the caption gap
                        // when there is a caption.
                        if (ft == null)
                        {
                            context.DrawLine(thin, new Point(0, left), new Point(actualWidth - 2, left));
                            context.DrawLine(thinShaded, new Point(thickness, left + thickness), new Point(actualWidth - 2 - thickness, left + thickness));
                        }
                        else
                        {
                            context.DrawLine(thin, new Point(0, left), new Point(roundSize - 2, left));
                            context.DrawLine(thinShaded, new Point(thickness, left + thickness), new Point(roundSize - 2, left + thickness));
                            context.DrawLine(thin, new Point(roundSize + ft.Width + 2, left), new Point(actualWidth - 2, left));
                            context.DrawLine(thinShaded, new Point(roundSize + ft.Width + 2, left + thickness), new Point(actualWidth - 2 - thickness, left + thickness));
                        }

                        context.DrawLine(thin, new Point(0, left), new Point(0, actualHeight - 2));
                        context.DrawLine(thinShaded, new Point(thickness, left + thickness), new Point(thickness, actualHeight - 2 - thickness));

                        // On the bottom and right edges the white line lies outside the dark one,
                        // the reverse of the top and left edges, which completes the sunken look.
                        context.DrawLine(thinShaded, new Point(0, actualHeight - 1), new Point(actualWidth - 1, actualHeight - 1));
                        context.DrawLine(thin, new Point(thickness, actualHeight - 1 - thickness), new Point(actualWidth - 1 - thickness, actualHeight - 1 - thickness));

                        context.DrawLine(thin, new Point(actualWidth - 1 - thickness, left + thickness), new Point(actualWidth - 1 - thickness, actualHeight - 1 - thickness));
                        context.DrawLine(thinShaded, new Point(actualWidth - 1, left), new Point(actualWidth - 1, actualHeight - 1));
                    }
                    break;

                // The Shaded variants draw exactly the same single thin line as their plain
                // counterparts.
                case DisplayStyle.Top:
                case DisplayStyle.TopShaded:
                    context.DrawLine(thin, new Point(0, 0), new Point(actualWidth - 1, 0));
                    break;

                case DisplayStyle.Bottom:
                case DisplayStyle.BottomShaded:
                    context.DrawLine(thin, new Point(0, actualHeight - 1), new Point(actualWidth - 1, actualHeight - 1));
                    break;

                case DisplayStyle.Left:
                case DisplayStyle.LeftShaded:
                    // The left line starts at "left" rather than 0, so it lines up with a
                    // caption's top-edge offset.
                    context.DrawLine(thin, new Point(0, left), new Point(0, actualHeight - 2));
                    break;

                case DisplayStyle.Right:
                case DisplayStyle.RightShaded:
                    context.DrawLine(thin, new Point(actualWidth - 1, 0), new Point(actualWidth - 1, actualHeight - 1));
                    break;

                case DisplayStyle.Etched2:
                    {
                        // A groove drawn on all four edges: each dark line has a white partner one
                        // unit further down or right, and the fill is inset by the thickness.
                        context.DrawRectangle(Background, null, paddedRect);

                        context.DrawLine(thin, new Point(0, 0), new Point(actualWidth - 1, 0));
                        context.DrawLine(thinShaded, new Point(1, 1), new Point(actualWidth, 1));

                        context.DrawLine(thin, new Point(0, 0), new Point(0, actualHeight - 1));
                        context.DrawLine(thinShaded, new Point(1, 1), new Point(1, actualHeight));

                        context.DrawLine(thin, new Point(0, actualHeight - 1), new Point(actualWidth - 1, actualHeight - 1));
                        context.DrawLine(thinShaded, new Point(1, actualHeight), new Point(actualWidth, actualHeight));

                        context.DrawLine(thin, new Point(actualWidth - 1, 0), new Point(actualWidth - 1, actualHeight - 1));
                        context.DrawLine(thinShaded, new Point(actualWidth, 1), new Point(actualWidth, actualHeight));
                    }
                    break;

                case DisplayStyle.RoundedEtched:
                    {
                        context.DrawRoundedRectangle(Background, null, paddedRect, size, size);
                        // The white outline is shifted by one unit and the dark one is drawn after
                        // it, so the dark line covers the white wherever they overlap.
                        context.DrawRoundedRectangle(null, thinShaded, new Rect(1, 1, actualWidth - 1, actualHeight - 1), size, size);
                        context.DrawRoundedRectangle(null, thin, new Rect(0, 0, actualWidth - 1, actualHeight - 1), size, size);
                    }
                    break;

                case DisplayStyle.Fixed3D:
                    {
                        // Gray top and left, black bottom and right, over a full background fill.
                        context.DrawRectangle(Background, null, rect);

                        context.DrawLine(pen3D, new Point(0, 0), new Point(actualWidth - 1, 0));
                        context.DrawLine(pen3D, new Point(0, 0), new Point(0, actualHeight - 1));

                        context.DrawLine(pen3DHighLight, new Point(0, actualHeight - 1), new Point(actualWidth - 1, actualHeight - 1));
                        context.DrawLine(pen3DHighLight, new Point(actualWidth - 1, 0), new Point(actualWidth - 1, actualHeight - 1));
                    }
                    break;

                case DisplayStyle.FixedSingle:
                    {
                        // The cast truncates, so thickness 2.7 gives inset 1. Thickness 3 draws a
                        // filled outline at inset 2 and then plain outlines at 1 and 0, three
                        // nested 1-unit rings. Below 1 the inset is -1, and the single rectangle
                        // reaches one unit past each edge.
                        int inset = ((int)thickness - 1);
                        context.DrawRectangle(Background, thin, new Rect(inset, inset, actualWidth - (inset * 2), actualHeight - (inset * 2)));
                        while (inset > 0)
                        {
                            inset--;
                            context.DrawRectangle(null, thin, new Rect(inset, inset, actualWidth - (inset * 2), actualHeight - (inset * 2)));
                        }
                    }
                    break;

                case DisplayStyle.RoundedSingle:
                    {
                        // Same nesting as FixedSingle, with every ring rounded by the size-based
                        // radius.
                        int inset = ((int)thickness - 1);
                        context.DrawRoundedRectangle(Background, thin, new Rect(inset, inset, actualWidth - (inset * 2), actualHeight - (inset * 2)), size, size);
                        while (inset > 0)
                        {
                            inset--;
                            context.DrawRoundedRectangle(null, thin, new Rect(inset, inset, actualWidth - (inset * 2), actualHeight - (inset * 2)), size, size);
                        }
                    }
                    break;

                case DisplayStyle.DropShadow:
                case DisplayStyle.RoundedDropShadow:
                    {
                        // The Rounded variant shares this code, so it draws square corners too.
                        context.DrawRectangle(Background, null, paddedRect);

                        int thick = (int)thickness;
                        // The outermost ring's colours depend on depth: above 3 it is light on top
                        // and left and dark on right and bottom, and at 3 or less the other way
                        // round.
                        if (thick > 3)
                        {
                            context.DrawLine(thinShaded, new Point(0, 0), new Point(actualWidth, 0));
                            context.DrawLine(thinShaded, new Point(0, 0), new Point(0, actualHeight));
                            context.DrawLine(thin, new Point(actualWidth - 1, 0), new Point(actualWidth - 1, actualHeight));
                            context.DrawLine(thin, new Point(0, actualHeight - 1), new Point(actualWidth, actualHeight - 1));
                        }
                        else
                        {
                            context.DrawLine(thin, new Point(0, 0), new Point(actualWidth, 0));
                            context.DrawLine(thin, new Point(0, 0), new Point(0, actualHeight));
                            context.DrawLine(thinShaded, new Point(actualWidth - 1, 0), new Point(actualWidth - 1, actualHeight));
                            context.DrawLine(thinShaded, new Point(0, actualHeight - 1), new Point(actualWidth, actualHeight - 1));
                        }

                        // Rings at insets 1 to thick - 1 put dark lines on top and left and white
                        // lines on right and bottom. Thickness 3 gives rings at insets 1 and 2.
                        for (int i = 1; i < thick; i++)
                        {
                            double y = actualHeight - i;
                            double x = actualWidth - i;

                            context.DrawLine(thin, new Point(i, i), new Point(x, i));
                            context.DrawLine(thin, new Point(i, i), new Point(i, y));

                            context.DrawLine(thinShaded, new Point(x, i), new Point(x, y));
                            context.DrawLine(thinShaded, new Point(i, y), new Point(actualWidth - 1, y));
                        }
                    }
                    break;

                case DisplayStyle.RaisedShadow:
                case DisplayStyle.RoundedRaisedShadow:
                    {
                        // Mirror of the drop-shadow branch with the light and dark pens swapped,
                        // for both the outermost ring and the inner bands.
                        context.DrawRectangle(Background, null, paddedRect);

                        int thick = (int)thickness;
                        if (thick > 3)
                        {
                            context.DrawLine(thin, new Point(0, 0), new Point(actualWidth, 0));
                            context.DrawLine(thin, new Point(0, 0), new Point(0, actualHeight));
                            context.DrawLine(thinShaded, new Point(actualWidth - 1, 0), new Point(actualWidth - 1, actualHeight));
                            context.DrawLine(thinShaded, new Point(0, actualHeight - 1), new Point(actualWidth, actualHeight - 1));
                        }
                        else
                        {
                            context.DrawLine(thinShaded, new Point(0, 0), new Point(actualWidth, 0));
                            context.DrawLine(thinShaded, new Point(0, 0), new Point(0, actualHeight));
                            context.DrawLine(thin, new Point(actualWidth - 1, 0), new Point(actualWidth - 1, actualHeight));
                            context.DrawLine(thin, new Point(0, actualHeight - 1), new Point(actualWidth, actualHeight - 1));
                        }

                        for (int i = 1; i < thick; i++)
                        {
                            double y = actualHeight - i;
                            double x = actualWidth - i;

                            context.DrawLine(thinShaded, new Point(i, i), new Point(x, i));
                            context.DrawLine(thinShaded, new Point(i, i), new Point(i, y));

                            context.DrawLine(thin, new Point(x, i), new Point(x, y));
                            context.DrawLine(thin, new Point(i, y), new Point(actualWidth - 1, y));
                        }
                    }
                    break;
            }

            // The caption is drawn last so its Background patch covers any frame line under it. A
            // null Background leaves the patch invisible, which is why Flat and Rounded also leave
            // a gap in their lines.
            if (ft != null)
            {
                context.DrawRectangle(Background, null, textRect);

                if (flip != null)
                {
                    // The mirror transform is pushed only around DrawText and popped at once, so
                    // the patch and the frame above are never flipped.
                    context.PushTransform(flip);
                    context.DrawText(ft, textPoint);
                    context.Pop();
                }
                else
                {
                    context.DrawText(ft, textPoint);
                }
            }
        }
    }
}
