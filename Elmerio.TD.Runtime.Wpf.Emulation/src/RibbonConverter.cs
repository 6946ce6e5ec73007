using System;
using System.Collections.Generic;
using System.Windows.Media;
using Telerik.Windows.Controls;
using System.Windows.Controls;
using System.Windows;
using Elmerio.TD.Common;
using System.Windows.Documents;
using System.Text;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
  /// <summary>
  /// Static helpers for menu text mnemonics and for merging a child window's ribbon into the
  /// parent's.
  /// </summary>
  public class RibbonConverter
  {
    internal static Brush BLUE_TAB_BRUSH = new SolidColorBrush(Color.FromRgb(86, 66, 159));
    internal static Brush BLUE_BUTTON_BRUSH = new SolidColorBrush(Color.FromRgb(102, 106, 183));

#region Static methods
    /// <summary>
    /// Strips every underscore, so "Save__As" gives "SaveAs" rather than keeping a literal
    /// underscore.
    /// </summary>
    internal static string GetMenuItemTitle(ImageMenuItem item)
    {
      StringBuilder sb = new StringBuilder();
      char[] chars = item.Text.ToCharArray();
      foreach (char c in chars)
        if (c != '_') sb.Append(c);
      return sb.ToString();
    }

    /// <summary>
    /// Changes the text property to lose one underscore, and underline the character after
    /// the underscore instead.
    /// </summary>
    /// <param name="textBlock"></param>
    /// <param name="text"></param>
    internal static void SetText(TextBlock textBlock, string text)
    {
      // Plain text if there is no underscore
      if (string.IsNullOrEmpty(text) || text.IndexOf('_') == -1)
      {
        textBlock.Text = text;
        return;
      }

      // Create a building string builder
      StringBuilder builder = new StringBuilder();

      // Clear the inlines
      textBlock.Inlines.Clear();

      // Iterate through it
      for (int i = 0; i < text.Length; i++)
      {
        // "_File" gives an underlined "F" then "ile"; a trailing "_" is kept as plain text.
        char c = text[i];

        // Look for underscore
        if (c == '_' && i < text.Length - 1)
        {
          // Add the text first
          if (builder.Length > 0)
          {
            textBlock.Inlines.Add(new Run(builder.ToString()));
            builder.Length = 0;
          }

          // Insert underscored text
          textBlock.Inlines.Add(new Underline(new Run(text[i + 1].ToString())));

          // Increment the i
          i += 1;
        }
        else
        {
          builder.Append(c);
        }
      }

      if (builder.Length > 0)
      {
        textBlock.Inlines.Add(new Run(builder.ToString()));
      }
    }

    /// <summary>
    /// Merges the child ribbon to the parent.
    /// </summary>
    /// <param name="childRibbon"></param>
    internal static int MergeChildRibbon(Ribbon parentRibbon, Ribbon childRibbon)
    {
      // First remove the clones from the parent ribbon
      RemoveClones(parentRibbon);

      // And have a build list of tabs
      List<RibbonTab> buildList = new List<RibbonTab>();

      if (childRibbon != null)
      {
        // Iterate through the tab of the child Ribbon
        foreach (RibbonTab tab in childRibbon.Tabs)
        {
          bool mergedTab = false;
          foreach (RibbonTab parentTab in parentRibbon.Tabs)
          {
            // Tabs match by header equality; the first match wins, so duplicate parent headers get
            // the merge only once.
            if (parentTab.Header.Equals(tab.Header))
            {
              MergeChildTab(parentTab, tab);
              mergedTab = true;
              break;
            }
          }
          if (!mergedTab)
            buildList.Add(new RibbonTab(tab));
        }
      }

      // Add the tabs into the ribbon
      foreach (RibbonTab tab in buildList)
        parentRibbon.Tabs.Add(tab);
      // Number of whole tabs added; merged tabs are not counted.
      return (buildList.Count);
    }

    internal static void MergeChildTab(RibbonTab parentTab, RibbonTab childTab)
    {
      // Have a build list of tabs
      List<RibbonGroup> buildList = new List<RibbonGroup>();
      foreach (RibbonGroup childGroup in childTab.Items)
      {
        bool mergedGroup = false;
        foreach (RibbonGroup group in parentTab.Items)
        {
          // Static object.Equals, so two null group texts also count as a match.
          if (RibbonGroup.Equals(group.Text, childGroup.Text))
          {
            MergeChildGroup(group, childGroup, true);
            mergedGroup = true;
            break;
          }
        }
        if (!mergedGroup)
          buildList.Add(new RibbonGroup(childGroup));
      }

      // Add the tabs into the ribbon
      foreach (RibbonGroup group in buildList)
        parentTab.AddItem(group);
    }

    internal static void MergeChildGroup(RibbonGroup parentGroup,
      RibbonGroup childGroup, bool topLevel)
    {
      // And have a build list of tabs
      List<UIElement> buildList = new List<UIElement>();

      // Lets see if child group has child RibbonGroup, if so, then_it_must_be_this
      if (topLevel)
      {
        foreach (object childItem in childGroup.Items)
        {
          // Other possible cases have to be treated specially
          if (childItem is RibbonGroup)
          {
            bool merged = false;
            RibbonGroup childSubGroup = childItem as RibbonGroup;
            foreach (UIElement parentItem in parentGroup.Items)
            {
              // found similar sub group, so merge it in
              if (parentItem is RibbonGroup && (parentItem as RibbonGroup).Text.Equals(childSubGroup.Text))
              {
                MergeChildGroup(parentItem as RibbonGroup, childSubGroup, false);
                merged = true;
                break;
              }
            }

            if (!merged)
              buildList.Add(new RibbonGroup(childSubGroup));
          }

          // Add Ribbon Button
          else if (childItem is RibbonButton)
            buildList.Add(new RibbonButton(childItem as RibbonButton));

          // Add Ribbon Drop Down Button
          else if (childItem is RibbonDropDownButton)
            buildList.Add(new RibbonDropDownButton(childItem as RibbonDropDownButton));

          // or add check box item in
          else
            buildList.Add(new RibbonCheckBox(childItem as RibbonCheckBox));

        }
        // Add the tabs into the ribbon
        foreach (UIElement button in buildList)
          parentGroup.AddItem(button);
      }
      else
      {
        // not child outline, all buttons
        foreach (UIElement childItem in childGroup.Items)
        {
          if (childItem is RibbonButton)
            buildList.Add(new RibbonButton(childItem as RibbonButton));
          else if (childItem is RibbonDropDownButton)
            buildList.Add(new RibbonDropDownButton(childItem as RibbonDropDownButton));
          else
            buildList.Add(new RibbonCheckBox(childItem as RibbonCheckBox));
        }
        // Add the items into the ribbon group as buttons
        foreach (UIElement button in buildList)
          parentGroup.AddItem(button);
      }
    }

    /// <summary>
    /// Recurses through tabs, groups and items; a cloned tab or group is removed whole without
    /// looking inside it.
    /// </summary>
    internal static void RemoveClones(Ribbon ribbon)
    {
      List<RibbonTab> toBeRemoved = new List<RibbonTab>();
      // Clones are collected first and removed after enumeration, because removing during the
      // foreach would throw.
      foreach (RibbonTab tab in ribbon.Tabs)
      {
        if (tab.IsClone)
          toBeRemoved.Add(tab);
        else
          RemoveClones(tab);
      }
      // Remove the cloned tabs
      foreach (RibbonTab tab in toBeRemoved)
        ribbon.Tabs.Remove(tab);

    }

    internal static void RemoveClones(RibbonTab tab)
    {
      List<RibbonGroup> toBeRemoved = new List<RibbonGroup>();
      foreach (RibbonGroup group in tab.Items)
      {
        if (group.IsClone)
          toBeRemoved.Add(group);
        else
          RemoveClones(group);
      }
      // Remove the cloned groups
      foreach (RibbonGroup childGroup in toBeRemoved)
        tab.Items.Remove(childGroup);

    }

    internal static void RemoveClones(RibbonGroup group)
    {
      List<UIElement> toBeRemoved = new List<UIElement>();
      // To avoid Collection was modified exception.
      if (group.Items.Count == 0)
        return;
      foreach (object item in group.Items)
      {
        if (item is RibbonButton && (item as RibbonButton).IsClone)
          toBeRemoved.Add(item as RibbonButton);
        else if (item is RibbonDropDownButton && (item as RibbonDropDownButton).IsClone)
          toBeRemoved.Add(item as RibbonDropDownButton);
        else if (item is RibbonCheckBox && (item as RibbonCheckBox).IsClone)
          toBeRemoved.Add(item as RibbonCheckBox);
      }
      // Remove the cloned tabs
      foreach (UIElement childItem in toBeRemoved)
        group.Items.Remove(childItem);
    }
#endregion

    public RibbonConverter()
    {
    }

  }
}
