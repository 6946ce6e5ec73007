/*
 * Hosts an ActiveX control inside WPF by wrapping a Windows Forms AxHost subclass (AxHostWrapper)
 * in a WindowsFormsHost, and exposes the runtime's IControl surface, mostly through Utils helpers.
 * Assigning ClsId (from the constructor, directly, or through ProgID) creates a new wrapper,
 * copies the cached enabled and right-to-left state into it, and makes it the Child. When the
 * wrapper attaches to the COM object it calls SetOcx, which hands the object to any queued
 * proxies. ClipToParent shrinks the wrapper to the space its ancestor panels leave visible; it
 * runs after layout updates once Loaded is called, and on Width or Height changes.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Runtime.InteropServices;
using Elmerio.TD.Runtime;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Collections.Generic;

using Elmerio.TD.Runtime.Automation;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>
    /// Represents an ActiveX component to the Common Language Runtime (CLR) and to 
    /// Environment. Extending the AxHost class allows you to use an ActiveX component as if
    /// it were a Windows Forms control. In addition to the properties, methods, and events the
    /// ActiveX component supports natively, the AxHost class adds members that allow you to take actions 
    /// common to all hosted ActiveX controls, such as setting the size of the hosted control. Use the 
    /// members exposed by the AxHost class to set properties of the ActiveX control at run time, 
    /// handle and raise events specific to ActiveX controls, get information about the characteristics of 
    /// the hosted ActiveX control, or perform operations such as embedding an ActiveX control from a file.
    /// </summary>
    public class AxHost : System.Windows.Forms.Integration.WindowsFormsHost, IControl, IInputElement, INativeControl, ILoaded
	{
		private ControlList controls;
        /// <summary>
        /// Null until a CLSID is assigned, and replaced on every ClsId assignment. Members that
        /// test it for null do nothing before then.
        /// </summary>
        private AxHostWrapper realHost;
        /// <summary>
        /// Color.Empty means no colour was set explicitly, so the getter falls back to Utils.
        /// </summary>
        private System.Drawing.Color backColor;
        private System.Drawing.Color foreColor;
        private string clsId;
        /// <summary>
        /// Cached together with isEnabled so that a wrapper created later by ClsId receives the
        /// current values.
        /// </summary>
        private bool rightToLeft;
		private bool       isEnabled = true;
        /// <summary>
        /// Proxies waiting for the COM object. Created lazily by UnInitializedProxies and emptied
        /// by SetOcx.
        /// </summary>
        private IList<SalComProxyClass> unInitProxies;

		[DllImport("ole32.dll")]
        private static extern int ProgIDFromCLSID([In] ref Guid clsid, [MarshalAs(UnmanagedType.LPWStr)] out string lplpszProgID);

        [DllImport("ole32.dll")]
        private static extern int CLSIDFromProgID([MarshalAs(UnmanagedType.LPWStr)] String lpszProgID, out Guid pclsid);

		/// <summary>
		/// A null or empty clsId leaves realHost null until ClsId is set later.
		/// </summary>
		public AxHost(string clsId)
		{
			controls = new ControlList(this);
            Application.InitializeStyle(this);

            if (!String.IsNullOrEmpty(clsId))
            {
                ClsId = clsId;
            }

            // Top/Left alignment keeps the element at its own size and position instead of
            // stretching to fill its parent.
            VerticalAlignment = VerticalAlignment.Top;
            HorizontalAlignment = HorizontalAlignment.Left;
		}

        /// <summary>
        /// Points the default style key at WindowsFormsHost, so this subclass picks up its base
        /// type's style.
        /// </summary>
        static AxHost()
        {
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(AxHost),
                new FrameworkPropertyMetadata(typeof(System.Windows.Forms.Integration.WindowsFormsHost)));
        }

        public bool AreNativeControlsVisible { get; set; }

        public IList<SalComProxyClass> UnInitializedProxies
        {
            get
            {
                if (unInitProxies == null)
                {
                    unInitProxies = new List<SalComProxyClass>();
                }
                return unInitProxies;
            }
        }

        public string ClsId
        {
            get
            {
                return clsId;
            }

            // Each assignment builds a fresh wrapper and replaces the previous Child. The cached
            // state is applied before the wrapper is attached.
            set
            {
                this.clsId = value;
                this.realHost = new AxHostWrapper(this.clsId, this);
                realHost.Enabled = this.isEnabled;
                realHost.RightToLeft = this.rightToLeft;

                this.Child = realHost;
            }
        }

        /// <summary>
        /// Stores the value so a future wrapper gets it, and forwards it to the current wrapper if
        /// one exists.
        /// </summary>
        internal bool IsEnabledInternal
        {
            get
            {
                return this.isEnabled;
            }

            set
            {
                this.isEnabled = value;

                if (this.realHost != null)
                {
                    this.realHost.Enabled = value;
                }
            }
        }

        public virtual bool RightToLeft
        {
            get
            {
                return this.rightToLeft;
            }

            set
            {
                this.rightToLeft = value;

                if (this.realHost != null)
                {
                    realHost.RightToLeft = value;
                }
            }
        }

        /// <summary>
        /// The getter needs ClsId to be a GUID string, because the Guid constructor throws for null
        /// or malformed text. The setter resolves the ProgID through ole32 and assigns ClsId, which
        /// rebuilds the wrapper.
        /// </summary>
        public string ProgID
        {
            get
            {
                Guid guid = new Guid(ClsId);
                String progID;
                ProgIDFromCLSID(ref guid, out progID);
                return progID;
            }
            set
            {
                Guid guid;
                CLSIDFromProgID(value, out guid);
                ClsId = guid.ToString().Trim(new char[] { '{', '}' });
            }
        }

        public double BorderThickness { get; set; }
        public Boolean TileToScale { get; set; }
        /// <summary>
        /// Read by the wrapper's CreateSink when it connects the event sink.
        /// </summary>
        internal object EventSinkImplementation { get; set; }
        internal Type EventSinkInterface { get; set; }

        /// <summary>
        /// Subscribes to the parent's LayoutUpdated, so clipping is recomputed after every layout
        /// pass.
        /// </summary>
        public void Loaded()
        {
            (Parent as System.Windows.FrameworkElement).LayoutUpdated += new EventHandler(AxHost_LayoutUpdated);
        }

        void AxHost_LayoutUpdated(object sender, EventArgs e)
        {
            ClipToParent();
        }

        /// <summary>
        /// Hides the native window by detaching the wrapper from Child. It is reattached only if it
        /// is currently detached, which avoids re-setting the same Child.
        /// </summary>
        public void SetNativeControlVisible(bool visible) 
        {
            AreNativeControlsVisible = visible;

            if (this.realHost != null)
            {
                if (visible && this.Child == null)
                {
                    Child = realHost;
                }
                else if (!visible)
                {
                    Child = null;
                }
            }
        }

        /// <summary>
        /// Walks every ancestor. Each Panel found limits the wrapper to the smaller of this
        /// element's size and the space left between its offset in that panel and the panel's far
        /// edges. Example: Width 200 at X = 50 in a panel 180 wide gives min(200, 180 - 50 - 1) =
        /// 129.
        /// </summary>
        public void ClipToParent()
        {
            if (this.realHost == null) return;

            FrameworkElement parent = this.Parent as FrameworkElement;
            // Infinity means no Panel ancestor has contributed yet. If it stays infinite, the
            // wrapper size is left unchanged.
            double minWidth = double.PositiveInfinity;
            double minHeight = double.PositiveInfinity;

            while (parent != null)
            {
                if (parent is System.Windows.Controls.Panel)
                {
                    Point location = TranslatePoint(new Point(0, 0), parent);
                    // A NaN Width or Height means auto-size, so the laid-out ActualWidth or
                    // ActualHeight is used instead.
                    double width = double.IsNaN(this.Width) ? this.ActualWidth : this.Width;
                    double height = double.IsNaN(this.Height) ? this.ActualHeight : this.Height;
                    double parentWidth = parent.ActualWidth + (0.0 / 96.0);
                    double parentHeight = parent.ActualHeight + (0.0 / 96.0);

                    // For a panel inside a tab page, the available space comes from the TabControl
                    // minus the page's extent. For a top or bottom strip that is the control
                    // height minus the page height; for a left or right strip it is the control
                    // width minus the page width.
                    if (parent.Parent is TabPage)
                    {
                        TabPage page = parent.Parent as TabPage;
                        if (page.Parent != null)
                        {
                            TabControl ctrl = page.Parent as TabControl;
                            if (ctrl.TabStripPlacement == System.Windows.Controls.Dock.Top ||
                                ctrl.TabStripPlacement == System.Windows.Controls.Dock.Bottom)
                            {
                                parentWidth = ctrl.ActualWidth;
                                parentHeight = ctrl.ActualHeight - page.ActualHeight;
                            }
                            else
                            {
                                parentWidth = ctrl.ActualWidth - page.ActualWidth;
                                parentHeight = ctrl.ActualHeight;
                            }
                        }
                    }

                    // Panels whose parent is a NavigationPane do not limit the size.
                    if (!(parent.Parent is NavigationPane))
                    {
                        minWidth = Math.Min(minWidth, Math.Min(width, parentWidth - location.X - 1));
                        minHeight = Math.Min(minHeight, Math.Min(height, parentHeight - location.Y - 3));
                    }
                }
                parent = parent.Parent as FrameworkElement;
            }

            // minWidth and minHeight are always updated together, so a finite width implies a
            // finite height. The int cast truncates, so 129.7 becomes 129.
            if (!double.IsPositiveInfinity(minWidth))
            {
                realHost.Width = (int)minWidth;
                realHost.Height = (int)minHeight;
            }
        }
        /// <summary>
        /// Clips again whenever Width or Height is set, so the wrapper follows explicit size
        /// changes.
        /// </summary>
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);

            if (e.Property == WidthProperty || e.Property == HeightProperty)
            {
                ClipToParent();
            }
        }

        /// <summary>
        /// Takes effect only if it is called before the wrapper creates its sink, because
        /// CreateSink reads these values at that moment.
        /// </summary>
        public void SetEventSink(Object sinkImpl, Type sinkInterface)
        {
            EventSinkImplementation = sinkImpl;
            EventSinkInterface = sinkInterface;
        }

        public void DoVerb(int verb)
        {
            realHost.DoVerb(verb);
        }

        /// <summary>
        /// These protected members reach the wrapper's protected overrides through its internal Do*
        /// methods, so subclasses of this host can drive the wrapper's lifecycle.
        /// </summary>
        protected virtual void AttachInterfaces() { realHost.DoAttachInterfaces(); }
        protected virtual Object CreateInstanceCore(Guid clsid) { return realHost.DoCreateInstanceCore(clsid); }
        protected virtual void CreateSink() { realHost.DoCreateSink(); }
        protected virtual void DetachSink() { realHost.DoDetachSink(); }

        public virtual void OnInPlaceActive() { }
        /// <summary>
        /// Called by the wrapper after it attaches its interfaces. Every queued proxy receives the
        /// COM object, then the queue is emptied, so proxies added later are not filled by this
        /// call.
        /// </summary>
        public virtual void SetOcx(Object ocx) 
        { 
            if (unInitProxies != null)
            {
                foreach (SalComProxyClass proxy in unInitProxies)
                {
                    proxy.ComObject = ocx;
                }
                unInitProxies.Clear();
            }
        }

		#region IControl implementation
		/// <summary>
		/// Most IControl members below store nothing themselves and delegate to Utils with this
		/// element.
		/// </summary>
		public string BaseTypeName { get; set; }
		public string StatusText { get; set; }
		public bool FontUnderline { get; set; }
		public bool FontStrikethrough { get; set; }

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
			get
			{
				return this.controls;
			}
		}

		[Browsable(false)]
		[TypeConverter(typeof(System.Drawing.ColorConverter))]
		public System.Drawing.Color BackColor
		{
			get
			{
                // An explicitly set colour takes precedence over the value reported by Utils.
                if (!backColor.IsEmpty)
                {
                    return backColor;
                }
                else
                {
                    return Utils.GetBackColor(this);
                }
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
		public bool Focused { get; set;}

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

		[Browsable(false)]
		[TypeConverter(typeof(System.Drawing.ColorConverter))]
		public System.Drawing.Color ForeColor
		{
			get
			{
                // Same rule as BackColor: the stored colour wins unless it is Color.Empty.
                if (!foreColor.IsEmpty)
                {
                    return foreColor;
                }
                else
                {
                    return Utils.GetForeColor(this);
                }
			}

			set
			{
                foreColor = value;
                Utils.SetForeColor(this, value);
			}
		}

        public string InternalName { get; set;}

        /// <summary>
        /// No window handle is exposed; the getter always returns IntPtr.Zero.
        /// </summary>
        [Browsable(false)]
        public IntPtr Handle
        {
            get 
            { 
                return IntPtr.Zero;
            }
        }

        [Browsable(false)]
        public bool IsDisposed { get; set;}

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

        /// <summary>
        /// Computed on every read by searching upward with Form.FindForm.
        /// </summary>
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

        /// <summary>
        /// Explicit implementations map the IControl members onto the WPF TabIndex and ToolTip
        /// properties.
        /// </summary>
        int IControl.TabIndex
        {
            get
            {
                return TabIndex;
            }

            set
            {
                TabIndex = value;
            }
        }

        object IControl.ToolTip
        {
            get
            {
                return ToolTip;
            }

            set
            {
                ToolTip = value;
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

        /// <summary>
        /// Starts a WPF drag operation with this element as the source; the call blocks until the
        /// drop completes.
        /// </summary>
        public void DoDragDrop(Object value, System.Windows.DragDropEffects effects)
        {
            System.Windows.DragDrop.DoDragDrop(this, value, effects);
        }

		/// <summary>
		/// Only sets the IsDisposed flag.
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
		/// Hide and Show both go through Visible, and so through Utils.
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
            //Dummy
        }

		public void Refresh()
		{
			// Dummy
		}

		public void Show()
		{
			Visible = true;
		}

		public void Update()
		{
			// Dummy
		}

        /// <summary>
        /// Overridable event hooks. The base bodies do nothing, so subclasses add behaviour by
        /// overriding them.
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

        public virtual void OnDragOver(DragEventArgs arg)
        {
        }

        public virtual void OnDragStart(DragEventArgs arg)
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

        public virtual void OnValidating(CancelEventArgs args) 
        {
        }

		#endregion IControl methods
	}

    /// <summary>
    /// The Windows Forms AxHost that actually creates and sites the ActiveX control. Its overrides
    /// report lifecycle steps back to the owning WPF host.
    /// </summary>
    class AxHostWrapper : System.Windows.Forms.AxHost
    {
        private AxHost host;
        /// <summary>
        /// Set when CreateSink connects the host's event sink; DetachSink uses it to disconnect.
        /// </summary>
        System.Windows.Forms.AxHost.ConnectionPointCookie connectionCookie;

        internal AxHostWrapper(string clsId, AxHost host) : base(clsId)
        {
            this.host = host;
        }

        /// <summary>
        /// The base call runs first so the OCX exists before it is handed to the host for its
        /// queued proxies.
        /// </summary>
        protected override void AttachInterfaces()
        {
            base.AttachInterfaces();
            host.SetOcx(this.GetOcx());
        }

        protected override void CreateSink()
        {
            base.CreateSink();

            if (host.EventSinkImplementation != null)
            {
                // The sink is connected only when SetEventSink was called before this point.
                connectionCookie = new ConnectionPointCookie(GetOcx(), host.EventSinkImplementation, host.EventSinkInterface);
            }
        }

        protected override void DetachSink()
        {
            // The base detach runs first, then the custom event connection is disconnected.
            base.DetachSink();
            if (connectionCookie != null)
            {
                connectionCookie.Disconnect();
            }
        }

        /// <summary>
        /// Internal entry points that let AxHost reach these protected members.
        /// </summary>
        internal void DoAttachInterfaces() { AttachInterfaces(); }
        internal Object DoCreateInstanceCore(Guid clsid) { return CreateInstanceCore(clsid); }
        internal void DoCreateSink() { CreateSink(); }
        internal void DoDetachSink() { DetachSink(); }

            
        protected override void OnInPlaceActive()
        {
            base.OnInPlaceActive();
            host.OnInPlaceActive();
        }
    }

    /// <summary>
    /// Carries the tree node and an optional action. Both are fixed at construction, and Action
    /// stays default(TreeViewAction) when the one-argument constructor is used.
    /// </summary>
    public class TreeViewEventArgs : System.EventArgs
	{
	public TreeViewEventArgs(TreeNode node)
		{
		Node = node;
		}

    public TreeViewEventArgs(TreeNode node, TreeViewAction action)
        : this(node)
        {
        Action = action;
        }

    public TreeViewAction Action
        {
        get;
        private set;
        }

    public TreeNode Node
        {
        get;
        private set;
        }
	}
} 
