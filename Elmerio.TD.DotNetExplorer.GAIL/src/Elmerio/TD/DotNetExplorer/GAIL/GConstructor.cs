/*
 * Builds the generated TD function for a .NET constructor. The function has a void return, a name
 * derived from the overload-resolved name, and one parameter per constructor parameter. Its body
 * serializes the arguments into a payload and then emits the assembly's constructor call. If any
 * parameter fails IsValidParameter, GetSalFunction returns null instead of a partial function.
 */
using System;
using SalCDK;
using System.Reflection;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
	public class GConstructor : GBaseMethod
	{
		public GConstructor( IGClass gClass, MethodBase method )
			: base( gClass, method )
		{
			GClassObject = gClass;
			InternalMethodBase = method;
			Name = method.Name;         // name
		}

		public override CSalFunction GetSalFunction( bool forWebService )
		{
			bool isRef = false;
			bool isInvalid = false;
			CSalFunction function = null;
			CSalVariable returnParam = null;
			string functionName;
			CSalVariable sclVariable;

			ConstructorInfo info = (ConstructorInfo)this.InternalMethodBase;

			returnParam = ConvertParameterToSalVariable( "", typeof(void), false );

			// In TD, no two functions has the same name.
			functionName = GClassObject.GMethodListObject.GetOverloadedMethodName( this );
			// Swaps the ".ctor" marker for the class Name, and the result is kept in TDName.
			functionName = functionName.Replace( ".ctor", this.GClassObject.Name );
			this.TDName = functionName;

			function = new CSalFunction( functionName, returnParam );

			if ( !isInvalid )
			{
				if ( function != null )
				{
					foreach ( ParameterInfo param in InternalMethodBase.GetParameters() )
					{
						if( IsValidParameter( param, false ) )
						{
							// Out and by-ref parameters both become reference variables.
							isRef = param.IsOut || param.ParameterType.IsByRef;

							sclVariable = ConvertParameterToSalVariable( Common.SalParameterName(param.Name), param.ParameterType, isRef );

							function.AddParameter( sclVariable );
						}
						else
						{
							isInvalid = true;
							break;
						}
					}

					AddCommonLocalVariables( function );
					AddLogic( function );
				}
			}

			if ( isInvalid )
			{
				function = null;
			}

			return function;
		}

		public override void AddLogic( CSalFunction function )
		{
			ConstructorInfo info = (ConstructorInfo)this.InternalMethodBase;

			// Init must run first, because its payLoad is what SerializeTypes and Finalize build
			// on before the constructor call line is added.
			function.AddLine( "Set payLoad = __Base_Serialize_Init()", 0 );

			base.SerializeTypes( function, info.GetParameters() );

			function.AddLine( "Set payLoad = __Base_Serialize_Finalize( payLoad )", 0 );

			this.GClassObject.Assembly.AddConstructorCall( function, this.GClassObject.FullName );
		}
	}
}
