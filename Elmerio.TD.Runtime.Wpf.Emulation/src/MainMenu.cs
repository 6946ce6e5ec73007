/*
 * Adapts a WPF Menu to the IMenuItem interface so program code can treat the menu bar like a menu
 * item, with an indexer, Count, RemoveAt and Insert. Insert builds each entry with CreateMenuItem,
 * which decodes an Int64 tag's bit flags into separator, disabled and checked states. Items are
 * iterated as ImageMenuItem in two places. When items are added, each new one is told to show its
 * mnemonic. HandleMnemonics passes a key press to each item in turn until one handles it.
 */
using System;
using System.Windows;
using System.Windows.Automation.Peers;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using Elmerio.TD.Common;
using Menu = System.Windows.Controls.Menu;
using MenuScrollingVisibilityConverter = System.Windows.Controls.MenuScrollingVisibilityConverter;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
  public class MainMenu : Menu, IMenuItem
  {
    static MainMenu()
    {
      // Points the default style key at the base Menu type, so the menu takes the standard Menu
      // style rather than looking for one keyed to MainMenu.
      DefaultStyleKeyProperty.OverrideMetadata(typeof(MainMenu), new FrameworkPropertyMetadata(typeof(System.Windows.Controls.Menu)));
    }

    public MainMenu()
    {
      Application.InitializeStyle(this);
    }

    public ItemCollection MenuItems
    {
      get { return Items; }
    }

    #region IMenuItem

    /// <summary>
    /// Text and Checked are only stored; they do not affect how the menu bar is shown.
    /// </summary>
    public String Text { get; set; }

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
      get
      {
        return true;
      }
    }

    public object Tag { get; set; }

    /// <summary>
    /// The getter yields null when the item at idx is not an IMenuItem. An idx outside 0..Count-1
    /// makes the underlying ItemCollection throw.
    /// </summary>
    public IMenuItem this[int idx]
    {
      get
      {
        return this.Items[idx] as IMenuItem;
      }
      set
      {
        this.Items[idx] = value;
      }
    }

    public int Count
    {
      get
      {
        return this.Items.Count;
      }
    }

    public void RemoveAt(int idx)
    {
      this.Items.RemoveAt(idx);
    }

    internal static IMenuItem CreateMenuItem(String text, object tag)
    {
      bool isSeparator = false;
      bool isDisabled = false;
      bool isChecked = false;
      // Only a boxed Int64 tag is decoded. Any other tag, including an Int32, yields a plain,
      // enabled, unchecked item.
      if (tag is Int64)
      {
        // Casting to int keeps only the low 32 bits, which hold all three flags tested below.
        int numTag = (int)(Int64)tag;
        // The 2048 bit overrides the others. For example, tag 2056 (2048+8) gives a separator and
        // the check bit is ignored.
        if ((numTag & 2048) != 0)
        {
          isSeparator = true;
        }
        else
        {
          // Either of the two low bits disables the item, so tags 1, 2 and 3 all disable it. Tag 9
          // (8+1) gives a disabled, checked item.
          if ((numTag & 3) != 0)
            isDisabled = true;
          if ((numTag & 8) != 0)
            isChecked = true;
        }
      }

      if (isSeparator)
      {
        return new MenuSeparator();
      }
      else
      {
        ImageMenuItem item = new ImageMenuItem();
        item.Text = text;
        // The original tag is kept on the item, so its flags can still be read later.
        item.Tag = tag;
        if (isDisabled)
          item.IsEnabled = false;
        if (isChecked)
        {
          item.IsCheckable = true;
          item.IsChecked = true;
        }
        return item;
      }
    }

    public IMenuItem Insert(int idx, String text, object tag)
    {
      IMenuItem item = CreateMenuItem(text, tag);
      // A negative idx appends, so -1 puts the item last.
      if (idx < 0)
        this.Items.Add(item);
      else
        this.Items.Insert(idx, item);
      return item;
    }

    internal bool HandleMnemonics(System.Windows.Input.KeyEventArgs args)
    {
      // Stops at the first item that handles the key, so an earlier item's mnemonic wins over a
      // later duplicate.
      foreach (ImageMenuItem item in this.Items)
      {
        if (item.HandleMnemonic(args))
          return true;
      }
      return false;
    }

    protected override void OnItemsChanged(System.Collections.Specialized.NotifyCollectionChangedEventArgs args)
    {
      base.OnItemsChanged(args);
      if (args.NewItems != null)
      {
        // Only newly added items are visited; removals and resets need no mnemonic work.
        foreach (ImageMenuItem item in args.NewItems)
        {
          item.ForceMnemonicToDisplay();
        }
      }
    }
    #endregion  
  }
}
