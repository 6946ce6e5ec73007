/*
 * Wraps an Actipro navigation bar so it also exposes a control-style property and method surface,
 * with most position, size, colour, font and visibility members passed through to Utils. SaveState
 * writes the pane order, selection, titles, visibility, enabled flags and group expansion as an
 * XML string, and LoadState reads that string back into the existing panes. Loaded must run first:
 * it takes the snapshot that RestoreState replays and enables the selection handler. Once loaded,
 * a selection change made on this bar hides the native controls of the outgoing pane, shows those
 * of the incoming pane, then calls OnSelectedIndexChanged. This does not happen while LoadState is
 * running.
 */
using Elmerio.TD.Runtime.i18n;

using ActiproSoftware.Products.Navigation;
using ActiproSoftware.Windows.Controls.Navigation;

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Security;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Xml;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
	public class NavigationBar : ActiproSoftware.Windows.Controls.Navigation.NavigationBar, IControl, System.Windows.IInputElement, ILoaded, IDockingControl, INativeControl
    {
        #region Public Properties
        /// <summary>
        /// Holds the last value passed to SetNativeControlVisible.
        /// </summary>
        public bool AreNativeControlsVisible { get; set; }
        /// <summary>
        /// True only while the base OnSelectionChanged runs, so code reached from selection
        /// handlers can tell a selection update is in progress.
        /// </summary>
        internal bool ChangingSelection { get { return changingSelection; } }
        public DockStyle Dock { get; set; } 
        public double TopMargin { get; set; }
        public double LeftMargin { get; set; }
        public double BottomMargin { get; set; }
        public double RightMargin { get; set; }
        /// <summary>
        /// Returns the base Items collection itself, not a copy; LoadState clears and refills it.
        /// </summary>
        public ItemCollection Panes
        {
            get { return Items; }
        }
        public int PaneCount
        {
            get { return Items.Count; }
        }
        /// <summary>
        /// The getter returns null when the base selected pane is not this namespace's
        /// NavigationPane, because of the as cast. The setter selects through SelectedItem.
        /// </summary>
        public NavigationPane SelectedPane
        {
            get { return base.SelectedPane as NavigationPane; }
            set { SelectedItem = value; }
        }
        public bool TileToParent { get; set; }

		#endregion

		#region Constructor
		/// <summary>
		/// The handler is attached before any selection can happen. IsMinimizable starts false, so
		/// OnMinimized and OnExpanded only run if that is later turned on.
		/// </summary>
		public NavigationBar()
        {
            SelectionChanged += HandleSelectionChanged;
            TopMargin = 0;
            LeftMargin = 0;
            BottomMargin = 0;
            RightMargin = 0;
            IsMinimizable = false;
        }
		#endregion

		#region OnMethods
		/// <summary>
		/// The snapshot is taken before loaded is set, so the initial state is recorded as
		/// declared. A font size of 12 is applied only when no local FontSize value was already
		/// set.
		/// </summary>
		public void Loaded()
        {
            initialState = SaveState();
            loaded = true;
            if (ReadLocalValue(FontSizeProperty) == DependencyProperty.UnsetValue)
            {
                FontSize = 12;
            }
        }

        protected virtual void OnCreateControl()
        {
        }

        /// <summary>
        /// Controls returns null until this runs, because the list is created here and not in the
        /// constructor.
        /// </summary>
        protected override void OnInitialized(EventArgs arg)
        {
            base.OnInitialized(arg);
            controls = new ControlList(this);
        }

        /// <summary>
        /// Puts back the width recorded by the last OnMinimized before the base expands the bar.
        /// </summary>
        protected override void OnExpanded(RoutedEventArgs e)
        {
            Width = restoreWidth;
            base.OnExpanded(e);
        }

        /// <summary>
        /// Records ActualWidth before collapsing the bar to a fixed width of 30, so OnExpanded can
        /// restore it.
        /// </summary>
        protected override void OnMinimized(RoutedEventArgs e)
        {
            restoreWidth = ActualWidth;
            Width = 30;
            base.OnMinimized(e);
        }

        /// <summary>
        /// Wraps the base call in the flag so ChangingSelection reads true for everything the base
        /// raises during the change.
        /// </summary>
        protected override void OnSelectionChanged(SelectionChangedEventArgs e)
        {
            changingSelection = true;
            base.OnSelectionChanged(e);
            changingSelection = false;
        }

        public virtual void OnSelectedIndexChanged(EventArgs arg)
        {
        }
		#endregion

		#region Methods
		/// <summary>
		/// SelectionChanged is a routed event, so the OriginalSource check ignores selection
		/// changes that bubble up from nested selectors inside panes. Only single-item removals and
		/// additions are handled. For example, switching from pane A to pane B hides A's native
		/// controls, shows B's, then calls the hook.
		/// </summary>
		void HandleSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (loaded && !loadingState && e.OriginalSource == this)
            {
                if (e.RemovedItems != null && e.RemovedItems.Count == 1)
                {
                    (e.RemovedItems[0] as NavigationPane).SetNativeControlVisible(false);
                }
                if (e.AddedItems != null && e.AddedItems.Count == 1)
                {
                    (e.AddedItems[0] as NavigationPane).SetNativeControlVisible(true);
                }
                OnSelectedIndexChanged(new EventArgs());
            }
        }
        
        public bool Contains(IControl control)
        {
            return Items.Contains(control);
        }

        /// <summary>
        /// Returns an empty string for a missing attribute. A caller that int.Parses the result
        /// then throws, and LoadState turns that into a false result.
        /// </summary>
        string GetAttribute(XmlNode node, string name)
        {
            XmlAttribute att = node.Attributes[name];
            if (att != null)
            {
                return att.Value;
            }
            return string.Empty;
        }

        /// <summary>
        /// Compares case-insensitively because bool.ToString, used by SaveState, writes "True" or
        /// "False". A missing attribute or any other text yields false.
        /// </summary>
        bool GetBooleanAttribute(XmlNode node, string name)
        {
            XmlAttribute att = node.Attributes[name];
            return (att != null && att.Value.ToLower().Equals("true"));
        }

        /// <summary>
        /// Works in two phases. The first phase parses the XML into detached NavigationPane objects
        /// that carry title, enabled and visibility, and it applies group expansion directly to the
        /// live panes. The second phase re-adds the live panes in document order, each taking its
        /// state from its detached copy. Panes are matched by UniqueID against hItem. An unknown ID
        /// raises KeyNotFoundException and a duplicate hItem raises an ArgumentException, and any
        /// exception yields false.
        /// </summary>
        public bool LoadState(string state)
        {
            try
            {
                // Keeps HandleSelectionChanged quiet while panes are removed, re-added and
                // reselected, so no native-control toggling or OnSelectedIndexChanged happens
                // mid-load.
                loadingState = true;
                using (StringReader sr = new StringReader(state))
                {
                    Dictionary<long, NavigationPane> panes = new Dictionary<long, NavigationPane>();
                    List<NavigationPane> newPanes = new List<NavigationPane>();
                    XmlDocument doc = new XmlDocument();
                    int selectedIndex = -1;
                    foreach (NavigationPane pane in Panes)
                    {
                        panes.Add(pane.hItem, pane);
                    }
                    doc.Load(sr);
                    // The Selection attribute is required. If it is missing, the empty string
                    // makes int.Parse throw and the method returns false.
                    selectedIndex = int.Parse(GetAttribute(doc.DocumentElement, "Selection"));
                    foreach (XmlNode paneNode in doc.GetElementsByTagName("Pane"))
                    {
                        int index = int.Parse(GetAttribute(paneNode, "Index"));
                        NavigationPane pane = new NavigationPane();
                        pane.hItem = long.Parse(GetAttribute(paneNode, "UniqueID"));
                        NavigationPane livePane = panes[pane.hItem];
                        pane.Title = GetAttribute(paneNode, "Title");
                        pane.IsEnabled = GetBooleanAttribute(paneNode, "Enabled");
                        pane.Visibility = GetBooleanAttribute(paneNode, "Visible") ? Visibility.Visible : Visibility.Collapsed;
                        // Each Group node is matched by header text to the first GroupSeparator in
                        // the live pane with the same header. Headers with no match are skipped,
                        // and with duplicate headers only the first separator changes.
                        foreach (XmlNode groupNode in paneNode.ChildNodes)
                        {
                            string title = GetAttribute(groupNode, "Header");
                            foreach (UIElement element in livePane.Children)
                            {
                                if (element is GroupSeparator)
                                {
                                    GroupSeparator group = element as GroupSeparator;
                                    if (Convert.ToString(group.Header).Equals(title))
                                    {
                                        group.IsExpanded = GetBooleanAttribute(groupNode, "Expanded");
                                        break;
                                    }
                                }
                            }
                        }
                        newPanes.Add(pane);
                    }
                    // Clearing runs while loadingState is true, so the selection changes that
                    // clearing and re-adding cause are ignored by the handler.
                    Panes.Clear();
                    foreach (NavigationPane newPane in newPanes)
                    {
                        NavigationPane pane = panes[newPane.hItem];
                        pane.LoadState(newPane);
                        Panes.Add(pane);
                    }
                    // SaveState writes -1 when nothing is selected. In that case the selection is
                    // left to whatever the base control chose while the panes were re-added.
                    if (selectedIndex != -1)
                    {
                        SelectedIndex = selectedIndex;
                    }
                }
                loadingState = false;
                return true;
            }
            catch (Exception)
            {
                loadingState = false;
                return false;
            }

        }

        /// <summary>
        /// Copies each SRName entry that has a non-empty localized string in Strings into SR as a
        /// custom string. Names with no resource text keep the library default.
        /// </summary>
        internal static void Localize()
        {
            foreach (SRName name in Enum.GetValues(typeof(SRName)))
            {
                string key = name.ToString();
                string text = Strings.ResourceManager.GetString(key);
                if (!string.IsNullOrEmpty(text))
                {
                    SR.SetCustomString(key, text);
                }
            }
        }
        /// <summary>
        /// Builds the XML that LoadState parses. Titles and headers go through
        /// SecurityElement.Escape so quotes, ampersands and angle brackets keep the attributes well
        /// formed. For example, selected pane 0 with hItem 5 titled "Mail" gives `&lt;NavBar
        /// Selection="0"&gt;` followed by `&lt;Pane UniqueID="5" Index="0" Title="Mail"
        /// Visible="True" Enabled="True"&gt;`.
        /// </summary>
        public string SaveState()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("<NavBar Selection=\"").Append(SelectedIndex).Append("\">\n");
            for (int i = 0; i < Panes.Count; i++)
            {
                NavigationPane pane = Panes[i] as NavigationPane;
                sb.Append("    <Pane UniqueID=\"").Append(pane.hItem).Append("\" Index=\"").Append(i).Append("\" Title=\"").Append(SecurityElement.Escape(pane.Title))
                    .Append("\" Visible=\"").Append(pane.Visibility == Visibility.Visible).Append("\" Enabled=\"").Append(pane.IsEnabled).Append("\">\n");
                foreach (UIElement element in pane.Children)
                {
                    if (element is GroupSeparator)
                    {
                        GroupSeparator group = element as GroupSeparator;
                        sb.Append("        <Group Header=\"").Append(SecurityElement.Escape(Convert.ToString(group.Header))).Append("\" Expanded=\"").Append(group.IsExpanded).Append("\"/>\n");
                    }
                }
                sb.Append("    </Pane>\n");
            }
            sb.Append("</NavBar>\n");
            return sb.ToString();
        }

        /// <summary>
        /// Forwards only to the selected pane; panes that are not selected are not touched.
        /// </summary>
        public void SetNativeControlVisible(bool visible)
        {
            AreNativeControlsVisible = visible;
            if (SelectedPane != null)
            {
                SelectedPane.SetNativeControlVisible(visible);
            }
        }

        /// <summary>
        /// Replays the snapshot taken in Loaded and discards the success flag. Before Loaded,
        /// initialState is null, so StringReader throws inside LoadState's try and the call simply
        /// returns false.
        /// </summary>
        public void RestoreState()
        {
            LoadState(initialState);
		}
		#endregion

		#region Private Member Variables

		/// <summary>
		/// Color.Empty means no colour has been set through this class, and the colour getters then
		/// fall back to Utils.
		/// </summary>
		Color backColor;
        Color foreColor;
        ControlList controls;
        double restoreWidth;
        string initialState;
        bool changingSelection;
        bool loaded;
        /// <summary>
        /// Internal, so it is visible across the assembly; true only during LoadState.
        /// </summary>
        internal bool loadingState;

        #endregion


        #region IControl Implementation
        #region Properties
        public string BaseTypeName { get; set; }
        [Browsable(false)]
        public double Bottom
        {
            // Derived from Top plus ActualHeight, and setting it moves Top without resizing. For
            // example, Top 10 with ActualHeight 40 reads as 50, and setting 100 moves Top to 60.
            get { return Top + ActualHeight; }
            set { Top = value - ActualHeight; }
        }
        [Browsable(false)]
        public ControlList Controls
        {
            get { return controls; }
        }
        public string StatusText { get; set; }
        [TypeConverter(typeof(ColorConverter))]
        [Browsable(false)]
        public Color BackColor
        {
            // Returns the cached colour when one was set through this class, otherwise the value
            // Utils reads from the element.
            get
            {
                if (!backColor.IsEmpty)
                {
                    return backColor;
                }
                return Utils.GetBackColor(this);
            }
            // Caches the colour for the getter and also applies it to the element.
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
        public Font Font
        {
            get { return Utils.GetFont(this); }
            set { Utils.SetFont(this, value); }
        }
        public bool FontUnderline { get; set; }
        public bool FontStrikethrough { get; set; }
        [TypeConverter(typeof(ColorConverter))]
        [Browsable(false)]
        public Color ForeColor
        {
            // Same caching scheme as BackColor: uses the stored colour first, otherwise what Utils
            // reports.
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
        int IControl.TabIndex { get { return TabIndex; } set { TabIndex = value; } }
        object IControl.ToolTip { get { return ToolTip; } set { ToolTip = value; } }
        [Browsable(false)]
        public IntPtr Handle
        {
            // There is no native window, so the handle is always IntPtr.Zero.
            get { return IntPtr.Zero; }
        }
        [Browsable(false)]
        public bool IsDisposed { get; set; }
        [Browsable(false)]
        public double Left
        {
            get { return Utils.GetLeft(this); }
            set { Utils.SetLeft(this, value); }
        }
        [Browsable(false)]
        public IControl ParentControl
        {
            get { return Utils.GetParentControl(this); }
            set { Utils.SetParentControl(this, value); }
        }
        [Browsable(false)]
        public Form ParentForm
        {
            // Resolved through Form.FindForm on each read, not stored.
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
        public double Top
        {
            get { return Utils.GetTop(this); }
            set { Utils.SetTop(this, value); }
        }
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
            DragDrop.DoDragDrop(this, value, effects);
        }
        /// <summary>
        /// Only sets IsDisposed; no resources or handlers are released.
        /// </summary>
        public void Dispose()
        {
            IsDisposed = true;
        }
        public Form FindForm()
        {
            return Elmerio.TD.Runtime.Wpf.Emulation.Form.FindForm(this);
        }
        public void Hide()
        {
            Visible = false;
        }
        public void Invalidate()
        {
            InvalidateVisual();
        }
        public void Select()
        {
            Utils.Select(this);
        }
        /// <summary>
        /// SetStyle, Refresh and Update do nothing here.
        /// </summary>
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

        #region Events
        /// <summary>
        /// Empty virtual hooks: this class does nothing in them, so any behaviour comes from
        /// overrides.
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
        public virtual void OnValidating(System.ComponentModel.CancelEventArgs args)
        {
        }
	    #endregion
	    #endregion
	    #endregion
    }
}
