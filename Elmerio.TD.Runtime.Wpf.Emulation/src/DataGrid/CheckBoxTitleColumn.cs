/*
 * Check box grid column that adds nothing of its own and behaves as CheckBoxColumn.
 */
using System.Windows;
using System.Windows.Controls;
using Elmerio.TD.Common;
using Telerik.Windows;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid {
	public class CheckBoxTitleColumn : CheckBoxColumn {
		public CheckBoxTitleColumn() : base()
		{
			
		}

	}
}
