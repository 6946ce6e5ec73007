/*
 * A ScrollViewer whose bar visibility comes from three flags and which adjusts its content's
 * minimum size on resize. Each flag setter recomputes visibility through SetScrollBars.
 * ContentHeight and ContentWidth must be set to the content's natural size, since
 * OnRenderSizeChanged compares the resized viewport against them.
 */
using System.Windows;
using System.Windows.Controls;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
  internal class MyScroller : ScrollViewer
  {
    private bool autoScroll;
    private bool verticalScroll;
    private bool horizontalScroll;

    private const double SCROLLBAR_HEIGHT = 16;

    internal MyScroller(bool autoScroll, bool verticalScroll, bool horizontalScroll)
    {
      // Each setter calls SetScrollBars, so the bars are recomputed three times and end in the
      // state set by the last call.
      AutoScroll = autoScroll;
      VerticalScroll = verticalScroll;
      HorizontalScroll = horizontalScroll;
      VerticalAlignment = VerticalAlignment.Stretch;
      HorizontalAlignment = HorizontalAlignment.Stretch;
    }

    protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
    {
      if (sizeInfo.HeightChanged)
      {
        // Content must be a FrameworkElement, or the cast gives null and the MinHeight access
        // throws.
        var content = Content as FrameworkElement;
        var change = sizeInfo.NewSize.Height - sizeInfo.PreviousSize.Height;
        // ViewportHeight plus the height change is taken as the new viewport. Example: viewport
        // 200 grows by 20 to 220, which is below ContentHeight 300. If MinHeight is still 300, it
        // becomes 332. The equality check keeps the extra from being added again on the next
        // resize.
        if (ViewportHeight + change < ContentHeight)
        {
          if (content.MinHeight == ContentHeight)
          {
            // Make room for scrollbar
            content.MinHeight = ContentHeight + 32;
          }
        }
        else
        {
          // Once the viewport fits the content, a raised minimum drops back to ContentHeight.
          if (content.MinHeight > ContentHeight) content.MinHeight = ContentHeight;
        }
      }
      if (sizeInfo.WidthChanged)
      {
        var content = Content as FrameworkElement;
        var change = sizeInfo.NewSize.Width - sizeInfo.PreviousSize.Width;
        // The width branch works the same way but adds 10 instead of 32.
        if (ViewportWidth + change < ContentWidth)
        {
          if (content.MinWidth == ContentWidth)
          {
            // Make room for scrollbar
            content.MinWidth = ContentWidth + 10;
          }
        }
        else
        {
          if (content.MinWidth > ContentWidth) content.MinWidth = ContentWidth;
        }
      }
      base.OnRenderSizeChanged(sizeInfo);
    }

    private void SetScrollBars()
    {
      // An explicit flag wins over autoScroll. Example: verticalScroll false and autoScroll true
      // gives Auto, and both false gives Hidden.
      if (verticalScroll) VerticalScrollBarVisibility = ScrollBarVisibility.Visible;
      else if (autoScroll) VerticalScrollBarVisibility = ScrollBarVisibility.Auto;
      else VerticalScrollBarVisibility = ScrollBarVisibility.Hidden;

      if (horizontalScroll) HorizontalScrollBarVisibility = ScrollBarVisibility.Visible;
      else if (autoScroll) HorizontalScrollBarVisibility = ScrollBarVisibility.Auto;
      else HorizontalScrollBarVisibility = ScrollBarVisibility.Hidden;
    }

    internal bool AutoScroll
    {
      get
      {
        return autoScroll;
      }
      set
      {
        autoScroll = value;
        SetScrollBars();
      }
    }

    internal bool VerticalScroll
    {
      get
      {
        return verticalScroll;
      }
      set
      {
        verticalScroll = value;
        SetScrollBars();
      }
    }

    internal bool HorizontalScroll
    {
      get
      {
        return horizontalScroll;
      }
      set
      {
        horizontalScroll = value;
        SetScrollBars();
      }
    }

    internal double ContentHeight { get; set; }

    internal double ContentWidth { get; set; }
  }
}
