/*
 * Shows an ImageMenuItem that has children as a ribbon drop-down button whose content is a
 * RadContextMenu built from those children, each becoming a RibbonMenuItem or a Telerik separator.
 * The static opendItem field, shared with RibbonButton, tracks the last opened drop-down: opening
 * a different one closes it first, and a RibbonButton mouse-down closes and clears it. Clicks and
 * mouse-downs run the base handling and are then forwarded to the ImageMenuItem.
 */
using System;

using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;


using Telerik.Windows.Controls;
using Elmerio.TD.Common;
using System.Windows.Data;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public class RibbonDropDownButton : RadRibbonDropDownButton, IMenuItem, IThemeable
    {
        private ImageMenuItem item;
        private bool large;
        /// <summary>
        /// Static, so one value is shared by every instance and by RibbonButton.
        /// </summary>
        internal static RibbonDropDownButton opendItem;

        public RibbonDropDownButton()
        { }

        public RibbonDropDownButton(ImageMenuItem item, bool large) : this()
        {
            ImageSource source = item.ImageSource;
            RadContextMenu menu = new RadContextMenu();
            Style = System.Windows.Application.Current.TryFindResource(DefaultStyleKey) as Style;
            // Goes through the Text setter below, which strips underscores; the ImageMenuItem's
            // own text is left unchanged.
            Text = item.Text;
            LargeImage = source != null ? source : Ribbon._blank32;
            SmallImage = source != null ? source : Ribbon._blank16;
            this.item = item;
            this.large = large;
            Size = large ? RibbonBar.ButtonSize.Large : RibbonBar.ButtonSize.Medium;
            IsAutoSize = true;
            CollapseToSmall = CollapseThreshold.Auto;
            CollapseToMedium = CollapseThreshold.None;
            DropDownContent = menu;
            SetBinding(IsEnabledProperty, new Binding("IsEnabled") { Source = item });
            // A child that is not a WPF Separator is passed to RibbonMenuItem cast with as to
            // ImageMenuItem.
            foreach (UIElement child in item.Items)
            {
                if (child is System.Windows.Controls.Separator)
                {
                    menu.Items.Add(new Telerik.Windows.Controls.Separator());
                }
                else
                {
                    menu.Items.Add(new RibbonMenuItem(child as ImageMenuItem));
                }
            }
            // DropDownOpening closes a different recorded drop-down, then DropDownOpened records
            // this one.
            DropDownOpened += new RoutedEventHandler(RibbonDropDownButton_DropDownOpened);
            DropDownOpening += new RoutedEventHandler(RibbonDropDownButton_DropDownOpening);
        }

        void RibbonDropDownButton_DropDownOpening(object sender, RoutedEventArgs e)
        {
            // Reopening the same button keeps it recorded; only a different one is closed.
            if (opendItem != null && opendItem != this)
            {
                opendItem.IsOpen = false;
                opendItem = null;
            }
        }

        void RibbonDropDownButton_DropDownOpened(object sender, RoutedEventArgs e)
        {
            opendItem = this;
        }

        internal RibbonDropDownButton(RibbonDropDownButton that) : this(that.item, that.large)
        {
            IsClone = true;
        }

        public void RefreshTheme()
        {
            if (DefaultStyleKey != null)
            {
                Style = System.Windows.Application.Current.TryFindResource(DefaultStyleKey) as Style;
            }
        }

        internal bool IsClone { get; set; }

        /// <summary>
        /// Unlike RibbonButton, the base click runs first.
        /// </summary>
        protected override void OnClick()
        {
            base.OnClick();
            item.RaiseEvent(new RoutedEventArgs(MenuItem.ClickEvent, item));
        }

        /// <summary>
        /// Unlike RibbonButton, this does not close the recorded drop-down.
        /// </summary>
        protected override void OnMouseDown(MouseButtonEventArgs arg)
        {
            base.OnMouseDown(arg);
            item.DoOnPopup(arg);
        }

        #region IMenuItem Members

        /// <summary>
        /// Returns the displayed text without underscores, not item.Text, and setting it does not
        /// update the item; a null value throws on Replace.
        /// </summary>
        public string Text
        {
            get
            {
                return base.Text;
            }
            set
            {
                base.Text = value.Replace("_", "");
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
        /// Leaf members: no children are reported.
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
