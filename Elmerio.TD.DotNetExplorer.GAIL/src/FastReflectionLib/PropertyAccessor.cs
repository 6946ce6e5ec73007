/*
 * Wraps one property in two delegates compiled once in the constructor. The getter takes the
 * instance as object and returns the value boxed; the setter takes both the instance and the value
 * as object. GetValue and SetValue only call these delegates, and throw NotSupportedException when
 * the property has no public accessor of that kind.
 */
using System;
using System.Linq.Expressions;
using System.Reflection;

namespace FastReflectionLib
{
    /// <summary>
    /// Reads and writes a property through compiled expressions, which avoids PropertyInfo.GetValue
    /// and SetValue on each call.
    /// </summary>
    public class PropertyAccessor : IPropertyAccessor
    {
        public PropertyInfo PropertyInfo { get; private set; }

        private Func<object, object> m_getter;
        private Action<object, object> m_setter;

        public PropertyAccessor(PropertyInfo propertyInfo)
        {
            PropertyInfo = propertyInfo;
            var instance = Expression.Parameter(typeof(object), "instance");
            var value = Expression.Parameter(typeof(object), "value");
            // GetGetMethod and GetSetMethod without arguments return only public accessors, so a
            // property with a private setter leaves m_setter null.
            MethodInfo getMethod = propertyInfo.GetGetMethod();
            MethodInfo setMethod = propertyInfo.GetSetMethod();

            if (getMethod != null)
            {
                // For a static accessor the call target is null, so the instance argument is
                // ignored. Otherwise the instance is cast to the reflected type, and an instance
                // of another type fails with InvalidCastException when the delegate runs.
                var instanceCast = getMethod.IsStatic ? null : Expression.Convert(instance, propertyInfo.ReflectedType);
                var get = Expression.Convert(Expression.Call(instanceCast, getMethod), typeof(object));
                m_getter = Expression.Lambda<Func<object, object>>(get, instance).Compile();
            }
            if (setMethod != null)
            {
                var instanceCast = setMethod.IsStatic ? null : Expression.Convert(instance, propertyInfo.ReflectedType);
                // The value is converted to the property type, so a boxed int can set an int
                // property but a boxed long cannot.
                var set = Expression.Call(instanceCast, setMethod, Expression.Convert(value, propertyInfo.PropertyType));
                m_setter = Expression.Lambda<Action<object, object>>(set, instance, value).Compile();
            }
        }

        #region IPropertyAccessor Members
        public object GetValue(object instance)
        {
            if (m_getter == null)
            {
                throw new NotSupportedException("Get method is not defined for this property.");
            }
            return m_getter(instance);
        }

        public void SetValue(object instance, object value)
        {
            if (m_setter == null)
            {
                throw new NotSupportedException("Set method is not defined for this property.");
            }
            m_setter(instance, value);
        }
        #endregion
    }
}
