/*
 * Hosts an emulated Form in a dockable tool window and keeps the form's size, docking options and
 * input routing in step with the window's docking state. IFormContainer.Initialize wires window
 * and form together, registers the window with the owner's dock site, opens it off screen and then
 * floats or sizes it. Property and state changes pass sizes to Rearrange, which shrinks the form
 * for frame and title bar, and document state forwards preview input events to the form. The mouse
 * and key argument classes translate WPF input into form-style values.
 */
using ActiproSoftware.Windows.Controls.Docking;
using System;
using System.Windows;
using System.Windows.Data;
using System.Windows.Threading;
using System.Windows.Input;
using System.Windows.Controls;

namespace Elmerio.TD.Runtime.Wpf.Emulation {
	public class DockingForm : ToolWindow , IFormContainer {
		/// <summary>
		/// Frame and title-bar allowances in device-independent pixels, used to convert between
		/// window size and form size.
		/// </summary>
		internal const int BORDER_WIDTH = 4;
		internal const int TITLE_BAR_HEIGHT = 38;
		private Form formContent;
		internal bool initialized;
		private double savedTop;
		private double savedLeft;
		/// <summary>
		/// True while the base class processes a CurrentlyIsOpen change; see OnPropertyChanged.
		/// </summary>
		bool propertyChanging;
		/// <summary>
		/// Keeps repeated MoveOffScreen calls from overwriting the saved position with the
		/// off-screen coordinates.
		/// </summary>
		bool offScreen;

		/// <summary>
		/// Last size given to Rearrange, replayed when the window is docked again or reopened while
		/// docked.
		/// </summary>
		Size lastSize = Size.Empty;

		public DockingForm()
		{
			VerticalContentAlignment = System.Windows.VerticalAlignment.Stretch;
			ClipToBounds = true;

			HasTitleBar = true;
			HasOptions = true;
			CanAutoHide = true;
			CanClose = true;
			CanDrag = true;
			CanDockBottom = true;
			CanDockLeft = true;
			CanDockRight = true;
			CanDockTop = true;
		}
		/// <summary>
		/// Unlike the parameterless constructor, this leaves the docking capability flags at their
		/// defaults, and it binds the window background to the form's so later changes on the form
		/// show on the window.
		/// </summary>
		public DockingForm(Form form) {
			Binding background = new Binding("Background");

			formContent = form;

			VerticalContentAlignment = System.Windows.VerticalAlignment.Stretch;

			background.Source = form;
			SetBinding(BackgroundProperty, background);
		}

		internal bool CanFloat { get; set; }

		// this only changes the redering, never the logic underlying the Size property
		internal void AdjustSizeToForm()
		{
			if (formContent != null)
			{
				// Example: InitialHeight 300 with a MainMenu of unset height gives 300 + 38 + 28 =
				// 366; a form 400 wide gives a window 400 + 2*4 = 408 wide.
				double height = formContent.InitialHeight + TITLE_BAR_HEIGHT;

				// account for the title bar and the menu bar if they exist
				if (formContent.Menu != null && formContent.Menu is MainMenu)
				{
					MainMenu mm = formContent.Menu as MainMenu;
					// An unset (NaN) menu height falls back to 28.
					var menuHeight = double.IsNaN(mm.Height) ? 28 : mm.Height;
					height += menuHeight;
				}
				Width = formContent.Width + 2 * BORDER_WIDTH;
				Height = height;
			}
		}

		/// <summary>
		/// Converts an outer size to the form's size by removing 10 in width and 35 in height plus
		/// any visible status bar. Docked top or bottom, the form's width is left unset (NaN, so
		/// layout decides it); docked left or right, its height is. Every fixed dimension is kept
		/// at least 10. Example: 500 by 400 docked left gives width 490 and height NaN.
		/// </summary>
		void Rearrange(Size size)
		{
			lastSize = size;

			if (formContent != null)
			{
				double width = size.Width - (2*BORDER_WIDTH + 2);
				double height = size.Height - (TITLE_BAR_HEIGHT - 3);

				if (formContent.statusBar != null && formContent.statusBar.Visibility == Visibility.Visible)
					height -= formContent.statusBar.ActualHeight;

				switch (this.GetDirectionRelativeToWorkspace())
				{
					case Direction.Top:
					case Direction.Bottom:
						width = double.NaN;
						height = Math.Max(10, height);
						break;
					
					case Direction.Left:
					case Direction.Right:
						width = Math.Max(10, width);
						height = double.NaN;
						break;
					
					default :
						width = Math.Max(10, width);
						height = Math.Max(10, height);
						break;
				}

				formContent.Width = width;
				formContent.Height = height;
			}
		}
		/// <summary>
		/// Saves the MDI position and parks the window at -2000,-2000; MoveOnScreen puts it back at
		/// the saved spot.
		/// </summary>
		internal void MoveOffScreen() 
		{
			if (!offScreen) 
			{
				savedLeft = this.StandardMdiLeft;
				savedTop = this.StandardMdiTop;

				this.StandardMdiLeft = -2000;
				this.StandardMdiTop = -2000;
				offScreen = true;
			}
		}

		internal void MoveOnScreen()
		{
			if (offScreen)
			{
				this.StandardMdiLeft = savedLeft;
				this.StandardMdiTop = savedTop;
				offScreen = false;
			}
		}

		protected override void OnPropertyChanged (DependencyPropertyChangedEventArgs e)
		{
			// ignore property changes while setting the 
			// CurrentlyIsOpen property to false.
			if (e.Property.Name == "CurrentlyIsOpen")
			{
				// If the base handling of CurrentlyIsOpen changes IsOpen re-entrantly, this flag
				// keeps that change from calling HandleWindowClosed.
				propertyChanging = true;
				base.OnPropertyChanged(e);
				propertyChanging = false;
			}
			else
			{
				base.OnPropertyChanged(e);
				
				// A false IsOpen tells the form its window was closed; nothing else is handled for
				// this change.
				if (e.Property == IsOpenProperty && !this.IsOpen && formContent != null && !propertyChanging)
				{
					formContent.HandleWindowClosed();
					return;
				}
				else if (e.Property.Name.IndexOf("ControlSize") != - 1)
				{
					// Matches any property whose name contains ControlSize, whose value must be a
					// Size or the cast throws. Adding BORDER_WIDTH makes the net width loss 6: a
					// ControlSize 300 wide gives a form 300 + 4 - 10 = 294 wide unless docked top
					// or bottom.
					Size size = (Size)e.NewValue;

					Rearrange(new Size(size.Width + BORDER_WIDTH, size.Height));
					return;
				}
				else if (e.Property.Name == "IsOpen" && (bool)e.NewValue)
				{
					// Reopening re-applies the last size only while the window is docked against a
					// workspace side.
					if (GetDirectionRelativeToWorkspace() != Direction.None)
					{
							Rearrange(lastSize);
					}
				}
				else if (e.Property.Name == "DockHost")
				{
					if (e.NewValue != null && formContent != null)
					{
						// Deferred through the dispatcher so the dock style is read after the
						// current property change has been processed.
						Dispatcher.BeginInvoke(new Action(() =>{
							formContent.SetDockStyle(GetDockStyle());
						}));
					}
				}
			}
		}

		protected override void OnStateChanged (DockingWindowState oldValue, DockingWindowState newValue)
		{
			base.OnStateChanged (oldValue, newValue);

			// Docked or Floating removes the preview handlers added for document state; removing a
			// handler that was never added has no effect.
			if (newValue == DockingWindowState.Docked ||
				newValue == DockingWindowState.Floating)
			{
				if (newValue == DockingWindowState.Docked)
				{
					// Size.Empty means Rearrange has not run yet, so there is no size to replay.
					if (lastSize != Size.Empty)
						Rearrange(lastSize);
				}
			
				// Handlers are removed only once the form is completely open.
				if (formContent != null && formContent.isCompletelyOpen)
				{
					PreviewKeyDown      -= formContent.HandlePreviewKeyDown;
					PreviewKeyUp        -= formContent.HandlePreviewKeyUp;

					PreviewMouseDown    -= formContent.HandlePreviewMouseDown;
					PreviewMouseUp      -= formContent.HandlePreviewMouseUp;
					PreviewMouseDoubleClick -= formContent.HandlePreviewMouseDoubleClick;
					PreviewMouseMove    -= formContent.HandlePreviewMouseMove;
								
					PreviewDragEnter    -= formContent.HandlePreviewDragEnter;
					PreviewDragLeave    -= formContent.HandlePreviewDragLeave;
					PreviewDragOver     -= formContent.HandlePreviewDragOver;
					PreviewDrop         -= formContent.HandlePreviewDrop;
					PreviewQueryContinueDrag -= formContent.HandlePreviewQueryContinueDrag;
					PreviewGiveFeedback -= formContent.HandlePreviewGiveFeedback;
				}
			}
			else if (newValue == DockingWindowState.Document)
			{
				// In document state the window forwards its preview keyboard, mouse and drag
				// events to the form; the handlers are added on each entry into this state.
				if (formContent != null)
				{
					PreviewKeyDown      += formContent.HandlePreviewKeyDown;
					PreviewKeyUp        += formContent.HandlePreviewKeyUp;

					PreviewMouseDown    += formContent.HandlePreviewMouseDown;
					PreviewMouseUp      += formContent.HandlePreviewMouseUp;
					PreviewMouseDoubleClick += formContent.HandlePreviewMouseDoubleClick;
					PreviewMouseMove    += formContent.HandlePreviewMouseMove;
								
					PreviewDragEnter    += formContent.HandlePreviewDragEnter;
					PreviewDragLeave    += formContent.HandlePreviewDragLeave;
					PreviewDragOver     += formContent.HandlePreviewDragOver;
					PreviewDrop         += formContent.HandlePreviewDrop;
					PreviewQueryContinueDrag += formContent.HandlePreviewQueryContinueDrag;
					PreviewGiveFeedback += formContent.HandlePreviewGiveFeedback;
				}

			}
		}


		/// <summary>
		/// Replaces a NaN dimension, which Rearrange sets on one axis when docked, with the dock
		/// site's actual size, then passes the size to the form's two dock-resize methods in that
		/// order.
		/// </summary>
		void RaiseDocResizeEvent() 
		{
			double width = formContent.Width;
			double height = formContent.Height;

			if (double.IsNaN(width))
				width = DockSite.ActualWidth;

			if (double.IsNaN(height))
				height = DockSite.ActualHeight;

			Size newSize = new Size(width, height);

			formContent.OnDoDockResize(newSize);
			formContent.OnDoDockResizeNotify(newSize);
		}


		internal Form Form {
			get { return formContent; }
			set { formContent = value; }
		}

		/// <summary>
		/// Maps the window's side relative to the workspace to a form dock style; Content becomes
		/// Fill and any unlisted direction None.
		/// </summary>
		internal DockStyle GetDockStyle()
		{
			switch (GetDirectionRelativeToWorkspace())
			{
				case Direction.None: 
					return DockStyle.None;

				case Direction.Top:
					return DockStyle.Top;

				case Direction.Left:
					return DockStyle.Left;

				case Direction.Bottom:
					return DockStyle.Bottom;
				
				case Direction.Right:
					return DockStyle.Right;
				
				case Direction.Content: 
					return DockStyle.Fill;
				
				default:
					return DockStyle.None;
			}
		}

		/// <summary>
		/// Docking is allowed only on sides both the form and its owner permit, and only when the
		/// owner allows child docking and the form allows docking to its parent. Example: form
		/// Top|Left with owner Left|Right allows only Left. Requires formContent and its Owner to
		/// be set.
		/// </summary>
		internal void SetDockingOrientation()
		{
			if (formContent.Owner.AllowChildDocking && formContent.AllowDockToParent)
			{
				DockingOrientationEnum intersection = formContent._dockingOrientation & formContent.Owner._dockingOrientation;
				
				CanDockTop    = (intersection & DockingOrientationEnum.Top) != 0; 
				CanDockBottom = (intersection & DockingOrientationEnum.Bottom) != 0; 
				CanDockLeft   = (intersection & DockingOrientationEnum.Left) != 0; 
				CanDockRight  = (intersection & DockingOrientationEnum.Right) != 0; 
			}
			else
			{
				CanDockBottom = false; 
				CanDockLeft   = false; 
				CanDockRight  = false; 
				CanDockTop    = false; 
			}
		}

	#region IFormContainer Members

		bool IFormContainer.Activate() {
			Activate();
			return true;
		}

		double IFormContainer.ActualHeight {
			get { return base.ActualHeight; }
		}

		double IFormContainer.ActualWidth {
			get { return base.ActualWidth; }
		}

		void IFormContainer.AdjustSizeToForm()
		{
			AdjustSizeToForm();
		}

		bool IFormContainer.Close() {
			return base.Close();
		}

		ParentFormType IFormContainer.FormType {
			get { return ParentFormType.DockingForm; }
		}

		Form IFormContainer.FormContent {
			get {
				return formContent;
			}
			set {
				formContent = value;
			}
		}

		double IFormContainer.Height {
			get { return base.Height; }
			set { base.Height = value; }
		}

		System.Windows.Media.ImageSource IFormContainer.Icon {
			get { return this.ImageSource; }
			set { this.ImageSource = value; }
		}

		
		/// <summary>
		/// Order matters: formContent is set before SetDockingOrientation reads it, and the window
		/// is moved off screen before Open, so it opens at -2000,-2000 until MoveOnScreen is
		/// called. Height adds the title-bar allowance and the system caption height.
		/// </summary>
		void IFormContainer.Initialize(Form parent) {
			Width = parent.Width + (2 * BORDER_WIDTH);
			Height = parent.Height + TITLE_BAR_HEIGHT + SystemParameters.WindowCaptionHeight;
			Title = parent.Text ?? string.Empty;
			formContent = parent;

			SetDockingOrientation();

			this.GotFocus += parent.HandleGotFocus;                    // so we can switch to document mode

			SizeChanged += new SizeChangedEventHandler(parent.OnSizeChanged);

			parent.Owner.dockSite.AddWindow(this);

			initialized = true;

			MoveOffScreen();

			this.Open();

			// A floating window takes the form's initial window size; otherwise its width matches
			// the form width with no border allowance.
			if (CanFloat)
				Float(parent.GetInitialWindowSize(this));
			else 
			{
				Width = parent.Width;
				Height = parent.Height + TITLE_BAR_HEIGHT + SystemParameters.WindowCaptionHeight;
			}

		}

		/// <summary>
		/// The container reports position 0,0 and ignores position writes; SetPosition and
		/// Rearrange likewise do nothing.
		/// </summary>
		double IFormContainer.Left {
			get { 
				return 0;
			}
			set { }
		}

		void IFormContainer.MoveOffScreen() {
			MoveOffScreen();
		}

		void IFormContainer.MoveOnScreen() {
			MoveOnScreen();
		}

		void IFormContainer.Rearrange() {
		}

		void IFormContainer.SetPosition(double left, double top) {
		}

		string IFormContainer.Title {
			get { return this.Title; }
			set { this.Title = value; }
		}

		double IFormContainer.Top {
			get { 
				return 0;
			}
			set { }
		}

		double IFormContainer.Width {
			get { return base.Width; }
			set { base.Width = value; }
		}

		/// <summary>
		/// Always reports Normal and ignores writes.
		/// </summary>
		System.Windows.WindowState IFormContainer.WindowState {
			get { return WindowState.Normal; }
			set { }
		}

	#endregion


	}

	/// <summary>
	/// Form-style mouse event data; positions are truncated to whole pixels relative to the given
	/// element.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class MouseEventArgs : System.EventArgs {

		MouseButtons button;
		int clicks;
		int xpos;
		int ypos;
		int delta;
		object originalSource;

		public MouseEventArgs(MouseButtons button, int clicks, int xpos, int ypos, int delta) {
			this.button = button;
			this.clicks = clicks;
			this.xpos = xpos;
			this.ypos = ypos;
			this.delta = delta;
		}
		/// <summary>
		/// Built from a plain mouse event, so the button is None and clicks and delta stay 0.
		/// </summary>
		internal MouseEventArgs(System.Windows.IInputElement control, System.Windows.Input.MouseEventArgs arg) {
			System.Windows.Point pt = arg.GetPosition(control);

			button = MouseButtons.None;
			this.originalSource = arg.OriginalSource;
			xpos = (int)pt.X;
			ypos = (int)pt.Y;
		}
		internal MouseEventArgs(System.Windows.IInputElement control, System.Windows.Input.MouseButtonEventArgs arg)
		{
			System.Windows.Point pt = arg.GetPosition(control);

			button = MouseButtons.None;
			xpos = (int)pt.X;
			ypos = (int)pt.Y;
			originalSource = arg.OriginalSource;

			// Any button other than Left, including Middle, is reported as Right.
			button = (arg.ChangedButton == System.Windows.Input.MouseButton.Left) ? MouseButtons.Left : MouseButtons.Right;
			clicks = arg.ClickCount;

		}
		public MouseButtons Button {
			get {
				return this.button;
			}
		}

		public int Clicks {
			get {
				return this.clicks;
			}
		}

		public System.Windows.Point Location {
			get {
				return new System.Windows.Point(xpos, ypos);
			}
		}

		public object OriginalSource {
			get { return originalSource; }
		}

		public int X {
			get {
				return this.xpos;
			}
		}

		public int Y {
			get {
				return this.ypos;
			}
		}
	}

	/// <summary>
	/// Form-style key event data wrapping a WPF key event; Handled reads and writes the wrapped
	/// event's Handled flag.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class KeyEventArgs : System.EventArgs {

        /// <summary>
        /// Maps keys to the lower-case character reported as KeyChar; numpad and main-keyboard
        /// plus, minus and period map to the same character.
        /// </summary>
        static System.Collections.Generic.IDictionary<System.Windows.Input.Key, char> keyChars;
        static KeyEventArgs()
        {
            keyChars = new System.Collections.Generic.Dictionary<System.Windows.Input.Key, char>();
            keyChars[System.Windows.Input.Key.A] = 'a'; 
            keyChars[System.Windows.Input.Key.B] = 'b'; 
            keyChars[System.Windows.Input.Key.C] = 'c'; 
            keyChars[System.Windows.Input.Key.D] = 'd'; 
            keyChars[System.Windows.Input.Key.E] = 'e'; 
            keyChars[System.Windows.Input.Key.F] = 'f'; 
            keyChars[System.Windows.Input.Key.G] = 'g'; 
            keyChars[System.Windows.Input.Key.H] = 'h'; 
            keyChars[System.Windows.Input.Key.I] = 'i'; 
            keyChars[System.Windows.Input.Key.J] = 'j'; 
            keyChars[System.Windows.Input.Key.K] = 'k'; 
            keyChars[System.Windows.Input.Key.L] = 'l'; 
            keyChars[System.Windows.Input.Key.M] = 'm'; 
            keyChars[System.Windows.Input.Key.N] = 'n'; 
            keyChars[System.Windows.Input.Key.O] = 'o'; 
            keyChars[System.Windows.Input.Key.P] = 'p'; 
            keyChars[System.Windows.Input.Key.Q] = 'q'; 
            keyChars[System.Windows.Input.Key.R] = 'r'; 
            keyChars[System.Windows.Input.Key.S] = 's'; 
            keyChars[System.Windows.Input.Key.T] = 't'; 
            keyChars[System.Windows.Input.Key.U] = 'u'; 
            keyChars[System.Windows.Input.Key.V] = 'v'; 
            keyChars[System.Windows.Input.Key.W] = 'w'; 
            keyChars[System.Windows.Input.Key.X] = 'x'; 
            keyChars[System.Windows.Input.Key.Y] = 'y'; 
            keyChars[System.Windows.Input.Key.Z] = 'z'; 
            keyChars[System.Windows.Input.Key.OemPlus] = '+';
            keyChars[System.Windows.Input.Key.Add] = '+'; 
            keyChars[System.Windows.Input.Key.OemComma] = ','; 
            keyChars[System.Windows.Input.Key.OemMinus] = '-';
            keyChars[System.Windows.Input.Key.Subtract] = '-'; 
            keyChars[System.Windows.Input.Key.OemPeriod] = '.'; 
            keyChars[System.Windows.Input.Key.Decimal] = '.'; 
            keyChars[System.Windows.Input.Key.Oem2] = '?'; 
            keyChars[System.Windows.Input.Key.Multiply] = '*'; 
            keyChars[System.Windows.Input.Key.Divide] = '/'; 
        }

        System.Windows.Input.KeyEventArgs argument;
        IControl source; 

        public virtual bool Alt {
            get;
            private set;
        }

        public bool Handled {
            get { return this.argument.Handled; }
            set { this.argument.Handled = value; }
        }
        
        public bool Control {
            get;
            private set;
        }
        
        public char KeyChar {
            get;
            private set;
        }
        
        public Keys KeyCode {
            get {
                System.Windows.Input.Key key = this.argument.Key;
                // Converts by enum name, so a WPF key becomes the Keys member of the same name
                // when one exists; Parse throws otherwise and the exception is ignored. With no
                // name match, left or right Shift maps to ShiftKey and every other key to Help.
                try { return (Keys) System.Enum.Parse(typeof(Keys), key.ToString()); } catch { }

                if (key == System.Windows.Input.Key.LeftShift || key == System.Windows.Input.Key.RightShift)
                    return Keys.ShiftKey;

                return Keys.Help;
            }
        }

        public Keys KeyData {
            get { return this.KeyCode; }
        }

        public int KeyValue {
            // The WPF Key value as an integer, not a Windows virtual-key code; for example Key.A
            // gives 44.
            get { return (int) this.argument.Key; }
        }

        public Keys Modifiers {
            get {
                Keys keys = Keys.None;

                // Assignment equals OR here because keys is still None.
                if (this.Alt)
                    keys = Keys.Alt;

                if (this.Control)
                    keys |= Keys.Control;

                if (this.Shift)
                    keys |= Keys.Shift;

                return keys;
            }
        }

        public virtual bool Shift {
            get;
            private set;
        }
				public bool SuppressKeyPress {
					get;
					set;
				}
        internal IControl Source{
            get {return this.source; }
        }

        internal KeyEventArgs(System.Windows.Input.KeyEventArgs args, IControl source) {
												// Assumes the event's device is a KeyboardDevice.
												System.Windows.Input.KeyboardDevice device = (args.Device as System.Windows.Input.KeyboardDevice);
            char indicator = '\0';

            //needed someplace to compare capslock status since it cannot be displayed in the chararter anyway
            bool isCapsLock = device.IsKeyToggled(System.Windows.Input.Key.Capital);


				this.argument = args;
                this.source = source;

				// Caps Lock counts as Shift, so Shift, Modifiers and KeyChar all report Shift
				// while Caps Lock is on.
				this.Shift = isCapsLock || ((device.Modifiers & System.Windows.Input.ModifierKeys.Shift) != 0);
                this.Control = ((device.Modifiers & System.Windows.Input.ModifierKeys.Control) != 0);
                this.Alt = ((device.Modifiers & System.Windows.Input.ModifierKeys.Alt) != 0);


                // TryGetValue sets indicator to the null character when the key is not in the
                // table. Shifted letters become upper case; symbols are unchanged by ToUpper, so
                // Shift with OemComma still reports ','.
                if (KeyEventArgs.keyChars.TryGetValue(args.Key, out indicator) && this.Shift) {
                    indicator = char.ToUpper(indicator);
				}
                this.KeyChar = indicator;
			}
	}
}
