/*
 * Generates SAL source for a base proxy class that loads a .NET assembly through the GAIL
 * functions, creates an object in it, and moves arguments and results as small XML text payloads.
 * GenerateProxy builds one CSalClass, adds four instance variables, then adds a fixed list of
 * functions, and finally hands the class to the given CSalFile. Each private builder returns a
 * CSalFunction whose body is a list of SAL lines. In the generated class, the variables hold
 * per-object state: the constructors fill the assembly name, class name and object ID,
 * __Base_Deserialize_Object can overwrite the ID and class, and __Base_Release resets the ID to 0.
 * The serialize functions chain: Init yields an empty string, each type function appends one
 * element, and Finalize wraps the result. Each deserialize function consumes one element from the
 * front of a result payload.
 */
using System;

using SalCDK;

namespace Elmerio.TD.DotNetExplorer.GAIL.Proxy
{
    /// <summary>
    /// Has no fields, so each GenerateProxy call builds a new CSalClass from scratch and depends
    /// only on the file passed in.
    /// </summary>
    public class CNETBaseClass
    {
        public void GenerateProxy(CSalFile proxy)
        {
            // Variables and functions go into the class before it is added to the file.
            CSalClass salClass = new CSalClass("Elmerio_TD_GAIL_CNETBase");

            AddLocalVariables(salClass);
            AddPublicMethods(salClass);

            proxy.AddClass(salClass);
        }

        #region Class Level Variables
        /// <summary>
        /// These become instance variables of the generated SAL class, shared by all of its
        /// generated functions rather than passed between them.
        /// </summary>
        private void AddLocalVariables(CSalClass salClass)
        {
            CSalVariable lv = new CSalVariable("m_AssemblyName", SalDataType.String);
            salClass.AddLocalVariable(lv);
            lv = new CSalVariable("m_ClassName", SalDataType.String);
            salClass.AddLocalVariable(lv);
            // Written by GAIL_CreateObject in the constructors and by __Base_Deserialize_Object.
            // Read by the invoke-style callers, __Base_Serialize_Object and __Base_Release, which
            // sets it back to 0.
            lv = new CSalVariable("m_ObjectID", SalDataType.Number);
            salClass.AddLocalVariable(lv);
            // Receives the text from GAIL_GetLastError; its buffer is resized to PAYLOADBUFFERSIZE
            // before each fill.
            lv = new CSalVariable("m_LastError", SalDataType.String);
            salClass.AddLocalVariable(lv);
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// Generated functions call one another by name as plain text, for example
        /// __Base_ReplaceString, __Base_NumberFormatString and __Base_ReportError. Renaming one
        /// here means editing every SAL line that calls it.
        /// </summary>
        private void AddPublicMethods(CSalClass salClass)
        {
            salClass.AddFunction(GetBase_ConstructorOverload1Method());
            salClass.AddFunction(GetBase_ConstructorOverload2Method());
            salClass.AddFunction(GetBase_Serialize_InitMethod());
            salClass.AddFunction(GetBase_Serialize_StringMethod());
            salClass.AddFunction(GetBase_Serialize_BinaryMethod());
            salClass.AddFunction(GetBase_Serialize_NumberMethod());
            salClass.AddFunction(GetBase_Serialize_BooleanMethod());
            salClass.AddFunction(GetBase_Serialize_DateTimeMethod());
            salClass.AddFunction(GetBase_Serialize_FinalizeMethod());
            salClass.AddFunction(GetBase_Serialize_ObjectMethod());
            salClass.AddFunction(GetBase_Serialize_ObjectByRefMethod());
            salClass.AddFunction(GetBase_Serialize_EnumMethod());
            // Registered alongside the serializers because __Base_Serialize_Number calls it to
            // choose a picture string.
            salClass.AddFunction(GetBase_NumberFormatString());

            salClass.AddFunction(GetBase_Deserialize_InitMethod());
            salClass.AddFunction(GetBase_Deserialize_StringMethod());
            salClass.AddFunction(GetBase_Deserialize_BinaryMethod());
            salClass.AddFunction(GetBase_Deserialize_NumberMethod());
            salClass.AddFunction(GetBase_Deserialize_BooleanMethod());
            salClass.AddFunction(GetBase_Deserialize_DateTimeMethod());
            salClass.AddFunction(GetBase_Deserialize_ObjectMethod());
            

            salClass.AddFunction(GetBase_InvokeMethod_Overload1Method());
            salClass.AddFunction(GetBase_InvokeMethod_Overload2Method());

            salClass.AddFunction(GetBase_SetPropertyMethod());
            salClass.AddFunction(GetBase_GetPropertyMethod());
            salClass.AddFunction(GetBase_ReportErrorMethod());
            salClass.AddFunction(GetBase_ReleaseMethod());
            salClass.AddFunction(GetBase_ReplaceStringMethod());

        }

        private CSalFunction GetBase_ConstructorOverload1Method()
        {
            // The second CSalFunction argument gives the generated function's return type; the
            // empty name marks it as a return value, not a parameter.
            CSalFunction method = new CSalFunction("__Base_Constructor_Overload1", new CSalVariable("", SalDataType.Boolean));

            method.AddDescription("Loads given assembly and then instantiates class object using GAIL.");
            method.AddParameter(new CSalVariable("assemblyName", SalDataType.String));
            method.AddParameter(new CSalVariable("className", SalDataType.String));
            method.AddParameter(new CSalVariable("parameters", SalDataType.String));

            // The members are set before the load is tried, so they hold the requested names even
            // when loading fails.
            method.AddLine("Set m_AssemblyName = assemblyName");
            method.AddLine("Set m_ClassName = className");
            method.AddLine("Call SalSetBufferLength( m_LastError, PAYLOADBUFFERSIZE )");
            // The second AddLine argument is extra indent. In the generated outline, that indent
            // is what puts a line under the preceding If, Else or Loop, so changing it changes
            // control flow. Only after a successful load does GAIL_CreateObject run and write the
            // new ID into m_ObjectID.
            method.AddLine("If ( GAIL_LoadGACAssembly( m_AssemblyName ) ) ");
            method.AddLine(@"Call GAIL_CreateObject( m_ClassName, m_ObjectID, parameters ) ", 1);
            method.AddLine(@"Else ");
            // On failure the error context is the class name plus ' ctor', e.g. 'Foo ctor' in the
            // message box title.
            method.AddLine(@"Call __Base_ReportError( className || ' ctor' )", 1);

            return method;
        }

        private CSalFunction GetBase_ConstructorOverload2Method()
        {
            CSalFunction method = new CSalFunction("__Base_Constructor_Overload2", new CSalVariable("", SalDataType.Boolean));

            method.AddDescription("Loads given assembly and then instantiates class object using GAIL.");
            method.AddParameter(new CSalVariable("assemblyName", SalDataType.String));
            method.AddParameter(new CSalVariable("className", SalDataType.String));
            method.AddParameter(new CSalVariable("parameters", SalDataType.String));
            // Unlike overload 1, which loads by name through GAIL_LoadGACAssembly, this one passes
            // a directory to GAIL_LoadCustomAssembly.
            method.AddLocalVariable(new CSalVariable("appDir", SalDataType.String));

            method.AddLine("Set m_AssemblyName = assemblyName");
            method.AddLine("Set m_ClassName = className");
            method.AddLine("Call SalSetBufferLength( m_LastError, PAYLOADBUFFERSIZE )");
            // The directory is the process's current directory at call time, so the assembly is
            // looked up relative to wherever the application last changed it.
            method.AddLine("Call SalFileGetCurrentDirectory( appDir )");
            method.AddLine("If ( GAIL_LoadCustomAssembly(appDir, m_AssemblyName ) ) ");
            method.AddLine(@"Call GAIL_CreateObject( m_ClassName, m_ObjectID, parameters ) ", 1);
            method.AddLine(@"Else ");
            method.AddLine(@"Call __Base_ReportError( className || ' ctor' )", 1);

            return method;
        }


        private CSalFunction GetBase_CreateNewMethod()
        {
            CSalFunction method = new CSalFunction("__Base_CreateNew", new CSalVariable("", SalDataType.Boolean));

            method.AddDescription("Instantiates specified class and returns unique ObjectID associated with object.");
            method.AddParameter(new CSalVariable("className", SalDataType.String));
            method.AddParameter(new CSalVariable("objectID", SalDataType.Number, true));

            return method;
        }

        private CSalFunction GetBase_CreateFromXMLMethod()
        {
            CSalFunction method = new CSalFunction("__Base_CreateFromXML", new CSalVariable("", SalDataType.Boolean));

            method.AddDescription("Parses returns XML and sets ObjectID.");
           
            return method;
        }

        private CSalFunction GetBase_Serialize_InitMethod()
        {
            // First link of the serialize chain: the payload starts as an empty string that the
            // type serializers append to.
            CSalFunction method = new CSalFunction("__Base_Serialize_Init", new CSalVariable("", SalDataType.String));

            method.AddDescription("Instantiates method parameters.");
            method.AddLine("Return ''");

            return method;
        }

        private CSalFunction GetBase_Serialize_FinalizeMethod()
        {
            CSalFunction method = new CSalFunction("__Base_Serialize_Finalize", new CSalVariable("", SalDataType.String));

            method.AddDescription("Completes parameters serialization.");
            method.AddParameter(new CSalVariable("paramPayLoad", SalDataType.String, true));
            // Wraps every element appended so far, e.g. '<Boolean>TRUE</Boolean>' becomes
            // '<Parameters><Boolean>TRUE</Boolean></Parameters>'. It both updates the by-reference
            // argument and returns it.
            method.AddLine("Set paramPayLoad = '<Parameters>' || paramPayLoad || '</Parameters>'");
            method.AddLine("Return paramPayLoad");
            return method;
        }

        private CSalFunction GetBase_Serialize_StringMethod()
        {
            CSalFunction method = new CSalFunction("__Base_Serialize_String", new CSalVariable("", SalDataType.String));

            method.AddDescription("Serializes string parameter.");
            method.AddParameter(new CSalVariable("value", SalDataType.String));
            method.AddParameter(new CSalVariable("paramPayLoad", SalDataType.String, true));
            // When set, BYREFSTRING is placed inside the opening tag, before its closing '>'. The
            // same pattern appears in the Binary, Number, Boolean and DateTime serializers.
            method.AddParameter(new CSalVariable("isByRef", SalDataType.Boolean));

            // '&' must be escaped first. If it were escaped after '<' or '>', the '&' in the
            // '&lt;' and '&gt;' entities would be escaped a second time.
            method.AddLine("Set value = __Base_ReplaceString(value, '&', '&amp;')");
            method.AddLine("Set value = __Base_ReplaceString(value, '<', '&lt;')");
            method.AddLine("Set value = __Base_ReplaceString(value, '>', '&gt;')");
            // Example: value 'a<b' with isByRef FALSE appends '<String>a&lt;b</String>' to the
            // payload.
            method.AddLine("Set paramPayLoad = paramPayLoad || '<String'");
            method.AddLine("If isByRef");
            method.AddLine("Set paramPayLoad = paramPayLoad || BYREFSTRING", 1);
            method.AddLine("Set paramPayLoad = paramPayLoad || '>' || value || '</String>'");
            method.AddLine("Return paramPayLoad");

            return method;
        }

        private CSalFunction GetBase_ReplaceStringMethod()
        {
            // Used by __Base_Serialize_String to escape XML-sensitive characters before a value is
            // embedded in an element.
            CSalFunction method = new CSalFunction("__Base_ReplaceString", new CSalVariable("", SalDataType.String));

            method.AddDescription("Replaces mutiple occurrences of one string with another");
            method.AddParameter(new CSalVariable("psValue", SalDataType.String));
            method.AddParameter(new CSalVariable("psFind", SalDataType.String));
            method.AddParameter(new CSalVariable("psReplace", SalDataType.String));
            method.AddLocalVariable(new CSalVariable("nIdx", SalDataType.Number));
            method.AddLocalVariable(new CSalVariable("nFindLen", SalDataType.Number));
            method.AddLocalVariable(new CSalVariable("nStartAt", SalDataType.Number));

            // nStartAt marks where the unscanned tail begins; everything before it has already
            // been processed.
            method.AddLine("Set nFindLen = SalStrLength( psFind )");
            method.AddLine("Set nStartAt = 0");
            method.AddLine("Loop");
            // Scans only the tail from nStartAt, so nIdx is relative to that tail. Trace for
            // 'a<b', replacing '<' with '&lt;': nIdx is 1, the value becomes 'a&lt;b', nStartAt
            // becomes 0 + 1 + 4 = 5, and the next scan of 'b' returns -1.
            method.AddLine("Set nIdx = SalStrScan( SalStrMidX( psValue, nStartAt, SalStrLength( psValue ) - nStartAt), psFind )", 1);
            // SalStrScan returns -1 when no match is left, which is the only exit. An empty
            // psValue leaves the loop on the first pass and comes back unchanged.
            method.AddLine("If nIdx = -1", 1);
            method.AddLine("Break", 2);
            // Rebuilds the value as prefix, unchanged text before the match, replacement, then the
            // rest after the match. nIdx is relative to the slice starting at nStartAt, so every
            // absolute position adds nStartAt. Example: "a&b" with "&" replaced by "&amp;" yields
            // "a&amp;b".
            method.AddLine("Set psValue = SalStrMidX( psValue, 0, nStartAt ) || SalStrMidX( psValue, nStartAt, nIdx ) || psReplace || SalStrMidX( psValue, nStartAt + nIdx + nFindLen, SalStrLength( psValue ) )", 1);
            // Scanning resumes after the inserted replacement, so a replacement that contains the
            // search text is not rescanned. This keeps the '&' to '&amp;' pass from looping
            // forever.
            method.AddLine("Set nStartAt = nStartAt + nIdx + SalStrLength( psReplace )", 1);
            // Returns the rebuilt copy; the caller must assign it, as __Base_Serialize_String
            // does.
            method.AddLine("Return psValue");

            return method;
        }

        private CSalFunction GetBase_Serialize_BinaryMethod()
        {
            CSalFunction method = new CSalFunction("__Base_Serialize_Binary", new CSalVariable("", SalDataType.String));

            method.AddDescription("Serializes binary parameter.");
            method.AddParameter(new CSalVariable("value", SalDataType.Binary));
            method.AddParameter(new CSalVariable("paramPayLoad", SalDataType.String, true));
            method.AddParameter(new CSalVariable("binaryType", SalDataType.String));
            method.AddParameter(new CSalVariable("isByRef", SalDataType.Boolean));
            method.AddLocalVariable(new CSalVariable("encodedValue", SalDataType.String));

            // A null binary produces an element with empty content, and GAIL_SerializeBinary is
            // not called.
            method.AddLine("If value != BINARY_Null");
            // The output buffer is sized from the input length: 30 bytes gives 30 * 4 / 3 = 40,
            // plus 2 is 42, doubled to 84.
            method.AddLine("Call SalSetBufferLength( encodedValue, (SalGetBufferLength( value ) * 4 / 3 + 2) * 2 )", 1);
            method.AddLine("Call GAIL_SerializeBinary( value, SalGetBufferLength( value ) - 2, encodedValue )", 1);
            method.AddLine("Else");
            method.AddLine("Set encodedValue = ''", 1);
            // binaryType goes into a binarytype attribute on the element.
            method.AddLine("Set paramPayLoad = paramPayLoad || '<Binary binarytype=\"' || binaryType || '\"'");
            method.AddLine("If isByRef");
            method.AddLine("Set paramPayLoad = paramPayLoad || BYREFSTRING", 1);
            method.AddLine("Set paramPayLoad = paramPayLoad || '>' || encodedValue || '</Binary>'");
            method.AddLine("Return paramPayLoad");

            return method;
        }

        private CSalFunction GetBase_Serialize_NumberMethod()
        {
            CSalFunction method = new CSalFunction("__Base_Serialize_Number", new CSalVariable("", SalDataType.String));

            method.AddDescription("Serializes number parameter.");
            method.AddParameter(new CSalVariable("value", SalDataType.Number));
            method.AddParameter(new CSalVariable("paramPayLoad", SalDataType.String, true));
            method.AddParameter(new CSalVariable("numberType", SalDataType.String));
            method.AddParameter(new CSalVariable("isByRef", SalDataType.Boolean));
            method.AddLocalVariable(new CSalVariable("sFormat", SalDataType.String));

            // The picture string depends on the .NET type name, so integers and fractional types
            // are written with different precision.
            method.AddLine("Set sFormat = __Base_NumberFormatString(numberType)");
            method.AddLine("Set paramPayLoad = paramPayLoad || '<Number numtype=\"' || numberType || '\"'");
            method.AddLine("If isByRef");
            method.AddLine("Set paramPayLoad = paramPayLoad || BYREFSTRING", 1);
            // Example: 42 as 'Int32', not by reference, appends '<Number
            // numtype="Int32">42</Number>'. With 'Double', 2.5 is written as '2.50000000'.
            method.AddLine("Set paramPayLoad = paramPayLoad || '>' || SalFmtFormatNumber ( value, sFormat ) || '</Number>'");
            method.AddLine("Return paramPayLoad");

            return method;
        }


        private CSalFunction GetBase_Serialize_EnumMethod()
        {
            CSalFunction method = new CSalFunction("__Base_Serialize_Enum", new CSalVariable("", SalDataType.String));

            method.AddDescription("Serializes enum parameter.");
            method.AddParameter(new CSalVariable("value", SalDataType.Number));
            method.AddParameter(new CSalVariable("enumType", SalDataType.String));
            method.AddParameter(new CSalVariable("paramPayLoad", SalDataType.String, true));

            // Has no isByRef parameter. The value is written with zero decimals next to its type
            // name, e.g. 3 and 'X' give '<Enum><Value>3</Value><Type>X</Type></Enum>'.
            method.AddLine("Set paramPayLoad = paramPayLoad || '<Enum><Value>' || SalNumberToStrX ( value, 0 ) || '</Value><Type>' || enumType || '</Type></Enum>'");
            method.AddLine("Return paramPayLoad");

            return method;
        }

        private CSalFunction GetBase_Serialize_BooleanMethod()
        {
            CSalFunction method = new CSalFunction("__Base_Serialize_Boolean", new CSalVariable("", SalDataType.String));

            method.AddDescription("Serializes boolean parameter.");
            method.AddParameter(new CSalVariable("value", SalDataType.Boolean));
            method.AddParameter(new CSalVariable("paramPayLoad", SalDataType.String, true));
            method.AddParameter(new CSalVariable("isByRef", SalDataType.Boolean));

            method.AddLine("Set paramPayLoad = paramPayLoad || '<Boolean'");
            method.AddLine("If isByRef");
            method.AddLine("Set paramPayLoad = paramPayLoad || BYREFSTRING", 1);
            // The content is the literal 'TRUE' or 'FALSE', the same text that
            // __Base_Deserialize_Boolean compares against.
            method.AddLine("If value");
            method.AddLine("Set paramPayLoad = paramPayLoad || '>TRUE</Boolean>'", 1);
            method.AddLine("Else");
            method.AddLine("Set paramPayLoad = paramPayLoad || '>FALSE</Boolean>'", 1);
            method.AddLine("Return paramPayLoad");
           

            return method;
        }

        private CSalFunction GetBase_Serialize_DateTimeMethod()
        {
            CSalFunction method = new CSalFunction("__Base_Serialize_DateTime", new CSalVariable("", SalDataType.String));

            method.AddDescription("Serializes datetime parameter.");
            method.AddLocalVariable(new CSalVariable("strDate", SalDataType.String));
            method.AddParameter(new CSalVariable("value", SalDataType.DateTime));
            method.AddParameter(new CSalVariable("paramPayLoad", SalDataType.String, true));
            method.AddParameter(new CSalVariable("isByRef", SalDataType.Boolean));

            // SalDateToStr gives the text form that goes between the DateTime tags.
            // __Base_Deserialize_DateTime reads values back with SalStrToDate.
            method.AddLine("Call SalDateToStr( value, strDate )");
            method.AddLine("Set paramPayLoad = paramPayLoad || '<DateTime'");
            method.AddLine("If isByRef");
            method.AddLine("Set paramPayLoad = paramPayLoad || BYREFSTRING", 1);
            method.AddLine("Set paramPayLoad = paramPayLoad || '>' || strDate || '</DateTime>'");
            method.AddLine("Return paramPayLoad");

            return method;
        }


        private CSalFunction GetBase_Serialize_ObjectMethod()
        {
            CSalFunction method = new CSalFunction("__Base_Serialize_Object", new CSalVariable("", SalDataType.String));

            method.AddDescription("Serializes object parameter.");
            method.AddParameter(new CSalVariable("paramPayLoad", SalDataType.String, true));

            // Describes the proxy instance this function is called on, not the parameter list's
            // owner, so call it on the object being passed. Example: m_ObjectID 5 and class 'A'
            // give '<ObjectInstance><ObjectID>5</ObjectID><Class>A</Class></ObjectInstance>'.
            method.AddLine("Set paramPayLoad = paramPayLoad || '<ObjectInstance><ObjectID>' || SalNumberToStrX ( m_ObjectID , 0 ) || '</ObjectID><Class>' || m_ClassName || '</Class></ObjectInstance>'");
            method.AddLine("Return paramPayLoad");

            return method;
        }

        private CSalFunction GetBase_Serialize_ObjectByRefMethod()
        {
            CSalFunction method = new CSalFunction("__Base_Serialize_ByRefObject", new CSalVariable("", SalDataType.String));

            method.AddDescription("Serializes object parameter.");
            method.AddParameter(new CSalVariable("paramPayLoad", SalDataType.String, true));

            // Same element as __Base_Serialize_Object, plus a ByRef child set to true before the
            // closing ObjectInstance tag.
            method.AddLine("Set paramPayLoad = paramPayLoad || '<ObjectInstance><ObjectID>' || SalNumberToStrX ( m_ObjectID , 0 ) || '</ObjectID><Class>' || m_ClassName || '</Class><ByRef>true</ByRef></ObjectInstance>'");
            method.AddLine("Return paramPayLoad");

            return method;
        }

        private CSalFunction GetBase_NumberFormatString()
        {
            CSalFunction method = new CSalFunction("__Base_NumberFormatString", new CSalVariable("", SalDataType.String));

            method.AddDescription("Get the format string for serialing a number base on the .NET number type.");
            method.AddParameter(new CSalVariable("numberType", SalDataType.String));

            // The checks run in order and the first match returns. 'Int32' or 'Int64' match the
            // three-character prefix test, and 'UInt16' needs its own four-character test because
            // it does not begin with 'Int'.
            method.AddLine(@"If SalStrLeftX ( numberType, 3 ) = 'Int'");
            method.AddLine("Return '#0'", 1);
            method.AddLine(@"If SalStrLeftX ( numberType, 4 ) = 'UInt'");
            method.AddLine("Return '#0'", 1);
            method.AddLine(@"If numberType = 'Single'");
            // Single and Double get eight decimals, Decimal gets four.
            method.AddLine("Return '#0.00000000'", 1);
            method.AddLine(@"If numberType = 'Double'");
            method.AddLine("Return '#0.00000000'", 1);
            method.AddLine(@"If numberType = 'Decimal'");
            method.AddLine("Return '#0.0000'", 1);
            // Any other type name, for example 'Byte', falls through to the integer picture.
            method.AddLine("Return '#0'");

            return method;
        }



        private CSalFunction GetBase_Deserialize_InitMethod()
        {
            CSalFunction method = new CSalFunction("__Base_Deserialize_Init", new CSalVariable("", SalDataType.String));

            method.AddDescription("Instantiates method parameters.");
            method.AddParameter(new CSalVariable("paramPayLoad", SalDataType.String));
            // Returns the payload without its first SalStrLength('<Parameter>') characters, 11 in
            // all. Nothing is removed from the end.
            method.AddLine(@"Return SalStrMidX( paramPayLoad, SalStrLength( '<Parameter>' ), SalStrLength( paramPayLoad ) )");

            return method;
        }


        private CSalFunction GetBase_Deserialize_StringMethod()
        {
            CSalFunction method = new CSalFunction("__Base_Deserialize_String", new CSalVariable("", SalDataType.Boolean));

            method.AddDescription("Deserializes stirng value.");
            method.AddParameter(new CSalVariable("paramPayLoad", SalDataType.String, true));
            method.AddParameter(new CSalVariable("returnPayLoad", SalDataType.String, true));

            // Skips the seven characters of '<STRING', then everything up to and including the
            // first '>', so any attributes on the opening tag are dropped.
            method.AddLine("Set paramPayLoad = SalStrMidX( paramPayLoad, SalStrLength( '<STRING' ), SalStrLength( paramPayLoad ) )");
            method.AddLine("Set paramPayLoad = SalStrMidX( paramPayLoad, SalStrScan(paramPayLoad, '>') + 1, SalStrLength( paramPayLoad ) )");
            // Example: with '<STRING>ab</STRING><NUMBER>' left after the skips, the scan finds
            // '</STRING>' at 2, so returnPayLoad becomes 'ab'.
            method.AddLine("Set returnPayLoad = SalStrLeftX( paramPayLoad, SalStrScan( paramPayLoad, '</STRING>' ) )");
            method.AddLine("Call GAIL_DeserializeString(returnPayLoad)");
            // Advances past the nine characters of '</STRING>', leaving the next element at the
            // front. In the example this leaves '<NUMBER>' for the next deserialize call.
            method.AddLine("Set paramPayLoad = SalStrMidX( paramPayLoad, SalStrScan( paramPayLoad, '</STRING>' ) + 9, SalStrLength( paramPayLoad ) )");
           
            return method;
        }

        private CSalFunction GetBase_Deserialize_BinaryMethod()
        {
            CSalFunction method = new CSalFunction("__Base_Deserialize_Binary", new CSalVariable("", SalDataType.Boolean));

            method.AddDescription("Deserializes binary value.");
            method.AddParameter(new CSalVariable("paramPayLoad", SalDataType.String, true));
            method.AddParameter(new CSalVariable("returnPayLoad", SalDataType.Binary, true));
            method.AddLocalVariable(new CSalVariable("buffer", SalDataType.String));
            method.AddLocalVariable(new CSalVariable("decodedSize", SalDataType.Number));

            method.AddLine("Set paramPayLoad = SalStrMidX( paramPayLoad, SalStrLength( '<BINARY' ), SalStrLength( paramPayLoad ) )");
            method.AddLine("Set paramPayLoad = SalStrMidX( paramPayLoad, SalStrScan(paramPayLoad, '>') + 1, SalStrLength( paramPayLoad ) )");
            method.AddLine("Set buffer = SalStrLeftX( paramPayLoad, SalStrScan( paramPayLoad, '</BINARY>' ) )");
            // Base64 arithmetic: every 4 characters carry 3 bytes, and each trailing '=' marks one
            // missing byte. A 12-character buffer ending in '==' gives 12 * 3 / 4 = 9, then 9 - 2
            // = 7 bytes.
            method.AddLine("Set decodedSize = SalStrLength( buffer ) * 3 / 4");

            method.AddLine("If SalStrRightX( buffer, 2 ) = '=='");
            method.AddLine("Set decodedSize = decodedSize - 2", 1);
            // Only one adjustment applies: a buffer ending in '==' is not reduced a second time by
            // this branch.
            method.AddLine("Else If SalStrRightX( buffer, 1 ) = '='");
            method.AddLine("Set decodedSize = decodedSize - 1", 1);

            // The binary output is sized to the decoded length plus 2 before
            // GAIL_DeserializeBinary fills it.
            method.AddLine("Call SalSetBufferLength( returnPayLoad, decodedSize + 2)");
            method.AddLine("Call GAIL_DeserializeBinary(buffer, returnPayLoad)");
            // Nine characters is the length of '</BINARY>'; the rest of the payload is kept for
            // the next element.
            method.AddLine("Set paramPayLoad = SalStrMidX( paramPayLoad, SalStrScan( paramPayLoad, '</BINARY>' ) + 9, SalStrLength( paramPayLoad ) )");
           
            return method;
        }

        private CSalFunction GetBase_Deserialize_NumberMethod()
        {
            CSalFunction method = new CSalFunction("__Base_Deserialize_Number", new CSalVariable("", SalDataType.Boolean));

            method.AddDescription("Deserializes number value.");
            method.AddParameter(new CSalVariable("paramPayLoad", SalDataType.String, true));
            method.AddParameter(new CSalVariable("returnPayLoad", SalDataType.Number, true));

            method.AddLine("Set paramPayLoad = SalStrMidX( paramPayLoad, SalStrLength( '<NUMBER' ), SalStrLength( paramPayLoad ) )");
            method.AddLine("Set paramPayLoad = SalStrMidX( paramPayLoad, SalStrScan(paramPayLoad, '>') + 1, SalStrLength( paramPayLoad ) )");
            // The text between the tags goes through SalStrToNumber; the numtype attribute was
            // already dropped by the '>' skip above.
            method.AddLine("Set returnPayLoad = SalStrToNumber( SalStrLeftX( paramPayLoad, SalStrScan( paramPayLoad, '</NUMBER>' ) ) )");
            method.AddLine("Set paramPayLoad = SalStrMidX( paramPayLoad, SalStrScan( paramPayLoad, '</NUMBER>' ) + 9, SalStrLength( paramPayLoad ) )");

            return method;
        }

        private CSalFunction GetBase_Deserialize_BooleanMethod()
        {
            CSalFunction method = new CSalFunction("__Base_Deserialize_Boolean", new CSalVariable("", SalDataType.Boolean));

            method.AddDescription("Deserializes stirng value.");
            method.AddParameter(new CSalVariable("paramPayLoad", SalDataType.String, true));
            method.AddParameter(new CSalVariable("returnPayLoad", SalDataType.Boolean, true));

            method.AddLine("Set paramPayLoad = SalStrMidX( paramPayLoad, SalStrLength( '<BOOLEAN' ), SalStrLength( paramPayLoad ) )");
            method.AddLine("Set paramPayLoad = SalStrMidX( paramPayLoad, SalStrScan(paramPayLoad, '>') + 1, SalStrLength( paramPayLoad ) )");
            // Only the exact text 'TRUE' yields TRUE. Any other content, including an empty
            // element, yields FALSE.
            method.AddLine("If SalStrLeftX( paramPayLoad, SalStrScan( paramPayLoad, '</BOOLEAN>' ) ) = 'TRUE' ");
            method.AddLine("Set returnPayLoad = TRUE", 1);
            method.AddLine("Else");
            method.AddLine("Set returnPayLoad = FALSE", 1);
            // Ten characters is the length of '</BOOLEAN>'.
            method.AddLine("Set paramPayLoad = SalStrMidX( paramPayLoad, SalStrScan( paramPayLoad, '</BOOLEAN>' ) + 10, SalStrLength( paramPayLoad ) )");
            
            return method;
        }

        private CSalFunction GetBase_Deserialize_DateTimeMethod()
        {
            CSalFunction method = new CSalFunction("__Base_Deserialize_DateTime", new CSalVariable("", SalDataType.Boolean));

            method.AddDescription("Deserializes datetime value.");
            method.AddParameter(new CSalVariable("paramPayLoad", SalDataType.String, true));
            method.AddParameter(new CSalVariable("returnPayLoad", SalDataType.DateTime, true));

            // Skips the ten characters of '<DATE/TIME' and then through the first '>'.
            method.AddLine("Set paramPayLoad = SalStrMidX( paramPayLoad, SalStrLength( '<DATE/TIME' ), SalStrLength( paramPayLoad ) )");
            method.AddLine("Set paramPayLoad = SalStrMidX( paramPayLoad, SalStrScan(paramPayLoad, '>') + 1, SalStrLength( paramPayLoad ) )");
            method.AddLine("Set returnPayLoad = SalStrToDate( SalStrLeftX( paramPayLoad, SalStrScan( paramPayLoad, '</DATE/TIME>' ) ) )");
            // Twelve characters is the length of '</DATE/TIME>'.
            method.AddLine("Set paramPayLoad = SalStrMidX( paramPayLoad, SalStrScan( paramPayLoad, '</DATE/TIME>' ) + 12, SalStrLength( paramPayLoad ) )");
            
            return method;
        }

        private CSalFunction GetBase_Deserialize_ObjectMethod()
        {
            CSalFunction method = new CSalFunction("__Base_Deserialize_Object", new CSalVariable("", SalDataType.Boolean));

            method.AddDescription("Deserializes object parameter.");
            method.AddParameter(new CSalVariable("paramPayLoad", SalDataType.String, true));

            // A scan result of 0 means the null marker sits at the very front of the payload, not
            // merely somewhere later in it.
            method.AddLine("If SalStrScan( paramPayLoad, \"<ObjectNull />\" ) = 0");
            // Fourteen characters is the length of '<ObjectNull />'. Returning FALSE leaves
            // m_ObjectID and m_ClassName unchanged.
            method.AddLine("Set paramPayLoad = SalStrMidX( paramPayLoad, 14, SalStrLength( paramPayLoad ) )", 1);
            method.AddLine("Return FALSE", 1);

            // From here on the instance's own m_ObjectID and m_ClassName are overwritten, so the
            // proxy this is called on takes over the returned object.
            method.AddLine("Set paramPayLoad = SalStrMidX( paramPayLoad, SalStrLength( '<ObjectInstance><ObjectID>' ), SalStrLength( paramPayLoad ) )");
            method.AddLine("Set m_ObjectID = SalStrToNumber( SalStrLeftX( paramPayLoad, SalStrScan( paramPayLoad, '</ObjectID>' ) ) )");
            // Seven characters is the length of '<Class>', so the class name starts right after
            // it.
            method.AddLine("Set paramPayLoad = SalStrMidX( paramPayLoad, SalStrScan( paramPayLoad, '<Class>' )+7, SalStrLength( paramPayLoad ) )");
            method.AddLine("Set m_ClassName = SalStrLeftX( paramPayLoad, SalStrScan( paramPayLoad, '</Class></ObjectInstance>' ) )");
            // Seventeen characters is the length of '</ObjectInstance>'; the remaining elements
            // stay for later calls.
            method.AddLine("Set paramPayLoad = SalStrMidX( paramPayLoad, SalStrScan( paramPayLoad, '</ObjectInstance>' ) + 17, SalStrLength( paramPayLoad ) )");
           
            // TRUE tells the caller a real object was read, as opposed to the null marker.
            method.AddLine("Return TRUE");

            return method;
        }

        private CSalFunction GetBase_InvokeMethod_Overload1Method()
        {
            CSalFunction method = new CSalFunction("__Base_InvokeMethod_Overload1", new CSalVariable("", SalDataType.Boolean));

            method.AddDescription("Invokes method by invoking it using GAIL library.");
            method.AddParameter(new CSalVariable("objectID", SalDataType.Number));
            method.AddParameter(new CSalVariable("methodName", SalDataType.String));
            method.AddParameter(new CSalVariable("payLoad", SalDataType.String));
            method.AddParameter(new CSalVariable("result", SalDataType.String, true));
            method.AddLocalVariable(new CSalVariable("resultSize", SalDataType.Number));

            // Two steps: the invoke call reports the result size, the result buffer is sized to
            // it, and only then is the payload copied in. The copy must not come before the
            // sizing.
            method.AddLine("If GAIL_InvokeMethod_Overload1( objectID, methodName, payLoad, resultSize )");
            method.AddLine("Call SalSetBufferLength( result, resultSize )", 1);
            method.AddLine("Call GAIL_GetResultPayload( result )", 1);
            method.AddLine("Else");
            method.AddLine("Call __Base_ReportError( methodName )", 1);

            return method;
        }

        private CSalFunction GetBase_InvokeMethod_Overload2Method()
        {
            CSalFunction method = new CSalFunction("__Base_InvokeMethod_Overload2", new CSalVariable("", SalDataType.Boolean));

            method.AddDescription("Invokes method by invoking it using GAIL library.");
            method.AddParameter(new CSalVariable("className", SalDataType.String));
            method.AddParameter(new CSalVariable("methodName", SalDataType.String));
            method.AddParameter(new CSalVariable("payLoad", SalDataType.String));
            method.AddParameter(new CSalVariable("result", SalDataType.String, true));
            method.AddLocalVariable(new CSalVariable("resultSize", SalDataType.Number));

            // Addresses the call by class name instead of an object ID; sizing and fetching the
            // result work as in overload 1.
            method.AddLine("If GAIL_InvokeMethod_Overload2( className, methodName, payLoad, resultSize )");
            method.AddLine("Call SalSetBufferLength( result, resultSize )", 1);
            method.AddLine("Call GAIL_GetResultPayload( result )", 1);
            method.AddLine("Else");
            method.AddLine("Call __Base_ReportError( methodName )", 1);

            return method;
        }

        private CSalFunction GetBase_SetPropertyMethod()
        {
            CSalFunction method = new CSalFunction("__Base_SetProperty", new CSalVariable("", SalDataType.Boolean));

            method.AddDescription("Set's property of object by using GAIL library.");
            method.AddParameter(new CSalVariable("objectID", SalDataType.Number));
            method.AddParameter(new CSalVariable("propertyName", SalDataType.String));
            method.AddParameter(new CSalVariable("newValue", SalDataType.String));

            // Reports only on failure; a successful set produces no further generated code.
            method.AddLine("If Not GAIL_SetProperty( objectID, propertyName, newValue )");
            method.AddLine("Call __Base_ReportError( propertyName )", 1);

            return method;
        }

        private CSalFunction GetBase_GetPropertyMethod()
        {
            CSalFunction method = new CSalFunction("__Base_GetProperty", new CSalVariable("", SalDataType.Boolean));

            method.AddDescription("Get's property of object by using GAIL library.");
            method.AddParameter(new CSalVariable("objectID", SalDataType.Number));
            method.AddParameter(new CSalVariable("propertyName", SalDataType.String));
            method.AddParameter(new CSalVariable("payLoad", SalDataType.String, true));
            method.AddLocalVariable(new CSalVariable("resultSize", SalDataType.Number));

            // Uses the same size-then-fetch order as the invoke functions, writing into the
            // caller's payLoad.
            method.AddLine("If GAIL_GetProperty( objectID, propertyName, resultSize )");
            method.AddLine("Call SalSetBufferLength( payLoad, resultSize )", 1);
            method.AddLine("Call GAIL_GetResultPayload( payLoad )", 1);
            method.AddLine("Else");
            method.AddLine("Call __Base_ReportError( propertyName )", 1);

            return method;
        }

        private CSalFunction GetBase_ReportErrorMethod()
        {
            // Built without a return variable, so the generated function has no return type.
            CSalFunction method = new CSalFunction("__Base_ReportError");

            method.AddDescription("Reports the last error");
            method.AddParameter(new CSalVariable("methodName", SalDataType.String));
            
            // The buffer is resized on each call before GAIL_GetLastError fills it.
            method.AddLine("Call SalSetBufferLength( m_LastError, PAYLOADBUFFERSIZE )");
            method.AddLine(@"Call GAIL_GetLastError( m_LastError ) ");

            // bGailDisableAutoReportErrors chooses between a modal message box titled 'Error
            // executing ' plus the context, and a message to hWndForm.
            method.AddLine(@"If Not bGailDisableAutoReportErrors");
            method.AddLine(@"Call SalMessageBox( m_LastError, 'Error executing ' || methodName, 0 )", 1);
            method.AddLine(@"Else");
            // The error text is passed as a string handle converted to a number in the message's
            // wParam, with lParam 0.
            method.AddLine(@"Call SalSendMsg( hWndForm, nGailErrorMsg, SalHStringToNumber(m_LastError) , 0 )", 1);

            return method;
        }

        private CSalFunction GetBase_ReleaseMethod()
        {
            CSalFunction method = new CSalFunction("__Base_Release", new CSalVariable("", SalDataType.Boolean));

            method.AddDescription("Release the underlying object");
            method.AddLocalVariable(new CSalVariable("bRet", SalDataType.Boolean));

            // bRet records the outcome so the reset below can run before returning.
            method.AddLine("If GAIL_ReleaseObject(m_ObjectID)");
            method.AddLine("Set bRet = TRUE", 1);
            method.AddLine(@"Else");
            method.AddLine(@"Call __Base_ReportError( m_ClassName || ' Release ' )", 1);
            method.AddLine("Set bRet = FALSE", 1);
            // At indent level 0 this runs on both paths, so the ID is cleared even when the
            // release fails.
            method.AddLine("Set m_ObjectID = 0");
            method.AddLine("Return bRet");

            return method;
        }


        #endregion
    }
}
