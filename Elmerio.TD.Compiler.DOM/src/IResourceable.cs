using System.Resources;
using System.Collections.Generic;

namespace Elmerio.TD.Compiler.DOM {
    /// <summary>
    /// Implemented by elements that carry resources to be written through a resource writer.
    /// </summary>
    internal interface IResourceable {
        bool HasResource {
            get;
        }
        void EnumerateResources(List<string> resList);
        /// <summary>
        /// resFileCreated is passed by reference so each call can update one shared flag.
        /// </summary>
        void GenerateResource(IResourceWriter resWriter, ref bool resFileCreated);
    }
}
