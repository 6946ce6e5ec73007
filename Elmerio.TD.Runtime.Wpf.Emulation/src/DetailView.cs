/*
 * Adapts WPF GridView item preparation to the emulated ListView. Each row container's content is
 * the emulated ListViewItem, whose owning list supplies the context menu attached to the row.
 * DetailViewHideSelection then replaces the container style with one found by name, after base
 * preparation, so its style wins.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public class DetailView : GridView
    {
        private Style imageStyle;
        static DetailView()
        {
        }

        public DetailView()
        {
            if (!System.ComponentModel.DesignerProperties.GetIsInDesignMode(this))
            {
                // The style lookup is skipped in the designer.
                imageStyle = ListView.FindStyle("ImageListViewItem");
            }
        }
        protected override void PrepareItem(System.Windows.Controls.ListViewItem wpfItem)
        {
            // The container's content has to be the emulated item; the owning list is reached
            // through it.
            ListViewItem lvItem = wpfItem.Content as ListViewItem;
            ListView lview = lvItem.ListView;

            base.PrepareItem(wpfItem);

            wpfItem.ContextMenu = lview.PopupMenu;
        }
    }

    internal class DetailViewHideSelection : DetailView
    {
        private Style itemStyle;
        internal DetailViewHideSelection()
        {
            itemStyle = ListView.FindStyle("ListItemWithHideSelectionTemplate");
        }
        protected override void PrepareItem(System.Windows.Controls.ListViewItem item)
        {
            base.PrepareItem(item);
            // Assigned after base.PrepareItem so it overrides any style set during base
            // preparation.
            item.Style = itemStyle;
        }
    }
}
