/*
 * Supplies FastReflectionCache with property accessors, constructing PropertyAccessor directly
 * instead of going through a factory.
 */
using System.Reflection;

namespace FastReflectionLib
{
    public class PropertyAccessorCache : FastReflectionCache<PropertyInfo, IPropertyAccessor>
    {
        protected override IPropertyAccessor Create(PropertyInfo key)
        {
            return new PropertyAccessor(key);
        }
    }
}
