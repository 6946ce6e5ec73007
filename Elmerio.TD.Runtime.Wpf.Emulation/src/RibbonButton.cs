/*
 * Shows one ImageMenuItem as a ribbon button and sends clicks, mouse-downs and matched mnemonics
 * back to that item. Text is drawn through RibbonConverter into the template's textRow1 block once
 * OnApplyTemplate finds it, and goes to the base Text before that. A mouse-down also closes the
 * drop-down held in the static RibbonDropDownButton.opendItem and clears that shared field.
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
    public class RibbonButton : RadRibbonButton, IMenuItem, IThemeable
    {
        private ImageMenuItem item;
        private TextBlock textBlock;
        private bool large;

        public RibbonButton()
        { }

        /// <summary>
        /// A null item image falls back to Ribbon._blank32 and Ribbon._blank16; large picks the
        /// Large size, otherwise Medium.
        /// </summary>
        public RibbonButton(ImageMenuItem item, bool large)
            : this()
        {
            ImageSource source = item.ImageSource;
            Style = System.Windows.Application.Current.TryFindResource(DefaultStyleKey) as Style;
            SplitText = true;
            LargeImage = source!=null ? source : Ribbon._blank32;
            SmallImage = source!=null ? source : Ribbon._blank16;
            this.item = item;
            this.large = large;
            Size = large ? RibbonBar.ButtonSize.Large : RibbonBar.ButtonSize.Medium;
            IsAutoSize = true;
            CollapseToSmall = CollapseThreshold.Auto;
            CollapseToMedium = CollapseThreshold.None;
            // IsEnabled follows the item's IsEnabled through a binding, so disabling the
            // ImageMenuItem disables the button.
            SetBinding(IsEnabledProperty, new Binding("IsEnabled") { Source = item });
        }

        /// <summary>
        /// Builds a fresh button from the same item and size flag; both buttons then raise clicks
        /// on the shared item.
        /// </summary>
        internal RibbonButton(RibbonButton that)
            : this(that.item, that.large)
        {
            IsClone = true;
        }

        public void RefreshTheme()
        {
            if (DefaultStyleKey != null)
            {
                Style = System.Windows.Application.Current.TryFindResource(DefaultStyleKey) as Style;
            }
            // Black unless the theme name contains "Blue", in which case BLUE_BUTTON_BRUSH is
            // used.
            Foreground = (Application.Theme.IndexOf("Blue") == -1) ? Brushes.Black : RibbonConverter.BLUE_BUTTON_BRUSH;
        }

        internal bool IsClone { get; set; }

        /// <summary>
        /// base.OnClick is not called; the click is raised as MenuItem.ClickEvent on the
        /// ImageMenuItem so its handlers run.
        /// </summary>
        protected override void OnClick()
        {
            item.RaiseEvent(new RoutedEventArgs(MenuItem.ClickEvent, item));
        }

        /// <summary>
        /// Pressing this button closes and forgets any drop-down recorded by RibbonDropDownButton.
        /// </summary>
        protected override void OnMouseDown(MouseButtonEventArgs arg)
        {
            item.DoOnPopup(arg);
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
            textBlock = Template.FindName("textRow1", this) as TextBlock;
            if (textBlock != null)
            {
                RibbonConverter.SetText(textBlock, item.Text);
            }
        }

        #region IMenuItem Members

        /// <summary>
        /// Clicks and returns true only when the item's mnemonic matches;
        /// RibbonGroup.HandleMnemonics stops at the first true.
        /// </summary>
        internal bool HandleMnemonic(System.Windows.Input.KeyEventArgs args)
        {
            if (item.MatchMnemonic(args))
            {
                Focus();
                OnClick();
                return true;
            }
            return false;
        }

        public string Text
        {
            get
            {
                return item.Text;
            }
            set
            {
                // Before the template supplies textRow1 the base Text is used with underscores
                // removed, e.g. "_Open" shows as "Open"; the item keeps the raw text that the
                // getter returns.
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
        /// As a leaf it has no IMenuItem children: the indexer returns null and ignores writes,
        /// Count is 0, and RemoveAt and Insert do nothing.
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
