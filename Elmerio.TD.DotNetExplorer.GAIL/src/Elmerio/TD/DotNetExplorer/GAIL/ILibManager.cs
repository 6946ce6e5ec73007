using System.Collections;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
	/// <summary>
	/// Defines the interface that all GAIL runtime implementors must implement
	/// </summary>
	public interface ILibManager
	{

		#region Assembly managment

		/// <summary>
		/// called when a gac assembly is required
		/// </summary>
		/// <param name="assemblyName"></param>
		/// <returns></returns>
		bool LoadGACAssembly(string assemblyName);

		/// <summary>
		/// called when a custom assembly is required
		/// </summary>
		/// <param name="assemblyDir"></param>
		/// <param name="assemblyName"></param>
		/// <returns></returns>
		bool LoadCustomAssembly(string assemblyDir, string assemblyName);

		/// <summary>
		/// releases a give assembly
		/// </summary>
		/// <param name="assemblyName"></param>
		/// <returns></returns>
		bool ReleaseAssembly(string assemblyName);

		/// <summary>
		/// The assemblies loaded so far; lookups for object creation search only these.
		/// </summary>
		IGAssemblyList AssemblyList { get; }
		
		#endregion

		/// <summary>
		/// A nonzero objectID is released first; the new ID is written back.
		/// </summary>
		bool CreateNewObject(string qualifiedClassName, ref int objectID, string parameters);
		bool ReleaseObject(int objectID);
		/// <summary>
		/// Payload is the XML parameter list; returnValues receives the return value, then by-ref
		/// results.
		/// </summary>
		bool InvokeMethod(int objectID, string methodName, string payLoad, ref ObjectValueList returnValues);
		bool InvokeMethod(string className, string methodName, string parametersXml, ref ObjectValueList returnValues);
		bool SetProperty(int objectID, string propertyName, ObjectValue newValue);
		bool GetProperty(int objectID, string propertyName, ref ObjectValue value);
		bool GetGAILLastError(ref string error);
		/// <summary>
		/// Adds or replaces the class used for static calls and parameter typing.
		/// </summary>
		void RegisterClass(string className, IGClass gClass);

		bool GenerateProxy(IGAssembly assemblyObject, ArrayList qualifiedClassNames, string aplOutputPath, bool allowArrayReturns);

		#region PayLoad Marshalling
		// serialize a type to a byte array (xml string)
		bool Serialize(ObjectValue value, ref string payLoad);
		bool Serialize(ObjectValueList values, ref string payLoad);

		// de-serialize type from a byte array (xml string)
		bool Deserialize(string payLoad, out ObjectValueList values);
		// de-serialize a string type encoded as an xml snippet
		bool DeserializeString(ref string str);
		/// <summary>
		/// Expects base64 text; returns false on invalid input.
		/// </summary>
		bool DeserializeBinary(string inValue, ref byte[] binBuff);
		#endregion
	}
}
