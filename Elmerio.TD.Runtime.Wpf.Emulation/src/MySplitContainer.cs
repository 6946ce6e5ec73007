/*
 * A docking SplitContainer whose measure pass runs the base measure and passes any exception on
 * unchanged.
 */
using System.Windows;
using ActiproSoftware.Windows.Controls.Docking;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
  internal class MySplitContainer : SplitContainer
  {
    protected override Size MeasureOverride(Size availableSize)
    {
      try
      {
        return base.MeasureOverride(availableSize);
      }
      catch
      {
        throw;
      }
    }
  }
}
