using System;
using System.Collections.Generic;
using Elmerio.TD.DotNetExplorer.GAIL.Serializer;
using System.Reflection;
using SalCDK;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
	#region Delegates
	public delegate void AssemblyAddedHandler(AssemblyAddedEventArgs args);
	#endregion

	#region Interfaces

	#region IGAILInterop
	//This interface defines methods that need to be exposed to the expansions SAL Code. These methods tend to match the Legacy
	//Bridge interface definition of ILC.
	public interface IGAILInterop
	{
		bool LoadGACAssembly(string assemblyName);
		bool LoadCustomAssembly(string assemblyName);
		bool ReleaseAssembly(string assemblyName);

		bool CreateObject(string qualifiedClassName, ref int objectID, string parameters);
		bool ReleaseObject(int objectID);
		bool InvokeMethod_Overload1(int objectID, string methodName, string param, ref string result);
		bool InvokeMethod_Overload2(string className, string methodName, string param, ref string result);

		bool SetProperty(int objectID, string propertyName, string newValue);
		bool GetProperty(int objectID, string propertyName, ref string result);

		bool GetGAILLastError(ref string error);

		bool DeserializeString(ref string strBuff);
	}
	#endregion

	#region IGInvocation
	/// <summary>
	/// Same operations as the SAL interop, but with payloads already parsed into XML parameter and
	/// return objects.
	/// </summary>
	internal interface IGInvocation
	{
		bool InvokeMethod(int objectID, string methodName, IXMLParameter parameters, ref IXMLReturn result);
		bool InvokeStaticMethod(string className, string methodName, IXMLParameter parameters, ref IXMLReturn result);
		bool SetProperty(int objectID, string propertyName, IXMLParameter newValue);
		bool GetProperty(int objectID, string propertyName, ref IXMLReturn result);
	}
	#endregion

	#region IXMLParameter
	/// <summary>
	/// A call's parameters already parsed from their XML payload.
	/// </summary>
	internal interface IXMLParameter
	{
	}
	#endregion

	#region IXMLReturn
	/// <summary>
	/// A call's results before they are written to XML.
	/// </summary>
	internal interface IXMLReturn
	{
	}
	#endregion

	#region IObjectTable
	/// <summary>
	/// The live objects of the bridge, kept by object ID.
	/// </summary>
	public interface IObjectTable
	{
		IClassInstanceMap this[string qualifiedClassName] { get; }
		int GenerateUniqueObjectId();
		IClassInstanceMap FindObject(object obj);
	}
	#endregion

	#region IGIDManager
	public interface IIdentifier
	{
		int GetNextID();
	}
	#endregion

	#region IXMLEntity
	//All the GAIL Objects that server as XMLEntities will implement this interface.
	internal interface IXMLEntity
	{
		void Serialize();
		void DeSerialize();
	}
	#endregion

	#region IXMLGSerializer
	public interface IXMLGSerializer
	{
		string Serialize(ObjectValue value);
		string Serialize(ObjectValueList values);
		ObjectValueList Deserialize(string payLoad);
		void FinalizeWriter();
	}
	#endregion

	#region IGError
	//This interface encapsulates a bunch of Custom exceptions that may be raised in 
	//GAIL code.
	//Implement this interface whichever class would like to raise Gail specific exceptions.
	internal interface IGError
	{
		bool LastError(ref int code, ref string message);
	}
	#endregion

	#region IGAssembly
	/// <summary>
	/// Describes one loaded assembly together with its class lists and the assemblies it
	/// references.
	/// </summary>
	public interface IGAssembly : ISymbolEmitter
	{
		string Name
		{
			get;
			set;
		}
		string Version
		{
			get;
			set;
		}
		string Culture
		{
			get;
			set;
		}
		string PublicKey
		{
			get;
			set;
		}
		string Path
		{
			get;
			set;
		}
		Assembly NETAssembly
		{
			get;
			set;
		}

		IGClassList Classes
		{
			get;
			set;
		}

		IGClassList SelectedClasses
		{
			get;
			set;
		}

		IGEnumList SelectedEnumes
		{
			get;
			set;
		}

		IGAssemblyList ReferencedAssemblies
		{
			get;
			set;
		}

		IGClass FindClass(string qualifiedClassName);
		//Get the complete list of classes in the assembly and populate the list
		void LoadAllClasses();
		/// <summary>
		/// LibManager calls this immediately after adding the assembly, passing itself.
		/// </summary>
		void RegisterClasses(ILibManager mgr);

		void AddConstructorCall(CSalFunction func, string className);
		void AddLoadAssemblyCall(CSalFunction func);
	}
	#endregion

	#region IGAssemblyList
	//This interface abstracts out a list of assemblies
	public interface IGAssemblyList : IList<IGAssembly>
	{
		event AssemblyAddedHandler AssemblyAdded;

		//Adds an assembly to the list - finds it in the GAC
		IGAssembly AddGAC(string assemblyName);

		//Adds an assembly to the list - finds it in the Path
		IGAssembly AddCustom(string assemblyName);

		//Return an assembly - find that is loaded already
		IGAssembly this[string assemblyName]
		{
			get;
		}

		IGAssembly this[string assemblyName, string version]
		{
			get;
		}


		void Assemblies(string assemblyName);
		void Assemblies();

		//Loads all the related assemblies of a given assembly
		//Releted being -> Referred to by, Refers to all.
		void LoadReleatedAssemblies(IGAssembly assembly);
		void LoadReleatedAssemblies(string assemblyName);

		bool Contains(IGAssembly assembly);
		/// <summary>
		/// LibManager passes either a full GAC display name or a bare file name without extension.
		/// </summary>
		bool Contains(string sAssembly);
		bool TryGetValue(Assembly netAssembly, ref IGAssembly gAssembly);
		IGClass FindClass(string qualifiedClassName);
	}
	#endregion

	#region IGClass
	public interface IGClass : ISymbolEmitter
	{
		string Name
		{
			get;
			set;
		}
		string FullName
		{
			get;
			set;
		}
		IGAssembly Assembly
		{
			get;
			set;
		}
		Type InternalObjectType
		{
			get;
			set;
		}
		IList<CSalConstant> ConstantList
		{
			get;
			set;
		}
		IGBaseMethodList GMethodListObject
		{
			get;
			set;
		}
		IGBaseMethodList GStaticMethodList
		{
			get;
			set;
		}

		/// <summary>
		/// LibManager supplies an ID already reserved in its object table; paramTypes may be null
		/// when no payload was given.
		/// </summary>
		IClassInstanceMap CreateObject(int objectID, ObjectValueList paramters, Type[] paramTypes);
		/// <summary>
		/// Wraps an object that already exists instead of constructing one.
		/// </summary>
		IClassInstanceMap ReuseObject(int objectID, object loadedObject);
		void ReleaseObject();
		CSalClass GetSalClass(bool forWebService);
	}
	#endregion

	#region IGClassList
	public interface IGClassList : IList<IGClass>
	{
		void Add(IGClass gClass);
		IGClass this[string qualifiedClassName]
		{
			get;
		}
		bool TryGetValue(string qualifiedClassName, ref IGClass gClass);
		void GenerateProxy(CSalFile proxyFile, bool forWebService);
	}
	#endregion

	#region IGEnum
	public interface IGEnum : ISymbolEmitter
	{
		string Name
		{
			get;
			set;
		}
		string FullName
		{
			get;
			set;
		}
		List<EnumItem> EnumItems
		{
			get;
			set;
		}
		IGAssembly Assembly
		{
			get;
			set;
		}
		Type InternalObjectType
		{
			get;
			set;
		}

		CSalEnum GetSalEnum();
	}
	#endregion

	#region IGEnumList
	public interface IGEnumList : IList<IGEnum>
	{
		bool TryGetValue(string qualifiedEnumName, ref IGEnum gEnum);
		void GenerateProxy(CSalFile proxyFile);
	}
	#endregion

	#region IGBaseMethod
	public interface IGBaseMethod : ISymbolEmitter
	{
		string Name
		{
			get;
			set;
		}

		string TDName
		{
			get;
			set;
		}

		bool ProxyGenerated
		{
			get;
			set;
		}
		IGClass GClassObject
		{
			get;
			set;
		}
		/// <summary>
		/// Can hold either a constructor or a method.
		/// </summary>
		MethodBase InternalMethodBase
		{
			get;
			set;
		} //could be ConstructorInfo, MethodInfo

		CSalFunction GetSalFunction(bool forWebService);
		void AddCommonLocalVariables(CSalFunction function);
	}
	#endregion

	#region IGBaseMethodList
	//This interface abstracts out a list of methods and Constructors in a GAIL Class
	public interface IGBaseMethodList : IList<IGBaseMethod>
	{
		string ClassName
		{
			get;
			set;
		}
		string GetOverloadedMethodName(IGBaseMethod method);
		void GenerateProxy(CSalClass salClass, bool forWebService);
		CSalFunction GetReleaseFunction(string sName);
	}
	#endregion

	#region IClassInstanceMap
	/// <summary>
	/// Links an object ID to its class description and the live .NET object; LibManager keeps these
	/// in its object table.
	/// </summary>
	public interface IClassInstanceMap
	{
		int ObjectID
		{
			get;
			set;
		}
		IGClass InternalGClass
		{
			get;
			set;
		}
		object InternalObject
		{
			get;
			set;
		}
	}
	#endregion
	#endregion
}
