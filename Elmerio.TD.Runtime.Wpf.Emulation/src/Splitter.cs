/*
 * A Grid of three cells holds the first pane, the drag bar and the second pane, arranged as
 * columns or rows according to Vertical. The public Children collection hides Grid.Children: the
 * three parts live in base.Children. After every collection change, Arrange redistributes the
 * forms in Children, putting the first in the first pane and all others in the second. Layout only
 * rebuilds the grid cells and never touches the panes' contents.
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
    /// <summary>
    /// Two panes split by a bar the user drags, each holding forms: Children lists the forms, the
    /// first in the first pane, the rest in the second.
    /// </summary>
    public class Splitter : Grid, IControl
    {
        /// <summary>
        /// SplitterPanel is a Canvas, so forms in the same pane are not stacked or wrapped; each
        /// sits where its canvas position puts it.
        /// </summary>
        private readonly SplitterPanel first = new SplitterPanel();
        private readonly SplitterPanel second = new SplitterPanel();
        /// <summary>
        /// PreviousAndNext makes a drag resize the cells on both sides of the bar, trading size
        /// between the two panes.
        /// </summary>
        private readonly GridSplitter bar = new GridSplitter { ResizeBehavior = GridResizeBehavior.PreviousAndNext };
        private bool vertical;

        public Splitter()
        {
            // Children is assigned before the handler is attached, so the empty collection never
            // triggers Arrange. The three parts then go into base.Children, which the new Children
            // property hides.
            Children = new ObservableCollection<IControl>();
            Children.CollectionChanged += (s, e) => Arrange();
            base.Children.Add(first);
            base.Children.Add(bar);
            base.Children.Add(second);
            Layout();
        }

        /// <summary>The forms in the panes.</summary>
        public new ObservableCollection<IControl> Children { get; private set; }

        /// <summary>Panes side by side when set, one above the other otherwise.</summary>
        public bool Vertical
        {
            get { return vertical; }
            // Re-runs Layout at once; the panes keep their forms because only the cells change.
            set { vertical = value; Layout(); }
        }

        private void Layout()
        {
            // Both definition sets are cleared so that switching orientation leaves no stale rows
            // or columns.
            RowDefinitions.Clear();
            ColumnDefinitions.Clear();
            for (int i = 0; i < 3; i++)
            {
                // The middle Auto cell sizes to the 5-pixel bar, and the two star cells share what
                // is left equally, so each pane starts at half.
                if (vertical) ColumnDefinitions.Add(new ColumnDefinition { Width = i == 1 ? GridLength.Auto : new GridLength(1, GridUnitType.Star) });
                else RowDefinitions.Add(new RowDefinition { Height = i == 1 ? GridLength.Auto : new GridLength(1, GridUnitType.Star) });
            }
            int n = 0;
            foreach (UIElement part in new UIElement[] { first, bar, second })
            {
                SetRow(part, vertical ? 0 : n);
                SetColumn(part, vertical ? n : 0);
                n++;
            }
            // The bar's thickness is fixed along the split direction and stretched across the
            // other. With both alignments set to Stretch, GridSplitter picks its resize direction
            // by comparing its width and height, so the 5-pixel side decides between columns and
            // rows.
            bar.Width = vertical ? 5 : double.NaN;
            bar.Height = vertical ? double.NaN : 5;
            bar.HorizontalAlignment = HorizontalAlignment.Stretch;
            bar.VerticalAlignment = VerticalAlignment.Stretch;
        }

        private void Arrange()
        {
            // The panes are emptied first because an element can belong to only one panel, so
            // re-adding a form that is still in a pane would fail.
            first.Children.Clear();
            second.Children.Clear();
            for (int i = 0; i < Children.Count; i++)
            {
                // Entries that are not UIElements stay in Children but are shown nowhere. For
                // example, [A, B, C] puts A in the first pane and B and C in the second; removing
                // A moves B to the first.
                var element = Children[i] as UIElement;
                if (element != null)
                    (i == 0 ? first : second).Children.Add(element);
            }
        }

        #region IControl
        public double Left { get { return Utils.GetLeft(this); } set { Utils.SetLeft(this, value); } }
        public double Top { get { return Utils.GetTop(this); } set { Utils.SetTop(this, value); } }
        public System.Drawing.Color BackColor { get { return Utils.GetBackColor(this); } set { Utils.SetBackColor(this, value); } }
        public System.Drawing.Color ForeColor { get { return Utils.GetForeColor(this); } set { Utils.SetForeColor(this, value); } }
        public System.Drawing.Font Font { get { return Utils.GetFont(this); } set { Utils.SetFont(this, value); } }
        public bool Enabled { get { return Utils.GetEnabled(this); } set { Utils.SetEnabled(this, value); } }
        public bool Visible { get { return Utils.GetVisible(this); } set { Utils.SetVisible(this, value); } }
        public bool Focused { get; set; }
        public bool TabStop { get { return Utils.GetTabStop(this); } set { Utils.SetTabStop(this, value); } }
        public int TabIndex { get { return System.Windows.Input.KeyboardNavigation.GetTabIndex(this); } set { System.Windows.Input.KeyboardNavigation.SetTabIndex(this, value); } }
        public virtual string Text { get { return Utils.GetText(this); } set { Utils.SetText(this, value); } }
        public string StatusText { get; set; }
        public string InternalName { get; set; }
        public bool IsDisposed { get; set; }
        public IControl ParentControl { get { return Utils.GetParentControl(this); } set { Utils.SetParentControl(this, value); } }
        public Form ParentForm { get { return FindForm(); } }
        public Form FindForm() { return Form.FindForm(this); }
        public void DoDragDrop(object value, DragDropEffects effects) { DragDrop.DoDragDrop(this, value, effects); }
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
        /// <summary>The forms in the panes, as they stand.</summary>
        public ControlList Controls { get { return new ControlList(this); } }
    }

    /// <summary>A pane of a splitter.</summary>
    public class SplitterPanel : Canvas { }
}
