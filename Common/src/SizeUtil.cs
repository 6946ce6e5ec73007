using System;
using System.Drawing;

namespace Elmerio.TD.Common
{
    /// <summary>
    /// Converts between SAL form units and pixels for a font. A form unit is six text heights
    /// (rounded up to even) tall and ten average character widths wide, the ratio the compiler
    /// lays the forms out with.
    /// </summary>
    public static class SizeUtil
    {
        private const string AVG_SIZE_STR = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ";

        /// <summary>The pixels of the form units, floored.</summary>
        public static long GetPixelCoord(decimal formUnits, Font font, bool vertical)
        {
            return Convert.ToInt64(Decimal.Floor(formUnits * PixelsPerUnit(font, vertical)));
        }

        /// <summary>The form units of the pixels.</summary>
        public static decimal GetInchCoord(int pixels, Font font, bool vertical)
        {
            return (decimal)pixels / PixelsPerUnit(font, vertical);
        }

        private static int PixelsPerUnit(Font font, bool vertical)
        {
            if (vertical)
            {
                int height = (int)Math.Ceiling(font.GetHeight(96f));
                return ((height + 1) / 2) * 2 * 6;
            }
            using (var bitmap = new Bitmap(1, 1))
            using (var graphics = Graphics.FromImage(bitmap))
            {
                graphics.PageUnit = GraphicsUnit.Pixel;
                // Integer division, as the compiler measures: an extent of 370 gives a width of 7.
                int width = (int)graphics.MeasureString(AVG_SIZE_STR, font, PointF.Empty, StringFormat.GenericTypographic).Width;
                return width / AVG_SIZE_STR.Length * 10;
            }
        }
    }
}
