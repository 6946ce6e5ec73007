using System;
using System.Reflection;

namespace FastReflectionLib
{
    /// <summary>
    /// Performs generic object and type based caching. Only makes sense for Reflection types 
    /// that perform lookup based on types and is not instance specific (such as ConstructorInfo,
    /// MethodInfo, etc)
    /// </summary>
    /// <typeparam name="TKey">Type of the caching key</typeparam>
    /// <typeparam name="TValue">Type of the caching value</typeparam>
    public interface IFastReflectionCache<TKey, TValue>
    {
        /// <summary>
        /// Get the cached value corresponding to the provided key
        /// </summary>
        TValue Get(TKey key);
    }

    /// <summary>
    /// Factory method that creates items to add to a cache
    /// </summary>
    /// <typeparam name="TKey">Type of the key</typeparam>
    /// <typeparam name="TValue">Type of the value</typeparam>
    public interface IFastReflectionFactory<TKey, TValue>
    {
        /// <summary>
        /// Create a new cache item and return it
        /// </summary>
        TValue Create(TKey key);
    }
}
