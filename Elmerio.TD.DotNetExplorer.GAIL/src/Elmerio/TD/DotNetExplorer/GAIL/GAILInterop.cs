using System;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
	/// <summary>
	/// This class exposes the interface for GAIL
	/// </summary>
	public class GAILInterop
	{
		/// <summary>
		/// Library Manager object
		/// </summary>
		private ILibManager libManager;
		/// <summary>
		/// "inRet" of the APL
		/// </summary>
		private string resultPayLoad;
		/// <summary>
		/// Instance of Interop class
		/// </summary>
		private static GAILInterop mInstance = null;
		/// <summary>
		/// Gets the instance of GAILInterop class
		/// </summary>
		public static GAILInterop GetInstance()
		{
			// Created lazily on first use, and every later call returns the same object, so all
			// callers going through GetInstance share one resultPayLoad buffer.
			if(mInstance == null)
				mInstance = new GAILInterop();

			return mInstance;
		}

		/// <summary>
		/// Constructor
		/// </summary>
		public GAILInterop()
		{
			// Each constructed instance gets its own LibManager.
			libManager = new LibManager();
		}

		/// <summary>
		/// Loads an assembly into GAIL GAC
		/// </summary>
		/// <param name="assemblyName">Full name of the assembly</param>
		/// <returns></returns>
		public bool LoadGACAssembly(string assemblyName)
		{
			return libManager.LoadGACAssembly(assemblyName);
		}

		/// <summary>
		/// Loads an assembly into GAIL custom GAC
		/// </summary>
		/// <param name="assemblyDir">Full path of the assembly excluding the "\" at the end</param>
		/// <param name="assemblyName">Name of the file with extension</param>
		/// <returns></returns>
		public bool LoadCustomAssembly(string assemblyDir, string assemblyName)
		{
			return libManager.LoadCustomAssembly(assemblyDir, assemblyName);
		}

		/// <summary>
		/// Releases an assembly from GAIL GAC/CustomGAC
		/// </summary>
		/// <param name="assemblyName"></param>
		/// <returns></returns>
		public bool ReleaseAssembly(string assemblyName)
		{
			return libManager.ReleaseAssembly(assemblyName);
		}

		/// <summary>
		/// Releases a .NET object from GAIL's object repository.
		/// </summary>
		/// <param name="objectID">ID of the object to be released</param>
		/// <returns></returns>
		public bool ReleaseObject(int objectID)
		{
			return libManager.ReleaseObject(objectID);
		}

		/// <summary>
		/// Creates a new .NET object from a .NET Class
		/// </summary>
		/// <param name="qualifiedClassName">Full name of the .NET class</param>
		/// <param name="objectID">Reference -> ObjectID</param>
		/// <returns></returns>
		public bool CreateObject(string qualifiedClassName, ref int objectID, string parameters)
		{
			// A null parameter payload is passed on as an empty string.
			return libManager.CreateNewObject(qualifiedClassName, ref objectID, parameters != null ? parameters : string.Empty);
		}

		/// <summary>
		/// Gets the result payload of the last call from the GAIL buffer.
		/// </summary>
		/// <param name="payLoad">Reference -> rValues returning values</param>
		/// <returns></returns>
		public bool GetResultPayload(ref string payLoad)
		{
			// The buffered payload can be read only once because it is cleared here. A second read
			// without a new invoke yields null. This method always returns true, even when nothing
			// is buffered.
			payLoad = this.resultPayLoad;
			this.resultPayLoad = null;
			return true;
		}

		/// <summary>
		/// Invokes a method on a GAIL object instance
		/// </summary>
		/// <param name="objectID">ID of the tagged class</param>
		/// <param name="methodName">Name of the method to invoke</param>
		/// <param name="payLoad">Serialized input parameters</param>
		/// <param name="resultSize">Size of the result returned from the function</param>
		/// <returns></returns>
		public bool InvokeMethod_Overload1(int objectID, string methodName, string payLoad, ref int resultSize)
		{
			// Null method name and payload are replaced by empty strings before the call.
			string strMethodName = (methodName != null) ? methodName.ToString() : string.Empty;
			string strPayLoad = (payLoad != null) ? payLoad.ToString() : string.Empty;
			ObjectValueList returnValues = null;
			
			bool ret = this.libManager.InvokeMethod(objectID, 
				strMethodName, strPayLoad, ref returnValues);
			if (ret)
			{
				// On success the payload is buffered for GetResultPayload and its length is
				// reported. ret can still turn false here if serialization fails.
				this.resultPayLoad = this.SerializeMethodReturn(returnValues, ref ret);
				resultSize = this.resultPayLoad.Length;
			}
			else
			{
				// On failure the buffer is emptied, so GetResultPayload returns "" rather than the
				// result of an earlier call.
				this.resultPayLoad = "";
				resultSize = 0;
			}
			return ret;
		}

		/// <summary>
		/// Rewrites enum values tagged NUMBER as plain ints, in place in returnValues, before
		/// serializing. For example, an enum member whose underlying value is 2 is sent as 2
		/// instead of its name. success carries the serializer's result.
		/// </summary>
		private string SerializeMethodReturn(ObjectValueList returnValues, ref bool success)
		{
			string outString = string.Empty;
			int enumValue;

			foreach (ObjectValue returnValue in returnValues)
			{
				if (!returnValue.IsComplexObject)
				{
					if (returnValue.Prefix.Equals("NUMBER") && returnValue.Value.GetType().IsEnum)
					{
						// Parsing the member's own name yields the boxed enum again. Its underlying
						// value is then converted to int, whatever the enum's underlying type.
						enumValue = Convert.ToInt32(Enum.Parse(returnValue.Value.GetType(), returnValue.Value.ToString()));
						returnValue.Value = enumValue;
					}
				}
			}		
	
			success = this.libManager.Serialize(returnValues, ref outString);

			return outString.ToString();
		}

		/// <summary>
		/// Invokes a static method on a .NET class
		/// </summary>
		/// <param name="className"></param>
		/// <param name="methodName"></param>
		/// <param name="xmlParam"></param>
		/// <param name="resultSize"></param>
		/// <returns></returns>
		public bool InvokeMethod_Overload2(string className, string methodName, string xmlParam,
			ref int resultSize)
		{
			ObjectValueList returnValues = null;
			// Static counterpart of InvokeMethod_Overload1, addressed by class name. Its strings
			// are passed as given, without null replacement, and the result is buffered the same
			// way.
			bool ret = this.libManager.InvokeMethod(className, methodName, xmlParam, ref returnValues);
			if (ret)
			{
				this.resultPayLoad = this.SerializeMethodReturn(returnValues, ref ret);
				resultSize = this.resultPayLoad.Length;
			}
			else
			{
				this.resultPayLoad = "";
				resultSize = 0;
			}

			return ret;
		}

		/// <summary>
		/// Sets a new value to the property of a class
		/// </summary>
		/// <param name="objectID">ID of the tagged class</param>
		/// <param name="propertyName">Name of the property</param>
		/// <param name="newValuePayLoad">String property of the new value</param>
		/// <returns></returns>
		public bool SetProperty(int objectID, string propertyName, string newValuePayLoad)
		{
            ObjectValueList parameterList = null;
            bool ret = false;

            // Only the first deserialized value is used. An empty list leaves the property
            // untouched and returns false.
            if (libManager.Deserialize(newValuePayLoad.ToString(), out parameterList) &&
                parameterList.Count > 0)
            {
                ret = libManager.SetProperty(objectID, propertyName, parameterList[0]);
            }
			return ret;
		}

		/// <summary>
		/// Invokes the property getter method and receives the payload
		/// </summary>
		/// <param name="objectID">ID of the tagged class</param>
		/// <param name="propertyName">Name of the property</param>
		/// <param name="payLoadSize">Size of the result returned</param>
		/// <returns></returns>
		public bool GetProperty(int objectID, string propertyName, ref int payLoadSize)
		{
            ObjectValue outVal = null;
			// A failed getter and a failed serialization both clear the buffer and report size 0.
			bool ret = this.libManager.GetProperty(objectID, propertyName, ref outVal);
			if (ret)
			{
                string outString = string.Empty;
                ret = libManager.Serialize(outVal, ref outString);

                if (ret)
				{
					resultPayLoad = outString;
					payLoadSize = resultPayLoad.Length;
				}
				else
				{
					resultPayLoad = "";
					payLoadSize = 0;
				}
			}
			else
			{
				resultPayLoad = "";
				payLoadSize = 0;
			}
			return ret;
		}

		/// <summary>
		/// Gets the error occoured in GAIL buffer.
		/// </summary>
		/// <param name="error"></param>
		/// <returns></returns>
		public bool GetGAILLastError(ref string error)
		{
			return libManager.GetGAILLastError(ref error);
		}

		/// <summary>
		/// Deserializes a string inside GAIL to string
		/// </summary>
		/// <param name="strBuff"></param>
		/// <returns></returns>
		public bool DeserializeString(ref string strBuff)
		{
			return this.libManager.DeserializeString(ref strBuff);
		}

		/// <summary>
		/// Deserializes a binary base64 value inside GAIL to binary value
		/// </summary>
		/// <param name="inValue">String value xml serialized in varied type tag</param>
		/// <param name="binBuff">binValue - the de-serialized value of string passed</param>
		/// <returns></returns>
		public bool DeserializeBinary(string inValue, ref byte[] binBuff)
		{
			return this.libManager.DeserializeBinary(inValue, ref binBuff);
		}
	}
}
