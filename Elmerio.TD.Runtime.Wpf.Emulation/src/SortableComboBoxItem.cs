/*
 * Wraps combo box content in an item ordered by its Content, which lets ComboBox.Sorted sort the
 * list with Array.Sort. In Simple style an item sets IsHighlighted when it is selected and clears
 * it when it is unselected.
 */
using System;
using System.Windows.Controls;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>
    /// A combobox item which is sortable.
    /// </summary>
    public class SortableComboBoxItem: ComboBoxItem, IComparable
    {
        private bool isSimple;
        
        public SortableComboBoxItem(bool isSimple)
        {
            this.isSimple = isSimple;
            Application.InitializeStyle(this);
        }

        public virtual int CompareTo(Object obj)
        {
            SortableComboBoxItem other = obj as SortableComboBoxItem;
            IComparable first = this.Content as IComparable;
            IComparable second = other.Content as IComparable;
            // Uses the CompareTo of this item's content, so items holding strings sort as strings.
            return first.CompareTo(second);
        }

        protected override void OnUnselected(System.Windows.RoutedEventArgs e)
        {
            base.OnUnselected(e);
            if (this.isSimple)
                this.IsHighlighted = false;
        }

        protected override void OnSelected(System.Windows.RoutedEventArgs e)
        {
            base.OnSelected(e);
            if (this.isSimple)
                this.IsHighlighted = true;
        }
    }
}
