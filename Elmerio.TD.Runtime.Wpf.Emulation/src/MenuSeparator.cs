/*
 * Adapts a WPF Separator to the IMenuItem contract so a separator can sit in a menu item list.
 * Enabled and Tag pass through to the element, while text, check state and child-item members are
 * fixed stubs, so a separator has no text, is never checked and has no children.
 */
using System.Windows.Controls;
using Elmerio.TD.Common;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
	public class MenuSeparator:Separator, IMenuItem
    {
        public string Text
        {
            get
            {
                return string.Empty;
            }
            set
            {
            }
        }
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
        public bool Checked
        {
            get
            {
                return false;
            }
            set
            {
            }
        }

        public bool IsMenu
        {
            get { return false; }
        }

        /// <summary>
        /// Has no child items, so reads yield null and writes are ignored; Insert likewise adds
        /// nothing and returns null.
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
        object IMenuItem.Tag
        {
            get
            {
                return this.Tag;
            }
            set
            {
                this.Tag = value;
            }
        }
    }
}
