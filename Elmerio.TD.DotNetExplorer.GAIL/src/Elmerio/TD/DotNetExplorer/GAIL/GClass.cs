/*
 * Wraps one reflected .NET type so it can be turned into a generated class and described in XML
 * symbol data. The constructor records the names and picks a base-class symbol. GetSalClass then
 * fills the instance method list with constructors, methods and property accessors, and optionally
 * with public fields. It also collects literal constants and hands the method list to
 * GenerateProxy. GClassList.GenerateProxy adds static methods to GStaticMethodList afterwards, so
 * EmitSymbolInfo must run after both of them. Otherwise it sees no constructors, constants or
 * ProxyGenerated methods. CreateObject and ReuseObject pair a live instance with an object ID
 * through ClassInstanceMap.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Xml;
using System.Linq;
using SalCDK;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
    public class GClass : IGClass, ISymbolEmitter
    {
        /// <summary>
        /// Base-class symbol used by GetSalClass for AddDerivedFrom and by EmitSymbolInfo. The
        /// "Elmerio_TD_GAIL_CNETBase" value is set only for System.Object itself and suppresses the
        /// emitted type element.
        /// </summary>
        private string baseClass = null;

        public string Name { get; set; }
        public string FullName { get; set; }
        public IGAssembly Assembly { get; set; }
        public Type InternalObjectType { get; set; }

        public IGBaseMethodList GMethodListObject { get; set; }
        public IGBaseMethodList GStaticMethodList { get; set; }
        public GFieldList GFieldListObject { get; set; }
        /// <summary>
        /// Null until FindConstants runs inside GetSalClass, which is why EmitSymbolInfo tests for
        /// null before counting it.
        /// </summary>
        public IList<CSalConstant> ConstantList { get; set; }

        /// <summary>
        /// Only names, lists and the base-class choice are set here; members are not reflected
        /// until GetSalClass is called.
        /// </summary>
        public GClass(IGAssembly assembly, Type type)
        {
            this.Assembly = assembly;
            this.Name = type.Name;
            this.FullName = type.FullName;
            // Reflection full names of nested types contain '+' between the outer and inner type
            // names, so Name is replaced with what Utils.GetNestedName builds from both names.
            if (this.FullName.Contains("+"))
            {
                this.Name = Utils.GetNestedName(this.Name, this.FullName);
            }

            this.InternalObjectType = type;
            this.GMethodListObject = new GMethodList();
            // Only the instance list receives the class name; the static list is left without one.
            this.GMethodListObject.ClassName = this.FullName;
            this.GStaticMethodList = new GMethodList();
            this.GFieldListObject = new GFieldList();

            // System.Object is the root and gets the fixed root symbol. Any other type derives
            // from its base type's converted name when Common.IsSupportParameterType accepts that
            // base; otherwise it derives from Object's converted name.
            if (type == typeof(object))
            {
                this.baseClass = "Elmerio_TD_GAIL_CNETBase";
            }
            else
            {
                if (type.BaseType != null && Common.IsSupportParameterType(type.BaseType))
                {
                    this.baseClass = Utils.ConvertToTDString(type.BaseType.FullName);
                }
                else //default base class always derived from Object.FullName
                {
                    this.baseClass = Utils.ConvertToTDString(typeof(object).FullName); 
                }
            }
        }

        /// <summary>
        /// The instance comes from Activator, which picks the constructor whose parameters fit the
        /// runtime types of the converted arguments.
        /// </summary>
        public IClassInstanceMap CreateObject(int objectID, ObjectValueList parameters, Type[] paramTypes)
        {
            object instance = null;
            // A null parameter list selects the parameterless constructor; a type without one
            // makes Activator throw.
            if (parameters == null)
            {
                instance = Activator.CreateInstance(this.InternalObjectType);
            }
            else
            {
                // paramTypes and the parameter values must line up by position, because
                // ConvertToType reads the value at the same index as each type.
                instance = Activator.CreateInstance(this.InternalObjectType, TypeMap.ConvertToType(paramTypes, parameters.GetValues()));
            }
           
            return new ClassInstanceMap(objectID, this, instance);
        }

        /// <summary>
        /// Wraps an object that already exists under the given ID; no constructor runs.
        /// </summary>
        public IClassInstanceMap ReuseObject(int objectID, object loadedObject)
        {
            return new ClassInstanceMap(objectID, this, loadedObject);
        }

        public void ReleaseObject()
        {
        }

        /// <summary>
        /// Constructors and methods must be in GMethodListObject before GenerateProxy runs, and
        /// FindConstants must fill ConstantList before GClassList.GenerateProxy copies it into the
        /// proxy file.
        /// </summary>
        public CSalClass GetSalClass(bool allowArrayReturns)
        {
            CSalClass salClass = new CSalClass(Utils.ConvertToTDString(this.FullName));
            salClass.AddDerivedFrom(this.baseClass);

            // Constructors are stored in the same list as methods; EmitSymbolInfo later finds them
            // there by the ".ctor" name.
            foreach (ConstructorInfo ctorInfo in this.InternalObjectType.GetConstructors(Common.GetMethodBindings()))
            {
                this.GMethodListObject.Add(new GConstructor(this, ctorInfo));
            }

            foreach (MethodInfo info in this.InternalObjectType.GetMethods(Common.GetMethodBindings()))
            {
                // Methods named in Common.METHOD_SKIP_LIST and any name containing '$' are left
                // out.
                if (Array.IndexOf<string>(Common.METHOD_SKIP_LIST, info.Name) == -1 && !info.Name.Contains("$"))//$ is being used as a delimiter for returned tuple or array
                {
                    // Special-name methods such as property accessors go to GProperty. Indexer
                    // accessors get_Item and set_Item stay ordinary GMethod entries; EndsWith also
                    // matches such names when a prefix comes before them.
                    if (!info.IsSpecialName || info.Name.EndsWith("get_Item") || info.Name.EndsWith("set_Item"))
                    {
                        this.GMethodListObject.Add(new GMethod(this, info));
                    }
                    else
                    {
                        this.GMethodListObject.Add(new GProperty(this, info));
                    }
                }
            }

            // Fields are reflected only when array returns are allowed, so with false the fields
            // element is never emitted.
            if (allowArrayReturns)
            {
                // GetFields() with no flags returns every public field, static ones included.
                foreach (FieldInfo info in this.InternalObjectType.GetFields())
                {
                    if (!info.Name.Contains("$")) //$ is being used as a delimiter for returned tuple or array
                    {
                        this.GFieldListObject.Add(new GField(this, info));
                    }
                }
            }

            // FindConstants rebuilds ConstantList from scratch each time it runs.
            this.FindConstants();
            this.GMethodListObject.GenerateProxy(salClass,allowArrayReturns);

            return salClass;
        }

        /// <summary>
        /// Reads public static fields declared on this type only and keeps those with IsLiteral,
        /// which are compile-time const fields; static readonly fields are not literals and are
        /// skipped. Each constant is named from the converted class name, an underscore and the
        /// converted field name.
        /// </summary>
        private void FindConstants()
        {
            System.Reflection.FieldInfo[] fields = this.InternalObjectType.GetFields(BindingFlags.Public | BindingFlags.Static | BindingFlags.DeclaredOnly);
            this.ConstantList = new List<CSalConstant>();
            foreach (System.Reflection.FieldInfo field in fields)
            {
                if (field.IsLiteral)
                {
                    string sConstName = Utils.ConvertToTDString(this.FullName) + "_" + Utils.ConvertToTDString(field.Name);
                    // Literal fields are static, so null is passed as the instance.
                    object objValue = field.GetValue(null);
                    string sConstValue = objValue.ToString();

                    // Floating and decimal values use invariant culture so the separator is always
                    // '.', e.g. 1.5 gives "1.5" even where the current culture would write "1,5".
                    if (objValue is decimal)
                    {
                        sConstValue = ((decimal)objValue).ToString(CultureInfo.InvariantCulture);
                    }
                    else if(objValue is float)
                    {
                        sConstValue = ((float)objValue).ToString(CultureInfo.InvariantCulture);
                    }
                    else if (objValue is double)
                    {
                        sConstValue = ((double)objValue).ToString(CultureInfo.InvariantCulture);
                    }
                    else if (objValue is char)
                    {
                        // ToString on a char yields the character itself, so the two char limits
                        // are rewritten as numbers, e.g. char.MaxValue becomes "65535". Other char
                        // constants keep their character text.
                        if (field.Name == "MaxValue")
                        {
                            sConstValue = "65535";
                        }
                        else if (field.Name == "MinValue")
                        {
                            sConstValue = "0";
                        }
                    }

                    // Constants whose field type maps to SalDataType.Undefined are not added to
                    // the list.
                    SalDataType salDataType = TypeMap.ToSalType(field.FieldType);
                    if (salDataType != SalDataType.Undefined)
                    {
                        if (salDataType == SalDataType.Boolean)
                        {
                            // bool.ToString gives "True" or "False", which becomes "TRUE" or
                            // "FALSE".
                            sConstValue = sConstValue.ToUpper();
                        }
                        CSalConstant salConstant = new CSalConstant(sConstName, sConstValue, salDataType);
                        this.ConstantList.Add(salConstant);
                    }
                }
            }
        }

        /// <summary>
        /// Writes one class element containing optional type, constants, functions and fields
        /// children. The Environment.NewLine strings only add line breaks as text between child
        /// elements.
        /// </summary>
        public void EmitSymbolInfo(XmlWriter writer)
        {
            writer.WriteStartElement("class");

            writer.WriteAttributeString("name", this.Name);
            writer.WriteAttributeString("symbol", Utils.ConvertToTDString(this.FullName));
            writer.WriteAttributeString("namespace", this.InternalObjectType.Namespace);
            writer.WriteAttributeString("loadassymbol", "true");
            writer.WriteAttributeString("implemented", "true");

            //If the type is a value type, mark it as value type
            if (this.InternalObjectType.IsValueType)
            {
                writer.WriteAttributeString("valuetype", "true");
            }

            //autoCreatable is true by default. However, if we don't find a default constructor, we will set it to false
            bool isDefaultCtorFind = false;
            // A constructor shows up here only after GetSalClass has filled the list, so before
            // that call autoCreatable is always written as false.
            foreach(var methodInfo in this.GMethodListObject)
            {
                if((methodInfo.Name == ConstructorInfo.ConstructorName) && (methodInfo.InternalMethodBase.GetParameters().Length == 0))
                {
                    isDefaultCtorFind = true;
                    break;
                }
            }
            if (!isDefaultCtorFind)
            {
                writer.WriteAttributeString("autoCreatable", "false");
            }

            // Every type except System.Object gets a type element naming its base-class symbol.
            if (this.baseClass != "Elmerio_TD_GAIL_CNETBase")
            {
                writer.WriteString(Environment.NewLine);

                writer.WriteStartElement("type");
                    writer.WriteAttributeString("enum", "ObjectNative");
                    writer.WriteValue(this.baseClass);
                writer.WriteEndElement();
            }
            
            // CONSTANTS
            if (this.ConstantList != null && this.ConstantList.Count > 0)
            {
                writer.WriteString(Environment.NewLine);
                writer.WriteStartElement("constants");
                foreach (CSalConstant constant in this.ConstantList)
                {
                    writer.WriteString(Environment.NewLine);
                    writer.WriteStartElement("constant");
                    writer.WriteAttributeString("name", constant.Name);
                    writer.WriteAttributeString("value", constant.Value);
                    writer.WriteAttributeString("loadasglobal", "true");
                    writer.WriteEndElement();
                }
                writer.WriteString(Environment.NewLine);
                writer.WriteEndElement();
            }

            //Instance members
            writer.WriteString(Environment.NewLine);
            // A single functions element holds both instance and static members, and only those
            // whose proxy was generated are written.
            writer.WriteStartElement("functions");
            foreach (IGBaseMethod method in this.GMethodListObject)
            {
                if (method.ProxyGenerated)
                {
                    writer.WriteString(Environment.NewLine);
                    method.EmitSymbolInfo(writer);
                }
            }

            //Static members
            foreach (IGBaseMethod method in this.GStaticMethodList)
            {
                // Static methods get ProxyGenerated from GClassList.GenerateProxy, which sets it
                // when a function was produced for them.
                if (method.ProxyGenerated)
                {
                    writer.WriteString(Environment.NewLine);
                    method.EmitSymbolInfo(writer);
                }
            }

            writer.WriteString(Environment.NewLine);
            writer.WriteEndElement();

            // The fields list is filled only when GetSalClass ran with allowArrayReturns true.
            if (this.GFieldListObject.Count > 0)
            {
                writer.WriteString(Environment.NewLine);
                writer.WriteStartElement("fields");
                foreach (GField field in this.GFieldListObject)
                {
                    writer.WriteString(Environment.NewLine);
                    field.EmitSymbolInfo(writer);
                }
                writer.WriteString(Environment.NewLine);
                writer.WriteEndElement();
            }


            writer.WriteString(Environment.NewLine);
            writer.WriteEndElement();
        }

        public override string ToString()
        {
            return this.FullName;
        }
    }
}
