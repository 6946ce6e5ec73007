/*
 * Supplies the base cache with a constructor invoker for a ConstructorInfo, built by
 * ConstructorInvokerFactory.
 */
using System.Reflection;

namespace FastReflectionLib
{
	public class ConstructorInvokerCache : FastReflectionCache<ConstructorInfo, IConstructorInvoker>
	{
		protected override IConstructorInvoker Create(ConstructorInfo key)
		{
			return  FastReflectionFactories.ConstructorInvokerFactory.Create(key);
		}
	}
}
