/*
 * Tracks one selected OptionButton per group, unchecking the previous selection when another is
 * assigned.
 */
using System.Windows.Controls;

namespace Elmerio.TD.Runtime.Wpf.Emulation
  {
  // System option button selection group

  public class OptionButtonGroup
    {
    private OptionButton selection;

    internal OptionButton Selection
      {
      get { return selection; }
      set
        {
        // Assigning null also unchecks the current button, while reassigning the same button
        // changes nothing.
        if (selection != null && selection != value)
          selection.IsChecked = false;
        selection = value;
        }
      }
    }
  }
