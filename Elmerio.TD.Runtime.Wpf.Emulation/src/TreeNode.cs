/*
 * A WPF TreeViewItem that acts as a WinForms-style tree node. Its header is a horizontal panel
 * holding a check box, an image, a label and an editor box, and only some of these are visible at
 * a time. When a node is added under another, its tree, level and indent are pushed down, and the
 * TreeView and Level setters carry them on through the whole subtree. The image shown depends on
 * the selection state and the tree's ImageSources, so it is worked out again whenever either
 * changes. Label editing runs from BeginEdit to EndEdit, which reports to the tree's
 * OnAfterLabelEdit; the tree may set CancelEdit to keep the old text.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>
    /// A node of the emulated tree view, used WinForms-style: Nodes, Parent, Index, the sibling
    /// links, image indices into the tree's image list, and an in-place label edit.
    /// </summary>
    public class TreeNode : TreeViewItem
    {
        /// <summary>
        /// Children are added in the order check box, image, label, editor, which fixes their
        /// left-to-right layout.
        /// </summary>
        private readonly StackPanel header = new StackPanel { Orientation = Orientation.Horizontal };
        /// <summary>
        /// Starts collapsed; it appears through CheckBoxes or when the node joins a tree whose
        /// CheckBoxes is on.
        /// </summary>
        private readonly CheckBox checkBox = new CheckBox { VerticalAlignment = VerticalAlignment.Center, Visibility = Visibility.Collapsed };
        /// <summary>
        /// Stays collapsed until ResolveImage finds a valid index into the tree's image list.
        /// </summary>
        private readonly Image image = new Image { Width = 16, Height = 16, Margin = new Thickness(0, 0, 3, 0), Visibility = Visibility.Collapsed };
        private readonly TextBlock textBlock = new TextBlock { VerticalAlignment = VerticalAlignment.Center };
        /// <summary>
        /// Visible only while IsEditing; the label is hidden for that time.
        /// </summary>
        private readonly TextBox textBox = new TextBox { Visibility = Visibility.Collapsed, MinWidth = 40 };
        private TreeView treeView;
        /// <summary>
        /// -1 means no image; a selectedImageIndex of -1 falls back to imageIndex.
        /// </summary>
        private int imageIndex = -1;
        private int selectedImageIndex = -1;
        /// <summary>
        /// OnItemsChanged reads this to give added children the next level.
        /// </summary>
        private int level;
        private bool isDropNode;

        public TreeNode()
        {
            header.Children.Add(checkBox);
            header.Children.Add(image);
            header.Children.Add(textBlock);
            header.Children.Add(textBox);
            Header = header;
            Editable = true;
            // Setting Checked in code does not raise Click, so only a user toggle reaches the
            // tree's OnAfterCheck.
            checkBox.Click += (s, e) =>
            {
                if (TreeView != null)
                    TreeView.OnAfterCheck(new TreeViewEventArgs(this, TreeViewAction.ByMouse));
            };
            textBox.KeyDown += (s, e) =>
            {
                // Enter commits and Escape cancels; marking the key handled keeps the tree item
                // from also acting on it.
                if (e.Key == Key.Enter) { EndEdit(false); e.Handled = true; }
                else if (e.Key == Key.Escape) { EndEdit(true); e.Handled = true; }
            };
            // Losing focus commits the edit; if the edit already ended, EndEdit returns at once.
            textBox.LostKeyboardFocus += (s, e) => EndEdit(false);
        }

        public TreeNode(string text) : this() { Text = text; }

        /// <summary>A node whose Name (any text, such as a path) differs from the label it shows.</summary>
        public TreeNode(string name, string text) : this(text) { Name = name; }

        /// <summary>The key of the node; unlike an element name it may be any text.</summary>
        public new string Name { get; set; }

        /// <summary>Whether this node shows a check box.</summary>
        public bool CheckBoxes
        {
            get { return checkBox.Visibility == Visibility.Visible; }
            set { checkBox.Visibility = value ? Visibility.Visible : Visibility.Collapsed; }
        }

        public string ToolTipText
        {
            get { return ToolTip as string; }
            // An empty string is stored as null, so no empty tooltip appears; the getter gives
            // null if ToolTip holds something other than a string.
            set { ToolTip = string.IsNullOrEmpty(value) ? null : value; }
        }

        public bool Enabled
        {
            get { return IsEnabled; }
            set { IsEnabled = value; }
        }

        /// <summary>Shows the label italic, bold and underlined as the flags say.</summary>
        public void SetFontFlags(bool italic, bool bold, bool underline)
        {
            textBlock.FontStyle = italic ? FontStyles.Italic : FontStyles.Normal;
            textBlock.FontWeight = bold ? FontWeights.Bold : FontWeights.Normal;
            textBlock.TextDecorations = underline ? System.Windows.TextDecorations.Underline : null;
        }

        public string Text
        {
            get { return textBlock.Text; }
            set { textBlock.Text = value; }
        }

        /// <summary>The editor of the label; it carries the label's colours while editing.</summary>
        public TextBox TextBox { get { return textBox; } }

        public TextDecorationCollection TextDecorations
        {
            get { return textBlock.TextDecorations; }
            set { textBlock.TextDecorations = value; }
        }

        /// <summary>The tree the node is in, set on every node when it joins a tree.</summary>
        public TreeView TreeView
        {
            get { return treeView; }
            set
            {
                treeView = value;
                // Joining a tree resets the check box to the tree's CheckBoxes setting, replacing
                // any per-node value; a null tree hides it.
                checkBox.Visibility = value != null && value.CheckBoxes ? Visibility.Visible : Visibility.Collapsed;
                // Image indices refer to the new tree's list, so the image must be worked out
                // again.
                ResolveImage();
                foreach (object item in Items)
                    if (item is TreeNode)
                        ((TreeNode)item).TreeView = value;
            }
        }

        public int Indent { get; set; }

        /// <summary>The depth of the node, 0 for a root node; its child nodes follow it.</summary>
        public int Level
        {
            get { return level; }
            set
            {
                level = value;
                // For example, setting 2 gives the children 3 and, through the recursion, the
                // grandchildren 4.
                foreach (object item in Items)
                    if (item is TreeNode)
                        ((TreeNode)item).Level = value + 1;
            }
        }

        /// <summary>A node added under this one joins its tree one level deeper.</summary>
        protected override void OnItemsChanged(System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            base.OnItemsChanged(e);
            if (e.NewItems != null)
                foreach (object item in e.NewItems)
                    if (item is TreeNode)
                    {
                        var node = (TreeNode)item;
                        // Because the Level and TreeView setters recurse, a subtree added in one
                        // step gets consistent values; under a level 1 node, the added node
                        // becomes 2 and its own children 3.
                        node.Indent = Indent;
                        node.Level = level + 1;
                        node.TreeView = treeView;
                    }
        }
        /// <summary>How often the selected node was clicked: the second click starts the label edit.</summary>
        public int ClickedCount { get; set; }
        public bool Editable { get; set; }
        public bool IsEditing { get; private set; }

        public bool Expanded
        {
            get { return IsExpanded; }
            set { IsExpanded = value; }
        }

        /// <summary>Marks the node a drag is over.</summary>
        public bool IsDropNode
        {
            get { return isDropNode; }
            set
            {
                isDropNode = value;
                textBlock.Background = value ? SystemColors.HighlightBrush : null;
            }
        }

        public bool Checked
        {
            get { return checkBox.IsChecked == true; }
            set { checkBox.IsChecked = value; }
        }

        public ItemCollection Nodes { get { return Items; } }

        /// <summary>
        /// Tries the generating container first, then the logical parent; a root node under a
        /// TreeView gets null, because the TreeView is not a TreeNode.
        /// </summary>
        public TreeNode ParentNode { get { return ItemsControl.ItemsControlFromItemContainer(this) as TreeNode ?? base.Parent as TreeNode; } }

        private ItemCollection Siblings
        {
            get
            {
                // The owner is the parent node, or the tree for a root node, or else any logical
                // ItemsControl parent.
                var owner = (ItemsControl)ParentNode ?? TreeView ?? base.Parent as ItemsControl;
                return owner == null ? null : owner.Items;
            }
        }

        /// <summary>The position among its siblings; -1 when not in a tree.</summary>
        public int Index
        {
            get
            {
                var siblings = Siblings;
                return siblings == null ? -1 : siblings.IndexOf(this);
            }
        }

        public TreeNode NextNode
        {
            get
            {
                var siblings = Siblings;
                int i = Index;
                // For example, with 3 siblings and index 2, 2 + 1 < 3 fails, so the last sibling
                // gets null.
                return siblings != null && i >= 0 && i + 1 < siblings.Count ? siblings[i + 1] as TreeNode : null;
            }
        }

        public TreeNode PrevNode
        {
            get
            {
                var siblings = Siblings;
                int i = Index;
                // The i > 0 test also rules out -1 for a node with no owner.
                return siblings != null && i > 0 ? siblings[i - 1] as TreeNode : null;
            }
        }

        /// <summary>The next node shown below this one, walking into expanded nodes.</summary>
        public TreeNode NextVisibleNode
        {
            get
            {
                // An expanded node with children goes to its first child.
                if (IsExpanded && Items.Count > 0)
                    return Items[0] as TreeNode;
                // Otherwise it climbs from this node through its ancestors and returns the first
                // following sibling; the last node shown gives null.
                for (TreeNode node = this; node != null; node = node.ParentNode)
                {
                    TreeNode next = node.NextNode;
                    if (next != null)
                        return next;
                }
                return null;
            }
        }

        public int GetNodeCount(bool includeSubTrees)
        {
            // Every item is counted, not only TreeNodes; for example, 2 children with 3 children
            // each give 2 + 3 + 3 = 8 with subtrees.
            int count = Items.Count;
            if (includeSubTrees)
                foreach (object item in Items)
                    if (item is TreeNode)
                        count += ((TreeNode)item).GetNodeCount(true);
            return count;
        }

        public void Expand() { IsExpanded = true; }
        public void Collapse() { IsExpanded = false; }

        public void ExpandAll()
        {
            // This node is expanded as well as each of its descendants.
            IsExpanded = true;
            foreach (object item in Items)
                if (item is TreeNode)
                    ((TreeNode)item).ExpandAll();
        }

        /// <summary>Takes the node out of its tree.</summary>
        public void Remove()
        {
            var siblings = Siblings;
            // A node with no owner is left as it is.
            if (siblings != null)
                siblings.Remove(this);
        }

        /// <summary>
        /// The value comes from the hash code; no window handle stands behind it.
        /// </summary>
        public IntPtr Handle { get { return new IntPtr(GetHashCode()); } }

        public int ImageIndex
        {
            get { return imageIndex; }
            set { imageIndex = value; ResolveImage(); }
        }

        public int SelectedImageIndex
        {
            get { return selectedImageIndex; }
            set { selectedImageIndex = value; ResolveImage(); }
        }

        public System.Drawing.Font NodeFont
        {
            get { return Utils.GetFont(textBlock); }
            set { Utils.SetFont(textBlock, value); }
        }

        public System.Drawing.Color ForeColor
        {
            get { return Utils.GetForeColor(this); }
            set { Utils.SetForeColor(this, value); }
        }

        public System.Drawing.Color BackColor
        {
            get { return Utils.ToColor(textBlock.Background); }
            set { textBlock.Background = Utils.ToBrush(value); }
        }

        /// <summary>Shows the image of the tree's image list that the node's state picks.</summary>
        private void ResolveImage()
        {
            // A selected node with selectedImageIndex 3 shows image 3; with -1, or when not
            // selected, it shows imageIndex.
            int index = IsSelected && selectedImageIndex >= 0 ? selectedImageIndex : imageIndex;
            var sources = TreeView == null ? null : TreeView.ImageSources;
            // No tree, no list, or an index out of range hides the image.
            bool has = sources != null && index >= 0 && index < sources.Count;
            image.Source = has ? sources[index] : null;
            image.Visibility = has ? Visibility.Visible : Visibility.Collapsed;
        }

        protected override void OnSelected(RoutedEventArgs e)
        {
            base.OnSelected(e);
            // Selection decides which index applies, so the image is worked out again.
            ResolveImage();
        }

        protected override void OnUnselected(RoutedEventArgs e)
        {
            base.OnUnselected(e);
            ResolveImage();
            // Leaving the node commits any edit still open.
            EndEdit(false);
        }

        protected override void OnExpanded(RoutedEventArgs e)
        {
            base.OnExpanded(e);
            // Expanded and Collapsed bubble up from descendants; the OriginalSource check makes
            // only the node that changed report to the tree.
            if (TreeView != null && e.OriginalSource == this)
                TreeView.OnAfterExpand(new TreeViewEventArgs(this, TreeViewAction.Expand));
        }

        protected override void OnCollapsed(RoutedEventArgs e)
        {
            base.OnCollapsed(e);
            if (TreeView != null && e.OriginalSource == this)
                TreeView.OnAfterCollapse(new TreeViewEventArgs(this, TreeViewAction.Collapse));
        }

        /// <summary>Gives the node the keyboard focus.</summary>
        public void DoSetFocus()
        {
            // While editing, focus goes to the editor so that typing reaches it.
            if (IsEditing) textBox.Focus();
            else Focus();
        }

        /// <summary>Shows the label in an editor.</summary>
        public void BeginEdit()
        {
            // Calls made while already editing, or on a node that is not Editable, are ignored.
            if (IsEditing || !Editable)
                return;
            IsEditing = true;
            textBox.Text = Text;
            // Falls back to the node's Foreground if the label has none.
            textBox.Foreground = textBlock.Foreground ?? Foreground;
            textBlock.Visibility = Visibility.Collapsed;
            textBox.Visibility = Visibility.Visible;
            textBox.SelectAll();
            // Focus is deferred to Input priority so that it runs after the editor, only just made
            // visible, is able to take focus.
            Dispatcher.BeginInvoke(new Action(() => textBox.Focus()), System.Windows.Threading.DispatcherPriority.Input);
        }

        /// <summary>Ends the label edit; the tree's handler may refuse the new text.</summary>
        public void EndEdit(bool cancel)
        {
            if (!IsEditing)
                return;
            // IsEditing is cleared first, so the LostKeyboardFocus that hiding the editor can
            // raise re-enters EndEdit and returns.
            IsEditing = false;
            // The count is reset so that a new edit again needs a fresh second click.
            ClickedCount = 0;
            textBox.Visibility = Visibility.Collapsed;
            textBlock.Visibility = Visibility.Visible;
            // On cancel the handler sees a null label with CancelEdit already true, so the text
            // stays; otherwise it sees the new text and can still refuse it.
            var args = new NodeLabelEditEventArgs(this, cancel ? null : textBox.Text);
            args.CancelEdit = cancel;
            if (TreeView != null)
                TreeView.OnAfterLabelEdit(args);
            if (!args.CancelEdit)
                Text = textBox.Text;
        }
    }
}
