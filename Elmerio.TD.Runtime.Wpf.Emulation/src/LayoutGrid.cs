using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
  /// <summary>
  /// A Grid with one column, only stacking elements in rows
  /// </summary>
  public class LayoutGrid : Grid
  {
    /// <summary>
    /// Default constructor
    /// </summary>
    public LayoutGrid()
    {
      VerticalAlignment = VerticalAlignment.Stretch;
      HorizontalAlignment = HorizontalAlignment.Stretch;
      Margin = new Thickness(0);
    }

    /// <summary>
    /// The brush is accepted but never applied; the grid keeps its default background.
    /// </summary>
    internal LayoutGrid(Brush background) : this()
    {
    }

    /// <summary>
    /// Adds an element to this grid
    /// </summary>
    /// <param name="element">The element to add</param>
    /// <param name="isStar">Indicates whether this element is partitioned in the star (*) column or not</param>
    public void Add(FrameworkElement element, bool isStar)
    {
      var def = new RowDefinition();

      // A collapsed element gets a zero pixel row, so it takes no space until its row is changed.
      var height = element.Visibility == Visibility.Collapsed ? 0 : element.Height;

      if (isStar) element.VerticalAlignment = VerticalAlignment.Stretch;
      element.Margin = new Thickness(0);

      // Non-star rows use the element's Height, or size to content through Auto when it is unset (NaN).
      def.Height = isStar ? new GridLength(1, GridUnitType.Star)
        : double.IsNaN(height) ? new GridLength(0, GridUnitType.Auto) : new GridLength(height, GridUnitType.Pixel);
      if (element.Visibility == Visibility.Collapsed) def.MaxHeight = 0;

      Children.Add(element);
      // Row index is Count - 1 only because the definition is appended before SetRow.
      RowDefinitions.Add(def);
      SetRow(element, RowDefinitions.Count - 1);
    }

    /// <summary>
    /// Inserts an element to this grid at a specified index
    /// </summary>
    /// <param name="index">The zero based index</param>
    /// <param name="element">The element to insert</param>
    /// <param name="isStar">Indicates whether this element is partitioned in the star (*) column or not</param>
    public void Insert(int index, FrameworkElement element, bool isStar = true)
    {
      var def = new RowDefinition();

      if (isStar) element.VerticalAlignment = VerticalAlignment.Stretch;
      element.Margin = new Thickness(0);

      // Unlike Add, an inserted fixed row sizes to its content through Auto rather than a pixel
      // height.
      def.Height = isStar ? new GridLength(1, GridUnitType.Star) : new GridLength(0, GridUnitType.Auto);

      if (element.Visibility == Visibility.Collapsed) def.MaxHeight = 0;

      Children.Insert(index, element);
      RowDefinitions.Insert(index, def);
      SetRow(element, index);

      int row;
      // Every child already at or below the insertion row moves down by one, keeping child rows
      // aligned with their definitions.
      foreach (UIElement item in Children)
      {
        row = GetRow(item);
        if (row >= index && item != element) SetRow(item, row + 1);
      }
    }

    internal static void SetVisibility(FrameworkElement element, Visibility vis)
    {
      element.Visibility = vis;
    }

    /// <summary>
    /// Removes an element from this grid
    /// </summary>
    /// <param name="element">The element to remove</param>
    internal void Remove(FrameworkElement element)
    {
      // Assumes one element per row; removing the row definition shifts later rows up, and the
      // loop renumbers their children.
      var row = GetRow(element);

      Children.Remove(element);
      RowDefinitions.RemoveAt(row);

      int numRow;
      foreach (UIElement item in Children)
      {
        numRow = GetRow(item);
        if (numRow > row) SetRow(item, numRow - 1);
      }
    }

    /// <summary>
    /// Replaces an element from this grid by another
    /// </summary>
    /// <param name="newElement">The element to insert</param>
    /// <param name="oldElement">The element to remove</param>
    internal void Replace(FrameworkElement newElement, FrameworkElement oldElement)
    {
      // The new element takes over the old one's row, column, span and position among the
      // children; row definitions are left untouched.
      int row = GetRow(oldElement);
      int col = GetColumn(oldElement);
      int span = GetColumnSpan(oldElement);
      int index = Children.IndexOf(oldElement);

      newElement.Margin = new Thickness(0);

      SetRow(newElement, row);
      SetColumn(newElement, col);
      SetColumnSpan(newElement, span);

      Children.Remove(oldElement);
      Children.Insert(index, newElement);
    }

    internal void SetElementHeight(FrameworkElement element, double height)
    {
      element.Height = height;
    }

    /// <summary>
    /// Sets the height of elements in a given row
    /// </summary>
    /// <param name="rowNumber">The row index</param>
    /// <param name="height">The height</param>
    public void SetRowHeight(int rowNumber, double height)
    {
      // Ignore
    }

    /// <summary>
    /// Sets the visibility of a given element
    /// </summary>
    /// <param name="element">The element</param>
    /// <param name="visibility">Its new visibility state</param>
    public void SetElementVisibility(FrameworkElement element, Visibility visibility)
    {
      element.Visibility = visibility;
    }
  }
}
