/*
 * Holds a list column's text, alignment and width, with an internal link to its WPF
 * GridViewColumn.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
  public class ColumnHeader
  {
    public ColumnHeader()
    {
    }

    public String Text { get; set; }
    public HorizontalAlignment TextAlign { get; set; }
    public int Width { get; set; }
    internal GridViewColumn GridViewColumn { get; set; }
  }
}
