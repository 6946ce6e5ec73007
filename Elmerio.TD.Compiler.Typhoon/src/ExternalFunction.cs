/*
 * Describes one function of an external assembly, read from a function element of a symbol import
 * document. The owning class first sets Namespace, ParentClass and the assemblies, then calls
 * LoadFromXML. That call reads the option flags, the return type and the parameters, appends a
 * context argument when asked, and builds the IL name without its assembly. Later, during
 * compilation, ReturnSymbol, ReturnClassName and LoadArgInfo resolve class names through
 * CompilationContext.SymbolTable, so they need the table to hold the referenced classes.
 * LoadArgInfo rewrites the stored argument list once and hands the same argument objects to every
 * caller. FullName adds the assembly chosen by the current compile target.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.Globalization;

namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// This class is used to represent functions that are declared by external .net assemblies, that we can split
    /// data from. The all should implement ISymbol
    /// </summary>
    public class ExternalFunction : IFunctionSymbol, ICloneable
    {
        /// <summary>
        /// Holds the declared parameters in document order, followed by a Context argument when
        /// add_ctx is "true". Signature, ArgCount and LoadArgInfo all read this list.
        /// </summary>
        private ArgInfoList mArgList = new ArgInfoList();
        bool mLoadAsGlobal = false;
        bool mAddContextArg = false;
        bool mAddWinContextArg = false;
        bool mAddFormArgs = false;
        /// <summary>
        /// False by default. A function without implemented="true" skips its type and parameters in
        /// LoadFromXML.
        /// </summary>
        bool mImplemented = false;
        bool mHardcode = false;
        bool mBindProcess = false;
        bool mAddSqlErrArg = false;
        bool mIsConstructor = false;
        bool mDeprecated = false;
        /// <summary>
        /// Stays NoneVoid when there is no type element, when the type element has no enum
        /// attribute, or when the function is not implemented.
        /// </summary>
        Datatype mType = Datatype.NoneVoid;
        string mName = "";
        private string mSymbolName = "";
        private ISymbol mSideLink = null;
        private ISymbol mParent;
        private string mParentClass = "";
        /// <summary>
        /// Set only for object, enumeration and object-array returns, from the type element's text.
        /// ReturnSymbol looks it up by this name.
        /// </summary>
        private string mReturnTypeClassName;
        /// <summary>
        /// Holds "Namespace.Class::Name" without the bracketed assembly, which FullName prepends.
        /// </summary>
        private string mFullName = "";
        private string mNamespace = "";
        private string mAssembly = "";
        private string mAssemblyWPF = "";
        /// <summary>
        /// Caches the resolved return class for ReturnSymbol.
        /// </summary>
        private ISymbol mRetSymbol;
        private ErrorCode mErrorCode = ErrorCode.CBL_ERR_OK;
        /// <summary>
        /// Set by the first LoadArgInfo call so that class names are turned into IL text only once.
        /// </summary>
        bool mResolvedArgSyms = false;


        /// <summary>
        /// The parent is kept only for ParentSymbol. ExternalClass passes itself here.
        /// </summary>
        internal ExternalFunction(ISymbol parent)
        {
            mParent = parent;
        }

        public string Assembly
        {
            get { return mAssembly; }
            set { mAssembly = value; }
        }

        /// <summary>
        /// Read by FullName for every target except Console. ExternalClass sets it to the same
        /// value as Assembly.
        /// </summary>
        public string AssemblyWPF
        {
            get { return mAssemblyWPF; }
            set { mAssemblyWPF = value; }
        }

        internal bool Deprecated
        {
            get { return mDeprecated; }
        }

        internal ErrorCode ErrorCode
        {
            get { return mErrorCode; }
        }

        internal bool Hardcode
        {
            get { return mHardcode; }
        }



        ////////////////////////////////////
        // ISymbol methods and attributes //

        public string Name
        {
            get { return mName; }
        }

        internal bool AddFormArgs
        {
            get { return mAddFormArgs; }
        }

        public bool Implemented
        {
            get { return mImplemented; }
        }

        internal bool LoadAsGlobal
        {
            get { return mLoadAsGlobal; }
            set { mLoadAsGlobal = value; }
        }

        internal string ParentClass
        {
            get { return mParentClass; }
            set { mParentClass = value; }
        }

        internal Datatype Type
        {
            get { return mType; }
            set { mType = value; }
        }

        /// <summary>
        /// Gives the full name of the return class for object, enumeration and object-array
        /// returns, or "" when that class cannot be resolved. Other types give their IL text.
        /// </summary>
        internal string ReturnClassName
        {
            get
            {
                // Example: an Enumeration return whose class resolves to "[Lib]N.Color" gives
                // "[Lib]N.Color". An array counts only when its element type is ObjectNative.
                if (mType == Datatype.ObjectNative || mType == Datatype.Object ||
                    mType == Datatype.Enumeration ||
                    (mType.IsArray && mType.ElementType == Datatype.ObjectNative))
                {
                    if (ReturnSymbol != null)
                        return ReturnSymbol.FullName;
                    else
                        return "";
                }
                else
                {
                    // Non-object returns need no lookup and give the type's own IL text.
                    return mType.ToILString("");
                }
            }
        }

        public string Namespace
        {
            get { return mNamespace; }
            set { mNamespace = value; }
        }

        internal int ArgCount
        {
            // When add_ctx is set, the count includes the added context argument.
            get { return mArgList.Count; }
        }

        /// <summary>
        /// Namespace and ParentClass must be set before this call. The name attribute is required;
        /// the symbol attribute falls back to the name.
        /// </summary>
        internal void LoadFromXML(XmlNode fcnNode)
        {
            XmlAttribute varName = fcnNode.Attributes["name"];
            XmlAttribute varSymbolName = fcnNode.Attributes["symbol"];

            XmlAttribute addContextArg = fcnNode.Attributes["add_ctx"];
            XmlAttribute addWinContextArg = fcnNode.Attributes["add_win_ctx"];
            XmlAttribute addFormArgs = fcnNode.Attributes["add_form_args"];
            XmlAttribute fcnImplemented = fcnNode.Attributes["implemented"];
            XmlAttribute loadAsGlobal = fcnNode.Attributes["loadasglobal"];
            XmlAttribute hardcode = fcnNode.Attributes["hardcode"];
            XmlAttribute nodeValue;
            XmlAttribute bindProcess = fcnNode.Attributes["bindprocess"];
            XmlAttribute addSqlErrArg = fcnNode.Attributes["sqlexcept"];
            XmlAttribute isConstructor = fcnNode.Attributes["constructor"];
            XmlAttribute deprecated = fcnNode.Attributes["deprecated"];
            XmlAttribute msgEnum = fcnNode.Attributes["msgenum"];

            // The name attribute must be present; without it this line throws.
            mName = varName.Value;

            if (varSymbolName != null)
                mSymbolName = varSymbolName.Value;
            else
                mSymbolName = mName;


            // Each flag below is true only when its attribute is exactly "true".
            if (addContextArg == null || addContextArg.Value != "true")
                mAddContextArg = false;
            else
                mAddContextArg = true;


            if (addWinContextArg == null || addWinContextArg.Value != "true")
                mAddWinContextArg = false;
            else
                mAddWinContextArg = true;

            if (addFormArgs == null || addFormArgs.Value != "true")
                mAddFormArgs = false;
            else
                mAddFormArgs = true;

            if (fcnImplemented == null || fcnImplemented.Value != "true")
                mImplemented = false;
            else
                mImplemented = true;

            if (loadAsGlobal == null || loadAsGlobal.Value != "true")
                mLoadAsGlobal = false;
            else
                mLoadAsGlobal = true;

            if (hardcode == null || hardcode.Value != "true")
                mHardcode = false;
            else
                mHardcode = true;

            if (bindProcess == null || bindProcess.Value != "true")
                mBindProcess = false;
            else
                mBindProcess = true;

            if (addSqlErrArg == null || addSqlErrArg.Value != "true")
                mAddSqlErrArg = false;
            else
                mAddSqlErrArg = true;

            if (isConstructor == null || isConstructor.Value != "true")
                mIsConstructor = false;
            else
                mIsConstructor = true;

            if (deprecated == null || deprecated.Value != "true")
                mDeprecated = false;
            else
                mDeprecated = true;

            // An empty msgenum value means CBL_ERR_OK. A value that is not a member of ErrorCode
            // is swallowed by the catch, so mErrorCode keeps its earlier value.
            if (msgEnum!=null)
            {
                if (msgEnum.Value=="")
                    mErrorCode = ErrorCode.CBL_ERR_OK;
                else
                {
                     try
                     {
                        mErrorCode = (ErrorCode)Enum.Parse(typeof(ErrorCode), msgEnum.Value);
                     }
                     catch {}
                }
            }

            XmlAttribute isArray;

            // Only the type and parameters children are read, and their names must match
            // case-sensitively here. Each parameters element appends its arguments to the list.
            foreach (XmlNode childNode in fcnNode.ChildNodes)
            {
                switch (childNode.Name)
                {
                    case "type":
                        // For functions not marked implemented, the type and parameters are
                        // skipped, so mType stays NoneVoid and the function takes no arguments.
                        if (!mImplemented)
                        {
                            continue;
                        }

                        nodeValue = childNode.Attributes["enum"];
                        isArray = childNode.Attributes["array"];

                        if (nodeValue != null)
                        {                          
                            // The enum text is parsed as written, with no trimming, unlike
                            // parameter types.
                            mType = Datatype.Parse(nodeValue.Value);

                            // Unlike ExternalField, the array flag is only ever set to true here,
                            // never reset to false.
                            if (isArray != null && isArray.Value == "true")
                                mType.IsArray = true;

                            if (mType == Datatype.ObjectNative || mType == Datatype.Object ||
                                mType == Datatype.Enumeration ||
                                (mType.IsArray && mType.ElementType == Datatype.ObjectNative))
                            {
                                // The trimmed text is the return class name, resolved later
                                // through ReturnSymbol.
                                mReturnTypeClassName = (childNode.InnerText).Trim();
                            }
                        }
                        break;

                    case "parameters":
                        if (!mImplemented)
                            continue;

                        // An empty parameters element adds no arguments.
                        if (childNode.ChildNodes.Count > 0)
                        {
                            LoadParametersFromXML(childNode.ChildNodes);
                        }
                        break;
                }
            }

            // The context argument is added after the declared parameters, so it is always the
            // last argument.
            if (mAddContextArg)
            {
                // The context argument is by value and carries no class name.
                mArgList.Add(new FcnArgInfo(Datatype.Context, false, "", null));
            }

            // The name passes through Utils.GetILSafeValue before it is used in the IL name.
            mFullName = mNamespace + "." + mParentClass + "::" + Utils.GetILSafeValue(mName);

        }

        /// <summary>
        /// Every parameter node needs a direction attribute, or this throws. INOUT and OUT, in any
        /// case, become by-reference.
        /// </summary>
        private void LoadParametersFromXML(XmlNodeList paramNodeList)
        {
            FcnArgInfo newArg;
            string tempNameValue;
            XmlAttribute typeNode;
            XmlAttribute isArray;
            XmlAttribute direction;

            foreach (XmlNode nd in paramNodeList)
            {
                newArg = new FcnArgInfo();
                direction = nd.Attributes["direction"];

                // The direction match ignores case, so "InOut" and "out" are by-reference. "IN"
                // and any other value are by value.
                if (direction.Value.Equals("INOUT", StringComparison.OrdinalIgnoreCase) ||
                    direction.Value.Equals("OUT", StringComparison.OrdinalIgnoreCase))
                {
                    newArg.IsByRef = true;
                }
                else
                {
                    newArg.IsByRef = false;
                }

                foreach (XmlNode childNode in nd.ChildNodes)
                {
                    // Parameter child names are upper-cased with the invariant culture, so "type"
                    // and "Type" both match. Any other child is ignored.
                    switch (childNode.Name.ToUpper(CultureInfo.InvariantCulture))
                    {
                        case "TYPE":
                            typeNode = childNode.Attributes["enum"];
                            // Without an enum attribute the argument keeps the type and class name
                            // that the FcnArgInfo constructor gives it.
                            if (typeNode != null)
                            {
                                tempNameValue = typeNode.Value;
                                tempNameValue = tempNameValue.Trim();
                                newArg.ArgType = Datatype.Parse(tempNameValue);
                                isArray = childNode.Attributes["array"];
                                if (isArray != null && isArray.Value == "true")
                                    newArg.ArgType.IsArray = true;

                                // Unlike the return type, object arrays get no class name.
                                if (newArg.ArgType == Datatype.Enumeration || newArg.ArgType == Datatype.ObjectNative ||
                                    newArg.ArgType == Datatype.Object)
                                {
                                    // This class name is turned into IL type text later, on the
                                    // first LoadArgInfo call.
                                    newArg.ClassName = (childNode.InnerText).Trim();
                                }
                                else
                                    newArg.ClassName = "";
                            }
                            break;
                    }
                }
                // Every parameter node adds one argument, in document order, before any context
                // argument is appended.
                mArgList.Add(newArg);
            }
        }

        public override string ToString()
        {
            return "External Assembly Function: " + Name;
        }

        ///////////////////////////////////
        // IFunctionSymbol methods and attributes //
        ///////////////////////////////////

        public ISymbol ClassSymbol
        {
            get
            {
                 // Always null, even though the owning class is available through ParentSymbol.
                 return null;
            }
        }

        public Datatype DataType
        {
            get { return mType; }
        }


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

        public bool FindItem(string itemName, ref string newReference,
            ref ISymbol foundItem, ScopeSwitchList scopeList, bool searchParent)
        {
            // Functions have no members, so every lookup fails.
            return false;
        }


        /// <summary>
        /// Console builds reference Assembly; every other target references AssemblyWPF.
        /// </summary>
        public string FullName
        {
            get {
                // The compile target is read on each access. Example: Assembly "A" and mFullName
                // "N.C::F" give "[A]N.C::F" for Console, and the AssemblyWPF value in the brackets
                // for any other target.
                if (CompilationContext.CompileTarget == CompileTarget.Console)
                    return "[" + mAssembly + "]" + mFullName;
                else
                    return "[" + mAssemblyWPF + "]" + mFullName;
            }
            // The setter replaces only the assembly-less part. The getter still adds the bracketed
            // assembly.
            set { mFullName = value; }
        }

        public SALContext GetContext()
        {
            // The context is named by Name, not by SymbolName.
            return new SALContext(Name);
        }

        
        public string GetResolvedValue()
        {
            return "";
        }

        public bool GetChild(string name, ref ISymbol child)
        {
            return false;
        }

        public bool IsGlobalSymbol
        {
            // Follows the loadasglobal attribute, which also decides whether
            // ExternalClass.LoadSymbols adds this function to the table.
            get { return mLoadAsGlobal; }
        }

        /// <summary>
        /// On first use, class names given in the XML are replaced by IL type text, for example
        /// "class " or "valuetype " plus the full name. The flag stops a second pass from prefixing
        /// them again. Names that cannot be resolved stay as written.
        /// </summary>
        public void LoadArgInfo(ArgInfoList argInfo)
        {

            // This flag is copied on every call, not only during the one-time pass.
            argInfo.NeedsWincontextArg = mAddWinContextArg;

            if (!mResolvedArgSyms)
            {
                mResolvedArgSyms = true;

                for (int i = 0; i < mArgList.Count; i++)
                {
                    FcnArgInfo origInfo = mArgList[i];
                    // Example: an ObjectNative argument with class name "Foo" that resolves to
                    // "[Lib]N.Foo" becomes "class [Lib]N.Foo". An Enumeration argument becomes
                    // "valuetype [Lib]N.Foo" instead.
                    if (origInfo.ArgType == Datatype.ObjectNative ||
                        origInfo.ArgType == Datatype.Enumeration ||
                        origInfo.ArgType == Datatype.Object)
                    {
                        // Arguments with a null or empty class name are left unchanged.
                        if (origInfo.ClassName != null && origInfo.ClassName != "")
                        {
                            ISymbol theClass;
                            if (CompilationContext.SymbolTable.FindGlobalItem(origInfo.ClassName,
                                out theClass))
                            {
                                if (origInfo.ArgType == Datatype.Enumeration)
                                    origInfo.ClassName = "valuetype " + theClass.FullName;
                                else
                                    origInfo.ClassName = "class " + theClass.FullName;

                                // The updated entry is stored back as a copy.
                                mArgList[i] = new FcnArgInfo(origInfo);
                            }
                        }
                    }
                    else if (origInfo.ArgType == Datatype.ComProxy)
                    {
                        // ComProxy arguments get fixed IL text, whatever the XML said.
                        origInfo.ClassName = Datatype.ComProxy.ToILString("", true);
                        mArgList[i] = new FcnArgInfo(origInfo);
                    }
                }
            }

            // The caller's list receives the same argument objects on every call.
            foreach (FcnArgInfo arg in mArgList)
                argInfo.Add(arg);

        }


        public void MarkUsed()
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
                return SymbolType.FunctionSymbol;
            }
        }

        public string TrueInheritedClass
        {
            get { return null; }
        }

        public bool EmitAsNoOp
        {
            get { return false; }
        }


        /// <summary>
        /// Resolved on first use and cached in mRetSymbol. A failed lookup leaves it null, and the
        /// lookup is retried on the next call.
        /// </summary>
        public ISymbol ReturnSymbol
        {
            get
            {
                // For non-object return types this returns null without any lookup.
                ISymbol returnItem = null;
                if (mType == Datatype.ObjectNative || mType == Datatype.Object ||
                       mType == Datatype.Enumeration ||
                        (mType.IsArray && mType.ElementType == Datatype.ObjectNative))
                {
                    if (mRetSymbol == null)
                        CompilationContext.SymbolTable.FindGlobalItem(mReturnTypeClassName, out mRetSymbol);
                    returnItem = mRetSymbol;
                }

                return returnItem;
            }
        }




        public bool IsConstructor
        {
            get { return mIsConstructor; }
        }

        public bool IsWSOperation
        {
            get { return false; }
        }


        #region IFunctionSymbol Members


        public ISymbol GetVariableAtPosition(int pos)
        {
            return null;
        }

        public ISymbol GetArgAtPosition(int pos)
        {
            return null;
        }

        public ISymbol GetArgByName(string argName)
        {
            return null;
        }

        /// <summary>
        /// The return type first, then one comma and type per argument, including the added context
        /// argument, for example "Number,String,Context".
        /// </summary>
        public string Signature
        {
            get 
            {
                StringBuilder tempSB;
                tempSB = new StringBuilder();


                // ToSALString gives the SAL names of the return type and of each argument type.
                tempSB.Append(mType.ToSALString());

                foreach (FcnArgInfo arg in mArgList)
                {
                    tempSB.Append(',');
                    tempSB.Append(arg.ArgType.ToSALString());
                }
                return tempSB.ToString(); 
            }
        }

        public bool ClassQualifiedFlag
        {
            get
            {
                return false;
            }
            set
            {
            }
        }

        public string EventMethodName
        {
            get
            {
                return "";
            }
        }

        public bool BindProcess
        {
            get
            {
                // Comes from the bindprocess attribute and is true only for exactly "true".
                return mBindProcess;
            }
        }

        public bool SeparateVars
        {
            get { return false; }
            set { }
        }

        public bool AddSqlErrArg
        {
            get
            {
                // Read from the sqlexcept attribute and true only for exactly "true".
                return mAddSqlErrArg;
            }
        }


        /// <summary>
        /// LoadFromXML never sets this, so it stays false until a caller assigns it.
        /// </summary>
        public bool UseBigStack
        {
            get;
            set;
        }

        #endregion

        /// <summary>
        /// This is a shallow copy; the clone shares mArgList with the original, so LoadArgInfo on
        /// either one changes both.
        /// </summary>
        public object Clone()
        {
            return this.MemberwiseClone();
        }
        #endregion
    }
}
