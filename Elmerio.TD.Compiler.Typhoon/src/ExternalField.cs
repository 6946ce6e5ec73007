/*
 * Represents a variable declared in an external .NET assembly as a symbol the compiler can look
 * up. LoadFromXML reads its name, symbol name, global flag and type from an XML node, and builds
 * the full name from Namespace and ParentClass, so those two must be set before loading. For
 * object-typed fields the class symbol is found lazily in the global symbol table, and FindItem
 * hands member lookups to it while recording a scope switch. The inheritance and child members of
 * ISymbol return false, empty or nothing.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// This class is used to represent fields that are declared by external .net assemblies, that we can split
    /// data from. The all should implement ISymbol
    /// </summary>
    class ExternalField : ISymbol, ICloneable
    {

        private string mName = "";
        private Datatype mType;
        private ISymbol mSideLink = null;
        private ISymbol mParent;
        /// <summary>
        /// Class name from the type node's inner text, kept only for object types; it is the key
        /// for the global lookup in ClassSymbol.
        /// </summary>
        private string mClassName;
        private string mSymbolName = "";
        private string mNamespace = "";
        private string mAssembly = "";
        /// <summary>
        /// Holds "Namespace.ParentClass::Name"; the bracketed assembly is added only when FullName
        /// is read, so Assembly may be set at any time.
        /// </summary>
        private string mFullName = "";
        private string mParentClass = "";
        /// <summary>
        /// Cached class symbol; filled by the first ClassSymbol read on an object type, and the
        /// lookup runs again on each read while it is still null.
        /// </summary>
        private ISymbol mClass;

        /// <summary>
        /// The parent becomes ParentSymbol, whose SymbolName decides in FindItem whether a global
        /// or an object scope switch is recorded.
        /// </summary>
        internal ExternalField(ISymbol parent)
        {
            mParent = parent;
        }


        public string Assembly
        {
            get { return mAssembly; }
            set { mAssembly = value; }
        }

        bool mLoadAsGlobal = false;
        internal bool LoadAsGlobal
        {
            get { return mLoadAsGlobal; }
            set { mLoadAsGlobal = value; }
        }


        public void MarkUsed()
        {
        }

        ////////////////////////////////////
        // ISymbol methods and attributes //

        public string Name
        {
            get { return mName; }
        }

        public string Namespace
        {
            get { return mNamespace; }
            set { mNamespace = value; }
        }


        internal string ParentClass
        {
            get { return mParentClass; }
            set { mParentClass = value; }
        }

        /// <summary>
        /// Only ObjectNative, Object, or an array whose element is ObjectNative have a class; for
        /// every other type this returns null without any lookup.
        /// </summary>
        public ISymbol ClassSymbol
        {
            get
            {
                ISymbol returnItem = null;
                if (mType == Datatype.ObjectNative || mType== Datatype.Object ||
                    (mType.IsArray && mType.ElementTypeEquals(Datatype.ObjectNative)))
                {
                    if (mClass == null)
                        CompilationContext.SymbolTable.FindGlobalItem(mClassName, out mClass);
                    returnItem = mClass;
                }

                return returnItem;
            }
        }

        /// <summary>
        /// Builds the IL type text used in ToObject scope switches. It reads mClass directly, so it
        /// sees the class only after ClassSymbol has resolved it; a class with full name "X.Y"
        /// yields "class X.Y", and an unresolved non-array native object falls back to
        /// ToILString("", true).
        /// </summary>
        internal string ClassName
        {
            get
            {
                if (mType == Datatype.ObjectNative || 
                    mType.ElementTypeEquals(Datatype.ObjectNative))
                {
                    if (mType.IsArray)
                    {
                        // The array case passes "class " plus the class name as the element text
                        // and relies on mClass already being resolved.
                        return mType.ToILString("class " + mClass.FullName);
                    }
                    else
                    {
                        if (mClass != null)
                            return "class " + mClass.FullName;
                        else
                        {
                            return mType.ToILString("", true);
                        }
                    }
                }
                else
                {
                    return mType.ToILString("");
                }
            }
        }

        internal void LoadFromXML(XmlNode varNode)
        {
            XmlAttribute varName = varNode.Attributes["name"];
            XmlAttribute varSymbolName = varNode.Attributes["symbol"];
            XmlAttribute nodeValue;
            XmlAttribute loadAsGlobal = varNode.Attributes["loadasglobal"];

            // Both "name" and "symbol" are required: a missing attribute leaves a null
            // XmlAttribute and reading Value throws.
            mName = varName.Value;
            mSymbolName = varSymbolName.Value;
            
            // Only the exact lowercase string "true" makes the field global; a missing attribute
            // or any other value leaves it non-global.
            if (loadAsGlobal == null || loadAsGlobal.Value != "true")
                mLoadAsGlobal = false;
            else
                mLoadAsGlobal = true;

            XmlAttribute isArray;
            
            // Only "type" children are read, and if several appear the last one wins; a type node
            // without an "enum" attribute leaves mType unchanged.
            foreach (XmlNode childNode in varNode.ChildNodes)
            {
                switch (childNode.Name)
                {
                    case "type":
                        nodeValue = childNode.Attributes["enum"];
                        if (nodeValue != null)
                        {
                            mType = Datatype.Parse(nodeValue.Value);

                            isArray = childNode.Attributes["array"];

                            if (isArray != null && isArray.Value == "true")
                                mType.IsArray = true;
                            else
                                mType.IsArray = false;

                            // The class name is kept for Object and ObjectNative and for arrays of
                            // ObjectNative, matching the cases in which ClassSymbol performs its
                            // lookup.
                            if (mType == Datatype.ObjectNative || mType == Datatype.Object ||
                                mType.ElementTypeEquals(Datatype.ObjectNative))
                            {
                                mClassName = (childNode.InnerText).Trim();
                            }
                        }
                        break;
                }
            }
            // For namespace "A", parent class "B" and name "c" this stores "A.B::c", and FullName
            // then reads "[asm]A.B::c" for assembly "asm".
            mFullName = mNamespace + "." + mParentClass + "::" + mName;
        }


        public override string ToString()
        {
            return "External field: " + mName + " (" + mType.ToSALString() + ")";
        }

        public Datatype DataType
        {
            get { return mType; }
        }


        /// <summary>
        /// External fields have no inheritance chain, so both derivation checks always answer
        /// false.
        /// </summary>
        public bool DerivesFrom(ISymbol obj)
        {
            return false;
        }
        public bool DerivesFromIndirect(ISymbol obj, ref List<ISymbol> delegateSymbols)
        {
            return false;
        }


        public void FindAllInheritedItems(string name, bool includeCurrent,
            FoundSymbolInfoList foundItems, IList<string> delegateScopeShifts)
        {

            return;
        }

        #region "FindItem"

        /// <summary>
        /// Only object-typed fields can contain members, so the search is handed to the class
        /// symbol. On a hit, one scope switch is appended telling the caller how to reach the
        /// member through this field.
        /// </summary>
        public bool FindItem(string itemName, ref string newReference,
            ref ISymbol foundItem, ScopeSwitchList scopeList, bool searchParent)
        {
            if (mType == Datatype.ObjectNative || mType.ElementTypeEquals(Datatype.ObjectNative) ||
                mType == Datatype.Object)
            {

                if (ClassSymbol.FindItem(itemName, ref newReference, ref foundItem, scopeList, searchParent))
                {
                    // A field owned by SAL$Globals is reached as a global object; any other parent
                    // gets a ToObject switch built from ClassName.
                    if (ParentSymbol.SymbolName == "SAL$Globals")
                    {
                        string symbolType;
                        // The scope text is "class " for reference types or "valuetype "
                        // otherwise, then the class full name, a space and this field's full name.
                        symbolType = ClassSymbol.DataType.IsReferenceType ? "class " : "valuetype ";
                        scopeList.Add(new ScopeSwitchInfo(ScopeSwitchType.ToGlobalObject, symbolType + ClassSymbol.FullName + " " + FullName));
                    }
                    else
                        scopeList.Add(new ScopeSwitchInfo(ScopeSwitchType.ToObject, ClassName + " " + FullName));
                    return true;
                }

            }
            return false;
        }
        #endregion

        /// <summary>
        /// The setter replaces the stored name wholesale, but the getter still prefixes "[" +
        /// Assembly + "]" to whatever was set.
        /// </summary>
        public string FullName
        {
            get { return "[" + mAssembly + "]" + mFullName; }
            set { mFullName = value; }
        }

        public SALContext GetContext()
        {
            return new SALContext(mName);
        }

        public string GetResolvedValue()
        {
            return "";
        }

        public bool GetChild(string name, ref ISymbol child)
        {
            return false;
        }

        /// <summary>
        /// Mirrors LoadAsGlobal, so it follows the "loadasglobal" XML attribute.
        /// </summary>
        public bool IsGlobalSymbol
        {
            get { return mLoadAsGlobal; }
        }


        public void LoadArgInfo(ArgInfoList argInfo)
        {
        }

        public ISymbol ParentSymbol
        {
            get { return mParent; }
        }


        public ISymbol SideLink
        {
            get
            {
                return mSideLink;
            }
            set
            {
                mSideLink = value;
            }
        }

        public string SymbolName
        {
            get { return mSymbolName; }
        }

        public SymbolType SymbolType
        {
            get
            {
                return SymbolType.VariableSymbol;
            }
        }

        /// <summary>
        /// Has the same shape as ClassName but goes through ClassSymbol, so reading it triggers the
        /// lazy lookup; its array branch passes the class name without the "class " prefix.
        /// </summary>
        public string TrueInheritedClass
        {
            get 
            {
                if (mType == Datatype.ObjectNative ||
                    mType.ElementTypeEquals(Datatype.ObjectNative))
                {
                    if (mType.IsArray)
                    {
                        return mType.ToILString(ClassSymbol.FullName);
                    }
                    else
                    {
                        if (ClassSymbol != null)
                            return "class " + ClassSymbol.FullName;
                        else
                        {
                            return mType.ToILString("", true);
                        }
                    }
                }
                else
                {
                    return mType.ToILString("");
                }
            }
        }


        /// <summary>
        /// MemberwiseClone makes a shallow copy, so reference-typed fields such as mParent, mClass
        /// and mSideLink are shared with the original.
        /// </summary>
        public object Clone()
        {
            return this.MemberwiseClone();
        }
    }
}
