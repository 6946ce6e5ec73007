/*
 * Keeps an observable list of an owner's child controls and mirrors later list changes into the
 * owner's WPF panel. The constructor picks the owner's content (a Form's canvas, a
 * ContentControl's content, or the owner itself) and copies its children into the list while the
 * initialized flag is still false, so the load does not add them to the panel a second time. After
 * that, plain Add and Remove reach the panel through OnCollectionChanged. AddControl and
 * RemoveControl clear the flag first, so they change only the list.
 */
using System.Windows.Controls;
using System.Collections.ObjectModel;
using System.Collections.Specialized;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
  public class ControlList : ObservableCollection<IControl>
  {
    private bool initialized = false;
    private IControl owner;

    public ControlList(IControl owner)
      : base()
    {
      this.owner = owner;

      object content;

      if (owner is Form) content = (owner as Form).FormCanvas;
      else if (owner is ContentControl) content = (owner as ContentControl).Content;
      else content = owner;

      // A ToolBar that has children uses its first child as the content, overriding the choice
      // made above.
      if (owner is ToolBar && (owner as ToolBar).Children.Count > 0) content = (owner as ToolBar).Children[0];

      if (content is Splitter)
      {
        Splitter splitter = content as Splitter;

        ObservableCollection<IControl> collection = splitter.Children;
        foreach (var item in collection)
        {
          Add(item);
        }
      }
      else if (content is Panel)
      {
        // Only IControl children are listed; other panel children stay in the panel but are left
        // out of this list.
        foreach (var item in (content as Panel).Children)
        {
          if (item is IControl) Add(item as IControl);
        }
      }
      else if (content is ItemsControl)
      {
        foreach (var item in (content as ItemsControl).Items)
        {
          if (item is IControl) Add(item as IControl);
        }
      }

      initialized = true;
    }

    internal void AddControl(IControl control)
    {
      // With the flag off, OnCollectionChanged leaves the panel untouched, so only the list
      // changes.
      initialized = false;
      Add(control);
      initialized = true;
    }

    internal void RemoveControl(IControl control)
    {
      initialized = false;
      Remove(control);
      initialized = true;
    }

    protected override void OnCollectionChanged(NotifyCollectionChangedEventArgs arg)
    {
      // The base call comes first, so subscribers are notified even when no panel is updated.
      base.OnCollectionChanged(arg);

      if (initialized)
      {
        System.Windows.Controls.Panel panel = null;

        // Only a Panel owner, a Form's canvas, or a ContentControl holding a Panel is updated.
        // Other owners, such as a Splitter or ItemsControl read by the constructor, get no
        // mirroring.
        if (owner is System.Windows.Controls.Panel)
          panel = (System.Windows.Controls.Panel)owner;
        else if (owner is Form)
          panel = (owner as Form).FormCanvas;
        else if (owner is ContentControl && (owner as ContentControl).Content is System.Windows.Controls.Panel)
          panel = (owner as ContentControl).Content as System.Windows.Controls.Panel;

        if (panel != null)
        {
          // A Replace sets both lists, so the new item is added before the old one is removed. A
          // Clear sends neither list, so the panel keeps its children.
          if (arg.NewItems != null) foreach (IControl item in arg.NewItems)
            {
              panel.Children.Add(item as System.Windows.UIElement);
            }

          if (arg.OldItems != null) foreach (IControl item in arg.OldItems)
            {
              panel.Children.Remove(item as System.Windows.UIElement);
            }
        }
      }
    }
  }
}
