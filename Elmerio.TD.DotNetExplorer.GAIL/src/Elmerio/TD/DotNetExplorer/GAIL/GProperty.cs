using System;
using System.Text;
using System.Reflection;
using SalCDK;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
	/// <summary>
	/// Represents a .NET property
	/// </summary>
	public class GProperty : GBaseMethod
	{
		/// <summary>
		/// Initializes a new instance of the Gail Property class.
		/// </summary>
		/// <param name="gClass"></param>
		/// <param name="method"></param>
		public GProperty(IGClass gClass, MethodInfo method)
			: base(gClass, method)
		{
			base.GClassObject = gClass;
			base.InternalMethodBase = method;
			base.Name = method.Name;
		}

		/// <summary>
		/// Yields null for array-typed or invalid properties. The Sal function name is the raw
		/// accessor name, e.g. get_Count, with no overload renaming.
		/// </summary>
		public override CSalFunction GetSalFunction(bool forWebService)
		{
			bool outOrRef = false;
			bool skip = false;
			CSalFunction salFunction = null;
			MethodInfo methodInfo = (MethodInfo) this.InternalMethodBase;

			//* Method should have Valid return type
			if (base.IsValidParameter(methodInfo.ReturnParameter, true) &&
				!methodInfo.ReturnParameter.ParameterType.IsArray)
			{
				string salFunctionName = base.Name;
				base.TDName = salFunctionName;

				//* Convert method return parameter
				CSalVariable returnType = this.ConvertParameterToSalVariable("", 
					methodInfo.ReturnParameter.ParameterType, false);

				salFunction = new CSalFunction(salFunctionName, returnType);
			}
			else
			{
				skip = true;
			}

			if (!skip)
			{
				//* Parameters
				foreach (ParameterInfo parameter in base.InternalMethodBase.GetParameters())
				{
					// One unsupported parameter discards the whole function. Common locals and
					// logic are still built first and then dropped.
					if (base.IsValidParameter(parameter, false))
					{
						outOrRef = parameter.IsOut || parameter.ParameterType.IsByRef;

						//* Convert the parameter type to Elmerio Sal data type respresented by SalVariable
						CSalVariable salParameter = this.ConvertParameterToSalVariable(Common.SalParameterName(parameter.Name),
							parameter.ParameterType, outOrRef);

						//* Add the parameter to salFunction
						salFunction.AddParameter(salParameter);
					}
					else
					{
						skip = true;
						break;
					}
				}

				//* Add Common variables to all our generated methods
				this.AddCommonLocalVariables(salFunction);

				//* Add the method logic to the function
				this.AddLogic(salFunction);
			}

			if (skip)
			{
				salFunction = null;
			}
			return salFunction;
		}

		/// <summary>
		/// Adds the body logic of the method
		/// </summary>
		/// <returns></returns>
		public override void AddLogic(CSalFunction function)
		{
			MethodInfo methodInfo = (MethodInfo) this.InternalMethodBase;

			// Dispatch is by accessor prefix only. Any other name gets no body.
			if (this.Name.StartsWith("get_"))
			{
				this.AddGetPropertyLogic(function);
			}
			else if (this.Name.StartsWith("set_"))
			{
				this.AddSetPropertyLogic(function, methodInfo.GetParameters());
			}
		}

		/// <summary>
		/// Adds property get logic
		/// </summary>
		/// <param name="function"></param>
		public void AddGetPropertyLogic(CSalFunction function)
		{
			StringBuilder logicLine = new StringBuilder();

			// Fetches the property over m_ObjectID, then unpacks the payload into _returnObject.
			function.AddLine("Call __Base_GetProperty( m_ObjectID, '" + this.Name +
				"', payLoad )", 0);
			function.AddLine("Set payLoad = __Base_Deserialize_Init( payLoad )", 0);
			
			ParameterInfo parameter = ((MethodInfo) this.InternalMethodBase).ReturnParameter;
			
			//* Deserialize the outparameters
			base.DeserializeTypes(function, parameter);

			function.AddLine("Return _returnObject", 0);
		}

		/// <summary>
		/// Adds property set logic
		/// </summary>
		/// <param name="function"></param>
		public void AddSetPropertyLogic(CSalFunction function, ParameterInfo[] parameters)
		{
			StringBuilder logicLine = new StringBuilder();
			
			// Add the serialization logic first
			function.AddLine("Set payLoad = __Base_Serialize_Init()", 0);
			base.SerializeTypes(function, parameters);
			function.AddLine("Set payLoad = __Base_Serialize_Finalize( payLoad )", 0);
			
			function.AddLine("Call __Base_SetProperty( m_ObjectID, '" + 
				this.Name + "', payLoad )", 0);
		}
	}
}
