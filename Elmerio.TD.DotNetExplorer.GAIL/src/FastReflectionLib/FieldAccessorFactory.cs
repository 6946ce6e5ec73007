/*
 * Builds a new FieldAccessor for each FieldInfo given, with no caching of its own.
 */
using System.Linq.Expressions;
using System.Reflection;

namespace FastReflectionLib
{
    public class FieldAccessorFactory : IFastReflectionFactory<FieldInfo, IFieldAccessor>
    {
        public IFieldAccessor Create(FieldInfo key)
        {
            return new FieldAccessor(key);
        }
    }
}
