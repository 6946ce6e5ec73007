using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using Key = System.Windows.Input.Key;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>
    /// A panel that, by its AutoSizeMode, grows to fit its children, grows and shrinks to fit them,
    /// or keeps the size it is given.
    /// </summary>
    public class SizeablePanel : Panel
    {
        public SizeablePanel()
        {
            AutoSizeMode = AutoSizeMode.No;
            SizeChanged += DoSizeChanged;
        }

        public AutoSizeMode AutoSizeMode { get; set; }

        /// <summary>Called when the panel's size has changed: fits the panel to its children unless AutoSizeMode is No.</summary>
        protected virtual void DoSizeChanged(object sender, SizeChangedEventArgs e)
        {
            if (AutoSizeMode == AutoSizeMode.No)
                return;
            Size content = Utils.GetContentSize(this);
            double width = AutoSizeMode == AutoSizeMode.GrowOnly ? Math.Max(ActualWidth, content.Width) : content.Width;
            double height = AutoSizeMode == AutoSizeMode.GrowOnly ? Math.Max(ActualHeight, content.Height) : content.Height;
            if (width != ActualWidth) Width = width;
            if (height != ActualHeight) Height = height;
        }
    }
}
