/*
 * Models one UI control in the compiler's document tree and turns it into emitted IL text and
 * XAML. The code makes several passes over a control, and each pass fills in state that a later
 * one reads. LoadEmbeddedLinks binds a control that refers to a child of a base class to that
 * child through mEmbeddedSource. InitializeInheritance then settles the final type and the IL
 * class string in mTrueInheritedClass, which every emit method builds its field references from.
 * Analyze checks the structure and fills in names and properties. The emit methods then write
 * field declarations, construction code, property setup, grid data objects, user-event dispatch
 * and ActiveX sinks, while the XAML methods write the same control as markup.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection.Emit;
using Elmerio.TD.Compiler.Typhoon;
using Elmerio.TD.Compiler.DOM.XAML;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// A control node that is also a symbol. mClasses[0] holds the resolved base class symbol, and
    /// mBaseClasses[0] holds its name. Most of the members below read only index 0 of these lists,
    /// or the index stored in mClassWithTrueInheritance.
    /// </summary>
    public class Control : GUIBase, ISALDOM, IContainerSymbol, IGUISymbol
    {
        #region Member Data
        /// <summary>
        /// Filled by GetValuePropertySource during the structure pass of Analyze and exposed
        /// through ValuePropSource. It stays empty until that pass runs.
        /// </summary>
        private string      mValuePropertySource = "";
        /// <summary>
        /// Exposed through SideLink and reset to null by MarkDirty, so a dirty control never keeps
        /// a stale link.
        /// </summary>
        private ISymbol     mSideLink;
        /// <summary>
        /// Child controls with this flag set, or with mIsOnNavigator set, are skipped by
        /// WriteChildrenWithoutContainer when the parent writes its children to XAML.
        /// </summary>
        private bool        mIsOnTab;
        private bool        mIsOnNavigator;
        /// <summary>
        /// Set by the Type setter to the owning form's full name, then "::'", then the grid name,
        /// with the closing quote left off. The emit methods append a suffix plus "'" to form
        /// complete field names such as ..._ds'.
        /// </summary>
        private string      mDataSourceName = "";
        /// <summary>
        /// A nonzero key means the control stands for a child of a base class. LoadEmbeddedLinks
        /// and LoadSymbols branch on this value, and Save writes it out as ChildRefKey.
        /// </summary>
        private int         mClassChildRefKey;
        private int         mClassChildKey;
        /// <summary>
        /// Static, so every Control instance shares it. Analyze takes the current value and then
        /// increments it to give each unnamed label a distinct suffix, and nothing here resets it.
        /// </summary>
        static private int  mLblCtr;
        /// <summary>
        /// Analyze reports QuestWindowOnlyAllowedInActiveX when this flag is set on any control
        /// whose type is not ActiveX.
        /// </summary>
        private bool        mIsQuestWindow;
        /// <summary>
        /// Braces are trimmed from this value before it is encoded into the GuidAttribute of the
        /// emitted sink interface.
        /// </summary>
        private string      mEventInterfaceGUID = "";
        private bool		mEmitRelativePosition;
        private Control		mRelativePositionControl;
        /// <summary>
        /// Written as the XAML GroupName of a Radio control, so radios that share this index form
        /// one group.
        /// </summary>
        private int         mGroupIdx;
        /// <summary>
        /// A Radio control with this flag set gets IsChecked="true" in XAML, and every other radio
        /// gets IsTabStop="false".
        /// </summary>
        private bool        mFirstInGroup;
        /// <summary>
        /// Lazy cache for the ActiveXEvents property. It stays null until the first read, and
        /// children added after that read are not picked up.
        /// </summary>
        private List<Function> mActiveXEvents;
        /// <summary>
        /// Only written through the ZOrder setter, which clamps it at 0. It is emitted last, as the
        /// XAML Panel.ZIndex attribute.
        /// </summary>
        private int         mZOrder;
        #endregion

        #region Constructors
        public Control()
        {
            // Both constructors set mIsSymbol. The second constructor also hands the parent to
            // GUIBase.
            mIsSymbol = true;
        }

        public Control(ISALDOM parent)
            :   base(parent)
        {
            mIsSymbol = true;
        }
        #endregion

        #region Attributes
        /// <summary>
        /// The name of the first base class. It returns an empty string when the control has no
        /// base class names.
        /// </summary>
        public string BaseClass
        {
            get
            {
                // Only index 0 is read. Any further base class names in the list are ignored here.
                if (mBaseClasses.Count > 0)
                    return mBaseClasses[0];
                else
                    return "";
            }
            // A ChildGrid keeps its base class on the auto-created class rather than on itself.
            // Every other type stores the name at index 0, adding it when the list is empty and
            // replacing it otherwise.
            set
            {
                // This works both when the base class is changed by the compiler and when it is 
                // assigned for the first time in the DOM.
                if (mType == Datatype.ChildGrid)
                {
                    // Requires the auto class that the Type setter creates on the first change to
                    // ChildGrid. If the type is set to ChildGrid before that class exists,
                    // mClasses[0] fails.
                    GUIClass cls = mClasses[0] as GUIClass;
                    cls.AddBaseClass(value);
                }
                else
                { 
                    // A control keeps at most one base class name through this setter. Repeated
                    // assignments overwrite index 0 rather than adding more names.
                    if (mBaseClasses.Count == 0)
                        mBaseClasses.Add(value);
                    else
                        mBaseClasses[0] = value;
                }
            }
        }
        
        public int ClassChildRefKey
        {
            get
            {
                return mClassChildRefKey;
            }
            set
            {
                mClassChildRefKey = value;
            }
        }

        public int ClassChildKey
        {
            get
            {
                return mClassChildKey;
            }
            set
            {
                mClassChildKey = value;
            }
        }

        internal string DataSourceName
        {
            get
            {
                return mDataSourceName;
            }
            set
            {
                mDataSourceName = value;
            }
        }

        public bool EmitRelativePosition
        {
            get
            {
                return mEmitRelativePosition;
            }
            set
            {
                mEmitRelativePosition = value;
            }
        }
        
        internal bool FirstInGroup
        {
            get
            {
                return mFirstInGroup;
            }
            set
            {
                mFirstInGroup = value;
            }
        }
            
        /// <summary>
        /// Setting the flag to true recalculates any LocationX and LocationY properties for
        /// navigator placement. Setting it back to false only clears the flag and does not undo
        /// that recalculation.
        /// </summary>
        public bool IsOnNavigator 
        {
            get
            {
                return mIsOnNavigator;
            }
            set
            {
                mIsOnNavigator = value;
                if (value)
                {
                    // Each axis is recalculated only when it is defined, so a control with no
                    // LocationY still has its LocationX adjusted.
                    if (mProperties.IsDefined(PropertyType.LocationX))
                        ((SALSizeProperty)mProperties[PropertyType.LocationX]).CalculateRelativePositionIfNeed(this);
                    if (mProperties.IsDefined(PropertyType.LocationY))
                        ((SALSizeProperty)mProperties[PropertyType.LocationY]).CalculateRelativePositionIfNeed(this);
                }
            }
        }		
		
		public bool IsOnTab
        {
            get
            {
                return mIsOnTab;
            }
            set
            {
                mIsOnTab = value;
            }
        }

        public bool IsQuestWindow
        {
            get
            {
                return mIsQuestWindow;
            }
            set
            {
                mIsQuestWindow = value;
            }
        }

        internal int GroupIdx
        {
            get
            {
                return mGroupIdx;
            }
            set
            {
                mGroupIdx = value;
            }
        }

        public Control RelativePositionControl
        {
            get
            {
                return mRelativePositionControl;
            }
            set
            {
                mRelativePositionControl = value;
            }
        }
        
        /// <summary>
        /// Assigning a type also retypes the property set. The first change from NoneVoid to
        /// ChildGrid additionally builds the grid's auto class and its data source name.
        /// </summary>
        public override Datatype Type
        {
            get
            {
                return mType;
            }
            set
            {
                // The property set learns the new type before anything else, including in the case
                // where the type does not change.
                mProperties.ParentType = value;
                // The check reads mType before the assignment at the end of the setter. So only
                // the first NoneVoid-to-ChildGrid transition creates an auto class, and setting
                // ChildGrid a second time creates none.
                if (value == Datatype.ChildGrid && mType == Datatype.NoneVoid)
                {
                    // The new auto class becomes mClasses[0]. It is tied back to this grid through
                    // LinkedGrid, and to its hosting form through LinkedGridHost.
                    mClasses.Add(Application.GetApplication().CreateAutoClass());
                    ((GUIClass)mClasses[0]).hItem = hItem;
                    ((GUIClass)mClasses[0]).Type           = Datatype.ChildGrid;
                    ((GUIClass)mClasses[0]).LinkedGrid     = this;
                    // A grid placed on a toolbar is hosted by the toolbar's parent form, not by
                    // the toolbar itself.
                    if (mParent is Toolbar)
                        ((GUIClass)mClasses[0]).LinkedGridHost = (GUIBase)mParent.Parent;
                    else
                        ((GUIClass)mClasses[0]).LinkedGridHost = (GUIBase)mParent;
                    // An unnamed grid leaves its class unnamed, without a base class entry or a
                    // data source name. The Name setter gives the class a name later, once the
                    // grid is named.
                    if (mName != "")
                    {
                        ((GUIClass)mClasses[0]).Name = 
                            Application.GetApplication().GetUniqueClassName("C" + mName);
                        // The auto class name becomes this control's first base class name.
                        // LoadEmbeddedLinks later looks it up through mBaseClasses[0].
                        mBaseClasses.Add(mClasses[0].SymbolName);
                        // The form is found the same way as the grid host: a toolbar parent is
                        // skipped for its parent.
                        ISALDOM form = mParent is Toolbar ? mParent.Parent : mParent;
                        // Example: a form with full name F and a grid named grd give F::'grd. A
                        // grid named like its form gets "$2" appended, so its data field names
                        // differ from names derived from the form itself.
                        if (mName != form.Name)
                            mDataSourceName = form.FullName + "::'" + mName;
                        else
                            mDataSourceName = form.FullName + "::'" + mName + "$2";
                    }
                }
                // Assigned last, so the transition test above still sees the old type.
                mType = value;
            }
        }

        public string EventInterfaceGUID
        {
            get { return mEventInterfaceGUID; }
            set { mEventInterfaceGUID = value; }
        }

        /// <summary>
        /// Collects the Function children that are ActiveX messages on first access. Later reads
        /// return the same list.
        /// </summary>
        private List<Function> ActiveXEvents
        {
            get
            {
                if (mActiveXEvents == null)
                {
                    mActiveXEvents = new List<Function>();
                    // Children keep their order, so the sink interface and sink class declare
                    // events in child order.
                    foreach (ISALDOM child in mChildren)
                    {
                        Function function = child as Function;
                        if (function != null && function.IsActiveXMessage)
                            mActiveXEvents.Add(function);
                    }
                }
                return mActiveXEvents;
            }
        }

        internal int ZOrder
        {
            get
            {
                return mZOrder;
            }
            set
            {
                mZOrder = value >= 0 ? value : 0;
            }
        }
        #endregion

        #region DOM Support

        /// <summary>
        /// Binds a control that refers to a base class child (nonzero mClassChildRefKey) to that
        /// child, and rewrites its name and type from it. Setting mIsEmbedded first makes a second
        /// call skip the lookup.
        /// </summary>
        internal override void LoadEmbeddedLinks()
        {
            ISALDOM embeddedSource = null;

            try
            {
                if (mClassChildRefKey != 0 && !mIsEmbedded)
                {
                    mIsEmbedded = true;
                    // The search starts from the control's container: a toolbar's parent form, a
                    // form or GUI parent directly, or the control itself for any other parent.
                    GUIBase baseForControl;
                    // if we have a linked grid we look in the grid first and if we cannot find it there 
                    // we search the grid's linked container
                    if (this.Parent is Toolbar)
                        baseForControl = this.Parent.Parent as GUIBase;
                    else if (this.Parent is FormBase || this.Parent is GUIBase)
                        baseForControl = this.Parent as GUIBase;
                    else
                        baseForControl = this;
                    // mBaseClasses[0] must exist. If the list is empty, the index throws, and the
                    // general catch below reports BaseClassLoad.
                    ISymbol baseSymbol;
                    if (CompilationContext.SymbolTable.FindItem(mBaseClasses[0], out baseSymbol))
                    {
                        // External base classes take the else branch. They clear the base class
                        // names and undo the embedded mark.
                        if (!(baseSymbol is ExternalClass))
                        {
                            // An auto-created class (the class a ChildGrid builds for itself) does
                            // not hold the child. So the container's own base classes are
                            // searched, skipping GeneralWindow and Object types, and the loop
                            // stops at the first that holds the key.
                            if (((GUIClass)baseSymbol).AutoCreated)
                            {
                                foreach (string baseClass in baseForControl.BaseClasses)
                                {
                                    // baseSymbol is reused as the loop variable. After a
                                    // successful break, the calls below run against the container
                                    // base class that was found.
                                    if (CompilationContext.SymbolTable.FindItem(baseClass, out baseSymbol)
                                        && baseSymbol.DataType != Datatype.GeneralWindow
                                        && baseSymbol.DataType != Datatype.Object
                                        && ((GUIBase)baseSymbol).FindEmbeddedChild(mClassChildRefKey, ref embeddedSource, false))
                                        break;
                                }
                            }
                            // The lookup with the last argument false supplies the embedded source
                            // recorded in mEmbeddedSource.
                            if (((GUIBase)baseSymbol).FindEmbeddedChild(mClassChildRefKey, ref embeddedSource, false))
                                mEmbeddedSource = embeddedSource;
                            // The lookup with the last argument true decides whether the control
                            // is rebound to the source's name and type. When it fails,
                            // ControlNotFound_NEW is reported against this control.
                            if (((GUIBase)baseSymbol).FindEmbeddedChild(mClassChildRefKey, ref embeddedSource, true))
                            {
                                // A non-grid control drops its base class names, and becomes a
                                // SplitterBar when the source is one. A ChildGrid keeps the names
                                // of its auto class.
                                if (mType != Datatype.ChildGrid)
                                {
                                    mBaseClasses.Clear();
                                    if (embeddedSource.Type == Datatype.SplitterBar)
                                        mType = Datatype.SplitterBar;
                                }
                                // The full name is built from the namespace, the class owning the
                                // source, and this control's name. For example, App, cBase and
                                // btnOk give 'App'.'cBase'::'btnOk'. The toolbar case goes one
                                // level higher to reach the owning class.
                                if (this.Parent is Toolbar)
                                    mFullName = "'" + Application.Namespace + "'." + "'" + embeddedSource.Parent.Parent.Name + "'" + "::" + "'" + mName + "'";
                                else
                                    mFullName = "'" + Application.Namespace + "'." + "'" + embeddedSource.Parent.Name + "'" + "::" + "'" + mName + "'";
                            }
                            else
                                // The control is defined in a library, but the defining class in the main application
                                // does not include a definition of it.  This is an error.
                                CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.ControlNotFound_NEW, ErrorSeverity.Error, this.mhItem, mName);
                        }
                        else
                        {
                            // This is a workaround for fact that the compiler can compile '.unspecified.' baseclasses,
                            // while the runtime control can't.
                            if (baseSymbol.SymbolName == "cSplitterWindow" && this.Name == "ccSplitter")
                            {
                                // mFullName becomes the SplitterWindow IL type plus "::" plus the
                                // name, and the control turns into a SplitterBar.
                                mFullName = Datatype.SplitterWindow.ToILString("") + "::" + this.Name;
                                mType = Datatype.SplitterBar;
                                // Clearing the key makes LoadSymbols take the base path for this
                                // control from now on.
                                mClassChildRefKey = 0;
                            }
                            mBaseClasses.Clear();
                            // Undoing the mark means a later call to LoadEmbeddedLinks tries the
                            // lookup again.
                            mIsEmbedded = false;
                        }
                    }
                    else
                    {
                        // When the base class name is not in the symbol table, a container based
                        // on cQuickTabsForm gets UnsupportedControlOnQuickTabs. Any other
                        // container gets BaseClassNotFound, naming its first base class.
                        if (baseForControl.BaseClasses[0] == "cQuickTabsForm")
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.UnsupportedControlOnQuickTabs, ErrorSeverity.Error, baseForControl.hItem, "");
                        else
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.BaseClassNotFound, ErrorSeverity.Error, baseForControl.hItem, baseForControl.BaseClasses[0]);
                    }
                }
                // The base class pass runs for every control, whether or not it refers to an
                // embedded child.
                base.LoadEmbeddedLinks();
            }
            catch (LoadException e)
            {
                // Only a fatal LoadException propagates. Other load exceptions end the pass for
                // this control without adding an error here.
                if (e.FailureSeverity == ErrorSeverity.TerminateProcess)
                    throw e;
            }
            catch (Exception)
            {
                // Any other exception is recorded as a BaseClassLoad error against this control.
                CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.BaseClassLoad, ErrorSeverity.Error, mhItem, mName);
            }
        }

        /// <summary>
        /// An MDI parent gives 'Namespace'.ParentName::name, with the name used as is. Class,
        /// GUIClass and Form parents prefix the IL-safe name with the parent's full name. A toolbar
        /// uses its own parent's full name. Any other parent leaves mFullName unchanged.
        /// </summary>
        protected override void SetFullName()
        {
            if (mParent is MDI)
                mFullName = "'" + Application.Namespace + "'." + mParent.Name + "::" + mName;
            else if (mParent is Class || mParent is GUIClass || mParent is Form || mParent is MDI)
                mFullName = mParent.FullName + "::" + Utils.GetILSafeValue(mName);
            else if (mParent is Toolbar)
                mFullName = mParent.Parent.FullName + "::" + Utils.GetILSafeValue(mName);
        }

        /// <summary>
        /// Settles the final control type and the IL class string for fields, records which base
        /// class holds true inheritance, then recurses into the children.
        /// </summary>
        internal override void InitializeInheritance()
        {
            try
            {
                // An embedded control copies its source's results, and initializes the source
                // first if it has not been initialized yet.
                if (IsEmbedded)
                {
                    // The InheritanceInitialized check keeps a source shared by several controls
                    // from being initialized twice.
                    if (!((SALDOMBase)mEmbeddedSource).InheritanceInitialized)
                        ((SALDOMBase)mEmbeddedSource).InitializeInheritance();
                    mTrueInheritedClass = mEmbeddedSource.TrueInheritedClass;
                    if (mEmbeddedSource.Type != Type)
                        mType = mEmbeddedSource.Type;
                }
                else if (mClasses.Count == 0)
                {
                    // Without a base class, the control is typed by its own datatype's IL string.
                    // An index of -1 marks this case for ClassSymbol, GetValuePropertySource,
                    // Analyze and the WPFHost XAML.
                    mTrueInheritedClass = mType.ToILString("");
                    mClassWithTrueInheritance = -1;
                }
                else
                {
                    // Only a base class of a control type can retype the control. An
                    // UnknownControl or List takes that type, and any other mismatch is a fatal
                    // BaseClassTypeMismatch_NEW.
                    if (mType != mClasses[0].DataType)
                    {
                        if (mClasses[0].DataType.IsControl)
                        {
                            // Set the control's type as a control based on the parents's type.
                            if (mType == Datatype.UnknownControl || mType == Datatype.List)
                            {
                                mType = mClasses[0].DataType;
                                // The property set is switched along with the type, so properties
                                // of the new control type apply.
                                mProperties.SwitchParentType(mType);
                            }
                            else
                                CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.BaseClassTypeMismatch_NEW, ErrorSeverity.TerminateProcess, this.mhItem,
                                    mType.ToSALString(), mClasses[0].DataType.ToSALString());
                        }
                    }
                    // For example, a base class with full name X gives "class X".
                    // EmitInstantiation strips the text up to the first space to get the
                    // constructor owner.
                    mTrueInheritedClass   = "class " + mClasses[0].FullName;
                    mClassWithTrueInheritance = 0;
                }
                // The flag is set before the children run, so a child that reaches back to this
                // control sees it as initialized.
                mInheritanceInitialized = true;
                foreach (SALDOMBase child in mChildren)
                    child.InitializeInheritance();
            }
            catch (LoadException e)
            {
                if (e.FailureSeverity == ErrorSeverity.TerminateProcess)
                    throw e;
            }
            catch
            {
                // Any other failure is reported as ControlLoad, with the message
                // ParentName->ControlName.
                CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.ControlLoad, ErrorSeverity.Error, this.mhItem, mParent.Name + "->" + mName);
            }
        }

        /// <summary>
        /// For each Column child, emits IL for
        /// this.grid.MasterGridViewTemplate.Columns.Add(this.column). Each column field is named
        /// grid_column on the form.
        /// </summary>
        internal void EmitColumnsCollection()
        {
            string parentFormName;

            // On a toolbar, the column fields live on the toolbar's parent form.
            if (this.Parent is Toolbar)
                parentFormName = this.Parent.Parent.FullName;
            else
                parentFormName = this.Parent.FullName;

            foreach (ISALDOM child in this.Children)
            if (child is Column)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, this.mhItem);
                // The grid field is loaded by its type and full name. Both come from
                // InitializeInheritance and SetFullName, which must have run before this.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, this.mTrueInheritedClass + " " + this.mFullName, this.mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [Telerik.WinControls.GridView]Telerik.WinControls.UI.GridViewTemplate [Telerik.WinControls.GridView]Telerik.WinControls.UI.RadGridView::get_MasterGridViewTemplate()", this.mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [Telerik.WinControls.GridView]Telerik.WinControls.UI.GridViewColumnCollection [Telerik.WinControls.GridView]Telerik.WinControls.Data.DataAccessComponent::get_Columns()", this.mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, this.mhItem);
                // The column field name is made from the form's full name, "::", the grid name,
                // "_" and the column name. It must match the field declared for that column.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class " + ((Column)child).UIBaseClass + " " + parentFormName + "::" + this.mName + "_" + child.Name, this.mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void class [mscorlib]System.Collections.ObjectModel.Collection`1<class [Telerik.WinControls.GridView]Telerik.WinControls.UI.GridViewDataColumn>::Add(!0)", this.mhItem);
            }
        }

        /// <summary>
        /// Delegates property emission to each Column child in child order. Other children are
        /// skipped.
        /// </summary>
        internal void EmitColumnProperties()
        {
            foreach (ISALDOM child in this.Children)
            if (child is Column)
                ((Column)child).EmitProperties();
        }

        /// <summary>
        /// Writes the class-level .field lines for this control and, depending on its type, for its
        /// grid data objects, navigator panes or tree nodes.
        /// </summary>
        internal void EmitDeclaration()
        {
            // Embedded controls and splitter bars get no field of their own here.
            if (!mIsEmbedded && mType != Datatype.SplitterBar)
                CompilationContext.EmitEngine.Add("  .field public " + mTrueInheritedClass + " " + Utils.GetILSafeValue(mName));
       
            // The grid data fields are declared only when the grid's owner, looking past a
            // toolbar, is not a GUIClass. The same test guards the grid code in EmitInstantiation
            // and EmitProperties.
            if (mType == Datatype.ChildGrid)
            {
                if (!(this.Parent is GUIClass) && !(this.Parent is Toolbar) || (this.Parent is Toolbar && !(this.Parent.Parent is GUIClass)))
                {
                    // Drops everything up to and including "::'". For example, F::'grd gives grd,
                    // and the fields become grd_ds, grd_dt, grd_colSalRowFlagsDT and
                    // grd_<column>DT.
                    string nameWOPrefix = mDataSourceName.Substring(mDataSourceName.IndexOf("::") + 3);

                    // Declare these objects only once; for example if we have a <grid> instantiated as a <list>
                    // we don't want to declare the data objects each time we instantiate the <list> but only the 1st time.
                    CompilationContext.EmitEngine.Add("  .field assembly class [System.Data]System.Data.DataSet " + Utils.GetILSafeValue(nameWOPrefix + "_ds"));
                    CompilationContext.EmitEngine.Add("  .field assembly class [System.Data]System.Data.DataTable " + Utils.GetILSafeValue(nameWOPrefix + "_dt"));
                    CompilationContext.EmitEngine.Add("  .field assembly class [System.Data]System.Data.DataColumn " + Utils.GetILSafeValue(nameWOPrefix + "_colSalRowFlagsDT"));
                    // One DataColumn field is declared for each Column child.
                    // EmitDataObjectsInstantiation and EmitDataSource refer to it as
                    // mDataSourceName + "_" + column + "DT'".
                    foreach (ISALDOM child in this.Children)
                    if (child is Column)
                        CompilationContext.EmitEngine.Add("  .field assembly class [System.Data]System.Data.DataColumn " + Utils.GetILSafeValue(nameWOPrefix + "_" + child.Name + "DT"));
                }
            }
            else if (mType == Datatype.Navigator)
            { 
                // Navigators and tree controls forward declaration to their NavPane and TreeNode
                // children.
                foreach (ISALDOM child in mChildren)
                if (child is NavPane) 
                    ((NavPane)child).EmitDeclaration();
            }
            else if (mType == Datatype.TreeControl)
            {
                foreach (ISALDOM child in mChildren)
                if (child is TreeNode)
                    ((TreeNode)child).EmitDeclaration();
            }
        }

        /// <summary>
        /// Emits constructor code that creates the control and stores it in its field, then creates
        /// the nested objects its type needs.
        /// </summary>
        internal void EmitInstantiation()
        {
            int colIdx = 0;

            // An embedded control gets no newobj here.
            if (!mIsEmbedded)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                // For example, "class X" becomes "instance void X::.ctor()". The text after the
                // first space of mTrueInheritedClass names the constructor owner.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::.ctor()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, mTrueInheritedClass + " " + mFullName, mhItem);
            }

            // The grid branch uses the same owner test as EmitDeclaration, so only grids whose
            // data fields were declared instantiate them.
            if (mType == Datatype.ChildGrid)
            {
                if (!(this.Parent is GUIClass) && !(this.Parent is Toolbar) || (this.Parent is Toolbar && !(this.Parent.Parent is GUIClass)))
                {
                    foreach (ISALDOM child in this.mChildren)
                    {
                        if (child is Column)
                        {
                            // The index starts at 1 and counts only Column children. Other
                            // children do not advance it.
                            colIdx++;
                            ((Column)child).EmitInstantiation(colIdx);
                        }
                    }
                    // The data objects are created after all column objects.
                    EmitDataObjectsInstantiation();
                }
            }
            else if (mType == Datatype.Tabs)
            {
                // Only non-embedded tab pages are instantiated here.
                foreach (ISALDOM child in mChildren)
                if (child is TabPage && !((TabPage)child).IsEmbedded)
                    ((TabPage)child).EmitInstantiation();
            }
            else if (mType == Datatype.Navigator)
            {
                foreach (ISALDOM child in mChildren)
                if (child is NavPane)
                    ((NavPane)child).EmitInstantiation();
            }
            else if (mType == Datatype.TreeControl)
            {
                foreach (ISALDOM child in mChildren)
                if (child is TreeNode)
                    ((TreeNode)child).EmitInstantiation();
            }
        }

        /// <summary>
        /// Emits the newobj and stfld pairs for the grid's DataSet, DataTable, row-flags DataColumn
        /// and one DataColumn per Column child.
        /// </summary>
        internal void EmitDataObjectsInstantiation()
        {
            // The form is only used for the row-flags field when the grid's parent is a
            // TopLevelGrid.
            ISALDOM form = this.Parent is Toolbar ? this.Parent.Parent : this.Parent;

            // instantiate the 1st level DataObjects
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [System.Data]System.Data.DataSet::.ctor()", mhItem);
            // mDataSourceName lacks its closing quote. Appending "_ds'" gives a complete quoted
            // field, such as F::'grd_ds'.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, "class [System.Data]System.Data.DataSet " + mDataSourceName + "_ds'", mhItem);

            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [System.Data]System.Data.DataTable::.ctor()", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, "class [System.Data]System.Data.DataTable " + mDataSourceName + "_dt'", mhItem);

            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [System.Data]System.Data.DataColumn::.ctor()", mhItem);
            // Under a TopLevelGrid, the row-flags column is the form's colSalRowFlagsDT. Otherwise
            // it is the grid's own _colSalRowFlagsDT field.
            if (this.Parent is TopLevelGrid)
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, "class [System.Data]System.Data.DataColumn " + form.FullName + "::colSalRowFlagsDT", mhItem);
            else
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, "class [System.Data]System.Data.DataColumn " + mDataSourceName + "_colSalRowFlagsDT'", mhItem);
               
            // instantiate the 2nd level DataObjects
            foreach (ISALDOM child in this.Children)
            if (child is Column)
            {
                // The column fields follow in child order, addressed through the column's parent
                // under a TopLevelGrid and through mDataSourceName otherwise.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [System.Data]System.Data.DataColumn::.ctor()", mhItem);
                if (this.Parent is TopLevelGrid)
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, "class [System.Data]System.Data.DataColumn " + child.Parent.FullName + "::'" + child.Name + "DT'", mhItem);
                 else
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, "class [System.Data]System.Data.DataColumn " + mDataSourceName + "_" + child.Name + "DT'", mhItem);
            }
        }

        /// <summary>
        /// Wires the data objects together: it names the set and the table, adds the table to the
        /// set, adds the row-flags column followed by each column to the table, and gives every
        /// column a type and a name.
        /// </summary>
        internal void EmitDataSource()
        {
            ISALDOM form = this.Parent is Toolbar ? this.Parent.Parent : this.Parent;

            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataSet " + mDataSourceName + "_ds'", mhItem);
            // The runtime names are the bare control name plus _ds and _dt. For example, grid grd
            // gives the set grd_ds and the table grd_dt.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + mName + "_ds\"", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Data]System.Data.DataSet::set_DataSetName(string)", mhItem); 
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataTable " + mDataSourceName + "_dt'", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + mName + "_dt\"", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Data]System.Data.DataTable::set_TableName(string)", mhItem); 
            // Adds the table to the set's Tables collection, which makes the table part of the
            // DataSet.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataSet " + mDataSourceName + "_ds'", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [System.Data]System.Data.DataTableCollection [System.Data]System.Data.DataSet::get_Tables()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataTable " + mDataSourceName + "_dt'", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Data]System.Data.DataTableCollection::Add(class [System.Data]System.Data.DataTable)", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataTable " + mDataSourceName + "_dt'", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [System.Data]System.Data.DataColumnCollection [System.Data]System.Data.DataTable::get_Columns()", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            // The row-flags column is added before any data column, so it is the table's first
            // column.
            if (this.Parent is TopLevelGrid)
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataColumn " + form.FullName + "::colSalRowFlagsDT", mhItem);
            else
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataColumn " + mDataSourceName + "_colSalRowFlagsDT'", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Data]System.Data.DataColumnCollection::Add(class [System.Data]System.Data.DataColumn)", mhItem);
                
            // The data columns are added in child order after the row-flags column.
            foreach (ISALDOM child in this.Children)
            if (child is Column)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataTable " + mDataSourceName + "_dt'", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [System.Data]System.Data.DataColumnCollection [System.Data]System.Data.DataTable::get_Columns()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                if (this.Parent is TopLevelGrid)
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataColumn " + child.Parent.FullName + "::'" + child.Name + "DT'", mhItem);
                else
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataColumn " + mDataSourceName + "_" + child.Name + "DT'", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Data]System.Data.DataColumnCollection::Add(class [System.Data]System.Data.DataColumn)", mhItem);
            }

            // Set up datatype of rowsFlagsDT
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            if (this.Parent is TopLevelGrid)
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataColumn " + this.Parent.FullName + "::colSalRowFlagsDT", mhItem);
            else
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataColumn " + mDataSourceName + "_colSalRowFlagsDT'", mhItem);
            // The row-flags column is typed as Int32 and named colSalRowFlags.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldtoken, "[mscorlib]System.Int32", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "class [mscorlib]System.Type [mscorlib]System.Type::GetTypeFromHandle(valuetype [mscorlib]System.RuntimeTypeHandle)", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Data]System.Data.DataColumn::set_DataType(class [mscorlib]System.Type)", mhItem);

            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            if (this.Parent is TopLevelGrid)
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataColumn " + this.Parent.FullName + "::colSalRowFlagsDT", mhItem);
            else
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataColumn " + mDataSourceName + "_colSalRowFlagsDT'", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"colSalRowFlags\"", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Data]System.Data.DataColumn::set_ColumnName(string)", mhItem);

            // Set up datatype of data column
            foreach (ISALDOM child in this.Children)
            if (child is Column)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                if (this.Parent is TopLevelGrid)
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataColumn " + child.Parent.FullName + "::'" + child.Name + "DT'", mhItem);
                else
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataColumn " + mDataSourceName + "_" + child.Name + "DT'", mhItem);
                // The column type is chosen in order: a Picture cell becomes uint8[]. Otherwise
                // the Datatype property decides: Decimal gives System.Decimal, String gives
                // System.String, Date gives System.DateTime, and anything else gives
                // System.Object.
                string typeStr = null;
                if (((Column)child).CellType == SALColumnCellType.Picture)
                    typeStr = "uint8[]";
                else
                {
                    // The Datatype property's IL value is turned back into a Datatype for the
                    // comparison. A column without that property therefore fails here unless it
                    // has a Picture cell.
                    Datatype dataType = Datatype.FromEnumValue(((Column)child).Properties[PropertyType.Datatype].ILValue);
                    if (dataType == Datatype.Decimal)
                        typeStr = "[mscorlib]System.Decimal";
                    else if (dataType == Datatype.String)
                        typeStr = "[mscorlib]System.String";
                    else if (dataType == Datatype.Date)
                        typeStr = "[mscorlib]System.DateTime";
                    else
                        typeStr = "[mscorlib]System.Object";
                }
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldtoken, typeStr, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "class [mscorlib]System.Type [mscorlib]System.Type::GetTypeFromHandle(valuetype [mscorlib]System.RuntimeTypeHandle)", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Data]System.Data.DataColumn::set_DataType(class [mscorlib]System.Type)", mhItem);

                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                if (this.Parent is TopLevelGrid)
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataColumn " + child.Parent.FullName + "::'" + child.Name + "DT'", mhItem);
                 else
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataColumn " + mDataSourceName + "_" + child.Name + "DT'", mhItem);
                    // The DataColumn takes the column child's own name, while the field that holds
                    // it carries the DT suffix.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + child.Name + "\"", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Data]System.Data.DataColumn::set_ColumnName(string)", mhItem);
            }
        }

        /// <summary>
        /// For a ChildGrid only, emits ISupportInitialize.BeginInit on the grid, the DataSet and
        /// the DataTable, in that order. EmitEndInits emits the matching EndInit calls in the same
        /// order.
        /// </summary>
        internal void EmitBeginInits()
        {
            if (mType == Datatype.ChildGrid)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System]System.ComponentModel.ISupportInitialize::BeginInit()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataSet " + mDataSourceName + "_ds", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System]System.ComponentModel.ISupportInitialize::BeginInit()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataTable " + mDataSourceName + "_dt", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System]System.ComponentModel.ISupportInitialize::BeginInit()", mhItem);
            }
        }

        /// <summary>
        /// Counterpart of EmitBeginInits for a ChildGrid. It ends initialization of the grid, the
        /// set and the table.
        /// </summary>
        internal void EmitEndInits()
        {
            if (mType == Datatype.ChildGrid)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System]System.ComponentModel.ISupportInitialize::EndInit()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataSet " + mDataSourceName + "_ds", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System]System.ComponentModel.ISupportInitialize::EndInit()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataTable " + mDataSourceName + "_dt", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System]System.ComponentModel.ISupportInitialize::EndInit()", mhItem);
            }
        }

        // ------------------------------------------------------------------
        // EmitProperties()
        // Emit Instructions to set control properties to their defaults.
        // This code will be embedded in the class's InitUI() methoc.
        // ------------------------------------------------------------------
        internal void EmitProperties()
        {
            // An embedded control gets no set_Name call here. Every other control has its Windows
            // Forms Name set to its DOM name.
            if (!mIsEmbedded)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + mName + "\"", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.Control::set_Name(string)", mhItem);   
            }
        
            // The general property set is emitted first. The type-specific steps below come after
            // it.
            mProperties.Emit(this);
            // Do any propeties emitted inline
            if (mType == Datatype.List)
            {
                // Assign ListValues.
                if (mProperties.IsDefined(PropertyType.ListValues))
                    mProperties[PropertyType.ListValues].Emit(this);
            }
            else if (mType == Datatype.VisList)
            {
                // The behavior value is chosen by the base class name: cColorListBox gives 3,
                // cPictureListBox gives 2, and cRadioListBox gives 1.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
                if (mClasses[0].SymbolName == "cColorListBox")
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_3, mhItem);
                else if (mClasses[0].SymbolName == "cPictureListBox")
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_2, mhItem);
                else if (mClasses[0].SymbolName == "cRadioListBox")
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_1, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + Utils.GetIL(RuntimeAssembly.Win) + "Elmerio.TD.Runtime.Windows.VisListBox::set_BehaviorType(int32)", mhItem);
            }
            else if (mType == Datatype.ComboBox)
            {
                // Sorted is emitted before ListValues.
                mProperties[PropertyType.Sorted].Emit(this);
                // Assign ListValues.
                if (mProperties.IsDefined(PropertyType.ListValues))
                    mProperties[PropertyType.ListValues].Emit(this);
            }
            else if (mType == Datatype.ChildGrid)
            {
                // Columns are added to the grid, then given their properties, then the data
                // objects are wired, and only then is the DataTable bound as the grid's
                // DataSource.
                if (!(this.Parent is GUIClass) && !(this.Parent is Toolbar) || (this.Parent is Toolbar && !(this.Parent.Parent is GUIClass)))
                {
                    EmitColumnsCollection();
                    EmitColumnProperties();
                    EmitDataSource();

                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [Telerik.WinControls.GridView]Telerik.WinControls.UI.GridViewTemplate [Telerik.WinControls.GridView]Telerik.WinControls.UI.RadGridView::get_MasterGridViewTemplate()", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataTable " + mDataSourceName + "_dt", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [Telerik.WinControls.GridView]Telerik.WinControls.Data.DataAccessComponent::set_DataSource(object)", mhItem);
                }
            }
            else if (mType == Datatype.Tabs)
            {
                this.EmitTabProperties();
            }
            else if (mType == Datatype.Navigator)
            {
                this.EmitNavigatorProperties();
            }
            else if (mType == Datatype.Multiline)
            {
                // MultiLine must be specified in the constructor or only a single line gets rendered.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_1, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.TextBoxBase::set_Multiline(bool)", mhItem);
            }
            else if (mType == Datatype.TreeControl)
            {
                this.EmitTreeProperties();
            }
            else if (mType == Datatype.Picture)
            {
                this.EmitPictureProperties();
            }
        }

        /// <summary>
        /// Emits picture setup only when FileName is defined and non-empty. FileStorage then
        /// chooses between loading an embedded resource and pointing at a file.
        /// </summary>
        private void EmitPictureProperties()
        {
            if (mProperties.IsDefined(PropertyType.FileName) && mProperties[PropertyType.FileName].Value != "")
            {
                // Only the exact value "Internal" takes the resource branch. Any other value is
                // treated as external.
                if (mProperties[PropertyType.FileStorage].Value == "Internal")
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
                    // The storage value is 1 on this branch and 0 on the file branch.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_1, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + 
                        Datatype.Picture.ToILString("") + "::set_FileStorage(valuetype [Elmerio.TD.Runtime.Windows]Elmerio.TD.Runtime.Windows.FileStorage)", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
                    // The image is fetched as a resource, by application name and the image
                    // property's resource name, then cast to System.Drawing.Image.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + CompilationContext.AppName + "\"", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + ((SALImageProperty)mProperties[PropertyType.FileName]).ResourceName + "\"", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "object [" + AssemblyUtils.GetAssemblyName(RuntimeAssembly.Win, CompilationContext.CompileTarget) + "]Elmerio.TD.Runtime.Windows.SalResource::GetObject(string,string)", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Castclass, "class [System.Drawing]System.Drawing.Image", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + 
                        Datatype.Picture.ToILString("") + "::set_Image(class [System.Drawing]System.Drawing.Image)", mhItem);
                }
                else
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " +
                        Datatype.Picture.ToILString("") + "::set_FileStorage(valuetype [Elmerio.TD.Runtime.Windows]Elmerio.TD.Runtime.Windows.FileStorage)", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
                    // Backslashes are doubled for the IL string literal. For example, C:\img\a.bmp
                    // is written as C:\\img\\a.bmp.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + mProperties[PropertyType.FileName].Value.Replace(@"\", @"\\") + "\"", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " +
                        Datatype.Picture.ToILString("") + "::set_FileName(string)", mhItem);
                }
            }
        }

        /// <summary>
        /// Emits a call that links this control to the given label control. Labels, group boxes,
        /// lines and frames get no link.
        /// </summary>
        internal void EmitLabelAssociation(Control assocLabel)
        {
            if (mType != Datatype.Label && mType != Datatype.GroupBox && mType != Datatype.Line &&
                mType != Datatype.Frame)
            {
                string typeStr;

                // The four text box variants share the TextBox setter, so one IL type serves all
                // of them.
                if (mType == Datatype.TextBoxBinary || mType == Datatype.TextBoxDateTime ||
                    mType == Datatype.TextBoxDecimal || mType == Datatype.TextBoxString)
                    typeStr = Datatype.TextBox.ToILString("");
                else
                    typeStr = mType.ToILString("");
                // Strips the leading "class " so only the type name prefixes ::set_Label.
                typeStr = typeStr.Substring(typeStr.IndexOf(" ") + 1);
                
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, assocLabel.TrueInheritedClass + " " + assocLabel.FullName, mhItem);

                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + typeStr +
                    "::set_Label(class [System.Windows.Forms]System.Windows.Forms.Label)", mhItem);
            }
        }

        /// <summary>
        /// Adds each TreeNode child to the tree's Nodes, emits that node's properties, and finally
        /// asks the runtime tree to initialize its items.
        /// </summary>
        private void EmitTreeProperties()
        {
            foreach (ISALDOM child in this.Children)
            {
                if (child is TreeNode)
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [System.Windows.Forms]System.Windows.Forms.TreeNodeCollection [System.Windows.Forms]System.Windows.Forms.TreeView::get_Nodes()", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, ((SALDOMBase)child).TrueInheritedClass + " " + child.FullName, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance int32 [System.Windows.Forms]System.Windows.Forms.TreeNodeCollection::Add(class [System.Windows.Forms]System.Windows.Forms.TreeNode)", mhItem);
                    // TreeNodeCollection.Add returns the new index, which is not used, so it is
                    // popped to keep the stack balanced.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Pop, mhItem);

                    ((TreeNode)child).EmitProperties();
                }
            }

            // Update default child nodes, and select default node (if any).
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
            // Emitted once, after every node has been added and had its properties set.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + Utils.GetIL(RuntimeAssembly.Win) + "Elmerio.TD.Runtime.Windows.SalTreeView::InitializeTreeItems()", mhItem);
        }

        private void EmitTabProperties()
        {
            // Make the TabControl take up all of the container's client area
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
            // 5 is DockStyle.Fill in Windows Forms.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_5, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.Control::set_Dock(valuetype [System.Windows.Forms]System.Windows.Forms.DockStyle)", mhItem);

            // Every TabPage child gets its properties emitted, whether or not it was added to the
            // tab control here.
            foreach (ISALDOM child in this.Children)
                if (child is TabPage)
                {
                    // Code needes to be dumped for tabpage objects autocreated in the main app. Tab Pages
                    // created in foreign libraries will be created when their parent's class method, CreateUI,
                    // is called.
                    if(!((TabPage)child).IsEmbedded)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection [System.Windows.Forms]System.Windows.Forms.Control::get_Controls()", mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, ((SALDOMBase)child).TrueInheritedClass + " " + child.FullName, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection::Add(class [System.Windows.Forms]System.Windows.Forms.Control)", mhItem);
                    }

                    ((TabPage)child).EmitProperties();
                }
        }

        // Any initialization for Navigator Panes to be placed in the "Add..." method.
        private void EmitNavigatorProperties()
        {
            // All panes get their properties emitted first. A second pass then adds them to the
            // navigator's Panes collection.
            foreach (ISALDOM child in this.Children)
            if (child is NavPane)
                ((NavPane)child).EmitProperties();

            // Add panes to the Navigator control
            foreach (ISALDOM child in this.Children)
            if (child is NavPane)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.NavigationPaneList [Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.NavigationBar::get_Panes()", mhItem);

                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, ((SALDOMBase)child).TrueInheritedClass + " " + child.FullName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.NavigationPaneList::Add(class [Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.NavigationPane)", mhItem);
            }
        }

        /// <summary>
        /// Emits a method for each message handler child. For an ActiveX control with ActiveX
        /// events, it also emits the nested sink types.
        /// </summary>
        public void EmitEventMethods()
        {
            // emit class message handler methods
            foreach (ISALDOM child in this.mChildren)
            {
                Function function = child as Function;
                if (function != null && function.IsMessage)
                    function.Emit();
            }

            // emit ActiveX message handling from the ActiveXEvent and SinkInterface and SinkImpl classes
            if (mType == Datatype.ActiveX && ActiveXEvents.Count != 0)
                EmitActiveXMessageSink(ActiveXEvents);
        }

        /// <summary>
        /// Emits two nested types named after the control: an interface declaring each event with
        /// its DispId, and a class implementing it. The class holds the parent form in formInst and
        /// forwards each event to the form.
        /// </summary>
        private void EmitActiveXMessageSink(List<Function> activeXEvents)
        {
            // Define sink interface
            CompilationContext.EmitEngine.Add(".class interface abstract auto ansi import nested public " + mName + "_SinkInterface");
            CompilationContext.EmitEngine.Add("{");
            CompilationContext.EmitEngine.Add("\t.custom instance void [mscorlib]System.Runtime.InteropServices.GuidAttribute::.ctor(string) = (" +
                Utils.EncodeAttributeData(mEventInterfaceGUID.Trim(new char[] {'{', '}'})) + ")");
            CompilationContext.EmitEngine.Add("\t.custom instance void [mscorlib]System.Runtime.InteropServices.InterfaceTypeAttribute::.ctor(valuetype [mscorlib]System.Runtime.InteropServices.ComInterfaceType) = ( 01 00 02 00 00 00 00 00 )");
            foreach (Function activeXEvent in activeXEvents)
            {
                activeXEvent.EmitDeclaration(null, true);
                CompilationContext.EmitEngine.Add("\t{");
                // Each event carries its DispatchID as an encoded DispIdAttribute argument.
                CompilationContext.EmitEngine.Add("\t.custom instance void [mscorlib]System.Runtime.InteropServices.DispIdAttribute::.ctor(int32) = ( " + Utils.EncodeAttributeData(activeXEvent.DispatchID) + " )");
                CompilationContext.EmitEngine.Add("\t}");
            }
            CompilationContext.EmitEngine.Add("}");

            // Define sink implementation
            CompilationContext.EmitEngine.Add(".class auto ansi nested public beforefieldinit " + mName + "_SinkImpl");
            CompilationContext.EmitEngine.Add("\textends [mscorlib]System.Object");
            // The interface is referenced as nested in the parent's type, using the same parent
            // full name as the sink setup.
            CompilationContext.EmitEngine.Add("\timplements " + mParent.FullName + "/" + mName + "_SinkInterface");
            {
                CompilationContext.EmitEngine.Add("{");
                CompilationContext.EmitEngine.Add("\t.field private class " + mParent.FullName + " formInst");

                CompilationContext.EmitEngine.Add("\t.method public hidebysig specialname rtspecialname");
                {
                    // The constructor takes the form instance and stores it in formInst.
                    // EmitActiveXEventSetup calls it with this.
                    CompilationContext.EmitEngine.Add("\t\tinstance void  .ctor(class " + mParent.FullName + " pFrm) cil managed");
                    CompilationContext.EmitEngine.Add("\t{");
                    CompilationContext.EmitEngine.Add("\t.maxstack 16");

                    CompilationContext.EmitEngine.Add("\tldarg.0");
                    CompilationContext.EmitEngine.Add("\tcall       instance void [mscorlib]System.Object::.ctor()");

                    CompilationContext.EmitEngine.Add("\tldarg.0");
                    CompilationContext.EmitEngine.Add("\tldarg.1");
                    {
                        // The nested C# braces above only group statements. The IL braces come
                        // from the strings written.
                        CompilationContext.EmitEngine.Add("\tstfld      class " + mParent.FullName + " " + mParent.FullName + "/" + mName + "_SinkImpl::formInst");
                        CompilationContext.EmitEngine.Add("\tret");
                        CompilationContext.EmitEngine.Add("\t}");

                        // emit delegation methods from the ActiveXEvent interface to the main class
                        foreach (Function activeXEvent in activeXEvents)
                            activeXEvent.EmitAsDelegationMethod(new List<string>(new string[] { mParent.FullName + " " + mParent.FullName + "/" + mName + "_SinkImpl::formInst" }));

                        // Define end of sink implementation
                        CompilationContext.EmitEngine.Add("}");
                    }
                }
            }
        }

        // ----------------------------------------------------------------------
        // EmitUserEventMethod()
        // This method emits code for the UserEvent. This method encapsulates
        // all of the instructions for a class's UserEvents in a single 
        // 'switch' statement. It also emits a private method to handle each
        // 'case' in the switch statement.
        // ----------------------------------------------------------------------
        public override void EmitUserEventMethod()
        {
            List<UserMessageInfo> userMessages = this.UserMessages;
            // A control with no user messages gets no method.
            if (userMessages.Count > 0)
            {
                try
                {
                    // 'switch' instruction
                    int switchVarIdx = 0;
                    string  switchVarStr = null;
                    // Both label counters start at 1 and advance in the same message order. So the
                    // nth compare branches to the nth call block.
                    int switchLabelID = 1;
                    int targetLabelID = 1;

                    #region Emit Method Declaration
                    CompilationContext.EmitEngine.Add("");
                    CompilationContext.EmitEngine.Add("  .method public hidebysig instance void ");
                    CompilationContext.EmitEngine.Add("   " + Utils.GetILSafeValue(mName + "_" + "UserEvent") +
                        "(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs WindowsMsgArgs) cil managed");
                    CompilationContext.EmitEngine.Add("  {");
                    CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);

                    // The integer local's index comes back through switchVarIdx and is used as a
                    // string operand.
                    CompilationContext.EmitEngine.AddLocalVar(Datatype.Integer, ref switchVarIdx);
                    switchVarStr = switchVarIdx.ToString();
                    #endregion

                    #region Emit the switch statement
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, hItem);
                    // Processed starts as false for every message.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs::set_Processed(bool)", mhItem);

                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance int32 [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs::get_Message()", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, switchVarStr, mhItem);

                    foreach (UserMessageInfo message in userMessages)
                    {
                        ISymbol constantSymbol = message.Constant;
                        // Each constant's resolved value becomes the comparison operand. For
                        // example, two messages give beq 1 and beq 2, and label 1 calls the
                        // handler for the first one.
                        string constantValue = constantSymbol.GetResolvedValue();
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, switchVarStr, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, constantValue, mhItem);
                        CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Beq, switchLabelID, mhItem);
                        switchLabelID++;
                    }

                    // Jump past all of the case instructions, and begin emitting case instructions
                    CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Br, -1, mhItem);

                    // ------------------------------------------------
                    // Emit instructions for each "Case" of the switch.
                    // ------------------------------------------------
                    foreach (UserMessageInfo message in userMessages)
                    {
                        ISymbol constantSymbol = message.Constant;

                        // Get the "label" associated with the method to be called.
                        string methodName;
                        // An embedded control's handler lives on its parent symbol. Otherwise the
                        // handler name is built from mFullName by removing its final quote,
                        // appending __On<constant>, and closing it again. For example, 'A'::'grd'
                        // gives 'A'::'grd__OnPM_X'.
                        if (IsEmbedded)
                            methodName = ParentSymbol.FullName + "::" + Utils.GetILSafeValue(this.Name + "__On" + constantSymbol.SymbolName);
                        else
                            methodName = mFullName.Substring(0, mFullName.Length - 1) + "__On" + constantSymbol.SymbolName + "'";

                        // Emit code to call the method assocated with this "case".
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, targetLabelID);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, targetLabelID);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1, targetLabelID);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "    instance void " + 
                            methodName + "(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)", targetLabelID);
                        // Every case block ends with a branch, so a block never falls through into
                        // the next case.
                        CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Br, -1, mhItem);
                        targetLabelID++;
                    }
                    #endregion

                    // Emit Code to end the current method.
                    {
                        int value = 0;
                        CompilationContext.EmitEngine.EndMethod(ref value);
                        CompilationContext.EmitEngine.Add(
                            "  } // end of method " + this.FullName + "_" + "UserEvent");
                    }
                }
                catch (Exception e)
                {
                    // Any failure in the emit steps propagates to the caller.
                    throw e;
                }
            }
        }
        // ----------------------------------------------------------------------
        // End of EmitUserEventMethod()
        // ----------------------------------------------------------------------

        // ----------------------------------------------------------------------
        // EmitEventSetup()
        // Emits all event setup for controls: system and user.
        // ----------------------------------------------------------------------
        public void EmitEventSetup()
        {
            // system messages (commands, etc.)
            foreach (ISALDOM child in this.mChildren)
            {
                Function function = child as Function;
                if (function != null && function.IsMessage && !function.IsUserMessage && !function.IsActiveXMessage)
                    function.EmitEventSetup(false);
            }
        }

        /// <summary>
        /// Creates a sink object for this control with the form as its argument, and registers it
        /// on the control with the interface's Type through AxHost.SetEventSink.
        /// </summary>
        public void EmitActiveXEventSetup()
        {
            if (ActiveXEvents.Count != 0)
            {
                // construct an instance of our private host so that BeginInit and
                // other initialization methods will be called during C#Host initialization
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                // The control field is loaded as a field of the parent named mName, not through
                // mFullName.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mParent.FullName + "::" + mName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                // The sink class and interface names must match those written by
                // EmitActiveXMessageSink.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void " + mParent.FullName + "/" + mName + "_SinkImpl::.ctor(class " + mParent.FullName + ")", mhItem);

                // invoke AxHost.SetEventSink()
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldtoken, mParent.FullName + "/" + mName + "_SinkInterface", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "class [mscorlib]System.Type [mscorlib]System.Type::GetTypeFromHandle(valuetype [mscorlib]System.RuntimeTypeHandle)", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + Utils.GetIL(RuntimeAssembly.Wpf) + "Elmerio.TD.Runtime.Wpf.Emulation.AxHost::SetEventSink(object, class [mscorlib]System.Type)", mhItem);
            }
        }

        /// <summary>
        /// Emits XAML event setup for each non-user message. All user messages share a single
        /// UserEvent setup, guarded by the events list.
        /// </summary>
        public void EmitXAMLEventSetup()
        {
            Function function;
            List<string> events = new List<string>();
            foreach (ISALDOM child in this.mChildren)
            if (child is Function && ((Function)child).IsMessage)
            {
                // The names of the events set up here are collected for the embedded owner.
                if (!((Function)child).IsUserMessage)
                {
                    function = (Function)child;
                    function.EmitEventSetup(true);
                    events.Add(function.EventName);
                }
                else if (!events.Contains("UserEvent"))
                {
                    EmitUserEventSetup();
                    events.Add("UserEvent");
                }
            }

            // For an embedded control, the toolbar or GUIClass that owns the source also emits
            // setup under this control's name, receiving the events already handled.
            if (mIsEmbedded) 
            {
                if (mEmbeddedSource.Parent is Toolbar)
                    ((Toolbar)mEmbeddedSource.Parent).EmitEmbeddedXAMLEventSetup(this.Name, events);
                else if (mEmbeddedSource.Parent is GUIClass)
                    ((GUIClass)mEmbeddedSource.Parent).EmitEmbeddedXAMLEventSetup(this.Name, events);
            }
        }

        // --------------------------------------------------------------------
        // GetValuePropertySource()
        // --------------------------------------------------------------------
        internal void GetValuePropertySource(ref string sourceStr)
        {
            
            // With no true-inheritance class, the type's IL string is the source. A base class of
            // a different type makes this control its own source. A GUIClass base is asked
            // recursively. Otherwise the base's datatype is used.
            if (mClassWithTrueInheritance == -1)
            {
                // If control is based upon the parent control's datatype
                sourceStr = mType.ToILString("", false);
            }
            else
            {
                // If the direct base constains IL for the value property.
                if (mType != mClasses[mClassWithTrueInheritance].DataType)
                    sourceStr = mFullName;
                else if (mClasses[mClassWithTrueInheritance] is GUIClass)
                    ((GUIClass)mClasses[mClassWithTrueInheritance]).GetValuePropertySource(ref sourceStr);
                else
                    sourceStr = mClasses[mClassWithTrueInheritance].DataType.ToILString("", false);
            }
        }

        /// <summary>
        /// Accepts only functions, columns, variables, tab pages, tree nodes and nav panes. Every
        /// other kind is rejected.
        /// </summary>
        protected override bool IsValidChild(ISALDOM newChild)
        {
            if (newChild is Function || newChild is Column || newChild is Variable || 
                newChild is TabPage || newChild is TreeNode || newChild is NavPane)
                return true;
            else
                return false;
        }

        // -------------------------------------------------------------------
        // Save() - Dump Object to xml stream
        // -------------------------------------------------------------------
        internal override void Save(StreamWriter saveFile)
        {
            // Writes an opening Control element with the name, the SAL datatype and both keys,
            // followed by the properties and every child, and closes the element after the
            // children.
            saveFile.WriteLine("<Control name=\"" + this.mName + "\" Datatype=\"" + this.DataType.ToSALString() +
                "\" ChildKey=\"" + mClassChildKey + "\" ChildRefKey=\"" + mClassChildRefKey + "\" >");

            mProperties.Save(saveFile);
            foreach (SALDOMBase child in mChildren)
                child.Save(saveFile);

            saveFile.WriteLine("</Control>");
        }

        public override string ToString()
        {
            return mType.ToSALString() + " control DOM object: " + mName;
        }

        /// <summary>
        /// A control with a child reference key loads symbols only for its non-embedded columns,
        /// and only if it is a ChildGrid. Every other control takes the base path.
        /// </summary>
        public override void LoadSymbols()
        {
            if (mClassChildRefKey != 0)
            {
                if (mType == Datatype.ChildGrid)
                {
                    foreach (ISALDOM child  in  mChildren)
                        if (child is Column && !((Column)child).IsEmbedded)
                            child.LoadSymbols();
                }
            }
            else
                base.LoadSymbols();
        }

        /// <summary>
        /// A ChildGrid reparents each incoming child to its auto class and adds it there. A Column
        /// is also rebuilt as a new Column on the grid itself, for the data source and column
        /// collection code.
        /// </summary>
        public override void AddChild(ISALDOM newChild)
        {
            if (mType == Datatype.ChildGrid)
            {
                // Columns are initially added to the control.  Re-add them to the apropriate class, according 
                // to the syntax tree.
                if (mClasses.Count > 0 && mClasses[0] != null)  // gridcontrol's auto-created class
                {
                    // Without an auto class in mClasses[0], this step is skipped, so a non-Column
                    // child reaches neither list.
                    newChild.Parent = (ISALDOM)mClasses[0];
                    ((ISALDOM)mClasses[0]).AddChild(newChild);
                }

                // We need to add <column> objects to this grid control because we'll use
                // these when building our DataSource and to build the Columns collection
                // for the grid control.
                if (newChild is Column)
                {
                    // Readd column object back to the grid control itself.
                    Column copyChild = new Column(this);
                    copyChild.Name = newChild.Name;
                    Column sourceChild = (Column)newChild;
                    // The copy takes the source's Properties, cell type, list values, keys and
                    // item handle, so emitted columns see the same settings.
                    copyChild.Properties  = sourceChild.Properties;
                    copyChild.CellType    = sourceChild.CellType;
                    copyChild.ListValues  = sourceChild.ListValues;
                    copyChild.ClassChildKey       = sourceChild.ClassChildKey;
                    copyChild.ClassChildRefKey    = sourceChild.ClassChildRefKey;
                    copyChild.hItem       = sourceChild.hItem;
                    // The base class is copied only when the source has one, so the copy's own
                    // BaseClass setter is not called with an empty name.
                    if(sourceChild.BaseClass != "")
                        copyChild.BaseClass = sourceChild.BaseClass;
                    base.AddChild(copyChild);
                }
            }
            else
            {
                base.AddChild(newChild);
            }
        }

        /// <summary>
        /// The structure pass checks the type, fills in label titles and names, fixes string types,
        /// converts properties, checks embedding and quest windows, widens class access and
        /// computes the value property source. The usage pass stops early for unused controls.
        /// </summary>
        public override void  Analyze(AnalyzeScope scope)
        {
            try
            {
                if (scope == AnalyzeScope.Structure)
                {
                    // An UnknownControl is reported here, and a Graph is marked as carrying a
                    // resource.
                    if (mType == Datatype.UnknownControl)
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.InvalidControlType, ErrorSeverity.Error, mhItem, "");
                    else if (mType == Datatype.Graph)
                        mHasResource = true;

                    // Set up label names, titles, and associations.
                    if (mType == Datatype.Label || mType == Datatype.GroupBox)
                    {
                        // Find the Title of the control (if any).
                        if (!mProperties.IsDefined(PropertyType.Title) || mProperties[PropertyType.Title].Value == "")
                        {
                            // A defined but empty title becomes "(untitled)" only for a Label, so
                            // a group box keeps it empty. A missing title is added, using the
                            // control's name.
                            if (mProperties.IsDefined(PropertyType.Title))
                            {
                                if (mType == Datatype.Label)
                                    mProperties[PropertyType.Title].Value = "(untitled)";
                            }
                            else
                                mProperties.Add(PropertyType.Title, mName);
                            // An unnamed label or group box gets a generated name of the form
                            // lbl_<identifier>_<counter>, and SetFullName rebuilds its full name
                            // from it.
                            if (mName == "")
                            {
                                mName = Utils.MakeValidIdentifier(mName);
                                this.mName = "lbl_" + mName + "_" + mLblCtr++;
                                SetFullName();
                            }
                        }
                    }

                    // This is a workaround -- for some reason the LongString Property is not fully specified.
                    if (mType == Datatype.TextBoxString && mProperties.IsDefined(PropertyType.Datatype) && mProperties[PropertyType.Datatype].Value == "Long String")
                    {
                        // StringType is set to Long String when Datatype says Long String, whether
                        // or not StringType was already defined.
                        if (mProperties.IsDefined(PropertyType.StringType))
                            mProperties[PropertyType.StringType].Value = "Long String";
                        else
                            mProperties.Add(PropertyType.StringType, "Long String");
                    }

                    // Initially create SymbolProperty objects, so we can follow references.
                    // Control-specific properties are still marked complete.
                    mProperties.Convert(this);

                    // The embedded control's name must equal its source's name. Otherwise
                    // BaseClassNameMismatch_NEW names the source.
                    if (mIsEmbedded && this.mName != this.mEmbeddedSource.Name)
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.BaseClassNameMismatch_NEW, ErrorSeverity.Error, mhItem, mEmbeddedSource.Name);

                    if (mType != Datatype.ActiveX && mIsQuestWindow)
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.QuestWindowOnlyAllowedInActiveX, ErrorSeverity.Error, mhItem, "");

                    // For now, embedded-in-subclass controls we want to always be public
                    // so we don't have to maintain a bunch of X button mouse handling in subclasses
                    if (mClassWithTrueInheritance != -1 && mAccessLevel == AccessLevel.InternalAccess)
                    {
                        // With true inheritance and internal access, the base class goes public
                        // when the parent exports public access and the class is not external, or
                        // when it is the only class.
                        if (mParent.ExportAccessLevel == AccessLevel.PublicAccess && !(mClasses[0] is ExternalClass))
                            ((ISALDOM)mClasses[0]).ExportAccessLevel = AccessLevel.PublicAccess;
                        // If our class is a totally new class (no base class like Button) make it public so
                        // we can create an instance in the subclass.
                        if (mClasses.Count == 1 && mClasses[0] != null)
                            ((ISALDOM)mClasses[0]).ExportAccessLevel = AccessLevel.PublicAccess;
                    }

                    // must be done after properties are imported
                    GetValuePropertySource(ref mValuePropertySource);

                    // Make sure the UseFontRatio is passed down to child objects
                    foreach (ISALDOM child in mChildren)
                        if (child is Column)
                            ((Column)child).Properties.UseFontRatio = this.mProperties.UseFontRatio;
                }
                else if (scope == AnalyzeScope.Usage)
                {
                    // An unused control returns before base.Analyze, so its usage pass does not
                    // reach base classes or children.
                    if (!mIsUsed)
                        return;            //elmiminates all dependencies of controls classes..
                }

                base.Analyze(scope);
            }
            catch (AnalyzeException e)
            {
                if (e.FailureSeverity == ErrorSeverity.TerminateProcess)
                    throw e;
            }
            catch (Exception e)
            {
                // Any other exception is recorded as ControlAnalyze, carrying the exception
                // message.
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.ControlAnalyze, ErrorSeverity.Error, mhItem, e.Message);
            }
        }
        
        /// <summary>
        /// An empty name is replaced by a generated unique one when the parent is a form, or a
        /// toolbar on a form. Any other parent keeps the current name. A ChildGrid's unnamed auto
        /// class is then named "C" plus the control name.
        /// </summary>
        public override string Name
        {
            get
            {
                return base.Name;
            }
            set
            {
                if (value == "")
                {
                    // Form children use the _SAL___ChildCtrl_ prefix for their generated names.
                    if (this.mParent is FormBase)
                        base.Name = ((FormBase)mParent).CreateUniqueName("_SAL___ChildCtrl_");
                    else if (this.mParent is Toolbar && this.mParent.Parent is FormBase)
                    {
                        // A toolbar child's name starts from its type's SAL name and is made
                        // unique in the form, then among the toolbar's own children.
                        base.Name = ((FormBase)mParent.Parent).CreateUniqueName(this.mType.ToSALString());
                        base.Name = this.mParent.Children.GetUniqueName(base.Name);
                    }
                }
                else
                    base.Name = value;

                // The class is named only while its symbol name is still empty, so renaming a grid
                // later does not rename its class.
                if (mType == Datatype.ChildGrid && mClasses.Count > 0 && mClasses[0] != null && mClasses[0].SymbolName == "")
                {
                    ((GUIClass)mClasses[0]).Name = Application.GetApplication().GetUniqueClassName("C" + mName);
                }
            }
        }

        public override int Size(bool includeCode)
        {
            // A control counts for one more than its base size.
            return base.Size(includeCode) + 1;
        }
        #endregion

        // ---------------------------------------------------------------------
        // Public
        // ---------------------------------------------------------------------

        #region Implements IGUISymbol
        #region ISymbol Members
        public ISymbol ClassSymbol
        {
            // Returns the true-inheritance class, or null when InitializeInheritance found no base
            // class.
            get 
            {
                if (mClassWithTrueInheritance == -1)
                    return null;
                else
                    return this.mClasses[mClassWithTrueInheritance];
            }
        }

        public Datatype DataType
        {
            get { return mType; }
        }

        /// <summary>
        /// Controls take no part in dynamic binding, so both derivation checks always return false.
        /// </summary>
        public bool DerivesFrom(ISymbol obj)
        {
            ////	Used for dynamic binding.  Not for controls.
            return false;
        }

        public bool DerivesFromIndirect(ISymbol obj, ref List<ISymbol> delegateSymbols)
        {
            ////	Used for dynamic binding.  Not for controls.
            return false;
        }

        /// <summary>
        /// Searches only the first base class, always including that class itself, whatever
        /// includeCurrent was passed.
        /// </summary>
        public void FindAllInheritedItems(string name, bool includeCurrent, FoundSymbolInfoList foundItems, IList<string> delegateScopeShifts)
        {
            if (mClasses.Count > 0)
            {
                // Note also that the delegateScopeShifts context is being thrown away
                mClasses[0].FindAllInheritedItems(name, true, foundItems, delegateScopeShifts);
            }
        }

        /// <summary>
        /// Marks object as used and marks any used children.
        /// This method is invoked by the compiler's dependency analysis.
        /// </summary>
        public override void MarkUsed()
        {
            // Mark object as used.
            if (!mIsUsed)
            {
                mIsUsed = true;
                SALDOMBase.mItemsMarkedUsed++;
            }

            // Mark children used as appropriate.
            foreach (SALDOMBase child in mChildren)
            {
                if (child is NavPane || child is Column || child is NavPaneSeparator || child is TabPage)
                    child.MarkUsed();
            }

            if (mClasses.Count > 0)
            {
                mClasses[0].MarkUsed();
            }
        }

        /// <summary>
        /// True when a message handler with this name exists on any control in the chain of
        /// embedded sources, or among this control's own children.
        /// </summary>
        public bool MessageHasEventLink(string itemName)
        {
            ISALDOM embeddedSource = null;  // class or control that we are embedded in

            // check base UI object possibly defined in a library
            embeddedSource = mEmbeddedSource;
            while (embeddedSource != null)
            { 
                foreach (ISALDOM child in embeddedSource.Children)
                if (child is Function && ((Function)child).IsMessage && child.Name == itemName)
                    return true;
                // Each link in the chain is read as a Control's EmbeddedSource, and the walk ends
                // at the first null.
                embeddedSource = ((Control)embeddedSource).EmbeddedSource;
            }

            // check control object in main file also defined in a library
            for (int i = 0; i < mChildren.Count; i++)
                if (mChildren[i] is Function && ((Function)mChildren[i]).IsMessage && mChildren[i].Name == itemName)
                    return true;

            return false;
        }

        /// <summary>
        /// Looks up a name in this order: the first base class, the embedded source, the
        /// non-message non-column children, and then, when includeParent is set, the owner, looking
        /// past a toolbar.
        /// </summary>
        public bool FindItem(string itemName, ref string newReference, ref ISymbol foundItem, ScopeSwitchList scopeList, bool includeParent)
        {
            if (mClasses.Count > 0 && mClasses[0].FindItem(itemName, ref newReference, ref foundItem, scopeList, includeParent))
            {
                // On a base class match, an embedded grid first switches scope to the found item's
                // parent class, and every match then adds a direct field access through this
                // control's field.
                if (this.IsEmbedded && this.mType == Datatype.ChildGrid)
                    scopeList.Add(ScopeSwitchType.EmbeddedClass, "class " + foundItem.ParentSymbol.FullName);
                scopeList.Add(ScopeSwitchType.DirectField, TrueInheritedClass + " " + FullName);
                return true;
            }
            else if(IsEmbedded)
            {
                ISALDOM embeddedSource = null;  // class or control that we are embedded in

                embeddedSource = mEmbeddedSource;
                if (((ISymbol)embeddedSource).FindItem(itemName, ref newReference, ref foundItem, scopeList, includeParent))
                    return true;
            }

            // Now check children if we haven't found an assignable symbol
            for (int i = 0; i < this.mChildren.Count; i++)
            if (!(mChildren[i] is Function && ((Function)mChildren[i]).IsMessage) &&
                !(mChildren[i] is Column) &&  // will find these in the contained class
                mChildren[i].Name == itemName)
            {
                // A child match returns the child itself, without adding any scope switches.
                foundItem = (ISymbol)mChildren[i];
                return true;
            }

            ISymbol parent;
            if (mParent is Toolbar)
                parent = mParent.Parent as ISymbol;
            else
                parent = mParent as ISymbol;
            if (includeParent && parent.FindItem(itemName, ref newReference, ref foundItem, scopeList, includeParent))
                return true;
            else
                return false;
        }

        /// <summary>
        /// The context is named after the control and tagged with its owner's name, looking past a
        /// toolbar, as a Form, an MDI, or otherwise a Class.
        /// </summary>
        public SALContext GetContext()
        {
            SALContext context = new SALContext(mName);
            ISALDOM parent = mParent;
            if (parent is Toolbar)
                parent = parent.Parent;

            if (parent is Form)
                context.Form = parent.Name;
            else if (parent is MDI)
                context.MDI = parent.Name;
            else
                context.Class = parent.Name;

            return context;
        }

        /// <summary>
        /// We should never be asked for a resolved value.
        /// </summary>
        /// <returns></returns>
        public string GetResolvedValue()
        {
            // Controls have no resolved value, so the result is always an empty string.
            return "";
        }

        public bool IsGlobalSymbol
        {
            get { return false; }
        }

        public void LoadArgInfo(ArgInfoList argInfo)
        {
            //// Do nothing, not expected to be called anyway
        }

        public override void MarkDirty()
        {
            // Clears the side link after the base marks the control dirty, so a stale link is not
            // reused.
            base.MarkDirty();
            mSideLink = null;
        }

        public ISymbol ParentSymbol
        {
            get 
            {
                // A toolbar is skipped, so controls on a toolbar report the form as their parent
                // symbol.
                if (mParent is Toolbar)
                    return  mParent.Parent as ISymbol;
                else 
                    return mParent as ISymbol;
            }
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
            get 
            { 
                return mName; 
            }
        }

        public SymbolType SymbolType
        {
            get { return SymbolType.GUI; }
        }

        #endregion
        #endregion

        /// <summary>
        /// Writes one XAML attribute per plain message handler, mapping the event to its method,
        /// and a single UserEvent attribute pointing at &lt;name&gt;_UserEvent. ActiveX messages
        /// get no attribute here.
        /// </summary>
        public override void EmitXamlEvents()
        {
            Function function;
            List<string> events = new List<string>();
            foreach (ISALDOM child in this.mChildren)
            if (child is Function)
            {
                function = (Function)child;
                if (function.IsMessage)
                {
                    if (!function.IsUserMessage)
                    {
                        if (!function.IsActiveXMessage)
                        {
                            XamlEngine.Instance.Writer.WriteAttributeString(function.EventName, function.EventMethodName);
                            events.Add(function.EventName);
                        }
                    }
                    else if (!events.Contains("UserEvent"))
                    {
                        // The method name matches the <name>_UserEvent method emitted by
                        // EmitUserEventMethod.
                        XamlEngine.Instance.Writer.WriteAttributeString("UserEvent", mName + "_UserEvent");
                        events.Add("UserEvent");
                    }
                }
            }

            // An embedded control's owning toolbar or GUIClass writes the inherited event
            // attributes, receiving the names already written.
            if (mIsEmbedded)
            {
                if (mEmbeddedSource.Parent is Toolbar)
                    ((Toolbar)mEmbeddedSource.Parent).EmitEmbeddedXAMLEvent(this.Name, events);
                else if (mEmbeddedSource.Parent is GUIClass)
                    ((GUIClass)mEmbeddedSource.Parent).EmitEmbeddedXAMLEvent(this.Name, events);
            }
        }

        protected override void EmitXamlProperties()
        {
            // x:Name is written before any property attribute.
            XamlEngine.Instance.Writer.WriteAttributeString("x:Name", this.mName);

            // Emit properties but take care of separating out ListValues because
            // that property needs special handling.
            mProperties.Emit(this);

            // ListValues is emitted here explicitly, after the general properties, for every
            // control type that defines it.
            if (mProperties.IsDefined(PropertyType.ListValues))
                mProperties[PropertyType.ListValues].Emit(this);

            if (this.mType == Datatype.Label)
            {
                // Labels get zero padding.
                XamlEngine.Instance.Writer.WriteAttributeString("Padding", "0");
            }

            // Emit the association for the label right before this control
            if (FormBase.CurrentForm.LastProcessedControl != null &&
                FormBase.CurrentForm.LastProcessedControl.Type == Datatype.Label)
                EmitAssociatedLabelProperty();
            // Every control is remembered, so only the control right after a label names it as
            // its associated label.
            FormBase.CurrentForm.LastProcessedControl = this;

            // A ChildGrid writes nothing extra here. Its columns are written by
            // EmitXamlControlChildren.
            if (this.mType == Datatype.ChildGrid)
            { }
            else if (mType == Datatype.Picture)
            {
                if (mProperties.IsDefined(PropertyType.FileName) && mProperties[PropertyType.FileName].Value != "")
                {
                    // FileStorage is written as External only for the exact value External, and as
                    // Internal for any other value.
                    if (mProperties[PropertyType.FileStorage].Value == "External")
                        XamlEngine.Instance.Writer.WriteAttributeString("FileStorage", "External");
                    else
                        XamlEngine.Instance.Writer.WriteAttributeString("FileStorage", "Internal");

                    SALImageProperty imageProp = mProperties[PropertyType.FileName] as SALImageProperty;
                    string nameToWrite;
                    // The Internal value writes the image's resource name. Any other value writes
                    // the raw file name.
                    if (mProperties[PropertyType.FileStorage].Value == "Internal")
                        nameToWrite = imageProp.ResourceName;
                    else
                        nameToWrite = imageProp.Value;

                    XamlEngine.Instance.Writer.WriteAttributeString("FileName", nameToWrite);
                }
            }
            else if (mType == Datatype.Multiline)
            {
                XamlEngine.Instance.Writer.WriteAttributeString("Multiline", "true");
            }
            else if (mType == Datatype.VisList)
            {
                // The values match those set through set_BehaviorType in EmitProperties.
                if (mClasses[0].SymbolName == "cColorListBox")
                    XamlEngine.Instance.Writer.WriteAttributeString("BehaviorType", "3");
                else if (mClasses[0].SymbolName == "cPictureListBox")
                    XamlEngine.Instance.Writer.WriteAttributeString("BehaviorType", "2");
                else if (mClasses[0].SymbolName == "cRadioListBox")
                    XamlEngine.Instance.Writer.WriteAttributeString("BehaviorType", "1");
            }
            else if (mType == Datatype.Radio)
            {
                if (mFirstInGroup)
                    XamlEngine.Instance.Writer.WriteAttributeString("IsChecked", "true");
                else
                    XamlEngine.Instance.Writer.WriteAttributeString("IsTabStop", "false");

                XamlEngine.Instance.Writer.WriteAttributeString("GroupName", this.mGroupIdx.ToString());
            }
            else if (mType == Datatype.ActiveX)
            {
                // An embedded control searches its source's classes for the ActiveX class id, and
                // any other control searches its own. Braces are trimmed before writing ClsId.
                IList<ISymbol> bases = this.IsEmbedded ? ((SALDOMBase)EmbeddedSource).Classes : this.Classes;
                string guid = FindGuidFromBase(bases);
                if (!String.IsNullOrEmpty(guid))
                    XamlEngine.Instance.Writer.WriteAttributeString("ClsId", guid.Trim(new char[] {'{', '}'}));
            }
            else if (mType == Datatype.Graph)
            {
                if (mProperties.IsDefined(PropertyType.ChartProps))
                {                
                    // GraphSpec names the chart as <parent>.<control>.ChartProps.
                    XamlEngine.Instance.Writer.WriteAttributeString("GraphSpec", mParent.Name + "." + mName + ".ChartProps");
                }

                if (mProperties.IsDefined(PropertyType.TileToParent))
                {
                    // TileToParent is written only for "Yes". Any other value writes nothing.
                    if (mProperties[PropertyType.TileToParent].Value == "Yes")
                        XamlEngine.Instance.Writer.WriteAttributeString("TileToParent", "true");
                }
            }

            // If we had a SALDOM base class for this control, output the clr base class in the Type attribute.
            // Deriving from other controls would have the same 'Template' behavior as in WinForms - then 
            // interrogating other properties and events from the base type is purely an IntelliSense benefit in VS.
            if (!string.IsNullOrEmpty(BaseClass))
            {
                // Only the last dotted segment of the type's IL name is kept. For example, a type
                // ending in .SalButton writes <prefix>:SalButton.
                string prefix = XamlEngine.Instance.NSMap.GetPrefix("Elmerio.TD.Runtime.Windows");
                string baseType = mType.ToILString("", false);
                baseType = baseType.Substring(baseType.LastIndexOf('.') + 1);

                XamlEngine.Instance.Writer.WriteAttributeString("BaseTypeName", prefix + ":" + baseType);
            }

            // The z-order attribute is always written last, and is 0 when never set.
            XamlEngine.Instance.Writer.WriteAttributeString("Panel.ZIndex", this.mZOrder.ToString());
		}

        /// <summary>
        /// Depth first over the bases in order: a Class with a non-empty ActiveXGuid wins.
        /// Otherwise that base's own classes are searched before moving to the next base. Returns
        /// null when none is found.
        /// </summary>
        private string FindGuidFromBase(IList<ISymbol> bases)
        {
            foreach (ISymbol baseSymbol in bases)
            {
                Class baseClass = baseSymbol as Class;
                if (baseClass != null && !string.IsNullOrEmpty(baseClass.ActiveXGuid))
                    return baseClass.ActiveXGuid;

                // Every base symbol is read as a SALDOMBase to reach its classes.
                string guid = this.FindGuidFromBase(((SALDOMBase)baseSymbol).Classes);
                if (!String.IsNullOrEmpty(guid))
                    return guid;
            }
            
            return null;
        }
 
        // This must be called after the property is instantiated but before it is emitted, because
        // "LabelName" is always the first property specified for a Control in XAML
        private void EmitAssociatedLabelProperty()
        {
            // Label-like controls (labels, group boxes, lines, frames and group separators) never
            // name an associated label.
            if (mType != Datatype.Label && mType != Datatype.GroupBox &&
                mType != Datatype.Line && mType != Datatype.Frame && 
                mType != Datatype.GroupSeparator)
            {
                XamlEngine.Instance.Writer.WriteAttributeString("LabelName", FormBase.CurrentForm.LastProcessedControl.Name);
            }
        }

        /// <summary>
        /// Writes the nested XAML for the control's content. A grid gets a Columns element, plain
        /// containers get a Canvas, a WPF host gets its raw child markup, and a splitter writes its
        /// siblings.
        /// </summary>
        protected override void EmitXamlControlChildren(List<ISALDOM> wpfControlList)
        {
            if (mType == Datatype.ChildGrid)
            {
                // A grid with no Column children writes nothing.
                if (HasChildControl())
                {
                    XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
                    XamlEngine.Instance.Writer.WriteStartElement(GetGridContainerElementPrefixAndName());
                    XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
                    foreach (ISALDOM child in this.Children)
                    {
                        if (child is Column)
                        {
                            Column column = child as Column;
                            string prefix = XamlEngine.Instance.NSMap.GetPrefix("Elmerio.TD.Runtime.Wpf.Emulation.DataGrid");
                            XamlEngine.Instance.Writer.WritePrefixStartElement(prefix, column.GetColumnClassName());
                            // Header and Width come from each column's Title and Width IL values,
                            // so both properties must exist on every column.
                            XamlEngine.Instance.Writer.WriteAttributeString("Header", column.Properties[PropertyType.Title].ILValue);
                            XamlEngine.Instance.Writer.WriteAttributeString("Width", column.Properties[PropertyType.Width].ILValue);

                            if (column.Properties.IsDefined(PropertyType.Visible))
                            {
                                string value = column.Properties[PropertyType.Visible].Value;
                                // Visible is written only as false, and only for the value "No".
                                if (value == "No")
                                    XamlEngine.Instance.Writer.WriteAttributeString("Visible", "false");
                            }
                            if (column.CellType == SALColumnCellType.DropDownList)
                                column.EmitDropdownItemsXaml(prefix);
                            XamlEngine.Instance.Writer.WriteEndElement();
                            XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
                        }
                    }

                    XamlEngine.Instance.Writer.WriteEndElement();
                    XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
                }
            }
            else
            {
                if (HasChildControl())
                {
                    // Tabs, tree controls and navigators write their children directly, while
                    // other containers wrap them in a Canvas.
                    if (mType != Datatype.Tabs && mType != Datatype.TreeControl && mType != Datatype.Navigator)
                    {
                        // Wrap any child controls in a Canvas element so we can allow the
                        // setting of the background
                        XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
                        XamlEngine.Instance.Writer.WriteStartElement("Canvas");  
                        XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
                    }

                    WriteChildrenWithoutContainer(wpfControlList);

                    if (mType != Datatype.Tabs && mType != Datatype.TreeControl && mType != Datatype.Navigator)
                    {
                        // End class Canvas
                        XamlEngine.Instance.Writer.WriteEndElement();
                        XamlEngine.Instance.Writer.WriteString(Environment.NewLine);  
                    }
                }
                else if (mType == Datatype.WPFHost)
                {
                    XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
                    // The property element is SalWPFHost.Child for a host without true
                    // inheritance. Otherwise it is the inherited class name plus .Child, under the
                    // application namespace prefix.
                    if (mClassWithTrueInheritance == -1)
                    {
                        string prefix = XamlEngine.Instance.NSMap.GetPrefix("Elmerio.TD.Runtime.Windows");
                        XamlEngine.Instance.Writer.WritePrefixStartElement(prefix, "SalWPFHost.Child");
                    }
                    else
                    {
                        string prefix = XamlEngine.Instance.NSMap.GetPrefix(CompilationContext.AppNamespace);
                        XamlEngine.Instance.Writer.WritePrefixStartElement(prefix, this.mClasses[mClassWithTrueInheritance].SymbolName + ".Child");
                    }
                    XamlEngine.Instance.Writer.WriteString(Environment.NewLine);

                    // Write out the child of the WPFHost control
                    string gridXaml = mProperties[PropertyType.Xaml].ILValue;
                    // The Xaml property is run through LoadControlList with the shared control
                    // list before being written raw.
                    gridXaml = XamlParser.LoadControlList(gridXaml, wpfControlList);

                    XamlEngine.Instance.Writer.WriteRaw(gridXaml);

                    XamlEngine.Instance.Writer.WriteEndElement();
                    XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
                }
                else if (this.mType == Datatype.SplitterBar)
                {
                    // If we're a SplitterBar we need to output all of the siblings first so WPF can split the one before
                    // it in the control list because the tabindex of the splitter shows it at a position earlier in the DOM
                    // than the thing it's splitting.
                    foreach (ISALDOM child in this.mParent.Children)
                        if (child is Control && ((Control)child).Type != Datatype.SplitterBar)
                            ((Control)child).EmitXaml(wpfControlList);
                }
            }
        }
        
        /// <summary>
        /// Writes tab pages, child controls not placed on a tab or navigator, and tree nodes and
        /// nav panes, in child order.
        /// </summary>
        public virtual void WriteChildrenWithoutContainer(List<ISALDOM> wpfControlList)
        {
            foreach (ISALDOM child in mChildren)
            if (child is TabPage)
                ((TabPage)child).EmitXaml(wpfControlList);
            else if (child is Control)
            {
                if (!((Control)child).IsOnTab &&
                    !((Control)child).IsOnNavigator)
                    ((Control)child).EmitXaml(wpfControlList);
            }
            else if (child is TreeNode | child is NavPane)
                ((XamlBase)child).EmitXaml(wpfControlList);
        }

        /// <summary>
        /// Tabs count only TabPage children, and a grid counts only Column children. Tree controls
        /// and navigators count their nodes or panes, and every other case counts child controls or
        /// toolbars.
        /// </summary>
        public virtual bool HasChildControl()
        {
            bool hasChild = false;

            foreach (ISALDOM child in this.Children)
            {
                if (mType == Datatype.Tabs)
                {
                    if (child is TabPage)
                    {
                        hasChild = true;
                        break;
                    }
                }
                else if (this.mType == Datatype.ChildGrid)
                {
                    if (child is Column)
                    {
                        hasChild = true;
                        break;
                    }
                }
                else if (mType == Datatype.TreeControl && child is TreeNode)
                {
                    hasChild = true;
                    break;
                }
                else if (mType == Datatype.Navigator && child is NavPane)
                {
                    hasChild = true;
                    break;
                }
                else if (child is Control || child is Toolbar)
                {
                    hasChild = true;
                    break;
                }
            }

            return hasChild;
        }
 
        private string GetGridContainerElementPrefixAndName()
        {
            // Appends .Columns to the control's element name, forming the property element that
            // holds the grid's columns.
            string prefixAndName = GetStartElementNameAndPrefix();
            return prefixAndName + ".Columns";
        }

        public ISymbol[] ChildSymbols
        {
            get 
            {
                // A new array is built on every read, holding the children that are symbols, in
                // child order.
                List<ISymbol> childSymbols = new List<ISymbol>();
                foreach (SALDOMBase child in mChildren)
                    if (child is ISymbol)
                        childSymbols.Add(child as ISymbol);
                return childSymbols.ToArray();
            }
        }

        public bool IsModalDlg 
        {
            get
            {
                // Controls are never modal dialogs.
                return false;
            }
        }

        public string ValuePropSource
        {
            get
            {
                return this.mValuePropertySource;
            }
            set
            {
                this.mValuePropertySource = value;
            }
        }

        public InheritedMsgKind FindInheritedMessageToUse(string sClassName, int itemMsgNum,
                                                          bool includeCurrent, ref FoundMsgSymbolInfo foundMsgItem, 
                                                          ScopeSwitchList scopeSwitchList, ref int nDepth)
        {
            // Defers to the first base class, always including that class itself, reports External
            // for an external base, and returns None without a base class.
            if (mClasses.Count > 0)
            {
                if(mClasses[0] is ExternalClass)
                    return InheritedMsgKind.External;
                else
                    return ((IGUISymbol)mClasses[0]).FindInheritedMessageToUse(sClassName, itemMsgNum, 
                                                        true, ref foundMsgItem, scopeSwitchList, ref nDepth);
            }

            return InheritedMsgKind.None;
        }

        /// <summary>
        /// Looks for a message handler by number. It first walks the chain of embedded sources' own
        /// handlers, then each source's first base class.
        /// </summary>
        public InheritedMsgKind FindEmbeddedMessageToUse(int itemMsgNum, bool includeCurrent, ref FoundMsgSymbolInfo foundMsgItem, 
                                            ScopeSwitchList scopeSwitchList, ref int nDepth)
        {
            InheritedMsgKind foundInherited;
            ISALDOM embeddedSource = null;  // class or control that we are embedded in
            string className = "";

            // first check DOM object since not yet ported to a specific library
            // the embedded file has precedence
            embeddedSource = mEmbeddedSource;
            while (embeddedSource != null)
            {
                // A handler found directly on an embedded source is returned as Self, with the
                // caller's scope switches.
                foreach (ISALDOM child in embeddedSource.Children)
                if (child is Function && ((Function)child).IsMessage && ((Function)child).MsgNumber == itemMsgNum)
                {
                    foundMsgItem = new FoundMsgSymbolInfo((ISymbol)child, scopeSwitchList);
                    return InheritedMsgKind.Self;
                }
                
                // continue to segregate so that the search path won't go below the EmbeddedSource
                embeddedSource = ((Control)embeddedSource).EmbeddedSource;
            }

            // check UI child objects all the way up the embedment hierachy;
            // this message might have been converted
            embeddedSource = mEmbeddedSource;
            while (embeddedSource != null)
            {
                if (((GUIBase)embeddedSource).Classes.Count > 0)
                {
                    // An external base class anywhere in the chain ends the search with External.
                    if (((GUIBase)embeddedSource).Classes[0] is ExternalClass)
                        return InheritedMsgKind.External;
                    foundInherited = ((IGUISymbol)((GUIBase)embeddedSource).Classes[0]).FindInheritedMessageToUse("", itemMsgNum,
                                                      true, ref foundMsgItem, scopeSwitchList, ref nDepth);
                    // A MIOC match is returned as Self, with a class scope switch to the embedded
                    // source placed first, so the call is made through that source.
                    if (foundInherited == InheritedMsgKind.MIOC)
                    {
                        className = embeddedSource.TrueInheritedClass.Substring(this.mEmbeddedSource.TrueInheritedClass.IndexOf(" ") + 1);
                        className = className + " " + embeddedSource.FullName;

                        foundMsgItem.ScopeSwitches.AddFirst(ScopeSwitchType.Class, className);
                        return InheritedMsgKind.Self;
                    }
                }

                // Base class results other than MIOC and External continue the walk to the next
                // embedded source.
                embeddedSource = ((Control)embeddedSource).EmbeddedSource;
            }

            // None means neither pass found a handler with this number.
            return InheritedMsgKind.None;
        }
    }
}
