/*
 * Wraps MDI window-arrangement actions as ICommand objects bound to one form. The base command
 * passes its fixed layout to that form's LayoutMdi, the three subclasses only choose the layout,
 * and the raise command overrides Execute to call Raise. Every command reports itself executable.
 */
using System;
using System.Windows.Input;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    class WindowCommand : ICommand
    {
        MdiLayout layout;
        protected Form form;

        #region ICommand Members

        internal WindowCommand(MdiLayout layout, Form form)
        {
            this.layout = layout;
            this.form = form;
        }

        public event EventHandler CanExecuteChanged;

        public virtual bool CanExecute(object parameter)
        {
            return true;
        }

        public virtual void Execute(object parameter)
        {
            form.LayoutMdi(layout);
        }

        #endregion

        internal Form Form
        {
            get { return form; }
        }
    }
    class CascadeCommand : WindowCommand
    {
        internal CascadeCommand(Form form)
            : base(MdiLayout.Cascade, form)
        {
        }
    }

    class TileVerticallyCommand : WindowCommand
    {
        internal TileVerticallyCommand(Form form)
            : base(MdiLayout.TileVertical, form)
        {
        }
    }

    class TileHorizontallyCommand : WindowCommand
    {
        internal TileHorizontallyCommand(Form form)
            : base(MdiLayout.TileHorizontal, form)
        {
        }
    }

    /// <summary>
    /// The layout passed to the base constructor has no effect, because Execute is overridden to
    /// raise the form instead.
    /// </summary>
    class RaiseWindowCommand : WindowCommand
    {
        internal RaiseWindowCommand(Form form)
            : base(MdiLayout.TileHorizontal, form)
        {
        }

        public override void Execute(object parameter)
        {
            form.Raise();
        }
    }
}
