/*
 * Helper methods that let the emulated controls read and write WinForms-style properties on WPF
 * elements. Position and size use the Canvas attached properties, colours and fonts are converted
 * between System.Drawing values and WPF brushes and font properties, and images are converted
 * between System.Drawing images, streams and bitmap sources. The tree walks serve the form:
 * GetAllControls feeds SetNativeControlVisibility, and GetImageSource and LoadImage hand strings
 * and streams to each other. No state is kept, so every call works only on the element it is
 * given. TreeExtensions adds ancestor searches that switch from the visual tree to the logical
 * tree where the visual one ends.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Threading;
using Color = System.Drawing.Color;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>
    /// The WinForms-like property helpers shared by the emulated controls: position and size on
    /// the form canvas, colours and fonts as System.Drawing values, images, focus and the tree
    /// walks the form uses.
    /// </summary>
    public static class Utils
    {
        #region Position and size

        public static double GetLeft(FrameworkElement element)
        {
            // Canvas.GetLeft returns NaN when no position was set; treating that as 0 keeps
            // GetRight and GetContentSize from turning NaN.
            double v = Canvas.GetLeft(element);
            return double.IsNaN(v) ? 0 : v;
        }

        public static void SetLeft(FrameworkElement element, double value)
        {
            // This is an attached property, so only a Canvas parent uses it for layout.
            Canvas.SetLeft(element, value);
        }

        public static double GetTop(FrameworkElement element)
        {
            double v = Canvas.GetTop(element);
            return double.IsNaN(v) ? 0 : v;
        }

        public static void SetTop(FrameworkElement element, double value)
        {
            Canvas.SetTop(element, value);
        }

        public static double GetWidth(FrameworkElement element)
        {
            // Prefers the explicit Width and falls back to ActualWidth from the last layout pass,
            // which is 0 before the element is first laid out.
            return double.IsNaN(element.Width) ? element.ActualWidth : element.Width;
        }

        public static double GetHeight(FrameworkElement element)
        {
            return double.IsNaN(element.Height) ? element.ActualHeight : element.Height;
        }

        /// <summary>The right edge; setting it moves the element so its width is kept.</summary>
        public static double GetRight(FrameworkElement element)
        {
            return GetLeft(element) + GetWidth(element);
        }

        public static void SetRight(FrameworkElement element, double value)
        {
            // Keeps the width and moves the left edge: with a width of 100, setting the right edge
            // to 300 puts Left at 200.
            SetLeft(element, value - GetWidth(element));
        }

        public static double GetBottom(FrameworkElement element)
        {
            return GetTop(element) + GetHeight(element);
        }

        public static void SetBottom(FrameworkElement element, double value)
        {
            // Same as SetRight, vertically: with a height of 40, a bottom of 140 puts Top at 100.
            SetTop(element, value - GetHeight(element));
        }

        public static Size GetSize(FrameworkElement element)
        {
            return new Size(GetWidth(element), GetHeight(element));
        }

        public static void SetSize(FrameworkElement element, Size value)
        {
            // Explicit values replace any automatic sizing of the element.
            element.Width = value.Width;
            element.Height = value.Height;
        }

        /// <summary>The size the children of a panel take up, measured from its origin.</summary>
        public static Size GetContentSize(System.Windows.Controls.Panel panel)
        {
            // Starting from 0 means an empty panel gives 0 x 0 and children at negative positions
            // cannot shrink the result. Children at (10,10) size 50x20 and (100,0) size 30x40 give
            // 130 x 40.
            double w = 0, h = 0;
            foreach (UIElement child in panel.Children)
            {
                var fe = child as FrameworkElement;
                // Hidden children still count because they keep their layout space; only Collapsed
                // ones and children that are not FrameworkElements are skipped.
                if (fe == null || fe.Visibility == Visibility.Collapsed)
                    continue;
                w = Math.Max(w, GetRight(fe));
                h = Math.Max(h, GetBottom(fe));
            }
            return new Size(w, h);
        }

        /// <summary>The element's bounds in screen coordinates.</summary>
        public static Rect GetScreenRect(FrameworkElement element)
        {
            // PointToScreen needs the element to be in a window that is shown, so call this only
            // after the window exists.
            Point topLeft = element.PointToScreen(new Point(0, 0));
            Point bottomRight = element.PointToScreen(new Point(element.ActualWidth, element.ActualHeight));
            return new Rect(topLeft, bottomRight);
        }

        /// <summary>The mouse position in screen coordinates.</summary>
        public static Point GetMousePosition()
        {
            // Read through the WinForms static property, so no WPF element needs the mouse over it
            // or captured.
            System.Drawing.Point p = System.Windows.Forms.Control.MousePosition;
            return new Point(p.X, p.Y);
        }

        #endregion

        #region State

        public static bool GetVisible(UIElement element)
        {
            // Only the element's own flag: Hidden and Collapsed both give false, and hidden
            // ancestors are ignored, unlike IsShowing.
            return element.Visibility == Visibility.Visible;
        }

        public static void SetVisible(UIElement element, bool value)
        {
            // Hidden rather than Collapsed, so a hidden control keeps its place and still counts
            // in GetContentSize.
            element.Visibility = value ? Visibility.Visible : Visibility.Hidden;
        }

        public static bool GetEnabled(UIElement element)
        {
            return element.IsEnabled;
        }

        public static void SetEnabled(UIElement element, bool value)
        {
            element.IsEnabled = value;
        }

        public static bool GetTabStop(DependencyObject element)
        {
            return KeyboardNavigation.GetIsTabStop(element);
        }

        public static void SetTabStop(DependencyObject element, bool value)
        {
            KeyboardNavigation.SetIsTabStop(element, value);
        }

        /// <summary>True when the element and all its ancestors are shown.</summary>
        public static bool IsShowing(UIElement element)
        {
            // IsVisible is false when any ancestor is hidden or the element is not in a shown
            // tree; a null element gives false.
            return element != null && element.IsVisible;
        }

        public static void Select(UIElement element)
        {
            element.Focus();
            // Sets both the element's focus and the keyboard focus.
            Keyboard.Focus(element);
        }

        /// <summary>Raises the element above its siblings.</summary>
        public static void BringToFront(UIElement element)
        {
            var panel = VisualTreeHelper.GetParent(element) as System.Windows.Controls.Panel;
            // Picks one above the highest sibling: siblings at 0 and 3 give 4. The element's own
            // index is skipped, so calling this twice gives the same value; with no Panel parent
            // the index becomes 0.
            int top = 0;
            if (panel != null)
                foreach (UIElement child in panel.Children)
                    if (child != element)
                        top = Math.Max(top, System.Windows.Controls.Panel.GetZIndex(child) + 1);
            System.Windows.Controls.Panel.SetZIndex(element, top);
        }

        /// <summary>Runs the dispatcher until every pending operation of the priority or higher is done.</summary>
        public static void FlushEvents()
        {
            // Background priority lets input and rendering work queued before this call run too.
            FlushEvents(DispatcherPriority.Background);
        }

        public static void FlushEvents(DispatcherPriority priority)
        {
            // A nested frame runs the dispatcher loop until the queued callback clears Continue;
            // the dispatcher runs higher priorities first, so everything queued at this priority
            // or above runs before the frame ends. It uses the current thread's dispatcher, so
            // call it on the UI thread.
            var frame = new DispatcherFrame();
            Dispatcher.CurrentDispatcher.BeginInvoke(priority, new DispatcherOperationCallback(f =>
            {
                ((DispatcherFrame)f).Continue = false;
                return null;
            }), frame);
            Dispatcher.PushFrame(frame);
        }

        #endregion

        #region Text

        /// <summary>
        /// The text of a text-carrying element: a form's caption, a text control's own text, or its
        /// Text, Content or Header, whichever it has.
        /// </summary>
        public static string GetText(object element)
        {
            // The order decides which text wins when a type passes several tests: a
            // HeaderedContentControl is also a ContentControl, so its header is returned, not its
            // content.
            if (element is TextBox) return ((TextBox)element).Text;
            if (element is TextBlock) return ((TextBlock)element).Text;
            if (element is Form) return ((Form)element).Title;
            if (element is ITextControl) return ((ITextControl)element).TextInternal;
            if (element is HeaderedContentControl) return ((HeaderedContentControl)element).Header as string;
            if (element is HeaderedItemsControl) return ((HeaderedItemsControl)element).Header as string;
            if (element is ContentControl)
            {
                object content = ((ContentControl)element).Content;
                // Content that is neither a string nor a TextBlock, such as the panel from
                // CreateStackPanelForText, gives null.
                return content is TextBlock ? ((TextBlock)content).Text : content as string;
            }
            return null;
        }

        public static void SetText(object element, string value)
        {
            // Follows the same order as GetText. For a plain ContentControl the content is
            // replaced by the bare string, which drops any mnemonic panel built earlier.
            if (element is TextBox) ((TextBox)element).Text = value;
            else if (element is TextBlock) ((TextBlock)element).Text = value;
            else if (element is Form) ((Form)element).Title = value;
            else if (element is ITextControl) ((ITextControl)element).TextInternal = value;
            else if (element is HeaderedContentControl) ((HeaderedContentControl)element).Header = value;
            else if (element is HeaderedItemsControl) ((HeaderedItemsControl)element).Header = value;
            else if (element is ContentControl) ((ContentControl)element).Content = value;
        }

        /// <summary>Drops carriage returns and line feeds.</summary>
        public static string RemoveCRLF(string value)
        {
            // A null value is passed back as null.
            return value == null ? null : value.Replace("\r", "").Replace("\n", "");
        }

        /// <summary>
        /// A panel holding the text with its '&amp;' mnemonic underlined; key is the mnemonic
        /// character, empty when there is none. "&amp;&amp;" stands for a plain '&amp;'.
        /// </summary>
        public static StackPanel CreateStackPanelForText(Control owner, string text, out string key)
        {
            // Traced: "Save &As" gives a run "Save ", an underlined "A", a run "s", and key "A";
            // "A&&B" gives the text "A&B" with no key.
            key = string.Empty;
            var panel = new StackPanel { Orientation = Orientation.Horizontal };
            var block = new TextBlock();
            var sb = new StringBuilder();
            text = text ?? "";
            for (int i = 0; i < text.Length; i++)
            {
                // A trailing '&' has no following character, so it is kept as plain text.
                if (text[i] == '&' && i + 1 < text.Length)
                {
                    i++;
                    // Only the first mnemonic is underlined; in a later "&x" the '&' is dropped
                    // and "x" is appended as plain text.
                    if (text[i] != '&' && key.Length == 0)
                    {
                        // Text gathered so far is flushed first so the underlined run appears in
                        // its place.
                        block.Inlines.Add(new Run(sb.ToString()));
                        sb.Clear();
                        block.Inlines.Add(new Underline(new Run(text[i].ToString())));
                        key = text[i].ToString();
                        continue;
                    }
                }
                sb.Append(text[i]);
            }
            block.Inlines.Add(new Run(sb.ToString()));
            panel.Children.Add(block);
            return panel;
        }

        /// <summary>A tooltip showing the text; null for an empty text.</summary>
        public static object CreateToolTip(object tip)
        {
            // An existing ToolTip is returned unchanged; any other non-empty value becomes its
            // content.
            if (tip == null || (tip is string && ((string)tip).Length == 0))
                return null;
            if (tip is System.Windows.Controls.ToolTip)
                return tip;
            return new System.Windows.Controls.ToolTip { Content = tip };
        }

        /// <summary>The text box context menu: cut, copy, paste and select all.</summary>
        public static ContextMenu CreatePopupMenu(Control target)
        {
            var menu = new ContextMenu();
            foreach (RoutedUICommand command in new[] { ApplicationCommands.Cut, ApplicationCommands.Copy, ApplicationCommands.Paste, ApplicationCommands.SelectAll })
                menu.Items.Add(new MenuItem { Command = command, CommandTarget = target });
            return menu;
        }

        public static void SetTextAlignment(Control element, TextAlignment alignment)
        {
            // Justify becomes Stretch and every other value, Left included, becomes Left.
            element.HorizontalContentAlignment = alignment == TextAlignment.Right ? HorizontalAlignment.Right
                : alignment == TextAlignment.Center ? HorizontalAlignment.Center
                : alignment == TextAlignment.Justify ? HorizontalAlignment.Stretch : HorizontalAlignment.Left;
        }

        /// <summary>Applies the underline and strike-through of the control's font to the text block.</summary>
        public static void ApplyTextDecorations(Control control, TextBlock block)
        {
            // A new collection replaces the old one, so a font without underline or strike-through
            // clears any earlier decoration.
            var decorations = new TextDecorationCollection();
            var font = GetFont(control);
            if (font != null && font.Underline) decorations.Add(TextDecorations.Underline);
            if (font != null && font.Strikeout) decorations.Add(TextDecorations.Strikethrough);
            block.TextDecorations = decorations;
        }

        /// <summary>Applies the control's font decorations to the text blocks inside it.</summary>
        public static void ApplyTextDecorations(Control control)
        {
            // Only the visual tree is walked, so text blocks created by the control's template are
            // reached only after the template has been applied.
            foreach (var block in FindVisualChildren<TextBlock>(control))
                ApplyTextDecorations(control, block);
        }

        /// <summary>Sets each named element's text from the localised strings: key prefix + element name.</summary>
        public static void Localize(FrameworkElement root, string prefix)
        {
            // Keys are the prefix joined to a name: prefix "Dlg" and an element "btnOk" read
            // "DlgbtnOk", and a window's caption reads "DlgTitle". A missing key returns null and
            // leaves the text unchanged.
            var manager = Elmerio.TD.Runtime.i18n.Strings.ResourceManager;
            var culture = Elmerio.TD.Runtime.i18n.Strings.Culture;
            if (root is Window)
            {
                string title = manager.GetString(prefix + "Title", culture);
                if (title != null) ((Window)root).Title = title;
            }
            // Both trees are walked, so an element that is in both gets the same text set twice;
            // unnamed elements are skipped.
            foreach (var element in FindVisualChildren<FrameworkElement>(root).Concat(FindLogicalChildren(root)))
            {
                if (string.IsNullOrEmpty(element.Name))
                    continue;
                string text = manager.GetString(prefix + element.Name, culture);
                if (text != null)
                    SetText(element, text);
            }
        }

        private static IEnumerable<FrameworkElement> FindLogicalChildren(DependencyObject root)
        {
            // Non-DependencyObject children such as plain strings are skipped, while
            // non-FrameworkElement nodes are still walked through so nested elements below them
            // are found.
            foreach (object child in LogicalTreeHelper.GetChildren(root))
            {
                var d = child as DependencyObject;
                if (d == null) continue;
                if (d is FrameworkElement) yield return (FrameworkElement)d;
                foreach (var sub in FindLogicalChildren(d)) yield return sub;
            }
        }

        /// <summary>A valid identifier made from the name: other characters become '_'.</summary>
        public static string MakeValidIdentifier(string name)
        {
            // "2nd item" becomes "_2nd_item", and null or empty input becomes "_"; IsLetterOrDigit
            // also accepts non-ASCII letters.
            var sb = new StringBuilder();
            foreach (char c in name ?? "")
                sb.Append(char.IsLetterOrDigit(c) || c == '_' ? c : '_');
            if (sb.Length == 0 || char.IsDigit(sb[0]))
                sb.Insert(0, '_');
            return sb.ToString();
        }

        #endregion

        #region Colours and fonts

        public static Color ToColor(Brush brush)
        {
            var solid = brush as SolidColorBrush;
            // Null, gradient and image brushes all give Color.Empty, which ToBrush maps back to
            // null.
            if (solid == null) return Color.Empty;
            var c = solid.Color;
            return Color.FromArgb(c.A, c.R, c.G, c.B);
        }

        public static Brush ToBrush(Color color)
        {
            if (color.IsEmpty) return null;
            // Only the ARGB values carry over; a known colour's name is not kept.
            return new SolidColorBrush(System.Windows.Media.Color.FromArgb(color.A, color.R, color.G, color.B));
        }

        private static DependencyProperty BackgroundPropertyOf(DependencyObject element)
        {
            // These four types each have their own Background property; for any other element
            // GetBackColor returns Empty and SetBackColor does nothing.
            if (element is Control) return Control.BackgroundProperty;
            if (element is System.Windows.Controls.Panel) return System.Windows.Controls.Panel.BackgroundProperty;
            if (element is Border) return Border.BackgroundProperty;
            if (element is TextBlock) return TextBlock.BackgroundProperty;
            return null;
        }

        public static Color GetBackColor(DependencyObject element)
        {
            var property = BackgroundPropertyOf(element);
            return property == null ? Color.Empty : ToColor(element.GetValue(property) as Brush);
        }

        public static void SetBackColor(DependencyObject element, Color value)
        {
            var property = BackgroundPropertyOf(element);
            if (property == null) return;
            // Empty clears the local value, so a style or template background shows again instead
            // of none.
            if (value.IsEmpty) element.ClearValue(property);
            else element.SetValue(property, ToBrush(value));
        }

        public static Color GetForeColor(DependencyObject element)
        {
            // Uses the inherited TextElement foreground, which Control and TextBlock share, so an
            // unset value reports the colour inherited from a parent.
            return ToColor(element.GetValue(TextElement.ForegroundProperty) as Brush);
        }

        public static void SetForeColor(DependencyObject element, Color value)
        {
            if (value.IsEmpty) element.ClearValue(TextElement.ForegroundProperty);
            else element.SetValue(TextElement.ForegroundProperty, ToBrush(value));
        }

        public static Color GetBorderColor(Control element)
        {
            return ToColor(element.BorderBrush);
        }

        public static void SetBorderColor(Control element, Color value)
        {
            // An empty colour sets a null brush, so no border is drawn rather than the style's
            // border returning.
            element.BorderBrush = ToBrush(value);
        }

        /// <summary>The colour as a SAL colour number: red in the low byte.</summary>
        public static int GetRGB(Color color)
        {
            // Red goes in the low byte and alpha is dropped: R=0x12, G=0x34, B=0x56 give 0x563412.
            return color.R | (color.G << 8) | (color.B << 16);
        }

        public static int GetRGB(System.Windows.Media.Color color)
        {
            return color.R | (color.G << 8) | (color.B << 16);
        }

        public static int GetRGB(Brush brush)
        {
            return GetRGB(ToColor(brush));
        }

        /// <summary>The SAL colour number of a colour given as a name or #RRGGBB text; 0 for none.</summary>
        public static int GetColorCode(string color)
        {
            // Null, empty and unparsable text all give 0, the same number as black.
            if (string.IsNullOrEmpty(color)) return 0;
            try
            {
                // ColorConverter accepts colour names and hex forms such as #RRGGBB or #AARRGGBB.
                var c = (System.Windows.Media.Color)ColorConverter.ConvertFromString(color);
                return c.R | (c.G << 8) | (c.B << 16);
            }
            catch (FormatException)
            {
                return 0;
            }
        }

        /// <summary>The font of the element as a System.Drawing font, in points.</summary>
        public static System.Drawing.Font GetFont(DependencyObject element)
        {
            var family = element.GetValue(TextElement.FontFamilyProperty) as FontFamily;
            // WPF sizes are in 1/96 inch and System.Drawing in points (1/72 inch): 16 becomes 12
            // points.
            double size = (double)element.GetValue(TextElement.FontSizeProperty);
            var weight = (FontWeight)element.GetValue(TextElement.FontWeightProperty);
            var fontStyle = (FontStyle)element.GetValue(TextElement.FontStyleProperty);
            var style = System.Drawing.FontStyle.Regular;
            // Only weights from Bold up count as bold, so SemiBold reads as regular; any style
            // other than Normal, Oblique included, counts as italic.
            if (weight >= FontWeights.Bold) style |= System.Drawing.FontStyle.Bold;
            if (fontStyle != FontStyles.Normal) style |= System.Drawing.FontStyle.Italic;
            // Only TextBlock and TextBox carry decorations here; for other elements underline and
            // strike-through are never reported.
            var decorations = element is TextBlock ? ((TextBlock)element).TextDecorations
                : element is TextBox ? ((TextBox)element).TextDecorations : null;
            if (decorations != null)
                foreach (var d in decorations)
                {
                    if (d.Location == TextDecorationLocation.Underline) style |= System.Drawing.FontStyle.Underline;
                    if (d.Location == TextDecorationLocation.Strikethrough) style |= System.Drawing.FontStyle.Strikeout;
                }
            // With no font family set, "Segoe UI" is used.
            return new System.Drawing.Font(family == null ? "Segoe UI" : family.Source, (float)(size * 72.0 / 96.0), style);
        }

        public static void SetFont(DependencyObject element, System.Drawing.Font font)
        {
            if (font == null) return;
            element.SetValue(TextElement.FontFamilyProperty, new FontFamily(font.FontFamily.Name));
            // Points back to WPF units: 12 points become 16.
            element.SetValue(TextElement.FontSizeProperty, font.SizeInPoints * 96.0 / 72.0);
            // Weights are reduced to Bold or Normal, so a weight in between does not survive a
            // round trip.
            element.SetValue(TextElement.FontWeightProperty, font.Bold ? FontWeights.Bold : FontWeights.Normal);
            element.SetValue(TextElement.FontStyleProperty, font.Italic ? FontStyles.Italic : FontStyles.Normal);
            var decorations = new TextDecorationCollection();
            if (font.Underline) decorations.Add(TextDecorations.Underline);
            if (font.Strikeout) decorations.Add(TextDecorations.Strikethrough);
            // Other element types have no TextDecorations to set, so their underline and
            // strike-through are dropped.
            if (element is TextBlock) ((TextBlock)element).TextDecorations = decorations;
            else if (element is TextBox) ((TextBox)element).TextDecorations = decorations;
        }

        #endregion

        #region Images

        /// <summary>A WPF image of a System.Drawing image, a stream, a path or a pack URI; null if none.</summary>
        public static ImageSource GetImageSource(object image)
        {
            // ImageSource values are returned unchanged; any other type that is not a string,
            // Icon, Image or Stream gives null.
            if (image == null) return null;
            if (image is ImageSource) return (ImageSource)image;
            if (image is string) return LoadImage((string)image);
            // Icon is tested on its own because it is not a System.Drawing.Image.
            if (image is System.Drawing.Icon) return GetIconSource((System.Drawing.Icon)image);
            if (image is System.Drawing.Image)
            {
                // An Image is encoded as PNG into memory and then decoded through the stream path
                // below.
                var stream = new MemoryStream();
                ((System.Drawing.Image)image).Save(stream, System.Drawing.Imaging.ImageFormat.Png);
                image = stream;
            }
            var s = image as Stream;
            if (s == null) return null;
            // Rewinding reads the whole image even if the stream was read before.
            s.Position = 0;
            var bitmap = new BitmapImage();
            bitmap.BeginInit();
            // OnLoad decodes the stream fully during EndInit, so the bitmap does not depend on the
            // stream staying open.
            bitmap.CacheOption = BitmapCacheOption.OnLoad;
            bitmap.StreamSource = s;
            bitmap.EndInit();
            return bitmap;
        }

        public static ImageSource GetIconSource(object icon)
        {
            var i = icon as System.Drawing.Icon;
            // Anything that is not an Icon goes through GetImageSource, which returns Icons
            // straight back here, so the two calls cannot loop.
            if (i == null) return GetImageSource(icon);
            return Imaging.CreateBitmapSourceFromHIcon(i.Handle, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions());
        }

        /// <summary>A System.Drawing image of a WPF image.</summary>
        public static System.Drawing.Image GetImage(ImageSource source)
        {
            var bitmap = source as BitmapSource;
            // Only bitmap sources can be encoded; drawing images and null give null.
            if (bitmap == null) return null;
            var encoder = new PngBitmapEncoder();
            encoder.Frames.Add(BitmapFrame.Create(bitmap));
            var stream = new MemoryStream();
            encoder.Save(stream);
            stream.Position = 0;
            // The stream is not disposed here because GDI+ needs an image's source stream to stay
            // open for as long as the image is used.
            return System.Drawing.Image.FromStream(stream);
        }

        /// <summary>
        /// Loads an image by path: a file, a named resource of the program, or a resource of this
        /// assembly; null when none is found.
        /// </summary>
        public static ImageSource LoadImage(string path)
        {
            if (string.IsNullOrEmpty(path)) return null;
            try
            {
                // Existing files are tried first and loaded through an absolute file URI built
                // from the path.
                if (File.Exists(path))
                    return new BitmapImage(new Uri(Path.GetFullPath(path)));
                Stream stream;
                // If Application.TryGetNamedResourceStream finds a stream of that name, it is
                // decoded through GetImageSource.
                if (Application.TryGetNamedResourceStream(path, out stream))
                    return GetImageSource(stream);
                // Otherwise the path is taken as a resource compiled into this assembly.
                var bitmap = new BitmapImage();
                bitmap.BeginInit();
                bitmap.UriSource = EmbeddedUri(path);
                bitmap.EndInit();
                return bitmap;
            }
            catch (Exception)
            {
                // Any exception thrown while loading gives null, so callers test for null instead
                // of catching.
                return null;
            }
        }

        private static Uri EmbeddedUri(string path)
        {
            // Backslashes become '/' because pack URIs use forward slashes: "Images\a.png" becomes
            // ".../component/Images/a.png".
            return new Uri("pack://application:,,,/Elmerio.TD.Runtime.Wpf.Emulation;component/" + path.Replace('\\', '/'));
        }

        /// <summary>An image or icon compiled into this assembly, such as "Images/FORMWIND.ICO"; null when there is none.</summary>
        public static System.Drawing.Image LoadEmbeddedImage(string path)
        {
            var info = System.Windows.Application.GetResourceStream(EmbeddedUri(path));
            if (info == null)
                return null;
            using (var stream = info.Stream)
            {
                // Icons are converted through Icon.ToBitmap; other images are copied into a new
                // Bitmap so the result does not depend on the stream the using block disposes.
                if (path.EndsWith(".ico", StringComparison.OrdinalIgnoreCase))
                    return new System.Drawing.Icon(stream).ToBitmap();
                return new System.Drawing.Bitmap(System.Drawing.Image.FromStream(stream));
            }
        }

        /// <summary>The image with the colour made transparent.</summary>
        public static System.Drawing.Image AddTransparencyColor(System.Drawing.Image image, Color transparent)
        {
            // The input image is copied, so it stays unchanged.
            var bitmap = new System.Drawing.Bitmap(image);
            bitmap.MakeTransparent(transparent);
            return bitmap;
        }

        /// <summary>Writes each image of the list to a temporary file and adds the paths; paths are kept as they are.</summary>
        public static void SaveImages(IList images, List<string> paths)
        {
            // A null list adds nothing. Strings are added as they are, while images are written as
            // new PNG files in the temp folder, each with a unique GUID name; nothing here deletes
            // those files.
            if (images == null) return;
            foreach (object image in images)
            {
                if (image is string)
                {
                    paths.Add((string)image);
                    continue;
                }
                // An ImageSource that is not a bitmap source converts to null and, like any other
                // type, is skipped.
                var drawing = image as System.Drawing.Image ?? (image is ImageSource ? GetImage((ImageSource)image) : null);
                if (drawing == null)
                    continue;
                string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".png");
                drawing.Save(file, System.Drawing.Imaging.ImageFormat.Png);
                paths.Add(file);
            }
        }

        #endregion

        #region Tree walks

        public static T FindVisualParent<T>(DependencyObject child) where T : DependencyObject
        {
            // The search starts with the parent, so the child itself is never returned even when
            // it is a T.
            DependencyObject parent = child;
            while (parent != null)
            {
                // Visual and 3D nodes step to their visual parent and all others, such as content
                // elements, to their logical parent; the choice is made again at each step.
                parent = parent is Visual || parent is System.Windows.Media.Media3D.Visual3D
                    ? VisualTreeHelper.GetParent(parent) : LogicalTreeHelper.GetParent(parent);
                if (parent is T)
                    return (T)parent;
            }
            return null;
        }

        public static T FindVisualChild<T>(DependencyObject parent) where T : DependencyObject
        {
            // Gives the first match in depth-first, parent-before-children order, or null when
            // there is none.
            return FindVisualChildren<T>(parent).FirstOrDefault();
        }

        public static IEnumerable<T> FindVisualChildren<T>(DependencyObject parent) where T : DependencyObject
        {
            // Children of a matching element are searched as well, so nested matches come after
            // their ancestor.
            if (parent == null) yield break;
            int n = VisualTreeHelper.GetChildrenCount(parent);
            for (int i = 0; i < n; i++)
            {
                var child = VisualTreeHelper.GetChild(parent, i);
                if (child is T) yield return (T)child;
                foreach (var sub in FindVisualChildren<T>(child)) yield return sub;
            }
        }

        /// <summary>The nearest control that holds the element.</summary>
        public static IControl GetParentControl(FrameworkElement element)
        {
            // At each step the logical Parent is preferred and the visual parent is used when
            // there is none; the element itself is never tested, and null means no control holds
            // it.
            DependencyObject parent = element.Parent ?? VisualTreeHelper.GetParent(element);
            while (parent != null && !(parent is IControl))
                parent = (parent as FrameworkElement)?.Parent ?? VisualTreeHelper.GetParent(parent);
            return parent as IControl;
        }

        /// <summary>Moves the element into the control: its panel's children or its content.</summary>
        public static void SetParentControl(FrameworkElement element, IControl value)
        {
            var old = element.Parent;
            // The element is detached first because WPF throws when an element that already has a
            // logical parent is added to another one.
            if (old is System.Windows.Controls.Panel) ((System.Windows.Controls.Panel)old).Children.Remove(element);
            else if (old is ContentControl) ((ContentControl)old).Content = null;
            // A Form takes children on its FormCanvas. With a null value, or a target that is
            // neither a panel nor a content control, the element is only detached.
            object target = value is Form ? ((Form)value).FormCanvas : value;
            if (target is System.Windows.Controls.Panel) ((System.Windows.Controls.Panel)target).Children.Add(element);
            else if (target is ContentControl) ((ContentControl)target).Content = element;
        }

        /// <summary>Every control under the element, depth first, through panels, contents and items.</summary>
        public static List<IControl> GetAllControls(DependencyObject root)
        {
            var list = new List<IControl>();
            // The seen set stops a node reached twice from being listed twice. The root itself is
            // not included, and each control comes before the controls inside it.
            CollectControls(root, list, new HashSet<DependencyObject>());
            return list;
        }

        private static void CollectControls(DependencyObject node, List<IControl> list, HashSet<DependencyObject> seen)
        {
            foreach (object child in LogicalTreeHelper.GetChildren(node))
            {
                var d = child as DependencyObject;
                if (d == null || !seen.Add(d)) continue;
                if (d is IControl) list.Add((IControl)d);
                CollectControls(d, list, seen);
            }
        }

        /// <summary>Shows or hides the hosted native windows of every native control in the panel.</summary>
        public static void SetNativeControlVisibility(System.Windows.Controls.Panel panel, bool visible)
        {
            // A null panel does nothing.
            if (panel == null) return;
            foreach (var control in GetAllControls(panel))
                if (control is INativeControl)
                    ((INativeControl)control).SetNativeControlVisible(visible);
        }

        /// <summary>Writes the visual tree under the element to the trace, one indented line a node.</summary>
        public static void GetTree(DependencyObject element, int depth, bool logical = false)
        {
            // One line for each node, indented two spaces per level, with the node's type name and
            // its Name when it has one.
            System.Diagnostics.Trace.WriteLine(new string(' ', depth * 2) + element.GetType().Name + " " + (element as FrameworkElement)?.Name);
            if (logical)
            {
                // Logical mode skips children that are not DependencyObjects, such as plain
                // strings.
                foreach (object child in LogicalTreeHelper.GetChildren(element))
                    if (child is DependencyObject)
                        GetTree((DependencyObject)child, depth + 1, true);
            }
            else
            {
                for (int i = 0; i < VisualTreeHelper.GetChildrenCount(element); i++)
                    GetTree(VisualTreeHelper.GetChild(element, i), depth + 1);
            }
        }

        #endregion

        #region Messages and assemblies

        public static void Error(string message)
        {
            // Shows a modal box, so the call blocks until the user closes it.
            MessageBox.Show(message, "Error", MessageBoxButton.OK, MessageBoxImage.Error);
        }

        public static void Alert(string message, string caption)
        {
            MessageBox.Show(message, caption, MessageBoxButton.OK, MessageBoxImage.Warning);
        }

        /// <summary>The assembly of the name: one already loaded, else loaded by name or from its file.</summary>
        public static Assembly GetAssembly(Assembly current, string name)
        {
            // Lookup order: the given assembly, then an assembly already loaded with that simple
            // name (first found), then a load by name, then "<name>.dll" in the base directory.
            if (current != null && current.GetName().Name == name)
                return current;
            var loaded = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => a.GetName().Name == name);
            if (loaded != null)
                return loaded;
            try
            {
                return Assembly.Load(name);
            }
            catch (IOException)
            {
                string file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name + ".dll");
                return File.Exists(file) ? Assembly.LoadFrom(file) : null;
            }
        }

        #endregion
    }

    /// <summary>Ancestor tests over the visual and logical trees.</summary>
    public static class TreeExtensions
    {
        public static bool HasAncestorOfType(this DependencyObject element, Type type)
        {
            // The element itself is not tested, only its ancestors.
            return element.GetAncestorOfType(type) != null;
        }

        public static DependencyObject GetAncestorOfType(this DependencyObject element, Type type)
        {
            DependencyObject parent = element;
            while (parent != null)
            {
                // The logical parent is used where the visual tree ends, as for popup content,
                // which lets the search continue.
                parent = parent is Visual ? (VisualTreeHelper.GetParent(parent) ?? LogicalTreeHelper.GetParent(parent))
                    : LogicalTreeHelper.GetParent(parent);
                // IsInstanceOfType also matches types derived from the one given.
                if (parent != null && type.IsInstanceOfType(parent))
                    return parent;
            }
            return null;
        }
    }
}
