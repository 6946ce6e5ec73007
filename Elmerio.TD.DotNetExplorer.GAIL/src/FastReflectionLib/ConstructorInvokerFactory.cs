/*
 * Creates a new ConstructorInvoker for each ConstructorInfo; the interface method forwards to the
 * public Create.
 */
using System.Reflection;

namespace FastReflectionLib
{
	public class ConstructorInvokerFactory : IFastReflectionFactory<ConstructorInfo, IConstructorInvoker>
    {
        #region IFastReflectionFactory Members
		IConstructorInvoker IFastReflectionFactory<ConstructorInfo, IConstructorInvoker>.Create(ConstructorInfo key)
        {
            return this.Create(key);
        } 
        #endregion

        public IConstructorInvoker Create(ConstructorInfo key)
        {
            return new ConstructorInvoker(key);
        }
    }
}
