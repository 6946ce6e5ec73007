/*
 * Generates the compiled form of a top-level table window: IL text through
 * CompilationContext.EmitEngine and, for GUI targets, XAML through XamlEngine. Emit writes the
 * whole class in a fixed order. It declares fields first, then InitializeComponent (WinForms or
 * WPF style), the constructor, OnInitializeColumns and the event and helper methods. Most helpers
 * walk mChildren in order and act only on one child kind (Column, Toolbar, Menu), so child order
 * decides column order in every output. FindItem and the other ISymbol members let the compiler
 * resolve names against the grid, its children, its first class and an MDI parent.
 */
using System;
using System.IO;
using System.Collections;
using System.Collections.Generic;
using System.Reflection.Emit;

using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// DOM object for a top level table window.
    /// </summary>
    public class TopLevelGrid : FormBase, ISALDOM, IGUISymbol
    {
        /// <summary>
        /// Read only by Analyze, where a true value adds a warning in the Structure pass; nothing
        /// else here changes emission.
        /// </summary>
        private bool mIsQuestWindow = false;
        public bool IsQuestWindow
        {
            get { return mIsQuestWindow; }
            set { mIsQuestWindow = value; }
        }

        /// <summary>
        /// Both the node type and the property set's parent type are set to ParentGrid, so property
        /// emission treats this node as a grid parent.
        /// </summary>
        public TopLevelGrid() : base()
        {
            mType = Datatype.ParentGrid;
            mProperties.ParentType = Datatype.ParentGrid;
        }

        /// <summary>
        /// Same setup as the parameterless constructor, with the node attached to the given parent.
        /// </summary>
        public TopLevelGrid(ISALDOM parent) : base(parent)
        {
            mType = Datatype.ParentGrid;
            mProperties.ParentType = Datatype.ParentGrid;
        }

        /// <summary>
        /// Opens the initialization bracket in the generated InitializeComponent: BeginInit on
        /// this, then SuspendLayout. EmitEndInits emits the matching EndInit and ResumeLayout
        /// calls.
        /// </summary>
        private void EmitBeginInits()
        {
            // BeginInit();
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            // Callvirt goes through ISupportInitialize, so the generated class's base type must
            // implement that interface for the IL to bind.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System]System.ComponentModel.ISupportInitialize::BeginInit()", mhItem);

            // SuspendLayout()
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            // SuspendLayout is a non-virtual Control method, so a plain call is emitted on this.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void [System.Windows.Forms]System.Windows.Forms.Control::SuspendLayout()", mhItem);
        }

        /// <summary>
        /// Declares the fields that the generated grid code loads later. Each non-embedded column
        /// writes its own declaration, then come a DataSet and a DataTable named after the grid,
        /// one row-flags DataColumn, and one DataColumn per column. A grid named tblOrders with
        /// columns colId and colName gets tblOrders_ds, tblOrders_dt, colIdDT and colNameDT.
        /// </summary>
        private void EmitColumnDeclarations()
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child is Column && !(child as Column).IsEmbedded)
                {
                    (child as Column).EmitDeclaration();
                }
            }

            // The _dt field is the one that EmitInitializeComponent loads as the grid's
            // DataSource.
            CompilationContext.EmitEngine.Add("  .field private class [System.Data]System.Data.DataSet " + Utils.GetILSafeValue(mName + "_ds"));
            CompilationContext.EmitEngine.Add("  .field private class [System.Data]System.Data.DataTable " + Utils.GetILSafeValue(mName + "_dt"));
            // This field name is fixed, so there is one row-flags column per generated grid class
            // whatever its name.
            CompilationContext.EmitEngine.Add("  .field assembly class [System.Data]System.Data.DataColumn colSalRowFlagsDT");

            foreach (ISALDOM child in mChildren)
            {
                if (child is Column)
                {
                    // Unlike the first loop, embedded columns also get a DataColumn field here.
                    CompilationContext.EmitEngine.Add("  .field assembly class [System.Data]System.Data.DataColumn " + Utils.GetILSafeValue(child.Name + "DT"));
                }
            }
        }

        /// <summary>
        /// Called near the end of Emit. It produces each column's event handler methods and its
        /// USER event method, in child order.
        /// </summary>
        private void EmitColumnEventMethods()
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
        /// Called from EmitInitializeComponent after the columns have been added to the grid, so
        /// the column objects already exist when their properties are set.
        /// </summary>
        public void EmitColumnProperties()
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child is Column)
                {
                    (child as Column).EmitProperties();
                }
            }
        }

        /// <summary>
        /// For each column, emits the IL equivalent of
        /// this.TopLevelGrid.MasterGridViewTemplate.Columns.Add(this.&lt;column&gt;UI). The
        /// collection reference is pushed first, then the column object, and Add consumes both,
        /// leaving the stack balanced for each column.
        /// </summary>
        public void EmitColumnsCollection()
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child is Column)
                {
                    // TopLevelDataGrid.Columns.Add()
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    // get_TopLevelGrid returns a SalChildGrid, and the next call is declared on
                    // RadGridView, so that result is used as the RadGridView whose master template
                    // is read.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalChildGrid " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalTopLevelGrid::get_TopLevelGrid()", mhItem);

                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [Telerik.WinControls.GridView]Telerik.WinControls.UI.GridViewTemplate [Telerik.WinControls.GridView]Telerik.WinControls.UI.RadGridView::get_MasterGridViewTemplate()", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [Telerik.WinControls.GridView]Telerik.WinControls.UI.GridViewColumnCollection [Telerik.WinControls.GridView]Telerik.WinControls.Data.DataAccessComponent::get_Columns()", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    // Loads the column's UI object from a field named after the column's full name
                    // plus "UI", typed with the column's UIBaseClass.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class " + (child as Column).UIBaseClass + " " + child.FullName + "UI", mhItem);
                    // In IL, !0 is the first type parameter of the declaring generic class, so Add
                    // takes a GridViewDataColumn here.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void class [mscorlib]System.Collections.ObjectModel.Collection`1<class [Telerik.WinControls.GridView]Telerik.WinControls.UI.GridViewDataColumn>::Add(!0)", mhItem);
                }
            }
        }

        /// <summary>
        /// Closes the bracket opened by EmitBeginInits; it is the last step emitted into
        /// InitializeComponent before the method ends.
        /// </summary>
        private void EmitEndInits()
        {
            // EndInit();
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System]System.ComponentModel.ISupportInitialize::EndInit()", mhItem);

            // ResumeLayout(false);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            // Ldc_I4_0 pushes false for ResumeLayout, so the pending layout is not forced
            // immediately.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void [System.Windows.Forms]System.Windows.Forms.Control::ResumeLayout(bool)", mhItem);
        }

        /// <summary>
        /// Emits the OnInitializeColumns override. The first pass instantiates each column with a
        /// 1-based ordinal and mode 2, emits its properties and wires its events. The method then
        /// sets NumColumns and builds the ColumnHandlers array from the column fields, 0-based and
        /// in the same child order. With three columns, the ordinals passed are 1, 2 and 3,
        /// NumColumns becomes 3, and array slots 0, 1 and 2 hold the first, second and third
        /// column.
        /// </summary>
        private void EmitOnInitializeColumns()
        {
            // Passed by reference to EndMethod; its value is not read afterwards in this method.
            int nStackSize = 0;

            try
            {

                CompilationContext.EmitEngine.Add("  .method family hidebysig virtual instance void ");
                CompilationContext.EmitEngine.Add("          OnInitializeColumns() cil managed");
                CompilationContext.EmitEngine.Add("  {");
                // Local 0 holds the SalColumn array while its elements are stored, and is loaded
                // again as the argument to set_ColumnHandlers.
                CompilationContext.EmitEngine.Add("    .locals init ([0] class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalColumn[] CS$0$0000)");

                //Emit Stack and IL Code
                CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);

                // Incremented before each use, so the first column receives ordinal 1 and the
                // final value equals the number of Column children.
                int actualColumnIndex = 0;
                
                // Emit each child column of the form
                foreach (SALDOMBase child in mChildren)
                {
                    if (child is Column)
                    {
                        // Six properties are emitted for every column regardless of definition;
                        // the ten that follow go through EmitIfDefined and are skipped when
                        // absent.
                        actualColumnIndex++;
                        (child as Column).EmitInstantiationTopLevel(actualColumnIndex, 2);

                        (child as Column).Properties[PropertyType.Justify].EmitAsIL(child);
                        (child as Column).Properties[PropertyType.Format].EmitAsIL(child);
                        (child as Column).Properties[PropertyType.Sorted].EmitAsIL(child);
                        (child as Column).Properties[PropertyType.VerticalScroll].EmitAsIL(child);
                        (child as Column).Properties[PropertyType.MaxDataLength].EmitAsIL(child);
                        (child as Column).Properties[PropertyType.Editable].EmitAsIL(child);

                        (child as Column).Properties.EmitIfDefined(PropertyType.WordWrap, child);
                        (child as Column).Properties.EmitIfDefined(PropertyType.InputMask, child);
                        (child as Column).Properties.EmitIfDefined(PropertyType.CheckValue, child);
                        (child as Column).Properties.EmitIfDefined(PropertyType.UnCheckValue, child);
                        (child as Column).Properties.EmitIfDefined(PropertyType.AutoDropDown, child);
                        (child as Column).Properties.EmitIfDefined(PropertyType.IgnoreCase, child);
                        (child as Column).Properties.EmitIfDefined(PropertyType.ToolTip, child);
                        (child as Column).Properties.EmitIfDefined(PropertyType.AllowTextEditing, child);
                        (child as Column).Properties.EmitIfDefined(PropertyType.SummaryStatistic, child);
                        (child as Column).Properties.EmitIfDefined(PropertyType.FlowDirection, child);

                        (child as Column).EmitEventSetup();
                    }                    
                }

                // TopLevelDataGrid.NumColumns = 
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                // The setter takes int64, so the count is pushed with Ldc_I8 from its decimal
                // text.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I8, actualColumnIndex.ToString(), mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalTopLevelGrid::set_NumColumns(int64)", mhItem);

                // TopLevelDataGrid.ColumnHandlers = new SalColumn[] {...}
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, actualColumnIndex.ToString(), mhItem);
                // Newarr pops the Ldc_I4 count pushed just before it and leaves an array of that
                // length, which Stloc_0 stores.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newarr, Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalColumn", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc_0, mhItem);
                // Reset so the second pass fills slots from 0; it walks the same children in the
                // same order, so slot k holds the column that received ordinal k+1 above.
                actualColumnIndex = 0;
                foreach (SALDOMBase child in mChildren)
                {
                    if (child is Column)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_0, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, actualColumnIndex.ToString(), mhItem);

                        // The column's TrueInheritedClass supplies the field type in the ldfld
                        // signature; the field is named by the column's full name.
                        string sChildColumnType = child.TrueInheritedClass;
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, sChildColumnType + " " + child.FullName, mhItem);

                        // Stelem_Ref pops array, index and column reference, which were pushed in
                        // that order by the three loads before it.
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stelem_Ref, mhItem);

                        actualColumnIndex++;
                    }                    
                }

                
                // Pushes this and the filled array as the target and argument of the
                // ColumnHandlers setter.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalTopLevelGrid::set_ColumnHandlers(class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalColumn[])", mhItem);

                // Closes the method body opened by BeginMethod; the closing brace text is written
                // right after.
                CompilationContext.EmitEngine.EndMethod(ref nStackSize);

                // Ends the .method block started by the header lines at the top of the try.
                CompilationContext.EmitEngine.Add("  }");
                CompilationContext.EmitEngine.Add("");
            }
            catch (EmitException failedEmit)
            {
                // Emit failures above Info level are rethrown. Info-level failures are
                // swallowed here.
                if (failedEmit.FailureSeverity != ErrorSeverity.Info)
                    throw;
            }
            catch
            {
                // Any other exception is reported as an error against this window, and the
                // ErrorEngine's EmitException stops compilation.
                CompilationContext.ErrorEngine.Add(ErrorPhase.Emit, ErrorCode.EmitterFailed,
                    ErrorSeverity.Error, mhItem, mName + "::OnInitializeColumns");
            }
        }

        /// <summary>
        /// WinForms-style InitializeComponent. The order matters because each step uses objects
        /// created before it. It creates the components container, then instantiates columns
        /// (ordinal from 1, mode 1) and toolbars, then the first child grid's data objects and the
        /// menu. Toolbar controls are set up between BeginInit and EndInit, and the grid is bound
        /// to the _dt table. Columns are added and configured, then menu, controls, form properties
        /// and events are emitted, and the method ends with the EndInit and ResumeLayout bracket.
        /// </summary>
        private void EmitInitializeComponent()
        {
            int nStackSize = 0;

            CompilationContext.EmitEngine.Add("  .method private hidebysig instance void ");
            CompilationContext.EmitEngine.Add("          InitializeComponent() cil managed");
            CompilationContext.EmitEngine.Add("  {");
            CompilationContext.EmitEngine.Add("  .locals init ([0] class [System]System.ComponentModel.ComponentResourceManager resources,");
            CompilationContext.EmitEngine.Add("            [1] class [System.Windows.Forms]System.Windows.Forms.Control[] CS$0$0000)");


            //Emit Stack and IL Code
            CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);

            // Initialize the Components
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [System]System.ComponentModel.Container::.ctor()", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, "class [System]System.ComponentModel.IContainer " + mFullName + "::components", mhItem);

            Control TopLevelGrid = GetChildGrids()[0];

            int actualColumnIndex = 0;

            // Emit each child column of the form
            foreach (SALDOMBase child in mChildren)
            {
                if (child is Column)
                {
                    actualColumnIndex++;
                    (child as Column).EmitInstantiationTopLevel(actualColumnIndex, 1);
                }
                else if (child is Toolbar)
                {
                    (child as Toolbar).EmitInstantations();
                    (child as Toolbar).EmitControlCollection();
                }
            }

            if (TopLevelGrid != null)
            {
                TopLevelGrid.EmitDataObjectsInstantiation();
            }

            // Instantiate MainMenu object
            if (mHasMenu)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.MainMenu::.ctor()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, "class [Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.MainMenu " + mFullName + "::MainMenu1", mhItem);

                foreach (ISALDOM child in mChildren)
                {
                    if (child is Menu)
                    {
                        (child as Menu).EmitInstantiation(false);
                    }
                }
            }
            
            // BeginInit();
            EmitBeginInits();


            //Emit Bind GridView Toolbar controls
            EmitGridToolbarControlsInit();

            // EndInit();
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System]System.ComponentModel.ISupportInitialize::EndInit()", mhItem);


            if(TopLevelGrid != null)
            {
                TopLevelGrid.EmitDataSource();
            }

            // TopLevelDataGrid.DataSource = this.DataTable;
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalChildGrid " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalTopLevelGrid::get_TopLevelGrid()", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [Telerik.WinControls.GridView]Telerik.WinControls.UI.GridViewTemplate [Telerik.WinControls.GridView]Telerik.WinControls.UI.RadGridView::get_MasterGridViewTemplate()", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [System.Data]System.Data.DataTable " + mFullName + "::" + mName + "_dt", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [Telerik.WinControls.GridView]Telerik.WinControls.Data.DataAccessComponent::set_DataSource(object)", mhItem);

            // Emit Columns Collection
            EmitColumnsCollection();

            // Emit Columns Properties
            EmitColumnProperties();

            // Emit Menu Setup
            if(mHasMenu)
            {
                EmitMenuSetup();
            }

            // Emit Control Collection
            EmitControlsCollection();

            // Emit TopLevelDataGrid properties
            EmitTopLevelGridProperties();

            // Emit Event setup
            EmitFormEventSetup();

            // Emit USER<EVENT> setup
            EmitFormUserEventSetup();

            // EndInit();
            EmitEndInits();

            // End the InitializeComponent method
            CompilationContext.EmitEngine.EndMethod(ref nStackSize);
            CompilationContext.EmitEngine.Add("  } // end of method " + mName + "::InitializeComponent");
            CompilationContext.EmitEngine.Add("");
        }

        /// <summary>
        /// Only non-embedded toolbars are added to the window's own Controls collection.
        /// </summary>
        private void EmitControlsCollection()
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child is Toolbar && !(child as Toolbar).IsEmbedded)
                {
                    // this.Controls.Add(this.toolbar1);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    // get_Controls returns the collection; this and the toolbar field are then
                    // loaded so that Add pops the collection and the control.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance class [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection [System.Windows.Forms]System.Windows.Forms.Control::get_Controls()", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    // The toolbar field is referenced by its TrueInheritedClass as the type and
                    // its full name.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, child.TrueInheritedClass + " " + child.FullName, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection::Add(class [System.Windows.Forms]System.Windows.Forms.Control)", mhItem);
                }
            }
        }

        /// <summary>
        /// Writes fixed window defaults first, so the grid's own properties, emitted next through
        /// mProperties.Emit, can replace them. The menu is then attached, and toolbar placement
        /// properties are copied from the first Toolbar child only.
        /// </summary>
        private void EmitTopLevelGridProperties()
        {
            // AutoScaleMode.None
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void [System.Windows.Forms]System.Windows.Forms.ContainerControl::set_AutoScaleMode(valuetype [System.Windows.Forms]System.Windows.Forms.AutoScaleMode)", mhItem);

            // AutoScroll = true;
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_1, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.ScrollableControl::set_AutoScroll(bool)", mhItem);

            // Name = "formname";
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            // Ldstr needs a quoted literal in the IL text, so the grid name is wrapped in double
            // quotes.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + mName + "\"", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void [System.Windows.Forms]System.Windows.Forms.Control::set_Name(string)", mhItem);

            // StartPosition = FormStartPosition.Manual;
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void [System.Windows.Forms]System.Windows.Forms.Form::set_StartPosition(valuetype [System.Windows.Forms]System.Windows.Forms.FormStartPosition)", mhItem);

            // EmitProperties unique to Parent to substitute 
            // default properties
            mProperties.Emit(this);

            // Associate the menu with the Form
            if (mHasMenu)
            {
                // Two loads of this: the first is the target of set_Menu, the second is used to
                // read the MainMenu1 field that becomes the argument.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.MainMenu " + mFullName + "::MainMenu1", mhItem);
                // MainMenu1 is declared with the runtime's MainMenu type and passed where
                // System.Windows.Forms.MainMenu is expected, so that runtime type must derive from
                // it.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void [System.Windows.Forms]System.Windows.Forms.Form::set_Menu(class [System.Windows.Forms]System.Windows.Forms.MainMenu)", mhItem);
            }

            // Each of the four toolbar properties is emitted only when defined, and against this
            // grid rather than the toolbar.
            foreach (ISALDOM child in mChildren)
            {
                if (child is Toolbar)
                {
                    if ((child as Toolbar).Properties.IsDefined(PropertyType.ToolbarVisible))
                    {
                        (child as Toolbar).Properties[PropertyType.ToolbarVisible].Emit(this);
                    }
                    if ((child as Toolbar).Properties.IsDefined(PropertyType.ToolbarSize))
                    {
                        (child as Toolbar).Properties[PropertyType.ToolbarSize].Emit(this);
                    }
                    if ((child as Toolbar).Properties.IsDefined(PropertyType.ToolbarPosition))
                    {
                        (child as Toolbar).Properties[PropertyType.ToolbarPosition].Emit(this);
                    }
                    if ((child as Toolbar).Properties.IsDefined(PropertyType.DockingToolbar))
                    {
                        (child as Toolbar).Properties[PropertyType.DockingToolbar].Emit(this);
                    }

                    // Stops after the first Toolbar, so properties of any later toolbars are not
                    // emitted here.
                    break;
                }
            }

        }

        //------------------------------------------------------------------------------------------
        //Function: IsValidChild
        //Purpose: Determines if the given DOM object (represented by "newChild")
        //         can be contained by this grid.
        //------------------------------------------------------------------------------------------
        protected override bool IsValidChild(ISALDOM newChild)
        {
            // Accepts exactly these six kinds of children; any other DOM object is rejected as a
            // child of the grid.
            if (newChild is Variable ||
                newChild is Control ||
                newChild is Function ||
                newChild is Toolbar ||
                newChild is Column ||
                newChild is Menu)
                return true;
            else
                return false;
        }

        //------------------------------------------------------------------------------------------
        //Function: Save
        //Purpose: Saves this instance of the form to the statefile passed in.
        //------------------------------------------------------------------------------------------
        internal override void Save(StreamWriter saveFile)
        {
            // Writes an element named after the grid, then its properties, then each child's own
            // Save output nested inside, before the closing tag.
            saveFile.WriteLine("<TopLevelGrid name=\"" + mName + "\">");
            mProperties.Save(saveFile);
            foreach (SALDOMBase child in mChildren)
                child.Save(saveFile);

            saveFile.WriteLine("</TopLevelGrid>");
        }

        public override string ToString()
        {
            // Text used when the node is shown, for example "TopLevelGrid DOM Object: tblOrders".
            return "TopLevelGrid DOM Object: " + mName;
        }

        //------------------------------------------------------------------------------------------
        //Function: Analyze
        //Purpose: Called to determine if the properties and definition of this form are semantically
        //         correct. Warns when the grid is a Quest window and then passes the analysis
        //         on to the base implementation.
        //------------------------------------------------------------------------------------------
        public override void Analyze(AnalyzeScope scope)
        {
            // The Quest warning is raised only in the Structure pass, so it appears once
            // rather than on every pass.
            if (scope == AnalyzeScope.Structure)
            {
                if (mIsQuestWindow)
                {
                    // With Quest window, we don't generate a form so show a warning.
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.QuestWindowNoCode,
                                                        ErrorSeverity.Warning, mhItem, "");                    
                }
            }

            // The base analysis runs for every scope, after the Quest check.
            base.Analyze(scope);
        }

        //------------------------------------------------------------------------------------------
        //Function: Emit
        //Purpose: By this point, the analysis has succeeded, so we can emit the
        //		   definition of the grid class.
        //------------------------------------------------------------------------------------------
        public override void Emit()
        {
            // Starts the generated class; every member emitted below falls inside its braces until
            // the closing line.
            CompilationContext.EmitEngine.Add(".class public auto ansi beforefieldinit " + mFullName);
            // Keeps only the text after the first space of the inherited class string. "class
            // [Asm]Ns.Base" becomes "[Asm]Ns.Base". With no space, IndexOf gives -1, the start
            // index becomes 0 and the whole string is kept.
            CompilationContext.EmitEngine.Add("       extends " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1));
            // For GUI targets the class also implements IComponentConnector, which the WPF Connect
            // method emitted below depends on.
            if ( CompilationContext.CompileTarget.IsGUIType() )
                CompilationContext.EmitEngine.Add("       implements [WindowsBase]System.Windows.Markup.IComponentConnector");

            // Opens the class body that the closing line at the end of Emit closes.
            CompilationContext.EmitEngine.Add("{");
            // Fields are Window level (not shared)
            EmitFormFields();

            //Emit ContextClass Fields (not the methods)
            EmitFunctionCtxClasses();

            // Declares the column, DataSet and DataTable fields loaded by InitializeComponent and
            // OnInitializeColumns.
            EmitColumnDeclarations();

            // Code gen: blank dispose
            EmitDisposeMethod();

            // GUI targets get XAML-loading initialization; other targets get the IL-built
            // InitializeComponent from this class.
            if (CompilationContext.CompileTarget.IsGUIType())
            {
                // Code generate InitializeComponent with WPF style XAML file loading
                EmitWpfInitializeComponent();
            }
            else
            {
                // Code generate InitializeComponent with the old WinForms style
                EmitInitializeComponent();
            }

            // Connect is emitted only for GUI targets, alongside the WPF-style
            // InitializeComponent.
            if (CompilationContext.CompileTarget.IsGUIType())
            {
                // Code generate connect method for WPF xaml event binding
                EmitConnect();
            }

            // Generate Default Constructor -- public: have to allow for auto instantiation
            EmitConstructor();
            
            // Generate Show method for the form
            EmitShowMethod();

            // Generate SetWindowParams method
            EmitSetWindowParamsMethod();

            // Generate OnInitializeColumns method for the form
            EmitOnInitializeColumns();

            // Generate MyRef method for the form
            EmitMyRefGetMethod();

            // Generate Event methods for all control children
            EmitTableControlEventMethods();

            // Generate Methods for this form
            EmitFormMethods();
            
            // Generate Menu Methods for this form
            if (mHasMenu)
            {
                // Menu methods are emitted only when the grid has a menu, matching the menu fields
                // and setup emitted in InitializeComponent.
                EmitMenuCode();
            }

            // Generate Event methods for the form
            EmitFormEventMethods();

            // Generate USER<EVENT> method for the form
            EmitUserEventMethod();

            // Generate event methods for all column children
            EmitColumnEventMethods();

            // Generate SharedConstructor to setup shared refs
            EmitSharedConstructor();

            // Generate MyRef property to hold reference
            EmitMyRefProperty();

            // Generate GetDataSource methods
            if (CompilationContext.CompileTarget.IsGUIType())
            {
                // GetDataSource methods exist only in GUI target output.
                EmitGetDataSourceMethods();
            }


            
            // Closes the class opened at the start of Emit, followed by a blank separator line.
            CompilationContext.EmitEngine.Add("} // end of class " + mFullName);
            CompilationContext.EmitEngine.Add("");
        }

        /// <summary>
        /// Sets properties and event wiring for every toolbar. InitializeComponent calls this
        /// between BeginInit and EndInit, after the toolbars were instantiated.
        /// </summary>
        private void EmitGridToolbarControlsInit()
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child is Toolbar)
                {
                    (child as Toolbar).EmitControlProperties();
                    (child as Toolbar).EmitControlEventSetup();
                }
            }
        }

        /// <summary>
        /// Emits the event methods for controls on each Toolbar child.
        /// </summary>
        private void EmitTableControlEventMethods()
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child is Toolbar)
                {
                    (child as Toolbar).EmitControlEvents();
                }
            }
        }

        #region ISymbol Implementation

        /// <summary>
        /// An index of -1 means no class carries the real inheritance, and the property returns
        /// null.
        /// </summary>
        public ISymbol ClassSymbol
        {
            get
            {
                // Otherwise the class at that index is returned, so the index must stay within
                // mClasses.
                if (mClassWithTrueInheritance == -1)
                    return null;
                else
                    return mClasses[mClassWithTrueInheritance];
            }
        }

        //----------------------------------------------------------------------------------
        //Function: DataType
        //Purpose: Returns the datatype of this grid.
        //----------------------------------------------------------------------------------
        public Datatype DataType
        {
            get
            {
                // Fixed value; it does not depend on mType.
                return Datatype.ParentGrid;
            }
        }

        //----------------------------------------------------------------------------------
        //Function: DerivesFrom
        //Return Params: Always false for a top level grid.
        //----------------------------------------------------------------------------------
        public bool DerivesFrom(ISymbol obj)
        {
            // A top-level grid never reports derivation from another symbol.
            return false;
        }

        //------------------------------------------------------------------------------------------
        //Function: DerivesFromIndirect
        //Return Params: Always false for a top level grid.
        //------------------------------------------------------------------------------------------
        public bool DerivesFromIndirect(ISymbol obj, ref List<ISymbol> delegateSymbols)
        {
            // The delegate list passed by reference is left unchanged.
            return false;
        }

        //------------------------------------------------------------------------------------------
        //Function: FindItem
        //Return Params: Returns true if the symbol can be found in that symbols heirarchy, false otherwise.
        //Purpose: This function receives an item to locate (itemName), a reference that will house the
        //         new name (for dependencies/promotions) and then attempts to locate the symbol name
        //         passed in; Finally, the actual symbol is buried in the reference properties if found.
        //------------------------------------------------------------------------------------------
        public bool FindItem(string itemName, ref string newReference, ref ISymbol foundItem, ScopeSwitchList scopeList, bool searchParent)
        {
            // Check for this symbol itself first
            if (itemName == mName || itemName == "hWndForm" || itemName == "hWndFrame")
            {
                // The grid's own name and the two window-handle names all resolve to the grid
                // itself.
                foundItem = this;
                // The reference text is "this", because the generated code runs inside the grid
                // class.
                newReference = "this";

                // This check comes first, so a child with the same name as the grid is never
                // reached.
                return true;
            }

            // Search order is the grid's names, then children in order (with each toolbar's
            // contents searched right after that toolbar), then the first class, then an MDI
            // parent. The first match wins.
            foreach (ISALDOM child in mChildren)
            {
                // Message-handling functions are skipped, so only other children can match by
                // name.
                if (!(child is Function && (child as Function).IsMessage) && child.Name == itemName)
                {
                    // A matching child of another kind still returns true, with newReference left
                    // as it was passed in.
                    foundItem = child as ISymbol;
                    // The reference text is the child's type, a space, then its full name. For a
                    // function, the type is its return type's IL text.
                    if (foundItem is Variable)
                        newReference = child.TrueInheritedClass + " " + child.FullName;
                    else if (foundItem is Function)
                        newReference = (child as Function).Type.ToILString("") + " " + child.FullName;
                    else if (foundItem is Control)
                        newReference = ((Control)child).TrueInheritedClass + " " + ((Control)child).FullName;
                    else if (foundItem is Elmerio.TD.Compiler.DOM.Column)
                        newReference = child.TrueInheritedClass + " " + child.FullName;
                    // Stops at the first child whose name matches.
                    return true;
                }

                // The toolbar's own search runs in child order, so a toolbar item can shadow a
                // direct child that comes later.
                if (child is Toolbar && (child as Toolbar).FindItem(itemName, ref newReference, ref foundItem, scopeList))
                {
                    // Returns at once; newReference and foundItem were filled by the toolbar's
                    // search.
                    return true;
                }
            }

            // search the classes
            if ((mClasses.Count > 0) && mClasses[0].FindItem(itemName, ref newReference, ref foundItem, scopeList, searchParent))
                return true;

            // Only an MDI parent is searched.
            if (mParent is MDI && (mParent as ISymbol).FindItem(itemName, ref newReference, ref foundItem, scopeList, searchParent))
            {
                // Records the switch from MDI to form scope with the parent's name, so callers
                // know the symbol came from the parent.
                scopeList.Add(ScopeSwitchType.MDIToForm, mParent.Name);

                // The scope entry is added only on success.
                return true;
            }

            // Reached when no step matched; foundItem and newReference are left as the callers
            // passed them unless a step above changed them.
            return false;
        }

        //------------------------------------------------------------------------------------------
        //Function: GetContext
        //Purpose: Returns a new context named after this grid.
        //------------------------------------------------------------------------------------------
        public SALContext GetContext()
        {
            // A new context named after the grid is made on each call.
            return new SALContext(mName);
        }

        /// <summary>
        /// Writes a DropDownColumn.Items element under the caller's prefix, with one System String
        /// element for each item in list order. An empty list writes an empty Items element.
        /// </summary>
        private void GenerateComboBoxItemsXaml(string prefix, IList<string> items)
        {
            XamlEngine.Instance.Writer.WritePrefixStartElement(prefix, "DropDownColumn.Items");

            // The System namespace prefix is looked up once, before the loop.
            string stringPrefix = XamlEngine.Instance.NSMap.GetPrefix("System");
            foreach (var item in items)
            {
                XamlEngine.Instance.Writer.WritePrefixStartElement(stringPrefix, "String");
                XamlEngine.Instance.Writer.WriteString(item);
                XamlEngine.Instance.Writer.WriteEndElement();
            }

            // Closes the Items element opened at the start.
            XamlEngine.Instance.Writer.WriteEndElement();  // Items
        }        

        /// <summary>
        /// Wraps the window's XAML content in a SalCanvas. Menu items are written first when there
        /// is a menu, then the other children, then the grid and its columns, so this order becomes
        /// the element order in the XAML.
        /// </summary>
        protected override void EmitXamlControlChildren(List<ISALDOM> wpfControlList)
        {
            // start a new line with the SalCanvas element
            XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
            string prefix = XamlEngine.Instance.NSMap.GetPrefix("Elmerio.TD.Runtime.Wpf.Emulation");
            XamlEngine.Instance.Writer.WritePrefixStartElement(prefix, "SalCanvas");   

            XamlEngine.Instance.Writer.WriteString(Environment.NewLine);

            if (HasMenu)
            {
                WriteMenuItems(wpfControlList);
            }

            WriteChildrenWithoutContainer(wpfControlList);

            // write grid columns
            WriteGridColumns();

            XamlEngine.Instance.Writer.WriteEndElement();   // SalCanvas end
            XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
        }

        /// <summary>
        /// Only Column children count as controls; a grid with only menus, toolbars or variables
        /// reports none.
        /// </summary>
        public override bool HasChildControl()
        {
            bool bHasControls = false;

            // We must scan grid children to see if the grid is just used for a menu
            foreach (var gridChild in mChildren)
            {
                if (gridChild is Column)
                {
                    bHasControls = true;
                    break;
                }
            }

            return bHasControls;
        }

        /// <summary>
        /// Always writes a SalChildGrid named TopLevel. Its Columns element is written only when at
        /// least one Column child exists, with one element per column whose class comes from the
        /// column itself.
        /// </summary>
        private void WriteGridColumns()
        {
            XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
            string prefix = XamlEngine.Instance.NSMap.GetPrefix("Elmerio.TD.Runtime.Windows");
            XamlEngine.Instance.Writer.WritePrefixStartElement(prefix, "SalChildGrid");
            XamlEngine.Instance.Writer.WriteAttributeString("x:Name", "TopLevel");

            if (HasChildControl())
            {
                XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
                XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
                XamlEngine.Instance.Writer.WritePrefixStartElement(prefix, "SalChildGrid.Columns");
                XamlEngine.Instance.Writer.WriteString(Environment.NewLine);

                foreach (var child in mChildren)
                {
                    if (child is Column)
                    {
                        Column column = (Column)child;
                        // The prefix now refers to the DataGrid namespace; it is also passed to
                        // the drop-down item writer, so Items uses that prefix.
                        prefix = XamlEngine.Instance.NSMap.GetPrefix("Elmerio.TD.Runtime.Wpf.Emulation.DataGrid");
                        XamlEngine.Instance.Writer.WritePrefixStartElement(prefix, column.GetColumnClassName());
                        // Header and Width take the IL text form of the column's Title and Width
                        // properties.
                        XamlEngine.Instance.Writer.WriteAttributeString("Header", column.Properties[PropertyType.Title].ILValue);
                        XamlEngine.Instance.Writer.WriteAttributeString("Width", column.Properties[PropertyType.Width].ILValue);

                        if (column.Properties.IsDefined(PropertyType.Visible))
                        {
                            string visibleValue = column.Properties[PropertyType.Visible].Value;

                            // Only the exact value "No" writes Visible="false"; any other value
                            // writes no attribute.
                            if(visibleValue == "No")
                            {
                                XamlEngine.Instance.Writer.WriteAttributeString("Visible", "false");
                            }
                        }

                        // Only drop-down list columns get their list values written as items.
                        if (column.CellType == SALColumnCellType.DropDownList)
                        {
                            GenerateComboBoxItemsXaml(prefix, column.ListValues);
                        }

                        // Closes the element for this column before the next one starts.
                        XamlEngine.Instance.Writer.WriteEndElement();   // grid column
                        XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
                    }

                }

                // Closes the Columns element, which is written only when columns exist.
                XamlEngine.Instance.Writer.WriteEndElement();           // SalChildGrid.Columns
                XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
            }

            // Closes the SalChildGrid element whether or not it holds columns.
            XamlEngine.Instance.Writer.WriteEndElement();               // SalChildGrid 
            XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
        }

        // Required by interface
        public bool IsModalDlg
        {
            // A top-level grid never reports itself as a modal dialog.
            get { return false; }
        }

        // Required to satisfy the interface
        public string ValuePropSource
        {
            // Always empty; values assigned to it are discarded.
            get { return ""; }
            // The setter ignores its value.
            set { }
        }

        /// <summary>
        /// Passes the search to the first class, with includeCurrent forced to true whatever the
        /// caller passed.
        /// </summary>
        public InheritedMsgKind FindInheritedMessageToUse(string sClassName, int itemMsgNum, bool includeCurrent, ref FoundMsgSymbolInfo foundMsgItem, ScopeSwitchList scopeSwitchList, ref int nDepth)
        {
            if (mClasses.Count > 0)
            {
                // The first class must implement IGUISymbol for this call to work.
                return (mClasses[0] as IGUISymbol).FindInheritedMessageToUse(sClassName, itemMsgNum, true, ref foundMsgItem, scopeSwitchList, ref nDepth);
            }
            else
            {
                // With no classes, returns the enum's zero value.
                return 0;
            }
        }

        /// <summary>
        /// Embedded message lookup always returns the enum's zero value and leaves all ref
        /// arguments unchanged.
        /// </summary>
        public InheritedMsgKind FindEmbeddedMessageToUse(int itemMsgNum, bool includeCurrent, ref FoundMsgSymbolInfo foundMsgItem, ScopeSwitchList scopeSwitchList, ref int nDepth)
        {
            return 0;
        }

        /// <summary>
        /// Builds a new array on each read, holding only the children that implement ISymbol, in
        /// child order.
        /// </summary>
        public ISymbol[] ChildSymbols
        {
            get
            {
                List<ISymbol> childSymbols = new List<ISymbol>();

                foreach (SALDOMBase child in mChildren)
                {
                    if (child is ISymbol)
                    {
                        childSymbols.Add(child as ISymbol);
                    }
                }

                return childSymbols.ToArray();
            }
        }

        #endregion ISymbol Interface
    }
}
