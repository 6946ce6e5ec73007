/*
 * Supplies FastReflectionCache with field accessors built by
 * FastReflectionFactories.FieldAccessorFactory for each FieldInfo key.
 */
using System.Reflection;

namespace FastReflectionLib
{
    public class FieldAccessorCache : FastReflectionCache<FieldInfo, IFieldAccessor>
    {
        protected override IFieldAccessor Create(FieldInfo key)
        {
            return FastReflectionFactories.FieldAccessorFactory.Create(key);
        }
    }
}
