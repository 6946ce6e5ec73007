/*
 * Turns one ImageMenuItem into a ribbon group: checkable children without children become
 * RibbonCheckBox controls, other leaves RibbonButton, children with submenus RibbonDropDownButton,
 * and WPF separators Telerik separators. The controls go either straight into the group's Items or
 * into one RadCollapsiblePanel kept at Items[0], chosen from whether the group is top level and
 * whether its children include submenus or separators. AddItem, the indexer, Count, RemoveAt,
 * Insert, RefreshTheme and HandleMnemonics all look at the panel field to use the same collection.
 * A copy constructor rebuilds the same layout with cloned controls.
 */
using System;

using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

using Telerik.Windows.Controls;
using Elmerio.TD.Common;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    internal class RibbonGroup : RadRibbonGroup, IMenuItem, IThemeable
    {
        /// <summary>
        /// Non-null only in the collapsible layout, where it is Items[0] and holds every control.
        /// </summary>
        private RadCollapsiblePanel panel;
        private ImageMenuItem item;

        public RibbonGroup()
        {
            Style = System.Windows.Application.Current.TryFindResource(DefaultStyleKey) as Style;
            // Registers a single Large variant for the group.
            Variants.Add(new GroupVariant(this, RibbonGroupVariant.Large, 1));
            ResetTheme();
        }

        internal RibbonGroup(ImageMenuItem item, bool toplevel) : this()
        {
            this.item = item;
            Header = item.Text.Replace("_", "");
            bool hassubmenu = false;
            bool hasseparator = false;
            // Any ImageMenuItem child with children of its own sets hassubmenu.
            foreach (object child in item.Items)
            {
                if (child is ImageMenuItem)
                {
                    ImageMenuItem childItem = child as ImageMenuItem;
                    if (childItem.Items.Count != 0)
                    {
                        hassubmenu = true;
                        break;
                    }
                }
            }
            // Any child that is not an ImageMenuItem, such as a separator, sets hasseparator.
            foreach (object child in item.Items)
            {
                if (!(child is ImageMenuItem))
                {
                    hasseparator = true;
                    break;
                }
            }
            // && binds tighter than ||, so this is (toplevel && hassubmenu) || hasseparator; e.g.
            // a top-level item with a submenu child and no separator is large, while a nested one
            // is not and gets the panel.
            bool large = toplevel && hassubmenu || hasseparator;
            // The panel must be added before any control so AddItem finds it at Items[0].
            if (!large)
            {
                panel = new RadCollapsiblePanel();
                Items.Add(panel);
            }
            foreach (object child in item.Items)
            {
                if (child is ImageMenuItem)
                {
                    ImageMenuItem childItem = child as ImageMenuItem;
                    // Checkable leaves are tested before plain leaves, so a checkable item with no
                    // children becomes a check box, not a button.
                    if (childItem.Items.Count == 0 && childItem.IsCheckable)
                    {
                        AddItem(new RibbonCheckBox(childItem, large));
                    }
                    else if (childItem.Items.Count == 0)
                    {
                        AddItem(new RibbonButton(childItem, large));
                    }
                    else
                    {
                        AddItem(new RibbonDropDownButton(childItem, large));
                        hassubmenu = true;
                    }
                    childItem.ForceMnemonicToDisplay();
                }
                else if (child is System.Windows.Controls.Separator)
                {
                    AddItem(new Telerik.Windows.Controls.Separator());
                }
            }
        }

        /// <summary>
        /// Copies follow the source's layout: without a panel the controls are copied into Items,
        /// otherwise a new panel is added first so AddItem puts the copies inside it.
        /// </summary>
        internal RibbonGroup(RibbonGroup that) : this()
        {
            item = that.item;
            Header = that.Header;
            IsClone = true;
            if (that.panel == null)
            {
                foreach (UIElement child in that.Items)
                {
                    if (child is RibbonButton)
                    {
                        AddItem(new RibbonButton(child as RibbonButton));
                    }
                    else if (child is RibbonDropDownButton)
                    {
                        AddItem(new RibbonDropDownButton(child as RibbonDropDownButton));
                    }
                    else if (child is RibbonGroup)
                    {
                        AddItem(new RibbonGroup(child as RibbonGroup));
                    }
                    else if (child is Telerik.Windows.Controls.Separator)
                    {
                        AddItem(new Telerik.Windows.Controls.Separator());
                    }
                    else
                    {
                        // Every child that is not matched above is cast to RibbonCheckBox.
                        AddItem(new RibbonCheckBox(child as RibbonCheckBox));
                    }
                }
            }
            else
            {
                panel = new RadCollapsiblePanel();
                Items.Add(panel);
                foreach (UIElement child in that.panel.Children)
                {
                    if (child is RibbonButton)
                    {
                        AddItem(new RibbonButton(child as RibbonButton));
                    }
                    else if (child is RibbonDropDownButton)
                    {
                        AddItem(new RibbonDropDownButton(child as RibbonDropDownButton));
                    }
                    else if (child is RibbonGroup)
                    {
                        AddItem(new RibbonGroup(child as RibbonGroup));
                    }
                    else
                    {
                        AddItem(new RibbonCheckBox(child as RibbonCheckBox));
                    }
                }
            }
        }

        /// <summary>
        /// Resets this group's theme, then refreshes each IThemeable control in whichever
        /// collection holds them.
        /// </summary>
        public void RefreshTheme()
        {
            ResetTheme();
            if (panel == null)
            {
                foreach (UIElement child in Items)
                {
                    if (child is IThemeable)
                    {
                        (child as IThemeable).RefreshTheme();
                    }
                }
            }
            else
            {
                foreach (UIElement child in panel.Children)
                {
                    if (child is IThemeable)
                    {
                        (child as IThemeable).RefreshTheme();
                    }
                }
            }
        }

        /// <summary>
        /// Only RibbonButton controls are tried, in order; the first match clicks and ends the
        /// search, so a later button with the same mnemonic is not reached.
        /// </summary>
        internal bool HandleMnemonics(System.Windows.Input.KeyEventArgs args)
        {
            if (panel == null)
            {
                foreach (object child in Items)
                {
                    if (child is RibbonButton && (child as RibbonButton).HandleMnemonic(args))
                    {
                        return true;
                    }
                }
            }
            else
            {
                foreach (object child in panel.Children)
                {
                    if (child is RibbonButton && (child as RibbonButton).HandleMnemonic(args))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        #region IMenuItem Members

        /// <summary>
        /// Groups made with the parameterless constructor, as RibbonTab does for single leaf items,
        /// have no item: the getter returns an empty string and the setter does nothing.
        /// </summary>
        public string Text
        {
            get
            {
                if (item != null)
                {
                    return item.Text;
                }
                return "";
            }
            set
            {
                if (item != null)
                {
                    Header = value.Replace("_", "");
                    item.Text = value;
                }
            }
        }

        internal bool IsClone { get; set; }

        /// <summary>
        /// In the panel layout Items[0] is the same object as panel, since every constructor adds
        /// it before any control.
        /// </summary>
        internal void AddItem(UIElement item)
        {
            if (panel == null)
            {
                Items.Add(item);
            }
            else
            {
                (Items[0] as RadCollapsiblePanel).Children.Add(item);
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

        public bool Checked { get; set; }

        public bool IsMenu
        {
            get { return true; }
        }

        public object Tag { get; set; }

        /// <summary>
        /// idx counts controls in the active collection, so in the panel layout 0 is the first
        /// control, not the panel; entries that are not IMenuItem, such as separators, read as
        /// null.
        /// </summary>
        public IMenuItem this[int idx]
        {
            get
            {
                if (panel != null)
                {
                    return panel.Children[idx] as IMenuItem;
                }
                return Items[idx] as IMenuItem;
            }
            set
            {
                if (panel == null)
                {
                    Items[idx] = value as UIElement;
                }
                else
                {
                    panel.Children[idx] = value as UIElement;
                }
            }
        }

        /// <summary>
        /// Counts the controls, not the panel itself, when the panel layout is in use.
        /// </summary>
        public int Count
        {
            get
            {
                if (panel != null)
                {
                    return panel.Children.Count;
                }
                return Items.Count;
            }
        }

        /// <summary>
        /// Like the indexer, this works on the panel's controls when a panel exists.
        /// </summary>
        public void RemoveAt(int idx)
        {
            if (panel != null)
            {
                panel.Children.RemoveAt(idx);
                return;
            }
            Items.RemoveAt(idx);
        }

        /// <summary>
        /// Adds a bare ImageMenuItem, not a ribbon control, at idx in the active collection and
        /// returns it.
        /// </summary>
        public IMenuItem Insert(int idx, string text, object tag)
        {
            ImageMenuItem itemIn = new ImageMenuItem();
            itemIn.Text = text;
            itemIn.Tag = tag;
            if (panel != null)
            {
                panel.Children.Insert(idx, itemIn);
                return itemIn;
            }
            Items.Insert(idx, itemIn);
            return itemIn;
        }
        #endregion
    }
}
