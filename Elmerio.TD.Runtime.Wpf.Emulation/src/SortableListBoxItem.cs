using System;
using System.Windows.Controls;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>
    /// A list box item which is sortable: the ListBox counterpart of SortableComboBoxItem.
    /// </summary>
    public class SortableListBoxItem : ListBoxItem, IComparable
    {
        public SortableListBoxItem()
        {
            Application.InitializeStyle(this);
        }

        /// <summary>
        /// Compares by item content; both contents must implement IComparable and obj must be a
        /// SortableListBoxItem.
        /// </summary>
        public virtual int CompareTo(Object obj)
        {
            SortableListBoxItem other = obj as SortableListBoxItem;
            IComparable first = this.Content as IComparable;
            IComparable second = other.Content as IComparable;
            return first.CompareTo(second);
        }
    }
}
