/*
 * Adapts the stock WPF list view to an item, column and view-mode API. Entries added to
 * ListViewItems are mirrored into the WPF Items collection, and each one gets a back-reference,
 * check-box and icon visibility, and resolved images. Entries in Columns are mirrored into two
 * GridViews, a normal one and one that hides selection. OnInitialized must run first: it takes the
 * markup GridView as the detail view, builds the icon and list views, rebuilds Columns from the
 * grid, and only then starts tracking column changes. ViewType and HideSelection together choose
 * one of eight view objects.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Windows.Controls;
using System.Windows;
using System.Windows.Data;
using System.Drawing;
using System.ComponentModel;


namespace Elmerio.TD.Runtime.Wpf.Emulation
{
	public class ListView : System.Windows.Controls.ListView, IControl {
		/// <summary>
		/// Observable, so that after initialization the owning ListView can mirror adds, removes
		/// and resets into its grid views. Add returns the new header so callers can set more on
		/// it, as OnInitialized does with GridViewColumn.
		/// </summary>
		public class ColumnHeaderCollection : ObservableCollection<ColumnHeader> {
			public ColumnHeader Add(string text, int width, HorizontalAlignment alignment) {
				ColumnHeader ch = new ColumnHeader();
				ch.Text = text;
				ch.Width = width;
				ch.TextAlign = alignment;
				Add(ch);
				return ch;
			}

			/// <summary>
			/// Uses left alignment.
			/// </summary>
			public ColumnHeader Add(string text, int width) {
				return Add(text, width, HorizontalAlignment.Left);
			}
		}


		/// <summary>
		/// Each change to either image list goes to PropertyChanged, which rebuilds the matching
		/// path list and re-resolves every item's images.
		/// </summary>
		public static DependencyProperty LargeImageListProperty = DependencyProperty.Register(
			"LargeImageList", typeof(ArrayList), typeof(ListView), new FrameworkPropertyMetadata(new ArrayList(), FrameworkPropertyMetadataOptions.AffectsRender, PropertyChanged));

		public static DependencyProperty SmallImageListProperty = DependencyProperty.Register(
			"SmallImageList", typeof(ArrayList), typeof(ListView), new FrameworkPropertyMetadata(new ArrayList(), FrameworkPropertyMetadataOptions.AffectsRender, PropertyChanged));


	
		SortOrder sorting;
		/// <summary>
		/// Holds the requested mode before initialization; OnInitialized applies it through
		/// ViewType once the view objects exist.
		/// </summary>
		View viewType = Elmerio.TD.Runtime.Wpf.Emulation.View.Details;
		SelectedIndexCollection selectedIndices;
		ListViewItem.ListViewItemCollection listviewItems;
		ColumnHeaderCollection columns = new ColumnHeaderCollection();
		ColumnHeaderStyle headerStyle = ColumnHeaderStyle.Clickable;
		/// <summary>
		/// Both path lists stay null until their image list property first changes.
		/// </summary>
		List<string> smallImagePaths;
		List<string> largeImagePaths;

		ControlList controls;
		bool hideSelection;
		bool showIcons;

		/// <summary>
		/// detailView is the GridView from markup, or one created in OnInitialized.
		/// detailViewHiddenSelection mirrors its columns so Details mode can switch selection
		/// display without losing columns.
		/// </summary>
		GridView detailView;
		GridView detailViewHiddenSelection;
		/// <summary>
		/// One pair of PlainViews per icon or list mode: the plain style and the hide-selection
		/// style. All are built in OnInitialized.
		/// </summary>
		PlainView listView;
		PlainView listViewHideSelection;
		PlainView smallIconView;
		PlainView smallIconViewHideSelection;
		PlainView largeIconView;
		PlainView largeIconViewHideSelection;
		/// <summary>
		/// Gates ViewType so it never assigns View before OnInitialized has created the view
		/// objects.
		/// </summary>
		bool initialized;
		bool checkBoxes;
		Color backColor;
		Color foreColor;
		string listValue;

		public event EventHandler Click;
		internal event EditEventHandler ValidatingEdit;


		static ListView() {
			// Points the default style key at the base ListView so the stock ListView theme style
			// applies, rather than a lookup keyed by this subclass.
			DefaultStyleKeyProperty.OverrideMetadata(typeof(ListView), new FrameworkPropertyMetadata(typeof(System.Windows.Controls.ListView)));
		}

		public ListView() {
			controls = new ControlList(this);
			selectedIndices = new SelectedIndexCollection(this);
			listviewItems = new ListViewItem.ListViewItemCollection(this);
			// In design mode items are not mirrored into Items, matching OnInitialized, which also
			// skips all setup there.
			if (!DesignerProperties.GetIsInDesignMode(this)) {
				listviewItems.CollectionChanged += ListViewItemsChanged;
			}	
			Application.InitializeStyle(this);
		}

		/// <summary>
		/// Builds a copy of another initialized ListView; that.detailView must already exist. Each
		/// detail column keeps its header, width and template but is rebound to Columns[i] by
		/// position. View type, popup menu, sort order, height, image lists and icon visibility are
		/// also carried over.
		/// </summary>
		internal ListView(ListView that) : this() {
			GridView gridView = new DetailView();

			for (int i = 0; i < that.detailView.Columns.Count; i++) {
				GridViewColumn tc = that.detailView.Columns[i];
				GridViewColumn column = new GridViewColumn();
				Binding binding = new Binding("Columns[" + i + "]");

				column.Header = tc.Header;
				column.Width = tc.Width;
				column.CellTemplate = tc.CellTemplate;
				column.DisplayMemberBinding = binding;
				gridView.Columns.Add(column);
			}
			View = gridView;
			// viewType is copied before initialization so OnInitialized applies it through
			// ViewType.
			viewType = that.viewType;
			PopupMenu = that.PopupMenu;

			// New SortDescription values are added, so later changes to one control's sort list
			// don't touch the other's.
			foreach (SortDescription sd in that.Items.SortDescriptions) {
				Items.SortDescriptions.Add(new SortDescription(sd.PropertyName, sd.Direction));
			}
			// Uses the laid-out height when the source has been measured and falls back to the
			// declared Height when ActualHeight is 0.
			Height = that.ActualHeight == 0 ? that.Height : that.ActualHeight;
			SmallImageList = that.SmallImageList;
			LargeImageList = that.LargeImageList;
			ShowIcons = that.ShowIcons;

			// This BeginInit/EndInit pair triggers OnInitialized, which adopts the new grid as
			// detailView and builds the other views.
			BeginInit();
			EndInit();
		}

		protected override void OnSelectionChanged(SelectionChangedEventArgs e) {
			// Copies WPF selection into each item's Selected flag before the base class raises
			// SelectionChanged, so handlers already see the updated flags.
			foreach (ListViewItem lvi in e.AddedItems) {
				lvi.Selected = true;
			}  
			foreach (ListViewItem lvi in e.RemovedItems) {
				lvi.Selected = false;
			}
			base.OnSelectionChanged(e);
		}


		/// <summary>
		/// Changes are applied to both detail views, whichever view is currently active.
		/// </summary>
		void ColumnsChanged(object sender, NotifyCollectionChangedEventArgs arg) {
			// Always edits detailView rather than the active View, so columns stay in step even
			// while an icon or list mode is shown.
			GridView gridView = detailView;

			if (arg.Action == NotifyCollectionChangedAction.Add) {
				foreach (ColumnHeader column in arg.NewItems) {
					GridViewColumn gridColumn = new GridViewColumn();
					int index = gridView.Columns.Count;
					// The cell binding index is the grid column count before the add. With two
					// existing columns a new one binds Columns[2]. Index 0 gets the label editor
					// template instead of a binding.
					Binding cellBinding = new Binding("Columns[" + index + "]");

					gridColumn.Header = column.Text;
					gridColumn.Width = column.Width;
					column.GridViewColumn = gridColumn;
					if (index == 0) {
						gridColumn.CellTemplate = FindDataTemplate("LabelEditorCellTemplate");
					}
					else {
						gridColumn.DisplayMemberBinding = cellBinding;
					}
					gridView.Columns.Add(gridColumn);

					// The hidden-selection column shares template and binding, so both detail
					// views show the same cells.
					GridViewColumn hiddenColumn = new GridViewColumn();
					hiddenColumn.Header = gridColumn.Header;
					hiddenColumn.Width = gridColumn.Width;
					hiddenColumn.CellTemplate = gridColumn.CellTemplate;
					hiddenColumn.DisplayMemberBinding = gridColumn.DisplayMemberBinding;
					detailViewHiddenSelection.Columns.Add(hiddenColumn);
				}
			}
			else if (arg.Action == NotifyCollectionChangedAction.Remove) {
				foreach (ColumnHeader column in arg.OldItems) {
					// The index is read before removal so the column at the same position can be
					// dropped from the hidden view. If the header's grid column isn't found (index
					// -1), the hidden view is left as is.
					int index = gridView.Columns.IndexOf(column.GridViewColumn);
					gridView.Columns.Remove(column.GridViewColumn);
					if (index >= 0) {
						detailViewHiddenSelection.Columns.RemoveAt(index);
					}
				}
			}
			else if (arg.Action == NotifyCollectionChangedAction.Reset) {
				// Only Add, Remove and Reset are acted on.
				gridView.Columns.Clear();
				detailViewHiddenSelection.Columns.Clear();
			}
		}

		void ListViewItemsChanged(object sender, NotifyCollectionChangedEventArgs arg) {
			if (arg.Action == NotifyCollectionChangedAction.Add) {
				foreach (ListViewItem item in arg.NewItems) {
					// Each added item gets the owner reference, the current check-box and icon
					// settings and its images, then is appended to Items in order.
					item.ListView = this;
					item.CheckBoxVisibility = checkBoxes ? Visibility.Visible : Visibility.Collapsed;
					item.IconVisibility = showIcons ? Visibility.Visible : Visibility.Collapsed;
					item.ResolveImages(smallImagePaths, largeImagePaths);
					Items.Add(item);
				}
			}

			else if (arg.Action == NotifyCollectionChangedAction.Remove) {
				foreach (ListViewItem item in arg.OldItems) {
					Items.Remove(item);
				}
			}

			else if (arg.Action == NotifyCollectionChangedAction.Reset) {
				// On reset, Items is cleared and refilled from whatever ListViewItems holds at
				// that moment.
				Items.Clear();
				foreach (ListViewItem item in ListViewItems) {
					Items.Add(item);
				}
			}
		}

		internal void OnColumnClick(GridViewColumnHeader header) {
			// The active View must be a GridView here. The clicked header is matched by reference
			// to find its zero-based column, which is passed to the overridable hook. If no column
			// matches, nothing is raised.
			GridView gridView = View as GridView;

			for (int i = 0; i < gridView.Columns.Count; i++) {
				if (gridView.Columns[i] == header.Column) {
					OnColumnClick(new ColumnClickEventArgs(i));
					break;
				}
			}
		}

		/// <summary>
		/// Empty hook for subclasses; receives the column index found above.
		/// </summary>
		public virtual void OnColumnClick(ColumnClickEventArgs args) {
		}


		protected override void OnInitialized(EventArgs arg) {

			if (! DesignerProperties.GetIsInDesignMode(this)) {
				initialized = true;
				// If markup set no view, detailView is null and a one-column grid is created
				// below.
				detailView = (GridView)View;
				detailViewHiddenSelection = new DetailViewHideSelection();
				listView = new PlainView(FindStyle("IconListItemTemplate"));
				listViewHideSelection = new PlainView(FindStyle("IconListItemHideSelectionTemplate"));
				smallIconView = new PlainView(FindStyle("SmallIconListItemTemplate"));
				smallIconViewHideSelection = new PlainView(FindStyle("SmallIconListItemHideSelectionTemplate"));
				largeIconView = new PlainView(FindStyle("LargeIconListItemTemplate"));
				largeIconViewHideSelection = new PlainView(FindStyle("LargeIconListItemHideSelectionTemplate"));
				// Replaces the collection, dropping any headers added before initialization. The
				// change handler is attached only at the end, so this rebuild doesn't add grid
				// columns twice.
				columns = new ColumnHeaderCollection();

				// 'Autogenerate' a detailview column in case the ListView has no columns
				if (detailView == null) {
					GridViewColumn column = new GridViewColumn();
					Binding binding = new Binding();

					binding.Path = new PropertyPath("Columns[0]");
					column.Header = string.Empty;
					// Fills the control less 8 units: a Width of 200 gives a 192-wide column.
					column.Width = Width - 8;
					column.DisplayMemberBinding = binding;
					View = detailView = new DetailView();
					HeaderStyle = ColumnHeaderStyle.None;
					detailView.Columns.Add(column);
				}
				DataTemplate labelTemplate = FindDataTemplate("LabelEditorCellTemplate");

				//first column should contain edit texts
				if (detailView.Columns.Count != 0) {
					GridViewColumn gc = new GridViewColumn();
					GridViewColumn existGc = detailView.Columns[0];

					gc.Width = existGc.Width;
					gc.Header = existGc.Header;
					gc.CellTemplate = labelTemplate;
					detailView.Columns.RemoveAt(0);
					detailView.Columns.Insert(0, gc);
				}

				// Set up columns
				foreach (GridViewColumn gc in detailView.Columns) {
					GridViewColumn detailCol = new GridViewColumn();
					Binding binding = gc.DisplayMemberBinding as Binding;

					detailCol.Header = gc.Header;
					detailCol.Width = gc.Width;
					detailCol.CellTemplate = gc.CellTemplate;
					
					if (binding != null) {
						Binding newBinding = new Binding();
						newBinding.Path = binding.Path;
						
						detailCol.DisplayMemberBinding = newBinding;
					}			
					detailViewHiddenSelection.Columns.Add(detailCol);
					// Non-string headers become null text, and the width is truncated: 120.7
					// becomes 120.
					columns.Add(gc.Header as string, (int) gc.Width, HorizontalAlignment.Left).GridViewColumn = gc;
				}
				// The HeaderStyle setter did nothing while detailView was null, so a non-default
				// style set earlier is applied now.
				if (headerStyle != ColumnHeaderStyle.Clickable) {
					HeaderStyle = headerStyle;
				}
				// initialized is true at this point, so this assigns the real View for the stored
				// mode.
				ViewType = viewType;
				columns.CollectionChanged += ColumnsChanged;
			}
			base.OnInitialized(arg);
		}

		public virtual void OnSelectedIndexChanged(EventArgs arg) {
		}

		internal void OnValidatingEdit(EditEventArgs arg) {
			if (ValidatingEdit != null) {
				ValidatingEdit(this, arg);
			}
		}

		protected internal virtual void RaiseClickEvent(EventArgs arg) {
			// The handler is copied to a local so that a handler removed between the null check
			// and the call cannot leave the call on null.
			EventHandler ch = Click;

			if (ch != null) {
				ch (this, arg);
			}
		}

		private static void PropertyChanged(DependencyObject obj, DependencyPropertyChangedEventArgs arg) {
			// A new path list is built from the new ArrayList each time, then images are
			// re-resolved for every entry in Items.
			ListView lv = (ListView) obj;

			if (arg.Property == LargeImageListProperty) {
				ArrayList list = arg.NewValue as ArrayList;

				lv.largeImagePaths = new List<string>();
				Utils.SaveImages(list, lv.largeImagePaths);
				lv.ResolveImageIndices();
			}
			else if (arg.Property == SmallImageListProperty) {
				ArrayList list = arg.NewValue as ArrayList;
				
				lv.smallImagePaths = new List<string>();
				Utils.SaveImages(list, lv.smallImagePaths);			
				lv.ResolveImageIndices();
			}
		}

		/// <summary>
		/// A direct cast is used, so the active View must be a GridView (Details mode).
		/// </summary>
		[Browsable(false)]
		public bool AllowColumnReorder {
			get {
				GridView gridView = (GridView) View;

				return gridView.AllowsColumnReorder;
			}
			set {
				GridView gridView = (GridView) View;

				gridView.AllowsColumnReorder = value;
			}
		}

		/// <summary>
		/// Always reports true; assigned values are ignored.
		/// </summary>
		[Browsable(false)]
		public bool FullRowSelect {
			get {
				return true;
			}
			set {
			}
		}

		public bool HideSelection {
			get {
				return hideSelection;
			}
			set {
				if (value != hideSelection) {
					hideSelection = value;
					// Reassigning the current mode switches View to the hide-selection variant of
					// that mode, or back.
					ViewType = viewType;
				}
			}
		}

		/// <summary>
		/// Treats the value as comma-separated texts and replaces all items with one per piece. No
		/// trimming is done: "a, b" gives "a" and " b", and "a,,b" gives an empty-text middle item.
		/// Null or empty leaves the list empty.
		/// </summary>
		public string ListValue {
			get {
				return listValue;
			}
			set {
				listValue = value;
				if (!DesignerProperties.GetIsInDesignMode(this)) {
					listviewItems.Clear ();
					if (!String.IsNullOrEmpty (value)) {
						string [] items = value.Split(new char [] {','});
				
						foreach (string item in items) {
							listviewItems.Add (new ListViewItem(item));
						}
					}
				}
			}
		}

		[Browsable(false)]
		public ListViewItem.ListViewItemCollection ListViewItems {
			get {
				return listviewItems;
			}
		}

		public ColumnHeaderCollection Columns {
			get {
				return columns;
			}
		}

		public bool CheckBoxes {
			get {
				return checkBoxes;
			}
			set {
				// Updates existing items here; items added later get the setting in
				// ListViewItemsChanged. ShowIcons follows the same pattern.
				if (value != checkBoxes) {
					checkBoxes = value;
					foreach (ListViewItem item in ListViewItems) {
						item.CheckBoxVisibility = value ? Visibility.Visible : Visibility.Collapsed;
					}
				}
			}
		}

		internal System.Windows.Controls.ContextMenu PopupMenu { get; set; }

		public bool ShowIcons {
			get {
				return showIcons;
			}
			set {
				if (value != showIcons) {
					showIcons = value;
					foreach (ListViewItem item in ListViewItems) {
						item.IconVisibility = value ? Visibility.Visible : Visibility.Collapsed;
					}
				}
			}
		}

		/// <summary>
		/// The value is always stored, but it reaches only the main detail view's header container
		/// style, and only once detailView exists.
		/// </summary>
		public ColumnHeaderStyle HeaderStyle {
			get {
				return headerStyle;
			}
			set {
				headerStyle = value;
				if (detailView == null) {
					return;
				}
				if (value == ColumnHeaderStyle.None) {
					detailView.ColumnHeaderContainerStyle = FindStyle("HiddenGridViewColumnHeader");
				}
				else {
					detailView.ColumnHeaderContainerStyle = FindStyle(typeof(GridViewColumnHeader));
				}
			}
		}

		public bool GridLines { get; set; }

		[TypeConverter(typeof (IconListConverter))]
		public ArrayList LargeImageList {
			get {
				return (ArrayList) GetValue(LargeImageListProperty);
			}
			set {
				SetValue(LargeImageListProperty, value);
			}
		}

		/// <summary>
		/// Null until LargeImageList first changes; the same holds for SmallImagePaths.
		/// </summary>
		internal List<string> LargeImagePaths {
			get {
				return largeImagePaths;
			}
		}

		internal System.Windows.Point MouseDownPoint { get; set; }

		[TypeConverter(typeof(IconListConverter))]
		public ArrayList SmallImageList {
			get {
				return (ArrayList) GetValue(SmallImageListProperty);
			}
			set {
				SetValue(SmallImageListProperty, value);
			}
		}

		internal List<string> SmallImagePaths {
			get {
				return smallImagePaths;
			}
		}
		/// <summary>
		/// Only Multiple reads as true, so an Extended selection mode reports false.
		/// </summary>
		[Browsable(false)]
		public bool MultiSelect {
			get {
				return SelectionMode == SelectionMode.Multiple;
			}
			set {
				SelectionMode = value? SelectionMode.Multiple : SelectionMode.Single;
			}
		}

		public bool LabelEdit { get; set; }

		[Browsable(false)]
		public SelectedIndexCollection SelectedIndices {
			get {
				return selectedIndices;
			}
		}

		/// <summary>
		/// Builds a new collection on every read, so it is a snapshot of the current selection.
		/// </summary>
		public ListViewItem.ListViewItemCollection SelectedListItems {
			get {
				ListViewItem.ListViewItemCollection ret = new ListViewItem.ListViewItemCollection(this);

				foreach (ListViewItem item in SelectedItems) {
					ret.Add(item);
				}
				return ret;
			}
		}

		[Browsable(false)]
		public SortOrder Sorting {
			get {
				return sorting;
			}
			set {
				SortDescription sortDescription = new SortDescription();

				sorting = value;
				Items.SortDescriptions.Clear();
				switch (value) {
					case SortOrder.Ascending:
						sortDescription.Direction = ListSortDirection.Ascending;
						Items.SortDescriptions.Add(sortDescription);
						break;
					case SortOrder.Descending:
						sortDescription.Direction = ListSortDirection.Descending;
						Items.SortDescriptions.Add(sortDescription);
						break;
				}
			}
		}

		public ListViewItem TopItem { get; set; }

		/// <summary>
		/// Write-only. Scrolls the item at that index in Items into view; an index outside Items
		/// fails in the indexer.
		/// </summary>
		[Browsable(false)]
		public int TopIndex {
			set {
				ScrollIntoView(Items[value]);
			}
		}

		[Browsable(false)]
		public View ViewType {
			get {
				return viewType;
			}
			// Before initialization the value is only stored. The default branch covers LargeIcon
			// and any other value.
			set {
				viewType = value;
				if (initialized) {
					switch (value) {
						case Elmerio.TD.Runtime.Wpf.Emulation.View.SmallIcon:
							View = hideSelection ? smallIconViewHideSelection : smallIconView;
							break;

						case Elmerio.TD.Runtime.Wpf.Emulation.View.List:
							View = hideSelection ? listViewHideSelection : listView;
							break;

						case Elmerio.TD.Runtime.Wpf.Emulation.View.Details:
							View = hideSelection ? detailViewHiddenSelection : detailView;
							break;

						default:
							View = hideSelection ? largeIconViewHideSelection : largeIconView;
							break;
					}
				}
			}
		}
		
		/// <summary>
		/// Returns the first entry in ListViewItems order whose Text starts with the given text,
		/// using culture-sensitive, case-sensitive comparison: "Ap" matches "Apple". Items with
		/// null Text are skipped. Returns null if nothing matches.
		/// </summary>
		public ListViewItem FindItemWithText (string text) {
			foreach (ListViewItem item in ListViewItems) {
				if (item.Text != null && item.Text.StartsWith (text)) {
					return item;
				}
			}
			return null;
		}

		/// <summary>
		/// Returns the selected item only when the coordinates exactly equal MouseDownPoint, which
		/// is set outside this class. With MouseDownPoint (10,20), GetItemAt(10,20) gives
		/// SelectedItem and GetItemAt(10,21) gives null.
		/// </summary>
		public ListViewItem GetItemAt(int xpos, int ypos) {
			System.Windows.Point point = MouseDownPoint;
	
			if (xpos == point.X && ypos == point.Y) {
				return SelectedItem as ListViewItem;
			}
			else {
				return null;
			}
		}

		/// <summary>
		/// Removing and reinserting the primary sort description makes the collection view re-sort
		/// with unchanged criteria. With no descriptions it does nothing.
		/// </summary>
		public void Sort () {
			if (Items.SortDescriptions.Count != 0) {
				SortDescription collumnSorter = Items.SortDescriptions [0];

	            Items.SortDescriptions.RemoveAt(0);
        	    Items.SortDescriptions.Insert(0, collumnSorter);
			}
		}

		internal static Style FindStyle(object key) {
			// Looks up the current WPF application's resources. FindResource throws when the key
			// is absent; a resource that isn't a Style yields null.
			return System.Windows.Application.Current.FindResource(key) as Style;
		}

		internal static DataTemplate FindDataTemplate(object key) {
			return System.Windows.Application.Current.FindResource(key) as DataTemplate;
		}

		private void ResolveImageIndices() {
			// Walks the WPF Items collection, which ListViewItemsChanged keeps in step with
			// ListViewItems.
			foreach (ListViewItem item in Items) {
				item.ResolveImages(smallImagePaths, largeImagePaths);
			}
		}

		/// <summary>
		/// BeginUpdate and EndUpdate are no-ops.
		/// </summary>
		public void BeginUpdate () {
		}

		public void EndUpdate () {
		}

		public string BaseTypeName { get; set; }

		public string StatusText { get; set; }

		public bool FontUnderline { get; set; }

		public bool FontStrikethrough { get; set; }

		[Browsable(false)]
		public double Bottom {
			get {
				return Utils.GetBottom(this);
			}
			set {
				Utils.SetBottom(this, value);
			}
		}

		[Browsable(false)]
		public ControlList Controls {
			get {
				return controls;
			}
		}

		[Browsable(false)]
		[TypeConverter(typeof(ColorConverter))]
		public Color BackColor {
			get {
				// An unset field (Color.Empty) falls back to the color read from the control
				// through Utils. ForeColor works the same way.
				return backColor.IsEmpty ? Utils.GetBackColor(this) : backColor;
			}
			set {
				backColor = value;
				Utils.SetBackColor(this, value);
			}
		}

		[Browsable(false)]
		public bool Enabled {
			get {
				return Utils.GetEnabled(this);
			}
			set {
				Utils.SetEnabled(this, value);
			}
		}

		[Browsable(false)]
		public bool Focused { get; set; }

		[Browsable(false)]
		public Font Font {
			get {
				return Utils.GetFont(this);
			}
			set {
				Utils.SetFont(this, value);
			}
		}

		[Browsable(false)]
		[TypeConverter(typeof(ColorConverter))]
		public Color ForeColor {
			get {
				return foreColor.IsEmpty ? Utils.GetForeColor(this) : foreColor;
			}
			set {
				foreColor = value;
				Utils.SetForeColor(this, value);
			}
		}

		public string InternalName { get; set; }

		[Browsable(false)]
		public IntPtr Handle {
			get {
				// Always returns a zero handle.
				return new IntPtr(0);
			}
		}

		[Browsable(false)]
		public bool IsDisposed { get; set; }

		internal bool IsSortedByEditor {
			get {
				// True when the primary sort key is Text or Columns[0], the first column's value,
				// which the label editor template shows.
				if (Items.SortDescriptions.Count == 0) {
					return false;
				}
				else {
					string pname = Items.SortDescriptions[0].PropertyName;

					return pname.Equals("Text") || pname.Equals("Columns[0]");
				}
			}
		}

		[Browsable(false)]
		public double Left {
			get {
				return Utils.GetLeft(this);
			}
			set {
				Utils.SetLeft(this, value);
			}
		}

		[Browsable(false)]
		public IControl ParentControl {
			get {
				return Utils.GetParentControl(this);
			}
			set {
				Utils.SetParentControl(this, value);
			}
		}

		[Browsable(false)]
		public Form ParentForm {
			get {
				return FindForm();
			}
		}

		[Browsable(false)]
		public double Right {
			get {
				return Utils.GetRight(this);
			}
			set {
				Utils.SetRight(this,value);			
			}
		}

		[Browsable(false)]
		public System.Windows.Size Size {
			get {
				return Utils.GetSize(this);
			}
			set {
				Utils.SetSize(this, value);
			}
		}

		[Browsable(false)]
		public bool TabStop {
			get {
				return Utils.GetTabStop(this);
			}
			set {
				Utils.SetTabStop(this, value);
			}
		}

		[Browsable(false)]
		public virtual string Text {
			get {
				return Utils.GetText(this);
			}
			set {
				Utils.SetText(this, value);
			}
		}

		[Browsable(false)]
		public double Top {
			get {
				return Utils.GetTop(this);
			}
			set {
				Utils.SetTop(this, value);
			}
		}

		[Browsable(false)]
		public bool Visible {
			get {
				return Utils.GetVisible(this);
			}
			set {
				Utils.SetVisible(this, value);
			}
		}

		public void BringToFront() {
			Utils.BringToFront (this);
		}

		public void DoDragDrop(object value, DragDropEffects effects) {
			DragDrop.DoDragDrop(this, value, effects);
		}

		public void Dispose() {
			// Only sets the flag; nothing is released.
			IsDisposed = true;
		}

		public Form FindForm() {
			return Form.FindForm(this);
		}

		public void Hide() {
			Visible = false;
		}

		public void Invalidate () {
		}

		public void Select() {
			Utils.Select(this);
		}
		
		protected void SetStyle(ControlStyles flag, bool value) {
		}

		public void Refresh() {
		}

		public void Show() {
			Visible = true;
		}

		public void Update() {
		}

		/// <summary>
		/// These input, focus, drag and validation hooks are empty and are not called from this
		/// class; subclasses may override them.
		/// </summary>
		public virtual void OnClick(EventArgs e) {
		}

		public virtual void OnDragDrop(DragEventArgs arg) {
		}

		public virtual void OnDragEnter(DragEventArgs arg) {
		}
		
		public virtual void OnDragLeave(DragEventArgs arg) {
		}

		public virtual void OnDragStart(DragEventArgs arg) {
		}
		
		public virtual void OnDragOver(DragEventArgs arg) {
		}
		
		public virtual void OnGotFocus(EventArgs arg) {
		}
		
		public virtual void OnEnter(EventArgs arg) {
		}

		public virtual void OnGiveFeedback(GiveFeedbackEventArgs gfbevent) {
		}
		
		public virtual void OnLeave(EventArgs arg) {
		}
		
		public virtual void OnLostFocus(EventArgs arg) {
		}
		
		public virtual void OnKeyDown(KeyEventArgs args) {
		}
		
		public virtual void OnKeyPress(KeyEventArgs args) {
		}
		
		public virtual void OnKeyUp(KeyEventArgs args) {
		}
		
		public virtual void OnMouseDown(MouseEventArgs arg) {
		}
		
		public virtual void OnMouseEnter(EventArgs arg) {
		}
		
		public virtual void OnMouseMove(MouseEventArgs arg) {
		}
		
		public virtual void OnMouseUp(MouseEventArgs arg) {
		}
		
		public virtual void OnDoubleClick(EventArgs arg) {
		}
		
		public virtual void OnQueryContinueDrag(QueryContinueDragEventArgs args) {
		}
		
		public virtual void OnValidating(System.ComponentModel.CancelEventArgs args) {
		}

		/// <summary>
		/// Explicit interface members that map onto the inherited WPF TabIndex and ToolTip
		/// properties.
		/// </summary>
		int IControl.TabIndex {
			get {
				return TabIndex;
			}
			set {
				TabIndex = value;
			}
		}

		object IControl.ToolTip {
			get {
				return this.ToolTip;
			}
			set {
				this.ToolTip = value;
			}
		}
	}
}
