using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using System.Reflection;

namespace FastReflectionLib
{
  /// <summary>
  /// Wraps a constructor in a delegate compiled once, so each creation skips reflection-based
  /// invocation.
  /// </summary>
  public class ConstructorInvoker : IConstructorInvoker
  {
    /// <value>The constructor info.</value>
    public ConstructorInfo ConstructorInfo { get; private set; }

    #region IConstructorInvoker Members

    /// <summary>
    /// Invokes the specified parameters.
    /// </summary>
    /// <param name="parameters">The parameters.</param>
    public object Invoke(params object[] parameters)
    {
      // Arguments must follow the declaration order. Fewer elements than parameters throws
      // IndexOutOfRangeException, and extra elements are ignored. A null for a value-type
      // parameter throws NullReferenceException, and a wrong type throws InvalidCastException.
      return m_invoker.Invoke(parameters);
    }

    object IConstructorInvoker.Invoke(params object[] parameters)
    {
      return Invoke(parameters);
    }

    #endregion

    private Func<object[], object> m_invoker;

    /// <summary>
    /// Initializes a new instance of the <see cref="ConstructorInvoker"/> class.
    /// </summary>
    /// <param name="constructorInfo">The constructor info.</param>
    public ConstructorInvoker(ConstructorInfo constructorInfo)
    {
      ConstructorInfo = constructorInfo;

      // Compiling the expression is the expensive step, so reuse one instance per constructor
      // rather than building one per call.
      m_invoker = InitializeInvoker(constructorInfo);
    }

    /// <param name="constructorInfo">The constructor info.</param>
    private Func<object[], object> InitializeInvoker(ConstructorInfo constructorInfo)
    {
      // create the arguments parameter
      var argumentsParameter = Expression.Parameter(typeof (object[]), "parameters");

      // get the parameter infos
      var parameters = constructorInfo.GetParameters();
      int parametersCount = parameters.Length;

      // convert the parameter info to an expression that 'unboxes' each
      // element in the arguments array and converts it to the parameter type
      var unboxedParameters = new List<Expression>();
      for (int i = 0; i < parametersCount; i++)
      {
        var arrayAccessExpression = Expression.ArrayIndex(argumentsParameter, Expression.Constant(i));
        // Unboxes value types and casts reference types. For example, a boxed int in slot 0
        // becomes the int for the first parameter.
        var converionExpression = Expression.Convert(arrayAccessExpression, parameters[i].ParameterType);
        unboxedParameters.Add(converionExpression);
      }

      // create the method call expression using the instance type, correct constructor and the parameters
      var valueParamterExpression = Expression.New(constructorInfo, unboxedParameters);

      // create the box result expression
      var boxResultExpression = Expression.Convert(valueParamterExpression, typeof (object));

      // compile the expression into a delegate
      var compiledDelegate = Expression.Lambda<Func<object[], object>>(boxResultExpression, argumentsParameter).Compile();

      // return the compiled delegate
      return compiledDelegate;
    }
  }
}
