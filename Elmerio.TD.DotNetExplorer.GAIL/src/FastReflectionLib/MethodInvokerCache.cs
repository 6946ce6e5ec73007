/*
 * Supplies FastReflectionCache with method invokers built by
 * FastReflectionFactories.MethodInvokerFactory for each MethodInfo key.
 */
using System.Reflection;

namespace FastReflectionLib
{
    public class MethodInvokerCache : FastReflectionCache<MethodInfo, IMethodInvoker>
    {
        protected override IMethodInvoker Create(MethodInfo key)
        {
            return FastReflectionFactories.MethodInvokerFactory.Create(key);
        }
    }
}
