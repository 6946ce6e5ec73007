/*
 * Makes an Actipro navigation pane usable as a control of the emulated runtime by implementing
 * IControl and related interfaces. Its content starts as a clipping Canvas. Loaded later replaces
 * it with a LayoutGrid when the children form expandable groups, or otherwise with a SalCanvas,
 * and hooks the moved children's events. In group mode each Expander heads the children that
 * follow it, and Arrange shows or collapses those children from the expander's state and from the
 * visibility each child last reported, which childVisibility records. The OnExpanded, OnCollapsed
 * and OnResize hooks fire only while the parent form is completely open and the bar isn't loading
 * state; most IControl members forward to Utils or are empty.
 */
using System;
using System.Drawing;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using ActiproSoftware.Windows.Controls.Navigation;
using System.ComponentModel;
using System.Collections.Generic;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public class NavigationPane : ActiproSoftware.Windows.Controls.Navigation.NavigationPane, ITextControl, IControl, ILoaded, INativeControl
    {
        private const int MAX_CACHE = 5;
        private ControlList controls;

        static NavigationPane()
        {
            // Keeps the Actipro pane's default template for this subclass, which would otherwise
            // look for a style keyed on its own type.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(NavigationPane), new FrameworkPropertyMetadata(typeof(ActiproSoftware.Windows.Controls.Navigation.NavigationPane)));
        }

        public NavigationPane()
        {
            // Placeholder panel that holds children until Loaded moves them into the final panel.
            Canvas canvas = new Canvas();
            canvas.HorizontalAlignment = HorizontalAlignment.Stretch;
            canvas.ClipToBounds = true;
            Content = canvas;
            Focusable = true;
            // Each instance takes the next value of the static counter, so ToString can tell panes
            // apart.
            objId = nextId++;
        }

        /// <summary>
        /// Visibility each non-Expander child should have while its group is expanded; Arrange
        /// reads it, so every grouped non-Expander child must have an entry or the indexer throws.
        /// </summary>
        protected IDictionary<FrameworkElement, Visibility> childVisibility = new Dictionary<FrameworkElement, Visibility>();
        /// <summary>
        /// Rebuilds the content once the children are in place: it copies them out, picks a panel
        /// type, clears the old panel and re-adds each child with its handlers attached.
        /// </summary>
        public void Loaded()
        {
            Panel panel = Content as Panel;
            List<UIElement> removedElements = new List<UIElement>();
                   
            // Flat list of every nested control; it is filled here but not read anywhere else in
            // this class.
            allControls = Utils.GetAllControls(this);

            controls = new ControlList(this);

            // Children are copied into a list first because the old panel is cleared before they
            // go into the new one.
            foreach (UIElement child in panel.Children)
            {
                removedElements.Add(child);
                hasExpanders |= child is Expander;
            }
            // A lone child that is neither a Label nor a Button also switches to group layout, for
            // example a single embedded form, so it gets the LayoutGrid sizing.
            if (panel.Children.Count == 1 && !(panel.Children[0] is Label) && !(panel.Children[0] is Button))
            {
                hasExpanders = true;
            }
            // Set before building the panel so that Arrange, which does nothing until loaded, runs
            // at the end.
            loaded = true;
            System.Windows.Controls.Panel newPanel;
            if (hasExpanders)
            {
                newPanel = new LayoutGrid();
            }
            else
            {
                newPanel = new SalCanvas();
                newPanel.HorizontalAlignment = HorizontalAlignment.Stretch;
            }
            newPanel.SetResourceReference(Control.BackgroundProperty, "FormBackgroundBrush");
            // An element can have only one parent panel in WPF, so the old panel must release the
            // children before they are added to the new one.
            panel.Children.Clear();
            if (hasExpanders)
            {
                LayoutGrid gridPanel = newPanel as LayoutGrid;
                for (int i = 0; i < removedElements.Count; i++)
                {
                    FrameworkElement element = removedElements[i] as FrameworkElement;
                    // The last child gets auto height and is passed to the grid as the last
                    // element; other group headers get a fixed height of 20.
                    bool last = i == removedElements.Count - 1;
                    if (last)
                    {
                        element.Height = Double.NaN;
                    }
                    else if (element is GroupSeparator)
                    {
                        element.Height = 20;
                    }
                    element.Width = Double.NaN;
                    element.HorizontalAlignment = HorizontalAlignment.Stretch;
                    // Resets the explicit width after every resize so the child keeps stretching
                    // across the pane.
                    element.SizeChanged += new SizeChangedEventHandler(ChildSizeChanged);
                    // Expanders drive regrouping through their events; other children instead have
                    // their current visibility recorded so Arrange can restore it when their group
                    // reopens.
                    if (element is System.Windows.Controls.Expander)
                    {
                        System.Windows.Controls.Expander exp = element as System.Windows.Controls.Expander;
                        exp.Expanded += new RoutedEventHandler(CollapseExpand);
                        exp.Collapsed += new RoutedEventHandler(CollapseExpand);
                    }
                    else
                    {
                        childVisibility[element] = element.Visibility;
                        element.IsVisibleChanged += new DependencyPropertyChangedEventHandler(elmt_IsVisibleChanged);
                    }
                    gridPanel.Add(element, last);
                }
            }
            else
            {
                foreach (UIElement child in removedElements)
                {
                    newPanel.Children.Add(child);
                }
            }
            // Content is swapped only after the new panel is filled; the SizeChanged handler is
            // attached afterwards, so it only sees resizes of the final panel.
            Content = newPanel;
            newPanel.ClipToBounds = true;
            newPanel.SizeChanged += new SizeChangedEventHandler(HandleSizeChanged);
            if (hasExpanders)
            {
                // Applies the initial group visibility straight away, so children of collapsed
                // groups start hidden.
                Arrange();
            }
        }
        
        /// <summary>
        /// True while Arrange is setting child visibility, so the visibility changes it causes are
        /// not recorded as the child's own visibility.
        /// </summary>
        bool isArranging = false;

        /// <summary>
        /// Records the latest visibility of a grouped child unless Arrange caused the change.
        /// </summary>
        public void elmt_IsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if(!isArranging)
            {
                FrameworkElement elmt = sender as FrameworkElement;

                childVisibility[elmt] = elmt.Visibility;
            }
        }

        /// <summary>
        /// Rearranges after any expander under the pane expands or collapses, then reports group
        /// headers to the hooks by group index.
        /// </summary>
        private void CollapseExpand(object sender, RoutedEventArgs e)
        {
            // Ignore menu collapse and expand if we are in the middle of changing the selected menu item.
            if (NavigationBar != null && NavigationBar.ChangingSelection)
            {
                return;
            }
            if (!hasExpanders)
            {
                return;
            }
            // OriginalSource is used because the routed event may come from an expander nested
            // inside a child; if it is not an Expander at all, the cast gives null and only the
            // rearrange happens.
            LayoutGrid panel = Content as LayoutGrid;
            Expander expander = e.OriginalSource as Expander;
            // Index is the count of Expander children before this one; for example, with children
            // [separator, button, separator], the second separator is group 1.
            int groupNumber = 0;
            Form parentFrom = Form.FindForm(this);
            Arrange();
            if (expander is GroupSeparator)
            {
                for (int i = 0; i < panel.Children.Count; i++)
                {
                    UIElement child = panel.Children[i];
                    if (child == expander)
                    {
                        break;
                    }
                    if (child is Expander)
                    {
                        groupNumber++;
                    }
                }
                // Only user-visible changes reach the hooks; expansions applied while the form
                // opens or while the bar restores state stay silent.
                if (parentFrom != null && parentFrom.isCompletelyOpen && NavigationBar  != null && !NavigationBar.loadingState)
                {
                    if (expander.IsExpanded)
                    {
                        OnExpanded(groupNumber);
                    }
                    else
                    {
                        OnCollapsed(groupNumber);
                    }
                }
            }
        }

        /// <summary>
        /// Override point; groupNumber is the zero-based index computed in CollapseExpand.
        /// </summary>
        protected virtual void OnCollapsed(int groupNumber)
        {
        }

        protected virtual void OnExpanded(int groupNumber)
        {
        }

        /// <summary>
        /// Override point that receives the pane size in whole pixels.
        /// </summary>
        protected virtual void OnResize(System.Drawing.Size size)
        {
        }

        /// <summary>
        /// Forwards panel resizes to OnResize after Loaded, truncating the size; for example, 240.7
        /// by 300.2 becomes 240 by 300.
        /// </summary>
        void HandleSizeChanged(object sender,SizeChangedEventArgs e)
        {   
            if (loaded)
            {
                Form parentFrom = Form.FindForm(this);
                if (parentFrom != null && parentFrom.isCompletelyOpen && !NavigationBar.loadingState)
                {
                    OnResize(new System.Drawing.Size((int)e.NewSize.Width, (int)e.NewSize.Height));
                }
            }
        }

        /// <summary>
        /// NewSize is the rendered size and so is normally a number, which means this clears any
        /// explicit Width after each resize.
        /// </summary>
        void ChildSizeChanged(object sender, SizeChangedEventArgs e)
        {
            if (!Double.IsNaN(e.NewSize.Width))
            {
                (sender as FrameworkElement).Width = Double.NaN;
            }
        }

        private System.Drawing.Image expandedImage;
        private System.Drawing.Image collapsedImage;
        private System.Drawing.Color backColor;
        private System.Drawing.Color foreColor;
        private bool loaded = false;
        protected bool hasExpanders;
        private int objId;

        public bool AreNativeControlsVisible { get; set; }

        /// <summary>
        /// Children of whichever panel currently serves as Content: the Canvas before Loaded, the
        /// new panel after it.
        /// </summary>
        public System.Windows.Controls.UIElementCollection Children
        {
              get
            {
                return (Content as Panel).Children;
            } 
        }
        [System.ComponentModel.TypeConverter(typeof(System.Drawing.ImageConverter))]
        public virtual System.Drawing.Image ExpandedImage
        {
            get 
            {
                return expandedImage; 
            }
            set 
            {
                expandedImage = value;
                // Going through a reference of the Actipro base type sets the base pane's large
                // image to the converted bitmap.
                ActiproSoftware.Windows.Controls.Navigation.NavigationPane navPane = this;
                navPane.ImageSourceLarge = Utils.GetImageSource(value); 
            }
        }
        [System.ComponentModel.TypeConverter(typeof(System.Drawing.ImageConverter))]
        public virtual System.Drawing.Image CollapsedImage
        {
            get 
            {
                return collapsedImage; 
            }
            set 
            {
                collapsedImage = value;
                // Same conversion as ExpandedImage, but into the small image.
                ActiproSoftware.Windows.Controls.Navigation.NavigationPane navPane = this;
                navPane.ImageSourceSmall = Utils.GetImageSource(value); 
            }
        }

        /// <summary>
        /// Null when the pane is hosted by a bar that isn't this namespace's NavigationBar.
        /// </summary>
        public NavigationBar NavigationBar { get { return base.NavigationBar as NavigationBar; } }

        public string TextInternal
        {
            get
            {
                return Title;
            }
            set
            {
                Title = value;
            }
        }

        /// <summary>
        /// Detaches a child and rearranges; in group mode its recorded visibility is dropped too,
        /// so Arrange won't look it up.
        /// </summary>
        public void RemoveFromGroup(FrameworkElement control)
        {
            if(hasExpanders)
            {
                LayoutGrid panel = Content as LayoutGrid;
                childVisibility.Remove(control);
                panel.Remove(control);
            }
            else
            {
                Children.Remove(control);
            }
            Arrange();
        }

        private List<IControl> allControls;

        static int nextId;

        /// <summary>
        /// In group mode, walks the children in order, with each Expander opening a new group.
        /// Children before the first Expander stay visible. Children under an expanded header get
        /// their recorded visibility, and children under a collapsed header are collapsed. For
        /// example, [A expanded, b Visible, C collapsed, d] gives A, b and C visible and d
        /// collapsed.
        /// </summary>
        public void Arrange()
        {
            if (loaded)
            {
                Form parentFrom = Form.FindForm(this);
                if (hasExpanders)
                {
                    LayoutGrid panel = Content as LayoutGrid;
                    Expander latestEx = null;

                    isArranging = true;
                    foreach (FrameworkElement control in panel.Children)
                    {
                        Visibility visibility;
                        if (control is System.Windows.Controls.Expander)
                        {
                            latestEx = control as System.Windows.Controls.Expander;
                            visibility = Visibility.Visible;
                        }
                        else if (latestEx == null)
                        {
                            visibility = Visibility.Visible;
                        }
                        else if (latestEx.IsExpanded)
                        {
                            visibility = childVisibility[control];
                        }
                        else
                        {
                            visibility = Visibility.Collapsed;
                        }
                        panel.SetElementVisibility(control, visibility);
                    }
                    isArranging = false;

                    // After regrouping, reports the pane's current size, since hiding or showing
                    // groups may change the layout.
                    if (parentFrom != null && parentFrom.isCompletelyOpen && !NavigationBar.loadingState)
                    {
                        OnResize(new System.Drawing.Size((int)this.ActualWidth,(int)this.ActualHeight));
                    }
                }
                else if (parentFrom != null && parentFrom.isCompletelyOpen)
                {
                    // Without groups, only the first embedded Form child is resized to the pane's
                    // width.
                    foreach (FrameworkElement child in ((Content as Panel).Children))
                    {
                        if (child is Form)
                        {
                            (child as Form).WindowWidth = this.ActualWidth;
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// groupNumber counts only GroupSeparator children, from zero; an index past the last
        /// separator yields false.
        /// </summary>
        public bool IsExpanded(int groupNumber)
        {
            int currentGroup = 0;
            for (int i = 0; i < Children.Count; i++)
            {
                if (Children[i] is GroupSeparator)
                {
                    if (currentGroup == groupNumber)
                    {
                        return (Children[i] as GroupSeparator).IsExpanded;
                    }
                    currentGroup++;
                }
            }
            return false;
        }

        public virtual long hItem { get; set; }

        internal bool IsInNavigationButton(object obj)
        {
            // True when obj sits inside a Button whose templated parent is this pane, that is, a
            // button in the pane's own template.
            System.Windows.Controls.Button button = Form.GetAncestorOfType(obj, typeof(System.Windows.Controls.Button)) as System.Windows.Controls.Button;
            return button != null && button.TemplatedParent == this;
        }

        /// <summary>
        /// Applies RelocateControl to every current child.
        /// </summary>
        internal void RelocateControls()
        {
            foreach (UIElement elmt in Children)
            {
                RelocateControl(elmt);
            }
        }

        /// <summary>
        /// Moves a child up by 30 units; a Line also has its endpoints translated by the bar's
        /// canvas offset. For example, with the bar at Top 50, BeginY 100 becomes 20. A child with
        /// no Top set stays at NaN.
        /// </summary>
        public void RelocateControl(UIElement control)
        {
            if (control is Line)
            {
                Line line = control as Line;
                line.BeginX = line.BeginX - (long)Canvas.GetLeft(NavigationBar);
                line.EndX = line.EndX - (long)Canvas.GetLeft(NavigationBar);
                line.BeginY = line.BeginY - (long)Canvas.GetTop(NavigationBar) - 30;
                line.EndY = line.EndY - (long)Canvas.GetTop(NavigationBar) - 30;
            }
            Canvas.SetTop(control, Canvas.GetTop(control) - 30);
        }

        /// <summary>
        /// Same zero-based separator index as IsExpanded. Changing IsExpanded raises the expander's
        /// event, which runs CollapseExpand and may call the hooks, and Arrange then runs again;
        /// returns false when no separator has that index.
        /// </summary>
        public bool SetExpanded(int groupNumber, bool expanded)
        {
            int currentGroup = 0;
            for (int i = 0; i < Children.Count; i++)
            {
                if (Children[i] is GroupSeparator)
                {
                    if (currentGroup == groupNumber)
                    {
                        GroupSeparator expander = Children[i] as GroupSeparator;
                        expander.IsExpanded = expanded;
                        Arrange();
                        return true;
                    }
                    currentGroup++;
                }
            }
            return false;
        }

        /// <summary>
        /// Native controls are shown only if both this call and the parent's setting allow them;
        /// the measure is then invalidated so the layout reflects the change.
        /// </summary>
        public void SetNativeControlVisible(bool visible)
        {
            bool doVisible = visible;
            if (Parent != null)
            {
                doVisible = visible && (Parent as INativeControl).AreNativeControlsVisible;
            }
            Utils.SetNativeControlVisibility(Content as Panel, doVisible);
            InvalidateMeasure();
        }

        /// <summary>
        /// The objId suffix lets logs tell apart panes that share a type and title.
        /// </summary>
        public override string ToString()
        {
            return base.ToString() + " objId = " + objId;
        }
        
        #region ITextControl Members

        /// <summary>
        /// Copies only identity, title, enabled state and visibility from a saved pane, not its
        /// children or group expansion.
        /// </summary>
        public void LoadState(NavigationPane savedPane)
        {
            this.hItem = savedPane.hItem;
            this.Title = savedPane.Title;
            this.IsEnabled = savedPane.IsEnabled;
            this.Visibility = savedPane.Visibility;
        }

        #endregion

        #region IControl Members

        public string BaseTypeName { get; set; }

        public string StatusText { get; set; }

        public bool FontUnderline { get; set; }

        public bool FontStrikethrough { get; set; }

        #endregion

        #region IControl Members

        [Browsable(false)]
        public double Bottom
        {
            get
            {
                return Utils.GetBottom(this);
            }
            set
            {
                Utils.SetBottom(this, value);
            }
        }

        [Browsable(false)]
        public ControlList Controls
        {
            get { return controls; }
        }

        [Browsable(false), TypeConverter(typeof(System.Drawing.ColorConverter))]
        public System.Drawing.Color BackColor
        {
            // An explicitly set color wins; Color.Empty, the default, falls back to the color
            // Utils reads from the control.
            get
            {
                if(!backColor.IsEmpty)
                {
                    return backColor;
                }
                return Utils.GetBackColor(this); 
            }
            set
            {
                backColor = value;
                Utils.SetBackColor(this, value); 
            }
        }

        [Browsable(false)]
        public bool Enabled
        {
            get
            {
                return Utils.GetEnabled(this); 
            }
            set
            {
                Utils.SetEnabled(this, value);
            }
        }

        [Browsable(false)]
        public bool Focused { get; set; }

        [Browsable(false)]
        public System.Drawing.Font Font
        {
            get
            {
                return Utils.GetFont(this); 
            }
            set
            {
                Utils.SetFont(this, value);
            }
        }

        [Browsable(false), TypeConverter(typeof(System.Drawing.ColorConverter))]
        public System.Drawing.Color ForeColor
        {
            get
            {
                if (!foreColor.IsEmpty)
                {
                    return foreColor;
                }
                return Utils.GetForeColor(this); 
            }
            set
            {
                foreColor = value;
                Utils.SetForeColor(this, value); 
            }
        }

        public string InternalName { get; set; }

        [Browsable(false)]
        public System.IntPtr Handle
        {
            // The pane has no native window handle, so zero is returned.
            get { return (System.IntPtr)0; }
        }

        [Browsable(false)]
        public bool IsDisposed { get; set; }

        [Browsable(false)]
        public double Left
        {
            get
            {
                return Utils.GetLeft(this); 
            }
            set
            {
                Utils.SetLeft(this, value); 
            }
        }

        [Browsable(false)]
        public IControl ParentControl 
        {
            get
            {
                return Utils.GetParentControl(this); 
            }
            set
            {
                Utils.SetParentControl(this, value); 
            }
        }

        [Browsable(false)]
        public Form ParentForm
        {
            get 
            {
                return FindForm();
            }
        }

        [Browsable(false)]
        public double Right
        {
            get
            {
                return Utils.GetRight(this); 
            }
            set
            {
                Utils.SetRight(this, value); 
            }
        }

        [Browsable(false)]
        public System.Windows.Size Size
        {
            get
            {
                return Utils.GetSize(this); 
            }
            set
            {
                Utils.SetSize(this, value); 
            }
        }

        /// <summary>
        /// Explicit implementation that maps the interface's TabIndex onto the WPF TabIndex.
        /// </summary>
        int IControl.TabIndex
        {
            get { return this.TabIndex; }
            set { this.TabIndex = value; }
        }

        [Browsable(false)]
        public bool TabStop
        {
            get
            {
                return Utils.GetTabStop(this); 
            }
            set
            {
                Utils.SetTabStop(this, value); 
            }
        }


        [Browsable(false)]
        public virtual string Text
        {
            get
            {
                return Utils.GetText(this); 
            }
            set
            {
                Utils.SetText(this, value); 
            }
        }

        [Browsable(false)]
        public double Top
        {
            get
            {
                return Utils.GetTop(this); 
            }
            set
            {
                Utils.SetTop(this, value); 
            }
        }

        object IControl.ToolTip 
        {
            get
            {
                return this.ToolTip;
            }
            set
            {
                this.ToolTip = value;
            }
        }      

        [Browsable(false)]
        public bool Visible
        {
            get
            {
                return Utils.GetVisible(this); 
            }
            set
            {
                Utils.SetVisible(this, value); 
            }
        }

        public void BringToFront()
        {
            Utils.BringToFront(this);
        }

        public void DoDragDrop(object value, System.Windows.DragDropEffects effects)
        {
            DragDrop.DoDragDrop(this, value, effects);
        }

        /// <summary>
        /// Only marks the pane as disposed; nothing is released.
        /// </summary>
        public void Dispose()
        {
            IsDisposed = true;
        }

        public Form FindForm()
        {
            return Form.FindForm(this);
        }

        public void Hide() { Visible = false; }

        /// <summary>
        /// No-op: WPF handles repainting, so Invalidate, Refresh, Update and SetStyle do nothing
        /// here.
        /// </summary>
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

        public void Show() { Visible = true; }

        public void Update()
        {
        }

        /// <summary>
        /// Empty virtual event hooks that subclasses override; this class never raises them itself.
        /// </summary>
        public virtual void OnClick(System.EventArgs e)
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

        public virtual void OnDragStart(DragEventArgs arg)
        {
        }

        public virtual void OnDragOver(DragEventArgs arg)
        {
        }

        public virtual void OnGotFocus(System.EventArgs arg)
        {
        }

        public virtual void OnEnter(System.EventArgs arg)
        {
        }

        public virtual void OnGiveFeedback(GiveFeedbackEventArgs gfbevent)
        {
        }

        public virtual void OnLeave(System.EventArgs arg)
        {
        }

        public virtual void OnLostFocus(System.EventArgs arg)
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

        public virtual void OnMouseEnter(System.EventArgs arg)
        {
        }

        public virtual void OnMouseMove(MouseEventArgs arg)
        {
        }

        public virtual void OnMouseUp(MouseEventArgs arg)
        {
        }

        public virtual void OnDoubleClick(System.EventArgs arg)
        {
        }

        public virtual void OnQueryContinueDrag(QueryContinueDragEventArgs args)
        {
        }

        public virtual void OnValidating(System.ComponentModel.CancelEventArgs args)
        {
        }

        #endregion
    }
}
