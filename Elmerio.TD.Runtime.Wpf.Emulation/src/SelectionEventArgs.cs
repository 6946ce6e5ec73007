using System;
using System.Windows.Controls;
using System.Windows;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
	#region SelectionEventArgs
	/// <summary>
	/// Summary description for SelectionEventArgs.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
    public class SelectionEventArgs : EventArgs
	{
		#region Class implementation
		/// <summary>
		/// Initialize a new instance of this event.
		/// </summary>
		internal SelectionEventArgs()
		{
		}

		#endregion
	}
	#endregion
}
