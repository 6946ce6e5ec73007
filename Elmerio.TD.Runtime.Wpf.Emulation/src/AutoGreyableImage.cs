/*
 * Shows a bitmap in full colour while the element is enabled and swaps to a cached grayscale copy
 * while it is disabled. The grayscale copy uses the original bitmap as an opacity mask, because
 * the Gray32Float format has no alpha channel and the transparent areas would otherwise turn
 * solid.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public class AutoGreyableImage : Image
    {
        /// <summary>
        /// The colour bitmap from the constructor. Both the grayscale copy and the mask are built
        /// from it.
        /// </summary>
        private BitmapImage image;
        private ImageSource grayoutImage;
        private Brush mask;

        public AutoGreyableImage(System.Drawing.Image image)
        {
            this.image = Utils.GetImageSource(image) as BitmapImage;
            Source = this.image;
            OpacityMask = null;
        }

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);

            if (e.Property == UIElement.IsEnabledProperty)
            {
                if ((bool)e.NewValue)
                {
                    this.Source = image;
                    OpacityMask = null;
                }
                else
                {
                    // The grayscale copy and the mask are built on the first disable and reused on
                    // every later one.
                    if (grayoutImage == null)
                    {
                        grayoutImage = new FormatConvertedBitmap(this.image, PixelFormats.Gray32Float, null, 0);
                        mask = new ImageBrush(this.image);
                    }
                    this.Source = grayoutImage;
                    OpacityMask = mask;
                }
            }
        }
    }
}
