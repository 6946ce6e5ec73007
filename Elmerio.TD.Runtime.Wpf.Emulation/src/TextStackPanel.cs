/*
 * Lays out visible children left to right in a single row at their desired sizes, then places the
 * whole row inside the panel according to the panel's own HorizontalAlignment and
 * VerticalAlignment. Measure sums the widths and takes the tallest height; Arrange recomputes
 * those totals to find the row's starting offset. Collapsed children are skipped in both passes,
 * while Hidden children still take space.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    class TextStackPanel : StackPanel
    {
        protected override Size MeasureOverride(Size constraint)
        {
            double cx = 0;
            double height = 0;

            foreach (UIElement child in this.Children)
            {
                if (child.Visibility != Visibility.Collapsed)
                {
                    // Each child is offered only the width left after the children before it.
                    child.Measure(new Size(constraint.Width - cx, constraint.Height));

                    cx += child.DesiredSize.Width;
                    height = Math.Max(height, child.DesiredSize.Height);
                }
            }
            return new Size(cx, height);
        }

        /// <summary>
        /// Example: arrangeSize width 300 with visible children 80 and 40 wide gives visibleWidth
        /// 120. Center then puts the row at left = (300 - 120) / 2 = 90, so the children start at
        /// 90 and 170.
        /// </summary>
        protected override Size ArrangeOverride(Size arrangeSize)
        {
            double visibleWidth = 0;
            double maxHeight = 0;

            foreach (UIElement child in this.Children)
            {
                // Ignore invisible 
                if (child.Visibility != Visibility.Collapsed)
                {
                    visibleWidth += child.DesiredSize.Width;
                    maxHeight = Math.Max(maxHeight, child.DesiredSize.Height);
                }
            }

            double top, left;

            switch (HorizontalAlignment)
            {
                case HorizontalAlignment.Center:
                    left = Math.Max(0, (arrangeSize.Width - visibleWidth) / 2);
                    break;

                case HorizontalAlignment.Left:
                    left = 0;
                    break;

                case HorizontalAlignment.Right:
                    left = Math.Max(0, arrangeSize.Width - visibleWidth);
                    break;

                // Stretch and any other value start the row at the left edge.
                default:
                    left = 0;
                    break;
            }

            switch (VerticalAlignment)
            {
                case VerticalAlignment.Bottom:
                    top = Math.Max(0, arrangeSize.Height - maxHeight);
                    break;

                case VerticalAlignment.Center:
                    top = Math.Max(0, (arrangeSize.Height - maxHeight) / 2);
                    break;

                // Top and Stretch both place the row at the top edge.
                default:
                    top = 0;
                    break;
            }

            // Now arrange the children manually
            foreach (UIElement child in this.Children)
            {
                if (child.Visibility != Visibility.Collapsed)
                {
                    // Every child gets its desired size rather than the full row height, so
                    // shorter children sit at the row's top.
                    child.Arrange(new Rect(left, top, child.DesiredSize.Width, child.DesiredSize.Height));
                    // The cursor advances by the desired width, margins included.
                    left += child.DesiredSize.Width;
                }
            }
            // The panel claims the whole arranged size even when the row is narrower.
            return arrangeSize;
        }
    }
}
