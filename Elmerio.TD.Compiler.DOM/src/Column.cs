#region Using directives

using System;
using System.Collections.Generic;
using System.Text;

using System.Reflection.Emit;
using System.IO;

using Elmerio.TD.Compiler.Typhoon;

#endregion

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary> 
    /// Object for maintaining the analysis/emission information for a Column.
    /// </summary> 
    public class Column : GUIBase, ISALDOM, IGUISymbol
    {
        #region Class Members

        /// <summary>
        /// Exposed through SideLink, and cleared again by MarkDirty after the base class has marked
        /// the object dirty.
        /// </summary>
        private ISymbol mSideLink;
        /// <summary>
        /// Filled during structure analysis by GetValuePropertySource. Embedded descendant columns
        /// read it back through ValuePropSource.
        /// </summary>
        private string mValuePropertySource = "";
        /// <summary>
        /// Set by AssignCellType from the text of the CellType property. It selects the runtime
        /// column class in GetColumnClassName and decides whether drop-down items are emitted.
        /// </summary>
        private SALColumnCellType mCellType;
        /// <summary>
        /// Full IL type name of the runtime column class. It is assigned only in Analyze, and only
        /// when the parent is a Control or TopLevelGrid. Until then it is null.
        /// </summary>
        private string mUIBaseClass;
        /// <summary>
        /// Stays null until ListValues is read or assigned, which is why every emitter checks it
        /// for null before use.
        /// </summary>
        private IList<string> mListVals;
        /// <summary>
        /// A nonzero value makes LoadEmbeddedLinks treat this column as a link to the base class
        /// child that carries this key.
        /// </summary>
        private int mClassChildRefKey;
        /// <summary>
        /// Read through ClassChildKey in EmitEventSetup. A positive value under a ChildGrid control
        /// suppresses event setup for this column.
        /// </summary>
        private int mClassChildKey;

        /// <summary>
        /// The column keeps a single base class name in the first slot of the inherited base class
        /// list. The setter adds it when the list is empty and otherwise replaces slot 0, so the
        /// list never grows past one entry through this property. The getter returns an empty
        /// string when no name has been set.
        /// </summary>
        public string BaseClass
        {
            get
            {
                // For columns, only the variable name is allowed in the declaration
				// In the emthode section this is getting resolved as column class 
				// type name and produces syntax error.
                if (mBaseClasses.Count > 0)
					return mBaseClasses[0];
                else
                    return "";
            }
            set
            {
                if (mBaseClasses.Count == 0)
                    mBaseClasses.Add(value);
                else
                    mBaseClasses[0] = value;
            }
        }
        public int ClassChildRefKey
        {
            get { return mClassChildRefKey; }
            set { mClassChildRefKey = value; }
        }
        public int ClassChildKey
        {
            get { return mClassChildKey; }
            set { mClassChildKey = value; }
        }
        public SALColumnCellType CellType
        {
            get { return mCellType; }
            set { mCellType = value; }
        }
        /// <summary>
        /// The getter creates the list on first access, so callers can add values without a null
        /// check.
        /// </summary>
        public IList<string> ListValues
        {
            get 
            {
                if (mListVals == null)
                    mListVals = new List<string>();

                return mListVals;
            }
            set { mListVals = value; }
        }
        public SALPropertyList Properties
        {
            get { return mProperties; }
            set { mProperties = value; }
        }
        /// <summary>
        /// Null until Analyze has run the Structure scope for a column whose parent is a Control or
        /// TopLevelGrid.
        /// </summary>
        internal string UIBaseClass
        {
            get { return mUIBaseClass; }
        }
        #endregion

        #region Constructors ( Column() )
        /// <summary>
        /// Both constructors set the datatype first and then hand it to the property list as its
        /// parent type. Each one flags the column as a symbol.
        /// </summary>
        public Column()
        {
            mType = Datatype.Column;
            mProperties.ParentType = mType;
            mIsSymbol = true;
        }

        public Column(ISALDOM parent)
            : base(parent)
        {
            mType = Datatype.Column;
            mProperties.ParentType = mType;
            mIsSymbol = true;
        }
        #endregion

        #region Embedde Method(s)
        /// <summary>
        /// Runs only when ClassChildRefKey is nonzero. It resolves the first base class name in the
        /// symbol table and asks that class for the embedded child with the matching key. On
        /// success, the child becomes the embedded source and this column takes over its full name.
        /// </summary>
        internal override void LoadEmbeddedLinks()
        {
            ISALDOM foundEmbedded = null;
            GUIBase parentGUI = null;

            try
            {
                if (mClassChildRefKey != 0)
                {
                    // This is set before the lookup. The external class branch below resets it.
                    mIsEmbedded = true;
                    parentGUI = mParent as GUIBase;
                    ISymbol classSymbol = null;
                    // We must first ensure that our base classes are denested
                    if (CompilationContext.SymbolTable.FindItem(mBaseClasses[0], out classSymbol))
                    {
                        // An external class cannot supply an embedded child. The column drops its
                        // base class names, stays non-embedded, and returns before the base call.
                        if (classSymbol is ExternalClass)
                        {
                            mBaseClasses.Clear();
                            mIsEmbedded = false;
                            return;
                        }

                        GUIBase classObj = classSymbol as GUIBase;
                        // If no child with the key is found, a bad inheritance link error is
                        // recorded against this column.
                        if (classObj.FindEmbeddedChild(mClassChildRefKey, ref foundEmbedded, true))
                        {
                            mEmbeddedSource = foundEmbedded;
                            // The owner of this link has the matching class
                            // Set our inheritance to this object but re-use our own type/class
                            if (mType != Datatype.ChildGrid)
                            {
                                mBaseClasses.Clear();

                                // Nested columns copy the full name of the same-named Column among
                                // the source's siblings. For example, if the source's parent holds
                                // colA and colB and this column is colB, it takes that colB's full
                                // name.
                                if (!(mParent is TopLevelGrid))
                                {
                                    // For "embedded" columns - get the actual full name that was assigned to the column
                                    for (int i = 0; i < mEmbeddedSource.Parent.Children.Count; ++i)
                                    {
                                        if (mEmbeddedSource.Parent.Children[i] is Column && mEmbeddedSource.Parent.Children[i].Name == mName)
                                        {
                                            mFullName = mEmbeddedSource.Parent.Children[i].FullName;
                                            break;
                                        }
                                    }
                                }
                                else                                // The full name for columns off of a top level grid is a partial name
                                {
                                    mFullName = mEmbeddedSource.FullName;
                                }
                            }
                        }
                        else
                        {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.rBAD_INHERITANCE_LINK, ErrorSeverity.Stop, mhItem, mName);
                        }
                    }
                    else
                    {
                        // This error is raised when the base class name is not in the symbol
                        // table. It is reported against the parent GUI object's handle and quotes
                        // the missing name.
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.rMISSING_SYMBOL, ErrorSeverity.Stop, parentGUI.hItem, mBaseClasses[0]);
                    }
                }

                // Every path that does not return early reaches this call, including columns with
                // no reference key.
                base.LoadEmbeddedLinks();
            }
            catch (LoadException ex)
            {
                // Ignore 
                if (ex.FailureSeverity == ErrorSeverity.Fatal)
                    throw ex;
            }
            catch (Exception)
            {
                // Load exceptions below Fatal severity are swallowed so loading continues. Any
                // other exception is recorded as an internal error at Stop severity and is not
                // rethrown.
                CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.xINTERNAL_ERROR, ErrorSeverity.Stop, mhItem, mName);
            }
        }

        /// <summary>
        /// The name format depends on the parent. Under a Control it is
        /// namespace.window::control_column; for example, App, frmMain, tbl1 and col1 give
        /// App.frmMain::tbl1_col1. A Toolbar between them moves the window lookup one level up.
        /// Under a GUIClass or TopLevelGrid, the parent's full name is joined to the IL-safe column
        /// name with "::". Any other parent leaves the name unchanged.
        /// </summary>
        protected override void SetFullName()
        {
            if (mParent is Control)
            {
                if (mParent.Parent is Toolbar)
                    mFullName = Application.Namespace + "." + mParent.Parent.Parent.Name + "::" + mParent.Name + "_" + mName;
                else
                    mFullName = Application.Namespace + "." + mParent.Parent.Name + "::" + mParent.Name + "_" + mName;
            }
            else if (mParent is GUIClass)
            {
                mFullName = mParent.FullName + "::" + 
                    Utils.GetILSafeValue(mName);
            }
            else if (mParent is TopLevelGrid)
            {
                mFullName = mParent.FullName + "::" +
                    Utils.GetILSafeValue(mName);
            }
        } 
        #endregion

        #region Compiler Methods
        /// <summary>
        /// Fills the inherited class string that the emitters use as the field and constructor
        /// type. An embedded column copies it from its source. A column with no classes uses its
        /// own datatype's IL string. Otherwise it uses "class " plus the first class's full name.
        /// Any failure is recorded as an inheritance initialization error naming parent-&gt;column.
        /// </summary>
        internal override void InitializeInheritance()
        {
            try
            {
                // Handle inline inheritance check
                if (mIsEmbedded)
                {
                    // The source is initialized first because its TrueInheritedClass is only
                    // populated after that call. Copying it earlier would copy an unfilled value.
                    if (!((mEmbeddedSource as SALDOMBase).InheritanceInitialized))
                    {
                        (mEmbeddedSource as SALDOMBase).InitializeInheritance();
                    }

                    mTrueInheritedClass = mEmbeddedSource.TrueInheritedClass;
                }
                else if (mClasses.Count == 0)
                {
                    // The value -1 tells GetValuePropertySource and ClassSymbol that no class
                    // supplies inheritance.
                    mTrueInheritedClass = mType.ToILString("");
                    mClassWithTrueInheritance = -1;
                }
                else
                {
                    mTrueInheritedClass = "class " + mClasses[0].FullName;
                    mClassWithTrueInheritance = 0;
                }

                mInheritanceInitialized = true;
            }
            catch
            {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.rINIT_INHERITANCE, 
                    ErrorSeverity.Stop, mhItem, mParent.Name + "->" + mName);
            }
        } 
        #endregion

        #region Emitter Code
        /// <summary>
        /// Writes IL field declarations according to the parent kind; any other parent gets no
        /// field. Under a Control there is one UI field named control_column. Under a GUIClass
        /// there is one field of the inherited class type. Under a TopLevelGrid there is a UI field
        /// with a "UI" suffix plus, when not embedded, the column field. For example, colA produces
        /// colAUI and colA.
        /// </summary>
        public void EmitDeclaration()
        {
            if (mParent is Control)
            {
                // Controls (GUIBase objects) are straight class types / not embedded
                CompilationContext.EmitEngine.Add("  .field public class " + mUIBaseClass + " " + Utils.GetILSafeValue(mParent.Name + "_" + mName));
                return;
            }

            if (mParent is GUIClass)
            {
                // Nested Columns
                CompilationContext.EmitEngine.Add("  .field public " + mTrueInheritedClass + " " + Utils.GetILSafeValue(mName));
                return;
            }

            // Top level grid columns (GUI objects) - each grid column is 2 objects, one
            // for UI representation, one for the column itself...

            if (mParent is TopLevelGrid)
            {
                CompilationContext.EmitEngine.Add("  .field public class " + mUIBaseClass + " " + Utils.GetILSafeValue(mName + "UI"));
                if (!mIsEmbedded)
                {
                    CompilationContext.EmitEngine.Add("  .field public " + mTrueInheritedClass + " " + Utils.GetILSafeValue(mName));
                }
            }
        }
        /// <summary>
        /// The parent name is taken from the grandparent, or from the great-grandparent under a
        /// Toolbar, and is used only in the Control branch. Each branch loads this, creates the
        /// object and stores it into the field declared by EmitDeclaration.
        /// </summary>
        internal void EmitInstantiation(int colIdx)
        {
            string parentName;
            if (mParent.Parent is Toolbar)
                parentName = mParent.Parent.Parent.FullName;
            else
                parentName = mParent.Parent.FullName;

            if (mParent is Control)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void " + mUIBaseClass + "::.ctor()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, "class "+mUIBaseClass+" " +
                    parentName + "::" + mParent.Name + "_" + mName, mhItem);
                return;
            }

            if (mParent is GUIClass)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                // The first ldarg.0 is the target of the final stfld. The second is passed as the
                // ISalGrid argument of the column constructor, with colIdx as the int32.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, colIdx.ToString(), mhItem);
                // An embedded column is constructed with its source's inherited class rather than
                // its own.
                string AssemblyNameClass = mIsEmbedded ?
                                           mEmbeddedSource.TrueInheritedClass : mTrueInheritedClass;

                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, 
                   "instance void " + AssemblyNameClass + "::.ctor(class "+ Application.WindowsAssembly +
                        "Elmerio.TD.Runtime.Windows.ISalGrid,int32)", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, AssemblyNameClass + " " + mFullName, mhItem);
                return;
            }

            // A top-level grid column creates two objects in turn: the UI column stored into
            // fullName plus "UI", then the column object built with this and colIdx.
            if (mParent is TopLevelGrid)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void " + mUIBaseClass + "::.ctor()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, "class " + mUIBaseClass + " " +
                    mFullName + "UI", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, colIdx.ToString(), mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, 
                    "instance void "+mTrueInheritedClass+"::.ctor(class "+ Application.WindowsAssembly + 
                        "Elmerio.TD.Runtime.Windows.ISalGrid,int32)", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, mTrueInheritedClass + " " + mFullName, mhItem);
            }
        }
        /// <summary>
        /// Splits the top-level grid instantiation into two calls. Phase 1 creates only the UI
        /// object. Any other phase value creates only the column object. Unlike EmitInstantiation,
        /// it does not check the parent kind or whether the column is embedded.
        /// </summary>
        public void EmitInstantiationTopLevel(int colIdx, int phase)
        {
            if (phase == 1)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void " + mUIBaseClass + "::.ctor()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, "class " + mUIBaseClass + " " +
                    mFullName + "UI", mhItem);
                return;
            }

            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, colIdx.ToString(), mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj,
                "instance void " + mTrueInheritedClass + "::.ctor(class " + Application.WindowsAssembly +
                    "Elmerio.TD.Runtime.Windows.ISalGrid,int32)", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, mTrueInheritedClass + " " + mFullName, mhItem);
        }

        /// <summary>
        /// Emits property setup for the column. For non-embedded Control or TopLevelGrid columns,
        /// it sets binding path, unique name, header text, width, visibility and drop-down items on
        /// the UI object. Embedded ones of those kinds emit nothing here. GUIClass columns emit
        /// their class-level properties instead.
        /// </summary>
        internal void EmitProperties()
        {
            string fieldName = "";

            // At this stage, the itemname (fullname) of the column is the
            // actual variable within either the column class or the 
            // grid class based on where the column was declared.
            if (mParent is Control || mParent is TopLevelGrid)
            {
                if (!mIsEmbedded)                       // If so, items are already defined
                {
                    // For a top-level grid, the UI object lives in the field with the "UI" suffix,
                    // not in the column field itself.
                    fieldName = mFullName;
                    if (mParent is TopLevelGrid)
                    {
                        fieldName += "UI";
                    }

                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class " + mUIBaseClass + " " + fieldName, mhItem);
                    // The binding path is the bare column name as a quoted IL string literal.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + mName + "\"", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + mUIBaseClass + "::set_BindingPath(string)", mhItem);

                    // Setup unique name to be the source name - allows for duplicate column names with a gridview
                    // Namespace is ignored for Windows, we are recuced from our "friendlyclass" to the original
                    // tablecolumn name which is "Classname_columnName" - because of this eliminating the namespace
                    // name won't duplicate the unique names (which would be the case if Import1.class class also
                    // had a column name of Import1_missions_xxxx.  Note that this is only true for Windows - WPF
                    // uses "fullname" which includes the namespace.
                    //
                    // Change 5/28/2009  - We cannot use the bindingpath as the unique name anymore because
                    // on consts, the column is also declared as a const and this one column would destroy all
                    // other columns
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class " + mUIBaseClass + " " + fieldName, mhItem);
                    // The unique name is control_column under a Control, for example tbl1_colA,
                    // and column plus "UI" under a top-level grid, for example colAUI.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + (mParent is Control ? mParent.Name + "_" + mName : mName + "UI") + "\"", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [Telerik.WinControls.GridView]Telerik.WinControls.UI.GridViewDataColumn"+
                        ("::set_UniqueName(string)"), mhItem);

                    // Column Title - Note the "header title" MUST BE SET BEFORE WIDTH to avoid
                    // the auto-resize behavior of the Telerik header control
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class " + mUIBaseClass + " " + fieldName, mhItem);
                    // The Title value is placed inside quotes as-is, so its ILValue must already
                    // be valid string-literal content.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + mProperties[PropertyType.Title].ILValue + "\"", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [Telerik.WinControls.GridView]Telerik.WinControls.UI.GridViewColumn::set_HeaderText(string)", mhItem);

                    // Width
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class " + mUIBaseClass + " " + fieldName, mhItem);
                    // Width's ILValue becomes the ldc.i4 operand, so it has to be integer text.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, mProperties[PropertyType.Width].ILValue, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [Telerik.WinControls.GridView]Telerik.WinControls.UI.GridViewColumn::set_Width(int32)", mhItem);

                    // Visible
                    mProperties[PropertyType.Visible].Emit(this);

                    // Drop down list items
                    if (mCellType == SALColumnCellType.DropDownList && mListVals != null && mListVals.Count > 0)
                    {
                        foreach (string listItem in mListVals)
                        {
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class " + mUIBaseClass + " " + fieldName, mhItem);
                            // Backslashes are escaped before quotes. Reversing the order would
                            // double the backslash just added before each quote. For example, a"b\
                            // becomes "a\"b\\".
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + listItem.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"", mhItem);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + mUIBaseClass + "::Add(string)", mhItem);
                        }
                    }
                }
            }
            else if (mParent is GUIClass)
            {
                // These four properties are always emitted. The ones below are emitted only when
                // defined.
                mProperties[PropertyType.Justify].EmitAsIL(this);
                mProperties[PropertyType.MaxDataLength].EmitAsIL(this);
                mProperties[PropertyType.Format].EmitAsIL(this);
                mProperties[PropertyType.Editable].EmitAsIL(this);

                mProperties.EmitIfDefined(PropertyType.InputMask, this);
                mProperties.EmitIfDefined(PropertyType.Sorted, this);
                mProperties.EmitIfDefined(PropertyType.WordWrap, this);
                mProperties.EmitIfDefined(PropertyType.CheckValue, this);
                mProperties.EmitIfDefined(PropertyType.UnCheckValue, this);
                mProperties.EmitIfDefined(PropertyType.AutoDropDown, this);
                mProperties.EmitIfDefined(PropertyType.IgnoreCase, this);
                mProperties.EmitIfDefined(PropertyType.ToolTip, this);
                mProperties.EmitIfDefined(PropertyType.AllowTextEditing, this);
                mProperties.EmitIfDefined(PropertyType.VerticalScroll, this);
                mProperties.EmitIfDefined(PropertyType.SummaryStatistic, this);
                mProperties.EmitIfDefined(PropertyType.FlowDirection, this);

                // The string type is emitted only for string columns that actually carry that
                // property.
                if (mType == Datatype.ColumnString && mProperties[PropertyType.StringType] != null)
                    mProperties[PropertyType.StringType].EmitAsIL(this);
            }
        }

        /// <summary>
        /// Emits only the children that are message-handling Functions. All other children are
        /// skipped.
        /// </summary>
        public void EmitEventMethods()
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child is Function && (child as Function).IsMessage)
                {
                    child.Emit();
                }
            }
        }

        /// <summary>
        /// Wires up event handlers for the column's message functions. Nothing is wired for columns
        /// under a ParentGrid control, or under a ChildGrid when ClassChildKey is positive.
        /// </summary>
        internal void EmitEventSetup()
        {
            List<string> handledMsgs = new List<string>();

            // For "embedded" descendant columns don't emit anything as the parent
            // columns code will get emitted
            if (ParentSymbol != null && ParentSymbol.SymbolType == SymbolType.Control)
            {
                if (ParentSymbol.DataType == Datatype.ParentGrid)
                    return;

                if (ParentSymbol.DataType == Datatype.ChildGrid && ClassChildKey > 0)
                    return;
			}

            foreach (ISALDOM child in mChildren)
            {
                if (child is Function && (child as Function).IsMessage)
                {
                    // Each system message emits its own setup and records its event name. All user
                    // messages together produce a single EmitUserEventSetup call, tracked by the
                    // "UserEvent" marker in the same list.
                    if ((child as Function).IsUserMessage == false)
                    {
                        Function childFunction = child as Function;
                        childFunction.EmitEmbeddedColumnEventSetup(this);
                        handledMsgs.Add(childFunction.EventName);
                    }
                    else if (!handledMsgs.Contains("UserEvent"))
                    {
                        EmitUserEventSetup();
                        handledMsgs.Add("UserEvent");
                    }
                }
            }

            // Also make sure the parent was not a descendant and just emit the UserEvent for
            // the lowest level of embedded event
            if (mIsEmbedded && mEmbeddedSource.Parent is GUIClass)
            {
                // User message processing is going to have to be reworked to properly support
                // user messages of descendant classes by still firing descended classes BEFORE
                // we fire this parents handlers
                (mEmbeddedSource.Parent as GUIClass).EmitEmbeddedColumnEventSetup(mName, handledMsgs, this);
            }
        }

        /// <summary>
        /// Writes a DropDownColumn.Items element holding one System String element per list value.
        /// A column with no values of its own falls back to its embedded source, recursively. Items
        /// therefore come from the nearest column in the chain that has any. If none has values,
        /// nothing is written.
        /// </summary>
        internal void EmitDropdownItemsXaml(string prefix)
        {
            if (mListVals != null && mListVals.Count > 0)
            {
                XamlEngine.Instance.Writer.WritePrefixStartElement(prefix, "DropDownColumn.Items");
                string systemPrefix = XamlEngine.Instance.NSMap.GetPrefix("System");

                foreach (string item in mListVals)
                {
                    XamlEngine.Instance.Writer.WritePrefixStartElement(systemPrefix, "String");
                    XamlEngine.Instance.Writer.WriteString(item);
                    XamlEngine.Instance.Writer.WriteEndElement();
                }

                XamlEngine.Instance.Writer.WriteEndElement();
            }
            else
            {
                if (mEmbeddedSource != null)
                {
                    (mEmbeddedSource as Column).EmitDropdownItemsXaml(prefix);
                }
            }
        }
        #endregion

        #region Private Helper(s)
        /// <summary>
        /// Maps the CellType property's display text to the enum. Text matching none of the cases
        /// leaves the current value unchanged.
        /// </summary>
        private void AssignCellType()
        {
            switch (mProperties[PropertyType.CellType].Value)
            {
                case "Standard":
                    mCellType = SALColumnCellType.Standard;
                    break;
                case "Check Box":
                    mCellType = SALColumnCellType.CheckBox;
                    break;
                case "Drop Down List":
                    mCellType = SALColumnCellType.DropDownList;
                    break;
                case "Popup Edit":
                    mCellType = SALColumnCellType.PopupEdit;
                    break;
                case "Radio Button":
                    mCellType = SALColumnCellType.RadioButton;
                    break;
                case "Checkbox Title":
                    mCellType = SALColumnCellType.CheckBoxTitle;
                    break;
                case "Progress":
                    mCellType = SALColumnCellType.Progress;
                    break;
                case "Password":
                    mCellType = SALColumnCellType.Password;
                    break;
                case "Duration":
                    mCellType = SALColumnCellType.Duration;
                    break;
                case "Date Time":
                    mCellType = SALColumnCellType.DateTime;
                    break;
                case "Hyperlink":
                    mCellType = SALColumnCellType.Hyperlink;
                    break;
                case "Button":
                    mCellType = SALColumnCellType.Button;
                    break;
                case "Picture":
                    mCellType = SALColumnCellType.Picture;
                    break;
            }
        }

        /// <summary>
        /// An embedded column copies its source's value property source. That value is whatever the
        /// source holds at this point, and the source fills it during its own structure analysis.
        /// Without class inheritance, the column's own datatype IL string is used. When the
        /// inheriting class has a different datatype, this column's full name is used. Otherwise
        /// the lookup is delegated to that class.
        /// </summary>
        internal void GetValuePropertySource(ref string sourceStr)
        {
            // "Embedded" columns
            if (mIsEmbedded)
            {
                sourceStr = (mEmbeddedSource as Column).ValuePropSource;
                return;
            }

            if (mClassWithTrueInheritance == -1)
            {
                sourceStr = mType.ToILString("", false);
            }
            else
            {
                // If our datatype is different, we need to define it as
                // overriding our base class
                if (mType != mClasses[mClassWithTrueInheritance].DataType)
                {
                    sourceStr = mFullName;
                }
                else
                {
                    if (mClasses[mClassWithTrueInheritance] is GUIClass)
                        (mClasses[mClassWithTrueInheritance] as GUIClass).GetValuePropertySource(ref sourceStr);
                    else
                        sourceStr = mClasses[mClassWithTrueInheritance].DataType.ToILString("", false);
                }
            }
        }
        #endregion

        #region Base Class Overrides
        /// <summary>
        /// Only Functions are accepted as children of a column.
        /// </summary>
        protected override bool IsValidChild(ISALDOM newChild)
        {
            return newChild is Function;
        }

        /// <summary>
        /// Writes an opening Column element with the name, then each child's own save output, then
        /// the closing tag.
        /// </summary>
        internal override void Save(StreamWriter saveFile)
        {
            saveFile.WriteLine("<Column name=\"" + mName + "\">");
            foreach (SALDOMBase currItem in mChildren)
            {
                currItem.Save(saveFile);
            }
            saveFile.WriteLine("</Column>");
        }
        #endregion

        #region Public Helpers

        /// <summary>
        /// Four cell types have fixed class names. Every other type appends "Column" to the enum
        /// name; for example, CheckBox gives CheckBoxColumn and DateTime gives DateTimeColumn.
        /// </summary>
        public string GetColumnClassName()
        {
            string colClassName = string.Empty;

            switch (mCellType)
            {
                case SALColumnCellType.Standard:
                    colClassName = "TextColumn";
                    break;
                case SALColumnCellType.Picture:
                    colClassName = "ImageColumn";
                    break;
                case SALColumnCellType.DropDownList:
                    colClassName = "DropDownColumn";
                    break;
                case SALColumnCellType.Progress:
                    colClassName = "ProgressBarColumn";
                    break;
                default:    // CheckBox, PopupEdit, RadioButton, Checkbox Title, Password, Duration, DateTime, ImageCombo, Hyperlink, Button
                    colClassName = mCellType.ToString() + "Column";
                    break;
            }

            return colClassName;
        }

        public override string ToString()
        {
            return "Column DOM object: " + mName;
        }
        #endregion

        #region ISALDOM Implementation
        /// <summary>
        /// Work happens only in the Structure scope, and the base Analyze runs for every scope. The
        /// cell type is assigned first because GetColumnClassName depends on it. For a Windows
        /// target with a drop-down cell, the result is
        /// [Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.DataGrid.DropDownColumn.
        /// </summary>
        public override void Analyze(AnalyzeScope scope)
        {
            if (scope == AnalyzeScope.Structure)
            {
                AssignCellType();

                if (this.mParent is Control || this.mParent is TopLevelGrid)
                {
                    mProperties.Convert(this);

                    if (mIsEmbedded && mName != mEmbeddedSource.Name)
                    {
                        // Descendant classes CANNOT change the name of the column, or it will 
                        // create possible conflicts
                        try
                        {
                            // Any exception thrown while recording this error is swallowed so
                            // analysis carries on.
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.rCOL_OVERRIDE_NAME,
                                ErrorSeverity.Stop, mhItem, mEmbeddedSource.Name);
                        }
                        catch { }
                    }

                    // 48 is only the initial capacity; the builder grows as needed.
                    StringBuilder colString = new StringBuilder(48);
                    if (CompilationContext.CompileTarget == CompileTarget.Windows)
                    {
                        colString.Append("[Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.DataGrid.");
                    }
                    else
                    {
                        colString.Append("[Elmerio.TD.Runtime.Wpf.Emulation]Elmerio.TD.Runtime.Wpf.Emulation" + 
                            ".DataGrid.");
                    }
                    colString.Append(this.GetColumnClassName());
                    this.mUIBaseClass = colString.ToString();
                }

                // Always analyze our value property source
                GetValuePropertySource(ref mValuePropertySource);
            }

            base.Analyze(scope);
        }

        public override void MarkDirty()
        {
            base.MarkDirty();
            mSideLink = null;
        }
        
        /// <summary>
        /// Adds one to the base size to count the column itself.
        /// </summary>
        public override int Size(bool includeCode)
        {
            return base.Size(includeCode) + 1;
        }
        #endregion

        #region ISymbol Members

        /// <summary>
        /// Null when no class supplies inheritance. Otherwise it returns the class at the index
        /// chosen by InitializeInheritance.
        /// </summary>
        public ISymbol ClassSymbol
        {
            get
            {
                if (mClassWithTrueInheritance == -1)
                    return null;
                else
                    return mClasses[mClassWithTrueInheritance];
            }
        }

        public Datatype DataType
        {
            get { return mType; }
        }

        /// <summary>
        /// A column never reports deriving from another symbol, directly or indirectly.
        /// </summary>
        public bool DerivesFrom(ISymbol obj)
        {
            return false;
        }

        public bool DerivesFromIndirect(ISymbol obj, ref List<ISymbol> delegateSymbols)
        {
            return false;
        }

        /// <summary>
        /// Only the first class is searched, and it is always passed true for includeCurrent,
        /// whatever the caller passed.
        /// </summary>
        public void FindAllInheritedItems(string name, bool includeCurrent, FoundSymbolInfoList foundItems, IList<string> delegateScopeShifts)
        {
            if (mClasses.Count > 0)
                mClasses[0].FindAllInheritedItems(name, true, foundItems, delegateScopeShifts);
        }

        /// <summary>
        /// Searches in a fixed order: every class in the chain, then the embedded source, then the
        /// parent when searchParent is set. Only a hit in a class adds a Scoped switch. That switch
        /// pairs the inherited type with this column's full name, so the member is reached through
        /// this column's field.
        /// </summary>
        public bool FindItem(string itemName, ref string newReference, ref ISymbol foundItem, ScopeSwitchList scopeList, bool searchParent)
        {
            // Search through the inheritance chain first
            foreach (ISymbol baseClass in mClasses)
            {
                if (baseClass.FindItem(itemName, ref newReference, ref foundItem, scopeList, searchParent))
                {
                    scopeList.Add(ScopeSwitchType.Scoped, mTrueInheritedClass + " " + mFullName);
                    return true;
                }
            }

            // Then search through embedded columns
            if (mIsEmbedded)
            {
                if ((mEmbeddedSource as ISymbol).FindItem(itemName, ref newReference, ref foundItem, scopeList, searchParent))
                    return true;
            }

            // Finally search the classes symbol table
            if (searchParent)
            {
                if (((ISymbol)mParent).FindItem(itemName, ref newReference, ref foundItem, scopeList, searchParent))
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Only Control parents fill the context beyond the column name. The grandparent's name
        /// goes into Form when it is a Form, otherwise into Class.
        /// </summary>
        public SALContext GetContext()
        {
            SALContext context = new SALContext(mName);
            if (mParent is Control)
            {
                context.Control = (mParent as Control).Name;

                if (mParent.Parent is Form)
                    context.Form = mParent.Parent.Name;
                else
                    context.Class = mParent.Parent.Name;
            }
            return context;
        }

        public string GetResolvedValue()
        {
            return "";
        }

        public bool IsGlobalSymbol
        {
            get { return false; }
        }

        public void LoadArgInfo(ArgInfoList argInfo)
        {
            // N/A
        }

        /// <summary>
        /// The shared counter is incremented only the first time the column is marked. Each call
        /// still forwards to the first class.
        /// </summary>
        public override void MarkUsed()
        {
            if (!mIsUsed)
            {
                mIsUsed = true;
                SALDOMBase.mItemsMarkedUsed++;
            }

            // Mark our inherited items - they are all directly referenced
            if (mClasses.Count > 0)
            {
                mClasses[0].MarkUsed();
            }
        }

        /// <summary>
        /// This is a direct cast, so a parent that does not implement ISymbol throws
        /// InvalidCastException.
        /// </summary>
        public ISymbol ParentSymbol
        {
            get { return (ISymbol)mParent; }
        }

        public ISymbol SideLink
        {
            get { return mSideLink; }
            set { mSideLink = value; }
        }

        public string SymbolName
        {
            get { return mName; }
        }

        public SymbolType SymbolType
        {
            get { return SymbolType.Column; }
        }

        #endregion

        #region IGUISymbol Members

        public bool IsModalDlg
        {
            get { return false; }
        }

        /// <summary>
        /// Read by embedded descendant columns in GetValuePropertySource.
        /// </summary>
        public string ValuePropSource
        {
            get { return mValuePropertySource; }
            set { mValuePropertySource = value; }
        }

        /// <summary>
        /// Delegates to the first class with includeCurrent forced to true. It returns None when
        /// the column has no classes.
        /// </summary>
        public InheritedMsgKind FindInheritedMessageToUse(string sClassName, int itemMsgNum, bool includeCurrent, ref FoundMsgSymbolInfo foundMsgItem, ScopeSwitchList scopeSwitchList, ref int nDepth)
        {
            if (mClasses.Count > 0)
            {
                return (mClasses[0] as IGUISymbol).FindInheritedMessageToUse(sClassName,
                    itemMsgNum, true, ref foundMsgItem, scopeSwitchList, ref nDepth);
            }

            return InheritedMsgKind.None;
        }

        /// <summary>
        /// Makes two passes down the chain of embedded sources. The first pass checks each source's
        /// own message Functions for the message number and returns the first match. The second
        /// asks each source's first class for an inherited handler. A Regular result there is
        /// turned into Embedded_Regular by adding a DelegateScoped switch in front.
        /// </summary>
        public InheritedMsgKind FindEmbeddedMessageToUse(int itemMsgNum, bool includeCurrent,
                    ref FoundMsgSymbolInfo foundMsgItem, ScopeSwitchList scopeSwitchList, ref int nDepth)
        {
            InheritedMsgKind retVal = InheritedMsgKind.None;
            ISALDOM foundItem = null;

            // Our immediate ancestry has precedence before the inheritance chain
            foundItem = mEmbeddedSource;
            while (foundItem != null)
            {
                foreach (ISALDOM currChild in foundItem.Children)
                {
                    if (currChild is Function &&
                        (currChild as Function).IsMessage &&
                        (currChild as Function).MsgNumber == itemMsgNum)
                    {
                        foundMsgItem = new FoundMsgSymbolInfo(currChild as Function, scopeSwitchList);
                        return InheritedMsgKind.Embedded_Regular;
                    }
                }

                foundItem = (foundItem as Column).EmbeddedSource;
            }

            // Now, search the embedded source inheritance chain for the MessageToUse
            string scopeBase;

            foundItem = mEmbeddedSource;
            while (foundItem != null)
            {
                if ((foundItem as GUIBase).Classes.Count > 0)
                {
                    retVal = (((foundItem as GUIBase).Classes[0] as IGUISymbol).FindInheritedMessageToUse("",
                        itemMsgNum, true, ref foundMsgItem, scopeSwitchList, ref nDepth));
                    if (retVal == InheritedMsgKind.Regular)
                    {
                        // Now convert the message to an Embedded message
                        scopeBase = foundItem.TrueInheritedClass.Substring(foundItem.TrueInheritedClass.IndexOf(" ") + 1);
                        scopeBase = scopeBase + " " + foundItem.FullName;
                        // Added first so this switch comes before any switches already in the
                        // found item's list.
                        foundMsgItem.ScopeSwitches.AddFirst(ScopeSwitchType.DelegateScoped, scopeBase);
                        return InheritedMsgKind.Embedded_Regular;
                    }
                }

                foundItem = (foundItem as Column).EmbeddedSource;
            }
            return InheritedMsgKind.None;
        }
        #endregion
    }
}
