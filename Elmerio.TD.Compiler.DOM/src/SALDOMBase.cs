using System;
using System.IO;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Windows.Forms;

using System.Xml;

using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// Base node of the program's object tree. Holds children, the base class names read from
    /// source, and the resolved class symbols. The load phases run in order: LoadSymbols, then
    /// LoadClassLinks, then InitializeInheritance, then Analyze. Each later phase relies on what
    /// the earlier one filled in.
    /// </summary>
    public class SALDOMBase : ISALDOM
    {
        public const int RUNTIME = -1;

        /// <summary>
        /// Handle of the source item. Error reports and symbol table entries are keyed by this
        /// value.
        /// </summary>
        protected int mhItem;
        protected bool mIsSymbol;
        protected SALDOMList mChildren;
        /// <summary>
        /// Names as written in source. LoadClassLinks resolves them into mClasses in the same
        /// order, skipping any name that is not found, so the two lists can differ in length.
        /// </summary>
        protected IList<string> mBaseClasses = new List<string>();
        protected List<ISymbol> mClasses;
        protected ISALDOM mParent;
        protected bool mIsDirty; // Identifies items to be generated (including any child items)

        // Inheritance...
        protected bool mInheritanceInitialized;
        protected string mFullName = "";
        protected string mName = "";
        protected bool mNameIsUnicode;

        protected AccessLevel mAccessLevel;

        protected bool mIsUsed;
        /// <summary>
        /// Static, so the count builds up across every node in the process. It rises only on a
        /// node's first MarkUsed. ClearUsage does not reset it.
        /// </summary>
        protected static int mItemsMarkedUsed;

        #region Constructors...

        public SALDOMBase()
        {
            mChildren = new SALDOMList();
            mClasses = new List<ISymbol>();
            mIsDirty = true;
            // Library targets default to internal access and all other targets to public. The
            // check reads the compile target while the node is being built, so the context must be
            // set before any node is created.
            if (CompilationContext.CompileTarget == CompileTarget.Library)
                mAccessLevel = AccessLevel.InternalAccess;
            else
                mAccessLevel = AccessLevel.PublicAccess;
        }

        /// <summary>
        /// Same defaults as the parameterless constructor, and also records the parent. The Name
        /// setter reads the parent when it builds FullName, so Parent should be in place before
        /// Name is assigned.
        /// </summary>
        public SALDOMBase(ISALDOM parent)
        {
            mChildren = new SALDOMList();
            mClasses = new List<ISymbol>();
            mParent = parent;
            mIsDirty = true;
            if (CompilationContext.CompileTarget == CompileTarget.Library)
                mAccessLevel = AccessLevel.InternalAccess;
            else
                mAccessLevel = AccessLevel.PublicAccess;
        }

        #endregion

        #region Public interface...

        public IList<String> BaseClasses
        {
            get { return mBaseClasses; }
        }

        public List<ISymbol> Classes
        {
            get { return mClasses; }
        }

        public virtual string FullName
        {
            get { return mFullName; }
            set { mFullName = value; }
        }

        public bool InheritanceInitialized
        {
            get { return mInheritanceInitialized; }
        }

        public static int ItemsMarkedUsed
        {
            get { return mItemsMarkedUsed; }
        }

        public bool IsUsed
        {
            get { return mIsUsed; }
            set { mIsUsed = value; }
        }

        public virtual Datatype Type
        {
            get { return mType; }
            set { mType = value; }
        }

        // Index into the classes array that identifies the class which the object truly inherits from
        // (since there could be many if it's a control). The default is -1 (to account for inbuilt
        // controls which inherit from things other than controls - ie: UIEvent)...
        protected int mClassWithTrueInheritance = -1;
        /// <summary>
        /// Each subclass decides which children it accepts through IsValidChild. The base class
        /// accepts none, so any add on a plain node throws.
        /// </summary>
        public virtual void AddChild(ISALDOM newChild)
        {
            if (IsValidChild(newChild))
                mChildren.AddChild(newChild);
            else
                throw new SALDOMInvalidChildException();
        }

        public virtual SALDOMList Children
        {
            get { return mChildren; }
        }

        public ISymbol Class(int idx)
        {
            if (idx < 0 || idx >= mClasses.Count)
                throw new ArgumentOutOfRangeException();
            return mClasses[idx];
        }

        public virtual void ClearUsage()
        {
            mIsUsed = false;
            foreach (ISALDOM c in mChildren)
                c.ClearUsage();
        }

        public int ClassWithTrueInheritance
        {
            get { return mClassWithTrueInheritance; }
        }

        public virtual AccessLevel ExportAccessLevel
        {
            get
            {
                return mAccessLevel;
            }
            set
            {
                mAccessLevel = value;
            }
        }

        /// <summary>
        /// Collects the top-most unused nodes. Once a node is unused, its subtree is not visited,
        /// so unused descendants of an unused node are never listed one by one.
        /// </summary>
        public virtual void ListUnusedItems(List<ISALDOM> unusedItems)
        {
            if (!mIsUsed)
                unusedItems.Add(this);
            else
            foreach (ISALDOM c in mChildren)
                c.ListUnusedItems(unusedItems);
        }

        /// <summary>
        /// Registers this node and then every descendant in the global symbol table. A fatal
        /// LoadException is rethrown to stop the compile. Any other failure is logged as a
        /// structural error, and the rest of this subtree is skipped.
        /// </summary>
        public virtual void LoadSymbols()
        {
            try
            {
                if (mIsSymbol)
                    CompilationContext.SymbolTable.AddItem((ISymbol)this, mhItem);

                // Recurse through all the children and ask them all to render their symbols...
                foreach (ISALDOM c in mChildren)
                    c.LoadSymbols();
            }
            catch (LoadException e)
            {
                if (e.FailureSeverity == ErrorSeverity.Fatal)
                    throw e;
            }
            catch (System.Exception e)
            {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.SymbolLoadFailed,
                    ErrorSeverity.Structural, mhItem, mName);
            }
        }

        public int NumClasses
        {
            get { return mClasses.Count; }
        }

        /// <summary>
        /// The local checks run only for AnalyzeScope.Structure. Children are analyzed for every scope,
        /// in storage order.
        /// </summary>
        public virtual void Analyze(AnalyzeScope scope)
        {
            if (scope == AnalyzeScope.Structure)
            {
                ValidateIdentifier(mName);

                mChildren.Validate();
                // If we have a "built-in" class with true inheritance, then we need to check whether the base class has been implemented.
                // This allows us to indicate to the developer not to use built-in forms that have not been implemented (ie: cQuickTabs)...
                if (mClassWithTrueInheritance != -1)
                    if (mClasses[0] is ExternalClass && !(mClasses[0] as ExternalClass).Implemented)
                    if (mClasses[0].SymbolName == "cQuickTabsForm" || mClasses[0].SymbolName == "cQuickTabsDialog")
                        // Internal compiler error: Special case for quicktabs...
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.UnimplementedControl, ErrorSeverity.Structural, mhItem, "");
                    else
                        // A quicktabs or some other control includes quicktabs...
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Semantic, ErrorCode.UnimplementedBaseClass, ErrorSeverity.Structural, mhItem, mClasses[0].SymbolName);
                    else
                    if (mType == Datatype.UnknownControl)
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Semantic, ErrorCode.OverrideUnknownControl, ErrorSeverity.Structural, mhItem, "");
            }
            // Call analyze on any child items... (and do this in terms of storage position)...
            foreach (ISALDOM c in mChildren)
                c.Analyze(scope);
        }

        public virtual int Count
        {
            get { return mChildren.Count; }
        }

        public virtual ISALDOM Child(int idx)
        {
            if (idx < 0 || idx >= mChildren.Count)
                throw new ArgumentOutOfRangeException();
            return mChildren[idx];
        }

        public virtual void Emit()
        {
        }

        public virtual int hItem
        {
            get { return mhItem; }
            set { mhItem = value; }
        }

        /// <summary>
        /// Resolves each base class name to a global symbol. Names that are not found are reported,
        /// and processing continues with the rest. A child grid skips the lookup, so its mClasses
        /// stays empty.
        /// </summary>
        public virtual void LoadClassLinks()
        {
            try
            {
                // Find the base classes for all the objects that have classes...
                if (mBaseClasses.Count > 0)
                {
                    // A child grid doesn't actually store the base class...
                    if (!(this is Control) || mType != Datatype.ChildGrid)
                    for (int i = 0; i < mBaseClasses.Count; i++)
                    {
                        ISymbol s;
                        if (CompilationContext.SymbolTable.FindGlobalItem(mBaseClasses[i], out s))
                            mClasses.Add(s);
                        else
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.BaseClassNotFound, ErrorSeverity.Structural, mhItem, mBaseClasses[i]);
                    }
                }

                // Ask all the children to do the same...
                for (int i = 0; i < mChildren.Count; i++)
                    mChildren[i].LoadClassLinks();
            }
            catch (LoadException e)
            {
                if (e.FailureSeverity == ErrorSeverity.Fatal)
                    throw e;
            }
            catch (System.Exception e)
            {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.ClassLoadFailed,
                    ErrorSeverity.Structural, mhItem, mName);
            }
        }

        /// <summary>
        /// The guard keeps ItemsMarkedUsed to one count per node, no matter how many times the node
        /// is marked.
        /// </summary>
        public virtual void MarkUsed()
        {
            if (!mIsUsed)
            {
                mIsUsed = true;
                mItemsMarkedUsed++;
            }
        }

        public virtual void MarkDirty()
        {
            for (int i = 0; i < mChildren.Count; i++)
                mChildren[i].MarkDirty();

            mIsDirty = true;
        }

        /// <summary>
        /// Sets the short name and derives FullName from the kind of parent. Application-level
        /// items other than forms, MDI, classes and grids go into the global class, for example
        /// "Ns.&lt;SalGlobalClass&gt;::Proc". Forms and grids under an MDI become "Ns.Form".
        /// Members of a class, form or grid become "Ns.Parent::Name". Any other parent leaves
        /// mFullName as it was, except for a child grid parent, where the control's BaseClass is
        /// used in place of the parent name.
        /// </summary>
        public virtual string Name
        {
            get { return mName; }
            set
            {
                mName = value; // Just do this jic it cannot be found in scope elsewhere...

                // Here we need to take account of dynamic functions (which may be declared anywhere
                // and need to be defined in the application namespace pretty much)...
                if (mParent is Application)
                {
                    if (!(this is Form || this is MDI || this is Class || this is GUIClass || this is TopLevelGrid))
                        mFullName = Application.Namespace + "." + CompilationContext.SalGlobalClass + "::" + mName;
                }
                else
                    if (mParent is MDI)
                    {
                        if (this is Form || this is TopLevelGrid)
                            mFullName = Application.Namespace + "." + mName;
                        else
                            mFullName = Application.Namespace + "." + mParent.Name + "::" + mName;
                    }
                    else
                        if (mParent is Class || mParent is GUIClass || mParent is Form || mParent is MDI || mParent is TopLevelGrid)
                            mFullName = Application.Namespace + "." + mParent.Name + "::" + mName;
                        else
                            if (mParent.Type == Datatype.ChildGrid)
                                mFullName = Application.Namespace + "." + ((Control)mParent).BaseClass + "::" + mName;

                // Lets subclasses override or extend the naming after the rules above. Assigning
                // Parent calls this hook again, but does not rerun the rules above.
                SetFullName();
            }
        }

        protected virtual void SetFullName()
        {
            // Nop...
        }

        public virtual ISALDOM Parent
        {
            get { return mParent; }
            set
            {
                mParent = value;
                SetFullName();
            }
        }

        public virtual void SaveSymbols(XmlNode parentNode)
        {
            // Does nothing in the base class...
        }

        /// <summary>
        /// The base class only adds up its children's sizes, so a node with no children counts as
        /// zero.
        /// </summary>
        public virtual int Size(bool includeCode)
        {
            int size = 0;

            for (int i = 0; i < mChildren.Count; i++)
            {
                size += mChildren[i].Size(includeCode);
            }

            return size;
        }

        #endregion

        #region Helpers...

        /// <summary>
        /// Only Function children with SeparateVars get a scope class emitted. The foreach casts
        /// every child to SALDOMBase, so a child of any other type throws InvalidCastException.
        /// </summary>
        protected virtual void EmitFunctionCtxClasses()
        {
            foreach (SALDOMBase child in mChildren)
            {
                Function childFunction = child as Function;
                if (childFunction != null)
                {
                    if (childFunction.SeparateVars)
                    {
                        childFunction.EmitFunctionScopeClass();
                    }
                }
            }

        }


        protected virtual bool IsValidChild(ISALDOM newChild)
        {
            return false;
        }

        internal virtual void Save(StreamWriter saveFile)
        {
            // Do nothing in the base class...
        }

        /// <summary>
        /// Initializes the types of this DOM node and all its children (and is recursive through the
        /// entire DOM).
        /// The parent controls are determined only when the classes have already been determined
        /// (since it relies on class types.
        /// </summary>
        internal virtual void InitializeInheritance()
        {
            try
            {
                int i;
                string IL;

                // Set before the bases and children are reached, so a class reached again through
                // recursion is treated as done.
                mInheritanceInitialized = true;

                // Inherit any classes that have not been inherited
                // already (since this can occur outside the normal tree
                // traversal order)...
                foreach (ISymbol c in mClasses)
                {
                    // This is the guard that allows out-of-order initialization. A class that has
                    // already been initialized is not processed again.
                    if (c is SALDOMBase && !((c as SALDOMBase).InheritanceInitialized))
                        (c as SALDOMBase).InitializeInheritance();
                }

                // We use the most derived class as the "direct parent" (for purposes
                // of implementing the IParent interface)...
                DetermineTrueClassParentIdx();


                // Inherit from the most derived class if possible...
                if (mClassWithTrueInheritance == -1)
                    mTrueInheritedClass = mType.ToILString("");
                else
                    if (mType.IsArray)
                        // It is an object, but not a control, or its a string...
                        mTrueInheritedClass = mType.ToILString("class " + mClasses[mClassWithTrueInheritance].FullName);
                    else
                    {
                        IL = mClasses[mClassWithTrueInheritance] is IClass && (mClasses[mClassWithTrueInheritance] as IClass).IsValueType ? "valuetype " : "class ";
                        mTrueInheritedClass = IL + mClasses[mClassWithTrueInheritance].FullName;
                    }

                // Now that we've determined it all, we need to account for some special cases
                // (ie: internally defined classes that have been derived from our layer
                // of internal types that imitate .Net - such as cTempControl - due to the fact
                // that temp controls are declared before classes - anything else deriving this way
                // will be classes, so we cannot change the chain any further once we reach here)...
                for (i = 0; i < mClasses.Count; i++)
                    if (i != mClassWithTrueInheritance && mClasses[i] is GUIClass)
                        (mClasses[i] as GUIClass).SetInheritedViaDelegation();

                // Do the same for all my child objects (recursively)...
                foreach (SALDOMBase child in mChildren)
                    child.InitializeInheritance();
            }
            catch (LoadException e)
            {
                // if it's a fatal, it will already have been reported, so we need to bail out of the compile...
                if (e.FailureSeverity == ErrorSeverity.Fatal)
                    throw e;
            }
            catch (System.Exception e)
            {
                // Uses mParent.Name in the message. A node with no parent would throw here,
                // outside this try block.
                CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.InheritanceLoadFailed,
                    ErrorSeverity.Structural, mhItem, mParent.Name + "->" + mName);
            }
        }

        /// <summary>
        /// Sets the index into mClasses of the class we truly inherit from, or -1 for none. With
        /// one Class or ExternalClass base, our type is replaced by that class's type, while the
        /// array flag is kept. With more than one class, an error is reported and the index is left
        /// unchanged.
        /// </summary>
        protected virtual void DetermineTrueClassParentIdx()
        {
            // Here we traverse the classes inheritance structure to find the parent "most parented" or "most true"
            // class which this control inherits from - that is - the least derived version of the class - since it
            // will be the one which is "all there" (being the top level one of the chain - in fact all the others
            // by definition will simply delegate to it via inheritance into GUIClasses). We then use this to 
            // determine the look feel and behavior of the object (and how it interfaces with .Net)...

            if (mClasses.Count == 0)
            {
                mClassWithTrueInheritance = -1;
                return;
            }

            if (mClasses.Count == 1)
            {
                // Pointers can be objects (structs) or objects that come from the .Net library...
                if (mClasses[0] is ExternalClass || mClasses[0] is Class)
                {
                    mClassWithTrueInheritance = 0;
                    bool isArray = mType.IsArray;
                    mType = mClasses[0].DataType;
                    mType.IsArray = isArray;
                }
                // Indirections - the data types will be the same - so leave us as an indirect reference...
                else
                    if (mClasses[0].DataType == mType)
                        mClassWithTrueInheritance = 0;
                    // A Dynamic Array - our type will be "array of <something>", whereas the type of the
                    // class underlying it will simply be "<something>". We check if this is the case here...
                    else
                        if (mType.IsArray)
                        {
                            Datatype t = mClasses[0].DataType;
                            // For a dynamic array, only the element type is compared. An array of
                            // X matches a base class of X.
                            if (t.Value == mType.Value)
                                mClassWithTrueInheritance = 0;
                            else
                                // We should never reach here, indication some form of internal error...
                                mClassWithTrueInheritance = -1;
                        }
                        else
                            mClassWithTrueInheritance = -1; // Inherit the base object...
            }
            else
            {
                // You cannot multiply inherit from objects with true inheritance...
                CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.CannotInheritFinalBaseClasses, ErrorSeverity.Structural,
                    mhItem,
                     mType.ToILString(""), mName);
            }
        }

        /// <summary>
        /// This never rejects a name and always returns true. It only records whether any character
        /// is above 255, in which case the name needs Unicode handling.
        /// </summary>
        bool ValidateIdentifier(string proposedName)
        {
            foreach (char c in proposedName.ToCharArray())
                if (c > 255)
                {
                    mNameIsUnicode = true;
                    break;
                }

            return true;
        }

        public string TrueInheritedClass
        {
            get { return mTrueInheritedClass; }
        }

        public bool NameIsUnicode
        {
            get { return mNameIsUnicode; }
        }

        protected string mTrueInheritedClass = "";

        protected Datatype mType = Datatype.NoneVoid;
        #endregion

        #region Temporary search path code...

        protected static string[] mPathFolders;

        /// <summary>
        /// Searches the PATH folders in order and returns the first match. The split folder list is
        /// cached statically for the rest of the session. Any exception, including an unset PATH,
        /// gives false, and foundPath is left unchanged.
        /// </summary>
        protected bool FindFileInPath(string fileName, ref string foundPath)
        {
            try
            {
                // First time in for a Compile session, we initialize the path...
                if (mPathFolders == null)
                {
                    string path = Environment.GetEnvironmentVariable("path");
                    mPathFolders = path.Split(';');
                }

                // Look for the file...
                foreach (string folder in mPathFolders)
                {
                    if (File.Exists(Path.Combine(folder, fileName)))
                    {
                        foundPath = Path.Combine(folder, fileName);
                        return true;
                    }
                }
            }
            catch
            {
                // Swallow it...
                return false;
            }

            return false;
        }
        #endregion

        #region Debug...

        public override string ToString()
        {
            return "DOM Application: " + mName;
        }

        #endregion
    }
}
