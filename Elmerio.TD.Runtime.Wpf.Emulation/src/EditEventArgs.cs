/*
 * Carries the old and new label text to validation; setting cancelled rejects the edit, and the
 * editor stays active and regains focus.
 */
using System;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
	internal class EditEventArgs : EventArgs
	{
		internal string oldValue;
		internal string newValue;
		internal bool cancelled;

		internal EditEventArgs(string oldValue, string newValue)
		{
			this.oldValue = oldValue;
			this.newValue = newValue;
			cancelled = false;
		}
	}
}
