/*
 * Base for generators that turn one reflected .NET method or constructor into a SAL proxy function
 * and into an entry of TD's symbol metadata. A subclass builds the function in GetSalFunction and
 * AddLogic, using the helpers here. AddCommonLocalVariables declares payLoad, SerializeTypes
 * appends SAL lines that write each argument into payLoad, and DeserializeTypes appends lines that
 * read the result back from it. EmitSymbolInfo separately writes a function element describing the
 * signature to an XmlWriter. For static methods the generated helper calls go through the
 * __netBase. prefix, and the window-context parameter is left out of both the metadata and the
 * payload.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Xml;
using System.Xml.Serialization;
using SalCDK;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
    public abstract class GBaseMethod : IGBaseMethod, ISymbolEmitter
    {
        /// <summary>
        /// Local SAL variable that receives the deserialized result. DeserializeComplexType also
        /// targets it when a parameter has no name, which is how a return parameter shows up.
        /// </summary>
        protected const string SAL_RETURN_PARAMETER_NAME = "_returnObject";
        /// <summary>
        /// AddCommonLocalVariables declares the variable under this constant, but the serialize and
        /// deserialize helpers write the literal 'payLoad' into their SAL lines. Renaming this
        /// constant alone would split the declaration from its uses.
        /// </summary>
        protected const string SAL_PAYLOAD_VARIABLE_NAME = "payLoad";

        #region Abstract Members

        /// <summary>
        /// GenerateProxy passes its allowArrayReturns flag here, and it skips the method with a log
        /// line when this returns null.
        /// </summary>
        public abstract CSalFunction GetSalFunction(bool forWebService);
        public abstract void AddLogic(CSalFunction function);

        #endregion
        #region Properties

        /// <summary>
        /// The owning class: its FullName qualifies static method names in overload checks and
        /// appears in skip log lines, and its Assembly decides whether appDir is declared.
        /// </summary>
        public IGClass GClassObject
        {
            get;
            set;
        }

        /// <summary>
        /// The reflected method or constructor that drives all the code and metadata generated
        /// here.
        /// </summary>
        public MethodBase InternalMethodBase
        {
            get;
            set;
        }

        /// <summary>
        /// Reflected name, set by the constructor; it becomes the name attribute in the symbol
        /// metadata and is the key for overload detection in GBaseMethodList.
        /// </summary>
        public string Name
        {
            get;
            set;
        }
        /// <summary>
        /// TD-side name, written as the symbol attribute. The constructor leaves it null, and
        /// GBaseMethodList compares it case-sensitively to keep proxy function names unique.
        /// </summary>
        public string TDName
        {
            get;
            set;
        }

        /// <summary>
        /// Set to true by GBaseMethodList.GenerateProxy once the function has been added to the SAL
        /// class.
        /// </summary>
        public bool ProxyGenerated
        {
            get;
            set;
        }

        #endregion

        /// <summary>
        /// Returns the declared parameter types in order, keeping by-ref types as they are; a null
        /// method gives an empty array.
        /// </summary>
        public static Type[] GetParameterTypes(MethodInfo method)
        {
            List<Type> types = new List<Type>();
            if (method != null)
            {
                foreach (ParameterInfo param in method.GetParameters())
                {
                    types.Add(param.ParameterType);
                }

            }
            return types.ToArray();
        }

        #region Constructor

        /// <summary>
        /// method must not be null, since its Name is read at once.
        /// </summary>
        public GBaseMethod(IGClass gClass, MethodBase method)
        {
            this.GClassObject = gClass;
            this.InternalMethodBase = method;
            this.Name = method.Name;
        }

        #endregion

        #region Utility Methods

        /// <summary>
        /// Static methods have no proxy instance, so helper calls are routed through __netBase. A
        /// static method emits Call __netBase.__Base_Serialize_String( ... ), where an instance
        /// method emits Call __Base_Serialize_String( ... ).
        /// </summary>
        protected string ObjPrefix
        {
            get
            {
                // If this is Static method/property then prefix CNET_Base  to hack to call instance function
                if ((InternalMethodBase.IsStatic))
                {
                    return "__netBase.";
                }

                return string.Empty;
            }
        }
        /// <summary>
        /// Declares payLoad for every method, and appDir only for a static method whose class comes
        /// from a CustomAssembly.
        /// </summary>
        public void AddCommonLocalVariables(CSalFunction function)
        {
            function.AddLocalVariable(new CSalVariable(SAL_PAYLOAD_VARIABLE_NAME, SalDataType.String));
            //For static methods of custom assemblies,  we need  appDir variable to load the assemblies depend on Salser

            if ((InternalMethodBase.IsStatic) && (GClassObject.Assembly is CustomAssembly))
            { 
                function.AddLocalVariable(new CSalVariable("appDir", SalDataType.String));
            }
        }

        /// <summary>
        /// A parameter passes only if its type is supported, is not exactly EventArgs, EventHandler
        /// or Type, lies outside System.Reflection, and does not derive directly from
        /// MulticastDelegate or Attribute, which rules out delegates. An ordinary parameter must
        /// also have a name and a type that Utils.IsFilteredType returns false for. A return
        /// parameter skips those two checks, since reflection gives it no name.
        /// </summary>
        protected bool IsValidParameter(System.Reflection.ParameterInfo param, bool returnParam)
        {
            bool rc = false;
            if (Common.IsSupportParameterType(param.ParameterType))
            {
                if (param.ParameterType != typeof(System.EventArgs) &&
                    param.ParameterType != typeof(System.EventHandler) &&
                    param.ParameterType != typeof(System.Type) &&
                    param.ParameterType.Namespace != "System.Reflection" &&
                    (param.ParameterType.BaseType == null || (param.ParameterType.BaseType != typeof(System.MulticastDelegate) && param.ParameterType.BaseType != typeof(System.Attribute))))
                {
                    if (!returnParam)
                    {
                        if ((!string.IsNullOrEmpty(param.Name) && !Utils.IsFilteredType(param.ParameterType)))
                        {
                            rc = true;
                        }
                    }
                    else
                    {
                        rc = true;
                    }
                }
            }
            return rc;
        }

        /// <summary>
        /// Builds the SAL variable for a parameter, or returns null for void. The SAL type comes
        /// from the type as passed, before any by-ref is stripped, and enums are forced to Number.
        /// The type name and array flag come from the element type, so ref int[] gives the
        /// converted name of System.Int32[] with the array flag set. For Binary, byte[] and sbyte[]
        /// use the constructor without an array flag.
        /// </summary>
        protected virtual CSalVariable ConvertParameterToSalVariable(string name, Type netType, bool isByRef)
        {
            SalDataType type = TypeMap.ToSalType(netType);
            CSalVariable variable = null;
            if (netType != typeof(void))
            {
                if (netType.IsEnum)
                {
                    type = SalDataType.Number;
                }
                if (netType.IsByRef)
                {
                    netType = netType.GetElementType();
                }

                if (type == SalDataType.Binary)
                {
                    // for byte[] and  sbyte[] we need to send the byte data type.
                    if (netType.FullName == "System.Byte[]" || netType.FullName == "System.SByte[]")
                    {
                        variable = new CSalVariable(Utils.ConvertToTDString(name), type, isByRef, Utils.ConvertToTDString(netType.FullName));    
                    }
                    else
                    {
                        variable = new CSalVariable(Utils.ConvertToTDString(name), type, isByRef, Utils.ConvertToTDString(netType.FullName), netType.IsArray);
                    }
                    
                }
                else
                {
                    variable = new CSalVariable(Utils.ConvertToTDString(name), type, isByRef, Utils.ConvertToTDString(netType.FullName), netType.IsArray);
                }

            }
            return variable;
        }

        /// <summary>
        /// Declares _returnObject with the return type's SAL type, with enums as Number; nothing is
        /// declared for void. A Binary result gets a bare variable with no type name or array flag,
        /// unlike other types.
        /// </summary>
        protected virtual void AddReturnTypeAsLocalVariable(CSalFunction function, ParameterInfo returnParameter)
        {
            Type dType = returnParameter.ParameterType;
            SalDataType sType = TypeMap.ToSalType(returnParameter.ParameterType);
            if (dType.IsEnum)
            {
                sType = SalDataType.Number;
            }
            if (dType != typeof(void))
            {
                if (sType == SalDataType.Binary)
                {
                    function.AddLocalVariable(new CSalVariable(SAL_RETURN_PARAMETER_NAME, sType));
                }
                else
                {
                    function.AddLocalVariable(new CSalVariable(SAL_RETURN_PARAMETER_NAME, sType, false, Utils.ConvertToTDString(dType.FullName), dType.IsArray));
                }
            }
        }

        /// <summary>
        /// Returns true if passed param is sal-windows framework context.
        /// </summary>
        /// <returns>true if passed param is sal-windows framework context; else false</returns>
        protected bool IsWinCtxParam(ParameterInfo paramInfo)
        {
            // Both the full type name and the parameter name must match; a parameter of that type
            // under another name does not count.
            return paramInfo.ParameterType.FullName == "Elmerio.TD.Runtime.Windows.ISalWindow" && paramInfo.Name == "SAL$WinCtx";
        }
        #endregion
        #region Generate TD's Symbol.dat Metadata

        /// <summary>
        /// Writes a function element with these attributes: name, symbol and implemented;
        /// loadasglobal, true for static members; constructor, for constructors; and add_win_ctx,
        /// when a window-context parameter exists. Then it writes the return type element and the
        /// parameters element. Every attribute comes before the first WriteString, because
        /// XmlWriter rejects attributes once element content has been written.
        /// </summary>
        public void EmitSymbolInfo(XmlWriter writer)
        {
            writer.WriteStartElement("function");
            writer.WriteAttributeString("name", this.Name);
            writer.WriteAttributeString("symbol", this.TDName);
            writer.WriteAttributeString("implemented", "true");
            if (this.InternalMethodBase.IsStatic)
            { writer.WriteAttributeString("loadasglobal", "true"); }
            else
            { writer.WriteAttributeString("loadasglobal", "false"); }
            if (this.InternalMethodBase.IsConstructor)
            { writer.WriteAttributeString("constructor", "true"); }
            // One window-context parameter is enough to set the flag, so the scan stops at the
            // first.
            foreach (ParameterInfo param in InternalMethodBase.GetParameters())
            {
                if (IsWinCtxParam(param))
                {
                    writer.WriteAttributeString("add_win_ctx", "true");
                    break;
                }
            }
            // Text content starts here, so the element can take no more attributes after this
            // line.
            writer.WriteString(Environment.NewLine);                        
            {
                // A constructor is a ConstructorInfo, not a MethodInfo, so its returnType is null
                // and EmitTypeElement writes NoneVoid.
                MethodInfo mInfo = InternalMethodBase as MethodInfo;
                Type returnType = mInfo == null ? null : mInfo.ReturnParameter.ParameterType;

                EmitTypeElement(writer, returnType);

                writer.WriteString(Environment.NewLine);
                EmitParameters(writer);
                writer.WriteString(Environment.NewLine);
                writer.WriteEndElement(); /* function */
            }
        }

        /// <summary>
        /// Writes one parameter element per parameter, each with a direction attribute and a type
        /// element. It leaves out the window-context parameter, as SerializeTypes does.
        /// </summary>
        private void EmitParameters(XmlWriter writer)
        {
            writer.WriteStartElement("parameters");
            writer.WriteString(Environment.NewLine);

            foreach (ParameterInfo param in InternalMethodBase.GetParameters())
            {
                if (IsWinCtxParam(param))
                {
                    // We dont require to emit ISalWindow parameter since Sal-W will inject the parameter.
                    continue;
                }
                writer.WriteStartElement("parameter");

                string direction = "In";
                // IsOut is checked first because an out parameter's type is also by-ref; only a
                // by-ref parameter that is not out becomes InOut.
                if (param.IsOut)
                {
                    direction = "Out";
                }
                else if (param.ParameterType.IsByRef)
                {
                    direction = "InOut";
                }
                writer.WriteAttributeString("direction", direction);
                writer.WriteString(Environment.NewLine);

                EmitTypeElement(writer, param.ParameterType);

                writer.WriteString(Environment.NewLine);
                writer.WriteEndElement();/* parameter */
                writer.WriteString(Environment.NewLine);
            }
            writer.WriteEndElement(); /* parameters */
        }

        /// <summary>
        /// Maps a .NET type to a type enum name. A by-ref wrapper and then one array level are
        /// stripped first, so ref string[] gives StringNative with array true. Exact types are
        /// checked before TypeMap's date and number tests, so int stays Integer and DateTime stays
        /// DateNative. Anything unmatched becomes ObjectNative, and null or void gives NoneVoid.
        /// </summary>
        internal static void EmitTypeElement(XmlWriter writer, Type dType)
        {
            string enumeration = null;
            bool isArray = false;
            if (dType != null)
            {

                if (dType.IsByRef)
                {
                    dType = dType.GetElementType();
                }
                if (dType.IsArray)
                {
                    isArray = true;
                    dType = dType.GetElementType();
                }

            }
            if (dType == null || dType == typeof(void))
            {
                enumeration = "NoneVoid";
            }
            else if (dType == typeof(bool))
            {
                enumeration = "Boolean";
            }
            else if (dType == typeof(string))
            {
                if (isArray)
                {
                    enumeration = "StringNative";
                }
                else
                {
                    enumeration = "String";
                }
            }
            else if (dType == typeof(int))
            {
                enumeration = "Integer";
            }
            else if (dType == typeof(uint))
            {
                enumeration = "UnsignedInteger";
            }
            else if (dType == typeof(long))
            {
                enumeration = "LongNative";
            }
            else if (dType == typeof(short))
            {
                enumeration = "Short";
            }
            else if (dType == typeof(double))
            {
                enumeration = "Double";
            }
            else if (dType == typeof(float))
            {
                enumeration = "Float";
            }
            else if (dType == typeof(decimal))
            {
                enumeration = "DecimalNative";
            }
            else if (dType == typeof(DateTime))
            {
                enumeration = "DateNative";
            }
            else if (TypeMap.IsSalDate(dType))
            {
                enumeration = "Date";
            }
            else if (TypeMap.IsSalNumber(dType))
            {
                enumeration = "Decimal";
            }
            else if (dType.IsEnum)
            {
                enumeration = "Enumeration";
            }
            else if (dType == typeof(Byte))
            {
                if (isArray)
                {
                    enumeration = "Binary";
                }
                else
                {
                    enumeration = "Byte";
                }
            }
            else if (dType == typeof(IntPtr))
            {
                enumeration = "IntPtr";
            }
            else //Class Id
            {
                enumeration = "ObjectNative";
            }

            writer.WriteStartElement("type");
            writer.WriteAttributeString("enum", enumeration);

            // byte[] is written as Binary without the array flag, since Binary already stands for
            // the byte array; every other array gets array true.
            if ((isArray) && (enumeration != "Binary"))
            {
                writer.WriteAttributeString("array", "true");
            }
            // Only class and enum types carry a name, written as text content after
            // ConvertToTDString. For an array it is the element type's name.
            if ((enumeration == "ObjectNative") || (enumeration == "Enumeration"))
            {
                writer.WriteValue(Utils.ConvertToTDString(dType.FullName));
            }
            writer.WriteEndElement();/* type */


        }
        #endregion

        #region SerializeNativeParameters
        /// <summary>
        /// Emits serialization lines for each parameter in order, skipping the window-context one.
        /// ClassId types go to SerializeComplexType and all others to SerializeSimpleType. rc is
        /// overwritten on each pass, so the result is that of the last parameter handled, and false
        /// when there are none.
        /// </summary>
        protected virtual bool SerializeTypes(CSalFunction function, ParameterInfo[] parameters)
        {
            bool rc = false;
            foreach (ParameterInfo param in parameters)
            {
                if (IsWinCtxParam(param))
                {
                    // We don't require to serialize ISalWindow parameter since Sal-W will inject the parameter.
                    continue;
                }

                // The type is passed as declared, so it is still by-ref for ref and out
                // parameters.
                SalDataType salType = TypeMap.ToSalType(param.ParameterType);
                if (salType == SalDataType.ClassId)
                {
                    rc = SerializeComplexType(function, param, salType);
                }
                else
                {
                    rc = SerializeSimpleType(function, param, salType);
                }
            }
            return rc;
        }
        
        /// <summary>
        /// Writes a scalar, enum or binary value into payLoad with one __Base_Serialize_ call
        /// chosen by salType, passing TRUE or FALSE for by-ref. An array of any other type is
        /// written as an Array element whose values are serialized one by one. That branch, and any
        /// salType outside the switch, returns false.
        /// </summary>
        protected virtual bool SerializeSimpleType(CSalFunction function, ParameterInfo parameter, SalDataType salType)
        {
            bool rc = false;
            string p_name = Common.SalParameterName(parameter.Name);
            Type parameterType = parameter.ParameterType;
            if (parameterType.IsByRef)
            {
                parameterType = parameterType.GetElementType();
            }
            if (!parameterType.IsArray || salType == SalDataType.Binary)
            {
                // s is the type name given to the enum, number and binary helpers: the full name
                // for an enum, otherwise the short name. A by-ref type is not IsEnum itself, so
                // ref MyEnum takes the short-name path and the Number call. Its trailing '&' is
                // cut, so Int32& becomes Int32.
                string s = "";
                string isRef = (parameter.ParameterType.IsByRef) ? "TRUE" : "FALSE";

                // extract type info
                if (parameter.ParameterType.IsEnum)
                {
                    s = parameter.ParameterType.FullName;
                }
                else
                {
                    s = parameter.ParameterType.Name;
                }
                if (parameter.ParameterType.IsByRef)
                {
                    int idx = s.IndexOf('&');
                    // The idx > 0 test skips the cut when no '&' is found, because IndexOf then
                    // gives -1.
                    if (idx > 0)
                    {
                        s = s.Substring(0, idx);
                    }
                }

                switch (salType)
                {
                    case SalDataType.Boolean:
                        function.AddLine("Call " + ObjPrefix + "__Base_Serialize_Boolean( " + p_name + " , payLoad, " + isRef + " )");
                        rc = true;
                        break;
                    case SalDataType.DateTime:
                        function.AddLine("Call " + ObjPrefix + "__Base_Serialize_DateTime( " + p_name + " , payLoad, " + isRef + " )");
                        rc = true;
                        break;
                    case SalDataType.Number:
                        if (parameter.ParameterType.IsEnum)
                        {
                            function.AddLine("Call " + ObjPrefix + "__Base_Serialize_Enum( " + p_name + " , '" + s + "', payLoad )");
                        }
                        else
                        {
                            function.AddLine("Call " + ObjPrefix + "__Base_Serialize_Number( " + p_name + " , payLoad, '" + s + "', " + isRef + " )");
                        }
                        rc = true;
                        break;
                    case SalDataType.String:
                        function.AddLine("Call " + ObjPrefix + "__Base_Serialize_String( " + p_name + " , payLoad, " + isRef + " )");
                        rc = true;
                        break;
                    case SalDataType.Binary:
                        function.AddLine("Call " + ObjPrefix + "__Base_Serialize_Binary( " + p_name + " , payLoad, '" + s + "', " + isRef + " )");
                        rc = true;
                        break;
                }
            }
            else
            {
                // For arrays just send the array type info and its content
                function.AddLocalVariable(new CSalVariable("_arrayLength", SalDataType.Number));
                // _arrayLength and _counter are the same local names that the other array loops in
                // this class use.
                function.AddLocalVariable(new CSalVariable("_counter", SalDataType.Number));
                // For ref int[] this appends
                // <ArrayBYREFSTRING><ArrayType>System.Int32</ArrayType><ArrayValues>. The closing
                // tags added after the loop are the same for both forms.
                function.AddLine("Set payLoad = payLoad || '<Array" + (parameter.ParameterType.IsByRef ? "BYREFSTRING" : "") + "><ArrayType>" + parameterType.GetElementType().FullName + "</ArrayType><ArrayValues>'");
                function.AddLine("Call SalArrayGetUpperBound( " + p_name + ", 1, _arrayLength )");
                function.AddLine("Set _counter = 0");
                function.AddLine("While _counter <= _arrayLength");
                // Each element is serialized as a non-by-ref value, and number elements get an
                // empty type name. Binary never reaches this loop, because the branch above takes
                // it.
                switch (salType)
                {
                    case SalDataType.Boolean:
                        function.AddLine("Call " + ObjPrefix + "__Base_Serialize_Boolean( " + p_name + "[_counter] , payLoad, FALSE )", 1);
                        break;
                    case SalDataType.DateTime:
                        function.AddLine("Call " + ObjPrefix + "__Base_Serialize_DateTime( " + p_name + "[_counter] , payLoad, FALSE )", 1);
                        break;
                    case SalDataType.Number:
                        function.AddLine("Call " + ObjPrefix + "__Base_Serialize_Number( " + p_name + "[_counter] , payLoad, '', FALSE )", 1);
                        break;
                    case SalDataType.String:
                        function.AddLine("Call " + ObjPrefix + "__Base_Serialize_String( " + p_name + "[_counter] , payLoad, FALSE )", 1);
                        break;
                }
                // Counts from 0 up to and including the upper bound index.
                function.AddLine("Set _counter = _counter + 1", 1);
                function.AddLine("Set payLoad = payLoad || '</ArrayValues></Array>'");
            }

            return rc;
        }

        /// <summary>
        /// Writes an object argument into payLoad. For a single object, a null object or one whose
        /// m_ObjectID is 0 becomes an ObjectNull element carrying the type and assembly full names.
        /// Otherwise the object's own serializer runs, using the ByRef variant for ref and out
        /// parameters. For an array, each element is serialized in turn with no wrapper and no null
        /// check. The method always returns true.
        /// </summary>
        protected virtual bool SerializeComplexType(CSalFunction function, ParameterInfo parameter, SalDataType salType)
        {
            bool rc = false;
            bool add_byRef = false;
            string p_name = (parameter.Name);
            string p_FullName = parameter.ParameterType.FullName;
            string str = "";
            // Same renaming as Common.SalParameterName, except that a null name is left as it is
            // instead of reaching IsReserveWord.
            if ((p_name != null) && (Common.IsReserveWord(p_name)))
            {
                // Prefix _ to parameter name.
                p_name = "_" + p_name;
            }

            Type parameterType = parameter.ParameterType;
            if (parameterType.IsByRef)
            {
                add_byRef = true;
                // A by-ref FullName ends in '&', so NS.Foo& becomes NS.Foo; parameterType then
                // becomes the element type.
                p_FullName = p_FullName.Substring(0, p_FullName.IndexOf('&'));
                parameterType = parameterType.GetElementType();
            }
            if (!parameterType.IsArray)
            {
                // The null test covers both an unset object reference and a proxy whose m_ObjectID
                // is 0.
                str = "If " + p_name + " = OBJ_Null or " + p_name + ".m_ObjectID = 0";
                function.AddLine(str);
                str = "Set payLoad = payLoad || '<ObjectNull Type=\"" + p_FullName + "\" Assembly=\"" + parameterType.Assembly.FullName + "\"";
                if (add_byRef)
                {
                    // BYREFSTRING follows the Assembly attribute's closing quote directly, giving
                    // Assembly="..."BYREFSTRING/> for by-ref parameters.
                    str += "BYREFSTRING/>'";
                }
                else
                {
                    str += "/>'";
                }
                function.AddLine(str, 1);
                function.AddLine("Else");

                if (add_byRef)
                {
                    function.AddLine("Call " + p_name + ".__Base_Serialize_ByRefObject( payLoad )", 1);
                }
                else
                {
                    function.AddLine("Call " + p_name + ".__Base_Serialize_Object( payLoad )", 1);

                }
            }
            else
            {
                // For arrays just send the array memeber objects
                function.AddLocalVariable(new CSalVariable("_arrayLength", SalDataType.Number));
                function.AddLocalVariable(new CSalVariable("_counter", SalDataType.Number));
                // For object arrays no Array element or type name is written; only each element's
                // own serialized form is appended.
                function.AddLine("Call SalArrayGetUpperBound( " + p_name + ", 1, _arrayLength )");
                function.AddLine("Set _counter = 0");
                function.AddLine("While _counter <= _arrayLength");
                // The counter is raised after the element is used, so indices run from 0 to
                // the upper bound, as in the other loops.
                function.AddLine("Call " + p_name + "[_counter].__Base_Serialize_Object( payLoad )", 1);
                function.AddLine("Set _counter = _counter + 1", 1);
            }
            rc = true;
            return rc;
        }
        #endregion
        #region DeserializeNativeData

        /// <summary>
        /// Declares _returnObject for non-array results and for byte[], then emits lines that read
        /// the result from payLoad. ClassId types and arrays other than byte[] go to
        /// DeserializeComplexType; the rest go to DeserializeSimpleType at level 0. returnParameter
        /// must not be null, since its type is read after the null check. The Name of the byte[]
        /// type is Byte[], which is what the comparisons test.
        /// </summary>
        protected virtual bool DeserializeTypes(CSalFunction function, ParameterInfo returnParameter)
        {
            bool rc = false;
            if (returnParameter != null)
            {
                if (!returnParameter.ParameterType.IsArray || (returnParameter.ParameterType.IsArray && returnParameter.ParameterType.Name == "Byte[]"))
                {
                    AddReturnTypeAsLocalVariable(function, returnParameter);    
                }
                
            }
            SalDataType salType = TypeMap.ToSalType(returnParameter.ParameterType);
            if (salType == SalDataType.ClassId || (returnParameter.ParameterType.IsArray && returnParameter.ParameterType.Name != "Byte[]"))
            {
                rc = DeserializeComplexType(function, returnParameter, salType);
            }
            else
            {
                rc = DeserializeSimpleType(function, salType, SAL_RETURN_PARAMETER_NAME, 0);
            }
            return rc;
        }

        /// <summary>
        /// Emits one __Base_Deserialize_ call that reads the next value from payLoad into varName
        /// at the given level, and returns true. A salType outside these five adds nothing and
        /// returns false.
        /// </summary>
        protected virtual bool DeserializeSimpleType(CSalFunction function, SalDataType salType, string varName, int level)
        {
            bool rc = false;
            switch (salType)
            {
                case SalDataType.Boolean:
                    function.AddLine("Call " + ObjPrefix + "__Base_Deserialize_Boolean( payLoad," + varName + " )", level);
                    rc = true;
                    break;
                case SalDataType.DateTime:
                    function.AddLine("Call " + ObjPrefix + "__Base_Deserialize_DateTime( payLoad, " + varName + " )", level);
                    rc = true;
                    break;
                case SalDataType.Number:
                    function.AddLine("Call " + ObjPrefix + "__Base_Deserialize_Number( payLoad, " + varName + " )", level);
                    rc = true;
                    break;
                case SalDataType.String:
                    function.AddLine("Call " + ObjPrefix + "__Base_Deserialize_String( payLoad, " + varName + " )", level);
                    rc = true;
                    break;
                case SalDataType.Binary:
                    function.AddLine("Call " + ObjPrefix + "__Base_Deserialize_Binary( payLoad, " + varName + " )", level);
                    rc = true;
                    break;
            }
            return rc;
        }

        /// <summary>
        /// An unnamed parameter, which is how a return parameter appears, targets _returnObject; a
        /// named one gets reserved-word renaming. The method always returns true.
        /// </summary>
        protected virtual bool DeserializeComplexType(CSalFunction function, ParameterInfo parameter, SalDataType salType)
        {
            bool rc = true;
            string p_name = string.IsNullOrEmpty(parameter.Name) ? SAL_RETURN_PARAMETER_NAME : Common.SalParameterName(parameter.Name);
            Type parameterType = parameter.ParameterType;
            if (parameterType.IsByRef)
            {
                parameterType = parameterType.GetElementType();
            }
            if (!parameterType.IsArray)
            {
                if (string.IsNullOrEmpty(parameter.Name))
                {
                    // The return form checks the object's deserializer and makes the proxy
                    // function return OBJ_Null when it fails; a named parameter calls it
                    // unchecked.
                    function.AddLine("If Not " + SAL_RETURN_PARAMETER_NAME + ".__Base_Deserialize_Object( payLoad )");
                    function.AddLine("Return OBJ_Null", 1);
                }
                else
                {
                    function.AddLine("Call " + p_name + ".__Base_Deserialize_Object( payLoad )");
                }
            }
            else
            {
                // For arrays just deserialize the array memeber objects
                function.AddLocalVariable(new CSalVariable("_arrayLength", SalDataType.Number));
                function.AddLocalVariable(new CSalVariable("_counter", SalDataType.Number));

                // Parses a header like <ARRAY length="3"> from the front of payLoad. The first
                // line drops the 15 characters of <ARRAY length=", leaving 3">.... The second
                // reads the text up to the quote, 3, into _arrayLength. The third drops everything
                // through the '>'.
                function.AddLine("Set payLoad = SalStrMidX( payLoad, SalStrLength( '<ARRAY length=\"' ), SalStrLength( payLoad ) )");
                function.AddLine("Set _arrayLength = SalStrToNumber( SalStrMidX( payLoad, 0 ,  SalStrScan( payLoad, '\"' ) ) )");
                function.AddLine("Set payLoad = SalStrMidX( payLoad,  SalStrScan( payLoad, '>' ) + 1 , SalStrLength( payLoad ) )");

                function.AddLine("Set _counter = 0");
                // Here _arrayLength is an element count read from the header, so the loop uses <
                // rather than the <= of the serialize loops.
                function.AddLine("While _counter < _arrayLength");
                // Object elements deserialize into the array slots themselves. Simple elements are
                // read into _currArrVal, declared with salType, and then copied into the slot.
                if (salType == SalDataType.ClassId)
                {
                    function.AddLine("Call " + p_name + "[_counter].__Base_Deserialize_Object( payLoad )", 1);
                }
                else
                {
                    function.AddLocalVariable(new CSalVariable("_currArrVal", salType));
                    this.DeserializeSimpleType(function, salType, "_currArrVal", 1);
                    function.AddLine("Set " + p_name + "[_counter] = _currArrVal", 1);
                }
                function.AddLine("Set _counter = _counter + 1", 1);
            }
            return rc;
        }
        #endregion

        public override string ToString()
        {
            // Returns the reflected Name, not TDName.
            return this.Name;
        }
    }
}
