/*
 * Mirrors an ImageMenuItem and its whole submenu tree as Telerik menu items for a ribbon
 * drop-down. The constructor copies header, icon and an IsEnabled binding, then builds a
 * RibbonMenuItem for each child recursively, turning WPF separators into Telerik separators.
 * Clicks and mouse-downs run the base handling before being forwarded to the source item, and Text
 * reads and writes the item's text while the header shows it without underscores.
 */
using System;

using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;


using Telerik.Windows.Controls;
using Elmerio.TD.Common;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public class RibbonMenuItem : RadMenuItem, IMenuItem, IThemeable
    {
        private ImageMenuItem item;

        public RibbonMenuItem()
        { }

        public RibbonMenuItem(ImageMenuItem item)
            : this()
        {
            Style = System.Windows.Application.Current.TryFindResource(DefaultStyleKey) as Style;
            this.item = item;
            Header = item.Text.Replace("_", "");
            Icon = item.Icon;
            SetBinding(IsEnabledProperty, new Binding("IsEnabled") { Source = item });
            // Recursion builds every submenu level at construction.
            foreach (UIElement child in item.Items)
            {
                if (child is System.Windows.Controls.Separator)
                {
                    Items.Add(new Telerik.Windows.Controls.Separator());
                }
                else
                {
                    Items.Add(new RibbonMenuItem(child as ImageMenuItem));
                }
            }
        }

        /// <summary>
        /// Rebuilds the whole subtree from the same ImageMenuItem; unlike the other copy
        /// constructors it leaves IsClone false.
        /// </summary>
        internal RibbonMenuItem(RibbonMenuItem that)
            : this(that.item)
        { }

        public void RefreshTheme()
        {
            if (DefaultStyleKey != null)
            {
                Style = System.Windows.Application.Current.TryFindResource(DefaultStyleKey) as Style;
            }
        }

        internal bool IsClone { get; set; }

        #region IMenuItem Members

        /// <summary>
        /// The getter returns the raw text with underscores; e.g. setting "_Save" shows "Save" and
        /// stores "_Save" in the item.
        /// </summary>
        public string Text
        {
            get
            {
                return item.Text;
            }
            set
            {
                Header = value.Replace("_", "");
                item.Text = value;
            }
        }

        protected override void OnClick()
        {
            base.OnClick();
            item.RaiseEvent(new RoutedEventArgs(MenuItem.ClickEvent, item));
        }

        protected override void OnMouseDown(MouseButtonEventArgs arg)
        {
            base.OnMouseDown(arg);
            item.DoOnPopup(arg);
        }

        public bool Checked { get; set; }

        public bool Enabled
        {
            get
            {
                return IsEnabled;
            }
            set
            {
                IsEnabled = value;
            }
        }

        public bool IsMenu
        {
            get { return false; }
        }

        public object Tag { get; set; }

        /// <summary>
        /// Reports no IMenuItem children even when Items holds submenu entries built in the
        /// constructor.
        /// </summary>
        public IMenuItem this[int idx]
        {
            get
            {
                return null;
            }
            set
            {
            }
        }

        public int Count
        {
            get { return 0; }
        }

        public void RemoveAt(int idx)
        {
        }

        public IMenuItem Insert(int idx, string text, object tag)
        {
            return null;
        }
        #endregion
    }
}
