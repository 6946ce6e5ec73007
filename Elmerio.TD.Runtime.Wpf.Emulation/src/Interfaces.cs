using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Media;
using Color = System.Drawing.Color;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>
    /// A control as the runtime drives it: the WinForms-like members every emulated control
    /// carries, and the event hooks the form calls when it routes input to the control.
    /// </summary>
    public interface IControl : IInputElement
    {
        string Name { get; set; }
        double Left { get; set; }
        double Top { get; set; }
        double Width { get; set; }
        double Height { get; set; }
        ControlList Controls { get; }
        Color BackColor { get; set; }
        Color ForeColor { get; set; }
        System.Drawing.Font Font { get; set; }
        bool Enabled { get; set; }
        bool Visible { get; set; }
        bool Focused { get; set; }
        bool TabStop { get; set; }
        int TabIndex { get; set; }
        object ToolTip { get; set; }
        string Text { get; set; }
        string StatusText { get; set; }
        string InternalName { get; set; }
        bool IsDisposed { get; set; }
        IControl ParentControl { get; set; }
        Form ParentForm { get; }
        Form FindForm();
        void DoDragDrop(object value, DragDropEffects effects);
        void OnClick(EventArgs e);
        void OnDoubleClick(EventArgs arg);
        void OnDragDrop(DragEventArgs arg);
        void OnDragEnter(DragEventArgs arg);
        void OnDragLeave(DragEventArgs arg);
        void OnDragStart(DragEventArgs arg);
        void OnDragOver(DragEventArgs arg);
        void OnGiveFeedback(GiveFeedbackEventArgs gfbevent);
        void OnQueryContinueDrag(QueryContinueDragEventArgs args);
        void OnGotFocus(EventArgs arg);
        void OnLostFocus(EventArgs arg);
        void OnEnter(EventArgs arg);
        void OnLeave(EventArgs arg);
        void OnKeyDown(KeyEventArgs args);
        void OnKeyPress(KeyEventArgs args);
        void OnKeyUp(KeyEventArgs args);
        void OnMouseDown(MouseEventArgs arg);
        void OnMouseEnter(EventArgs arg);
        void OnMouseUp(MouseEventArgs arg);
        void OnValidating(CancelEventArgs args);
    }

    /// <summary>A control that shows text; TextInternal is where the control keeps its text.</summary>
    public interface ITextControl : IControl
    {
        string TextInternal { get; set; }
    }

    /// <summary>A control that a key or the form can click.</summary>
    public interface IButtonControl : IControl
    {
        void PerformClick();
    }

    /// <summary>A control that hosts native windows, which must be hidden while WPF content overlaps them.</summary>
    public interface INativeControl : IControl
    {
        bool AreNativeControlsVisible { get; set; }
        void SetNativeControlVisible(bool visible);
    }

    /// <summary>A control that finishes its set-up once its form has been laid out.</summary>
    public interface ILoaded
    {
        void Loaded();
    }

    /// <summary>A control that can fill its parent, less the margins, instead of keeping its own size.</summary>
    public interface IDockingControl
    {
        double TopMargin { get; set; }
        double LeftMargin { get; set; }
        double BottomMargin { get; set; }
        double RightMargin { get; set; }
        bool TileToParent { get; set; }
    }

    /// <summary>A form whose content is one grid that fills it.</summary>
    public interface ITopLevelGrid { }

    /// <summary>The window a form is shown in: a standard window, an MDI child, a docking window or a browser frame.</summary>
    public interface IFormContainer
    {
        Form FormContent { get; set; }
        ParentFormType FormType { get; }
        ImageSource Icon { get; set; }
        WindowState WindowState { get; set; }
        string Title { get; set; }
        double Left { get; set; }
        double Top { get; set; }
        double Width { get; set; }
        double Height { get; set; }
        double ActualWidth { get; }
        double ActualHeight { get; }
        bool Activate();
        bool Close();
        void AdjustSizeToForm();
        void Initialize(Form parent);
        void MoveOffScreen();
        void MoveOnScreen();
        void Rearrange();
        void SetPosition(double left, double top);
    }

    /// <summary>A toolbar that can float in a window of its own.</summary>
    public interface IToolBar
    {
        IToolBarWindow ToolBarWindow { get; set; }
        bool Resizable { get; set; }
        void WindowLocationChanged();
    }

    /// <summary>The window a floating toolbar sits in.</summary>
    public interface IToolBarWindow : IInputElement
    {
        double WindowLeft { get; set; }
        double WindowTop { get; set; }
        System.Windows.Controls.Control WindowOwner { get; set; }
        bool Activate();
        void CloseAndReleaseToolBar();
        void Open();
    }
}
