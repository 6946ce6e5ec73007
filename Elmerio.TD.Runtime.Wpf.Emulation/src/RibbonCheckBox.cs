/*
 * Shows a checkable leaf menu item as a ribbon toggle button and keeps the two in step. The
 * constructor takes the item's image, or blank placeholders when it has none, and binds IsEnabled
 * to the item. The copy constructor builds a new button on the same item. Clicks and matched
 * mnemonics both end in OnClick, which pushes IsChecked to the item and then raises the item's
 * Click. The Text setter writes to the template's text block once the template is applied, and to
 * base.Text before that, and always writes back to the item.
 */
using System;


using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;


using Telerik.Windows.Controls;
using Elmerio.TD.Common;


namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>
    /// Toggle button for a checkable leaf menu item. The check state is pushed to the menu item on
    /// every click.
    /// </summary>
    internal class RibbonCheckBox : RadRibbonToggleButton, IMenuItem, IThemeable
    {
        private ImageMenuItem item;
        private TextBlock textBlock;
        private bool large;

        public RibbonCheckBox()
        { }

        public RibbonCheckBox(ImageMenuItem item, bool large)
            : this()
        {
            ImageSource source = item.ImageSource;
            // The style is looked up by DefaultStyleKey in the application resources; when no
            // match is found, the as-cast leaves Style null.
            Style = System.Windows.Application.Current.TryFindResource(DefaultStyleKey) as Style;
            LargeImage = source != null ? source : Ribbon._blank32;
            SmallImage = source != null ? source : Ribbon._blank16;
            this.item = item;
            // large is stored only for cloning; unlike RibbonButton, Size is never set from it
            // here.
            this.large = large;
            IsAutoSize = true;
            CollapseToSmall = CollapseThreshold.Auto;
            CollapseToMedium = CollapseThreshold.None;
            // Because the menu item is the binding source, enabling or disabling the item updates
            // this button without further calls.
            SetBinding(IsEnabledProperty, new Binding("IsEnabled") { Source = item });
        }

        internal RibbonCheckBox(RibbonCheckBox that)
            : this(that.item, that.large)
        {
            // The copy shares item with the source, so toggling either button raises Click on the
            // same menu item.
            IsClone = true;
        }

        internal bool IsClone { get; set; }

        public void RefreshTheme()
        {
            if (DefaultStyleKey != null)
            {
                Style = System.Windows.Application.Current.TryFindResource(DefaultStyleKey) as Style;
            }
        }

        protected override void OnClick()
        {
            // base.OnClick toggles IsChecked first, so the item receives the new state before its
            // Click handlers run.
            base.OnClick();
            // IsChecked.Value throws if the toggle is ever in the indeterminate (null) state.
            item.IsChecked = IsChecked.Value;
            // The item is passed as the event source, so handlers on the menu item see an ordinary
            // menu click.
            item.RaiseEvent(new RoutedEventArgs(MenuItem.ClickEvent, item));
        }

        protected override void OnMouseDown(MouseButtonEventArgs arg)
        {
            item.DoOnPopup(arg);
            // Closes and forgets any drop-down left open, the same as RibbonButton.
            if (RibbonDropDownButton.opendItem != null)
            {
                if (RibbonDropDownButton.opendItem.IsOpen)
                {
                    RibbonDropDownButton.opendItem.IsOpen = false;
                }
                RibbonDropDownButton.opendItem = null;
            }
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // When "textRow1" is missing from the template, textBlock stays null and the Text
            // setter falls back to base.Text.
            textBlock = Template.FindName("textRow1", this) as TextBlock;
            if (textBlock != null)
            {
                RibbonConverter.SetText(textBlock, item.Text);
            }
        }

        #region IMenuItem Members


        /// <summary>
        /// Not called from RibbonGroup, which only dispatches mnemonics to RibbonButton.
        /// </summary>
        internal bool HandleMnemonic(System.Windows.Input.KeyEventArgs args)
        {
            // On a match, the click path runs as for a mouse click, so the check state flips and
            // the item is updated.
            if (item.MatchMnemonic(args))
            {
                Focus();
                OnClick();
                return true;
            }
            return false;
        }

        public bool Checked
        {
            get
            {
                return IsChecked.Value;
            }
            set
            {
                // This changes only the toggle state; item.IsChecked is not written and no Click
                // is raised, which happens only through OnClick.
                IsChecked = value;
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

        public bool IsMenu
        {
            get { return false; }
        }

        public object Tag { get; set; }

        public string Text
        {
            get
            {
                return item.Text;
            }
            set
            {
                // Before the template is applied, underscores are stripped: "_Bold" shows as
                // "Bold", while item.Text keeps "_Bold" for mnemonic matching.
                if (textBlock == null)
                {
                    base.Text = value != null ? value.Replace("_", "") : value;
                }
                else
                {
                    RibbonConverter.SetText(textBlock, value);
                }
                item.Text = value;
            }
        }

        /// <summary>
        /// As a leaf control it has no children: the indexer returns null, Count is 0, and RemoveAt
        /// and Insert do nothing.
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
