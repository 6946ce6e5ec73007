/*
 * Turns a MethodInfo into a compiled delegate, so the method can be called with an object instance
 * and an object array. The expression tree is built and compiled once, in the constructor. Each
 * Invoke then only runs the stored delegate, and a void method yields null.
 */
using System;
using System.Linq.Expressions;
using System.Reflection;
using System.Collections.Generic;
using System.Text;

namespace FastReflectionLib
{
    public class MethodInvoker : IMethodInvoker
    {
        /// <summary>
        /// Compiled once by CreateInvokeDelegate and not reassigned after the constructor.
        /// </summary>
        private Func<object, object[], object> m_invoker;

        /// <summary>
        /// Gets the method info.
        /// </summary>
        /// <value>The method info.</value>
        public MethodInfo MethodInfo
        {
            get;
            private set;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="MethodInvoker"/>.
        /// </summary>
        /// <param name="methodInfo"></param>
        public MethodInvoker(MethodInfo methodInfo)
        {
            this.MethodInfo = methodInfo;
            this.m_invoker = CreateInvokeDelegate(methodInfo);
        }

        /// <summary>
        /// Invokes the method with the specified instance and parameters.
        /// </summary>
        /// <param name="instance">The instance.</param>
        /// <param name="parameters">The parameters.</param>
        /// <returns></returns>
        public object Invoke(object instance, params object[] parameters)
        {
            // parameters needs at least one slot per declared parameter, each convertible to the
            // declared type. A wrong type throws InvalidCastException, and null for a value type
            // fails on unboxing. instance is ignored for static methods.
            return this.m_invoker(instance, parameters);
        }

        private static Func<object, object[], object> CreateInvokeDelegate(MethodInfo methodInfo)
        {
            ParameterExpression instanceParameter
                = Expression.Parameter(typeof(object), "instance");

            ParameterExpression parametersParameter
                = Expression.Parameter(typeof(object[]), "parameters");

            List<Expression> parameterExpressions = new List<Expression>();
            ParameterInfo[] paramInfos = methodInfo.GetParameters();

            for (int i = 0; i < paramInfos.Length; i++)
            {
                // Reads parameters[i] and converts it to the declared type, which unboxes value
                // types.
                BinaryExpression valueObj = Expression.ArrayIndex(parametersParameter, Expression.Constant(i));
                UnaryExpression valueCast = Expression.Convert(valueObj, paramInfos[i].ParameterType);
                parameterExpressions.Add(valueCast);
            }

            // A static method is called with no target; otherwise instance is cast to the method's
            // ReflectedType.
            UnaryExpression instanceCast = methodInfo.IsStatic ? null : Expression.Convert(instanceParameter, methodInfo.ReflectedType);
            MethodCallExpression methodCall = Expression.Call(instanceCast, methodInfo, parameterExpressions);

            // A void call has no value to convert to object, so it is compiled as an Action and
            // wrapped to return null.
            if (methodCall.Type == typeof(void))
            {
                Expression<Action<object, object[]>> lambda = Expression.Lambda<Action<object, object[]>>(methodCall, instanceParameter, parametersParameter);
                Action<object, object[]> execute = lambda.Compile();
                return delegate(object instance, object[] parameters)
                {
                    execute(instance, parameters);
                    return null;
                };
            }
            else
            {
                // This conversion boxes value-type results.
                UnaryExpression castMethodCall = Expression.Convert(methodCall, typeof(object));
                Expression<Func<object, object[], object>> lambda = Expression.Lambda<Func<object, object[], object>>(castMethodCall, instanceParameter, parametersParameter);
                return lambda.Compile();
            }
        }

        object IMethodInvoker.Invoke(object instance, params object[] parameters)
        {
            return this.Invoke(instance, parameters);
        }
    }
}
