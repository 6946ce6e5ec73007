/*
 * Wraps a FontChooserControl in a fixed-size WPF window and exposes the chooser's Font. ShowDialog
 * runs the window modally through Form.ShowDialog with the given owner, then turns the internal
 * Cancelled flag into Cancel or OK. The chooser receives this window when it is constructed.
 * Cancelled starts false and can be set only from inside the assembly.
 */
using System.Windows;
using System.Windows.Controls;
using Drawing = System.Drawing;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
	#region FontDialog
	public class FontDialog : Window
	{
		#region Construction
		public FontDialog()
		{
			Grid panel = new Grid();	

			control = new FontChooserControl(this);

			Content = panel;
			panel.Children.Add(control);
			
			Width = control.Width;
			Height = control.Height + 30;
			panel.Width = control.Width;
			panel.Height = control.Height + 30;

			ResizeMode = ResizeMode.NoResize;
			Title = "Font";

			Cancelled = false;
			// FindResource throws if no resource has this key; a resource that is not a Brush
			// becomes null through the as-cast.
			Background = this.FindResource("DialogBackgroundBrush") as System.Windows.Media.Brush;
		}
		#endregion

		#region Properties
		public bool AllowScriptChange
		{
			get ; set ;
		}

		public bool AllowSimulations
		{
			get ; set ;
		}

		public bool AllowVectorFonts
		{
			get ; set ;
		}

		public bool AllowVerticalFonts
		{
			get ; set ;
		}

		public bool ShowHelp
		{
			get ; set ;
		}

		public Drawing.Font Font
		{
			get { return control.Font; }
			set { control.Font = value; }
		}
	
		internal bool Cancelled
		{
			get ; set ;
		}
		#endregion 

		#region Methods
		/// <summary>
		/// Cancelled is not cleared here, so a later call returns Cancel again unless something
		/// resets the flag.
		/// </summary>
		public DialogResult ShowDialog(Window window)
		{
			Form.ShowDialog(this, window);
			if(Cancelled)
				return Emulation.DialogResult.Cancel;
			else
				return Emulation.DialogResult.OK;
		}
		#endregion // Methods

		#region Variables
		private FontChooserControl control;
		#endregion
	}
	#endregion
}
