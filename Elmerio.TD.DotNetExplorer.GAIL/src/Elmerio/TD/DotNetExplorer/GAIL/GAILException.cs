/*
 * Exception type for GAIL that adds no state beyond the base Exception, offering only a
 * parameterless and a message constructor.
 */
using System;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
    /// <summary>
    /// Custom Exception for GAIL
    /// </summary>
    public class GAILException : Exception
    {
        public GAILException()
            : base()
        {
             
        }
        public GAILException (string message) : base(message)
        {
            
        }
        
    }
}
