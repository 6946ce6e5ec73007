using System.Collections.Generic;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
    /// <summary>
    /// List of methods of a .NET class
    /// </summary>
    public class GMethodList : GBaseMethodList
    {
        /// <summary>
        /// Initializes a new instance of the Gail Method List class
        /// </summary>
        public GMethodList()
        {

        }
    }
}
