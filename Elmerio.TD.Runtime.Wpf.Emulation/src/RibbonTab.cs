/*
 * Builds a ribbon tab from a top-level ImageMenuItem: each child with children of its own becomes
 * a RibbonGroup, and each leaf child gets a parameterless RibbonGroup holding one large
 * RibbonCheckBox or RibbonButton. The header is a TextBlock filled through RibbonConverter, the
 * tab's IsEnabled is bound to the item, and the form argument is set as ParentForm on each
 * ImageMenuItem child. Keyboard handling is split: SelectIfMatchMnemonic selects the tab when its
 * own mnemonic matches, and HandleMnemonics hands the key to each group until one handles it.
 */
using System;
using System.Collections.Generic;
using System.Linq;


using System.Windows.Controls;
using System.Windows.Media;


using Telerik.Windows.Controls;
using Elmerio.TD.Common;
using System.Windows.Input;
using System.Windows;
using System.Windows.Data;


namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    internal class RibbonTab : RadRibbonTab, IMenuItem, IThemeable
    {
        private Form form;
        private ImageMenuItem item;
        private TextBlock textBlock;

        public RibbonTab(Form form)
        {
            ResetTheme();
        }

        public RibbonTab(Form form, ImageMenuItem item) : this(form)
        {
            this.item = item;
            textBlock = new TextBlock();
            Header = textBlock;
            // Shifts the header text 2 units left and up.
            textBlock.RenderTransform = new TranslateTransform(-2, -2);
            RibbonConverter.SetText(textBlock, item.Text);
            SetBinding(IsEnabledProperty, new Binding("IsEnabled") { Source = item });

            // Children that are not ImageMenuItem, such as separators, add nothing.
            foreach (object child in item.Items)
            {
                if (child is ImageMenuItem)
                {
                    ImageMenuItem childItem = child as ImageMenuItem;
                    // A leaf gets a group of its own, so construction puts only RibbonGroup
                    // objects in Items, which the copy constructor's foreach casts every entry to.
                    if (childItem.Items.Count == 0)
                    {
                        RibbonGroup group = new RibbonGroup();
                        Items.Add(group);
                        if (childItem.IsCheckable)
                        {
                            group.Items.Add(new RibbonCheckBox(childItem, true));
                        }
                        else
                        {
                            group.Items.Add(new RibbonButton(childItem, true));
                        }
                        childItem.ForceMnemonicToDisplay();
                    }
                    else
                    {
                        Items.Add(new RibbonGroup(childItem, true));
                    }
                    childItem.ParentForm = form;
                }
            }
        }

        protected override void OnPreviewMouseDown(MouseButtonEventArgs e)
        {
            base.OnPreviewMouseDown(e);
        }

        /// <summary>
        /// A clone binds IsEnabled only when the source has an item, then copies its header and
        /// groups.
        /// </summary>
        internal RibbonTab(RibbonTab that)
            : this(that.form)
        {
            if (that.item != null)
            {
                item = that.item;
                SetBinding(IsEnabledProperty, new Binding("IsEnabled") { Source = item });
            }
            if (that.Header is TextBlock)
            {
                TextBlock original = that.Header as TextBlock;
                // Inlines are copied by a XamlWriter and XamlReader round trip because an inline
                // can belong to one text block at a time; the textBlock field stays null here, so
                // RefreshTheme does not recolour this header.
                TextBlock clone = new TextBlock();
                // Copies of the inlines of the original text block are added to the clone.
                foreach (System.Windows.Documents.Inline inline in new List<System.Windows.Documents.Inline>(original.Inlines))
                {
                    clone.Inlines.Add((System.Windows.Documents.Inline)System.Windows.Markup.XamlReader.Parse(System.Windows.Markup.XamlWriter.Save(inline)));
                }
                Header = clone;
            }
            else
            {
                Header = that.Header;
            }
            IsClone = true;

            // Each group is deep-copied through the RibbonGroup copy constructor.
            foreach (RibbonGroup group in that.Items)
            {
                Items.Add(new RibbonGroup(group));
            }
        }

        /// <summary>
        /// Null is ignored.
        /// </summary>
        internal void AddItem(UIElement item)
        {
            if (item == null)
            {
                return;
            }
            Items.Add(item);
        }

        internal bool IsClone { get; set; }

        public void RefreshTheme()
        {
            ResetTheme();
            if (textBlock != null)
            {
                // Same rule as RibbonButton: black unless the theme name contains "Blue".
                textBlock.Foreground = (Application.Theme.IndexOf("Blue") == -1) ? Brushes.Black : RibbonConverter.BLUE_TAB_BRUSH;
            }
            // Only items that are a RibbonGroup are refreshed.
            foreach (RibbonGroup group in Items.OfType<RibbonGroup>())
            {
                group.RefreshTheme();
            }
        }

        #region IMenuItem Members

        internal bool HandleMnemonics(System.Windows.Input.KeyEventArgs args)
        {
            // Groups are asked in order and the first that handles the key ends the search.
            foreach (RibbonGroup group in Items.OfType<RibbonGroup>())
            {
                if (group.HandleMnemonics(args))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Selects the tab without raising a click; item must be set.
        /// </summary>
        internal bool SelectIfMatchMnemonic(System.Windows.Input.KeyEventArgs args)
        {
            if (item.MatchMnemonic(args))
            {
                IsSelected = true;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Stores the raw text in the item, then renders it into the header through
        /// RibbonConverter.
        /// </summary>
        public string Text
        {
            get
            {
                return item.Text;
            }
            set
            {
                item.Text = value;
                RibbonConverter.SetText(textBlock, value);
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

        public IMenuItem this[int idx]
        {
            get
            {
                return Items[idx] as IMenuItem;
            }
            set
            {
                Items[idx] = value as UIElement;
            }
        }

        public int Count
        {
            get { return Items.Count; }
        }

        public void RemoveAt(int idx)
        {
            Items.RemoveAt(idx);
        }

        /// <summary>
        /// Inserts a bare ImageMenuItem, not a RibbonGroup, at idx and returns it.
        /// </summary>
        public IMenuItem Insert(int idx, string text, object tag)
        {
            ImageMenuItem itemIn = new ImageMenuItem();
            itemIn.Text = text;
            itemIn.Tag = tag;
            Items.Insert(idx, itemIn);
            return itemIn;
        }
        #endregion
    }
}
