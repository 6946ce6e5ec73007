/*
 * Exposes a WPF context menu through the IMenuItem interface: MenuItems, the indexer, Count and
 * RemoveAt all work directly on the inherited Items collection. Enabled maps to IsEnabled, while
 * Text, Checked and Tag are plain stored values. Insert builds an ImageMenuItem from a text and
 * tag and places it at the given position.
 */
using System;
using System.Windows;
using System.Windows.Controls;

using Elmerio.TD.Common;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public class ElmerioContextMenu : ContextMenu, IMenuItem
    {
        static ElmerioContextMenu()
        {
            // Uses the stock ContextMenu style as this subclass's default style, so it renders
            // like a plain context menu.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(ElmerioContextMenu), new FrameworkPropertyMetadata(typeof(ContextMenu)));
        }

        public ElmerioContextMenu() : base() { }

        /// <summary>
        /// Elmerio Interface
        /// </summary>
        public ItemCollection MenuItems { get { return Items; } }
        public string Text { get; set; }
        public bool Enabled { get { return IsEnabled; } set { IsEnabled = value; } }
        public bool Checked { get; set; }
        public bool IsMenu { get { return true; } }
        public object Tag { get; set; }

        /// <summary>
        /// The getter yields null for any item at that position that does not implement IMenuItem.
        /// </summary>
        public IMenuItem this[int idx] { get { return Items[idx] as IMenuItem; } set { Items[idx] = value; } }
        public int Count { get { return Items.Count; } }

        public void RemoveAt(int idx)
        {
            Items.RemoveAt(idx);
        }
        /// <summary>
        /// Insert a menu item into a menu.
        /// </summary>
        /// <param name="idx">Index to insert at</param>
        /// <param name="text">Text for menu item</param>
        /// <param name="tag">Tag for menu item</param>
        public IMenuItem Insert(int idx, string text, object tag)
        {
            ImageMenuItem mi = new ImageMenuItem();
            mi.Text = text;
            mi.Tag = tag;
            Items.Insert(idx, mi);
            return mi;
        }
    }
}
