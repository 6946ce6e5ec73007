/*
 * Attaches a tooltip built by Utils.CreateToolTip only to controls that are WPF FrameworkElements;
 * other controls are left unchanged.
 */
using System.Windows;
using System.ComponentModel;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
	#region ToolTip
	public class ToolTip 
	{
		public ToolTip( IContainer container)
		{}

		public void SetToolTip(IControl control, string tip)
		{
			if (control is FrameworkElement)
			{
				FrameworkElement fe = control as FrameworkElement;
				fe.ToolTip = Utils.CreateToolTip(tip);
			}
		}
	}
	#endregion
}
