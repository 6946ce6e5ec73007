/*
 * A window-host control that takes part in the emulated form model as an INativeControl. Position,
 * size, visibility, font, focus and text members are delegated to Utils, while colors, handle and
 * several methods are fixed values or empty hooks. Its main behavior is ClipToParent. Once
 * AddEventHandler subscribes it to the parent's LayoutUpdated, it runs on every layout pass and
 * shrinks the host so it fits inside each enclosing Panel, or inside the area a TabControl leaves
 * beside its page. SetNativeControlVisible keeps AreNativeControlsVisible and Visibility in step.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Automation.Peers;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Media;
using Telerik.Windows.Controls.GridView;
using Elmerio.TD.Runtime.Wpf.Emulation;
using Elmerio.TD.Runtime.Wpf.Emulation.DataGrid;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public class ReportHostControl : HwndHost, INativeControl
    {
        private ControlList controls;

        public ReportHostControl()
        {
            // The list is created here with this control as owner, so Controls is available from
            // construction onward.
            controls = new ControlList(this);
        }

        #region HwndHost Methods

        protected override HandleRef BuildWindowCore(HandleRef hwndParent)
        {
            throw new NotImplementedException();
        }

        protected override void DestroyWindowCore(HandleRef hwnd)
        {
            throw new NotImplementedException();
        }
        #endregion

        /// <summary>
        /// Parent is cast to FrameworkElement, so the host must already be placed in a parent. Each
        /// call adds another subscription, and ClipToParent then runs once per subscription on
        /// every layout pass.
        /// </summary>
        internal void AddEventHandler()
        {
            ((FrameworkElement)Parent).LayoutUpdated += new EventHandler(Host_LayoutUpdated);
        }

        void Host_LayoutUpdated(object sender, EventArgs e)
        {
            ClipToParent();
        }

        /// <summary>
        /// Walks up the logical Parent chain to the root and keeps the smallest space left between
        /// the host and any Panel ancestor, then applies it as Width and Height.
        /// </summary>
        public void ClipToParent()
        {
            var ancestor = Parent as FrameworkElement;
            // These starting values are the upper bound. With no Panel ancestor, or only panels
            // under a NavigationPane, the host ends at 2000 by 2000.
            double width = 2000;
            double height = 2000;

            // find the width/height of the smallest enclosing panel
            while (ancestor != null)
            {
                // Only Panel ancestors constrain the size. Other ancestors are passed through, and
                // the walk continues past each panel, so outer panels can shrink the result
                // further.
                if (ancestor is System.Windows.Controls.Panel)
                {
                    // find the top-left of the pane in terms of the ancestor, and the size
                    var pt = this.TranslatePoint(new Point(0, 0), ancestor);
                    var w = ancestor.ActualWidth;
                    var h = ancestor.ActualHeight;
                    
                    // When the panel is a tab page's content, the panel's own size is replaced by
                    // values taken from the tab control and tab page.
                    if (ancestor.Parent is TabPage)
                    {
                        TabPage tabPage = ancestor.Parent as TabPage;
                        if (tabPage.Parent != null)
                        {
                            TabControl tabControl = tabPage.Parent as TabControl;
                            // Example: with the strip on top, a 400x300 tab control and a 400x270
                            // page give w = 400 and h = 30. With the strip on the left, a 500x300
                            // control and a 420x300 page give w = 80 and h = 300.
                            if (tabControl.TabStripPlacement == System.Windows.Controls.Dock.Top ||
                                tabControl.TabStripPlacement == System.Windows.Controls.Dock.Bottom)
                            {
                                w = tabControl.ActualWidth;
                                h = tabControl.ActualHeight - tabPage.ActualHeight;
                            }
                            else
                            {
                                w = tabControl.ActualWidth - tabPage.ActualWidth;
                                h = tabControl.ActualHeight;
                            }
                        }
                    }

                    // Panels that sit directly in a NavigationPane are walked past without
                    // limiting the size.
                    if (!(ancestor.Parent is NavigationPane))
                    {
                        // Example: a 500x400 panel with the host's top-left at (10, 20) gives
                        // width min(2000, 489) = 489 and height min(2000, 377) = 377.
                        width = Math.Min(width, w - pt.X - 1);
                        height = Math.Min(height, h - pt.Y - 3);
                    }
                }

                ancestor = ancestor.Parent as FrameworkElement;
            }

            Width = width;
            Height = height;
        }

        public void SetNativeControlVisible(bool visible)
        {
            AreNativeControlsVisible = visible;
            // Hidden rather than Collapsed keeps the host's layout slot while it is invisible.
            Visibility = visible ? Visibility.Visible : Visibility.Hidden;
        }

        public bool AreNativeControlsVisible { get; set; }

        public string BaseTypeName { get; set; }

        public string StatusText { get; set; }

        public bool FontUnderline { get; set; }

        public bool FontStrikethrough { get; set; }

        [Browsable(false)]
        public double Bottom
        {
            get { return Utils.GetBottom(this); }
            set { Utils.SetBottom(this, value); }
        }

        [Browsable(false)]
        public ControlList Controls
        {
            get { return controls; }
        }

        /// <summary>
        /// The getter always reports opaque white and the setter discards the value.
        /// </summary>
        [Browsable(false), TypeConverter(typeof(System.Drawing.ColorConverter))]
        public System.Drawing.Color BackColor
        {
            get { return System.Drawing.Color.FromArgb(255, 255, 255); }
            set { }
        }

        [Browsable(false)]
        public bool Enabled
        {
            get { return Utils.GetEnabled(this); }
            set { Utils.SetEnabled(this, value); }
        }

        [Browsable(false)]
        public bool Focused { get; set; }

        [Browsable(false)]
        public System.Drawing.Font Font
        {
            get { return Utils.GetFont(this); }
            set { Utils.SetFont(this, value); }
        }

        /// <summary>
        /// The same as BackColor: fixed opaque white on read, and writes are ignored.
        /// </summary>
        [Browsable(false), TypeConverter(typeof(System.Drawing.ColorConverter))]
        public System.Drawing.Color ForeColor
        {
            get { return System.Drawing.Color.FromArgb(255, 255, 255); }
            set { }
        }

        public string InternalName { get; set; }

        [Browsable(false)]
        public IntPtr Handle { get { return IntPtr.Zero; } }

        [Browsable(false)]
        public bool IsDisposed { get; set; }

        [Browsable(false)]
        public double Left { get { return Utils.GetLeft(this); } set { Utils.SetLeft(this, value); } }

        [Browsable(false)]
        public IControl ParentControl
        {
            get { return Utils.GetParentControl(this); }
            set { Utils.SetParentControl(this, value); }
        }

        [Browsable(false)]
        public Form ParentForm
        {
            // Worked out again on each read through Form.FindForm, not cached.
            get { return FindForm(); }
        }

        [Browsable(false)]
        public double Right
        {
            get { return Utils.GetRight(this); }
            set { Utils.SetRight(this, value); }
        }

        [Browsable(false)]
        public System.Windows.Size Size
        {
            get { return Utils.GetSize(this); }
            set { Utils.SetSize(this, value); }
        }

        [Browsable(false)]
        public bool TabStop
        {
            get { return Utils.GetTabStop(this); }
            set { Utils.SetTabStop(this, value); }
        }

        [Browsable(false)]
        public virtual string Text
        {
            get { return Utils.GetText(this); }
            set { Utils.SetText(this, value); }
        }

        [Browsable(false)]
        public double Top { get { return Utils.GetTop(this); } set { Utils.SetTop(this, value); } }

        [Browsable(false)]
        public bool Visible
        {
            get { return Utils.GetVisible(this); }
            set { Utils.SetVisible(this, value); }
        }

        public int TabIndex { get; set; }

        public void BringToFront()
        {
            Utils.BringToFront(this);
        }

        public void DoDragDrop(object value, System.Windows.DragDropEffects effects)
        {
        }

        /// <summary>
        /// Only sets the IsDisposed flag; no resources or subscriptions are released here.
        /// </summary>
        public void Dispose()
        {
            IsDisposed = true;
        }

        public Form FindForm()
        {
            return Form.FindForm(this);
        }

        /// <summary>
        /// Hide and Show route through Visible, so Utils.SetVisible decides how visibility is
        /// applied.
        /// </summary>
        public void Hide()
        {
            Visible = false;
        }

        public void Invalidate()
        {
        }

        public void Select()
        {
            Utils.Select(this);
        }

        protected void SetStyle(ControlStyles flag, bool value)
        {
        }

        public void Refresh()
        {
        }

        public void Show()
        {
            Visible = true;
        }

        public void Update()
        {
        }

        /// <summary>
        /// The On* methods below are empty virtual hooks that let subclasses override the IControl
        /// event surface.
        /// </summary>
        public virtual void OnClick(EventArgs e)
        {
        }

        public virtual void OnDragDrop(DragEventArgs arg)
        {
        }

        public virtual void OnDragEnter(DragEventArgs arg)
        {
        }

        public virtual void OnDragLeave(DragEventArgs arg)
        {
        }

        public virtual void OnDragOver(DragEventArgs arg)
        {
        }

        public virtual void OnDragStart(DragEventArgs arg)
        {
        }

        public virtual void OnGotFocus(EventArgs arg)
        {
        }

        public virtual void OnEnter(EventArgs arg)
        {
        }

        public virtual void OnGiveFeedback(GiveFeedbackEventArgs gfbevent)
        {
        }

        public virtual void OnLeave(EventArgs arg)
        {
        }

        public virtual void OnLostFocus(EventArgs arg)
        {
        }

        public virtual void OnKeyDown(KeyEventArgs args)
        {
        }

        public virtual void OnKeyPress(KeyEventArgs args)
        {
        }

        public virtual void OnKeyUp(KeyEventArgs args)
        {
        }

        public virtual void OnMouseDown(MouseEventArgs arg)
        {
        }

        public virtual void OnMouseEnter(EventArgs arg)
        {
        }

        public virtual void OnMouseMove(MouseEventArgs arg)
        {
        }

        public virtual void OnMouseUp(MouseEventArgs arg)
        {
        }

        public virtual void OnDoubleClick(EventArgs arg)
        {
        }

        public virtual void OnQueryContinueDrag(QueryContinueDragEventArgs args)
        {
        }

        public virtual void OnValidating(CancelEventArgs args)
        {
        }

        #region IControl Members


        /// <summary>
        /// The explicit IControl member forwards to the WPF ToolTip property, so both views share
        /// one value.
        /// </summary>
        object IControl.ToolTip
        {
            get { return this.ToolTip; }
            set { this.ToolTip = value; }
        }

        #endregion
    }
}
