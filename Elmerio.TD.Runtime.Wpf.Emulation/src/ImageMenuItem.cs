using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using Elmerio.TD.Common;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>
    /// A menu item with an image, a SAL text ('&amp;' marks the access key), a keyboard shortcut
    /// and the form it belongs to. Items of the MDI window menu are cloned into the parent's menu.
    /// </summary>
    public class ImageMenuItem : MenuItem, IMenuItem
    {
        private string text;
        private object image;

        public ImageMenuItem()
        {
            SubmenuOpened += (s, e) =>
            {
                if (e.OriginalSource == this)
                    OnPopup(e);
            };
        }

        /// <summary>A copy of the item that raises the original's click.</summary>
        public ImageMenuItem(ImageMenuItem source)
        {
            ClonedFrom = source;
            Text = source.Text;
            Command = source.Command;
            CommandParameter = source.CommandParameter;
            Shortcut = source.Shortcut;
            IsWindowsMenu = source.IsWindowsMenu;
            IsWindowsMenuItem = source.IsWindowsMenuItem;
            ImageSource = source.ImageSource;
            IsCheckable = source.IsCheckable;
            IsChecked = source.IsChecked;
            IsEnabled = source.IsEnabled;
            Tag = source.Tag;
            Click += (s, e) =>
            {
                if (Command == null)
                    source.RaiseEvent(new RoutedEventArgs(ClickEvent, source));
            };
        }

        public ImageMenuItem ClonedFrom { get; private set; }
        public bool IsWindowsMenu { get; set; }
        public bool IsWindowsMenuItem { get; set; }
        /// <summary>The items of the item's menu; a named menu of the program adds its items here.</summary>
        public ItemCollection MenuItems { get { return Items; } }
        /// <summary>The form the menu belongs to; compiled programs read it as an object.</summary>
        public object ParentForm { get; set; }
        /// <summary>The keyboard shortcut as text, such as "Ctrl+S".</summary>
        public string Shortcut { get; set; }

        /// <summary>The text, with '&amp;' or '_' before the access key.</summary>
        public string Text
        {
            get { return text; }
            set
            {
                text = value;
                Header = value == null ? null : value.Replace("&&", "\u0001").Replace('&', '_').Replace("\u0001", "&");
            }
        }

        /// <summary>Sets the text from SAL text, as the runtime's menu functions give it.</summary>
        public void UpdateText(string value)
        {
            Text = value;
            ForceMnemonicToDisplay();
        }

        public ImageSource ImageSource
        {
            get { return (Icon as Image)?.Source; }
            set { Icon = value == null ? null : new Image { Source = value, Width = 16, Height = 16 }; }
        }

        /// <summary>The image as the program set it: a System.Drawing image or an image source.</summary>
        public object Image
        {
            get { return image; }
            set
            {
                image = value;
                ImageSource = Utils.GetImageSource(value);
            }
        }

        public bool Enabled
        {
            get { return IsEnabled; }
            set { IsEnabled = value; }
        }

        public bool Checked
        {
            get { return IsChecked; }
            set { IsChecked = value; }
        }

        public bool IsMenu
        {
            get { return Items.Count > 0; }
        }

        public IMenuItem this[int idx]
        {
            get { return Items[idx] as IMenuItem; }
            set { Items[idx] = value; }
        }

        public int Count
        {
            get { return Items.Count; }
        }

        public void RemoveAt(int idx)
        {
            Items.RemoveAt(idx);
        }

        public IMenuItem Insert(int idx, string text, object tag)
        {
            IMenuItem item = MainMenu.CreateMenuItem(text, tag);
            Items.Insert(idx, item);
            return item;
        }

        /// <summary>The access key: the character after the single '_' of the header.</summary>
        private Key Mnemonic
        {
            get
            {
                string header = HeaderText;
                if (header == null) return Key.None;
                for (int i = 0; i < header.Length - 1; i++)
                {
                    if (header[i] != '_') continue;
                    if (header[i + 1] == '_') { i++; continue; }
                    Key key;
                    return Enum.TryParse(char.ToUpperInvariant(header[i + 1]).ToString(), out key) ? key
                        : char.IsDigit(header[i + 1]) ? Key.D0 + (header[i + 1] - '0') : Key.None;
                }
                return Key.None;
            }
        }

        private string HeaderText
        {
            get { return Header is AccessTextHost ? Header.ToString() : Header as string; }
        }

        /// <summary>Shows the access key underlined always, not only while Alt is held.</summary>
        public void ForceMnemonicToDisplay()
        {
            string header = HeaderText;
            if (header == null) return;
            var block = new TextBlock();
            for (int i = 0; i < header.Length; i++)
            {
                if (header[i] == '_' && i + 1 < header.Length)
                {
                    i++;
                    if (header[i] != '_')
                    {
                        block.Inlines.Add(new Underline(new Run(header[i].ToString())));
                        continue;
                    }
                }
                block.Inlines.Add(new Run(header[i].ToString()));
            }
            HeaderTemplate = null;
            Header = new AccessTextHost(block, header);
        }

        /// <summary>True when Alt and the item's access key are pressed.</summary>
        public bool MatchMnemonic(System.Windows.Input.KeyEventArgs args)
        {
            Key key = args.Key == Key.System ? args.SystemKey : args.Key;
            return IsEnabled && key != Key.None && key == Mnemonic && (Keyboard.Modifiers & ModifierKeys.Alt) != 0;
        }

        /// <summary>Opens or clicks the item when its access key is pressed.</summary>
        public bool HandleMnemonic(System.Windows.Input.KeyEventArgs args)
        {
            if (!MatchMnemonic(args))
                return false;
            if (Items.Count > 0)
                IsSubmenuOpen = true;
            else
                OnClick();
            args.Handled = true;
            return true;
        }

        /// <summary>Clicks the item, or one of its sub-items, whose shortcut the key gesture is.</summary>
        public bool HandleKeyGesture(System.Windows.Input.KeyEventArgs args)
        {
            if (!IsEnabled)
                return false;
            if (!string.IsNullOrEmpty(Shortcut))
            {
                try
                {
                    var gesture = (KeyGesture)new KeyGestureConverter().ConvertFromInvariantString(Shortcut);
                    if (gesture.Matches(null, args))
                    {
                        DoOnPopup(args);
                        OnClick();
                        return true;
                    }
                }
                catch (NotSupportedException) { }
                catch (ArgumentException) { }
            }
            foreach (object item in Items)
                if (item is ImageMenuItem && ((ImageMenuItem)item).HandleKeyGesture(args))
                    return true;
            return false;
        }

        /// <summary>Raised as the item's menu opens; a form's handler sets the state of the items.</summary>
        public event RoutedEventHandler Popup;

        /// <summary>Called as the item's menu opens; a named menu of the program overrides it to set its items.</summary>
        protected virtual void OnPopup(RoutedEventArgs e)
        {
            if (Popup != null)
                Popup(this, e);
        }

        /// <summary>Lets the item and its parent menu items set their state, as if their menus opened.</summary>
        public void DoOnPopup(RoutedEventArgs arg)
        {
            var parent = Parent as ImageMenuItem;
            if (parent != null)
                parent.DoOnPopup(arg);
            OnPopup(arg);
        }

        /// <summary>Makes the items of the menu line up their icons and texts.</summary>
        public static void FixLayouts(ItemsControl menu)
        {
            foreach (object item in menu.Items)
            {
                var menuItem = item as MenuItem;
                if (menuItem == null) continue;
                menuItem.HorizontalContentAlignment = HorizontalAlignment.Left;
                menuItem.VerticalContentAlignment = VerticalAlignment.Center;
                FixLayouts(menuItem);
            }
        }

        /// <summary>The header shown with its underlined key; it reads back as the header text.</summary>
        private class AccessTextHost : ContentControl
        {
            private readonly string text;

            public AccessTextHost(TextBlock block, string text)
            {
                Content = block;
                this.text = text;
                Focusable = false;
            }

            public override string ToString() { return text; }
        }
    }
}
