/*
 * Ordered list of Parameter objects that adds no members of its own.
 */
using System.Collections.Generic;

namespace Elmerio.TD.DotNetExplorer.GAIL.Serializer
{
    public class ParameterList : List<Parameter>
    {
        public ParameterList()
        {
            
        }
    }
}
