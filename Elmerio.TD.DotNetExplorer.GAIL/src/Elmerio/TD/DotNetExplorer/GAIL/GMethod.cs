using System;
using System.Text;
using System.Reflection;
using SalCDK;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
	/// <summary>
	/// Represents a .NET Method of a class
	/// </summary>
	public class GMethod : GBaseMethod
	{
		/// <summary>
		/// Initializes a new instance of the Gail Method Class.
		/// </summary>
		public GMethod(IGClass gClass, MethodInfo method)
			: base(gClass, method)
		{
			base.GClassObject = gClass;
			base.InternalMethodBase = method;
			base.Name = method.Name;
		}

		/// <summary>
		/// Generic methods and invalid types yield null. Array returns are kept only for byte[] or
		/// when allowArrayReturns is set.
		/// </summary>
		public override CSalFunction GetSalFunction(bool allowArrayReturns)
		{
			bool outOrRef = false;
			bool skip = false;
			CSalFunction salFunction = null;
            CSalVariable returnType;

            MethodInfo methodInfo = (MethodInfo)this.InternalMethodBase;

			//* Method should have Valid return type and
			//* should not be generic
			if (base.IsValidParameter(methodInfo.ReturnParameter, true) &&
				!methodInfo.IsGenericMethod)
			{
				// byte[] is treated as a Sal binary value, not as an array.
				if (!methodInfo.ReturnParameter.ParameterType.IsArray ||
					methodInfo.ReturnParameter.ParameterType.Name == "Byte[]" ||
					allowArrayReturns == true)
				{
					IGBaseMethodList methodList = methodInfo.IsStatic
						? base.GClassObject.GStaticMethodList : base.GClassObject.GMethodListObject;

					// Overload names come from the static or instance list to match the method.
					// Static names are prefixed with the converted class full name and "_".
					string salFunctionName = methodList.GetOverloadedMethodName(this);
					if (this.InternalMethodBase.IsStatic)
					{
						salFunctionName = Utils.ConvertToTDString(GClassObject.FullName) +
							"_" + salFunctionName;
					}

					base.TDName = salFunctionName;

					//* Convert method return parameter
					if (methodInfo.ReturnParameter.ParameterType.IsArray && allowArrayReturns != false)
					{
						returnType = this.ConvertParameterToSalVariable("_returnVal",
							methodInfo.ReturnParameter.ParameterType, false);
					}
					else if (methodInfo.ReturnParameter.ParameterType.IsArray &&
						methodInfo.ReturnParameter.ParameterType.Name != "Byte[]")
					{
						returnType = null;
					}
					else
					{
						returnType = this.ConvertParameterToSalVariable("_returnVal",
							methodInfo.ReturnParameter.ParameterType, false);
					}

					salFunction = new CSalFunction(salFunctionName, returnType);
				}
				else
				{
					skip = true;
				}
			}
			else
			{
				skip = true;
			}

			if (!skip)
			{
				//* Parameters
				string name;
				foreach (ParameterInfo parameter in base.InternalMethodBase.GetParameters())
				{
					if (base.IsValidParameter(parameter, false))
					{
						// Window context parameters are left out of the Sal signature.
						if (base.IsWinCtxParam(parameter))
						{
							continue;
						}
						outOrRef = parameter.IsOut || parameter.ParameterType.IsByRef;

						name = parameter.Name;
						// Reserved words get a leading underscore, e.g. "_" + name.
						if (Common.IsReserveWord(name))
						{
							name = "_" + name;
						}

						//* Convert the parameter type to Elmerio Sal data type respresented by SalVariable
						CSalVariable salParameter = this.ConvertParameterToSalVariable(name,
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

				//! Support for PassArraysFixed in the Generated COM/C Method
				//! We only need to pass the array in case it was PassArrayFixed
				//! style.
				if (methodInfo.ReturnParameter.ParameterType.IsArray &&
					methodInfo.ReturnParameter.ParameterType.Name != "Byte[]")
				{
					salFunction.AddParameter(this.ConvertParameterToSalVariable(
						SAL_RETURN_PARAMETER_NAME, methodInfo.ReturnParameter.ParameterType, 
						true));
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
			bool deserializationInitalized = false;
			MethodInfo methodInfo = (MethodInfo) this.InternalMethodBase;
			StringBuilder logicLine = new StringBuilder();

			// Add the serialization logic first
			function.AddLine("Set payLoad = " + this.ObjPrefix +
				"__Base_Serialize_Init()", 0);
			//* Serialize the inParameters and out parameters
			base.SerializeTypes(function, methodInfo.GetParameters());
			function.AddLine("Set payLoad = " + this.ObjPrefix +
				"__Base_Serialize_Finalize( payLoad )", 0);

			//* Add Call to the .NET Framework object instance
			if (this.InternalMethodBase.IsStatic)
			{
				// The load call is emitted before the invoke, so a static call works with no
				// instance created.
				GClassObject.Assembly.AddLoadAssemblyCall(function);
				function.AddLine("Call __netBase.__Base_InvokeMethod_Overload2('" + 
					this.GClassObject.FullName + "', '" + methodInfo.Name + "', payLoad, payLoad )",
					0);
			}
			else
			{
				// payLoad serves as both the input and the output buffer.
				function.AddLine("Call __Base_InvokeMethod_Overload1( m_ObjectID, '" + 
					methodInfo.Name + "', payLoad, payLoad )", 0);
			}

			//* Deserialize the return parameter
			if (methodInfo.ReturnParameter.ParameterType != typeof(void))
			{
				function.AddLine("Set payLoad = " + this.ObjPrefix +
					"__Base_Deserialize_Init( payLoad )", 0);
				deserializationInitalized = true;
				
				base.DeserializeTypes(function, methodInfo.ReturnParameter);
			}
			//* Deserialize the outparameters
			Type paramType;
			Type elementType;
			foreach (ParameterInfo parameter in methodInfo.GetParameters())
			{
				paramType = parameter.ParameterType;

				// Deserialization is initialized once, before the first read. Values are read in
				// the order emitted: the return value first, then by-ref parameters in declaration
				// order.
				if (paramType.IsByRef)
				{
					if (!deserializationInitalized)
					{
						function.AddLine("Set payLoad = " + this.ObjPrefix + "__Base_Deserialize_Init( payLoad )", 0);
						deserializationInitalized = true;
					}
					elementType = paramType.GetElementType(); // this is the actual type of byreference parameter

					if (elementType.IsArray)
					{
						//! Handle Support for new FixedArrays syntax.
						//! Call into deserialization only if its not byte type
						if (elementType.Name != "Byte[]")
						{
							base.DeserializeComplexType(function, parameter, TypeMap.ToSalType(elementType));
						}
						else
						{
							this.DeserializeSimpleType(function, SalDataType.Binary,
								Common.SalParameterName(parameter.Name), 0);
						}						
					}
					else if (TypeMap.ToSalType(elementType) == SalDataType.ADK)
					{
						this.DeserializeComplexType(function, parameter, TypeMap.ToSalType(elementType));
					}
					else
					{
						this.DeserializeSimpleType(function, TypeMap.ToSalType(elementType),
							Common.SalParameterName(parameter.Name), 0);
					}
				}
			}

			if (methodInfo.ReturnParameter.ParameterType != typeof(void))
			{
				// Non-byte array returns get no Return line, since they come back through the
				// extra by-ref parameter.
				if (!methodInfo.ReturnParameter.ParameterType.IsArray ||
					(methodInfo.ReturnParameter.ParameterType.IsArray && 
					methodInfo.ReturnParameter.ParameterType.Name == "Byte[]"))
				{
					function.AddLine("Return _returnObject", 0);
				}
			}
		}
	}
}
