/*
 * Adapts a WPF TreeView to the IControl and ITextControl surface so program code can drive it like
 * a classic form tree. This class pushes per-node state down recursively into the TreeNode items:
 * a back reference, indent, level, foreground and text decorations. It does so on initialize, on
 * load, when items are added, and when Indent, Sorted or ForeColor change. Selection changes call
 * OnAfterSelect and raise AfterSelect, except while the SelectedNode setter deselects the old node
 * under the clearingOld guard. The ImageList property keeps a parallel list of ImageSources in
 * step with it. Expanded state round-trips as a ';'-separated string through SaveExpandedItems and
 * RestoreExpandedItems.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Elmerio.TD.Common;
using Color = System.Drawing.Color;
using Image = System.Drawing.Image;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
  public class TreeView : System.Windows.Controls.TreeView, ITextControl, IControl, ILoaded
  {
    static TreeView()
    {
      DefaultStyleKeyProperty.OverrideMetadata(typeof(TreeView), new FrameworkPropertyMetadata(typeof(System.Windows.Controls.TreeView)));
    }

    /// <summary>
    /// All five properties default to false or null, request a re-render on change, and share the
    /// PropertyChanged callback. Of these five, only ImageList changes do any work there.
    /// </summary>
    public static DependencyProperty HideSelectionProperty = DependencyProperty.Register("HideSelection", typeof(bool), typeof(TreeView), new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.AffectsRender, PropertyChanged));
    public static DependencyProperty ShowNodeToolTipsProperty = DependencyProperty.Register("ShowNodeToolTips", typeof(bool), typeof(TreeView), new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.AffectsRender, PropertyChanged));
    public static DependencyProperty CheckBoxesProperty = DependencyProperty.Register("CheckBoxes", typeof(bool), typeof(TreeView), new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.AffectsRender, PropertyChanged));
    public static DependencyProperty HotTrackingProperty = DependencyProperty.Register("HotTracking", typeof(bool), typeof(TreeView), new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.AffectsRender, PropertyChanged));
    public static DependencyProperty ImageListProperty = DependencyProperty.Register("ImageList", typeof(ObservableCollection<object>), typeof(TreeView), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.AffectsRender, PropertyChanged));

    private bool sorted;
    private int indent;
    /// <summary>
    /// Holds one ImageSource per ImageList entry in the same order, so index i in one matches index
    /// i in the other.
    /// </summary>
    private List<ImageSource> imageSources = new List<ImageSource>();
    private ControlList controls;
    /// <summary>
    /// Color.Empty in these three fields means never set, which makes the matching getters fall
    /// back to Utils.
    /// </summary>
    private Color backColor;
    private Color foreColor;
    private Color borderColor;
    /// <summary>
    /// The node currently flagged as the drop target; the DropNode setter keeps the flag on exactly
    /// this node.
    /// </summary>
    private TreeNode dropNode;
    /// <summary>
    /// True only while the SelectedNode setter deselects the old node; OnSelectedItemChanged skips
    /// its events while it is set.
    /// </summary>
    private bool clearingOld;
    /// <summary>
    /// A single collection that InitializeNode hands to every node, so nodes share the same
    /// instance.
    /// </summary>
    private TextDecorationCollection textDecorations;

    public TreeView()
    {
      this.controls = new ControlList(this);
      Application.InitializeStyle(this);
      // Overrides the registered default of false, so new trees show node tooltips.
      ShowNodeToolTips = true;
      UseDefaultFonts = true;
    }

    public delegate void KeyEventHandler(object sender, KeyEventArgs e);

    /// <summary>A point no press gives: marks that no drag start point is held.</summary>
    public static readonly System.Windows.Point InvalidPoint = new System.Windows.Point(double.MinValue, double.MinValue);

    /// <summary>Set when the program has asked for the focus index, so a promotion may act on the focused node.</summary>
    public bool VisListGetFocusIndx { get; set; }

    /// <summary>
    /// AfterSelect is raised from OnSelectedItemChanged. NodeMouseDoubleClick and KeyPress are
    /// raised only through the Raise methods below.
    /// </summary>
    public event EventHandler AfterSelect;
    public event EventHandler NodeMouseDoubleClick;
    public event KeyEventHandler KeyPress;

    /// <summary>
    /// Rebuilds the whole list on any change to the collection, which keeps the indexes aligned.
    /// Every entry must be a System.Drawing.Image for the foreach cast to succeed.
    /// </summary>
    private void ImageListChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
    {
      this.imageSources.Clear();
      foreach (Image image in ImageList)
      {
        this.imageSources.Add(Utils.GetImageSource(image));
      }
    }

    /// <summary>
    /// Runs at load time to apply the tree's Foreground and decorations to every existing node.
    /// </summary>
    public void Loaded()
    {
      InitializeTreeItems();
    }

    public virtual void OnAfterCollapse(TreeViewEventArgs arg)
    {
    }

    public virtual void OnAfterLabelEdit(NodeLabelEditEventArgs arg)
    {
    }

    public virtual void OnAfterExpand(TreeViewEventArgs arg)
    {
    }

    public virtual void OnAfterCheck(TreeViewEventArgs arg)
    {
    }

    public virtual void OnAfterSelect(TreeViewEventArgs arg)
    {
    }

    protected override void OnInitialized(EventArgs arg)
    {
      base.OnInitialized(arg);
      // Only top-level nodes get Level 0 and Indent here. SetTreeView sets the back reference on
      // the whole subtree.
      foreach(TreeNode subNode in Items)
      {
        SetTreeView(subNode);
        subNode.Indent = this.Indent;
        subNode.Level = 0;
        subNode.TreeView = this;
      }
    }

    protected override void OnItemsChanged(System.Collections.Specialized.NotifyCollectionChangedEventArgs arg)
    {
      base.OnItemsChanged(arg);
      // Only added top-level nodes are set up, including the foreground and decoration pass;
      // removed nodes keep their settings.
      if (arg.NewItems != null)
      {
        foreach (TreeNode subNode in arg.NewItems)
        {
          SetTreeView(subNode);
          subNode.Indent = this.Indent;
          subNode.Level = 0;
          subNode.TreeView = this;
          InitializeNode(subNode);
        }
      }
    }

    public virtual void OnNodeMouseClick(TreeViewEventArgs args)
    {
    }

    protected override void OnSelectedItemChanged(RoutedPropertyChangedEventArgs<Object> e)
    {
      base.OnSelectedItemChanged(e);
      if (!clearingOld)
      {
        // SelectedNode can be null here when the selection was cleared, so handlers must accept a
        // null node.
        OnAfterSelect(new TreeViewEventArgs(SelectedNode));
        if (AfterSelect != null)
          AfterSelect(this, new EventArgs());
      }
    }

    private static void PropertyChanged(DependencyObject obj, DependencyPropertyChangedEventArgs arg)
    {
      TreeView tree = obj as TreeView;
      // The old collection is unhooked so it no longer refreshes this tree. The image list is then
      // rebuilt right away, because no CollectionChanged fires for a replaced collection.
      if (arg.Property == ImageListProperty)
      {
        ObservableCollection<object> old = arg.OldValue as ObservableCollection<object>;
        ObservableCollection<object> cur = arg.NewValue as ObservableCollection<object>;
        if (old != null)
          old.CollectionChanged -= new System.Collections.Specialized.NotifyCollectionChangedEventHandler(tree.ImageListChanged);
        if (cur != null)
          cur.CollectionChanged += new System.Collections.Specialized.NotifyCollectionChangedEventHandler(tree.ImageListChanged);
        tree.imageSources.Clear();
        if (cur != null)
        {
          foreach (Image image in cur)
          {
            tree.imageSources.Add(Utils.GetImageSource(image));
          }
        }
      }
      else if (arg.Property == SelectedItemProperty)
      {          
        // Resets the click counter on both the node losing and the node gaining selection.
        if (arg.OldValue != null)
          (arg.OldValue as TreeNode).ClickedCount = 0;
        if (arg.NewValue != null)
          (arg.NewValue as TreeNode).ClickedCount = 0;
      }
    }

    /// <summary>
    /// The Raise methods are protected internal so code outside the class, such as the nodes, can
    /// fire the events. Nothing happens when there are no subscribers.
    /// </summary>
    protected internal virtual void RaiseKeyPress(KeyEventArgs arg)
    {
      if (KeyPress != null)
        KeyPress(this, arg);
    }

    protected internal virtual void RaiseNodeMouseDoubleClick(System.EventArgs arg)
    {
      if (NodeMouseDoubleClick != null)
        NodeMouseDoubleClick(this, arg);
    }

    /// <summary>
    /// Moves focus to the selected node when there is one, otherwise to the tree itself.
    /// </summary>
    internal void DoSetFocus()
    {
      if(SelectedNode == null)
        this.Focus();
      else
        SelectedNode.DoSetFocus();
    }

    public void Select(bool arg1, bool arg2)
    {
    }

    public void BeginUpdate()
    {
    }

    /// <summary>
    /// CollapseAll and ExpandAll walk every level, not only the roots.
    /// </summary>
    public void CollapseAll()
    {
      foreach(TreeNode node in Items)
      {
        SetExpanded(node, false);
      }
    }

    public void EndUpdate()
    {
    }

    public void ExpandAll()
    {
      foreach(TreeNode node in Items)
      {
        SetExpanded(node, true);
      }
    }

    /// <summary>
    /// Counts the node plus all its descendants. For example, a node with two children, one of
    /// which has a child, counts as 4.
    /// </summary>
    private int GetNodeCount(TreeNode node)
    {
      int count = 1;
      foreach(TreeNode subNode in node.Items)
      {
        count += GetNodeCount(subNode);
      }
      return count;
    }

    /// <summary>
    /// With two roots whose subtrees count 4 and 1, true returns 5 and false returns 2.
    /// </summary>
    public int GetNodeCount(bool includeSubtrees)
    {
      if (includeSubtrees)
      {
        int count = 0;
        foreach (TreeNode node in Items)
        {
          count += GetNodeCount(node);
        }
        return count;
      }
      else
        return Items.Count;
    }

    public bool CheckBoxes
    {
      get { return (bool)GetValue(CheckBoxesProperty); }
      set { SetValue(CheckBoxesProperty, value); }
    }

    public TreeNode DropNode
    {
      get
      {
        return this.dropNode;
      }
      // Clears the flag on the previous node before marking the new one. Null simply clears it.
      set
      {
        if (dropNode != null)
          dropNode.IsDropNode = false;
        dropNode = value;
        if (dropNode != null)
          dropNode.IsDropNode = true;
      }
    }

    [Browsable(false)]
    public bool FullRowSelect { get; set; }

    public bool HideSelection
    {
      get { return (bool)GetValue(HideSelectionProperty); }
      set { SetValue(HideSelectionProperty, value); }
    }

    public bool HotTracking
    {
      get { return (bool)GetValue(HotTrackingProperty); }
      set { SetValue(HotTrackingProperty, value); }
    }

    [Browsable(false)]
    [TypeConverter(typeof(ObservableIconListConverter))]
    public ObservableCollection<System.Object> ImageList
    {
      get { return (ObservableCollection<System.Object>)GetValue(ImageListProperty); }
      set { SetValue(ImageListProperty, value); }
    }

    internal List<ImageSource> ImageSources
    {
      get 
      {
        return this.imageSources;
      }
    }

    [Browsable(false)]
    public int Indent
    {
      get
      {
        return this.indent;
      }
      set
      {
        this.indent = value;
        SetIndent(Items, value);
      }
    }

    public ItemCollection Nodes
    {
      get
      {
        return this.Items;
      }
    }

    [Browsable(false)]
    public TreeNode SelectedNode
    {
      get
      {
        // SelectedItem is cast to TreeNode, so it must always be a TreeNode or null.
        if (SelectedItem != null)
        return ((TreeNode)SelectedItem);
        return null;
      }

      set
      {
        // The old node is deselected under the clearingOld guard. A null value only clears the
        // old selection.
        if (SelectedItem != null)
        {
          // While this is set, OnSelectedItemChanged skips OnAfterSelect and AfterSelect, so the
          // deselection alone reports no selection.
          this.clearingOld = true;
          (SelectedItem as TreeNode).IsSelected = false;
          this.clearingOld = false;
        }
        if (value == null)
          return;
        value.IsSelected = true;
        // BringIntoView is queued on the dispatcher rather than called inline, so it runs after
        // the current work finishes.
        Dispatcher.BeginInvoke(new Action(() => { value.BringIntoView(); }));
      }
    }

    public bool ShowNodeToolTips
    {
      get { return (bool)GetValue(ShowNodeToolTipsProperty); }
      set { SetValue(ShowNodeToolTipsProperty, value); }
    }

    /// <summary>
    /// FontUnderline and FontStrikethrough set this to false; nothing else in this class reads it.
    /// </summary>
    public bool UseDefaultFonts { get; set; }

    [Browsable(false)]
    public bool Sorted
    {
      get 
      { 
        return this.sorted; 
      }
      set
      {
        this.sorted = value;
        SetSorted(Items, value);
      }
    }

    public TextDecorationCollection TextDecorations
    {
      get { return this.textDecorations; }
      set { this.textDecorations = value; }
    }

    #region Protected Methods

    /// <summary>
    /// The recursive pass pushes the tree's Foreground brush and its TextDecorations collection
    /// into every node.
    /// </summary>
    protected virtual void InitializeTreeItems()
    {
      foreach (TreeNode node in Items)
      {
        InitializeNode(node);
      }
    }

    #endregion
    #region Private Methods
    private void InitializeNode(TreeNode node)
    {
      node.Foreground = Foreground;
      node.TextDecorations = this.TextDecorations;
      foreach (TreeNode subNode in node.Items)
      {
        InitializeNode(subNode);
      }
    }

    /// <summary>
    /// This sets the node's TextBox foreground, unlike InitializeNode, which sets the node's own
    /// Foreground.
    /// </summary>
    private void SetNodeForeground(TreeNode node)
    {
      node.TextBox.Foreground = Foreground;
      foreach (TreeNode subNode in node.Items)
      {
        SetNodeForeground(subNode);
      }
    }

    private void SetExpanded(TreeNode node, Boolean expanded)
    {
      node.IsExpanded = expanded;
      foreach (TreeNode subNode in node.Items)
      {
        SetExpanded(subNode, expanded);
      }
    }

    /// <summary>
    /// Takes the first sibling whose Text matches. If several siblings share a text, only the first
    /// is restored.
    /// </summary>
    private TreeNode RestoreExpandedItem(ItemCollection items, string text)
    {
      foreach (TreeNode item in items)
      {
        if (item.Text == text)
        {
          item.Expanded = true;
          return item;
        }
      }
      return null;
    }

    /// <summary>
    /// The state string has the form "2;A;1;B;0;C;0": two expanded roots, A with one expanded child
    /// B (which has none), and C with none. This is the string SaveExpandedItems returns.
    /// </summary>
    public void RestoreExpandedItems(string state)
    {
      string[] values = state.Split(';');
      RestoreExpandedItems(Items, values, 0);
    }

    /// <summary>
    /// Collapses this level first so only saved nodes end up expanded. A non-numeric entry at index
    /// stops restoring here. Items is null below a saved node that no longer exists: its data is
    /// read past. Returns the index after this level's data.
    /// </summary>
    private int RestoreExpandedItems(ItemCollection items, string[] state, int index)  
    {
      // First collapse any expanded nodes
      if (items != null)
      {
        foreach (TreeNode treeNode in items)
        {
          treeNode.Expanded = false;
        }
      }

      int count;
      // Returning state.Length also ends every enclosing loop, because their index < state.Length
      // test then fails.
      if (index >= state.Length || !int.TryParse(state[index], out count))
        return state.Length;
      // Now expand those nodes that were expanded when save state
      index++;
      // Tracing "2;A;1;B;0;C;0": the root count is 2. A is read at index 1, and its sub-level
      // (count 1, B, then 0) ends at index 5. C is read at index 5, and its zero count ends at 7.
      for (int i = 0; i < count && index < state.Length; i++)
      {
        // Restores one saved node, then its own child data, and continues after that data.
        TreeNode match = items != null ? RestoreExpandedItem(items, state[index]) : null;
        index = RestoreExpandedItems(match != null ? match.Items : null, state, index + 1);
      }
      return index;
    }

    public String SaveExpandedItems()
    {
      StringBuilder builder = new StringBuilder();
      int count = SaveExpandedItems(Items, builder);
      return count.ToString() + ";" + builder.ToString();
    }

    /// <summary>
    /// Returns the number of expanded nodes at this level. Each node's children are written into a
    /// separate builder first, so the child count can be placed before the child entries.
    /// </summary>
    private int SaveExpandedItems(ItemCollection items, StringBuilder builder)
    {
      int count = 0;
      foreach (TreeNode treeNode in items)
      {
        if (treeNode.Expanded)
        {
          StringBuilder nb = new StringBuilder();
          int sc = SaveExpandedItems(treeNode.Items, nb);
          // Separators go only between entries at the same level; the caller adds the one after
          // the leading count.
          if (builder.Length != 0)
            builder.Append(";");
          // Each entry is the text and then the child count; the child entries follow that count,
          // separated by ';'.
          builder.Append(treeNode.Text).Append(";").Append(sc);
          if (nb.Length != 0)
            builder.Append(";").Append(nb);
          count++;
        }
      }
      return count;
    }

    private void SetIndent(ItemCollection items, int indent)
    {
      foreach (TreeNode subNode in items)
      {
        subNode.Indent = indent;
        SetIndent(subNode.Items, indent);
      }
    }

    private void SetSorted(ItemCollection items, bool sorted)
    {
      SortDescription desc = new SortDescription();      
      desc.Direction = ListSortDirection.Ascending;
      SetSorted(items, sorted, desc);
    }

    /// <summary>
    /// Sort descriptions are cleared first, so switching to false removes sorting at every level.
    /// </summary>
    private void SetSorted(ItemCollection items, bool sorted, SortDescription desc)
    {
      items.SortDescriptions.Clear();
      if (sorted)
        items.SortDescriptions.Add(desc);
      foreach (TreeNode subNode in items)
      {
        SetSorted(subNode.Items, sorted, desc);
      }
    }

    /// <summary>
    /// Sets the back reference on the node and its whole subtree.
    /// </summary>
    private void SetTreeView(TreeNode node)
    {
      node.TreeView = this;
      foreach (TreeNode n in node.Items)
      {
        SetTreeView(n);
      }
    }
    #endregion

    #region Obsolete

    public void ResumeLayout()
    {
    }

    public void SuspendLayout()
    {
    }

    #endregion

    public String BaseTypeName { get; set; }

    public string StatusText { get; set; }

    /// <summary>
    /// The getter always returns false. Each true assignment appends another underline to the
    /// shared collection and turns off UseDefaultFonts; false does nothing. Nodes pick up the
    /// change only on a later InitializeNode pass.
    /// </summary>
    public bool FontUnderline 
    { 
      get 
      { 
        return false; 
      } 
      set 
      {
        if (value == true)
        {
          if (this.textDecorations == null)
            this.textDecorations = new TextDecorationCollection();
          TextDecoration decoration = new TextDecoration();
          decoration.Location = TextDecorationLocation.Underline;
          this.textDecorations.Add(decoration);
          UseDefaultFonts = false;
        }
      } 
    }

    /// <summary>
    /// Works like FontUnderline, but appends a strikethrough decoration instead.
    /// </summary>
    public bool FontStrikethrough 
    { 
      get
      { 
        return false;
      } 
      set 
      {
        if (value == true)
        {
          if (this.textDecorations == null)
            this.textDecorations = new TextDecorationCollection();
          TextDecoration decoration = new TextDecoration();
          decoration.Location = TextDecorationLocation.Strikethrough;
          this.textDecorations.Add(decoration);
          UseDefaultFonts = false;
        }
      } 
    }

    public string TextInternal { get; set; }


    #region IControl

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

    /// <summary>
    /// The list created in the constructor with this tree as its owner.
    /// </summary>
    [Browsable(false)]
    public ControlList Controls
    {
      get
      {
        return this.controls;
      }
    }

    int IControl.TabIndex
    {
      get { return this.TabIndex; }
      set { this.TabIndex = value; }
    }

    object IControl.ToolTip
    {
      get { return this.ToolTip; }
      set { this.ToolTip = value; }
    }

    [Browsable(false)]
    [TypeConverter(typeof(System.Drawing.ColorConverter))]
    public Color BackColor
    {
      get
      {
        // A fresh tree holds Color.Empty, so it reports whatever Utils reads from the control
        // until a color is assigned.
        if (!this.backColor.IsEmpty)
          return this.backColor;
        return Utils.GetBackColor(this);
      }
      set
      {
        this.backColor = value;
        Utils.SetBackColor(this, value);
      }
    }

    [Browsable(false)]
    [TypeConverter(typeof(System.Drawing.ColorConverter))]
    public Color BorderColor
    {
      get
      {
        if (!this.borderColor.IsEmpty)
          return this.borderColor;
        return Utils.GetBorderColor(this);
      }
      set
      {
        this.borderColor = value;
        Utils.SetBorderColor(this, value);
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

    [Browsable(false)]
    [TypeConverter(typeof(System.Drawing.ColorConverter))]
    public Color ForeColor
    {
      get
      {
        if (!this.foreColor.IsEmpty)
          return this.foreColor;
        return Utils.GetForeColor(this);
      }
      set
      {
        this.foreColor = value;
        Utils.SetForeColor(this, value);
        // Besides the tree itself, the new foreground is pushed into every node's TextBox at all
        // depths.
        foreach(TreeNode node in this.Items)
          SetNodeForeground(node);
      }
    }

    public String InternalName { get; set; }

    [Browsable(false)]
    public IntPtr Handle
    {
      // Always zero.
      get { return (IntPtr)0; }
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
    new public System.Windows.Size Size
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

    [Browsable(false)]
    new public virtual String Text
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

    public void DoDragDrop(object value, System.Windows.DragDropEffects effects)
    {
      try
      {
        // Any exception from the drag operation is swallowed, so the caller gets no sign that the
        // drag failed.
        DragDrop.DoDragDrop(this, value, effects);
      }
      catch
      {
      }
    }

    public void Dispose()
    {
      // Only the flag is set; nothing is released.
      IsDisposed = true;
    }

    public Form FindForm()
    {
      return Form.FindForm(this);
    }

    public void Hide()
    {
      // Hide and Show just toggle Visible through Utils.
      this.Visible = false;
    }

    /// <summary>
    /// Invalidate, Refresh, Update and SetStyle have empty bodies; calls are accepted and change
    /// nothing.
    /// </summary>
    public void Invalidate()
    {
    }

    public void Select()
    {
      Utils.Select(this);
    }

    protected void SetStyle(ControlStyles flag, Boolean value)
    {
    }

    public void Refresh()
    {
    }

    public void Show()
    {
      this.Visible = true;
    }

    public void Update()
    {
    }

    /// <summary>
    /// None of these empty virtual hooks is called anywhere in this class, so overriding one has an
    /// effect only if other code invokes it.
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

    public virtual void OnGotFocus(System.EventArgs arg)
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
  }
}
