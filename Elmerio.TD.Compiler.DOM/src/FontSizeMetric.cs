/*
 * Declares a list type for font size metrics and a pair of horizontal and vertical DPI values that
 * serves as a font size ratio.
 */
using System.Collections.Generic;
using System;

namespace Elmerio.TD.Compiler.DOM
{
    public class FontSizeMetricList : List<FontSizeMetric>
    {
    }
    public struct FontSizeRatio
    {
        public Int32 DpiX;
        public Int32 DpiY;
        public FontSizeRatio(Int32 newDpiX, Int32 newDpiY)
        {
            DpiX = newDpiX;
            DpiY = newDpiY;
        }
        /// <summary>
        /// True only when both values are positive, so a ratio with a zero or negative value counts
        /// as unset.
        /// </summary>
        public bool IsDefined
        {
            get
            {
                return ((DpiX > 0) && (DpiY > 0));
            }
        }
    }
}
