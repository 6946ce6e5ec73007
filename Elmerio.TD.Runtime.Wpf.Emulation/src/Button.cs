/*
 * Emulates a forms-style button on top of the WPF Button. It keeps forms-like state: text with an
 * '&' or '_' mnemonic, an optional System.Drawing image, text and image alignments, a text-image
 * relation and a flat style. From that state it rebuilds its visual Content. Setters that change
 * what is shown call SetContent, which builds a text StackPanel, an image element, or a Canvas
 * holding both. Setters that only move things call ArrangeCanvas, which computes text and image
 * rectangles from the button's size. Multi-frame images are clipped and shifted so one frame
 * shows, picked from IsEnabled and the showOffset flag toggled in OnPropertyChanged.
 */
#region

using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Binding = System.Windows.Data.Binding;
using Color = System.Drawing.Color;
using DialogResult = Elmerio.TD.Runtime.Wpf.Emulation.DialogResult;
using Image = System.Windows.Controls.Image;
using ImageConverter = Elmerio.TD.Runtime.Wpf.Emulation.ImageConverter;
using Input = System.Windows.Input.Key;
using Orientation = System.Windows.Controls.Orientation;
using Size = System.Windows.Size;
using StackPanel = System.Windows.Controls.StackPanel;
using ToolTipEventArgs = System.Windows.Controls.ToolTipEventArgs;
#endregion

namespace Elmerio.TD.Runtime.Wpf.Emulation
{

    public class Button : System.Windows.Controls.Button, ITextControl, IControl, IButtonControl, ILoaded
    {
        #region Fields

        /// <summary>
        /// Registered in the static constructor with default false and AffectsRender, so any change
        /// to it re-renders the button; OnPropertyChanged keeps it in step with the local
        /// Background value.
        /// </summary>
        public static DependencyProperty HasCustomBackgroundProperty;
        private Alignment textAlignment;
        private Alignment imageAlignment;
        private System.Drawing.Image image;
        private ImgStyle imageStyle;
        /// <summary>
        /// The single character that followed '&amp;' in the text, set by CreateStackPanelForText;
        /// it is empty when the text has no usable '&amp;'.
        /// </summary>
        private string mnemomic = string.Empty;
        /// <summary>
        /// The text as stored by TextInternal, after carriage returns and line feeds pass through
        /// Utils.RemoveCRLF; it is what SetContent and the text measuring in ArrangeCanvas read.
        /// </summary>
        private string text;


        private ControlList controls;
        private FlatStyle flatStyle;
        private TextImageRelation textImageRelation;
        private Color backColor;
        private Color foreColor;

        /// <summary>
        /// The raw value given to MyToolTip, kept so the getter returns what the caller set rather
        /// than the converted ToolTip object.
        /// </summary>
        private object toolTip;
        /// <summary>
        /// Picks which frame of a multi-frame image is shown while enabled: false shows the first
        /// frame, true the third. OnPropertyChanged flips it on each mouse-over, pressed or enabled
        /// change.
        /// </summary>
        private bool showOffset;

        private bool fontUnderline;
        private bool fontStrikethrough;
        /// <summary>
        /// Shared by every instance and fetched once from resources. FlatStyle compares against it
        /// to decide whether a Background counts as custom.
        /// </summary>
        private static SolidColorBrush flatButtonBrush;
        #endregion

        #region Constructors

        static Button()
        {
            // Keys the default style to the WPF Button type, so this subclass picks up the
            // ordinary button template.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(Button), new FrameworkPropertyMetadata(typeof(System.Windows.Controls.Button)));

            HasCustomBackgroundProperty = DependencyProperty.Register("HasCustomBackground", typeof(bool), typeof(Button), new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.AffectsRender));

        }

		/// <summary>
		/// Order matters here: flatButtonBrush must be loaded before FlatStyle is set, because the
		/// FlatStyle setter may assign it as the Background.
		/// </summary>
		public Button()
		{
            VerticalContentAlignment = VerticalAlignment.Center;
            HorizontalContentAlignment = HorizontalAlignment.Center;
            controls = new ControlList(this);
            Mnemonic = Input.None;
            Focusable = true;
            Accelerator = Input.None;
            if (flatButtonBrush == null)
            {
                // FindResource searches up the element tree and application resources. The 'as'
                // cast leaves the field null if the resource is not a SolidColorBrush, and the
                // lookup is then tried again by the next instance.
                flatButtonBrush = FindResource("FlatButtonBrush") as SolidColorBrush;
            }
            // Standard style gives a zero border and, when no Background is set yet, the shared
            // flat brush.
            FlatStyle = FlatStyle.Standard;

            Application.InitializeStyle(this);
		}
        #endregion

        #region Public Properties

        public DialogResult DialogResult { get; set; }
        public bool HasCustomBackground
        {
            get { return (bool)GetValue(HasCustomBackgroundProperty); }
            set { SetValue(HasCustomBackgroundProperty, value); }
        }
        /// <summary>
        /// Setting an image rebuilds the whole content, because a text-only, image-only or combined
        /// layout uses different element trees.
        /// </summary>
        [TypeConverter(typeof(ImageConverter))]
        public virtual System.Drawing.Image Image
        {
            get
            {
                return image;
            }
            set
            {
                image = value;
                SetContent();
            }
        }

        public virtual ImgStyle ImageStyle
        {
            get { return imageStyle; }
            set
            {
                imageStyle = value;
                SetContent();
            }
        }

        public Input Accelerator { get; set; }

        [Browsable(false)]
        public FlatStyle FlatStyle
        {
            get { return flatStyle; }
            set
            {
                flatStyle = value;
                // Only fills Background when nothing has been assigned, so a colour set before the
                // style is not overwritten. A Background set this way is not counted as custom
                // (see OnPropertyChanged).
                if (value == FlatStyle.Standard && Background == null) { Background = flatButtonBrush; }
                // Standard draws without a border; every other style gets a 1-pixel border.
                BorderThickness = new Thickness(value == FlatStyle.Standard ? 0 : 1);
            }
        }

        /// <summary>
        /// Set from the text's '_' or '&amp;' character by SetContent and CreateStackPanelForText;
        /// reset to Key.None on every rebuild.
        /// </summary>
        public Input Mnemonic { get; set; }

        public Alignment TextAlign
        {
            get
            {
                return textAlignment;
            }
            set
            {
                textAlignment = value;
                // Alignment only moves existing elements, so the content is not rebuilt.
                ArrangeCanvas();
            }
        }

        public object MyToolTip
        {
            get { return toolTip; }
            set
            {
                // The converted tooltip goes to the WPF ToolTip, while the original value is kept
                // in toolTip for the getter.
                var converted = Utils.CreateToolTip(value);
                toolTip = value;
                ToolTip = converted;
            }
        }

        public TextImageRelation TextImageRelation
        {
            get { return textImageRelation; }
            set
            {
                textImageRelation = value;
                ArrangeCanvas();
            }
        }

        public Alignment ImageAlign
        {
            get { return imageAlignment; }
            set
            {
                imageAlignment = value;
                ArrangeCanvas();
            }
        }

        public string TextInternal
        {
            get
            {
                return text;
            }
            set
            {
                // Stored text has line breaks removed before the content is rebuilt from it.
                text = Utils.RemoveCRLF(value);
                SetContent();
            }
        }

        #endregion

        #region Private Methods
        /// <summary>
        /// Fits one frame of a vertical image strip into oldRect. The strip holds 4 frames for
        /// option buttons and 3 otherwise, so a frame is full width by height / frameCount.
        /// Example: a 16x48 bitmap in a 40x30 rect, centered, gives a 16x16 frame moved 12 right
        /// and 7 down. Left, Top and Stretch keep the origin. A frame larger than the rect is not
        /// moved, and its own size is still returned.
        /// </summary>
        internal static Rect AdjustImageRect(Rect oldRect, System.Windows.Controls.Image image, HorizontalAlignment hAlign, VerticalAlignment vAlign, bool isOptionButton)
        {
            double frameCount = isOptionButton ? 4.0 : 3.0;

            double newX = oldRect.X;
            double newY = oldRect.Y;
            double width = oldRect.Width;
            double height = oldRect.Height;
            // BitmapImage sources are measured in pixels; other sources use their
            // device-independent Width and Height.
            double parW = image.Source is BitmapImage ? ((BitmapImage)image.Source).PixelWidth : image.Source.Width;
            double parH = (image.Source is BitmapImage ? ((BitmapImage)image.Source).PixelHeight : image.Source.Height) / frameCount;
            if (parW < width)
            {
                switch (hAlign)
                {
                    case HorizontalAlignment.Center:
                        newX += (width - parW) / 2;
                        break;
                    case HorizontalAlignment.Right:
                        newX += width - parW;
                        break;
                }
            }

            if (parH < height)
            {
                switch (vAlign)
                {
                    case VerticalAlignment.Center:
                        newY += (height - parH) / 2;
                        break;
                    case VerticalAlignment.Bottom:
                        newY += height - parH;
                        break;
                }
            }
            return new Rect(newX, newY, parW, parH);
        }

        /// <summary>
        /// Splits a nine-position Alignment into WPF vertical and horizontal parts; Dflt and any
        /// unlisted value map to centre/centre.
        /// </summary>
        internal static void GetAlignment(Alignment align, out VerticalAlignment vAlign, out HorizontalAlignment hAlign)
        {
            switch (align)
            {
                case Alignment.Dflt:
                    vAlign = VerticalAlignment.Center;
                    hAlign = HorizontalAlignment.Center;
                    return;
                case Alignment.TopLeft:
                    vAlign = VerticalAlignment.Top;
                    hAlign = HorizontalAlignment.Left;
                    return;
                case Alignment.TopCenter:
                    vAlign = VerticalAlignment.Top;
                    hAlign = HorizontalAlignment.Center;
                    return;
                case Alignment.TopRight:
                    vAlign = VerticalAlignment.Top;
                    hAlign = HorizontalAlignment.Right;
                    return;
                case Alignment.MiddleLeft:
                    vAlign = VerticalAlignment.Center;
                    hAlign = HorizontalAlignment.Left;
                    return;
                case Alignment.MiddleCenter:
                    vAlign = VerticalAlignment.Center;
                    hAlign = HorizontalAlignment.Center;
                    return;
                case Alignment.MiddleRight:
                    vAlign = VerticalAlignment.Center;
                    hAlign = HorizontalAlignment.Right;
                    return;
                case Alignment.BottomLeft:
                    vAlign = VerticalAlignment.Bottom;
                    hAlign = HorizontalAlignment.Left;
                    return;
                case Alignment.BottomCenter:
                    vAlign = VerticalAlignment.Bottom;
                    hAlign = HorizontalAlignment.Center;
                    return;
                case Alignment.BottomRight:
                    vAlign = VerticalAlignment.Bottom;
                    hAlign = HorizontalAlignment.Right;
                    return;
                default:
                    vAlign = VerticalAlignment.Center;
                    hAlign = HorizontalAlignment.Center;
                    return;
            }
        }
        /// <summary>
        /// Lays out the current Content. For a Canvas it computes rTxt and rIm from the button
        /// size, the measured text and the image size, according to textImageRelation,
        /// imageAlignment and textAlignment, then positions the text stack and image. For a single
        /// Image or other element it only sizes and aligns that child. It does nothing when Content
        /// is null.
        /// </summary>
        private void ArrangeCanvas()
        {
            if (Content == null)
            {
                return;
            }
            VerticalAlignment vAlign;
            HorizontalAlignment hAlign;
            if (Content is System.Windows.Controls.Canvas)
            {
                Canvas panel = Content as System.Windows.Controls.Canvas;
                var child0 = panel.Children[0] as FrameworkElement;
                // ActualWidth/ActualHeight are 0 before the first layout, so the explicit
                // Width/Height stand in. If that is still NaN (no size set), layout waits for a
                // later call.
                double w0 = (ActualWidth == 0) ? Width : ActualWidth;
                double h0 = (ActualHeight == 0) ? Height : ActualHeight;
                Rect rTxt = new Rect();
                Rect rIm = new Rect();

                if (double.IsNaN(w0) || double.IsNaN(h0))
                {
                    return;
                }
                Image image;
                // child0 is the image itself in Zoom style. Otherwise it is a clipping Canvas
                // whose first child is the image, as built by SetContent.
                if (child0 is Image)
                {
                    image = child0 as Image;
                }
                else
                {
                    var canvas = child0 as Canvas;
                    image = canvas.Children[0] as Image;
                }

                double h, w;
                if (image.Source is System.Windows.Media.Imaging.BitmapImage)
                {
                    var i = image.Source as System.Windows.Media.Imaging.BitmapImage;
                    h = i.PixelHeight;
                    w = i.PixelWidth;
                }
                else
                {
                    h = image.Source.Height;
                    w = image.Source.Width;
                }
                StackPanel stack;
                // A single child means an image without text. A throwaway TextStackPanel keeps the
                // stack code below working, and the text rectangle is empty.
                if (panel.Children.Count == 1)
                {
                    stack = new TextStackPanel();
                    rIm = new Rect(0, 2, w0 - 6, Height - 8);
                    rTxt = new Rect(0, 0, 0, 0);
                }
                else
                {
                    // The raw text is turned into geometry so its bounds give the pixel height and
                    // right edge used as the text size throughout the layout.
                    var typeFace = new Typeface(FontFamily, FontStyle, FontWeight, System.Windows.FontStretches.Normal);
                    var formattedText = new FormattedText(
                        text,
                        System.Globalization.CultureInfo.CurrentCulture,
                        System.Windows.FlowDirection.LeftToRight,
                        typeFace,
                        FontSize,
                        Foreground);

                    Rect rect = formattedText.BuildGeometry(new Point(0, 0)).Bounds;
                    // h1 and w1 are the usable inner area, 4 shorter and 6 narrower than the
                    // panel.
                    double h1 = h0 - 4;
                    double w1 = w0 - 6;
                    stack = panel.Children[1] as StackPanel;
                    switch (textImageRelation)
                    {
                        case TextImageRelation.Dflt:
                            // Dflt puts the image on top and gives the text a bottom strip.
                            // Example: h0 60 and text height 16 give an image area from y 2 of
                            // height 34, and text from y 36 of height 24.
                            rIm = new Rect(0, 2, w1, h0 - rect.Height - 10);
                            rTxt = new Rect(0, h0 - rect.Height - 8, w1, rect.Height + 8);
                            break;
                        case TextImageRelation.ImageAbove:
                            switch (imageAlignment)
                            {
                                case Alignment.TopLeft:
                                case Alignment.TopCenter:
                                case Alignment.TopRight:
                                    rIm = new Rect(0, 2, w1, h);
                                    rTxt = new Rect(0, h + 6, w1, h0 - h - 8);
                                    break;
                                case Alignment.Dflt:
                                case Alignment.MiddleLeft:
                                case Alignment.MiddleCenter:
                                case Alignment.MiddleRight:
                                    if (textAlignment == Alignment.BottomLeft || textAlignment == Alignment.BottomCenter ||
                                        textAlignment == Alignment.BottomRight)
                                    {
                                        // Image and text are stacked as one block of height h +
                                        // text + 8 and spread over the free space. Example: h0 80,
                                        // h 32 and text 16 leave 24, so pos is 12 here and 6 in
                                        // the /4 branch below, with text at pos + h + 4.
                                        double pos = (h0 - h - rect.Height - 8) / 2;
                                        rIm = new Rect(0, pos, w1, h);
                                        rTxt = new Rect(0, pos + h + 4, w1, rect.Height + 2);
                                    }
                                    else
                                    {
                                        double pos = (h0 - h - rect.Height - 8) / 4;
                                        rIm = new Rect(0, pos, w1, h);
                                        rTxt = new Rect(0, pos + h + 4, w1, rect.Height + 2);
                                    }
                                    break;
                                case Alignment.BottomLeft:
                                case Alignment.BottomCenter:
                                case Alignment.BottomRight:
                                    if (textAlignment == Alignment.BottomLeft || textAlignment == Alignment.BottomCenter ||
                                        textAlignment == Alignment.BottomRight)
                                    {
                                        // Both are pushed to the bottom: text sits 4 above the
                                        // bottom edge and the image ends 2 above the text.
                                        double pos = h0 - rect.Height - 4;
                                        rIm = new Rect(0, pos - h - 2, w1, h);
                                        rTxt = new Rect(0, pos, w1, rect.Height + 2);
                                    }
                                    else
                                    {
                                        //half above the button half sticked to the image!
                                        double pos = (h0 - h - rect.Height - 8) / 2;
                                        rIm = new Rect(0, pos, w1, h);
                                        rTxt = new Rect(0, pos + h + 4, w1, rect.Height + 2);
                                    }
                                    break;
                            }
                            break;
                        case TextImageRelation.TextAbove:
                            if (textAlignment == Alignment.TopLeft || textAlignment == Alignment.TopCenter ||
                                textAlignment == Alignment.TopRight)
                            {
                                // Text at the top takes one line; the image gets all the height
                                // below it.
                                rTxt = new Rect(0, 3, w1, rect.Height + 2);
                                rIm = new Rect(0, rect.Height + 5, w1, h0 - rect.Height - 8);
                            }
                            else if (imageAlignment == Alignment.BottomLeft || imageAlignment == Alignment.BottomCenter ||
                                imageAlignment == Alignment.BottomRight)
                            {
                                rTxt = new Rect(0, 2, w1, h0 - h - 8);
                                rIm = new Rect(0, h0 - h - 3, w1, h);
                            }
                            else if (textAlignment == Alignment.BottomLeft || textAlignment == Alignment.BottomCenter ||
                                textAlignment == Alignment.BottomRight)
                            {
                                // Centres the text+image block, then raises the text by half the
                                // image height.
                                double pos = ((h0 - rect.Height - h - 8) / 2) + 2 - (h / 2);
                                rTxt = new Rect(0, pos, w1, rect.Height + 2);
                                rIm = new Rect(0, pos + rect.Height + 4, w1, h0 - pos - rect.Height - 4);
                            }
                            else
                            {
                                double pos = (h0 - rect.Height - h - 8) / 2;
                                rTxt = new Rect(0, 2, w1, pos + (rect.Height / 2) + 4);
                                rIm = new Rect(0, pos + (rect.Height / 2) + 8, w1, h0 - pos - (rect.Height / 2) - 12);
                            }
                            break;
                        case TextImageRelation.TextBefore:
                            if (textAlignment == Alignment.TopLeft || textAlignment == Alignment.MiddleLeft ||
                                textAlignment == Alignment.BottomLeft)
                            {
                                // Left-aligned text takes its measured width from x 0 and the
                                // image fills the rest of the width.
                                rTxt = new Rect(0, 2, rect.Right + 2, h1);
                                rIm = new Rect(rect.Right + 4, 2, w0 - rect.Right - 8, h1);
                            }
                            else if (imageAlignment == Alignment.TopRight || imageAlignment == Alignment.MiddleRight ||
                                imageAlignment == Alignment.BottomRight)
                            {
                                // A right-aligned image is pinned 4 pixels from the right edge and
                                // the text takes the remaining width.
                                rTxt = new Rect(0, 2, w0 - w - 8, h1);
                                rIm = new Rect(w0 - w - 4, 2, w, h1);
                            }
                            else
                            {
                                // pos is half the horizontal space left after text, image and 8
                                // pixels of gaps; it is added to the text width so the image
                                // starts nearer the middle.
                                var pos = (w0 - w - rect.Right - 8) / 2;
                                rTxt = new Rect(0, 2, rect.Right + 4 + pos, h1);
                                rIm = new Rect(rect.Right + 4 + pos, 2, w0 - rect.Right - pos - 8, h1);
                            }
                            break;
                        case TextImageRelation.ImageBefore:
                            switch (imageAlignment)
                            {
                                case Alignment.TopLeft:
                                case Alignment.MiddleLeft:
                                case Alignment.BottomLeft:
                                    rIm = new Rect(0, 2, w, h1);
                                    // The text width is capped at the space left beside the image,
                                    // so long text is not laid out past the right edge.
                                    rTxt = new Rect(w + 4, 2, Math.Min(rect.Right, w0 - w - 8), h1);
                                    break;
                                case Alignment.Dflt:
                                case Alignment.TopCenter:
                                case Alignment.MiddleCenter:
                                case Alignment.BottomCenter:
                                    if (textAlignment == Alignment.TopRight || textAlignment == Alignment.MiddleRight ||
                                        textAlignment == Alignment.BottomRight)
                                    {
                                        // Free width is split in halves (right-aligned text) or
                                        // quarters (other text) and used as the image's left
                                        // offset, with text 4 pixels after the image.
                                        var pos = ((w0 - w - rect.Right - 8) / 2) - 2;
                                        rIm = new Rect(pos, 2, w, h1);
                                        rTxt = new Rect(pos + w + 4, 2, rect.Right + 2, h1);
                                    }
                                    else
                                    {
                                        var pos = ((w0 - w - rect.Right - 8) / 4) - 2;
                                        rIm = new Rect(pos, 2, w, h1);
                                        rTxt = new Rect(pos + w + 4, 2, rect.Right + 2, h1);
                                    }
                                    break;
                                case Alignment.TopRight:
                                case Alignment.MiddleRight:
                                case Alignment.BottomRight:
                                    if (textAlignment == Alignment.TopRight || textAlignment == Alignment.MiddleRight ||
                                        textAlignment == Alignment.BottomRight)
                                    {
                                        // The text ends 4 pixels inside the inner width and the
                                        // image sits 4 pixels before the text.
                                        var pos = w1 - rect.Right - 2 - 2;
                                        rIm = new Rect(pos - w - 4, 2, w, h1);
                                        rTxt = new Rect(pos, 2, rect.Right + 2, h1);
                                    }
                                    else
                                    {
                                        var pos = ((w0 - w - rect.Right - 8) / 2) - 2;
                                        rIm = new Rect(pos, 2, w, h1);
                                        rTxt = new Rect(pos + w + 4, 2, rect.Right + 2, h1);
                                    }
                                    break;
                            }
                            break;
                        case TextImageRelation.Overlap:
                            // Overlap gives text and image the same inner area, so they are drawn
                            // on top of each other.
                            rIm = new Rect(0, 2, w1, h1);
                            rTxt = new Rect(0, 2, w1, h1);
                            break;
                    }
                }
                // With the Dflt relation the text stack is centred regardless of textAlignment;
                // otherwise textAlignment decides.
                if (textImageRelation != TextImageRelation.Dflt)
                {
                    GetAlignment(textAlignment, out vAlign, out hAlign);
                }
                else
                {
                    vAlign = VerticalAlignment.Center;
                    hAlign = HorizontalAlignment.Center;
                }
                stack.VerticalAlignment = vAlign;
                stack.HorizontalAlignment = hAlign;
                stack.Width = rTxt.Width;
                stack.Height = rTxt.Height;
                System.Windows.Controls.Canvas.SetTop(stack, rTxt.Y);
                System.Windows.Controls.Canvas.SetLeft(stack, rTxt.X);
                // Same rule for the image: imageAlignment is used only when the relation is not
                // Dflt.
                if (textImageRelation != TextImageRelation.Dflt)
                {
                    GetAlignment(imageAlignment, out vAlign, out hAlign);
                }
                else
                {
                    vAlign = VerticalAlignment.Center;
                    hAlign = HorizontalAlignment.Center;
                }
                image.VerticalAlignment = vAlign;
                image.HorizontalAlignment = hAlign;
                if (imageStyle == ImgStyle.Zoom) // no offset image(s)
                {
                    // Uniform scaling is used only when the area is smaller than the bitmap in
                    // either direction, so images are shrunk but never enlarged.
                    image.Stretch = rIm.Width < w || rIm.Height < h ? Stretch.Uniform : Stretch.None;
                    image.Width = rIm.Width;
                    image.Height = rIm.Height;
                    System.Windows.Controls.Canvas.SetTop(image, rIm.Y);
                    System.Windows.Controls.Canvas.SetLeft(image, rIm.X);
                }
                else // image has 3 or 4 offset images
                {
                    // Frame mode: the rectangle shrinks to one frame (3 frames, not the
                    // option-button 4) and the clipping canvas child0 is sized to it, so only that
                    // frame is visible.
                    rIm = AdjustImageRect(rIm, image, hAlign, vAlign, false);

                    child0.Width = rIm.Width;
                    child0.Height = rIm.Height;
                    System.Windows.Controls.Canvas.SetTop(child0, rIm.Y);
                    System.Windows.Controls.Canvas.SetLeft(child0, rIm.X);

                    if (rIm.Width < w)
                    {
                        image.Stretch = Stretch.Uniform;
                        image.Width = rIm.Width;
                    }
                    else
                    {
                        image.Stretch = Stretch.None;
                        // The image keeps its full strip height h, so moving it up by multiples of
                        // the frame height brings a different frame into the clip.
                        image.Width = w;
                    }
                    image.Height = h;
                    // Frame choice: enabled shows frame 0 (top 0) or, when showOffset is set,
                    // frame 2 (top -2 frame heights); disabled shows frame 1 (top -1 frame
                    // height).
                    System.Windows.Controls.Canvas.SetTop(image, IsEnabled ? showOffset ? -(rIm.Height * 2) : 0 : -rIm.Height);
                    System.Windows.Controls.Canvas.SetLeft(image, 0);
                }
                // The outer canvas is sized to the button so the computed rectangles map to the
                // visible area.
                panel.Width = w0;
                panel.Height = h0;
            }
            else
            {
                FrameworkElement child = null;
                Alignment otherAlignment = textAlignment;
                if (Content is Image)
                {
                    var i = Content as Image;
                    // An image alone is shrunk uniformly only when the button is smaller than the
                    // source; it is aligned by imageAlignment instead of textAlignment.
                    i.Stretch = Width < i.Source.Width || Height < i.Source.Height ? Stretch.Uniform : Stretch.None;
                    child = i;
                    otherAlignment = imageAlignment;
                }
                else if (Content is FrameworkElement)
                {
                    child = Content as FrameworkElement;
                }
                // Content set to the empty string by SetContent is neither an Image nor a
                // FrameworkElement, so nothing is laid out.
                if (child != null)
                {
                    child.Width = Width;
                    child.Height = Height;

                    GetAlignment(otherAlignment, out vAlign, out hAlign);
                    child.VerticalAlignment = vAlign;
                    child.HorizontalAlignment = hAlign;
                }
            }
        }

        private void BindProperty(string propertyName, DependencyProperty property, FrameworkElement elmt)
        {
            // The binding's source is this button, so the named property here flows into the
            // target element without the content being rebuilt.
            var b = new Binding(propertyName) { Source = this };
            elmt.SetBinding(property, b);
        }


        /// <summary>
        /// Splits the text at its first '&amp;'. The character after it is underlined and becomes
        /// the mnemonic, with the parts before and after as plain blocks. Example: "Fi&amp;le"
        /// gives "Fi", underlined "l", then "e", and Mnemonic Key.L. With no '&amp;', or '&amp;' as
        /// the last character, the whole text is one block and mnemomic is cleared.
        /// </summary>
        private StackPanel CreateStackPanelForText()
        {
            var sp = new TextStackPanel();
            int N = text.IndexOf('&');
            sp.Orientation = Orientation.Horizontal;
            if (N == -1 || N == text.Length - 1)
            {
                sp.Children.Add(CreateTextBlock(text, false));
                mnemomic = "";
            }
            else
            {
                mnemomic = text.Substring(N + 1, 1);
                if (N > 0)
                {
                    sp.Children.Add(CreateTextBlock(text.Substring(0, N), false));
                }
                sp.Children.Add(CreateTextBlock(mnemomic, true));
                sp.Children.Add(CreateTextBlock(text.Substring(N + 2), false));
                try
                {
                    // Characters that are not Key names, such as punctuation, make Enum.Parse
                    // throw; the exception is swallowed and Mnemonic keeps its earlier value.
                    Mnemonic = (Input)Enum.Parse(typeof(Input), mnemomic.ToUpper());
                }
                catch
                {
                }
            }
            return sp;
        }

        /// <summary>
        /// Builds one text block; in plain blocks a doubled "&amp;&amp;" is shown as a single
        /// '&amp;'. Underlined blocks get only the underline, and plain blocks get the control's
        /// own decorations from Utils.ApplyTextDecorations. Font family, size, style and weight are
        /// bound to the button so later font changes apply.
        /// </summary>
        private TextBlock CreateTextBlock(string text, bool underline)
        {
            var block = new TextBlock();
            char[] chars = text.ToCharArray();
            var sb = new System.Text.StringBuilder();
            for (int i = 0; i < chars.Length; i++)
            {
                if (!underline && chars[i] == '&' && i < chars.Length - 1 && chars[i + 1] == '&')
                {
                    sb.Append('&');
                    ++i;
                }
                else
                {
                    sb.Append(chars[i]);
                }
            }
            block.Text = sb.ToString();
            if (underline)
            {
                block.TextDecorations = TextDecorations.Underline;
            }
            else
            {
                Utils.ApplyTextDecorations(this, block);
            }
            block.VerticalAlignment = VerticalAlignment.Center;
            BindProperty("FontFamily", TextBlock.FontFamilyProperty, block);
            BindProperty("FontSize", TextBlock.FontSizeProperty, block);
            BindProperty("FontStyle", TextBlock.FontStyleProperty, block);
            BindProperty("FontWeight", TextBlock.FontWeightProperty, block);
            return block;
        }


        /// <summary>
        /// Runs the WPF OnClick first, which raises Click and runs any Command, then the
        /// forms-style OnClick(EventArgs) hook.
        /// </summary>
        internal void DoOnClick()
        {
            OnClick();
            OnClick(new EventArgs());
        }

        /// <summary>
        /// Rebuilds Content from text, image and imageStyle. It also works out the text alignment
        /// and resets Mnemonic. It is called from each setter that changes what is shown, so every
        /// call replaces the previous element tree.
        /// </summary>
        private void SetContent()
        {
            VerticalAlignment vAlign = VerticalAlignment;
            HorizontalAlignment hAlign = HorizontalAlignment;
            // Mnemonic is cleared first, set from a '_' in the text, and may then be overwritten
            // by an '&' mnemonic when CreateStackPanelForText runs below.
            Mnemonic = Input.None;
            if (text != null)
            {
                int p = text.IndexOf("_");
                int pa = p;
                if (pa != -1 && pa < text.Length - 1)
                {
                    try
                    {
                        Mnemonic = (Input)Enum.Parse(typeof(Input), text.Substring(pa + 1, 1).ToUpper());
                    }
                    catch
                    {
                    }
                }
            }
            // The same mapping as GetAlignment; values not listed here fall back to centred.
            switch (textAlignment)
            {
                case Alignment.TopLeft:
                    vAlign = VerticalAlignment.Top;
                    hAlign = HorizontalAlignment.Left;
                    break;

                case Alignment.TopCenter:
                    vAlign = VerticalAlignment.Top;
                    hAlign = HorizontalAlignment.Center;
                    break;

                case Alignment.TopRight:
                    vAlign = VerticalAlignment.Top;
                    hAlign = HorizontalAlignment.Right;
                    break;

                case Alignment.MiddleLeft:
                    vAlign = VerticalAlignment.Center;
                    hAlign = HorizontalAlignment.Left;
                    break;

                case Alignment.MiddleCenter:
                    vAlign = VerticalAlignment.Center;
                    hAlign = HorizontalAlignment.Center;
                    break;

                case Alignment.MiddleRight:
                    vAlign = VerticalAlignment.Center;
                    hAlign = HorizontalAlignment.Center;
                    hAlign = HorizontalAlignment.Right;
                    break;

                case Alignment.BottomLeft:
                    vAlign = VerticalAlignment.Bottom;
                    hAlign = HorizontalAlignment.Left;
                    break;

                case Alignment.BottomCenter:
                    vAlign = VerticalAlignment.Bottom;
                    hAlign = HorizontalAlignment.Center;
                    break;


                default:
                    vAlign = VerticalAlignment.Center;
                    hAlign = HorizontalAlignment.Center;
                    break;
            }
            // With both text and image the content is a Canvas whose first child is the image (or
            // its clipping canvas) and whose second is the text stack, the order ArrangeCanvas
            // relies on.
            if (!string.IsNullOrEmpty(text) && image != null)
            {
                var panel = new Canvas();
                var imgElmt = new AutoGreyableImage(image);
                var textElmt = CreateStackPanelForText();
                imgElmt.Stretch = Stretch.None;
                imgElmt.Width = imgElmt.Source.Width;
                imgElmt.Height = imgElmt.Source.Height;
                textElmt.VerticalAlignment = vAlign;
                textElmt.HorizontalAlignment = hAlign;
                textElmt.Orientation = Orientation.Horizontal;

                // A provisional height; ArrangeCanvas resets the panel to the button size once a
                // width and height are known.
                panel.Height = imgElmt.Height + 20;
                panel.VerticalAlignment = vAlign;
                panel.Focusable = true;

                // This changes how the button itself is aligned inside its parent, not only its
                // content.
                VerticalAlignment = vAlign;
                HorizontalAlignment = hAlign;
                FrameworkElement child;
                if (imageStyle == ImgStyle.Zoom)
                {
                    child = imgElmt;
                }
                else
                {   //另外一个容器
                    child = new Canvas { Children = { imgElmt }, ClipToBounds = true };
                }

                panel.Children.Add(child);

                panel.Children.Add(textElmt);
                Content = panel;
                ArrangeCanvas();
            }
            else if (!string.IsNullOrEmpty(text))
            {
                StackPanel stack = CreateStackPanelForText();
                stack.VerticalAlignment = vAlign;
                stack.HorizontalAlignment = hAlign;
                Content = stack;
            }
            else if (image != null)
            {
                FrameworkElement fe;
                var imgElmt = new AutoGreyableImage(image) { Stretch = Stretch.None };
                if (imageStyle == ImgStyle.Zoom)
                {
                    fe = imgElmt;
                }
                else
                {
                    // The image sits in a clipping canvas inside an outer canvas, so ArrangeCanvas
                    // sees a Canvas with one child and finds the image as that child's first
                    // child.
                    var c1 = new Canvas();
                    c1.Children.Add(imgElmt);
                    fe = c1;
                    c1.ClipToBounds = true;

                    var c2 = new Canvas();
                    c2.Children.Add(fe);
                    fe = c2;
                }
                Content = fe;
                ArrangeCanvas();
            }
            else
            {
                // With neither text nor image the content is an empty string, which ArrangeCanvas
                // skips.
                Content = "";
            }

        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Lays out again once the control has a size; until then ArrangeCanvas returns early on a
        /// NaN size.
        /// </summary>
        public void Loaded()
        {
            ArrangeCanvas();
        }

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);
            // For multi-frame images each change of mouse-over, pressed or enabled state flips
            // showOffset and re-lays out, changing which frame is visible; no other checks run for
            // that change.
            if (imageStyle == ImgStyle.ImageMultiple && (e.Property == IsMouseOverProperty || e.Property == IsPressedProperty || e.Property == IsEnabledProperty))
            {
                showOffset = !showOffset;
                ArrangeCanvas();
                return;
            }
            if (e.Property == Button.BackgroundProperty)
            {
                var v = ReadLocalValue(Button.BackgroundProperty);
                // Only a locally set Background counts. Under Standard style, the shared flat
                // brush put there by FlatStyle does not count as custom; under other styles any
                // local value does.
                HasCustomBackground = FlatStyle == FlatStyle.Standard ? v != DependencyProperty.UnsetValue && !flatButtonBrush.Equals(v) :
                    v != DependencyProperty.UnsetValue;
            }
            else if (e.Property == Button.ActualWidthProperty ||
                e.Property == Button.ActualHeightProperty)
            {
                // The change away from 0 (the first measured size) is skipped here; only later
                // resizes re-run layout.
                if ((double)e.OldValue != 0)
                {
                    ArrangeCanvas();
                }
            }
        }

        protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
        {
            base.OnRenderSizeChanged(sizeInfo);
            // Text-only content is a StackPanel, which is re-laid out on every render size change.
            if (Content is StackPanel)
            {
                ArrangeCanvas();
            }
        }

        protected override void OnToolTipOpening(ToolTipEventArgs e)
        {
            var tt = ToolTip;
            // A string tooltip containing a literal backslash-n sequence is passed through
            // Utils.CreateToolTip just before it opens. This covers tooltips set directly on
            // ToolTip rather than through MyToolTip.
            if (tt != null && tt is string && ((string)tt).IndexOf("\\n") != -1)
            {
                ToolTip = Utils.CreateToolTip(tt);
            }

            base.OnToolTipOpening(e);
        }
        #endregion
        #region IButtonControl
        public void NotifyDefault(bool value)
        {
            // Uses WPF's IsDefault, so the button is activated by Enter in its window.
            IsDefault = value;
        }

        /// <summary>
        /// Same path as a user click: the WPF Click event, then OnClick(EventArgs).
        /// </summary>
        public void PerformClick()
        {
            DoOnClick();
        }

        #endregion


        #region IControl
        public string BaseTypeName { get; set; }

        public string StatusText { get; set; }
        #endregion

        #region ITextControl

        public bool FontUnderline
        {
            get { return fontUnderline; }
            set
            {
                // Decorations are applied while text blocks are built, so the content is rebuilt.
                fontUnderline = value;
                SetContent();
            }
        }

        public bool FontStrikethrough
        {
            get { return fontStrikethrough; }
            set
            {
                fontStrikethrough = value;
                SetContent();
            }
        }
        #endregion
        #region IRect
        public double Bottom
        {
            get { return Utils.GetBottom(this); }
            set { Utils.SetBottom(this, value); }
        }
        #endregion
        #region IVisualControl

        [Browsable(false)]
        public ControlList Controls
        {
            get
            {
                return controls;
            }
        }

        [Browsable(false)]
        [TypeConverter(typeof(System.Drawing.ColorConverter))]
        public Color BackColor
        {
            get { return Utils.GetBackColor(this); }
            set
            {
                Utils.SetBackColor(this, value);
            }
        }

        [Browsable(false)]
        public bool Enabled
        {
            get { return Utils.GetEnabled(this); }
            set { Utils.SetEnabled(this, value); }
        }


        [Browsable(false)]
        public bool Focused { get; set; }

        [Browsable(false)]
        public System.Drawing.Font Font
        {
            get
            {
                return Utils.GetFont(this);
            }
            set
            {
                Utils.SetFont(this, value);
            }
        }

        [TypeConverter(typeof(System.Drawing.ColorConverter))]
        [Browsable(false)]
        public Color ForeColor
        {
            get
            {
                // A colour set through this property wins; while it is Color.Empty the value comes
                // from Utils.GetForeColor.
                if (!foreColor.IsEmpty)
                {
                    return foreColor;
                }
                return Utils.GetForeColor(this);
            }
            set
            {
                foreColor = value;
                Utils.SetForeColor(this, value);
            }
        }

        public string InternalName { get; set; }

        [Browsable(false)]
        public IntPtr Handle
        {
            get
            {
                // There is no native window behind this control, so the handle is always zero.
                return (IntPtr)0;
            }
        }

        [Browsable(false)]
        public bool IsDisposed { get; set; }

        [Browsable(false)]
        public double Left
        {
            get { return Utils.GetLeft(this); }
            set { Utils.SetLeft(this, value); }
        }

        [Browsable(false)]
        public IControl ParentControl
        {
            get
            {
                return Utils.GetParentControl(this);
            }
            set
            {
                Utils.SetParentControl(this, value);
            }
        }

        [Browsable(false)]
        public Form ParentForm
        {
            get
            {
                return FindForm();
            }
        }

        [Browsable(false)]
        public double Right
        {
            get { return Utils.GetRight(this); }
            set { Utils.SetRight(this, value); }
        }

        [Browsable(false)]
        public Size Size
        {
            get { return Utils.GetSize(this); }
            set { Utils.SetSize(this, value); }
        }

        [Browsable(false)]
        public bool TabStop
        {
            get { return Utils.GetTabStop(this); }
            set { Utils.SetTabStop(this, value); }
        }

        [Browsable(false)]
        public virtual string Text
        {
            get
            {
                return Utils.GetText(this);
            }
            set
            {
                Utils.SetText(this, value);
            }
        }
        /// <summary>
        /// Explicit implementations forward to the WPF TabIndex and ToolTip, so a value set through
        /// IControl.ToolTip skips the conversion done by MyToolTip.
        /// </summary>
        int IControl.TabIndex { get { return TabIndex; } set { TabIndex = value; } }
 
        object IControl.ToolTip { get { return ToolTip; } set { ToolTip = value; } }


        [Browsable(false)]
        public double Top
        {
            get { return Utils.GetTop(this); }
            set { Utils.SetTop(this, value); }
        }

        [Browsable(false)]
        public bool Visible
        {
            get { return Utils.GetVisible(this); }
            set { Utils.SetVisible(this, value); }
        }

        public void BringToFront()
        {
            Utils.BringToFront(this);
        }

        public void DoDragDrop(object value, System.Windows.DragDropEffects effects)
        {
            DragDrop.DoDragDrop(this, value, effects);
        }

        /// <summary>
        /// Only sets the IsDisposed flag; no resources are released.
        /// </summary>
        public void Dispose()
        {
            IsDisposed = true;
        }

        public Form FindForm()
        {
            return Form.FindForm(this);
        }

        public void Hide()
        {
            Visible = false;
        }

        /// <summary>
        /// Invalidate, SetStyle, Refresh and Update have empty bodies; layout is driven by
        /// ArrangeCanvas instead.
        /// </summary>
        public void Invalidate()
        {
        }

        public void Select()
        {
            Utils.Select(this);
        }

        protected void SetStyle(ControlStyles flag, bool value)
        {
        }

        #endregion

        #region IVisible
        public void Refresh() { }

        public void Show()
        {
            Visible = true;
        }
        #endregion

        #region IVisual
        public void Update()
        {
        }
        #endregion

        #region EventHandlers

        /// <summary>
        /// Called by DoOnClick after the WPF click; the empty virtuals in this region are hooks for
        /// subclasses, and only this one is invoked in this class.
        /// </summary>
        public virtual void OnClick(EventArgs e) { }

        public virtual void OnDragDrop(DragEventArgs arg) { }

        public virtual void OnDragEnter(DragEventArgs arg) { }

        public virtual void OnDragLeave(DragEventArgs arg) { }

        public virtual void OnDragOver(DragEventArgs arg) { }

        public virtual void OnDragStart(DragEventArgs arg) { }

        public virtual void OnGotFocus(EventArgs arg) { }

        public virtual void OnEnter(EventArgs arg) { }

        public virtual void OnGiveFeedback(GiveFeedbackEventArgs gfbevent) { }
        public virtual void OnLeave(EventArgs arg) { }

        public virtual void OnLostFocus(EventArgs arg) { }

        public virtual void OnKeyDown(KeyEventArgs args) { }

        public virtual void OnKeyPress(KeyEventArgs args) { }

        public virtual void OnKeyUp(KeyEventArgs args) { }

        public virtual void OnMouseDown(MouseEventArgs arg) { }

        public virtual void OnMouseEnter(EventArgs arg) { }

        public virtual void OnMouseMove(MouseEventArgs arg) { }

        public virtual void OnMouseUp(MouseEventArgs arg) { }

        public virtual void OnDoubleClick(EventArgs arg) { }

        public virtual void OnQueryContinueDrag(QueryContinueDragEventArgs args) { }

        public virtual void OnValidating(System.ComponentModel.CancelEventArgs args) { }
        #endregion
    }
}
