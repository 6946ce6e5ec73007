/*
 * Wraps WPF tab controls so they can be driven through a WinForms-like surface: a page list, a
 * selected page, a page count and a selection hook. TabControl maps these onto its Items and
 * selection, and its Text is the selected page's text. TabPage records the last IControl inside it
 * that got keyboard focus, so DoFocus can return there, or else to its focusable control with the
 * lowest tab index. ChildFormLoaded clears that record, and Loaded copies the font of the owning
 * tab control. ScrollingTabPanel lays the tab headers out in a horizontal row.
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
    /// <summary>A tab control driven like a WinForms one: pages, the selected page and the change hook.</summary>
    public class TabControl : System.Windows.Controls.TabControl, IControl
    {
        /// <summary>Fill the parent instead of keeping its own size.</summary>
        public bool TileToParent { get; set; }

        /// <summary>
        /// This is the Items collection itself, so adding or removing here changes the control's
        /// pages directly.
        /// </summary>
        public ItemCollection TabPages { get { return Items; } }

        public int TabCount { get { return Items.Count; } }

        public TabPage SelectedTab
        {
            // Returns null when nothing is selected or when the selected item is not a TabPage.
            get { return SelectedItem as TabPage; }
            set { SelectedItem = value; }
        }

        /// <summary>Selects the first page when none is.</summary>
        public void Initialize()
        {
            // A SelectedIndex of -1 means no selection. An empty control stays unselected.
            if (SelectedIndex < 0 && Items.Count > 0)
                SelectedIndex = 0;
        }

        /// <summary>The page after the selected one, the first after the last.</summary>
        public TabPage NextPage()
        {
            if (Items.Count == 0) return null;
            // Wraps around. For example, with 3 pages and the third selected, (2 + 1) % 3 = 0
            // gives the first page. With no selection, (-1 + 1) % 3 = 0 also gives the first page.
            // The result is null if the item there is not a TabPage.
            return Items[(SelectedIndex + 1) % Items.Count] as TabPage;
        }

        /// <summary>Called by the form when the user has picked another page.</summary>
        public virtual void OnSelectedIndexChanged(EventArgs e) { }

        #region IControl
        private ControlList controls;
        public ControlList Controls { get { return controls ?? (controls = new ControlList(this)); } }
        public double Left { get { return Utils.GetLeft(this); } set { Utils.SetLeft(this, value); } }
        public double Top { get { return Utils.GetTop(this); } set { Utils.SetTop(this, value); } }
        public System.Drawing.Color BackColor { get { return Utils.GetBackColor(this); } set { Utils.SetBackColor(this, value); } }
        public System.Drawing.Color ForeColor { get { return Utils.GetForeColor(this); } set { Utils.SetForeColor(this, value); } }
        public System.Drawing.Font Font { get { return Utils.GetFont(this); } set { Utils.SetFont(this, value); } }
        public bool Enabled { get { return Utils.GetEnabled(this); } set { Utils.SetEnabled(this, value); } }
        public bool Visible { get { return Utils.GetVisible(this); } set { Utils.SetVisible(this, value); } }
        public bool Focused { get; set; }
        public bool TabStop { get { return Utils.GetTabStop(this); } set { Utils.SetTabStop(this, value); } }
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
        /// <summary>
        /// Reads the selected page's text, or null when there is none. Assigned values are ignored.
        /// </summary>
        public virtual string Text { get { return SelectedTab == null ? null : SelectedTab.Text; } set { } }
    }

    /// <summary>A page of a tab control; it remembers which of its controls had the focus.</summary>
    public class TabPage : TabItem, IControl, ILoaded
    {
        /// <summary>
        /// The last control on this page that received keyboard focus. It is null until one does,
        /// and again after ChildFormLoaded.
        /// </summary>
        private IControl focusControl;

        public TabPage()
        {
            // The handler is registered with handledEventsToo set to true, so focus changes are
            // still recorded when a child has marked the event handled.
            AddHandler(Keyboard.GotKeyboardFocusEvent, new KeyboardFocusChangedEventHandler((s, e) =>
            {
                var control = Form.GetAncestorOfType(e.NewFocus, typeof(IControl)) as IControl;
                // Focus that lands on the page itself is not recorded, so the previously
                // remembered control is kept.
                if (control != null && control != this)
                    focusControl = control;
            }), true);
        }

        public virtual string Text
        {
            get { return Header as string; }
            set { Header = value; }
        }

        /// <summary>The elements on the page: the children of the panel that is its content.</summary>
        public UIElementCollection Children
        {
            // Null when the page's content is not a Panel.
            get { var panel = Content as System.Windows.Controls.Panel; return panel == null ? null : panel.Children; }
        }

        /// <summary>The focusable control of the page with the lowest tab index.</summary>
        public IControl FirstControl
        {
            get
            {
                IControl first = null;
                foreach (IControl control in Utils.GetAllControls(this))
                {
                    var element = control as UIElement;
                    // Only controls that are UIElements, focusable, enabled and showing according
                    // to Utils.IsShowing are candidates.
                    if (element == null || !element.Focusable || !element.IsEnabled || !Utils.IsShowing(element)) continue;
                    // The strict < keeps the earliest control in enumeration order on ties. For
                    // example, with tab indices 3, 1, 1, the first control with index 1 wins. The
                    // result is null when no control qualifies.
                    if (first == null || control.TabIndex < first.TabIndex)
                        first = control;
                }
                return first;
            }
        }

        /// <summary>The control that last had the focus on the page, else its first control.</summary>
        public IControl FocusControl
        {
            // May still be null when nothing was remembered and no control qualifies.
            get { return focusControl ?? FirstControl; }
        }

        /// <summary>Focuses the page's focus control, or the page.</summary>
        public void DoFocus()
        {
            // If the remembered control is not a UIElement, or there is none, the page itself
            // takes the focus.
            var target = FocusControl as UIElement;
            if (target != null) target.Focus();
            else Focus();
        }

        /// <summary>Told by a form placed on the page once it has loaded: its controls can now take the focus.</summary>
        public void ChildFormLoaded()
        {
            // Clearing the record makes the next FocusControl fall back to FirstControl, which can
            // now find the child form's controls.
            focusControl = null;
        }

        /// <summary>The form has loaded: the page takes the font of its tab control.</summary>
        public new void Loaded()
        {
            // Null when the page is not the item container of an ItemsControl. In that case the
            // font is left as it is.
            var owner = ItemsControl.ItemsControlFromItemContainer(this);
            if (owner != null)
            {
                // Only the family and the size are copied, not weight or style.
                FontFamily = owner.FontFamily;
                FontSize = owner.FontSize;
            }
        }

        public void BringToFront()
        {
            // Selecting the page in its owning tab control is what brings it to the front. A page
            // outside a tab control is left as it is.
            var owner = ItemsControl.ItemsControlFromItemContainer(this) as System.Windows.Controls.TabControl;
            if (owner != null) owner.SelectedItem = this;
        }

        #region IControl
        private ControlList controls;
        /// <summary>
        /// Created on first access, then reused.
        /// </summary>
        public ControlList Controls { get { return controls ?? (controls = new ControlList(this)); } }
        public double Left { get { return Utils.GetLeft(this); } set { Utils.SetLeft(this, value); } }
        public double Top { get { return Utils.GetTop(this); } set { Utils.SetTop(this, value); } }
        public System.Drawing.Color BackColor { get { return Utils.GetBackColor(this); } set { Utils.SetBackColor(this, value); } }
        public System.Drawing.Color ForeColor { get { return Utils.GetForeColor(this); } set { Utils.SetForeColor(this, value); } }
        public System.Drawing.Font Font { get { return Utils.GetFont(this); } set { Utils.SetFont(this, value); } }
        public bool Enabled { get { return Utils.GetEnabled(this); } set { Utils.SetEnabled(this, value); } }
        public bool Visible { get { return Utils.GetVisible(this); } set { Utils.SetVisible(this, value); } }
        public bool Focused { get; set; }
        public bool TabStop { get { return Utils.GetTabStop(this); } set { Utils.SetTabStop(this, value); } }
        public string StatusText { get; set; }
        public string InternalName { get; set; }
        public bool IsDisposed { get; set; }
        public IControl ParentControl { get { return Utils.GetParentControl(this); } set { Utils.SetParentControl(this, value); } }
        public Form ParentForm { get { return FindForm(); } }
        public Form FindForm() { return Form.FindForm(this); }
        public void DoDragDrop(object value, DragDropEffects effects) { DragDrop.DoDragDrop(this, value, effects); }
        /// <summary>
        /// These hooks do nothing here; subclasses override them.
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

    /// <summary>The panel that lays out the headers of a tab control in one row.</summary>
    public class ScrollingTabPanel : StackPanel
    {
        /// <summary>
        /// The headers are stacked left to right in a single row, without wrapping.
        /// </summary>
        public ScrollingTabPanel() { Orientation = Orientation.Horizontal; }
    }
}
