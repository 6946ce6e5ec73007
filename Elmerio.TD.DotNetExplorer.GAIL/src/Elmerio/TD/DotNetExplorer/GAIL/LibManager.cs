using System;
using System.Reflection;
using System.Collections.Generic;
using System.Xml;
using FastReflectionLib;
using Elmerio.TD.DotNetExplorer.GAIL.Proxy;
using System.Collections;
using System.IO;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
	/// <summary>
	/// Single runtime bridge object: loads assemblies, keeps live objects under integer IDs, and
	/// reports every failure as a false return plus the exception kept for GetGAILLastError.
	/// </summary>
	public class LibManager : ILibManager
	{
		private static LibManager instance = null;
		private IGAssemblyList assemblyList;
		private ObjectTable objectTable;
		private IDictionary<string, IGClass> staticClassMap = new Dictionary<string, IGClass>();
		/// <summary>
		/// Set only in catch blocks and never cleared, so GetGAILLastError can report an older
		/// failure after later calls succeeded.
		/// </summary>
		private Exception lastException = null;
		IXMLGSerializer xmlSerializer;

		public LibManager()
		{
			assemblyList = new GAssemblyList();
			objectTable = new ObjectTable();
			xmlSerializer = new XMLGSerializer();
			// Direct construction also replaces the shared instance, so Instance returns the most
			// recently constructed manager.
			instance = this;
			Initialize(); // load any system assemblies, etc.
		}

		public static LibManager Instance
		{
			get
			{
				if (instance == null)
				{
					instance = new LibManager();
				}
				return instance;
			}
		}

		public IGAssemblyList AssemblyList
		{
			get { return assemblyList; }
		}

		public IDictionary<string, IGClass> StaticClassMap
		{
			get { return staticClassMap; }
		}

		/// <summary>
		/// Returns true without reloading when the name is already in the list.
		/// </summary>
		public bool LoadGACAssembly(string assemblyName)
		{
			bool result = false;
			try
			{
				if (assemblyList.Contains(assemblyName))
				{
					return true;
				}
				assemblyList.AddGAC(assemblyName).RegisterClasses(this);
				result = true;
			}
			catch (Exception ex)
			{
				Utils.Log(ex.ToString());
				lastException = ex;
				result = false;
			}
			return result;
		}

		public bool LoadCustomAssembly(string assemblyDir, string assemblyName)
		{
			try
			{
				string sAssembly = Path.Combine(assemblyDir, assemblyName);
				string sName = Path.GetFileName(assemblyName);
				// Strips the extension to get the name the list is keyed by, e.g. "MyLib.dll"
				// gives "MyLib".
				sName = sName.Substring(0, sName.IndexOf(Path.GetExtension(sName)));
				
				if (!File.Exists(sAssembly))
				{
					throw new Exception("Could not locate assembly " + sAssembly);
				}
				
				// The existence check runs first, so a missing file fails even if a same-named
				// assembly is already loaded.
				if (assemblyList.Contains(sName))
				{
					return true;
				}

				// it probably makes sense NOT TO load all of the numerous class definitions from this assembly. For example, we may have a 'System.Windows.Forms'
				// assembly reference, which has A LOT of classes used for form objects that are not SAL accessible (abstract classes, interfaces). Also, the currently
				// tested UI seems to have problems with a lot of symbols.

				assemblyList.AddCustom(sAssembly).RegisterClasses(this);

				return true;
			}
			catch (Exception ex)
			{
				Utils.Log(ex.ToString());
				lastException = ex;
				return false;
			}
		}

		public bool LoadAssembly(string sAssembly)
		{
			// Only a full display name carrying Version, Culture and PublicKeyToken goes to the
			// GAC path; anything else, e.g. "MyLib.dll", is resolved against the current
			// directory.
			if (sAssembly.Contains("Version") && sAssembly.Contains("Culture") && sAssembly.Contains("PublicKeyToken"))
			{
				return LoadGACAssembly(sAssembly);
			}
			else
			{
				// assume custom assembly
				string sDir = Environment.CurrentDirectory;
				return LoadCustomAssembly(sDir, sAssembly);
			}
		}

		//This method is need to register static class definitions that are not GAIL objects
		public void RegisterClass(string className, IGClass gClass)
		{
			staticClassMap[className] = gClass;
		}

		public bool ReleaseAssembly(string assemblyName)
		{
			bool result = false;
			try
			{
				// The lookup by name happens inside the try, so an unknown name is reported as a
				// failure.
				assemblyList.Remove(assemblyList[assemblyName]);
				result = true;
			}
			catch (Exception ex)
			{
				Utils.Log(ex.ToString());
				lastException = ex;
				result = false;
			}
			return result;
		}

		public bool CreateNewObject(string qualifiedClassName, ref int objectID, string parameters)
		{
			// Zero means the caller holds no object; any other ID is released first, and a failed
			// release does not stop the creation.
			if (objectID != 0)
			{
				ReleaseObject(objectID); // always release the object first.
			}
			return CreateObject(qualifiedClassName, ref objectID, parameters);
		}

		public bool CreateObject(string qualifiedClassName, ref int objectID, string parameters)
		{
			// basically the same call as ReuseObject, except we don't pass in an existing object.
			return CreateOrReuseObject(qualifiedClassName, null, ref objectID, parameters);
		}

		public bool ReuseObject(string qualifiedClassName, object obj, ref int objectID)
		{
			return CreateOrReuseObject(qualifiedClassName, obj, ref objectID, null);
		}

		/// <summary>
		/// Requires at least one loaded assembly. When the class is not found and an existing
		/// object is supplied, that object's own assembly is loaded and the lookup is retried.
		/// </summary>
		private bool CreateOrReuseObject(string qualifiedClassName, object obj, ref int objectID, string parameters)
		{
			bool result = false;
			try
			{
				if (assemblyList.Count > 0)
				{
					// see if a class mapping exists for the given class name
					IGClass objGClass = assemblyList.FindClass(qualifiedClassName);
					if (objGClass == null)
					{
						// If an object was passed to ReuseObject, we should check the assembly of the type, to see if
						// it is in the loaded assemblies. If it is not, load it. 
						//
						// An example of this would be an entry in a VCM library, when that library may only be specified
						// as a function parameter, not constructed by our code. In this case, we need to load it to 
						// make sure it is available.
						if (obj != null)
						{
							// GAC assemblies are reloaded by full display name, others by the
							// directory and file name of their location.
							if (obj.GetType().Assembly.GlobalAssemblyCache)
							{
								LoadGACAssembly(obj.GetType().Assembly.FullName);
							}
							else
							{
								string sAssemblyLocation = obj.GetType().Assembly.Location;
								FileInfo fi = new FileInfo(sAssemblyLocation);
								LoadCustomAssembly(fi.DirectoryName, fi.Name);
							}

							// attempt to the get the class name again after loading the assembly above
							objGClass = assemblyList.FindClass(qualifiedClassName);
						}
						else
						{
							throw new GAILException("Cannot locate " + qualifiedClassName + " in loaded assemblies.");
						}
					}

					if (objGClass != null)
					{
						bool created;
						if (obj == null)
						{
							created = CreateObject(objGClass, ref objectID, parameters);
						}
						else
						{
							created = ReuseObject(objGClass, obj, ref objectID);
						}
						if (!created)
						{
							return false;
						}
					}
					else
					{
						throw new GAILException("Cannot locate " + qualifiedClassName + " in loaded assemblies.");
					}
				}
				else
				{
					throw new GAILException("There are no loaded assemblies. Call LoadAssembly before calling CreateObject().");
				}
				result = true;
			}
			catch (Exception ex)
			{
				Utils.Log(ex.ToString());
				lastException = ex;
				result = false;
			}
			return result;
		}

		public bool CreateObject(IGClass gClass, ref int objectID, string parameters)
		{
			bool result = false;
			try
			{
				ObjectValueList valueList;
				Deserialize(parameters, out valueList);
				// The ID is allocated before construction because the class builds its instance
				// map with it; if construction throws, the ID is never added to the table.
				objectID = objectTable.GenerateUniqueObjectId();
				IClassInstanceMap classMap = gClass.CreateObject(objectID, valueList, GetParameterTypes(valueList));
				objectTable.Add(objectID, classMap as ClassInstanceMap);
				result = true;
			}
			catch (Exception ex)
			{
				Utils.Log(ex.ToString());
				lastException = ex;
				result = false;
			}
			return result;
		}

		public bool ReuseObject(IGClass gClass, object obj, ref int objectID)
		{
			bool result = false;
			try
			{
				objectID = objectTable.GenerateUniqueObjectId();
				IClassInstanceMap classMap = gClass.ReuseObject(objectID, obj);
				objectTable.Add(objectID, classMap as ClassInstanceMap);
				result = true;
			}
			catch (Exception ex)
			{
				Utils.Log(ex.ToString());
				lastException = ex;
				result = false;
			}
			return result;
		}

		public bool ReleaseObject(int objectID)
		{
			bool result = false;
			try
			{
				objectTable.Remove(objectID);
				result = true;
			}
			catch (Exception ex)
			{
				Utils.Log(ex.ToString());
				lastException = ex;
				result = false;
			}
			return result;
		}

		/// <summary>
		/// Builds the signature used to choose a method overload. Returns null for a null list and
		/// Type.EmptyTypes if any conversion throws.
		/// </summary>
		private Type[] GetParameterTypes(ObjectValueList parameters)
		{
			List<Type> types = new List<Type>();
			Type myType = null;

			if (parameters == null)
			{
				return null;
			}

			try
			{
				foreach (ObjectValue param in parameters)
				{
					// trap simple types
					if (!param.IsComplexObject)
					{
						// check for arrays
						if (param is ArrayValue)
						{
							// build array signature
							IGClass klass = null;
							Type type = null;
							// Element type comes from a registered class, then from any loaded
							// assembly, and falls back to string.
							if (!staticClassMap.TryGetValue(param.ClassName, out klass))
							{
								type = FindTypeUsingGlobalSearch(param.ClassName);
								if (type == null)
								{
									Utils.Log("warning, could not locate array type: " + klass);
									type = typeof(string);
								}
							}
							else
							{
								type = klass.InternalObjectType;
							}

							// Array first, then by-ref, giving T[]& rather than T&[].
							type = type.MakeArrayType();
							if (param.IsRefValue)
							{
								type = type.MakeByRefType();
							}
							types.Add(type);

						}
						else if (!String.IsNullOrEmpty(param.Prefix))
						{
							if (!String.IsNullOrEmpty(param.NumType))
							{
								myType = TypeMap.MapNumberType(param.NumType);
							}
							else if (!String.IsNullOrEmpty(param.BinaryType))
							{
								myType = TypeMap.MapBinaryType(param.BinaryType);
								// Binary values are typed as arrays of the mapped element type.
								myType = myType.MakeArrayType();
							}
							else
							{
								myType = TypeMap.ToNETType(param.Prefix);
							}
							if (param.IsRefValue)
							{
								myType = myType.MakeByRefType();
							}
							types.Add(myType);
						}
					}
					// trap enum types
					else if (param.IsEnum)
					{
						IGClass klass = null;
						// An enum whose class is not registered is typed as int.
						if (!staticClassMap.TryGetValue(param.ClassName, out klass))
						{
							Utils.Log("warning, could not locate class for enum " + klass);
							types.Add(typeof(int));
						}
						else
						{
							types.Add(klass.InternalObjectType);
						}
					}
					// trap complex types
					else
					{
						int objectID = 0;
						// Looked up by class name, so any live instance of the class supplies the
						// type.
						IClassInstanceMap objectMap = objectTable[param.ClassName];
						// force load of assembly and create object if our internal object map does not have it
						// support the passing of static class names to a method that includes references, such as
						// another class, etc. ex: System.Object.ReferenceEquals()
						if (objectMap == null && LoadAssembly(param.Assembly) && CreateObject(param.ClassName, ref objectID, null))
						{
							objectMap = objectTable[param.ClassName];
						}
						if (objectMap != null)
						{
							myType = objectMap.InternalGClass.InternalObjectType;
							if (param.IsRefValue)
							{
								myType = myType.MakeByRefType();
							}
							types.Add(myType);
						}
						if (objectID != 0)
						{
							ReleaseObject(objectID);
						}
					}
				}
			}
			catch (Exception ex)
			{
				Utils.Log("Unable to convert method parameters in GetMethodParameterTypes()." + ex.ToString());
				return Type.EmptyTypes;
			}
			return types.ToArray();
		}

		private Type FindTypeUsingGlobalSearch(string typeName)
		{
			Assembly[] assems = AppDomain.CurrentDomain.GetAssemblies();
			try
			{
				// Returns the first match in load order; an exception from any assembly ends the
				// search with null.
				foreach (Assembly assem in assems)
				{
					Type type = assem.GetType(typeName);
					if (type != null)
					{
						return type;
					}
				}
			}
			catch (Exception)
			{
			}
			return null;
		}

		/// <summary>
		/// The result list holds the return value first (unless the method is void), then one entry
		/// per by-ref parameter in declaration order.
		/// </summary>
		public bool InvokeMethod(int objectID, string methodName, string payLoad, ref ObjectValueList returnValues)
		{
			bool result = false;
			ObjectValueList valueList;
			object[] paramMap = null;
			returnValues = new ObjectValueList();

			try
			{
				// de-serialize the value list
				Deserialize(payLoad, out valueList);
				//Locate the object.
				ClassInstanceMap objectMap;
				if (!objectTable.TryGetValue(objectID, out objectMap))
				{
					throw new Exception("Unable to locate object by id: " + objectID);
				}

				Type[] paramTypes = GetParameterTypes(valueList);
				MethodInfo methodInfo = objectMap.InternalObject.GetType().GetMethod(methodName, paramTypes);
				if (methodInfo == null)
				{
					throw new Exception("Unable to load method " + methodName + " from class " + objectMap.InternalObject.GetType().Name);
				}
				//Convert parameter values to types
				if (valueList != null)
				{
					// Values are converted to the parameter types of the overload actually found,
					// not to the types guessed from the payload.
					paramMap = TypeMap.ConvertToType(GBaseMethod.GetParameterTypes(methodInfo), valueList.GetValues());
				}

				// invoke the method's parameters
				object res = methodInfo.Invoke(objectMap.InternalObject, paramMap);

				ObjectValue returnValue = null;

				// serialize the return value
				if (methodInfo.ReturnParameter.ParameterType != typeof(void))
				{
					if (res == null)
					{
						returnValue = NullValue.Value;
					}
					else if (methodInfo.ReturnParameter.ParameterType.IsArray)
					{
						// Byte arrays travel as one BINARY value; other arrays are converted
						// element by element.
						if (methodInfo.ReturnParameter.ParameterType.Name == "Byte[]")
						{
							returnValue = ProcessBinaryValue(res);
						}
						else
						{
							returnValue = ProcessArrayValue(res, methodInfo.ReturnParameter.ParameterType.GetElementType());
						}
					}
					else if (TypeMap.IsSimpleType(methodInfo.ReturnParameter.ParameterType) || methodInfo.ReturnParameter.ParameterType.IsEnum)
					{
						returnValue = ProcessSimpleObjectValue(res, methodInfo.ReturnParameter.ParameterType);
					}
					else
					{
						returnValue = ProcessComplexObjectValue(res);
					}
				}

				if (returnValue != null)
				{
					returnValues.Add(returnValue);
				}

				// handle reference values
				int idx = 0;
				// MethodInfo.Invoke writes ref and out results back into paramMap, so
				// paramMap[idx] holds the value after the call.
				foreach (ParameterInfo param in methodInfo.GetParameters())
				{
					if (param.ParameterType.IsByRef)
					{
						ObjectValue returnRefValue = null;
						object t = paramMap[idx];

						if (t == null)
						{
							returnRefValue = NullValue.Value;
						}
						else
						{	
							// GetElementType strips the by-ref marker, e.g. byte[]& gives byte[].
							Type genType = param.ParameterType.GetElementType();
							if (genType.Name == "Byte[]")
							{
								returnRefValue = ProcessBinaryValue(t);
							}
							else if (genType.IsArray)
							{
								returnRefValue = ProcessArrayValue(t, genType);
							}
							else if (TypeMap.IsSimpleType(genType))
							{
								returnRefValue = ProcessSimpleObjectValue(t, genType);
							}
							else
							{
								returnRefValue = ProcessComplexObjectValue(t);

								// Release the input parameter here if it differs from the returned item.
								int paramObjectID;
								// If the method replaced the referenced object, the caller's old
								// ID is released; e.g. input "12" and returned ID 15 releases 12.
								if (valueList[idx].Value != null && valueList[idx].Value.ToString() != returnRefValue.Value.ToString() && int.TryParse(valueList[idx].Value.ToString(), out paramObjectID))
								{
									ReleaseObject(paramObjectID);
								}
							}
						}
						returnValues.Add(returnRefValue);
					}
					idx++;
				}
				result = true;
			}
			catch (Exception ex)
			{
				Utils.Log(ex.ToString());
				lastException = ex;
				result = false;
			}
			return result;
		}

		/// <summary>
		/// Static call: the class must have been registered through RegisterClass, and exactly one
		/// return entry is always added.
		/// </summary>
		public bool InvokeMethod(string className, string methodName, string param, ref ObjectValueList returnValues)
		{
			bool result = false;
			returnValues = new ObjectValueList();

			try
			{
				//Locate the class info.
				IGClass gClass;
				if (!staticClassMap.TryGetValue(className, out gClass))
				{
					throw new Exception(className + " not registered in static class map");
				}


				//Convert params to types
				ObjectValueList valueList;
				Deserialize(param, out valueList);

				Type[] paramTypes = GetParameterTypes(valueList);
				MethodInfo methodInfo = gClass.InternalObjectType.GetMethod(methodName, paramTypes);
				if (methodInfo == null)
				{
					throw new Exception(methodName + " not found on class " + className);
				}

				//Convert parameter values to types
				object[] paramMap = null;
				if (valueList != null)
				{
					paramMap = TypeMap.ConvertToType(GBaseMethod.GetParameterTypes(methodInfo), valueList.GetValues());
				}
				// invoke the method's parameters
				object res = methodInfo.Invoke(null, paramMap);

				ObjectValue returnValue = null;

				// serialize the return value
				if (res == null)
				{
					returnValue = NullValue.Value;
				}
				else if (methodInfo.ReturnParameter.ParameterType.IsArray)
				{
					returnValue = ProcessArrayValue(res, methodInfo.ReturnParameter.ParameterType.GetElementType());
				}
				else if (TypeMap.IsSimpleType(methodInfo.ReturnParameter.ParameterType) || methodInfo.ReturnParameter.ParameterType.IsEnum)
				{
					returnValue = ProcessSimpleObjectValue(res, methodInfo.ReturnParameter.ParameterType);
				}
				else
				{
					returnValue = ProcessComplexObjectValue(res);
				}

				returnValues.Add(returnValue);

				result = true;
			}
			catch (Exception ex)
			{
				Utils.Log(ex.ToString());
				lastException = ex;
				result = false;
			}
			return result;
		}

		public bool SetProperty(int objectID, string propertyName, ObjectValue newValue)
		{
			bool result = false;

			try
			{
				// properties come in as 'get_{propertyname}'
				propertyName = RefinePropertyName(propertyName);

				//Locate the object.
				IClassInstanceMap objectMap = objectTable[objectID];
				if (objectMap != null)
				{
					//don't want to LATEBIND here with .invoke, because that requires a 'Byref' arguement
					PropertyInfo propInfo = objectMap.InternalObject.GetType().GetProperty(propertyName);

					object value = null;
					// an enum comes as its number
					if (newValue.IsEnum)
					{
						value = Enum.ToObject(propInfo.PropertyType, Convert.ToInt32(newValue.Value));
					}
					// complex object
					else if (newValue.IsComplexObject)
					{
						int objID;
						// encoded as an object ID in Local class mode
						if (int.TryParse(newValue.Value.ToString(), out objID))
						{
							value = objectTable[objID].InternalObject;
						}
					}
					else
					{
						//convert our type to the right .Net type
						value = TypeMap.ConvertToType(newValue.Value, propInfo.PropertyType);
					}
					//SetProperty.
					propInfo.SetValue(objectMap.InternalObject, value, null);
					result = true;
				}
				else
				{
					throw new GAILException("Unable to locate object for given objectID=" + objectID);
				}
			}

			catch (Exception ex)
			{
				Utils.Log(ex.ToString());
				lastException = ex;
				result = false;
			}
			return result;
		}

		public bool GetProperty(int objectID, string propertyName, ref ObjectValue value)
		{
			bool result = false;

			try
			{
				// properties come in as 'get_{propertyname}'
				propertyName = RefinePropertyName(propertyName);
				
				//Locate the object.
				IClassInstanceMap objectMap = objectTable[objectID];
				if (objectMap != null)
				{
					//don't want to LATEBIND here with .invoke, because that requires a 'Byref' arguement
					PropertyInfo propInfo = objectMap.InternalObject.GetType().GetProperty(propertyName);
					object propValue = propInfo.GetValue(objectMap.InternalObject, null);

					// simple type
					if (TypeMap.IsSimpleTypeObject(propValue))
					{
						value = ProcessSimpleObjectValue(propValue, propInfo.PropertyType);
					}
					// complex type
					else
					{
						value = ProcessComplexObjectValue(propValue);
					}
					result = true;
				}
				else
				{
					throw new GAILException("Unable to locate object for given objectID=" + objectID);
				}

			}
			catch (Exception ex)
			{
				Utils.Log(ex.ToString());
				lastException = ex;
				result = false;
			}

			return result;
		}

		public object GetObjectFromID(int objectID)
		{
			object obj = null;

			IClassInstanceMap objectMap = objectTable[objectID];
			if (objectMap != null)
			{
				obj = objectMap.InternalObject;
			}

			return obj;
		}

		private ObjectValue ProcessSimpleObjectValue(object simpleObj, Type objType)
		{
			if (simpleObj == null)
			{
				return NullValue.Value;
			}

			ObjectValue value = new ObjectValue();

			value.IsComplexObject = false;
			// Enums are sent as their decimal underlying value, e.g. a member with value 2 gives
			// Value 2 and IsEnum true; Int32.Parse throws for values outside the int range.
			if (objType.IsEnum)
			{
				value.IsEnum = objType.IsEnum;
				value.Value = Int32.Parse(Enum.Format(objType, simpleObj, "d"));
			}
			else
			{
				value.Value = simpleObj;
			}
			value.Prefix = TypeMap.MapToSalType(objType);

			return value;
		}

		private ObjectValue ProcessBinaryValue(object simpleObj)
		{
			return new ObjectValue { IsComplexObject = false, Value = simpleObj, Prefix = "BINARY" };
		}

		private ArrayValue ProcessArrayValue(object arrObj, Type arrType)
		{
			Array ar = arrObj as Array;
			ArrayValue arrValue = new ArrayValue();
			arrValue.Prefix = "";
			arrValue.Items = new ObjectValueList();
			// Each item is converted according to the declared element type, not its runtime type.
			foreach (var item in ar)
			{
				if (TypeMap.IsSimpleType(arrType))
				{
					arrValue.Items.Add(ProcessSimpleObjectValue(item, arrType));
				}
				else
				{
					arrValue.Items.Add(ProcessComplexObjectValue(item));
				}
			}
			return arrValue;
		}

		private ObjectValue ProcessComplexObjectValue(object complexObj)
		{
			ObjectValue value = null;

			// look for an object that has already been serialized
			IClassInstanceMap instanceMap = objectTable.FindObject(complexObj);
			if (instanceMap != null)
			{
				value = new ObjectValue();
				value.IsComplexObject = true;
				value.Value = instanceMap.ObjectID;
				value.ClassName = instanceMap.InternalGClass.FullName;
			}
			// reuse passed object to create an object ref.
			else if (complexObj != null)
			{
				int objectID = 0;
				string className = complexObj.GetType().FullName;
				// A new object is registered under a fresh ID, loading its assembly if needed; if
				// that fails the result is null.
				if (ReuseObject(className, complexObj, ref objectID))
				{
					value = new ObjectValue();
					value.IsComplexObject = true;
					value.Value = objectID;
					value.ClassName = className;
				}
			}
			else
			{
				throw new GAILException("Unable to locate object or re-use given object");
			}

			return value;
		}
		
		public bool GetGAILLastError(ref string error)
		{
			bool result = false;
			if (lastException != null)
			{
				error = lastException.Message;
				// Only one level of inner exception is appended.
				if (lastException.InnerException != null) {
					error += "\n\n InnerException: \n" + lastException.InnerException.Message;
				}
			
				result = true;
			}
			return result;
		}

		public bool DeserializeString(ref string str)
		{
			// check success of boundaries and error first
			if (String.IsNullOrEmpty(str))
			{
				return true;
			}

			try
			{
				// load as an XML snippet
				XmlDocument doc = new XmlDocument();
				// The wrapper root lets a bare text fragment parse and decodes its entities, e.g.
				// "a &amp; b" becomes "a & b". Malformed input returns false and leaves str
				// unchanged.
				doc.LoadXml("<XML>" + str + "</XML>");

				str = doc.FirstChild.InnerText;
				return true;
			}
			catch (Exception)
			{
			// ignore exceptions all-together and return false
			}

			return false;
		}

		public bool DeserializeBinary(string inValue, ref byte[] binBuff)
		{
			try
			{
				// Invalid or null input returns false and leaves binBuff unchanged.
				binBuff = Convert.FromBase64String(inValue);
			}
			catch
			{
				return false;
			}
			return true;
		}

		private string RefinePropertyName(string propertyName)
		{
			// properties come in as 'get_{propertyname}'
			if (propertyName.StartsWith("get_"))
			{
				// Replace removes every occurrence, not just the prefix; "get_Name" gives "Name".
				propertyName = propertyName.Replace("get_", "");
			}
			if (propertyName.StartsWith("set_"))
			{
				propertyName = propertyName.Replace("set_", "");
			}
			return propertyName;
		}

		private void Initialize()
		{
			// Loads the core library when the manager is constructed.
			Assembly.Load("mscorlib");
		}

		public bool Serialize(ObjectValueList values, ref string payLoad)
		{
			bool result = false;
			try
			{
				payLoad = xmlSerializer.Serialize(values);
				result = true;
			}
			catch (Exception ex)
			{
				Utils.Log(ex.ToString());
				lastException = ex;
				result = false;
			}
			return result;
		}

		public bool Serialize(ObjectValue value, ref string payLoad)
		{
			bool result = false;
			try
			{
				payLoad = xmlSerializer.Serialize(value);
				result = true;
			}
			catch (Exception ex)
			{
				// Unlike the list overload, this failure is recorded but not logged.
				lastException = ex;
				result = false;
			}
			return result;
		}

		public bool Deserialize(string payLoad, out ObjectValueList values)
		{
			bool result = false;
			// Null on failure; the exception is recorded but not logged.
			values = null;
			try
			{
				values = xmlSerializer.Deserialize(payLoad);
				result = true;
			}
			catch (Exception ex)
			{
				lastException = ex;
				result = false;
			}
			return result;
		}

		public void ExportSymbols(string ouputDir)
		{		
			ProxyController.Instance.GenerateSymbolFile(ouputDir);
		}

		public void ExportSymbolsWS(string outputDir)
		{
			// Uses only the first assembly in the list.
			ProxyController.Instance.GenerateSymbolFileWS(outputDir, assemblyList[0]);
		}

		public bool GenerateProxy(IGAssembly assemblyObject, ArrayList qualifiedClassNames, string aplOutputPath, bool allowArrayReturns)
		{
			// Always returns true; generation failures surface as exceptions.
			ProxyController.Instance.Generate(assemblyObject, qualifiedClassNames, aplOutputPath, allowArrayReturns);
			return true;
		}
	}
}
