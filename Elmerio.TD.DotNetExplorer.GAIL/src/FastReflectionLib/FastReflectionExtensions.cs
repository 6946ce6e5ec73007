/*
 * Extension methods that stand in for reflection calls: method invocation, property and field
 * access, and constructor invocation. Each one fetches an invoker or accessor for the member from
 * FastReflectionCaches and calls it.
 */
using System.Reflection;

namespace FastReflectionLib
{
    public static class FastReflectionExtensions
    {
        #region MethodInfo
        public static object FastInvoke(this MethodInfo methodInfo, object instance, params object[] parameters)
        {
            var methodInvoker = FastReflectionCaches.MethodInvokerCache.Get(methodInfo);
            return methodInvoker.Invoke(instance, parameters);
        }
        #endregion

        #region PropertyInfo
        /// <summary>
        /// The setter and the getter share the same cached accessor for a given property.
        /// </summary>
        public static void FastSetValue(this PropertyInfo propertyInfo, object instance, object value)
        {
            var valueSetter = FastReflectionCaches.PropertyAccessorCache.Get(propertyInfo);
            valueSetter.SetValue(instance, value);
        }

        public static object FastGetValue(this PropertyInfo propertyInfo, object instance)
        {
            var valueGetter = FastReflectionCaches.PropertyAccessorCache.Get(propertyInfo);
            return valueGetter.GetValue(instance);
        }
        #endregion

        #region FieldInfo
        public static object FastGetValue(this FieldInfo fieldInfo, object instance)
        {
            var valueGetter = FastReflectionCaches.FieldAccessorCache.Get(fieldInfo);
            return valueGetter.GetValue(instance);
        }
        #endregion

        #region Constructor Info
        /// <summary>
        /// Unlike the method overload, this takes no instance; the invoker builds the object from
        /// parameters alone.
        /// </summary>
        public static object FastInvoke(this ConstructorInfo constructorInfo, params object[] parameters)
        {
            var constructorInvoker = FastReflectionCaches.ConstructorInvokerCache.Get(constructorInfo);
            return constructorInvoker.Invoke(parameters);
        }
        #endregion
    }
}
