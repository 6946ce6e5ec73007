using System;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using Telerik.Windows.Data;
using System.Windows.Markup;
using System.Linq;

#if !RUNTIMEDLL
using Elmerio.TD.Common;
#else
using Elmerio.TD.Runtime;
#endif

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
    /// <summary>
    /// Tell potential users of this package how we're renaming event args from the base class
    /// </summary>
    public class CellValidatingEventArgs : EventArgs
    {
        private GridViewCellValidatingEventArgs evt;
        /// <summary>
        /// Create a new event from the base class
        /// </summary>
        public CellValidatingEventArgs(GridViewCellValidatingEventArgs evt) { this.evt = evt; }
        public GridViewCell Cell { get { return evt.Cell; } }
        public GridViewRowItem Row { get { return evt.Row; } }
        public bool IsValid { get { return evt.IsValid; } set { evt.IsValid = value; } }
        public string ErrorMessage { get { return evt.ErrorMessage; } set { evt.ErrorMessage = value; } }
    }
}
