/*
 * Hosts a Form as a top-level WPF window and serves as its IFormContainer. Initialize chooses a
 * start position, puts the form and its status bar in a LayoutGrid, forwards preview input, focus
 * and size events to the form, then parks the window off-screen until MoveOnScreen puts back the
 * saved position. Once initialized is set, every size change passes the window size, minus
 * borders, title bar and any visible status bar, down to the form. Closing asks the form first,
 * and a static count of constructed windows decides when the startup window is closed too.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Data;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>Window used when a form is not contained in another form</summary>
    /// <remarks>It contains the title bar, borders, etc. as well as inset borders</remarks>
    public class StandardForm : Window, IFormContainer
    {
        /// <summary>Size of border, should be the same as that specified in HybridForm.xaml</summary>
        internal const int BORDER_WIDTH = 7 ;
        
        /// <summary>Height of the title bar, should be the same as that specified in HybridForm.xaml</summary>
        internal const int TITLE_BAR_HEIGHT = 38;
        
        /// <summary>The contained form</summary>
        private Form formContent;
        
        /// <summary>True after the form has been initialized</summary>
        internal bool initialized = false;
        
        /// <summary>
        /// These hold the real position and taskbar setting while offScreen is true; SetPosition,
        /// ScreenLeft and ScreenTop go through them in that state.
        /// </summary>
        private double savedTop;
        private double savedLeft;
        private bool savedShowInTaskBar;
        private bool offScreen = false;
        /// <summary>
        /// Shared by all instances: both constructors increment it and OnClosed decrements it.
        /// </summary>
        internal static int openCount = 0;


        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);
            
        }
        
        /// <summary>Create an instance of StandardForm, typically used by the HybridForm designer</summary>
        public StandardForm()
        {
            SizeChanged += HandleSizeChanged ;
            openCount++;
        }
        
        /// <summary>Create an instance of StandardForm, and initialize it.</summary>
        public StandardForm(Form form)
        {
            // Binds the window's Background to the form's Background, so a back colour set on the
            // form also shows in the window chrome.
            Binding b = new Binding("Background");
            
            formContent = form;
            openCount++;

            SizeChanged += HandleSizeChanged ;
	       
			// Bind to assigned BackColor in Elmerio
            b.Source = form;
            SetBinding(BackgroundProperty, b);
        }

        /// <summary>
        /// In the maximized state the form is resized to fit the window; otherwise the window is
        /// sized from the form. Example: a form 400 wide and 300 high with a visible 22-pixel
        /// status bar gives a window width of 400 + 2 * 7 = 414 and a height of 322, or 360 if the
        /// form is a dialog.
        /// </summary>
        internal void AdjustSizeToForm()
		{
            if (WindowState == WindowState.Maximized)
            {
                HandleSizeChanged(Size.Empty, new System.Windows.Size(ActualWidth, ActualHeight));
            }
            else
            {
                double height = double.IsNaN(formContent.InitialHeight) ? formContent.ActualHeight : formContent.InitialHeight;
                double width =  double.IsNaN(formContent.Width) ? formContent.ActualWidth : formContent.Width;
                
                if (formContent.IsDialog)
                    height += StandardForm.TITLE_BAR_HEIGHT;

                if (formContent.statusBar.Visibility == Visibility.Visible)
                    height += formContent.statusBar.Height;

                Width = width + (StandardForm.BORDER_WIDTH * 2);
                Height = height;
            }
		}

		/// <summary>
		/// The offScreen check makes repeated calls harmless; a second call would otherwise save
		/// -2000 as the position to restore.
		/// </summary>
		internal void MoveOffScreen()
        {
            if (!offScreen)
            {
                savedLeft = Left;
                savedTop = Top;
                savedShowInTaskBar = ShowInTaskbar;
                Left = -2000;
                Top = -2000;
                ShowInTaskbar = false;
                offScreen = true;
            }
        }

        internal void MoveOnScreen()
        {
            if (offScreen)
            {
                Left = savedLeft;
                Top = savedTop;
                ShowInTaskbar = savedShowInTaskBar;
                offScreen = false;
            }
        }

        /// <summary>
        /// While the window is off-screen, only the saved values change, so the move takes effect
        /// when MoveOnScreen runs.
        /// </summary>
        internal void SetPosition(double left, double top)
        {
            if (offScreen)
            {
                savedLeft = left;
                savedTop = top;
            }
            else
            {
                Left = left;
                Top = top;
            }
        }

        protected override void OnContentRendered(EventArgs e)
        {
            base.OnContentRendered(e);
            formContent.IsContentRendered = true;
        }

        private void HandleSizeChanged(object sender, SizeChangedEventArgs e)
        {
            HandleSizeChanged(e.PreviousSize, e.NewSize);
        }

        /// <summary>
        /// Passing the current size as both the old and the new size reruns the form layout without
        /// a real size change.
        /// </summary>
        internal void Rearrange()
        {
            Size s = new System.Windows.Size(this.ActualWidth, this.ActualHeight);
            HandleSizeChanged(s, s);
        }

        /// <summary>
        /// Does nothing before Initialize or without a form. Example: a new size of 800 by 600 with
        /// a visible 22-pixel status bar gives a width of 800 - 14 = 786 and a height of 600 - 38 -
        /// 22 = 540, each raised to at least 10.
        /// </summary>
        private void HandleSizeChanged(Size previousSize, Size newSize)
        {
            if (initialized && formContent != null)
            {
                double widthOffset = newSize.Width - BORDER_WIDTH * 2;
                double heightOffset = newSize.Height - TITLE_BAR_HEIGHT;

                if (formContent.statusBar.Visibility == Visibility.Visible)
                    heightOffset -= formContent.statusBar.ActualHeight;

                // If we set the window height or width to zero or less, it will be an error.
                // Set it to a reasonable size; at least we give them something to interact with.
                formContent.Height = Math.Max(heightOffset, 10);
                formContent.Width = Math.Max(widthOffset, 10);
                // Inside a LayoutGrid, the values set just above are replaced with NaN, so the
                // grid sizes the form from its own edges.
                if (formContent.Parent is LayoutGrid)
                {
                    // Along with the "ties" to the border of the parent LayoutGrid,
                    // keeping the Width and Height of the contained form serve as links.
                    // if both ends of the link(s) don't play nice, you get the missing differences.
                    formContent.Width = double.NaN;
                    formContent.Height = double.NaN;
                }
                else
                {
                    // Outside a LayoutGrid the offsets are applied, clamped to 10 as
                    // above.
                    formContent.Width = Math.Max(widthOffset, 10);
                    formContent.Height = Math.Max(heightOffset, 10);
                }
            }
        }

        internal Form Form { get { return formContent; } set { formContent = value; } }
        /// <summary>
        /// Reports the real on-screen position even while the window is parked, so owned forms are
        /// placed relative to where the owner will appear.
        /// </summary>
        internal double ScreenLeft { get { return offScreen ? savedLeft : Left; } }
        internal double ScreenTop { get { return offScreen ? savedTop : Top; } }
        
        /// <summary>
        /// The form is told first, then the count drops; when one window remains, the startup
        /// window exists and the application shuts down on last window close, the startup window is
        /// closed.
        /// </summary>
        protected override void OnClosed(EventArgs arg)
        {
            if (formContent != null)
                formContent.HandleWindowClosed();
            
            base.OnClosed(arg);
            
            openCount--;
            if (openCount == 1 && Form.StartupWindow != null && System.Windows.Application.Current.ShutdownMode == ShutdownMode.OnLastWindowClose)
            	Form.StartupWindow.Close();
        }
        
        /// <summary>
        /// A true result from the form cancels the close. With no form, the close goes ahead and
        /// the base handler is skipped.
        /// </summary>
        protected override void OnClosing(CancelEventArgs arg)
        {
            if (formContent != null)
            {
                arg.Cancel = formContent.HandleWindowClosing();
                if (!arg.Cancel)
                        base.OnClosing(arg);
            }
        }

        bool IFormContainer.Activate() { return Activate(); }
        double IFormContainer.ActualHeight { get { return ActualHeight; } }
        double IFormContainer.ActualWidth { get { return ActualWidth; } }
        void IFormContainer.AdjustSizeToForm() { AdjustSizeToForm(); }
        /// <summary>
        /// Always reports success, because Window.Close returns nothing.
        /// </summary>
        bool IFormContainer.Close() { Close(); return true; }
        ParentFormType IFormContainer.FormType { get { return ParentFormType.StandardForm; } }
        Form IFormContainer.FormContent { get { return formContent; } set { formContent = value; } }
        double IFormContainer.Height { get { return Height; } set { Height = value; } }
        ImageSource IFormContainer.Icon { get { return Icon; } set { Icon = value; } }
        void IFormContainer.Initialize(Form parent)
        {
            // Three placements: the form's own coordinates, an offset from an owning StandardForm,
            // or a fixed 10,10. Example: an owner at screen left 100 and a form Left of 20 give
            // Left 120, and Top is never below 10.
            if (parent.StartPosition == StartPosition.Manual)
            {
                Left = parent.Left;
                Top = Math.Max(10, parent.Top);
                WindowStartupLocation = WindowStartupLocation.Manual;
            }
            else if (parent.Owner != null && parent.Owner.containingForm != null && (parent.Owner.containingForm.FormType == ParentFormType.StandardForm))
            {
                Left = (parent.Owner.containingForm as StandardForm).ScreenLeft + parent.Left;
                Top = Math.Max(10, (parent.Owner.containingForm as StandardForm).ScreenTop + parent.Top);
                WindowStartupLocation = WindowStartupLocation.Manual;
            }
            else
            {
                Left = 10;
                Top = 10;
                WindowStartupLocation = WindowStartupLocation.Manual;
            }
            LayoutGrid outerGrid = new LayoutGrid(Brushes.Green);
            Width = parent.Width + 10;
            Height = parent.Height;
            // From here on, size changes are passed on to the form by HandleSizeChanged.
            initialized = true;
            Title = parent.Text ?? string.Empty;
            
            // A dialog shows in the taskbar only when it has no owner; other forms keep their own
            // setting. MoveOffScreen below saves this value and hides the window from the taskbar
            // until MoveOnScreen.
            ShowInTaskbar = parent.IsDialog ? parent.Owner == null : parent.ShowInTaskbar;
            parent.MaximizeBox = parent.MaximizeBox;
            parent.MinimizeBox = parent.MinimizeBox;

            // The form comes first in the grid and its status bar below it, matching the status
            // bar height that the sizing code subtracts.
            outerGrid.Add(parent, true /* leftToRight */);
            outerGrid.Add(parent.CreateStatusBar(), false /* topToBottom */);

            Content = outerGrid;
            
            parent.AdjustWindowSize();
            // The window is built and sized off-screen; its chosen position is kept and restored
            // by MoveOnScreen.
            MoveOffScreen();
            // An owning StandardForm becomes the WPF owner; any other owner falls back to the
            // application's main window.
            if (parent.Owner != null)
            {
                if (parent.Owner.containingForm != null && parent.Owner.containingForm.FormType == ParentFormType.StandardForm)
                    Owner = parent.Owner.containingForm as Window;
                else
                    Owner = System.Windows.Application.Current.MainWindow;
            }
            
            PreviewKeyDown += parent.HandlePreviewKeyDown;
            PreviewKeyUp += parent.HandlePreviewKeyUp;
            PreviewMouseDown += parent.HandlePreviewMouseDown;
            PreviewMouseUp += parent.HandlePreviewMouseUp;
            PreviewMouseDoubleClick += parent.HandlePreviewMouseDoubleClick;
            PreviewMouseMove += parent.HandlePreviewMouseMove;
            PreviewDragEnter += parent.HandlePreviewDragEnter;
            PreviewDragLeave += parent.HandlePreviewDragLeave;
            PreviewDragOver += parent.HandlePreviewDragOver;
            PreviewDrop += parent.HandlePreviewDrop;
            PreviewQueryContinueDrag += parent.HandlePreviewQueryContinueDrag;
            PreviewGiveFeedback += parent.HandlePreviewGiveFeedback;
            GotFocus += parent.HandleGotFocus;
            SizeChanged += parent.OnSizeChanged;
            // The topmost open modal window, when there is one, replaces the owner chosen above.
            if (Form.modalWindows.Count != 0)
                Owner = Form.modalWindows.Peek();
            if (parent.Icon != null)
                Icon = Utils.GetIconSource(parent.Icon);
        }
        double IFormContainer.Left { get { return Left; } set { Left = value; } }
        void IFormContainer.MoveOffScreen() { MoveOffScreen(); }
        void IFormContainer.MoveOnScreen() { MoveOnScreen(); }
        void IFormContainer.Rearrange() { Rearrange(); }
        void IFormContainer.SetPosition(double left, double top) { SetPosition(left, top); }
        string IFormContainer.Title { get { return Title; } set { Title = value; } }
        double IFormContainer.Top { get { return Top; } set { Top = value; } }
        double IFormContainer.Width { get { return Width; } set { Width = value; } }
        WindowState IFormContainer.WindowState { get { return WindowState; } set { WindowState = value; } }
    }    
}
