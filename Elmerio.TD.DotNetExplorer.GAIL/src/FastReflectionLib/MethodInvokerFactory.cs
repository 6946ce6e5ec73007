/*
 * MethodInvokerFactory builds a new MethodInvoker per MethodInfo. FastReflectionCache memoizes
 * whatever a subclass's Create returns, storing it per key in a Dictionary.
 */
using System.Linq.Expressions;
using System.Reflection;
using System.Collections.Generic;

namespace FastReflectionLib
{
    public class MethodInvokerFactory : IFastReflectionFactory<MethodInfo, IMethodInvoker>
    {
        public IMethodInvoker Create(MethodInfo key)
        {
            return new MethodInvoker(key);
        }
    }

    public abstract class FastReflectionCache<TKey, TValue> : IFastReflectionCache<TKey, TValue>
    {
        private Dictionary<TKey, TValue> m_cache = new Dictionary<TKey, TValue>();

        protected abstract TValue Create(TKey key);

        /// <summary>
        /// The first Get for a key calls Create and stores the result, even a null one; later calls
        /// return the stored value. A null key throws from the Dictionary.
        /// </summary>
        public TValue Get(TKey key)
        {
            TValue value;
            value = default(TValue);

            if (!m_cache.TryGetValue(key, out value))
            {
                value = Create(key);
                m_cache[key] = value;
            }

            return value;
        }
    }
}
