using System.Collections.Generic;
using System.Security.Permissions;

using Microsoft.Build.Framework;
using Microsoft.Build.Utilities;

namespace Elmerio.TD.Compiler.Typhoon
{
    //	ExpressionList Generic Collection Class
    //=======================================================================================
    public class ExpressionList : System.Collections.Generic.List<Expression>
    {
        //	Constructor(s)
        //===================================================================================
        public ExpressionList()
        {
        }
    }
}
