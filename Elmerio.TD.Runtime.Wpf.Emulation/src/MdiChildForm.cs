/*
 * Hosts an emulated Form as an Actipro document window in the parent's standard MDI host and
 * implements IFormContainer by forwarding to its own members. Initialize places the form and its
 * status bar in a LayoutGrid, registers the form in the parent's MDI child list, and adds the
 * window to the dock site only once the parent is completely open. Size flows both ways:
 * AdjustSizeToForm sets the window height from the form, while SizeChanged resizes the form to the
 * window through Rearrange. MoveOffScreen parks the window at -2000,-2000; while off screen, Left,
 * Top and SetPosition work on the saved position, and MoveOnScreen restores it.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using ActiproSoftware.Windows.Themes;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
	internal class MdiChildForm : ActiproSoftware.Windows.Controls.Docking.DocumentWindow, IFormContainer
	{
		private const string DEFAULT_ICON = "images\\Vallara.ico";

		private Form form;
		private double savedTop, savedLeft;
		private bool initialized = false;
		private bool isOffScreen = false;

		internal MdiChildForm(Form form)
		{
			// Copies each resource named in Form.actiproWindowKeys from the application into this
			// window's own resources; a key not found stores null.
			for (int i = 0; i < Form.actiproWindowKeys.Length; i++)
			{
			   this.Resources[Form.actiproWindowKeys[i]] = System.Windows.Application.Current.TryFindResource(Form.actiproWindowKeys[i]);
			}

            this.form = form;
            this.SizeChanged += new SizeChangedEventHandler(MyDocumentWindow_SizeChanged);

			// Falls back to the default icon image when the form has none.
			ImageSource image = form.Icon == null ? Utils.GetImageSource(DEFAULT_ICON) : Utils.GetIconSource(form.Icon);
            Binding backgroundBind = new Binding("Background");
            backgroundBind.Source = form;            

            // The window's background follows the form's Background through this binding.
            this.SetBinding(System.Windows.Controls.Control.BackgroundProperty, backgroundBind);

            this.ImageSource = image;
		}

		internal void AdjustSizeToForm()
		{
            if (form.WindowState == FormWindowState.Normal)
            {
                // Only Normal state is adjusted. Example: InitialHeight 300, a MainMenu whose
                // Height is NaN, and a visible status bar 22 high give 300 + 38 + 28 + 22 = 388.
                double offset = form.InitialHeight + 38;

                if (form.Menu != null && form.Menu is MainMenu)
                {
                    MainMenu mainMenu = form.Menu as MainMenu;
                    // A NaN (auto) menu height is counted as 28.
                    double height = double.IsNaN(mainMenu.Height) ? 28 : mainMenu.Height;

                    offset += height;                    
                }
                if (form.statusBar.Visibility == Visibility.Visible)
                {
                    offset += form.statusBar.Height;
                }

                this.StandardMdiHeight = offset;
            }
		}

		internal void MoveOffScreen()
		{
            // The guard keeps a second call from overwriting the saved position with -2000.
            if (!isOffScreen)
            {
                savedLeft = this.StandardMdiLeft;
                savedTop = this.StandardMdiTop;
                this.StandardMdiLeft = -2000;
                this.StandardMdiTop = -2000;
                isOffScreen = true;
            }
		}

		internal void MoveOnScreen()
		{
            if (isOffScreen)
            {
                // Put back exactly where the window was before parking, or where SetPosition or
                // Left/Top moved the saved position meanwhile.
                this.StandardMdiLeft = savedLeft;
                this.StandardMdiTop = savedTop;
                isOffScreen = false;
            }
		}

		internal void Rearrange()
        {
            Rearrange(new Size(ActualWidth, ActualHeight));
		}

        private void Rearrange(Size size)
        {
            ActiproSoftware.Windows.Controls.Docking.StandardMdiHost host;

            if (form != null)
            {
                // Reaches the MDI host through the parent's dock-site workspace, so the form needs
                // an MdiParent with a dock site here.
                host = ((ContentControl)form.MdiParent.dockSite.Workspace).Content as ActiproSoftware.Windows.Controls.Docking.StandardMdiHost;

                form.UpdateMDIParentTitle();

                if (host.AreWindowsMaximized)
                {
                    // With maximized windows the form gets NaN sizes and sizes itself to the
                    // available space.
                    form.Width = Double.NaN;
                    form.Height = Double.NaN;
                }
                else
                {
                    // Example: a 400x300 window with a visible status bar of ActualHeight 22 gives
                    // height max(50, 270) - 22 = 248 and width 390; the floor of 50 applies before
                    // the status bar is subtracted, and both results are floored at 10.
                    double height = Math.Max(50, size.Height - 30);
                    if (form.statusBar.Visibility == Visibility.Visible)
                    {
                        height -= form.statusBar.ActualHeight;
                    }
                    form.Width = Math.Max(size.Width - 10, 10);
                    form.Height = Math.Max(height, 10);
                }
            }                      
        }
        
		internal void SetPosition(double left, double top)
		{
            // While off screen the new position is only saved, so it takes effect at MoveOnScreen.
            if (isOffScreen)
            {
                savedLeft = left;
                savedTop = top;
            }
            else
            {
                this.StandardMdiLeft = left;
                this.StandardMdiTop = top;
            }
		}
		
		internal void SetNativeControlsVisible(bool visible)
		{
			if (visible)
			{
				Utils.SetNativeControlVisibility(form.FormCanvas, true);
			}
			else
			{
			   Utils.SetNativeControlVisibility(form.FormCanvas, false);
			}
		}

        private void MyDocumentWindow_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            Rearrange(e.NewSize);
        }

		internal Form Form
		{
			get
			{
				return form;
			}
		}

		internal bool Initialized
		{
			get
			{
				return initialized;
			}
			set
			{
				initialized = value;
			}
		}

		internal double Left
        {
            get
            {
                // Off screen, the saved position is reported, never the -2000 parking value.
                return isOffScreen ? savedLeft : this.StandardMdiLeft;
            }

            set
            {
                if (isOffScreen)
                    savedLeft = value;
                else
                    this.StandardMdiLeft = value;
            }
		}
		internal double Top
        {
            get
            {
                return isOffScreen ? savedTop : this.StandardMdiTop;
            }
            set
            {
                if (isOffScreen)
                    savedTop = value;
                else
                    this.StandardMdiTop = value;
            }
        }


        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);

            // Moves of the window are passed to the form's dock site as deltas; a change from 100
            // to 130 moves it by (30, 0). NaN old or new values are skipped.
            if (e.Property == ActiproSoftware.Windows.Controls.Docking.DockingWindow.StandardMdiLeftProperty)
            {
                double oldvalue = (double)e.OldValue;
                double newvalue = (double)e.NewValue;

                if (form.dockSite != null && !double.IsNaN(oldvalue) && !double.IsNaN(newvalue))
                {
                    form.dockSite.DockSiteMoved(newvalue - oldvalue, 0);
                }

                // Once Initialized is set, any move sets the parent's MDI layout to None.
                if (initialized && form != null)
                {
                    form.MdiParent.mdiLayout = MdiLayout.None;                    
                }
            }
            else if (e.Property == ActiproSoftware.Windows.Controls.Docking.DockingWindow.StandardMdiTopProperty)
            {
                double oldvalue = (double)e.OldValue;
                double newvalue = (double)e.NewValue;

                if (form.dockSite != null && !double.IsNaN(oldvalue) && !double.IsNaN(newvalue))
                {
                    // Same as for Left, but the delta is vertical: (0, new - old).
                    form.dockSite.DockSiteMoved(0, newvalue - oldvalue);
                }

                if (initialized && form != null)
                {
                    form.MdiParent.mdiLayout = MdiLayout.None;				    
                }
            }
        }

        bool IFormContainer.Activate()
        {
            // Activation always reports success.
            this.Activate();
            return true;            
        }

        double IFormContainer.ActualHeight
        {
            get
            {
                return this.ActualHeight;
            }
        }

        double IFormContainer.ActualWidth
        {
            get
            {
                return this.ActualWidth;
            }
        }

        void IFormContainer.AdjustSizeToForm()
        {
            this.AdjustSizeToForm();
        }

        bool IFormContainer.Close()
        {
            // Closing always reports success.
            this.Close();
            return true;
        }

        ParentFormType IFormContainer.FormType
        {
            get
            {
                return ParentFormType.MdiChildForm;
            }
        }

        Form IFormContainer.FormContent
        {
            get
            {
                return form;
            }
            set
            {
                form = value;
            }
        }

        double IFormContainer.Height
        {
            get
            {
                return Height;
            }
            set
            {
                Height = value;
            }
        }

        ImageSource IFormContainer.Icon
        {
            get
            {
                return ImageSource;
            }
            set
            {
                ImageSource = value;
            }
        }

        void IFormContainer.Initialize(Form parent)
        {
            // The form fills the layout and its status bar is added after it, both inside the
            // window content.
            LayoutGrid layout = new LayoutGrid(System.Windows.Media.Brushes.Aqua);

            Title = parent.Title;
            VerticalContentAlignment = VerticalAlignment.Top;

            layout.Add(parent, true);
            layout.Add(parent.CreateStatusBar(), false);
            Content = layout;
            parent.IsMdiChild = true;

            // The form is registered as an MDI child of its parent whether or not the window is
            // shown yet.
            parent.MdiParent.mdiChildren.Add(parent);

            // The window joins the dock site now only if the parent is already completely open.
            if(parent.MdiParent.isCompletelyOpen)
            {
                parent.MdiParent.dockSite.AddWindow(this);
            }            
        }

        double IFormContainer.Left
        {
            get
            {
                return Left;
            }
            set
            {
                Left = value;
            }
        }

        void IFormContainer.MoveOffScreen()
        {
            this.MoveOffScreen();
        }

        void IFormContainer.MoveOnScreen()
        {
            this.MoveOnScreen();
        }

        void IFormContainer.Rearrange()
        {
            this.Rearrange();
        }

        void IFormContainer.SetPosition(double left, double top)
        {
            this.SetPosition(left, top);
        }

        string IFormContainer.Title
        {
            get
            {
                return Title;
            }

            set
            {
                Title = value;
            }
        }

        double IFormContainer.Top
        {
            get
            {
                return Top;
            }

            set
            {
                Top = value;
            }
        }

        double IFormContainer.Width
        {
            get
            {
                return Width;
            }

            set
            {
                Width = value;
            }
        }
           
        WindowState IFormContainer.WindowState
        {
            // Always reports Normal, and assignments are ignored.
            get
            {
                return WindowState.Normal;
            }
            set
            {
            }
        }
    }
}
