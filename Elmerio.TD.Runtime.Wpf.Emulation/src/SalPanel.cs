/*
 * Layout containers for emulated forms. SalCanvas arranges children by their Canvas coordinates,
 * stacks unpositioned children one under another, stretches docking children that tile to the
 * parent, and pins any status bar to a bottom strip. BasePanel wraps an inner SalCanvas in a
 * StyledBorder and redirects Children to that inner canvas. It binds the inner background to its
 * own and turns DisplayStyle values into border corner radius and thickness. Panel adds the
 * IControl members, mostly delegating to Utils, and keeps cached back and fore colors that
 * override the derived ones. Loaded reapplies whatever style the border currently holds.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Automation.Peers;
using System;
using System.Windows.Input;
using Image = System.Drawing.Image;
using Color = System.Drawing.Color;
using Font = System.Drawing.Font;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public class SalCanvas : Canvas
    {
        /// <summary>
        /// Backing field for BasePanel.Rotated; ArrangeOverride does not consult it.
        /// </summary>
        internal bool rotated;

        public SalCanvas()
        {
            VerticalAlignment = System.Windows.VerticalAlignment.Stretch;
            HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch;
        }

        /// <summary>
        /// Works in two passes. The first finds the status bar, so tiling children can give up its
        /// strip whatever their order among the children. The second arranges every child.
        /// </summary>
        protected override Size ArrangeOverride(Size finalSize)
        {
            double top = 0.0;

            // See if there's a StatusBar.  If so, we need to subtract 25 from the height available for children so that the status bar shows...
            System.Windows.Controls.Control statusBar = null;
            // If several StatusBar children exist, the last one found is treated as the status
            // bar.
            foreach (UIElement child in Children)
            {
                if (child is System.Windows.Controls.Primitives.StatusBar)
                    statusBar = child as System.Windows.Controls.Control;
            }

            // Arrange children explicitly.
            foreach (UIElement child in Children)
            {
                var childTop = GetTop(child);
                var childLeft = GetLeft(child);

                // A child with no Canvas.Top is placed at left 0 and at the running top, so
                // unpositioned children stack. Example: a child at top 10 with desired height 30
                // sets top to 40, and the next unpositioned child lands at (0, 40).
                if (Double.IsNaN(childTop))
                {
                    childTop = top;
                    childLeft = 0.0;
                }

                // Determine if the child element should auto bound to canvas dimensions
                if (child is IDockingControl && (child as IDockingControl).TileToParent)
                {
                    var c = child as IDockingControl;
                    // Example: a 600x400 area with top margin 10 and bottom margin 5 gives h =
                    // 385, or 360 with a status bar. Math.Max turns any negative height into 0.
                    var h = finalSize.Height - c.TopMargin - c.BottomMargin;

                    if (statusBar != null)
                        h -= 25;

                    child.Arrange(new Rect(c.LeftMargin, c.TopMargin, finalSize.Width- c.LeftMargin - c.RightMargin, Math.Max(0, h)));

                    // These types also get explicit Width and Height, so their own measuring
                    // matches the rectangle they were just given.
                    if (child is NavigationBar || child is Form || child is TabControl)
                    {
                        var fe = child as FrameworkElement;
                        fe.Width = finalSize.Width - c.LeftMargin - c.RightMargin;
                        fe.Height = Math.Max(0, h);
                    }
                }
                else if (child == statusBar)
                {
                    // The status bar ignores its Canvas coordinates and takes the full width in
                    // the bottom 25 units.
                    child.Arrange(new Rect(0, finalSize.Height - 25, finalSize.Width, 25));
                }
                else if (child.Visibility != Visibility.Collapsed)
                {
                    // Canvas measures children with unlimited space, so DesiredSize here is each
                    // child's natural size. Every visible child, positioned or not, moves the
                    // running top to its bottom edge.
                    var desiredSize = child.DesiredSize;
                    child.Arrange(new Rect(childLeft, childTop, desiredSize.Width, desiredSize.Height));
                    top = childTop + desiredSize.Height;
                }
                else
                {
                    // Collapsed children get an empty rectangle and do not advance the running
                    // top.
                    child.Arrange(new Rect(0.0, 0.0, 0.0, 0.0));
                }
            }

            // The whole offered area is reported as used, whatever the children occupy.
            return finalSize;
        }
    }

    public class BasePanel : SalCanvas, ILoaded
    {
        /// <summary>
        /// The inner canvas holds the real children; the border is the only direct child of the
        /// base canvas.
        /// </summary>
        private SalCanvas canvas;
        private StyledBorder border;
        
        protected BasePanel()
        {
            canvas = new SalCanvas();
            border = new StyledBorder();

            // The binding makes the inner canvas follow the panel's own Background, so a
            // background set on the panel shows inside the border.
            Binding binding = new Binding("Background");
            binding.Source = this;
            canvas.SetBinding(Panel.BackgroundProperty, binding);


            // The border is pinned at the origin, and OnRenderSizeChanged sizes it to the panel.
            SetLeft(border, 0);
            SetTop(border, 0);
            border.Child = canvas;

            base.Children.Add(border);

            // Set last, after the border exists, because applying a style writes to the border.
            DisplayStyle = DisplayStyle.System;
        }

        /// <summary>
        /// This hides Canvas.Children only for code that sees the object as BasePanel or a
        /// subclass. Code holding it as a WPF Panel or Canvas still gets the base collection, which
        /// contains only the border.
        /// </summary>
        public new UIElementCollection Children
        {
            get { return canvas.Children; }
        }

        public double BorderThickness
        {
            get
            {
                // Only the left edge is reported, so side-only styles such as Top, with thickness
                // (0,1,0,0), read back as 0.
                return border.BorderThickness.Left;
            }
            set
            {
                border.BorderThickness = new Thickness(value);
            }
        }

        public virtual DisplayStyle DisplayStyle
        {
            get
            {
                // Reads the style stored on the border. After System is applied, this is the
                // resolved style, such as Double or Rounded, not System.
                return border.DisplayStyle;
            }
            set
            {
                SetStyleProperties(value);
            }
        }

        internal bool Rotated
        {
            get { return canvas.rotated; }
            set { canvas.rotated = value; }
        }

        /// <summary>
        /// The style is stored on the border first. System then recurses with a concrete style,
        /// which overwrites the stored value.
        /// </summary>
        void SetStyleProperties(DisplayStyle style)
        {
            border.DisplayStyle = style;

            switch (style)
            {
                case DisplayStyle.Top:
                    border.CornerRadius = new CornerRadius(0);
                    border.BorderThickness = new Thickness(0, 1, 0, 0);
                    break;

                case DisplayStyle.Bottom:
                    border.CornerRadius = new CornerRadius(0);
                    border.BorderThickness = new Thickness(0, 0, 0, 1);
                    break;

                case DisplayStyle.Left:
                    border.CornerRadius = new CornerRadius(0);
                    border.BorderThickness = new Thickness(1, 0, 0, 0);
                    break;

                case DisplayStyle.Right:
                    border.CornerRadius = new CornerRadius(0);
                    border.BorderThickness = new Thickness(0, 0, 1, 0);
                    break;

                case DisplayStyle.TopShaded:
                    border.CornerRadius = new CornerRadius(0);
                    border.BorderThickness = new Thickness(0, 1, 0, 0);
                    break;

                case DisplayStyle.BottomShaded:
                    border.CornerRadius = new CornerRadius(0);
                    border.BorderThickness = new Thickness(0, 0, 0, 1);
                    break;

                case DisplayStyle.LeftShaded:
                    border.CornerRadius = new CornerRadius(0);
                    border.BorderThickness = new Thickness(1, 0, 0, 0);
                    break;

                case DisplayStyle.RightShaded:
                    border.CornerRadius = new CornerRadius(0);
                    border.BorderThickness = new Thickness(0, 0, 1, 0);
                    break;

                case DisplayStyle.Flat:
                    border.CornerRadius = new CornerRadius(0);
                    // The Flat, Rounded, Etched, Double and Shaded cases go through
                    // BorderThickness, which applies a uniform thickness to all four sides.
                    this.BorderThickness = 1.0; 
                    break;

                case DisplayStyle.Rounded:
                    border.CornerRadius = new CornerRadius(6);
                    this.BorderThickness = 6.0; 
                    break;

                case DisplayStyle.System:
                    var theme = Application.Theme;
                    // Resolution order: a null theme gives Double, a theme containing "Obsidian"
                    // gives Caption, one containing "Aero" gives Double, and any other gives
                    // Rounded. The substring match is case-sensitive. Caption has no case here, so
                    // it falls to default: only the stored style changes and the border keeps its
                    // earlier geometry.
                    if (theme == null)
                        SetStyleProperties(DisplayStyle.Double);
                    else if (theme.IndexOf("Obsidian") != -1)
                        SetStyleProperties(DisplayStyle.Caption);
                    else if (theme.IndexOf("Aero") != -1)
                        SetStyleProperties(DisplayStyle.Double);
                    else
                        SetStyleProperties(DisplayStyle.Rounded);
                    break;

                case DisplayStyle.Etched:
                    border.CornerRadius = new CornerRadius(0);
                    this.BorderThickness = 1.0; 
                    break;

                case DisplayStyle.Double:
                    border.CornerRadius = new CornerRadius(0);
                    this.BorderThickness = 1.0; 
                    break;

                case DisplayStyle.Shaded:
                    // This is a toolbar, and so contains buttons..
                    foreach (var child in this.Children)
                    {
                        if (child is Button)
                            (child as Button).Style = System.Windows.Application.Current.TryFindResource("ToolBarButton") as Style;
                    }
                    border.CornerRadius = new CornerRadius(0);
                    this.BorderThickness = 1.0; 
                    break;

                // Unlisted styles only update the stored DisplayStyle and leave corner radius and
                // thickness as they were.
                default:
                    break;
            }
        }

        protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
        {
            // The border is sized before the base call so that it always covers the panel's
            // current rendered size.
            border.Width = ActualWidth;
            border.Height = ActualHeight;
            base.OnRenderSizeChanged(sizeInfo);
        }

        public void Loaded()
        {
            // Reapplies the stored style once children exist, mainly so Shaded can restyle buttons
            // added after construction.
            DisplayStyle = DisplayStyle;
        }

    }

    public class Panel : BasePanel, IControl
    {

        static Panel()
        {
            // Points the default style key at Canvas, so this Panel picks up styles keyed to
            // Canvas rather than to its own type.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(Panel), new FrameworkPropertyMetadata(typeof(Canvas)));
        }

        public Panel()
        {
            // New panels default to right docking with CanRaft enabled.
            Dock = DockStyle.Right;
            CanRaft = true;
        }

        #region Controls

        private ControlList controls;
        protected System.Drawing.Color backColor;
        private System.Drawing.Color foreColor;

        protected override void OnInitialized(EventArgs arg)
        {
            base.OnInitialized(arg);
            // The list is created in OnInitialized rather than in the constructor, so Controls
            // stays null until initialization has run.
            controls = new ControlList(this);
        }

        #region Properties

        public virtual DockStyle Dock { get; set; }
        public bool CanRaft { get; set; }
        
        public virtual bool AllowDrop
        {
            get { return base.AllowDrop; }
            set { base.AllowDrop = value; }
        }

        public virtual AnchorStyles Anchor { get; set; }

        public virtual bool AutoScroll { get; set; }

        [Browsable(false)]
        public virtual Image BackgroundImage
        {
            get
            {
                // Only an ImageBrush background yields an image; any other brush, or none, gives
                // null. The setter replaces whatever brush was set.
                if (Background is ImageBrush)
                {
                    var brush = Background as ImageBrush;
                    return Utils.GetImage(brush.ImageSource);
                }
                return null;
            }
            set
            {
                this.Background = new ImageBrush(Utils.GetImageSource(value));
            }
        }

        [Browsable(false), TypeConverter(typeof(PaddingConverter))]
        public virtual Padding Padding
        {
            // Padding is stored in Margin, so it adds space outside the panel rather than inside
            // it.
            get { return new Padding(Margin); }
            set { Margin = value.Thickness; }
        }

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

        [Browsable(false), TypeConverter(typeof(System.Drawing.ColorConverter))]
        public System.Drawing.Color BackColor
        {
            get
            {
                // An explicitly set color wins. While the field holds Color.Empty, which is its
                // default, the value comes from Utils.GetBackColor. Assigning Color.Empty restores
                // the derived value.
                if (!backColor.IsEmpty)
                    return backColor;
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

        [Browsable(false), TypeConverter(typeof(System.Drawing.ColorConverter))]
        public System.Drawing.Color ForeColor
        {
            get
            {
                // Same rule as BackColor: a set non-empty color is returned as is, and otherwise
                // Utils.GetForeColor supplies it.
                if (!foreColor.IsEmpty)
                    return foreColor;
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

        #endregion

        #region Methods

        public void BringToFront()
        {
            Utils.BringToFront(this);
        }

        public void DoDragDrop(object value, System.Windows.DragDropEffects effects)
        {
            // Starts a WPF drag operation with this panel as the source; the call returns when the
            // drag ends.
            DragDrop.DoDragDrop(this, value, effects);
        }

        public void Dispose()
        {
            // Only marks the panel disposed; nothing is released.
            IsDisposed = true;
        }

        public Form FindForm()
        {
            return Form.FindForm(this);
        }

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

        #endregion

        #region Events

        /// <summary>
        /// The On* methods below are empty virtual hooks that subclasses override to react to
        /// IControl events.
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

        public virtual void OnDragStart(DragEventArgs arg)
        {
        }
        
        public virtual void OnDragOver(DragEventArgs arg)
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

        #endregion

        #endregion

        #region IControl Members


        public int TabIndex { get; set; }
        #endregion


        public bool Contains(IControl control)
        {
            // Builds a new list from Utils.GetAllControls on each call instead of using the
            // controls field, then searches it linearly.
            System.Collections.Generic.List<IControl> controls = Utils.GetAllControls(this);
            return controls.Contains(control);
        }

        /// <summary>
        /// The explicit IControl member forwards to the WPF ToolTip, so both paths read and write
        /// the same value.
        /// </summary>
        object IControl.ToolTip
        {
            get { return this.ToolTip; }
            set { this.ToolTip = value; }
        }
    }
}
