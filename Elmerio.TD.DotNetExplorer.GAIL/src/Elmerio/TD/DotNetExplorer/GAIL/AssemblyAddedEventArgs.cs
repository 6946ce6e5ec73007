/*
 * Event data that carries an added assembly and a settable Cancel flag for handlers.
 */
using System;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
    public class AssemblyAddedEventArgs : EventArgs
    {
        public bool Cancel { get; set; }
        public IGAssembly AddedAssembly { get; set; }
    }
}
