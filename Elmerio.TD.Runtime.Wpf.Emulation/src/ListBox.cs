/*
 * Wraps the WPF list box so the runtime can drive it like a WinForms list box. Text, selection and
 * scrolling are worked out from the items and the templated ScrollViewer. Most IControl members
 * pass straight to the shared Utils helpers. Sorting relies on AddItem wrapping every plain value
 * in a SortableListBoxItem before it is added. The On... members are empty virtual hooks that
 * subclasses override to react to input.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using Key = System.Windows.Input.Key;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>A list box driven like a WinForms one.</summary>
    public class ListBox : System.Windows.Controls.ListBox, IControl
    {
        /// <summary>Called by the form when the mouse moves over the list.</summary>
        public virtual void OnMouseMove(MouseEventArgs e) { }

        /// <summary>Called by the form when a click or the space bar changes the selection.</summary>
        public virtual void OnSelectedIndexChanged(EventArgs e) { }

        /// <summary>The text of the selected item.</summary>
        public virtual string Text
        {
            // A ContentControl item gives the text of its Content. With nothing selected,
            // Convert.ToString of a null object returns an empty string, not null.
            get
            {
                object item = SelectedItem;
                return item is ContentControl ? Convert.ToString(((ContentControl)item).Content) : Convert.ToString(item);
            }
            set
            {
                // Picks the first item whose text equals the value, using case-sensitive ordinal
                // comparison. For items "a", "B", "b", setting "b" selects the third. With no
                // match the current selection stays as it is.
                foreach (object item in Items)
                {
                    object content = item is ContentControl ? ((ContentControl)item).Content : item;
                    if (Convert.ToString(content) == value)
                    {
                        SelectedItem = item;
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Plain values are wrapped in a SortableListBoxItem so Sorted can compare them.
        /// </summary>
        protected virtual void AddItem(object val)
        {
            // An item that is already wrapped is added as it is, so it is never wrapped twice.
            if (val is SortableListBoxItem)
            {
                Items.Add(val);
                return;
            }
            SortableListBoxItem item = new SortableListBoxItem();
            item.Content = val;
            Items.Add(item);
        }

        public void SetSelected(int index, bool value)
        {
            // An index outside the items throws from the collection. In single mode, true replaces
            // the selection and false clears it only when this item is the selected one. In
            // multiple mode, the Contains check keeps an item from being added twice.
            object item = Items[index];
            if (SelectionMode == System.Windows.Controls.SelectionMode.Single)
                SelectedItem = value ? item : (SelectedItem == item ? null : SelectedItem);
            else if (value && !SelectedItems.Contains(item))
                SelectedItems.Add(item);
            else if (!value)
                SelectedItems.Remove(item);
        }

        public void ClearSelected()
        {
            UnselectAll();
        }

        /// <summary>Sorts the items by their text while set.</summary>
        public bool Sorted
        {
            // The list counts as sorted whenever any sort description is present.
            get { return Items.SortDescriptions.Count > 0; }
            set
            {
                // Clearing first means setting true twice leaves one description, not two.
                Items.SortDescriptions.Clear();
                if (value)
                    Items.SortDescriptions.Add(new SortDescription("", ListSortDirection.Ascending));
            }
        }

        public bool UseTabStops { get; set; }

        /// <summary>Whether the program draws the items; the items then keep their own heights.</summary>
        public System.Windows.Forms.DrawMode DrawMode { get; set; }

        private ControlStyles styles = ControlStyles.Selectable | ControlStyles.StandardDoubleClick;

        /// <summary>Turns a WinForms control style on or off: Selectable lets the list take the focus.</summary>
        public void SetStyle(ControlStyles flag, bool value)
        {
            // Focusable is recomputed after every change, so only the Selectable bit decides
            // focus. Clearing StandardDoubleClick leaves Focusable unchanged, while
            // SetStyle(Selectable, false) makes the list unfocusable.
            styles = value ? styles | flag : styles & ~flag;
            Focusable = (styles & ControlStyles.Selectable) != 0;
        }

        public void Refresh()
        {
            Items.Refresh();
        }

        /// <summary>The indices of the selected items, in the order they were selected.</summary>
        public List<int> SelectedIndices
        {
            get
            {
                var indices = new List<int>();
                // IndexOf returns the first equal item, so two equal values both report the lower
                // index.
                foreach (object item in SelectedItems)
                    indices.Add(Items.IndexOf(item));
                return indices;
            }
        }

        /// <summary>The index of the first item shown; setting it scrolls that item into view.</summary>
        public int TopIndex
        {
            get
            {
                // Before the template has made a ScrollViewer, this returns 0. Otherwise the
                // offset is truncated, so an offset of 2.7 gives 2.
                var viewer = Utils.FindVisualChild<ScrollViewer>(this);
                return viewer == null ? 0 : (int)viewer.VerticalOffset;
            }
            set
            {
                // An index outside 0 to Count-1 is ignored without error. ScrollIntoView scrolls
                // only as far as needed, so the item need not end up at the top.
                if (value >= 0 && value < Items.Count)
                    ScrollIntoView(Items[value]);
            }
        }

        public bool VerticalScrollbar
        {
            // Both Auto and Visible read back as true. Setting true always chooses Auto, so the
            // bar shows only when the content overflows.
            get { return ScrollViewer.GetVerticalScrollBarVisibility(this) != ScrollBarVisibility.Disabled; }
            set { ScrollViewer.SetVerticalScrollBarVisibility(this, value ? ScrollBarVisibility.Auto : ScrollBarVisibility.Disabled); }
        }

        public bool HorizontalScrollbar
        {
            get { return ScrollViewer.GetHorizontalScrollBarVisibility(this) != ScrollBarVisibility.Disabled; }
            set { ScrollViewer.SetHorizontalScrollBarVisibility(this, value ? ScrollBarVisibility.Auto : ScrollBarVisibility.Disabled); }
        }

        public bool FontUnderline { get; set; }
        public bool FontStrikethrough { get; set; }

        /// <summary>There is no native window, so the handle is zero.</summary>
        public IntPtr Handle { get { return IntPtr.Zero; } }

        public void Show() { Visible = true; }
        public void Hide() { Visible = false; }
        public void BringToFront() { Utils.BringToFront(this); }

        public void Invalidate()
        {
            InvalidateVisual();
        }

        public void Update()
        {
            Utils.FlushEvents();
        }

        #region IControl
        private ControlList controls;
        /// <summary>
        /// The control list is created on first access and then reused.
        /// </summary>
        public ControlList Controls { get { return controls ?? (controls = new ControlList(this)); } }
        public double Left { get { return Utils.GetLeft(this); } set { Utils.SetLeft(this, value); } }
        public double Top { get { return Utils.GetTop(this); } set { Utils.SetTop(this, value); } }
        public System.Drawing.Color BackColor { get { return Utils.GetBackColor(this); } set { Utils.SetBackColor(this, value); } }
        public System.Drawing.Color ForeColor { get { return Utils.GetForeColor(this); } set { Utils.SetForeColor(this, value); } }
        public System.Drawing.Font Font { get { return Utils.GetFont(this); } set { Utils.SetFont(this, value); } }
        public bool Enabled { get { return Utils.GetEnabled(this); } set { Utils.SetEnabled(this, value); } }
        public bool Visible { get { return Utils.GetVisible(this); } set { Utils.SetVisible(this, value); } }
        /// <summary>
        /// A stored flag only; it is not kept in step with WPF keyboard focus.
        /// </summary>
        public bool Focused { get; set; }
        public bool TabStop { get { return Utils.GetTabStop(this); } set { Utils.SetTabStop(this, value); } }
        public string StatusText { get; set; }
        public string InternalName { get; set; }
        public bool IsDisposed { get; set; }
        public IControl ParentControl { get { return Utils.GetParentControl(this); } set { Utils.SetParentControl(this, value); } }
        /// <summary>
        /// Looks up the form each time, so it follows the list if it is moved to another form.
        /// </summary>
        public Form ParentForm { get { return FindForm(); } }
        public Form FindForm() { return Form.FindForm(this); }
        /// <summary>
        /// Starts a WPF drag from this list and blocks until the drop ends.
        /// </summary>
        public void DoDragDrop(object value, DragDropEffects effects) { DragDrop.DoDragDrop(this, value, effects); }
        /// <summary>
        /// These hooks do nothing here; subclasses override them to react to the input the form
        /// passes on.
        /// </summary>
        public virtual void OnClick(EventArgs e) { }
        public virtual void OnDoubleClick(EventArgs e) { }
        public virtual void OnDragDrop(DragEventArgs e) { }
        public virtual void OnDragEnter(DragEventArgs e) { }
        public virtual void OnDragLeave(DragEventArgs e) { }
        public virtual void OnDragStart(DragEventArgs e) { }
        public virtual void OnDragOver(DragEventArgs e) { }
        public virtual void OnGiveFeedback(GiveFeedbackEventArgs e) { }
        public virtual void OnQueryContinueDrag(QueryContinueDragEventArgs e) { }
        public virtual void OnGotFocus(EventArgs e) { }
        public virtual void OnLostFocus(EventArgs e) { }
        public virtual void OnEnter(EventArgs e) { }
        public virtual void OnLeave(EventArgs e) { }
        public virtual void OnKeyDown(KeyEventArgs e) { }
        public virtual void OnKeyPress(KeyEventArgs e) { }
        public virtual void OnKeyUp(KeyEventArgs e) { }
        public virtual void OnMouseDown(MouseEventArgs e) { }
        public virtual void OnMouseEnter(EventArgs e) { }
        public virtual void OnMouseUp(MouseEventArgs e) { }
        public virtual void OnValidating(System.ComponentModel.CancelEventArgs e) { }
        #endregion
    }
}
