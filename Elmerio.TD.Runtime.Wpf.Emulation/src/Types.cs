using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>Space inside a control's edges, as WinForms gives it.</summary>
    public struct Padding
    {
        public Padding(int all) : this(all, all, all, all) { }

        public Padding(int left, int top, int right, int bottom)
        {
            Left = left;
            Top = top;
            Right = right;
            Bottom = bottom;
        }

        public Padding(Thickness thickness)
            : this((int)thickness.Left, (int)thickness.Top, (int)thickness.Right, (int)thickness.Bottom) { }

        public int Left { get; set; }
        public int Top { get; set; }
        public int Right { get; set; }
        public int Bottom { get; set; }

        public Thickness Thickness
        {
            get { return new Thickness(Left, Top, Right, Bottom); }
        }
    }

    public class HelpEventArgs : EventArgs
    {
        public HelpEventArgs(System.Drawing.Point mousePos) { MousePos = mousePos; }
        public System.Drawing.Point MousePos { get; private set; }
        public bool Handled { get; set; }
    }

    /// <summary>The label edit of a tree node; setting CancelEdit keeps the old text.</summary>
    public class NodeLabelEditEventArgs : EventArgs
    {
        public NodeLabelEditEventArgs(TreeNode node, string label)
        {
            Node = node;
            Label = label;
        }

        public TreeNode Node { get; private set; }
        public string Label { get; private set; }
        public bool CancelEdit { get; set; }
    }

    internal delegate void EditEventHandler(object sender, EditEventArgs e);

    /// <summary>A view that shows the items of a list view in the item style it is given.</summary>
    public class PlainView : ViewBase
    {
        private readonly Style itemStyle;

        public PlainView(Style itemStyle) { this.itemStyle = itemStyle; }

        protected override object ItemContainerDefaultStyleKey
        {
            get { return itemStyle != null ? itemStyle : base.ItemContainerDefaultStyleKey; }
        }

        protected override void PrepareItem(System.Windows.Controls.ListViewItem item)
        {
            base.PrepareItem(item);
            if (itemStyle != null)
                item.Style = itemStyle;
        }
    }

    /// <summary>The indices of the selected items of a list view, kept in step with its selection.</summary>
    public class SelectedIndexCollection : IEnumerable<int>
    {
        private readonly System.Windows.Controls.ListView owner;

        public SelectedIndexCollection(System.Windows.Controls.ListView owner) { this.owner = owner; }

        public int Count { get { return owner.SelectedItems.Count; } }

        public int this[int index]
        {
            get { return owner.Items.IndexOf(owner.SelectedItems[index]); }
        }

        public bool Contains(int index)
        {
            return owner.SelectedItems.Contains(owner.Items[index]);
        }

        public void Add(int index)
        {
            if (!Contains(index))
                owner.SelectedItems.Add(owner.Items[index]);
        }

        public void Remove(int index)
        {
            owner.SelectedItems.Remove(owner.Items[index]);
        }

        public void Clear()
        {
            owner.SelectedItems.Clear();
        }

        public IEnumerator<int> GetEnumerator()
        {
            for (int i = 0; i < Count; i++)
                yield return this[i];
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    /// <summary>
    /// A property value a derived form sets on a control it inherits, as the form's markup lists
    /// it: applied to the control of that name once the base form's controls exist. A text value
    /// is converted to the property's type.
    /// </summary>
    public class PropertyOverride
    {
        public string ControlName { get; set; }
        public string PropertyName { get; set; }
        public object Value { get; set; }

        public void Apply(Form form, IEnumerable<IControl> controls)
        {
            foreach (IControl control in controls)
            {
                if (control.Name != ControlName && control.InternalName != ControlName)
                    continue;
                var property = control.GetType().GetProperty(PropertyName);
                if (property == null || !property.CanWrite)
                    continue;
                object value = Value;
                if (value is string && property.PropertyType != typeof(string))
                    value = TypeDescriptor.GetConverter(property.PropertyType).ConvertFromInvariantString((string)value);
                property.SetValue(control, value, null);
            }
        }
    }
}

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public partial class Form
    {
        // The ShowWindow commands the runtime's window functions accept.
        public const int SW_MAXIMIZE = 3;
        public const int SW_SHOWNOACTIVATE = 4;

        /// <summary>Thrown when a form reference no longer stands for an open form.</summary>
        public class InvalidFormReferenceException : Exception
        {
            public InvalidFormReferenceException() : base("The form reference does not refer to an open form.") { }
        }
    }

    /// <summary>The keys a push button can have as its keyboard accelerator.</summary>
    public enum ShortcutKey { None = 0, Enter, Esc, F1, F2, F3, F4, F5, F6, F7, F8, F9, F10, F11, F12 }

    /// <summary>Whether a field holds a string or a long string.</summary>
    public enum StringType { NormalStringType = 0, LongStringType = 1 }
}
