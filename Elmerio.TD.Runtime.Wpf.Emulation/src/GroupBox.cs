/*
 * Wraps the WPF GroupBox so it meets the IControl contract and can be handled like the other
 * controls. Most properties hand their reads and writes to Utils helpers. A few are plain stored
 * values that this class never reads. LineThickness and DisplayStyle both read and write the frame
 * width through BorderThickness, so setting one changes what the other later sees. The event hooks
 * are empty virtual methods that do nothing unless overridden.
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
    /// <summary>A frame with a caption around other controls.</summary>
    public class GroupBox : System.Windows.Controls.GroupBox, IControl
    {
        public System.Drawing.Color BorderColor
        {
            get { return Utils.GetBorderColor(this); }
            set { Utils.SetBorderColor(this, value); }
        }

        /// <summary>The width of the frame's line.</summary>
        public double LineThickness
        {
            // Only the bottom edge is read, while setting writes the value to all four edges, so
            // an uneven border reports just its bottom width.
            get { return BorderThickness.Bottom; }
            set { BorderThickness = new Thickness(value); }
        }

        /// <summary>
        /// Stored apart from the border, so setting LineThickness to 0 hides the frame while this
        /// still reads Standard.
        /// </summary>
        private DisplayStyle displayStyle = DisplayStyle.Standard;

        /// <summary>The frame drawn around the box: None leaves the frame out, every other style draws it with at least one pixel.</summary>
        public DisplayStyle DisplayStyle
        {
            get { return displayStyle; }
            set
            {
                displayStyle = value;
                // None zeroes the border, and any other style keeps the current width but at least
                // 1. For example, a width of 3 stays 3. Setting None and then Standard gives 1,
                // because None already set the width to 0.
                BorderThickness = new Thickness(value == DisplayStyle.None ? 0 : Math.Max(1, LineThickness));
            }
        }

        /// <summary>There is no native window, so the handle is zero.</summary>
        public IntPtr Handle { get { return IntPtr.Zero; } }

        public void BringToFront() { Utils.BringToFront(this); }

        public void Invalidate()
        {
            // InvalidateVisual only marks the element for re-rendering on a later layout pass and
            // does not draw at once.
            InvalidateVisual();
        }

        public void Update()
        {
            Utils.FlushEvents();
        }

        #region IControl
        private ControlList controls;
        /// <summary>
        /// Created on first access and bound to this box, so every later read returns the same
        /// list.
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
        /// A stored flag, not linked to WPF keyboard focus, and nothing in this class sets it.
        /// </summary>
        public bool Focused { get; set; }
        public bool TabStop { get { return Utils.GetTabStop(this); } set { Utils.SetTabStop(this, value); } }
        public virtual string Text { get { return Utils.GetText(this); } set { Utils.SetText(this, value); } }
        public string StatusText { get; set; }
        public string InternalName { get; set; }
        /// <summary>
        /// A plain flag that this class never sets or checks.
        /// </summary>
        public bool IsDisposed { get; set; }
        public IControl ParentControl { get { return Utils.GetParentControl(this); } set { Utils.SetParentControl(this, value); } }
        /// <summary>
        /// Searched again through Form.FindForm on each read, with no caching.
        /// </summary>
        public Form ParentForm { get { return FindForm(); } }
        public Form FindForm() { return Form.FindForm(this); }
        /// <summary>
        /// WPF's DragDrop.DoDragDrop does not return until the drag operation ends.
        /// </summary>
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
    }
}
