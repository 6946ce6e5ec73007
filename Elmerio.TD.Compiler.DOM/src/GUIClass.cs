/*
 * Represents one window class from the source program as a node in the compiler's document model,
 * and writes it out as IL assembler text through CompilationContext.EmitEngine. A class may list
 * several parents in mClasses. DetermineTrueClassParentIdx picks one of them as the real IL base
 * class and stores its index in mClassWithTrueInheritance. Every other parent is reached through
 * delegation: a field named SAL$<parent>, a delegate constructor that passes down a shared root
 * object, and forwarding methods. The structure pass of Analyze fills mImplementedInterfaces,
 * mDelegateMethodList, mHasStaticVars, mHasMenu and the value-type switching state, and Emit reads
 * all of them, so analysis must run before emission. FindItem, FindAllInheritedItems,
 * GetDelegateInheritedMethods and FindInheritedMessageToUse walk the same parent list, pushing a
 * SAL$ field reference each time the walk crosses into a delegated parent.
 */
using System;
using System.Collections.Generic;

using System.Text;
using System.IO;
using System.Xml;
using System.Reflection.Emit;
using System.Drawing;
using System.Windows.Forms;

using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// Window class node that also acts as a symbol. mClasses holds the resolved parents, and
    /// mClassWithTrueInheritance indexes the one used as the IL base class, or is -1 when no parent
    /// qualifies. Every parent at any other index is reached by delegation through a SAL$ field.
    /// </summary>
    public class GUIClass : GUIBase, ISALDOM, IClass, IContainerSymbol, IGUIClass, IGUISymbol, ISymbol
    {
        // Internal implementation stuff
        private List<String> mImplementedInterfaces = new List<String>();
        /// <summary>
        /// Symbol link set from outside through SideLink. MarkDirty resets it to null.
        /// </summary>
        private ISymbol mSideLink = null;
        private bool mAutoCreated = false;
        /// <summary>
        /// Set during the structure pass of Analyze when a child is a static variable or a function
        /// holding static variables. Emit writes a .cctor only when this is true.
        /// </summary>
        private bool mHasStaticVars = false;
        /// <summary>
        /// Host that FindItem searches after everything else fails, when its searchParent argument
        /// is true. A hit there records an ExtentParent scope switch.
        /// </summary>
        private GUIBase mLinkedGridHost = null;
        /// <summary>
        /// Control this class is bound to. When that control is embedded, LoadClassLinks replaces
        /// the base class list with the base of its embedded source. FindItem treats the control's
        /// name as this class, and ChildSymbols returns the control's symbols.
        /// </summary>
        private Control mLinkedGrid = null;
        /// <summary>
        /// Methods of delegated parents that may need forwarding methods. The list stays null until
        /// the structure pass of Analyze builds it, and EmitDelegateMethods iterates it.
        /// </summary>
        private FoundSymbolInfoList mDelegateMethodList = null;
        /// <summary>
        /// True when this class's datatype differs from its true parent's datatype. In that case
        /// Emit adds the lookup-interface attribute for text boxes and appends the switching
        /// template code.
        /// </summary>
        private bool mSwitchesValuetype = false;
        /// <summary>
        /// Result of GetValuePropertySource. It holds the IL type string of the own type, this
        /// class's FullName, or whatever the true parent reports, and it is empty for types that
        /// are neither controls nor columns.
        /// </summary>
        private String mValuePropertySource = "";
        private FormBase.FormTypes mFormType;
        /// <summary>
        /// Cache for GetAutoClassOfType, created on first use. It holds at most one generated class
        /// per datatype.
        /// </summary>
        private List<GUIClass> mAutoClasses = null;
        /// <summary>
        /// Set once by SetInheritedViaDelegation. It stays true afterwards because nothing in this
        /// class clears it.
        /// </summary>
        private bool mIsInheritedViaDelegation = false;
        /// <summary>
        /// Set in Analyze when a menu child is a named-menu instance or has an EnabledWhen or
        /// CheckedWhen expression.
        /// </summary>
        private bool mNeedsRedrawMenuEvent = false;

        /// <summary>
        /// Both constructors set the base flag mIsSymbol, so every instance is treated as a symbol.
        /// The second constructor also hands the owning node to GUIBase.
        /// </summary>
        public GUIClass()
        {
            mIsSymbol = true;
        }

        public GUIClass(ISALDOM parent)
            : base(parent)
        {
            mIsSymbol = true;
        }

        /// <summary>
        /// Add the name of a class from which this new class directly inherits.  We
        /// postpone doing any symbol table lookups until later, though, because there
        /// may be a forward reference to the class which we don't want to resolve yet.
        /// </summary>
        /// <param name="newBaseClass">Name of a directly-inherited base class.</param>
        public void AddBaseClass(string newBaseClass)
        {
            mBaseClasses.Add(newBaseClass);
        }

        /// <summary>
        /// Looks for a toolbar to embed, searching the inherited side before this class's own
        /// children. Each base class name is resolved through the symbol table. Only a class parent
        /// whose datatype equals this class's type is searched, recursively, and the search returns
        /// true with foundItem set on the first hit.
        /// </summary>
        internal bool FindEmbeddedToolbarSource(ref ISALDOM foundItem)
        {
            for (int i = 0; i < mBaseClasses.Count; i++)
            {
                ISymbol bcSym;

                // A base name the symbol table cannot resolve is reported as a fatal SystemError
                // carrying that name. The loop then moves on to the next base name.
                if (CompilationContext.SymbolTable.FindItem(mBaseClasses[i], out bcSym))
                {
                    if (bcSym.SymbolType == SymbolType.Class)
                    {
                        // Only the first parent with the same datatype is followed. The break
                        // after the recursive call ends the base search whether or not that parent
                        // produced a toolbar, so later same-type parents are never examined.
                        if (bcSym.DataType == mType)
                        {
                            if ((bcSym as GUIClass).FindEmbeddedToolbarSource(ref foundItem))
                                return true;
                            break;
                        }
                    }
                }
                else
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analysis, ErrorCode.SystemError, ErrorSeverity.Fatal, mhItem, mBaseClasses[i]);
                }
            }

            // Reached only when no inherited toolbar was found. The first child that is a Toolbar
            // is returned, and a class with no toolbar child returns false with foundItem
            // untouched.
            foreach (ISALDOM child in mChildren)
            {
                if (child is Toolbar)
                {
                    foundItem = child;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Resolves the base class links through GUIBase, after first replacing the base list for
        /// embedded linked grids. A non-fatal LoadException is swallowed so compilation keeps
        /// going. Any other exception becomes a fatal ClassNotFound error naming this class.
        /// </summary>
        public override void LoadClassLinks()
        {
            try
            {
                if ((mLinkedGrid != null) && (mLinkedGrid.IsEmbedded))
                {
                    // The embedded source's base class replaces every listed base name rather than
                    // being added to them. After this the class has exactly one base entry.
                    mBaseClasses.Clear();
                    mBaseClasses.Add((mLinkedGrid.EmbeddedSource as Control).BaseClass);
                }

                base.LoadClassLinks();
            }
            catch (LoadException le)
            {
                // Only rethrow this if it's fatal, otherwise we can keep going after generating an error message
                if (le.FailureSeverity == ErrorSeverity.Fatal)
                    throw le;
            }
            catch
            {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analysis, ErrorCode.ClassNotFound, ErrorSeverity.Fatal, mhItem, mName);
            }
        }

        /// <summary>
        /// Depth-first search by name through a child list. Menus and Tabs controls are descended
        /// into, other children are only compared by name, and the first match in list order wins.
        /// An empty list, or no match anywhere, returns false and leaves foundItem unchanged.
        /// </summary>
        protected virtual bool FindChild(String childName, ref ISALDOM foundItem, SALDOMList items)
        {
            foreach (ISALDOM item in items)
            {
                if (item.Name == childName)
                {
                    foundItem = item;
                    return true;
                }
                if (item is Menu)
                {
                    if (item.Children.Count > 0)
                    {
                        bool foundIt = FindChild(childName, ref foundItem, item.Children);

                        if (foundIt)
                            return true;
                    }
                }
                else if ((item is Control) && ((item as Control).Type == Datatype.Tabs))
                {
                    if (item.Children.Count > 0)
                    {
                        bool foundIt = FindChild(childName, ref foundItem, item.Children);

                        if (foundIt)
                            return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Marks this class, and recursively every GUIClass parent, as inherited through
        /// delegation.
        /// </summary>
        internal void SetInheritedViaDelegation()
        {
            // The flag is set before the recursion runs. A class reached a second time, whether
            // through a shared parent or a cycle, therefore stops immediately instead of repeating
            // the walk.
            if (!mIsInheritedViaDelegation)
            {
                mIsInheritedViaDelegation = true;

                foreach (ISALDOM cls in mClasses)
                {
                    if (cls is GUIClass)
                    {
                        (cls as GUIClass).SetInheritedViaDelegation();
                    }
                }
            }
        }

        protected override void AnalyzeImageResources()
        {
            // Unused for Windows GUI classes
        }

        /// <summary>
        /// Builds mImplementedInterfaces for the class header. The list starts with the parallel
        /// interfaces of this class and its parents, then adds runtime window interfaces by
        /// datatype ancestry, and ends with the variable lookup interfaces. A type descending from
        /// several of the tested datatypes receives each matching interface.
        /// </summary>
        private void AnalyzeImplementedInterfaces()
        {
            // GetImplementedInterfaces puts this class's own I<name> interface first and then
            // those of the parents, skipping any entry already in the list.
            GetImplementedInterfaces(mImplementedInterfaces);

            if (mType.IsDescendantOf(Datatype.TopLevel))
                mImplementedInterfaces.Add(Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalTopLevelWindow");

            if (mType.IsDescendantOf(Datatype.ParentWindow))
                mImplementedInterfaces.Add(Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalParentWindow");

            if (mType.IsDescendantOf(Datatype.AnyGrid))
                mImplementedInterfaces.Add(Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalGrid");

            if (mType.IsDescendantOf(Datatype.AnyField))
                mImplementedInterfaces.Add(Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalField");

            if (mType.IsDescendantOf(Datatype.Control))
                mImplementedInterfaces.Add(Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalControl");

            // Every window class gets ISalWindow and IMessageable, whatever its datatype.
            mImplementedInterfaces.Add(Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalWindow");
            mImplementedInterfaces.Add(Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.IMessageable");

            // Determine which variable lookup interface to implement here
            if (mType.IsDescendantOf(Datatype.TopLevel))
                mImplementedInterfaces.Add("[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.IVarLookupTopLevel");
            
            // The lookup interfaces follow the same ancestry tests as the window interfaces above.
            // IVarLookupWindow and IVariableLookup are then always appended.
            if (mType.IsDescendantOf(Datatype.ParentWindow))
                mImplementedInterfaces.Add("[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.IVarLookupParent");
            
            if (mType.IsDescendantOf(Datatype.Control))
                mImplementedInterfaces.Add("[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.IVarLookupControl");

            mImplementedInterfaces.Add("[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.IVarLookupWindow");
            mImplementedInterfaces.Add("[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.IVariableLookup");
        }


        /// <summary>
        /// Returns the generated class that switches this class to another value datatype, creating
        /// it on first request. A second call with the same datatype returns the cached instance
        /// and builds nothing new.
        /// </summary>
        internal GUIClass GetAutoClassOfType(Datatype newDatatype)
        {
            if (mAutoClasses == null)
                mAutoClasses = new List<GUIClass>();
            else
            {
                foreach (GUIClass cls in mAutoClasses)
                {
                    if (cls.DataType == newDatatype)
                        return cls;
                }
            }

            // The application creates the new node. CreateValuetypeSwitchingClass then makes this
            // class its only and true parent, and the node takes this class's source handle so
            // errors point at the same item.
            GUIClass newClass = Application.GetApplication().CreateAutoClass();

            newClass.CreateValuetypeSwitchingClass(this, newDatatype);
            newClass.hItem = hItem;
            mAutoClasses.Add(newClass);

            return newClass;
        }

        /// <summary>
        /// Writes the .class header: public or private access from mAccessLevel, the extends clause
        /// and the implements list. It writes no opening brace, because Emit adds it next.
        /// </summary>
        private void EmitDeclaration()
        {
            CompilationContext.EmitEngine.Add(".class " +
                ((mAccessLevel == AccessLevel.PublicAccess) ? "public" : "private") +
                " auto ansi beforefieldinit " + mFullName);

            // mTrueInheritedClass carries a leading kind word, for example "class 'App'.Base", and
            // everything after the first space is kept, giving "'App'.Base". With no space,
            // IndexOf returns -1, so the substring starts at 0 and the whole string is used.
            CompilationContext.EmitEngine.Add("       extends " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1));

            // The first interface goes on the implements line and the rest on indented lines, each
            // followed by a comma except the last. For three entries A, B and C this yields
            // "implements A,", then "B,", then "C". With no entries, no implements line is
            // written.
            for (int i = 0; i < mImplementedInterfaces.Count; i++)
            {
                if (i == 0)
                {
                    CompilationContext.EmitEngine.Add("       implements " +
                        mImplementedInterfaces[i] + ((mImplementedInterfaces.Count > 1) ? "," : ""));
                }
                else
                {
                    CompilationContext.EmitEngine.Add("                  " +
                        mImplementedInterfaces[i] + ((i < mImplementedInterfaces.Count - 1) ? "," : ""));
                }
            }
        }

        /// <summary>
        /// Declares one public field for each delegated parent, named SAL$&lt;parent symbol
        /// name&gt;, skipping the true parent. The .custom line written right after each field
        /// attaches the delegation attribute to that field. EmitDelegateInstantiation stores into
        /// these same names, and the scope switches built by the lookup methods reference them.
        /// </summary>
        private void EmitDelegateParentDefinitions()
        {
            for (int i = 0; i < mClasses.Count; i++)
            {
                if (i != mClassWithTrueInheritance)
                {
                    CompilationContext.EmitEngine.Add("  .field public class " + mClasses[i].FullName + " SAL$" + mClasses[i].SymbolName);
                    CompilationContext.EmitEngine.Add("  .custom instance void [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalDelegationLinkAttribute::.ctor() = ( 01 00 00 00 ) ");
                }
            }
        }

        /// <summary>
        /// Writes the declarations of TabPage children. Emit calls this only for Tabs classes.
        /// </summary>
        private void EmitTabPageDeclarations()
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child is TabPage)
                    (child as TabPage).EmitDeclaration();
            }
        }


        /// <summary>
        /// Writes field declarations for non-embedded direct controls and lets each Toolbar child
        /// write its own control definitions. Embedded controls get no field here.
        /// </summary>
        private void EmitEmbeddedControlDeclarations()
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child is Control)
                {
                    if (!(child as Control).IsEmbedded)
                        (child as Control).EmitDeclaration();
                }
                else if (child is Toolbar)
                {
                    (child as Toolbar).EmitControlDefinitions();
                }
            }
        }

        /// <summary>
        /// Automatically generate a the interface for this windows class, so that we maintain parallel
        /// versions of the interface which can be used in delegation or to avoid circular references.
        /// </summary>
        private void EmitParallelInterface()
        {
            // The interface name uses the same quoted namespace form that GetImplementedInterfaces
            // stores. The string comparison below therefore removes exactly this class's own
            // interface from the implements clause.
            String iFaceName = "'" + Application.Namespace + "'." + Utils.GetILSafeValue("I" + mName);

            CompilationContext.EmitEngine.Add(".class interface public abstract auto ansi " + iFaceName);

            // Follow this emitter with the implements clause
            StringBuilder implementsClause = new StringBuilder();
            foreach (String interfaceSymbol in mImplementedInterfaces)
            {
                // It isn't legal to define that you implement your own interface as an interface (e.g. for circular references)
                if (iFaceName != interfaceSymbol)
                {
                    // Each name is appended with AppendLine, so later commas lead the next line.
                    // Two remaining interfaces A and B give "implements A", then ",B". When every
                    // entry was filtered out, an empty line is emitted instead of a clause.
                    if (implementsClause.Length != 0)
                        implementsClause.Append(",");
                    else
                        implementsClause.Append("       implements ");

                    implementsClause.AppendLine(interfaceSymbol);
                }
            }
            CompilationContext.EmitEngine.Add(implementsClause.ToString());

            // Follow this with the body of the interface itself
            CompilationContext.EmitEngine.Add("{");

            // Follow this emitter by a pass of all properties and methods which are the same thing
            // as a function prototype (that is, IL value back and formal arg declarations)
            foreach (ISALDOM child in mChildren)
            {
                // Only non-message functions become interface signatures, because message handlers
                // are emitted separately by EmitEvents.
                if ((child is Function) && (!(child as Function).IsMessage))
                    (child as Function).EmitInterfaceSignature();
            }

            // Follow this emitter by the body close
            CompilationContext.EmitEngine.Add("} // end of class " + Application.Namespace + ".I" + mName);
        }

        /// <summary>
        /// Emits the grid's OnInitializeColumns override. It instantiates every Column child,
        /// configures its properties and events, stores the column count, and fills a SalColumn
        /// array with the column fields. An EmitException that is not fatal is swallowed, and any
        /// other exception is recorded as a fatal EmitterFailed error for this method.
        /// </summary>
        private void EmitGridInitializeColumns()
        {
            int eltCount = 0;
            int colCount = 0;

            try
            {
                CompilationContext.EmitEngine.Add("  .method public hidebysig virtual instance void ");
                CompilationContext.EmitEngine.Add("          OnInitializeColumns() cil managed");
                CompilationContext.EmitEngine.Add("  {");

                CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);

                foreach (ISALDOM child in mChildren)
                {
                    if (child is Column)
                    {
                        // colCount is incremented before the call, so columns receive 1-based
                        // numbers: for three columns, EmitInstantiation gets 1, 2 and 3.
                        colCount++;
                        (child as Column).EmitInstantiation(colCount);
                        (child as Column).EmitProperties();
                        (child as Column).EmitEventSetup();
                    }
                }

                // Stores the final column count into SalChildGrid.m_intNumColumns on this
                // instance.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, colCount.ToString(), mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld,
                    "int32 " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalChildGrid::m_intNumColumns", mhItem);

                // Allocates a SalColumn array whose length is the column count and stores it in
                // m_SalColumnHandler. With zero columns, an empty array is stored.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, colCount.ToString(), mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newarr,
                    Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalColumn", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld,
                    "class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalColumn[] " +
                    Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalChildGrid::m_SalColumnHandler", mhItem);

                // The second pass reuses the counter as a 0-based array index, so the three
                // columns above land in slots 0, 1 and 2 in child order.
                colCount = 0;
                foreach (ISALDOM child in mChildren)
                {
                    if (child is Column)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld,
                            "class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalColumn[] " +
                            Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalChildGrid::m_SalColumnHandler", mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, colCount.ToString(), mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                        // An embedded column's field is typed by its embedded source's true
                        // inherited class. Other columns use their own true inherited class, so
                        // the field reference matches how each field was declared.
                        if ((child as Column).IsEmbedded)
                        {
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, (child as Column).EmbeddedSource.TrueInheritedClass + " " + child.FullName, mhItem);
                        }
                        else
                        {
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld,
                                child.TrueInheritedClass + " " + child.FullName, mhItem);
                        }
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stelem_Ref, mhItem);

                        colCount++;
                    }
                }

                CompilationContext.EmitEngine.EndMethod(ref eltCount);

                CompilationContext.EmitEngine.Add("  }");
                CompilationContext.EmitEngine.Add("");
            }
            catch (EmitException ee)
            {
                if (ee.FailureSeverity == ErrorSeverity.Fatal)
                    throw ee;
            }
            catch (Exception)
            {
                CompilationContext.ErrorEngine.Add(ErrorPhase.CodeEmission, ErrorCode.EmitterFailed,
                    ErrorSeverity.Fatal, mhItem, mName + "::OnInitializeColumns");
            }
        }

        /// <summary>
        /// Declares fields only for non-embedded Column children, mirroring the skip applied to
        /// embedded controls.
        /// </summary>
        private void EmitGridColumnDeclarations()
        {
            foreach (ISALDOM child in mChildren)
            {
                if ((child is Column) && (!(child as Column).IsEmbedded))
                    (child as Column).EmitDeclaration();
            }
        }

        /// <summary>
        /// Writes the instance fields of the class. The first is SAL$myRoot, typed as this class's
        /// parallel interface. The normal constructor sets it to this and the delegate constructor
        /// sets it to the passed-in root.
        /// </summary>
        private void EmitClassVariables()
        {
            CompilationContext.EmitEngine.Add("  .field private class '" + Application.Namespace + "'." +
                Utils.GetILSafeValue("I" + mName) + " SAL$myRoot");

            foreach (ISALDOM child in mChildren)
            {
                if (child is Variable)
                {
                    // Variables emit their own field declarations. Static variables declared
                    // inside functions are hoisted here as class fields.
                    child.Emit();
                }
                else if (child is Function)
                {
                    // If any static variables, need to be emitted here
                    (child as Function).EmitStaticVariables();
                }
                else if ((child is Toolbar) && (!(child as Toolbar).IsEmbedded))
                {
                    // A non-embedded toolbar is stored in a field named toolbar, typed as
                    // SalToolbar.
                    CompilationContext.EmitEngine.Add(" .field public class " + Utils.GetIL(RuntimeAssembly.Windows) +
                        "Elmerio.TD.Runtime.Windows.SalToolbar toolbar");
                }
            }

            // mHasMenu is set during analysis when the class has a Menu child, so menu fields
            // exist only for classes that own a menu.
            if (mHasMenu)
                EmitMenuFields();
        }

        /// <summary>
        /// Emits every non-message function; message handlers come later from EmitEvents.
        /// Non-auto-created column classes also get the virtual SAL$InitializeColumn method, while
        /// auto-created ones do not.
        /// </summary>
        private void EmitMethods()
        {
            foreach (ISALDOM child in mChildren)
            {
                if ((child is Function) &&
                    // We emit these all at once in a CnM enabled menu bar
                    (!(child as Function).IsMessage))
                    child.Emit();
            }

            // Note that the column class intializer needs to be virtual, so that we can
            // redefine the init method in autocreated columns
            if ((mType.IsDescendantOf(Datatype.Column)) && !AutoCreated)
                EmitColClassInitialize();
        }

        /// <summary>
        /// Emits SAL$InitializeColumn, marked virtual newslot. It pushes the column's title, width
        /// and other defined properties onto this instance through SalColumn setters, and then adds
        /// any list values one at a time.
        /// </summary>
        private void EmitColClassInitialize()
        {
            int colEltCount = 0;

            CompilationContext.EmitEngine.Add("  .method public hidebysig virtual newslot instance void ");
            CompilationContext.EmitEngine.Add("          SAL$InitializeColumn() cil managed");
            CompilationContext.EmitEngine.Add("  {");

            CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);

            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            // The title's IL value is wrapped in double quotes and loaded with ldstr before
            // set_Title is called.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + mProperties[PropertyType.Title].ILValue +
                "\"", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt,
                "instance void " + Utils.GetIL(RuntimeAssembly.Windows) +
                "Elmerio.TD.Runtime.Windows.SalColumn::set_Title(string)", mhItem);

            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            // The width's IL value is loaded with ldc.i8 because SetWidth takes the LongNative IL
            // type.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I8, mProperties[PropertyType.Width].ILValue, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt,
                "instance void " + Utils.GetIL(RuntimeAssembly.Windows) +
                "Elmerio.TD.Runtime.Windows.SalColumn::SetWidth(" +
                Datatype.LongNative.ToILString("", true) + ")", mhItem);

            // Justify, MaxDataLength, Format and Editable are always emitted. Sorted and WordWrap
            // are emitted only when defined, and StringType only on string columns where it is not
            // null.
            mProperties[PropertyType.Justify].EmitAsIL(this);
            mProperties[PropertyType.MaxDataLength].EmitAsIL(this);
            mProperties[PropertyType.Format].EmitAsIL(this);
            mProperties[PropertyType.Editable].EmitAsIL(this);
            if (mProperties.IsDefined(PropertyType.Sorted))
                mProperties[PropertyType.Sorted].EmitAsIL(this);
            if (mProperties.IsDefined(PropertyType.WordWrap))
                mProperties[PropertyType.WordWrap].EmitAsIL(this);
            if ((mType == Datatype.ColumnString) && (mProperties[PropertyType.StringType] != null))
                mProperties[PropertyType.StringType].EmitAsIL(this);

            if (mProperties.IsDefined(PropertyType.ListValues))
            {
                String listValues = mProperties[PropertyType.ListValues].Value;

                if (listValues != null && listValues.Length > 0)
                {
                    // List values are separated by '!'. For example, "Red!Green!Blue" produces
                    // three Add calls, an empty property produces none, and "A!!B" also adds an
                    // empty string between A and B.
                    String[] values = listValues.Split(new Char[] { '!' });
                    foreach (String value in values)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + value + "\"", mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                            "instance int64 " + Utils.GetIL(RuntimeAssembly.Windows) +
                            "Elmerio.TD.Runtime.Windows.SalColumn::Add(string)", mhItem);
                        // SalColumn.Add returns an int64 that nothing uses, so it is popped to
                        // keep the evaluation stack balanced.
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Pop, mhItem);
                    }
                }
            }

            CompilationContext.EmitEngine.EndMethod(ref colEltCount);

            CompilationContext.EmitEngine.Add("  }");
            CompilationContext.EmitEngine.Add("");
        }

        /// <summary>
        /// Writes a forwarding method for each delegated-parent method gathered by Analyze, unless
        /// this class defines a function with the same name and signature. This depends on the
        /// structure pass of Analyze having built mDelegateMethodList.
        /// </summary>
        private void EmitDelegateMethods()
        {
            foreach (FoundSymbolInfo methodInfo in mDelegateMethodList)
            {
                if (!HasFunctionLike(methodInfo.Method as IFunctionSymbol))
                {
                    (methodInfo.Method as Function).EmitAsDelegationMethod(methodInfo.ScopeSwitches);
                }
            }
        }

        /// <summary>
        /// A child counts as overriding when it is a Function whose name equals the other
        /// function's symbol name and whose signatures compare equal.
        /// </summary>
        private bool HasFunctionLike(IFunctionSymbol otherFcn)
        {
            foreach (ISALDOM child in mChildren)
            {
                if ((child is Function) &&
                    (child.Name == otherFcn.SymbolName) &&
                    ((child as IFunctionSymbol).Signature == otherFcn.Signature))
                    return true;
            }

            return false;
        }

        /// <summary>
        /// For each Column child, emits its event handler methods and its user-event method.
        /// </summary>
        private void EmitGridColumnEventMethods()
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child is Column)
                {
                    (child as Column).EmitEventMethods();
                    (child as Column).EmitUserEventMethod();
                }
            }
        }

        /// <summary>
        /// Emits the code that places child controls on the window: plain controls into the
        /// ContentPanel, and non-embedded toolbars into the Form's own Controls collection. It then
        /// pushes tabs and group boxes to the back of the z-order.
        /// </summary>
        private void EmitControlsCollection()
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child is Control)
                {
                    // Note that tab pages and group boxes are handled on tabs
                    if ((!(child as Control).IsOnTab) && (!(child as Control).IsOnNavigator) && (!(child as Control).IsEmbedded))
                    {
                        // Skipped controls are those on a tab, on a navigator, or embedded. The
                        // filter only looks at direct children.
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                            "instance class " + Utils.GetIL(RuntimeAssembly.Windows) +
                            "Elmerio.TD.Runtime.Windows.ContentPanel " +
                            Utils.GetIL(RuntimeAssembly.Windows) + 
                            "Elmerio.TD.Runtime.Windows.SalManagedForm::get_ContentPanelControl()", mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, child.TrueInheritedClass + " " + (child as Control).FullName, mhItem);

                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt,
                            "instance void " + Utils.GetIL(RuntimeAssembly.Windows) +
                            "Elmerio.TD.Runtime.Windows.ContentPanel::AddControl(class [System.Windows.Forms]System.Windows.Forms.Control)", mhItem);
                    }
                }
                else if ((child is Toolbar) && (!(child as Toolbar).IsEmbedded))
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                        "instance class [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection " +
                        "[System.Windows.Forms]System.Windows.Forms.Control::get_Controls()", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld,
                        child.TrueInheritedClass + " " + child.FullName, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt,
                        "instance void [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection::" +
                        "Add(class [System.Windows.Forms]System.Windows.Forms.Control)", mhItem);
                }
            }

            // Without an inherited window class, the content panel itself must be added to the controls
            if (mClassWithTrueInheritance == -1)
            {
                // This adds the ContentPanel returned by get_ContentPanelControl to this form's
                // Controls.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                    "instance class [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection " +
                    "[System.Windows.Forms]System.Windows.Forms.Control::get_Controls()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                    "instance class " + Utils.GetIL(RuntimeAssembly.Windows) +
                    "Elmerio.TD.Runtime.Windows.ContentPanel " +
                    Utils.GetIL(RuntimeAssembly.Windows) +
                    "Elmerio.TD.Runtime.Windows.SalManagedForm::get_ContentPanelControl()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt,
                    "instance void [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection::" +
                    "Add(class [System.Windows.Forms]System.Windows.Forms.Control)", mhItem);
            }

            // We only support Tabs and GroupBoxes on forms.  Since those include tabpages and buttons,
            // we just filter out what we don't need.  Have to take this extra pass through the children
            // so that they are added in the SAL-specified tab order (controls then tabs).
            foreach (ISALDOM child in mChildren)
            {
                if (child is Control)
                {
                    Control childCtrl = child as Control;

                    // Only Tabs and GroupBox controls are sent to the back, so the controls added
                    // earlier stay in front of them.
                    if ((childCtrl.DataType == Datatype.Tabs) || (childCtrl.DataType == Datatype.GroupBox))
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, child.TrueInheritedClass + " " + child.FullName, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt,
                            "instance void [System.Windows.Forms]System.Windows.Forms.Control::SendToBack()", mhItem);
                    }
                }
            }
        }

        /// <summary>
        /// Emits the parameterless instance constructor, or for columns the (ISalGrid, int32)
        /// constructor. In order, it initializes non-static fields, calls the base constructor,
        /// calls InitializeComponent when needed, sets SAL$myRoot to this, creates the delegated
        /// parents, and for Tabs classes creates the tab pages.
        /// </summary>
        private void EmitConstructor()
        {
            int eltCount = 0;

            CompilationContext.EmitEngine.Add("  .method public hidebysig specialname rtspecialname ");
            if (!mType.IsDescendantOf(Datatype.Column))
            {
                CompilationContext.EmitEngine.Add("          instance void  .ctor() cil managed");
            }
            else
            {
                CompilationContext.EmitEngine.Add("          instance void  .ctor(class " +
                    Utils.GetIL(RuntimeAssembly.Windows) +
                    "Elmerio.TD.Runtime.Windows.ISalGrid myParent, int32 myIdx) cil managed");
            }
            CompilationContext.EmitEngine.Add("  {");
            CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);

            // First, initialize any class variables
            foreach (ISALDOM child in mChildren)
            {
                // Field initializers are emitted before the base constructor call, so base
                // constructor code already sees initialized fields of this class.
                if ((child is Variable) &&
                    (!(child as Variable).IsStatic))
                    (child as Variable).EmitInitialization();
            }

            if (!mType.IsDescendantOf(Datatype.Column))
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                    "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::.ctor()", mhItem);
            }
            else
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_2, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                    "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) +
                    "::.ctor(class " + Utils.GetIL(RuntimeAssembly.Windows) +
                    "Elmerio.TD.Runtime.Windows.ISalGrid myParent, int32 myIdx)", mhItem);
            }

            // This condition, Form, MDI or ParentGrid with a Dll target, must stay identical to
            // the one in Emit that writes InitializeComponent. Otherwise the emitted call refers
            // to a method that does not exist.
            if (mType == Datatype.Form || mType == Datatype.MDI || mType == Datatype.ParentGrid)
            {
                if (CompilationContext.CompileTarget == CompileTarget.Dll)
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void " + mFullName + "::InitializeComponent()", 0);
                }
            }

            // In a directly constructed object, the root used for class variable access is the
            // object itself.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, "class '" + Application.Namespace + "'." +
                Utils.GetILSafeValue("I" + mName) + " " + mFullName + "::SAL$myRoot", mhItem);

            // Passing true makes each delegated parent receive this object as its alternate root.
            EmitDelegateInstantiation(true);
            if (mType == Datatype.Tabs)
            {
                if (CompilationContext.CompileTarget == CompileTarget.Dll)
                {
                    EmitTabPageInstantiations();
                }
            }
            
            CompilationContext.EmitEngine.EndMethod(ref eltCount);

            CompilationContext.EmitEngine.Add("  } // end of method " + mName + ".ctor");
        }

        /// <summary>
        /// The stub class's only constructor calls the base parameterless constructor and does
        /// nothing else.
        /// </summary>
        private void EmitStubConstructor()
        {
            int eltCount = 0;

            CompilationContext.EmitEngine.Add("  .method public hidebysig specialname rtspecialname ");
            CompilationContext.EmitEngine.Add("          instance void  .ctor() cil managed");
            CompilationContext.EmitEngine.Add("  {");
            CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);

            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::.ctor()", mhItem);

            CompilationContext.EmitEngine.EndMethod(ref eltCount);

            CompilationContext.EmitEngine.Add("  } // end of method " + mName + ".ctor");
        }

        /// <summary>
        /// Emits the constructor used when this class is itself a delegated parent. It takes the
        /// outer object's root as an extra argument. Non-column classes see the root as argument 1,
        /// while column classes see the grid as 1, the index as 2 and the root as 3.
        /// </summary>
        private void EmitDelegateConstructor()
        {
            int eltCount = 0;

            CompilationContext.EmitEngine.Add("  .method public hidebysig specialname rtspecialname ");
            if (!mType.IsDescendantOf(Datatype.Column))
            {
                CompilationContext.EmitEngine.Add("          instance void  .ctor(class '" + Application.Namespace + "'." +
                    Utils.GetILSafeValue("I" + mName) + " alternateRoot) cil managed");
            }
            else
            {
                CompilationContext.EmitEngine.Add("          instance void  .ctor(class " +
                    Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalGrid myParent, int32 myIdx, class " +
                    "'" + Application.Namespace + "'." + Utils.GetILSafeValue("I" + mName) + " alternateRoot) cil managed");
            }
            CompilationContext.EmitEngine.Add("  {");
            CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);

            // First, initialize any class variables
            foreach (ISALDOM child in mChildren)
            {
                if ((child is Variable) &&
                    (!(child as Variable).IsStatic))
                    (child as Variable).EmitInitialization();
            }

            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            // When there is no true parent, or the true parent is an ExternalClass, the base's
            // ordinary constructor is called. Otherwise the base's delegate constructor is called
            // and the same root is passed down, typed as the true parent's parallel interface.
            if (mClassWithTrueInheritance == -1 || mClasses[mClassWithTrueInheritance] is ExternalClass)
            {
                if (!mType.IsDescendantOf(Datatype.Column))
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                        "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::.ctor()", mhItem);
                }
                else
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_2, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                        "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) +
                        "::.ctor(class " + Utils.GetIL(RuntimeAssembly.Windows) +
                        "Elmerio.TD.Runtime.Windows.ISalGrid myParent, int32 myIdx)", mhItem);
                }
            }
            else
            {
                if (!mType.IsDescendantOf(Datatype.Column))
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                        "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) +
                        "::.ctor(class '" + Application.Namespace + "'.'I" + mClasses[mClassWithTrueInheritance].SymbolName + "')", mhItem);
                }
                else
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_2, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_3, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                        "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) +
                        "::.ctor(class " + Utils.GetIL(RuntimeAssembly.Windows) +
                        "Elmerio.TD.Runtime.Windows.ISalGrid myParent, int32 myIdx, class " +
                        "'" + Application.Namespace + "'.'I" + mClasses[mClassWithTrueInheritance].SymbolName + "')", mhItem);
                }
            }

            // Set the accessor for class variables to reference the SAL root
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            // The root argument, argument 1 or argument 3 by the numbering above, replaces this as
            // SAL$myRoot.
            if (!mType.IsDescendantOf(Datatype.Column))
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1, mhItem);
            }
            else
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_3, mhItem);
            }
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, "class '" + Application.Namespace + "'." +
                Utils.GetILSafeValue("I" + mName) + " " + mFullName + "::SAL$myRoot", mhItem);

            // The stored root is also handed to SetAltRoot. The method is looked up on the TextBox
            // runtime type, on the Column runtime type, or on the true inherited class, in that
            // order of checks.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class '" + Application.Namespace + "'." +
                Utils.GetILSafeValue("I" + mName) + " " + mFullName + "::SAL$myRoot", mhItem);
            if (mType.IsDescendantOf(Datatype.TextBox))
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                    "instance void " + Datatype.TextBox.ToILString("") + "::SetAltRoot(" + Datatype.AnyWindow.ToILString("") + ")", mhItem);
            }
            else if (mType.IsDescendantOf(Datatype.Column))
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                    "instance void " + Datatype.Column.ToILString("") + "::SetAltRoot(" + Datatype.AnyWindow.ToILString("") + ")", mhItem);
            }
            else
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                    "instance void " + mTrueInheritedClass + "::SetAltRoot(" + Datatype.AnyWindow.ToILString("") + ")", mhItem);
            }
            // Passing false makes the nested delegated parents receive the same outer root instead
            // of this object.
            EmitDelegateInstantiation(false);
            if (mType == Datatype.Tabs)
            {
                if (CompilationContext.CompileTarget == CompileTarget.Dll)
                {
                    EmitTabPageInstantiations();
                }
            }

            CompilationContext.EmitEngine.EndMethod(ref eltCount);

            CompilationContext.EmitEngine.Add("  } // end of method " + mName + ".ctor");
        }

        /// <summary>
        /// For each non-embedded TabPage child, creates the page, stores it in its field, sets its
        /// Name to the child's name, and adds it to this control. The Dll target calls Windows
        /// Forms Control members. The other targets call PresentationFramework members and pop the
        /// int32 returned by ItemCollection.Add.
        /// </summary>
        private void EmitTabPageInstantiations()
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child is TabPage && !(child as TabPage).IsEmbedded)
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj,
                        "instance void " + child.TrueInheritedClass + "::.ctor()", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld,
                        child.TrueInheritedClass + " " + child.FullName, mhItem);

                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld,
                        child.TrueInheritedClass + " " + child.FullName, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr,
                        "\"" + child.Name + "\"", mhItem);
                    if (CompilationContext.CompileTarget == CompileTarget.Dll)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt,
                            "instance void [System.Windows.Forms]System.Windows.Forms.Control::set_Name(string)", mhItem);
                    }
                    else
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt,
                            "instance void [PresentationFramework]System.Windows.FrameworkElement::set_Name(string)", mhItem);
                    }
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    if (CompilationContext.CompileTarget == CompileTarget.Dll)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt,
                            "instance class [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection " +
                            "[System.Windows.Forms]System.Windows.Forms.Control::get_Controls()", mhItem);
                    }
                    else
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt,
                            "instance class [PresentationFramework]System.Windows.Controls.ItemCollection " +
                            "[Elmerio.TD.Runtime.Wpf.Emulation]Elmerio.TD.Runtime.Wpf.Emulation.TabControl::get_TabPages()", mhItem);
                    }

                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld,
                        child.TrueInheritedClass + " " + child.FullName, mhItem);

                    if (CompilationContext.CompileTarget == CompileTarget.Dll)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt,
                            "instance void [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection::" +
                            "Add(class [System.Windows.Forms]System.Windows.Forms.Control)", mhItem);
                    }
                    else
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt,
                            "instance int32 [PresentationFramework]System.Windows.Controls.ItemCollection::Add(object)", mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Pop, mhItem);
                    }
                }
            }
        }

        /// <summary>
        /// Emits the static constructor. It initializes static class variables and lets each
        /// function initialize its hoisted static variables. Emit calls it only when mHasStaticVars
        /// is true.
        /// </summary>
        private void EmitSharedConstructor()
        {
            int eltCount = 0;

            CompilationContext.EmitEngine.Add("  .method private hidebysig specialname rtspecialname ");
            CompilationContext.EmitEngine.Add("          static void  .cctor() cil managed");
            CompilationContext.EmitEngine.Add("  {");
            CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);

            // First, initialize the static class variables
            foreach (ISALDOM child in mChildren)
            {
                if ((child is Variable) &&
                    ((child as Variable).IsStatic))
                    (child as Variable).EmitInitialization();
                else if (child is Function)
                    (child as Function).EmitStaticVarInitialization();
            }

            CompilationContext.EmitEngine.EndMethod(ref eltCount);

            CompilationContext.EmitEngine.Add("  } // end of method " + mName + ".cctor");
        }

        /// <summary>
        /// For each delegated parent, constructs the parent through its delegate constructor and
        /// stores it in the parent's SAL$ field. direct is true from the ordinary constructor,
        /// which passes this as the root; it is false from the delegate constructor, which forwards
        /// the root it received.
        /// </summary>
        private void EmitDelegateInstantiation(bool direct)
        {
            for (int i = 0; i < mClasses.Count; i++)
            {
                if (i != mClassWithTrueInheritance)
                {
                    // This first ldarg.0 is the target object for the stfld below. The arguments
                    // loaded after it feed newobj.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0);
                    // In a direct constructor, a column parent also receives this constructor's
                    // arguments 1 and 2, grid and index, before the root.
                    if (direct)
                    {
                        if (mClasses[i].DataType.IsDescendantOf(Datatype.Column))
                        {
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_2);
                        }
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0);
                    }
                    else
                    {
                        // In a delegate constructor, a column parent takes grid, index and root
                        // from arguments 1 to 3. Otherwise the root is argument 1 for non-column
                        // classes and argument 3 for column classes.
                        if (mClasses[i].DataType.IsDescendantOf(Datatype.Column))
                        {
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_2);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_3);
                        }
                        else if (!mType.IsDescendantOf(Datatype.Column))
                        {                            
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1);
                        }
                        else
                        {
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_3);
                        }
                    }
                    // Column parents are built with the three-argument delegate constructor, and
                    // all others with the one-argument root constructor.
                    if (mClasses[i].DataType.IsDescendantOf(Datatype.Column))
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj,
                            "instance void " + mClasses[i].FullName + "::.ctor(class " +
                            Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalGrid myParent, int32 myIdx, class " +
                            Application.Namespace + ".I" + mClasses[i].SymbolName + ")", mhItem);
                    }
                    else
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj,
                            "instance void " + mClasses[i].FullName + "::.ctor(class '" + Application.Namespace + "'." +
                            Utils.GetILSafeValue("I" + mClasses[i].SymbolName) + ")", mhItem);
                    }
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld,
                        "class " + mClasses[i].FullName +
                        " " + mFullName + "::SAL$" + mClasses[i].SymbolName, mhItem);
                }
            }
        }

        /// <summary>
        /// Emits InitializeComponent, the Windows Forms setup method. First every Control and
        /// Toolbar child is instantiated and the menu bar is created. A second pass then sets
        /// properties and events on controls, toolbars and columns, so the setup code can refer to
        /// any sibling that already exists. Menu setup and EmitControlsCollection follow. When the
        /// class has a menu, MainMenu1 is finally assigned to Form.Menu.
        /// </summary>
        private void EmitInitializeComponent()
        {
            int eltCount = 0;

            CompilationContext.EmitEngine.Add("  .method private hidebysig instance void ");
            CompilationContext.EmitEngine.Add("          InitializeComponent() cil managed");
            CompilationContext.EmitEngine.Add("  {");
            CompilationContext.EmitEngine.Add("  .locals init ([0] class [System]System.ComponentModel.ComponentResourceManager resources,");
            CompilationContext.EmitEngine.Add("            [1] class [System.Windows.Forms]System.Windows.Forms.Control[] CS$0$0000)");

            CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);

            // First instantiate all the objects
            foreach (ISALDOM child in mChildren)
            {
                if (child is Control)
                {
                    (child as Control).EmitInstantiation();
                }
                else if (child is Toolbar)
                {
                    (child as Toolbar).EmitInstantations();
                    (child as Toolbar).EmitControlCollection();
                }
            }

            // Instantiate the menu bar here
            if (mHasMenu)
                EmitMenuInitialization();

            // Now set all the properties on the objects
            foreach (ISALDOM child in mChildren)
            {
                if (child is Control)
                {
                    (child as Control).EmitProperties();
                    (child as Control).EmitEventSetup();
                    (child as Control).EmitUserEventSetup();
                }
                else if (child is Toolbar)
                {
                    (child as Toolbar).EmitControlProperties();
                    (child as Toolbar).EmitControlEventSetup();
                }
                else if (child is Column)
                {
                    (child as Column).EmitEventSetup();
                    (child as Column).EmitUserEventSetup();
                }
            }

            if (mHasMenu)
                EmitMenuSetup();

            EmitControlsCollection();

            if (mHasMenu)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld,
                    "class [Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.MainMenu " + mFullName + "::MainMenu1", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                    "instance void [System.Windows.Forms]System.Windows.Forms.Form::set_Menu(class " +
                    "[System.Windows.Forms]System.Windows.Forms.MainMenu)", mhItem);
            }

            CompilationContext.EmitEngine.EndMethod(ref eltCount);

            CompilationContext.EmitEngine.Add("  } // end of method " + mName + "::InitializeComponent");
            CompilationContext.EmitEngine.Add("");
        }

        /// <summary>
        /// Emits the class's user-event method, then every message function, which EmitMethods and
        /// the interface skip.
        /// </summary>
        private void EmitEvents()
        {
            EmitUserEventMethod();

            // Next, do the Windows events that the user is to respond to
            foreach (ISALDOM child in mChildren)
            {
                if (child is Function && (child as Function).IsMessage)
                {
                    child.Emit();
                }
            }
        }

        /// <summary>
        /// Emits event wiring for an embedded control named sControlName. It walks this class and
        /// then the chain of first-listed parents. The shared messages list records each event name
        /// once, and all user messages share the single key "UserEvent". Because this class is
        /// processed before its parents, a handler defined lower in the hierarchy blocks the same
        /// event from a parent.
        /// </summary>
        public void EmitEmbeddedXAMLEventSetup(String sControlName, IList<String> messages)
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child is Control && sControlName == child.Name)
                {
                    foreach (ISALDOM function in child.Children)
                    {
                        if (function is Function)
                        {
                            Function msg = function as Function;

                            if (msg.IsMessage)
                            {
                                if (!msg.IsUserMessage)
                                {
                                    // An event already in messages is skipped, so each event is
                                    // wired at most once across the whole recursive walk.
                                    if (!messages.Contains(msg.EventName))
                                    {
                                        msg.EmitEventSetup(true);
                                        messages.Add(msg.EventName);
                                    }
                                }
                                else
                                {
                                    // Any number of user messages on the control leads to one
                                    // EmitUserEventSetup call, guarded by the "UserEvent" entry.
                                    if (!messages.Contains("UserEvent"))
                                    {
                                        (child as GUIBase).EmitUserEventSetup();
                                        messages.Add("UserEvent");
                                    }
                                }
                            }
                        }
                    }
                }
            }

            // Recursively process all parent classes (which may need EmbeddedSource assignment)
            if (mClasses.Count > 0)
            {
                // Only mClasses[0] is followed, which may not be the parent at
                // mClassWithTrueInheritance. Non-GUIClass first parents end the walk.
                if (mClasses[0] is GUIClass)
                    (mClasses[0] as GUIClass).EmitEmbeddedXAMLEventSetup(sControlName, messages);
            }
        }

        /// <summary>
        /// Same walk as EmitEmbeddedXAMLEventSetup, but it matches Column children and passes the
        /// target column to each message's embedded column setup.
        /// </summary>
        internal void EmitEmbeddedColumnEventSetup(String sControlName, IList<String> messages, ISALDOM column)
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child is Column && sControlName == child.Name)
                {
                    foreach (ISALDOM function in child.Children)
                    {
                        if (function is Function)
                        {
                            Function msg = function as Function;

                            if (msg.IsMessage)
                            {
                                if (!msg.IsUserMessage)
                                {
                                    if (!messages.Contains(msg.EventName))
                                    {
                                        msg.EmitEmbeddedColumnEventSetup(column);
                                        messages.Add(msg.EventName);
                                    }
                                }
                                else
                                {
                                    if (!messages.Contains("UserEvent"))
                                    {
                                        (child as GUIBase).EmitUserEventSetup();
                                        messages.Add("UserEvent");
                                    }
                                }
                            }
                        }
                    }
                }
            }

            // Recursively process all parent classes (which may need EmbeddedSource assignment)
            if (mClasses.Count > 0)
            {
                if (mClasses[0] is GUIClass)
                    (mClasses[0] as GUIClass).EmitEmbeddedColumnEventSetup(sControlName, messages, column);
            }
        }

        /// <summary>
        /// Same walk again, but instead of emitting IL it writes XAML attributes on the current
        /// writer element: event name mapped to handler method name. User messages map to
        /// "&lt;control name&gt;_UserEvent".
        /// </summary>
        public void EmitEmbeddedXAMLEvent(String sControlName, IList<String> messages)
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child is Control && sControlName == child.Name)
                {
                    foreach (ISALDOM function in child.Children)
                    {
                        if (function is Function)
                        {
                            Function msg = function as Function;

                            if (msg.IsMessage)
                            {
                                if (!msg.IsUserMessage)
                                {
                                    if (!messages.Contains(msg.EventName))
                                    {
                                        XamlEngine.Instance.Writer.WriteAttributeString(msg.EventName, msg.EventMethodName);
                                        messages.Add(msg.EventName);
                                    }
                                }
                                else
                                {
                                    if (!messages.Contains("UserEvent"))
                                    {
                                        XamlEngine.Instance.Writer.WriteAttributeString("UserEvent", sControlName + "_UserEvent");
                                        messages.Add("UserEvent");
                                    }
                                }
                            }
                        }
                    }
                }
            }

            // Recursively process all parent classes (which may need EmbeddedSource assignment)
            if (mClasses.Count > 0)
            {
                if (mClasses[0] is GUIClass)
                    (mClasses[0] as GUIClass).EmitEmbeddedXAMLEvent(sControlName, messages);
            }
        }

        /// <summary>
        /// Writes event methods for each Control child and event code for each Toolbar child. Emit
        /// calls this only for forms, MDI windows and parent grids.
        /// </summary>
        private void EmitFormControlEventMethods()
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child is Control)
                {
                    (child as Control).EmitEventMethods();
                    (child as Control).EmitUserEventMethod();
                }
                else if (child is Toolbar)
                {
                    (child as Toolbar).EmitControlEvents();
                }
            }
        }

        /// <summary>
        /// Appends IL text from a resource template chosen by target value type, for DateTime,
        /// Decimal and String text boxes or columns. Any other type returns without output.
        /// Placeholders are replaced per line before the line is emitted, and the template is read
        /// until ReadLine returns null.
        /// </summary>
        private void EmitValuetypeSwitchingLogic()
        {
            StringReader messageLogic = null;
            String codeLine;
            Boolean reachedEndOfText = false;

            String controlTypeStr = "";
            if (mType.IsDescendantOf(Datatype.Column))
                controlTypeStr = "SalColumn";
            else
                controlTypeStr = "SalTextBox";

            if ((mType == Datatype.TextBoxDateTime) || (mType == Datatype.ColumnDateTime))
            {
                messageLogic = new StringReader(Elmerio.TD.Compiler.DOM.Resources.Valuetype_Switch_ToDateTime);
            }
            else if ((mType == Datatype.TextBoxDecimal) || (mType == Datatype.ColumnDecimal))
            {
                messageLogic = new StringReader(Elmerio.TD.Compiler.DOM.Resources.Valuetype_Switch_ToDecimal);
            }
            else if ((mType == Datatype.TextBoxString) || (mType == Datatype.ColumnString))
            {
                messageLogic = new StringReader(Elmerio.TD.Compiler.DOM.Resources.Valuetype_Switch_ToString);
            }
            else
                return;

            while (!reachedEndOfText)
            {
                codeLine = messageLogic.ReadLine();

                if (codeLine == null)
                {
                    reachedEndOfText = true;
                    continue;
                }

                // Each placeholder is replaced by plain substring substitution. A line with no
                // placeholders is emitted unchanged.
                codeLine = codeLine.Replace("<NAMESPACE>", Application.Namespace);
                codeLine = codeLine.Replace("<CLASS-NAME>", mName);
                codeLine = codeLine.Replace("<CONTROL-TYPE>", controlTypeStr);
                codeLine = codeLine.Replace("$WIN_ASSEMBLY$", Utils.GetIL(RuntimeAssembly.Windows));
                codeLine = codeLine.Replace("$NUM_ASSEMBLY$", "[Elmerio.TD.Runtime.NumberDate]");
                codeLine = codeLine.Replace("$WIN_NS$", "Elmerio.TD.Runtime.Windows");
                codeLine = codeLine.Replace("$NUM_NS$", "Elmerio.TD.Runtime.SalSystem");

                CompilationContext.EmitEngine.Add(codeLine);
            }

            messageLogic.Close();
        }

        /// <summary>
        /// Emits the body that refreshes menu state. For each unnamed menu child that is not a
        /// named-menu instance, it emits enable and check expressions through set_Enabled and
        /// set_Checked. For a named-menu instance it calls ResetEnabled on the menu's field
        /// instead.
        /// </summary>
        internal void EmitRedrawMenuBarEvent()
        {
            foreach (ISALDOM child in mChildren)
            {
                // Menus flagged IsNamedMenu are skipped entirely. Only menus placed in this class
                // are refreshed.
                if (child is Menu && !(child as Menu).IsNamedMenu)
                {
                    Menu childMenu = child as Menu;

                    if (!childMenu.IsNamedMenuInstance)
                    {
                        if (childMenu.EnabledWhen != null)
                            childMenu.EmitPopupEventCodeBody(childMenu, childMenu.EnabledWhen.CodeLineExpression, "set_Enabled", false);
                        if (childMenu.CheckedWhen != null)
                            childMenu.EmitPopupEventCodeBody(childMenu, childMenu.CheckedWhen.CodeLineExpression, "set_Checked", false);
                    }
                    else
                    {
                        // Refresh all the values on the embedded menu
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, childMenu.TrueInheritedClass + " " + childMenu.FullName, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                            "instance void " + childMenu.TrueInheritedClass.Substring(5) + "::ResetEnabled()", mhItem);
                    }
                }
            }
        }

        /// <summary>
        /// Only variables, controls, functions, columns, toolbars, menus and tab pages may be
        /// children. Any other node is rejected.
        /// </summary>
        protected override bool IsValidChild(ISALDOM newChild)
        {
            if ((newChild is Variable) ||
                (newChild is Control) ||
                (newChild is Function) ||
                (newChild is Column) ||
                (newChild is Toolbar) ||
                (newChild is Menu) ||
                (newChild is TabPage))
                return true;

            return false;
        }

        /// <summary>
        /// Writes the class as a Class element. The opening tag carries the name and datatype, then
        /// come the properties, each child through its own Save, and the closing tag.
        /// </summary>
        internal override void Save(StreamWriter saveFile)
        {
            saveFile.WriteLine("<Class name=\"" + mName + "\" Datatype=\"" + DataType.ToSALString() + "\">");

            mProperties.Save(saveFile);

            foreach (SALDOMBase child in mChildren)
            {
                child.Save(saveFile);
            }

            saveFile.WriteLine("</Class>");
        }

        /// <summary>
        /// Chooses which parent becomes the IL base class and may adopt that parent's datatype.
        /// With no parents the index is -1. With one parent, that parent is used only if its
        /// datatype matches or is in the compatible pairs listed. With several parents, the
        /// matching parent with the highest score wins.
        /// </summary>
        protected override void DetermineTrueClassParentIdx()
        {
            int classRawInheritanceScore;
            int maxInheritanceScore = 0;
            int trueClassParentIdx = -1;

            // An empty class is legal, albeit somewhat silly
            if (mClasses.Count == 0)
            {
                mClassWithTrueInheritance = -1;
                return;
            }

            // Even though a singleton class isn't semantically correct, it's sometimes semi-legal in SAL,
            // and we don't want to lose additional information that the sole parent define, so
            // we return the lone entry.
            if (mClasses.Count == 1)
            {
                // A single parent is accepted when its datatype equals this class's type, or when
                // TreeView stands in for List, or when Graph, ProgressBar or Spinner stand in for
                // UnknownControl. Anything else leaves the class with no true parent.
                if ((mClasses[0].DataType == mType) ||
                    ((mClasses[0].DataType == Datatype.TreeView) && (mType == Datatype.List)) ||
                    ((mClasses[0].DataType == Datatype.Graph) && (mType == Datatype.UnknownControl)) ||
                    ((mClasses[0].DataType == Datatype.ProgressBar) && (mType == Datatype.UnknownControl)) ||
                    ((mClasses[0].DataType == Datatype.Spinner) && (mType == Datatype.UnknownControl)))
                {
                    mClassWithTrueInheritance = 0;
                    // Adopting the parent's type turns, for example, an UnknownControl class with
                    // a Graph parent into a Graph class.
                    mType = mClasses[0].DataType;
                }
                else
                    mClassWithTrueInheritance = -1;

                return;
            }

            // Otherwise, this is a semi-legal (e.g. as composition, AKA multiple inheritance) class.  We choose
            // the class which derives from GUIClass (as opposed to external IL-only classes), but this is
            // because we have different logic for delegating to each.
            for (int i = 0; i < mClasses.Count; i++)
            {
                // With several parents, VisList is also accepted for List, which the single-parent
                // case does not allow.
                if ((mClasses[i].DataType == mType) ||
                    ((mClasses[i].DataType == Datatype.VisList) && (mType == Datatype.List)) ||
                    ((mClasses[i].DataType == Datatype.TreeView) && (mType == Datatype.List)) ||
                    ((mClasses[i].DataType == Datatype.Graph) && (mType == Datatype.UnknownControl)) ||
                    ((mClasses[i].DataType == Datatype.ProgressBar) && (mType == Datatype.UnknownControl)) ||
                    ((mClasses[i].DataType == Datatype.Spinner) && (mType == Datatype.UnknownControl)))
                {
                    // An ExternalClass scores 1000 and a GUIClass 100, so a matching external
                    // parent wins over a matching GUIClass. A matching parent of any other kind
                    // scores 0 and never exceeds the starting maximum of 0, so it is not chosen.
                    classRawInheritanceScore = 0;

                    if (mClasses[i] is GUIClass)
                        classRawInheritanceScore += 100;

                    if (mClasses[i] is ExternalClass)
                        classRawInheritanceScore += 1000;

                    // The comparison is strict, so among equal scores the earliest parent in
                    // mClasses wins.
                    if (classRawInheritanceScore > maxInheritanceScore)
                    {
                        trueClassParentIdx = i;
                        maxInheritanceScore = classRawInheritanceScore;
                    }
                }
            }

            // When no parent matched, the index stays -1 and mType keeps its declared value.
            mClassWithTrueInheritance = trueClassParentIdx;
            if (mClassWithTrueInheritance != -1)
                mType = mClasses[trueClassParentIdx].DataType;
        }

        /// <summary>
        /// Sums this class's own Size(false) and the complexity of every parent, GUIClass or plain
        /// Class, recursively. A parent reached along two paths is counted once per path.
        /// </summary>
        internal int MeasureComplexity()
        {
            int totalSize = 0;

            totalSize = Size(false);

            foreach (SALDOMBase cls in mClasses)
            {
                if (cls is GUIClass)
                    totalSize += (cls as GUIClass).MeasureComplexity();
                else if (cls is Class)
                    totalSize += (cls as Class).MeasureComplexity();
            }

            return totalSize;
        }

        public override string ToString()
        {
            return DataType.ToSALString() + " Class DOM object: " + mName;
        }

        /// <summary>
        /// Determines which type supplies this control's value. Controls and columns with no true
        /// parent report their own IL type string. Those whose type differs from the true parent's
        /// type switch value types and report their own FullName. Those with the same type defer to
        /// a GUIClass true parent. All other classes report an empty string.
        /// </summary>
        internal void GetValuePropertySource(ref String sourceStr)
        {
            if (mType.IsDescendantOf(Datatype.Control) || mType.IsDescendantOf(Datatype.Column))
            {
                if (mClassWithTrueInheritance == -1)
                {
                    sourceStr = mType.ToILString("", false);
                    return;
                }

                // A type mismatch marks the class as switching value types, for example a class
                // built by CreateValuetypeSwitchingClass whose type was set to the new datatype.
                // For a text box, the matching lookup interface is appended once to
                // mImplementedInterfaces.
                if (mType != mClasses[mClassWithTrueInheritance].DataType)
                {
                    mSwitchesValuetype = true;
                    sourceStr = FullName;

                    if (mType.IsDescendantOf(Datatype.TextBox))
                    {
                        // Before we go much further, check/add the value switching interface for text boxes
                        String valLookupInterface = ValueSwitchLookupInterface;
                        // The Contains check prevents a second copy when this runs again. A null
                        // interface, for types without a mapping, is never added.
                        if ((valLookupInterface != null) && (!mImplementedInterfaces.Contains(valLookupInterface)))
                            mImplementedInterfaces.Add(valLookupInterface);
                    }
                }
                else
                {
                    // It's a straight transition, so we just pass down the variable which will
                    // eventually be the source of the lookup
                    if (mClasses[mClassWithTrueInheritance] is GUIClass)
                        (mClasses[mClassWithTrueInheritance] as GUIClass).GetValuePropertySource(ref sourceStr);
                }
            }
            else
                sourceStr = "";
        }

        /// <summary>
        /// Returns true when this class has a Control child, or a Toolbar child with at least one
        /// child of its own. Otherwise it checks every GUIClass parent recursively, delegated ones
        /// included.
        /// </summary>
        internal Boolean HasOrInheritsControls()
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child is Control)
                    return true;
                else if ((child is Toolbar) && (child.Children.Count > 0))
                    return true;
            }

            foreach (ISymbol cls in mClasses)
            {
                if ((cls is GUIClass) && ((cls as GUIClass).HasOrInheritsControls()))
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Follows only the true-inheritance chain and returns true at the first GUIClass ancestor
        /// that has a menu. Delegated parents are not consulted.
        /// </summary>
        internal Boolean InheritsMenu()
        {
            if ((mClassWithTrueInheritance != -1) && (mClasses[mClassWithTrueInheritance] is GUIClass))
            {
                if ((mClasses[mClassWithTrueInheritance] as GUIClass).HasMenu)
                    return true;

                return (mClasses[mClassWithTrueInheritance] as GUIClass).InheritsMenu();
            }

            return false;
        }

        /// <summary>
        /// Finds the class that first defines a control with the same name as childToFind, setting
        /// originItem to it. Only non-embedded controls count here. Toolbars are asked in turn, and
        /// then every GUIClass parent except those of datatype GeneralWindow.
        /// </summary>
        public bool DefinesEmbeddedItem(ISALDOM childToFind, ref ISALDOM originItem)
        {
            foreach (ISALDOM child in mChildren)
            {
                if ((child is Control) && (!(child as Control).IsEmbedded))
                {
                    if (child.Name == childToFind.Name)
                    {
                        originItem = child;
                        return true;
                    }
                }
                else if ((child is Toolbar) &&
                    ((child as Toolbar).DefinesEmbeddedItem(childToFind, ref originItem)))
                    return true;
            }

            foreach (ISymbol parentCls in mClasses)
            {
                if ((parentCls is GUIClass) && (parentCls.DataType != Datatype.GeneralWindow) && ((parentCls as GUIClass).DefinesEmbeddedItem(childToFind, ref originItem)))
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Used by a datatype transform (e.g. the SAL language-provided constructs ColumnToString and StringToColumn) to alter the type of the column in an effective way.
        /// </summary>
        /// <param name="parentClass"></param>
        /// <param name="newType"></param>
        internal void CreateValuetypeSwitchingClass(ISymbol parentClass, Datatype newType)
        {
            // The name is built from the parent's symbol name, an underscore and the target value
            // type's source-language name. It is made unique by the application and every "/" is
            // removed before the IL full name is derived from it.
            mName = Application.GetApplication().GetUniqueClassName(
                parentClass.SymbolName + "_" + newType.GetValueType().ToSALString()).Replace("/", "");
            SetFullName();

            // The type is set directly to the requested datatype, which differs from the parent's.
            // That difference is what later makes GetValuePropertySource treat the class as
            // switching value types.
            mType = newType;

            // This is the only base class of the newly-created class
            mClasses.Add(parentClass);
            // The parent becomes both the only entry and the true parent, so mTrueInheritedClass
            // is "class " followed by the parent's full name.
            mClassWithTrueInheritance = 0;
            mTrueInheritedClass = "class " + mClasses[mClassWithTrueInheritance].FullName;
        }

        /// <summary>
        /// Full names are the quoted application namespace plus the IL-safe class name, for example
        /// 'App'.MyForm. Every field, constructor and method reference emitted here uses this form.
        /// </summary>
        protected override void SetFullName()
        {
            mFullName = "'" + Application.Namespace + "'." + Utils.GetILSafeValue(mName);
        }


        /// <summary>
        /// Structure-scope work runs only when scope is Structure, and base.Analyze runs for every
        /// scope. A non-fatal AnalyzeException is swallowed, and any other exception becomes a
        /// fatal SystemError carrying the exception message.
        /// </summary>
        public override void Analyze(AnalyzeScope scope)
        {
            try
            {
                if (scope == AnalyzeScope.Structure)
                {
                    for (int i = 0; i < mClasses.Count; i++)
                    {
                        // Each ExternalClass parent must be implemented, or a fatal
                        // ExternClsNotImplemented error names it.
                        if (mClasses[i] is ExternalClass)
                        {
                            if (!(mClasses[i] as ExternalClass).Implemented)
                            {
                                CompilationContext.ErrorEngine.Add(
                                    ErrorPhase.Analysis, ErrorCode.ExternClsNotImplemented,
                                    ErrorSeverity.Fatal,
                                    mhItem,
                                    mClasses[i].SymbolName);
                            }
                        }
                    }

                    // Do some checking for multiple constructor declarations
                    if ((mType == Datatype.Form) || (mType == Datatype.ParentGrid) || (mType == Datatype.MDI))
                    {
                        int conCount = 0;
                        int numCons = 0;

                        // Counts parents of the same window type that define or inherit controls.
                        // More than one such parent means more than one constructor would build
                        // controls, which is reported as a fatal MultipleConstructors error.
                        for (int i = 0; i < mClasses.Count; i++)
                        {
                            numCons++;
                            if ((mClasses[i] is GUIClass) && (mClasses[i].DataType == mType) &&
                                ((mClasses[i] as GUIClass).HasOrInheritsControls()))
                                conCount++;
                        }

                        if (conCount > 1)
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Analysis, ErrorCode.MultipleConstructors,
                                ErrorSeverity.Fatal, mhItem, "");
                    }

                    // Every child is checked, so menus after a static variable still set mHasMenu
                    // and the redraw event.
                    foreach (ISALDOM child in mChildren)
                    {
                        // The checks are ordered: a static variable sets mHasStaticVars, a
                        // function with static variables sets it too, and a Menu sets mHasMenu and
                        // possibly mNeedsRedrawMenuEvent.
                        if ((child is Variable) &&
                            ((child as Variable).IsStatic))
                        {
                            mHasStaticVars = true;
                        }
                        else if ((child is Function) && ((child as Function).HasStaticVars))
                            mHasStaticVars = true;
                        else if (child is Menu)
                        {
                            mHasMenu = true;
                            if ((child as Menu).IsNamedMenuInstance)
                                mNeedsRedrawMenuEvent = true;
                            else if (((child as Menu).CheckedWhen != null) || ((child as Menu).EnabledWhen != null))
                                mNeedsRedrawMenuEvent = true;
                        }
                    }

                    // If we're in C# compatibility mode (e.g. we're producing compiler output compatible with other .NET languages),
                    // we need to throw an error, since we can't do this right
                    if ((CompilationContext.CompileTarget == CompileTarget.CSCompatLibrary) || (CompilationContext.CompileTarget == CompileTarget.CSCompatExe))
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analysis, ErrorCode.CSCompat_CnM, ErrorSeverity.Fatal, mhItem, mName);

                    // An UnknownControl type remaining after DetermineTrueClassParentIdx means no
                    // parent supplied a concrete type, which is reported as a fatal
                    // ClassIncomplete error.
                    if (mType == Datatype.UnknownControl)
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analysis, ErrorCode.ClassIncomplete, ErrorSeverity.Fatal, mhItem, "");

                    // Check for properties specified under the wrong datatype
                    mProperties.Convert(this);

                    // Clean up any properties that can't be set on individual controls on a top-level window
                    if (mType.IsDescendantOf(Datatype.TopLevel))
                    {
                        // On top-level windows, every Control and Column child adopts this
                        // window's UseFontRatio setting.
                        foreach (ISALDOM child in mChildren)
                        {
                            if (child is Control)
                                (child as Control).Properties.UseFontRatio = mProperties.UseFontRatio;
                            else if (child is Column)
                                (child as Column).Properties.UseFontRatio = mProperties.UseFontRatio;
                        }
                    }

                    // Analyze the IL interface class, for inheritance and delegation purposes
                    AnalyzeImplementedInterfaces();

                    // Gather the pointers into the delegation destinations for this class
                    mDelegateMethodList = new FoundSymbolInfoList();
                    // For each delegated parent, a scope-switch list starting with that parent's
                    // SAL$ field reference is built. The parent's inherited methods are collected
                    // into mDelegateMethodList, except from ExternalClass parents.
                    for (int i = 0; i < mClasses.Count; i++)
                    {
                        if (i != mClassWithTrueInheritance)
                        {
                            List<String> scopeSwitches = new List<String>();

                            // The reference has the form "<parent full name> <this full
                            // name>::SAL$<parent name>", naming the delegation field declared by
                            // EmitDelegateParentDefinitions.
                            scopeSwitches.Add(mClasses[i].FullName + " " + mFullName + "::SAL$" + mClasses[i].SymbolName);
                            if (!(mClasses[i] is ExternalClass))
                                (mClasses[i] as IClass).GetDelegateInheritedMethods(mDelegateMethodList, scopeSwitches);
                        }
                    }

                    // Check for a value-switching window class
                    mSwitchesValuetype = false;
                    // The flag is cleared first because GetValuePropertySource only ever sets it
                    // to true. Running it after AnalyzeImplementedInterfaces puts any lookup
                    // interface it adds at the end of the implements list.
                    GetValuePropertySource(ref mValuePropertySource);
                }

                base.Analyze(scope);
            }
            catch (AnalyzeException ae)
            {
                // Only rethrow this if it's fatal, otherwise we can keep going after generating an error message
                if (ae.FailureSeverity == ErrorSeverity.Fatal)
                    throw ae;
            }
            catch (Exception e)
            {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analysis, ErrorCode.SystemError,
                    ErrorSeverity.Fatal, mhItem, e.Message);
            }
        }

        /// <summary>
        /// External method to emit code for a class.
        /// </summary>
        public override void Emit()
        {
            // Writes the whole class. The parallel interface comes first as a separate type, then
            // the header and the body in a fixed order: attributes, delegation fields, variables,
            // declarations, constructors, methods, menus, forwarding methods, events and switching
            // logic. A non-fatal EmitException is swallowed, and any other exception becomes a
            // fatal EmitterFailed error for this class.
            try
            {
                EmitParallelInterface();

                EmitDeclaration();
                CompilationContext.EmitEngine.Add("{");

                // Custom attributes are written immediately after the opening brace so that they
                // apply to the class itself. A column without a CellType property gets an empty
                // string argument.
                if ((mType.IsDescendantOf(Datatype.Column)) && (!AutoCreated))
                {
                    String cellTypeStr = "";

                    if (mProperties.IsDefined(PropertyType.CellType))
                        cellTypeStr = mProperties[PropertyType.CellType].Value;

                    CompilationContext.EmitEngine.Add("       .custom instance void " + Utils.GetIL(RuntimeAssembly.Windows) +
                        "Elmerio.TD.Runtime.Windows.ColumnCellTypeAttribute::.ctor(string) = { string('" + cellTypeStr + "')}");
                }

                // This seems necessary (instead of just when included on a ChildGrid) to anonymous TextBox GUIClasses created
                // through groupboxes
                if (mSwitchesValuetype && (mType.IsDescendantOf(Datatype.TextBox)))
                {
                    // This attribute names the lookup interface as a type argument. It is emitted
                    // for switching text boxes only, and skipped when the type has no mapping.
                    String valLookupInterface = ValueSwitchLookupInterface;

                    if (valLookupInterface != null)
                    {
                        CompilationContext.EmitEngine.Add("       .custom instance void [Elmerio.TD.Runtime.System]" +
                            "Elmerio.TD.Runtime.SalSystem.UseLookupInterfaceAttribute::.ctor(class [mscorlib]System.Type) = { type(" +
                            valLookupInterface + ") }");
                    }
                }

                EmitDelegateParentDefinitions();

                EmitClassVariables();

                EmitFunctionCtxClasses();

                if ((mType == Datatype.Form) || (mType == Datatype.ParentGrid) || (mType == Datatype.MDI))
                    EmitEmbeddedControlDeclarations();

                if ((mType == Datatype.ChildGrid) || (mType == Datatype.ParentGrid))
                    EmitGridColumnDeclarations();

                if (mType == Datatype.Tabs)
                    EmitTabPageDeclarations();

                // Kept in step with the InitializeComponent call in EmitConstructor.
                if (mType == Datatype.Form || mType == Datatype.ParentGrid || mType == Datatype.MDI)
                {
                    if (CompilationContext.CompileTarget == CompileTarget.Dll)
                    {
                        EmitInitializeComponent();
                    }
                }

                EmitConstructor();

                EmitDelegateConstructor();

                // The .cctor exists only when analysis found static variables.
                if (mHasStaticVars)
                    EmitSharedConstructor();

                if ((mType == Datatype.ChildGrid) || (mType == Datatype.ParentGrid))
                {
                    EmitGridColumnEventMethods();

                    // Auto-created grids do not emit OnInitializeColumns.
                    if (!mAutoCreated)
                        EmitGridInitializeColumns();
                }

                EmitMethods();

                if (mHasMenu)
                    EmitMenuCode();

                // Forwarding methods come after EmitMethods, so a method defined here is already
                // emitted and HasFunctionLike skips the delegated copy.
                EmitDelegateMethods();

                // Now do the events which are defined (the ones for the Control object are
                // defined in the constructor)
                if ((mType == Datatype.Form) || (mType == Datatype.MDI) || (mType == Datatype.ParentGrid))
                    EmitFormControlEventMethods();

                EmitEvents();

                // The switching template is appended only for classes whose type differs from
                // their true parent's.
                if (mSwitchesValuetype)
                    EmitValuetypeSwitchingLogic();

                CompilationContext.EmitEngine.Add("} // end of class " + mFullName);
            }
            catch (EmitException ee)
            {
                if (ee.FailureSeverity == ErrorSeverity.Fatal)
                    throw ee;
            }
            catch
            {
                CompilationContext.ErrorEngine.Add(ErrorPhase.CodeEmission, ErrorCode.EmitterFailed,
                    ErrorSeverity.Fatal, mhItem, mName);
            }
        }

        /// <summary>
        /// Besides the base reset, clears the side link so it must be set again.
        /// </summary>
        public override void MarkDirty()
        {
            base.MarkDirty();

            mSideLink = null;
        }

        /// <summary>
        /// Adds a class element with the name, a loadassymbol flag and the namespace under
        /// parentNode. It then adds a type element holding the datatype's enum name, and a
        /// functions element where each Function child saves its own symbols. Other children are
        /// not saved.
        /// </summary>
        public override void SaveSymbols(XmlNode parentNode)
        {
            XmlElement newElement = parentNode.OwnerDocument.CreateElement("class");
            newElement.SetAttribute("name", mName);
            newElement.SetAttribute("loadassymbol", "true");
            newElement.SetAttribute("namespace", Application.Namespace);           
            parentNode.AppendChild(newElement);

            // The datatype of the child
            XmlElement dtElement = parentNode.OwnerDocument.CreateElement("type");
            dtElement.SetAttribute("enum", mType.ToString());
            newElement.AppendChild(dtElement);

            // Save all the children as well
            XmlElement functionsElement = parentNode.OwnerDocument.CreateElement("functions");
            newElement.AppendChild(functionsElement);
            foreach (ISALDOM child in mChildren)
            {
                if (child is Function)
                    child.SaveSymbols(functionsElement);
            }
        }

        /// <summary>
        /// A class counts as one unit on top of its base size.
        /// </summary>
        public override int Size(bool includeCode)
        {
            return base.Size(includeCode) + 1;
        }

        /// <summary>
        /// The setter also updates mProperties.ParentType. Code that assigns mType directly leaves
        /// ParentType as it was.
        /// </summary>
        public override Datatype Type
        {
            get
            {
                return mType;
            }

            set
            {
                mType = value;
                mProperties.ParentType = mType;
            }
        }
        /// <summary>
        /// The true parent symbol, or null when the class has no true parent.
        /// </summary>
        public ISymbol ClassSymbol
        {
            get
            {
                if (mClassWithTrueInheritance == -1)
                    return null;

                return mClasses[mClassWithTrueInheritance];
            }
        }

        public Datatype DataType
        {
            get
            {
                return mType;
            }
        }

        /// <summary>
        /// Follows only the true-inheritance chain and compares by reference. A delegated parent
        /// never makes this return true.
        /// </summary>
        public bool DerivesFrom(ISymbol obj)
        {
            if (mClassWithTrueInheritance != -1)
            {
                if (ReferenceEquals(mClasses[mClassWithTrueInheritance], obj))
                    return true;
                else
                    return mClasses[mClassWithTrueInheritance].DerivesFrom(obj);
            }

            return false;
        }

        /// <summary>
        /// Check to see if the class is a subclass of the given symbol.
        /// </summary>
        /// <param name="obj">The symbol which may be derived from</param>
        /// <param name="delegateSymbols">The delegate classes which must be in-scope</param>
        /// <returns></returns>
        public bool DerivesFromIndirect(ISymbol obj, ref List<ISymbol> delegateSymbols)
        {
            // Runs only when the class has a true parent, and returns false otherwise even if
            // delegated parents exist. After the direct chain fails, each parent is compared by
            // reference, and a hit is appended to delegateSymbols. Otherwise the search recurses
            // through that parent's own indirect check and stops at the first success.
            bool bRetCode = false;

            if (mClassWithTrueInheritance != -1)
            {
                if (DerivesFrom(obj))
                    return true;

                foreach (ISymbol cls in mClasses)
                {
                    if (ReferenceEquals(cls, obj))
                    {
                        delegateSymbols.Add(cls);
                        return true;
                    }
                    else
                    {
                        bRetCode = cls.DerivesFromIndirect(obj, ref delegateSymbols);
                        if (bRetCode)
                            return true;
                    }
                }
            }

            return bRetCode;
        }

        /// <summary>
        /// Collects every item named name along the hierarchy. Children of this class are included
        /// only when includeCurrent is true, while parents are always searched including their own
        /// children. Delegated parents push their SAL$ field reference onto delegateScopeShifts for
        /// the recursion and pop it afterwards, so the list is unchanged when this returns.
        /// </summary>
        public void FindAllInheritedItems(String name, bool includeCurrent, FoundSymbolInfoList foundItems, IList<String> delegateScopeShifts)
        {
            if (includeCurrent)
            {
                foreach (ISALDOM child in mChildren)
                {
                    if (child.Name == name)
                    {
                        foundItems.Add(new FoundSymbolInfo(child as Function, delegateScopeShifts));
                    }
                }
            }

            for (int i = 0; i < mClasses.Count; i++)
            {              
                if (i == mClassWithTrueInheritance)
                {
                    mClasses[i].FindAllInheritedItems(name, true, foundItems, delegateScopeShifts);
                }
                else
                {
                    // The pushed entry has the form "<parent full name> <this full
                    // name>::SAL$<parent name>".
                    delegateScopeShifts.Add(mClasses[i].FullName + " " + mFullName +
                        "::" + "SAL$" + mClasses[i].SymbolName);
                    mClasses[i].FindAllInheritedItems(name, true, foundItems, delegateScopeShifts);
                    delegateScopeShifts.RemoveAt(delegateScopeShifts.Count - 1);
                }
            }
        }

        /// <summary>
        /// Determines whether this class defines or inherits a method directly.
        /// </summary>
        /// <param name="itemName"></param>
        /// <param name="newReference"></param>
        /// <param name="foundItem"></param>
        /// <param name="scopeList"></param>
        /// <param name="searchParent"></param>
        /// <returns></returns>
        public bool FindItem(String itemName, ref String newReference, ref ISymbol foundItem, ScopeSwitchList scopeList,
            Boolean searchParent)
        {
            // Resolves a name for code generation, setting foundItem and newReference. Own
            // non-message children are searched first, including items inside toolbars, then
            // parents in list order, then the class or linked grid name, then hWndForm, and
            // finally the linked grid host. The first hit wins.
            for (int i = 0; i < mChildren.Count; i++)
            {
                // Don't look for item if it's a message
                if ((!(mChildren[i] is Function)) || !((mChildren[i] as Function).IsMessage))
                {
                    if (mChildren[i].Name == itemName)
                    {
                        foundItem = (ISymbol)mChildren[i];
                        // For a child item, the reference combines its true inherited class and
                        // full name, which is the form used in ldfld operands elsewhere in this
                        // class.
                        newReference = mChildren[i].TrueInheritedClass + " " + mChildren[i].FullName;
                        return true;
                    }
                    else if ((mChildren[i] is Toolbar) &&
                        ((mChildren[i] as Toolbar).FindItem(itemName, ref newReference, ref foundItem, scopeList)))
                        return true;
                }
            }

            for (int i = 0; i < mClasses.Count; i++)
            {
                ISymbol baseClass = mClasses[i];
                // A hit in a parent returns immediately, so an earlier parent in mClasses shadows
                // a later one with the same name.
                if (baseClass.FindItem(itemName, ref newReference, ref foundItem, scopeList, searchParent))
                {
                    // See if we need to switch scopes at this point
                    if (foundItem.SymbolType == SymbolType.Function)
                    {
                        // Switch the scope in the reference as well, because
                        // we now need a handle to the right class
                        newReference = Utils.ReplaceClassName(newReference, mName);

                        // Function references are rewritten to this class's name. A delegate scope
                        // switch through the SAL$ field is added only for external functions found
                        // in a delegated parent.
                        if ((i != mClassWithTrueInheritance) && (foundItem is ExternalFunction))
                            scopeList.Add(ScopeSwitchType.Delegate, "class " + baseClass.FullName + " " + mFullName +
                                "::" + "SAL$" + baseClass.SymbolName);
                    }
                    else if (i != mClassWithTrueInheritance)
                    {
                        // Any non-function item found in a delegated parent is reached through
                        // that parent's SAL$ field, so a delegate scope switch is recorded.
                        scopeList.Add(ScopeSwitchType.Delegate, "class " + baseClass.FullName + " " + mFullName +
                            "::" + "SAL$" + baseClass.SymbolName);
                    }

                    return true;
                }
            }

            // The class's own name, or the name of its linked grid, resolves to "this".
            if ((itemName == mName) || ((mLinkedGrid != null) && (mLinkedGrid.Name == itemName)))
            {
                foundItem = this;
                newReference = "this";
                return true;
            }
            
            // hWndForm also resolves to "this", but only inside child grids, forms, MDI windows
            // and parent grids.
            if (itemName == "hWndForm")
            {
                if ((mType == Datatype.ChildGrid) || (mType == Datatype.Form) ||
                    (mType == Datatype.MDI) || (mType == Datatype.ParentGrid))
                {
                    foundItem = this;
                    newReference = "this";
                    return true;
                }
            }

            // The host search runs only when searchParent is true. Whatever it returns is final,
            // so a miss there returns false.
            if ((mLinkedGridHost != null) && (searchParent) && (mLinkedGridHost is ISymbol))
            {
                if ((mLinkedGridHost as ISymbol).FindItem(itemName, ref newReference, ref foundItem, scopeList, searchParent))
                {
                    scopeList.Add(ScopeSwitchType.ExtentParent, (mLinkedGridHost as ISymbol).SymbolName);
                    return true;
                }
                else return false;
            }

            return false;
        }

        public SALContext GetContext()
        {
            return new SALContext(mName);
        }

        public String GetResolvedValue()
        {
            return "";
        }

        public bool IsGlobalSymbol
        {
            get
            {
                return true;
            }
        }

        public void LoadArgInfo(ArgInfoList argInfo)
        {
            
        }

        /// <summary>
        /// Counts this class once in mItemsMarkedUsed, even when it is called repeatedly. Every
        /// call still marks all parents and every Control, Toolbar and Column child, so classes
        /// they depend on are also emitted.
        /// </summary>
        public override void MarkUsed()
        {
            if (!mIsUsed)
            {
                mIsUsed = true;
                mItemsMarkedUsed++;
            }

            // Recursively mark parent and embedded control classes used
            foreach (ISymbol sym in mClasses)
            {
                sym.MarkUsed();
            }

            // Recursively mark embedded controls on this class and below
            foreach (SALDOMBase child in mChildren)
            {
                if ((child is Control) || (child is Toolbar) || (child is Column))
                    child.MarkUsed();
            }
        }

        public ISymbol ParentSymbol
        {
            get
            {
                // GUIClasses can't be nested
                return null;
            }
        }

        public ISymbol  SideLink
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

        public String SymbolName
        {
            get
            {
                return mName;
            }
        }

        public SymbolType SymbolType
        {
            get
            {
                return SymbolType.Class;
            }
        }

        /// <summary>
        /// Gathers every Function child not already in methodList, attaching the scope switches
        /// that lead to it. It then recurses into all parents, and a delegated parent's SAL$ field
        /// reference is pushed for the duration of its recursion and popped after.
        /// </summary>
        public void GetDelegateInheritedMethods(FoundSymbolInfoList methodList, IList<String> scopeSwitches)
        {
            foreach (ISALDOM child in mChildren)
            {
                if ((child is Function) && (!methodList.Contains(child as IFunctionSymbol)))
                    methodList.Add(new FoundSymbolInfo(child as Function, scopeSwitches));
            }

            for (int i = 0; i < mClasses.Count; i++)
            {
                if (i == mClassWithTrueInheritance)
                {
                    (mClasses[i] as IClass).GetDelegateInheritedMethods(methodList, scopeSwitches);
                }
                else
                {
                    // The same push and pop pattern as FindAllInheritedItems, so nested delegation
                    // produces one entry per delegation field crossed.
                    scopeSwitches.Add(mClasses[i].FullName + " " + mFullName +
                        "::" + "SAL$" + mClasses[i].SymbolName);
                    (mClasses[i] as IClass).GetDelegateInheritedMethods(methodList, scopeSwitches);
                    scopeSwitches.RemoveAt(scopeSwitches.Count - 1);
                }
            }
        }

        /// <summary>
        /// Adds this class's parallel interface, in the form "'&lt;namespace&gt;'.I&lt;name&gt;",
        /// when it is missing, and then recurses into every IClass parent. Shared ancestors
        /// therefore appear once.
        /// </summary>
        public void GetImplementedInterfaces(IList<String> interfaces)
        {
            String iFaceName = Utils.GetILSafeValue("I" + mName);
            
            if (!interfaces.Contains("'" + Application.Namespace + "'." + iFaceName))
                interfaces.Add("'" + Application.Namespace + "'." + iFaceName);

            for (int i = 0; i < mClasses.Count; i++)
            {
                if (mClasses[i] is IClass)
                    (mClasses[i] as IClass).GetImplementedInterfaces(interfaces);
            }
        }

        /// <summary>
        /// Window classes are never value types and never modal dialogs in this implementation.
        /// </summary>
        public bool IsValueType
        {
            get 
            {
                return false;
            }
        }

        public bool IsAutoGenerated
        {
            get
            {
                return mAutoCreated;
            }
        }

        public bool IsModalDlg
        {
            get
            {
                return false;
            }
        }

        public string ValuePropSource
        {
            get
            {
                return mValuePropertySource;
            }

            set
            {
                mValuePropertySource = value;
            }
        }

        public bool AutoCreated
        {
            get
            {
                return mAutoCreated;
            }
            set
            {
                mAutoCreated = value;
            }
        }

        public Control LinkedGrid
        {
            get
            {
                return mLinkedGrid;
            }
            set
            {
                mLinkedGrid = value;
            }
        }

        public GUIBase LinkedGridHost
        {
            get
            {
                return mLinkedGridHost;
            }
            set
            {
                mLinkedGridHost = value;
            }
        }

        public FormBase.FormTypes FormType
        {
            get
            {
                return mFormType;
            }
            set
            {
                mFormType = value;
            }
        }

        /// <summary>
        /// Finds the handler for message number itemMsgNum, returning Found, Multiple, Delegated or
        /// NotFound. nDepth is raised on entry, so a handler found deeper in the hierarchy reports
        /// a larger depth. Among parents, only those with the smallest non-zero depth compete. For
        /// example, with the caller passing 0, this class is depth 1, a hit in a direct parent
        /// reports 2 and a hit in a grandparent 3.
        /// </summary>
        public InheritedMsgKind FindInheritedMessageToUse(String sClassName, int itemMsgNum, bool includeCurrent,
            ref FoundMsgSymbolInfo foundMsgItem, ScopeSwitchList scopeSwitchList, ref int nDepth)
        {
            InheritedMsgKind imRetCode = InheritedMsgKind.NotFound;
            foundMsgItem = null;

            int n;
            FoundMsgSymbolInfo foundMsg = null;
            int nTmpDepth;
            bool bOkToSearch = true;
            bool bLookingForAll = false;
            List<FoundMsgSymbolInfo> foundMsgs = new List<FoundMsgSymbolInfo>();
            List<int> depths = new List<int>();
            List<InheritedMsgKind> nResults = new List<InheritedMsgKind>();

            InheritedMsgKind result;
            int lowestDepth = 0;

            nDepth++;

            if (includeCurrent)
            {
                // A non-empty sClassName restricts the search to that class. When it names this
                // class, its own handlers are searched and the name is cleared for parents. When
                // it names another class, own handlers are skipped and the name is passed on
                // unchanged.
                if ((sClassName != null) && (sClassName.Length > 0))
                {
                    if (sClassName == this.Name)
                        bLookingForAll = true;
                    else
                        bOkToSearch = false;
                }

                // Search for the message in the current class if it is a GUIClass:
                if (bOkToSearch == true)
                {
                    // Two handlers for the same message number in this class give Multiple.
                    // Exactly one gives Found without searching parents.
                    foreach (ISALDOM child in mChildren)
                    {
                        if ((child is Function) && (child as Function).IsMessage && ((child as Function).MsgNumber == itemMsgNum))
                        {
                            if (foundMsgItem != null)
                            {
                                foundMsgItem = null;
                                return InheritedMsgKind.Multiple;
                            }
                            else
                                foundMsgItem = new FoundMsgSymbolInfo(child as Function, scopeSwitchList);
                        }
                    }

                    if (foundMsgItem != null)
                        return InheritedMsgKind.Found;
                }
            }

            if (bLookingForAll == true)
                sClassName = "";

            // Each iteration adds exactly one entry to foundMsgs, nResults and depths, so all
            // three stay aligned with mClasses by index for the selection pass below.
            for (n = 0; n < mClasses.Count; n++)
            {
                // Non-GUIBase parents report Delegated for ExternalClass, NotFound otherwise, and
                // depth 0. A depth of 0 keeps them out of the lowest-depth selection.
                if (!(mClasses[n] is GUIBase))
                {
                    foundMsgs.Add(null);

                    if (mClasses[n] is ExternalClass)
                        nResults.Add(InheritedMsgKind.Delegated);
                    else
                        nResults.Add(InheritedMsgKind.NotFound);

                    depths.Add(0);
                }
                else
                {
                    // Each parent starts from this level's depth. The recursion raises its own
                    // copy, so siblings are measured independently.
                    nTmpDepth = nDepth;
                    if (n == mClassWithTrueInheritance)
                    {
                        result = (mClasses[n] as IGUISymbol).FindInheritedMessageToUse(sClassName, itemMsgNum, true, ref foundMsg, scopeSwitchList, ref nTmpDepth);
                        nResults.Add(result);
                        if (result == InheritedMsgKind.Found)
                            foundMsgs.Add(foundMsg);
                        else
                            foundMsgs.Add(null);

                        depths.Add(nTmpDepth);

                        if (result != InheritedMsgKind.NotFound)
                            if ((lowestDepth == 0) || (nTmpDepth < lowestDepth))
                                lowestDepth = nTmpDepth;
                    }
                    else
                    {
                        // A delegated parent's search runs with its SAL$ field pushed as a Message
                        // scope switch. The entry is removed afterwards, so the list is unchanged
                        // when the next parent is searched.
                        scopeSwitchList.Add(ScopeSwitchType.Message, mClasses[n].FullName + " " + mFullName + "::" + "SAL$" + mClasses[n].SymbolName);

                        result = (mClasses[n] as IGUISymbol).FindInheritedMessageToUse(sClassName, itemMsgNum, true, ref foundMsg, scopeSwitchList, ref nTmpDepth);
                        nResults.Add(result);
                        if (result == InheritedMsgKind.Found)
                            foundMsgs.Add(foundMsg);
                        else
                            foundMsgs.Add(null);

                        scopeSwitchList.RemoveLast();

                        depths.Add(nTmpDepth);
                        if (result != InheritedMsgKind.NotFound)
                        {
                            if (lowestDepth == 0 || nTmpDepth < lowestDepth)
                                lowestDepth = nTmpDepth;
                        }
                    }


                }
            }
            
            // No GUIBase parent returned anything but NotFound. The result is Delegated if any
            // parent reported Delegated, else NotFound.
            if (lowestDepth == 0)
            {
                // Go through all the results and make sure that the message isn't being delegated
                foreach (InheritedMsgKind res in nResults)
                {
                    if (res == InheritedMsgKind.Delegated)
                        return InheritedMsgKind.Delegated;
                }

                return InheritedMsgKind.NotFound;
            }

            // Only GUIBase parents at the lowest depth compete. For example, if A found the
            // message at depth 3 and B at depth 4, A is used. If both were at depth 3, the result
            // is Multiple, and any Multiple at that depth is returned at once.
            for (n = 0; n < mClasses.Count; n++)
            {
                if (mClasses[n] is GUIBase && (depths[n] == lowestDepth))
                {
                    if (nResults[n] == InheritedMsgKind.Found)
                    {
                        if (imRetCode == InheritedMsgKind.NotFound)
                        {
                            imRetCode = InheritedMsgKind.Found;
                            foundMsgItem = foundMsgs[n];
                            nDepth = depths[n];
                        }
                        else if (imRetCode == InheritedMsgKind.Found)
                        {
                            foundMsgItem = null;
                            nDepth = depths[n];
                            return InheritedMsgKind.Multiple;
                        }
                    }
                    else if (nResults[n] == InheritedMsgKind.Multiple)
                    {
                        foundMsgItem = null;
                        nDepth = depths[n];
                        return InheritedMsgKind.Multiple;
                    }
                }
            }

            return imRetCode;
        }

        public InheritedMsgKind FindEmbeddedMessageToUse(int itemMsgNum, bool includeCurrent, ref FoundMsgSymbolInfo foundMsgItem, ScopeSwitchList scopeSwitchList, ref int nDepth)
        {
            return InheritedMsgKind.NotFound;
        }

        /// <summary>
        /// A linked grid supplies its child symbols. Otherwise an empty array is returned, never
        /// null.
        /// </summary>
        public ISymbol[] ChildSymbols
        {
            get
            {
                if (mLinkedGrid != null)
                    return mLinkedGrid.ChildSymbols;

                return new ISymbol[0];
            }
        }

        public bool InheritedViaDelegation
        {
            get
            {
                return mIsInheritedViaDelegation;
            }
        }

        public ISymbol HostControlSymbol
        {
            get
            {
                return mLinkedGrid;
            }
        }

        /// <summary>
        /// Writes a minimal public class with the same name and true base class but no members
        /// except a constructor that calls the base constructor. Unlike EmitDeclaration, it writes
        /// no implements clause and no access-level choice.
        /// </summary>
        public void EmitStub()
        {
            CompilationContext.EmitEngine.Add(".class public auto ansi beforefieldinit " + "" + mFullName + "");
            CompilationContext.EmitEngine.Add("       extends " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1));

            CompilationContext.EmitEngine.Add("{");

            EmitStubConstructor();

            CompilationContext.EmitEngine.Add("} // end stub class");
        }

        internal bool NeedsRedrawMenuEvent
        {
            get
            {
                return mNeedsRedrawMenuEvent;
            }
        }

        /// <summary>
        /// Maps decimal, date-time and string text boxes and columns to their IVarLookupField
        /// interface. Every other type yields null, which callers test before using the value.
        /// </summary>
        private string ValueSwitchLookupInterface
        {
            get
            {
                String newInterface = "[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem";

                if ((mType == Datatype.TextBoxDecimal) || (mType == Datatype.ColumnDecimal))
                    newInterface += ".IVarLookupFieldDecimal";
                else if ((mType == Datatype.TextBoxDateTime) || (mType == Datatype.ColumnDateTime))
                    newInterface += ".IVarLookupFieldDate";
                else if ((mType == Datatype.TextBoxString) || (mType == Datatype.ColumnString))
                    newInterface += ".IVarLookupFieldString";
                else
                    newInterface = null;

                return newInterface;
            }
        }
    }
}
