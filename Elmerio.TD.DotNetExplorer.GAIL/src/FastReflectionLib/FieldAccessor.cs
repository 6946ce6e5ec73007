/*
 * Reads a field through a delegate compiled once from an expression tree in the constructor, and
 * GetValue reuses it on every call. For an instance field the object argument is cast to the
 * field's reflected type. For a static field the argument is ignored, and the value is always
 * returned boxed as object.
 */
using System;
using System.Reflection;
using System.Reflection.Emit;
using System.Linq.Expressions;

namespace FastReflectionLib
{
    public class FieldAccessor : IFieldAccessor
    {
        public FieldInfo FieldInfo { get; private set; }

        public FieldAccessor(FieldInfo fieldInfo)
        {
            FieldInfo = fieldInfo;
            m_getter = GetDelegate(fieldInfo);
        }

        private Func<object, object> GetDelegate(FieldInfo fieldInfo)
        {
            var instance = Expression.Parameter(typeof(object), "instance");
            var instanceCast = fieldInfo.IsStatic ? null :
                Expression.Convert(instance, fieldInfo.ReflectedType);

            var fld = Expression.Field(instanceCast, fieldInfo);
            var fldCast = Expression.Convert(fld, typeof(object));

            var t = Expression.Lambda<Func<object, object>>(fldCast, instance);
            return t.Compile();
        }

        #region IFieldAccessor Members
        private Func<object, object> m_getter;

        public object GetValue(object instance)
        {
            return m_getter(instance);
        }
        #endregion
    }
}
