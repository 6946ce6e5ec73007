/*
 * Turns one class element of a symbol import document into a class symbol that holds its
 * functions, fields, properties and constants in document order. The owner sets Name, Namespace
 * and Assembly, then calls LoadFromXML. Next it calls LoadSymbols to add the class and its
 * loadasglobal members to the table, and LoadClassLinks only after every class is in the table, so
 * the base class name can resolve. Member lookups through FindItem, DerivesFrom and
 * FindAllInheritedItems then search the members in order and follow the base chain held in
 * mBaseClass.
 */
using System;
using System.Collections.Generic;
using System.Xml;

namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// A class of a referenced assembly, read from a symbol import document (the runtime's
    /// sal_fcn_lookup, an .axl or another program's symbols). Its functions, fields and constants
    /// marked loadasglobal become global symbols, which is how the runtime's Sal*/Sql*/Vis*
    /// functions become callable; the others are found through the class.
    /// </summary>
    public class ExternalClass : ISymbol, IClass, ICloneable
    {
        /// <summary>
        /// Filled in document order by LoadMembers. FindItem returns the first name match, so an
        /// earlier entry hides a later one with the same symbol name.
        /// </summary>
        private List<ExternalFunction> mFunctions = new List<ExternalFunction>();
        private List<ExternalField> mFields = new List<ExternalField>();
        private List<ExternalConstant> mConstants = new List<ExternalConstant>();
        /// <summary>
        /// Stays ObjectNative unless a type element carries an enum attribute.
        /// </summary>
        private Datatype mType = Datatype.ObjectNative;
        /// <summary>
        /// An empty string means no base class, and LoadClassLinks then skips the lookup.
        /// </summary>
        private string mBaseClassName = "";
        private ISymbol mBaseClass;
        private ISymbol mSideLink;
        private bool mIsValueType;
        /// <summary>
        /// These defaults hold only until LoadFromXML reads the class attributes.
        /// </summary>
        private bool mCanAutoCreate = true;
        private bool mImplemented = true;

        public string Assembly { get; set; }
        public string Name { get; set; }
        public string Namespace { get; set; }
        public string SymbolName { get; set; }

        public bool CanAutoCreate
        {
            get { return mCanAutoCreate; }
        }

        public bool Implemented
        {
            get { return mImplemented; }
        }

        /// <summary>
        /// Name, Namespace and Assembly must be set first. Members may stand directly under the
        /// class or inside functions/fields/constants/properties groups.
        /// </summary>
        public virtual void LoadFromXML(XmlNode classNode)
        {
            // The three flags read their attributes differently. valuetype is true only for
            // exactly "true". autoCreatable is false only for exactly "false". implemented is true
            // when the attribute is absent, but once present it is true only for "true", so "yes"
            // gives false.
            XmlAttribute attr = classNode.Attributes["valuetype"];
            mIsValueType = attr != null && attr.Value == "true";
            attr = classNode.Attributes["autoCreatable"];
            mCanAutoCreate = attr == null || attr.Value != "false";
            attr = classNode.Attributes["implemented"];
            mImplemented = attr == null || attr.Value == "true";
            LoadMembers(classNode);
        }

        private void LoadMembers(XmlNode parentNode)
        {
            foreach (XmlNode childNode in parentNode.ChildNodes)
            {
                switch (childNode.Name)
                {
                    // InnerText names the base class and is resolved later by LoadClassLinks. A
                    // second type element overwrites both values.
                    case "type":
                        XmlAttribute typeEnum = childNode.Attributes["enum"];
                        if (typeEnum != null)
                            mType = Datatype.Parse(typeEnum.Value);
                        mBaseClassName = childNode.InnerText.Trim();
                        break;
                    // Group elements recurse into this same method, so members are flattened into
                    // one set of lists whether or not they are grouped. Elements with any other
                    // name are ignored.
                    case "functions":
                    case "fields":
                    case "constants":
                    case "properties":
                        LoadMembers(childNode);
                        break;
                    case "function":
                        // The class's names are copied onto the function before LoadFromXML,
                        // because the function builds its IL name from Namespace and ParentClass
                        // while it loads. AssemblyWPF is given the same assembly, so both compile
                        // targets reference this class's assembly.
                        ExternalFunction fcn = new ExternalFunction(this);
                        fcn.Namespace = Namespace;
                        fcn.ParentClass = Name;
                        fcn.Assembly = Assembly;
                        fcn.AssemblyWPF = Assembly;
                        fcn.LoadFromXML(childNode);
                        mFunctions.Add(fcn);
                        break;
                    case "field":
                    case "property":
                        // Properties share the fields list, so FindItem and LoadSymbols treat a
                        // property exactly like a field.
                        ExternalField field = childNode.Name == "field" ? new ExternalField(this) : new ExternalProperty(this);
                        field.Namespace = Namespace;
                        field.ParentClass = Name;
                        field.Assembly = Assembly;
                        field.LoadFromXML(childNode);
                        mFields.Add(field);
                        break;
                    case "constant":
                        ExternalConstant constant = new ExternalConstant();
                        // The name and value attributes are required; a missing one throws when
                        // Value is read. Only loadasglobal set to exactly "true" makes the
                        // constant global.
                        constant.Name = childNode.Attributes["name"].Value;
                        constant.Value = childNode.Attributes["value"].Value;
                        XmlAttribute global = childNode.Attributes["loadasglobal"];
                        constant.LoadAsGlobal = global != null && global.Value == "true";
                        mConstants.Add(constant);
                        break;
                }
            }
        }

        /// <summary>
        /// The class itself, and each member marked loadasglobal, go into the table.
        /// </summary>
        public void LoadSymbols(SALSymbolTable st)
        {
            // The class itself is always added, whether or not any member is global.
            st.AddItem(this);
            foreach (ExternalFunction fcn in mFunctions)
            {
                if (fcn.LoadAsGlobal)
                    st.AddItem(fcn);
            }
            foreach (ExternalField field in mFields)
            {
                if (field.LoadAsGlobal)
                    st.AddItem(field);
            }
            foreach (ExternalConstant constant in mConstants)
            {
                if (constant.LoadAsGlobal)
                    st.AddItem(constant);
            }
        }

        /// <summary>
        /// Finds the base class named by the type element, once every class is in the table.
        /// </summary>
        public void LoadClassLinks(SALSymbolTable st)
        {
            // A type element naming this class itself is skipped. Linking it would make the class
            // its own base, and both DerivesFrom and FindItem with searchParent would then loop
            // without end.
            if (mBaseClassName != "" && mBaseClassName != SymbolName)
                st.FindGlobalItem(mBaseClassName, out mBaseClass);
        }

        public ISymbol BaseClass
        {
            get { return mBaseClass; }
        }

        #region ISymbol Members

        public virtual SymbolType SymbolType
        {
            get { return SymbolType.ClassSymbol; }
        }

        public ISymbol SideLink
        {
            get { return mSideLink; }
            set { mSideLink = value; }
        }

        public ISymbol ParentSymbol
        {
            get { return null; }
        }

        public bool DerivesFrom(ISymbol obj)
        {
            // Starts at the base, so a class does not count as deriving from itself. The walk
            // moves upward only through ExternalClass bases; any other base is compared and then
            // ends the walk. Example: with C based on B and B based on A, C.DerivesFrom(A) checks
            // B, then A, and returns true.
            for (ISymbol cls = mBaseClass; cls != null; cls = (cls as ExternalClass) == null ? null : (cls as ExternalClass).BaseClass)
            {
                if (cls == obj)
                    return true;
            }
            return false;
        }

        public bool DerivesFromIndirect(ISymbol obj, ref List<ISymbol> delegateSymbols)
        {
            // The delegate symbol list is left as it was; the result is the plain base-chain
            // check.
            return DerivesFrom(obj);
        }

        public virtual Datatype DataType
        {
            get { return mType; }
        }

        public ISymbol ClassSymbol
        {
            get { return this; }
        }

        public void LoadArgInfo(ArgInfoList argInfo)
        {
        }

        /// <summary>
        /// Looks through the members, then the base class. A function gives its call target
        /// ("return type [asm]Namespace.Class::Name"), a field its IL field reference.
        /// </summary>
        public bool FindItem(string itemName, ref string newReference, ref ISymbol foundItem, ScopeSwitchList scopeList, bool searchParent)
        {
            // The search order is functions, then fields and properties, then constants, so a
            // function hides a field of the same symbol name. A constant's reference is its Value
            // text rather than a member name.
            foreach (ExternalFunction fcn in mFunctions)
            {
                if (fcn.SymbolName == itemName)
                {
                    foundItem = fcn;
                    newReference = fcn.ReturnClassName + " " + fcn.FullName;
                    return true;
                }
            }
            foreach (ExternalField field in mFields)
            {
                if (field.SymbolName == itemName)
                {
                    foundItem = field;
                    newReference = field.ClassName + " " + field.FullName;
                    return true;
                }
            }
            foreach (ExternalConstant constant in mConstants)
            {
                if (constant.SymbolName == itemName)
                {
                    foundItem = constant;
                    newReference = constant.Value;
                    return true;
                }
            }
            // The base's own FindItem runs with searchParent, so the search continues up the chain
            // when the base is an ExternalClass.
            if (searchParent && mBaseClass != null)
                return mBaseClass.FindItem(itemName, ref newReference, ref foundItem, scopeList, searchParent);
            return false;
        }

        public void FindAllInheritedItems(string name, bool includeCurrent, FoundSymbolInfoList foundItems, IList<string> delegateScopeShifts)
        {
            ISymbol found = null;
            string reference = "";
            // Adds at most one entry, the first match found in this class or its bases. A null
            // scope-shift list is replaced by an empty one.
            if (FindItem(name, ref reference, ref found, new ScopeSwitchList(), true))
                foundItems.Add(new FoundSymbolInfo(found, delegateScopeShifts ?? new List<string>()));
        }

        public bool IsGlobalSymbol
        {
            get { return true; }
        }

        public SALContext GetContext()
        {
            // The context is named by SymbolName and carries Name as its class.
            SALContext ctx = new SALContext(SymbolName);
            ctx.Class = Name;
            return ctx;
        }

        public void MarkUsed()
        {
        }

        public string GetResolvedValue()
        {
            return "";
        }

        public string FullName
        {
            // Example: Assembly "Lib", Namespace "N" and Name "C" give "[Lib]N.C". The setter
            // discards its value.
            get { return "[" + Assembly + "]" + Namespace + "." + Name; }
            set { }
        }

        public string TrueInheritedClass
        {
            // With the example above this gives "valuetype [Lib]N.C" for a value type and "class
            // [Lib]N.C" otherwise.
            get { return (mIsValueType ? "valuetype " : "class ") + FullName; }
        }

        #endregion

        #region IClass Members

        public bool IsValueType
        {
            get { return mIsValueType; }
        }

        public bool IsAutoGenerated
        {
            get { return false; }
        }

        public void GetDelegateInheritedMethods(FoundSymbolInfoList methodList, IList<string> scopeSwitches)
        {
        }

        public void GetImplementedInterfaces(IList<string> interfaces)
        {
        }

        #endregion

        public object Clone()
        {
            // The copy is shallow: the clone shares the member lists and the resolved base class
            // with the original.
            return MemberwiseClone();
        }
    }
}
