/*
 * Adapts WPF drag feedback arguments and a form-closed notification to EventArgs types:
 * GiveFeedbackEventArgs forwards to the wrapped WPF arguments, and FormClosedEventArgs holds no
 * data.
 */
using System;
using System.Runtime.InteropServices;

using System.Windows;
using System.Windows.Controls;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    [ComVisibleAttribute(true)]
    public class GiveFeedbackEventArgs : EventArgs
    {
        private System.Windows.GiveFeedbackEventArgs args;

        internal GiveFeedbackEventArgs(System.Windows.GiveFeedbackEventArgs args)
        {
            this.args = args;
        }

        public System.Windows.DragDropEffects Effect
        {
            get { return args.Effects; }
        }

        public bool UseDefaultCursors
        {
            get { return args.UseDefaultCursors; }
            // Writes go straight to the wrapped WPF arguments.
            set { args.UseDefaultCursors = value; }
        }
    }

    public class FormClosedEventArgs : EventArgs
    {   
        public FormClosedEventArgs()
        { }

        public CloseReason CloseReason
        {
            // No reason is stored, so this is always None.
            get { return CloseReason.None; }
        }
    }
}
