/*
 * Registers the functions of GAILWrapper.dll as an external library of the generated proxy file.
 * Every function returns a Boolean through an unnamed variable. The order of the AddParameter
 * calls fixes the order of the arguments. Each parameter variable is named after its native type:
 * LPWSTR, INT, LPINT or LPBYTE. The third CSalVariable argument is true only on the LPINT and
 * LPBYTE parameters and on some LPWSTR ones.
 */
using System;
using SalCDK;

namespace Elmerio.TD.DotNetExplorer.GAIL.Proxy
{
    public class APLExternalLibrary
    {
        public APLExternalLibrary()
        {
        }

        public void GenerateProxy(CSalFile proxy)
        {
            // All functions are added to the library before it is attached to the proxy file.
            CSalExternalLibrary externalLibrary = new CSalExternalLibrary("GAILWrapper.dll");
            AddGAILFunctions(externalLibrary);
            proxy.AddExternalLibrary(externalLibrary);
        }

        private void AddGAILFunctions(CSalExternalLibrary externalLibrary)
        {

            // GAIL_LoadGACAssembly takes a single string argument.
            CSalExternalFunction loadGACAssembly = new CSalExternalFunction("GAIL_LoadGACAssembly", new CSalVariable("", SalDataType.Boolean, false));
            loadGACAssembly.AddDescription("Calls LoadAssembly method of GAIL library.");
            loadGACAssembly.AddParameter(new CSalVariable("LPWSTR", SalDataType.String, false));
            externalLibrary.AddFunction(loadGACAssembly);

            // The variable is reused for GAIL_LoadCustomAssembly, which takes two string arguments
            // and carries the same description text.
            loadGACAssembly = new CSalExternalFunction("GAIL_LoadCustomAssembly", new CSalVariable("", SalDataType.Boolean, false));
            loadGACAssembly.AddDescription("Calls LoadAssembly method of GAIL library.");
            loadGACAssembly.AddParameter(new CSalVariable("LPWSTR", SalDataType.String, false));
            loadGACAssembly.AddParameter(new CSalVariable("LPWSTR", SalDataType.String, false));
            externalLibrary.AddFunction(loadGACAssembly);

            // GAIL_ReleaseAssembly takes a single string argument.
            CSalExternalFunction releaseAssembly = new CSalExternalFunction("GAIL_ReleaseAssembly", new CSalVariable("", SalDataType.Boolean, false));
            releaseAssembly.AddDescription("Calls ReleaseAssembly method of GAIL library.");
            releaseAssembly.AddParameter(new CSalVariable("LPWSTR", SalDataType.String, false));
            externalLibrary.AddFunction(releaseAssembly);

            // GAIL_CreateObject takes a string, a flagged LPINT number and another string, in that
            // order.
            CSalExternalFunction createObject = new CSalExternalFunction("GAIL_CreateObject", new CSalVariable("", SalDataType.Boolean, false));
            createObject.AddDescription("Calls CreateObject method of GAIL library.");
            createObject.AddParameter(new CSalVariable("LPWSTR", SalDataType.String, false));
            createObject.AddParameter(new CSalVariable("LPINT", SalDataType.Number, true));
            createObject.AddParameter(new CSalVariable("LPWSTR", SalDataType.String, false));
            externalLibrary.AddFunction(createObject);

            // GAIL_ReleaseObject takes a single INT number, so objects are released by a numeric
            // value rather than by a string.
            CSalExternalFunction releaseObject = new CSalExternalFunction("GAIL_ReleaseObject", new CSalVariable("", SalDataType.Boolean, false));
            releaseObject.AddDescription("Calls ReleaseObject method of GAIL library.");
            releaseObject.AddParameter(new CSalVariable("INT", SalDataType.Number, false));
            externalLibrary.AddFunction(releaseObject);

            // GAIL_SetProperty takes an INT number followed by two strings.
            CSalExternalFunction setProperty = new CSalExternalFunction("GAIL_SetProperty", new CSalVariable("", SalDataType.Boolean, false));
            setProperty.AddDescription("Calls GAIL_SetProperty method of GAIL library.");
            setProperty.AddParameter(new CSalVariable("INT", SalDataType.Number, false));
            setProperty.AddParameter(new CSalVariable("LPWSTR", SalDataType.String, false)); //property name
            setProperty.AddParameter(new CSalVariable("LPWSTR", SalDataType.String, false)); //Xml containing payload
            externalLibrary.AddFunction(setProperty);

            // GAIL_GetProperty takes an INT number and a string, and ends with a flagged LPINT
            // number.
            CSalExternalFunction getProperty = new CSalExternalFunction("GAIL_GetProperty", new CSalVariable("", SalDataType.Boolean, false));
            getProperty.AddDescription("Calls GAIL_GetProperty method of GAIL library.");
            getProperty.AddParameter(new CSalVariable("INT", SalDataType.Number, false));
            getProperty.AddParameter(new CSalVariable("LPWSTR", SalDataType.String, false));
            getProperty.AddParameter(new CSalVariable("LPINT", SalDataType.Number, true));
            externalLibrary.AddFunction(getProperty);

            // GAIL_GetLastError takes one flagged string and nothing else.
            CSalExternalFunction getLastError = new CSalExternalFunction("GAIL_GetLastError", new CSalVariable("", SalDataType.Boolean, false));
            getLastError.AddDescription("Calls GetLastError method of GAIL library.");
            getLastError.AddParameter(new CSalVariable("LPWSTR", SalDataType.String, true));
            externalLibrary.AddFunction(getLastError);

            // GAIL_DeserializeString also takes one flagged string.
            CSalExternalFunction deserializeString = new CSalExternalFunction("GAIL_DeserializeString", new CSalVariable("", SalDataType.Boolean, false));
            deserializeString.AddDescription("Calls DeserializeString method of GAIL library.");
            deserializeString.AddParameter(new CSalVariable("LPWSTR", SalDataType.String, true));
            externalLibrary.AddFunction(deserializeString);

            // GAIL_DeserializeBinary pairs an unflagged string with a flagged LPBYTE binary
            // parameter.
            CSalExternalFunction deserializeBinary = new CSalExternalFunction("GAIL_DeserializeBinary", new CSalVariable("", SalDataType.Boolean, false));
            deserializeBinary.AddDescription("Calls DeserializeBinary method of GAIL library.");
            deserializeBinary.AddParameter(new CSalVariable("LPWSTR", SalDataType.String, false));
            deserializeBinary.AddParameter(new CSalVariable("LPBYTE", SalDataType.Binary, true));
            externalLibrary.AddFunction(deserializeBinary);

            // GAIL_InvokeMethod_Overload1 starts with an INT number, followed by two strings and a
            // flagged LPINT number.
            CSalExternalFunction invokeMethod_Overload1 = new CSalExternalFunction("GAIL_InvokeMethod_Overload1", new CSalVariable("", SalDataType.Boolean, false));
            invokeMethod_Overload1.AddDescription("Calls InvokeMethod_Overload1 method of GAIL library.");
            invokeMethod_Overload1.AddParameter(new CSalVariable("INT", SalDataType.Number, false));
            invokeMethod_Overload1.AddParameter(new CSalVariable("LPWSTR", SalDataType.String, false));
            invokeMethod_Overload1.AddParameter(new CSalVariable("LPWSTR", SalDataType.String, false));
            invokeMethod_Overload1.AddParameter(new CSalVariable("LPINT", SalDataType.Number, true));
            externalLibrary.AddFunction(invokeMethod_Overload1);

            // GAIL_InvokeMethod_Overload2 has the same shape, except that the leading INT is
            // replaced by a third string.
            CSalExternalFunction invokeMethod_Overload2 = new CSalExternalFunction("GAIL_InvokeMethod_Overload2", new CSalVariable("", SalDataType.Boolean, false));
            invokeMethod_Overload2.AddDescription("Calls InvokeMethod_Overload2 method of GAIL library.");
            invokeMethod_Overload2.AddParameter(new CSalVariable("LPWSTR", SalDataType.String, false));
            invokeMethod_Overload2.AddParameter(new CSalVariable("LPWSTR", SalDataType.String, false));
            invokeMethod_Overload2.AddParameter(new CSalVariable("LPWSTR", SalDataType.String, false));
            invokeMethod_Overload2.AddParameter(new CSalVariable("LPINT", SalDataType.Number, true));
            externalLibrary.AddFunction(invokeMethod_Overload2);

            // GAIL_GetResultPayload takes one flagged string.
            CSalExternalFunction getResultPayload = new CSalExternalFunction("GAIL_GetResultPayload", new CSalVariable("", SalDataType.Boolean, false));
            getResultPayload.AddDescription("Gets the result payload.");
            getResultPayload.AddParameter(new CSalVariable("LPWSTR", SalDataType.String, true));
            externalLibrary.AddFunction(getResultPayload);

            // This is registered as GAIL_SerializeBinary, with a flagged binary, an unflagged INT
            // and a flagged string, and it reuses the "Gets the result payload." description.
            CSalExternalFunction serializeToBinary = new CSalExternalFunction("GAIL_SerializeBinary", new CSalVariable("", SalDataType.Boolean, false));
            serializeToBinary.AddDescription("Gets the result payload.");
            serializeToBinary.AddParameter(new CSalVariable("LPBYTE", SalDataType.Binary, true));
            serializeToBinary.AddParameter(new CSalVariable("INT", SalDataType.Number, false));
            serializeToBinary.AddParameter(new CSalVariable("LPWSTR", SalDataType.String, true));
            externalLibrary.AddFunction(serializeToBinary);
        }
    }
}
