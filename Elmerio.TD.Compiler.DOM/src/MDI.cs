/*
 * Represents an MDI frame window in the DOM and turns it into IL assembler text for a frame class,
 * written line by line through CompilationContext.EmitEngine. Analyze must run at Structure scope
 * before Emit, because only Analyze sets mHasAutoCreatedForms and adds a synthetic SAM_Create
 * handler when auto-created child forms exist. Emit writes the class header, then fields, then
 * methods. Child Form and TopLevelGrid nodes are emitted after the class's closing brace as
 * separate classes. FindItem and the other ISymbol members let name resolution find the frame, its
 * children, toolbar items and the classes in mClasses.
 */
using Elmerio.TD.Compiler.Typhoon;
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Reflection.Emit;
using System.IO;

namespace Elmerio.TD.Compiler.DOM
{
    public class MDI : FormBase, ISALDOM, Typhoon.IGUISymbol, Typhoon.ISymbol
    {
        /// <summary>
        /// Set to true only by Analyze at Structure scope, when any FormBase child has AutoCreate
        /// "Yes"; nothing here resets it. It decides whether SAM_Create is emitted through
        /// EmitModifiedCreateMsg.
        /// </summary>
        private bool mHasAutoCreatedForms = false;

        internal bool HasAutoCreateForms
        {
            get { return mHasAutoCreatedForms; }
        }

        public MDI()
        {
            // Both constructors tag the node and its property set as MDI, so property lookup and
            // emission treat them as frame properties.
            mType = Datatype.MDI;
            mProperties.ParentType = Datatype.MDI;
        }

        public MDI(ISALDOM parent)
            : base(parent)
        {
            mType = Datatype.MDI;
            mProperties.ParentType = Datatype.MDI;
        }

        #region Emit Methods

        /// <summary>
        /// Writes InitializeComponent for targets where IsGUIType is false. It creates the
        /// components container and, when mHasMenu, MainMenu1 plus each Menu child's instantiation
        /// and menu setup. Each Toolbar child then gets its instances, controls, properties and
        /// events. The method ends with the frame's name, menu, start position, properties and
        /// event hookups. The locals and method header are raw text that must come before
        /// BeginMethod; varTok is only passed by reference to EndMethod.
        /// </summary>
        private void EmitInitializeComponent()
        {
            int varTok = 0;

            CompilationContext.EmitEngine.Add("  .method private hidebysig instance void ");
            CompilationContext.EmitEngine.Add("          InitializeComponent() cil managed");
            CompilationContext.EmitEngine.Add("  {");
            CompilationContext.EmitEngine.Add("  .locals init ([0] class [System]System.ComponentModel.ComponentResourceManager resources,");
            CompilationContext.EmitEngine.Add("            [1] class [System.Windows.Forms]System.Windows.Forms.Control[] CS$0$0000)");
            CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [System]System.ComponentModel.Container::.ctor()", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, "class [System]System.ComponentModel.IContainer " + mFullName + "::components", mhItem);
            if (mHasMenu)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.MainMenu::.ctor()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, "class [Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.MainMenu " + mFullName + "::MainMenu1", mhItem);
                foreach (ISALDOM item in mChildren)
                {
                    if (item is Menu)
                        (item as Menu).EmitInstantiation(false);
                }
            }
            if (mHasMenu)
                EmitMenuSetup();
            foreach (ISALDOM item in mChildren)
            {
                if (item is Toolbar)
                {
                    Toolbar tb;

                    tb = item as Toolbar;
                    tb.EmitInstantations();
                    tb.EmitControlCollection();
                    tb.EmitControlProperties();
                    tb.EmitControlEventSetup();

                    if (!tb.IsEmbedded)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance class [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection [System.Windows.Forms]System.Windows.Forms.Control::get_Controls()", mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, item.TrueInheritedClass + " " + item.FullName, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection::Add(class [System.Windows.Forms]System.Windows.Forms.Control)", mhItem);
                    }

                    if (tb.Properties.IsDefined(PropertyType.ToolbarVisible))
                        tb.Properties[PropertyType.ToolbarVisible].Emit(this);
                    if (tb.Properties.IsDefined(PropertyType.ToolbarSize))
                        tb.Properties[PropertyType.ToolbarSize].Emit(this);
                    if (tb.Properties.IsDefined(PropertyType.ToolbarPosition))
                        tb.Properties[PropertyType.ToolbarPosition].Emit(this);
                    if (tb.Properties.IsDefined(PropertyType.DockingToolbar))
                        tb.Properties[PropertyType.DockingToolbar].Emit(this);
                }
            }
            EmitMDIProperties1();
            EmitMDIProperties2();
            EmitMDIEventSetup();
            EmitFormUserEventSetup();
            CompilationContext.EmitEngine.EndMethod(ref varTok);
            CompilationContext.EmitEngine.Add("  } // end of method " + mName + "::InitializeComponent");
            CompilationContext.EmitEngine.Add("");
        }

        /// <summary>
        /// Emits this.Name = "&lt;mName&gt;"; the quotes are added here because Ldstr takes the IL
        /// literal text.
        /// </summary>
        private void EmitMDIProperties1()
        {
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + mName + "\"", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void [System.Windows.Forms]System.Windows.Forms.Control::set_Name(string)", mhItem);
        }

        /// <summary>
        /// MainMenu1 is loaded only when mHasMenu, matching the field and object created under the
        /// same flag. StartPosition receives enum value 0 before mProperties.Emit runs, so defined
        /// properties are emitted after these settings.
        /// </summary>
        private void EmitMDIProperties2()
        {
            if (mHasMenu)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.MainMenu " + mFullName + "::MainMenu1", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void [System.Windows.Forms]System.Windows.Forms.Form::set_Menu(class [System.Windows.Forms]System.Windows.Forms.MainMenu)", mhItem);
            }
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void [System.Windows.Forms]System.Windows.Forms.Form::set_StartPosition(valuetype [System.Windows.Forms]System.Windows.Forms.FormStartPosition)", mhItem);
            mProperties.Emit(this);
        }

        /// <summary>
        /// Emits a handler for each message Function child. When auto-created forms exist,
        /// SAM_Create is routed to EmitModifiedCreateMsg. If no SAM_Create child was found, a
        /// handler is synthesized with a null function.
        /// </summary>
        private void EmitMDIEventMethods()
        {
            bool bAlreadyHaveCreate = false;

            foreach (ISALDOM item in mChildren)
            {
                if (item is Function && (item as Function).IsMessage)
                {
                    if (item.Name == "SAM_Create" && mHasAutoCreatedForms)
                    {
                        bAlreadyHaveCreate = true;
                        EmitModifiedCreateMsg(item as Function);
                    }
                    else
                        item.Emit();
                }
            }
            if (!bAlreadyHaveCreate && mHasAutoCreatedForms)
                EmitModifiedCreateMsg(null);
            if (mNeedsRedrawMenuEvent)
                EmitRedrawMenuBarEvent();
        }

        /// <summary>
        /// Builds the Create message handler that opens every auto-created child form. It first
        /// marks the message args (argument 1) as Processed, then emits the user body if there is
        /// one. For each FormBase child with AutoCreate "Yes" it emits: newobj, a store to a local,
        /// set_MdiParent(this), Show(null), and a pop of the returned window. For example, child
        /// "frmA" uses the local "newfrmA".
        /// </summary>
        private void EmitModifiedCreateMsg(Function msgFcn)
        {
            int varTok;
            int i;
            List<ISALDOM> autoCreatedChildren;

            varTok = 0;
            i = 0;
            autoCreatedChildren = new List<ISALDOM>();
            foreach (ISALDOM item in mChildren)
            {
                if (item is FormBase && (item as FormBase).Properties[PropertyType.AutoCreate].ILValue == "Yes")
                    autoCreatedChildren.Add(item);
            }

            if (msgFcn != null)
                msgFcn.EmitMsgDeclaration("");
            else
            {
                CompilationContext.EmitEngine.Add("  .method family hidebysig newslot virtual ");
                CompilationContext.EmitEngine.Add("        instance void  " + mName + "_Create(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs SAL$WindowsMsgArgs) cil managed");
            }
            CompilationContext.EmitEngine.Add("  {");
            CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);

            // Locals are declared right after BeginMethod and before any code line, one per
            // auto-created child, typed by its FullName.
            for (i = 0; i < autoCreatedChildren.Count; i++)
                CompilationContext.EmitEngine.AddLocalVarNamed(autoCreatedChildren[i].Type, "new" + autoCreatedChildren[i].Name, "class " + (autoCreatedChildren[i] as FormBase).FullName);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_1, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs::set_Processed(bool)", mhItem);

            if (msgFcn != null)
                msgFcn.EmitBody();

            // i advances in step with the foreach, so autoCreatedChildren[i] is always the same
            // node as item.
            i = 0;
            foreach (ISALDOM item in autoCreatedChildren)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void " + item.FullName + "::.ctor()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc_S, "new" + autoCreatedChildren[i].Name, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_S, "new" + autoCreatedChildren[i].Name, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                // WindowsForms targets set the parent through the System.Windows.Forms Form; other
                // targets use the emulation Form type.
                if (CompilationContext.CompileTarget == CompileTarget.WindowsForms)
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.Form::set_MdiParent(class [System.Windows.Forms]System.Windows.Forms.Form)", mhItem);
                else
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [Elmerio.TD.Runtime.Wpf.Emulation]Elmerio.TD.Runtime.Wpf.Emulation.Form::set_MdiParent(class [Elmerio.TD.Runtime.Wpf.Emulation]Elmerio.TD.Runtime.Wpf.Emulation.Form)", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_S, "new" + autoCreatedChildren[i].Name, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldnull, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.ISalTopLevelWindow " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalManagedForm::Show(class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.ISalWindow)", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Pop, mhItem);
                i++;
            }
            CompilationContext.EmitEngine.EndMethod(ref varTok);

            // The closing comment always says "::Create", even when the method was declared as
            // <mName>_Create.
            CompilationContext.EmitEngine.Add("  } // end of method " + mFullName + "::Create");
        }

        /// <summary>
        /// Wires event setup only for system messages (IsMessage and not IsUserMessage); user
        /// messages are wired by EmitFormUserEventSetup afterwards.
        /// </summary>
        private void EmitMDIEventSetup()
        {
            foreach (ISALDOM item in mChildren)
            {
                if (item is Function && !(item as Function).IsUserMessage && (item as Function).IsMessage)
                {
                    (item as Function).EmitEventSetup(false);
                }
            }
        }

        /// <summary>
        /// Emitted first inside the class so later methods can refer to these fields.
        /// _contentLoaded exists only on GUI targets. MainMenu1 is declared only when there is a
        /// menu and the target is WindowsForms. Each Variable child emits its field, each Toolbar
        /// its control fields, and each Function its static variables.
        /// </summary>
        private void EmitMDIFields()
        {
            if (CompileTargetExtension.IsGUIType(CompilationContext.CompileTarget))
                CompilationContext.EmitEngine.Add("  .field private bool _contentLoaded");
            CompilationContext.EmitEngine.Add("  .field private class [System]System.ComponentModel.IContainer components");
            foreach (ISALDOM item in mChildren)
            {
                if (item is Control)
                    (item as Control).EmitDeclaration();
            }
            if (mHasMenu)
            {
                if (CompilationContext.CompileTarget == CompileTarget.WindowsForms)
                    CompilationContext.EmitEngine.Add("  .field assembly class [Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.MainMenu MainMenu1");
                foreach (ISALDOM item in mChildren)
                {
                    if (item is Menu)
                        (item as Menu).EmitDeclaration();
                }
            }
            CompilationContext.EmitEngine.Add("  .field private static class [mscorlib]System.Collections.ArrayList _myrefs");
            CompilationContext.EmitEngine.Add("  .field private static class " + mFullName + " _myref");

            foreach (ISALDOM item in mChildren)
            {
                if (item is Variable)
                    (item as Variable).Emit();
                else if (item is Toolbar)
                {
                    if (!(item as Toolbar).IsEmbedded)
                        CompilationContext.EmitEngine.Add(" .field private class " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalToolbar toolbar");
                    (item as Toolbar).EmitControlDefinitions();
                }
                else if (item is Function)
                    (item as Function).EmitStaticVariables();
            }
        }

        private void EmitMDIControlEventMethods()
        {
            foreach (ISALDOM item in mChildren)
            {
                if (item is Toolbar)
                    (item as Toolbar).EmitControlEvents();
            }
        }

        #endregion

        /// <summary>
        /// Only variables, functions, toolbars, forms, top-level grids and menus are accepted; any
        /// other kind returns false.
        /// </summary>
        protected override bool IsValidChild(ISALDOM newChild)
        {
            if (newChild is Variable || newChild is Function ||
                 newChild is Toolbar || newChild is Form ||
                 newChild is TopLevelGrid || newChild is Menu)
                return true;
            return false;
        }

        /// <summary>
        /// Writes an &lt;MDI name="..."&gt; element holding the properties and then each child's
        /// own Save output, in child order.
        /// </summary>
        internal override void Save(StreamWriter saveFile)
        {
            saveFile.WriteLine("<MDI name=\"" + mName + "\">");
            mProperties.Save(saveFile);
            foreach (SALDOMBase item in mChildren)
            {
                item.Save(saveFile);
            }
            saveFile.WriteLine("</MDI>");
        }

        public override string ToString()
        {
            return "MDI DOM Object: " + mName;
        }

        /// <summary>
        /// The base analysis runs first. At Structure scope, if any FormBase child auto-creates and
        /// no Function named SAM_Create exists, a SAM_Create message Function marked AutoCreated is
        /// added. It is analyzed at the same scope so it is part of the tree before later passes
        /// and Emit.
        /// </summary>
        public override void Analyze(AnalyzeScope scope)
        {
            Boolean bFoundCreate = false;
            Function createMsgHandler = null;

            base.Analyze(scope);
            if (scope == AnalyzeScope.Structure)
            {
                foreach (ISALDOM item in mChildren)
                {
                    if (item is FormBase)
                    {
                        if ((item as FormBase).Properties[PropertyType.AutoCreate].ILValue == "Yes")
                            mHasAutoCreatedForms = true;
                    }
                    else if (item is Function && item.Name == "SAM_Create")
                        bFoundCreate = true;
                }
                if (!bFoundCreate && mHasAutoCreatedForms)
                {
                    createMsgHandler = new Function(this);
                    createMsgHandler.AutoCreated = true;
                    createMsgHandler.Name = "SAM_Create";
                    createMsgHandler.IsMessage = true;
                    AddChild(createMsgHandler);
                    createMsgHandler.Analyze(scope);
                }
            }
        }

        /// <summary>
        /// The base type is the part of mTrueInheritedClass after the first space; for example
        /// "class [A]B.C" gives "[A]B.C". If there is no space, IndexOf returns -1 and the whole
        /// string is kept. GUI targets also implement IComponentConnector and get the WPF
        /// InitializeComponent and Connect instead of EmitInitializeComponent.
        /// </summary>
        public override void Emit()
        {
            CompilationContext.EmitEngine.Add(".class public auto ansi beforefieldinit " + mFullName);
            CompilationContext.EmitEngine.Add("       extends " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1));
            if (CompileTargetExtension.IsGUIType(CompilationContext.CompileTarget))
                CompilationContext.EmitEngine.Add("       implements [WindowsBase]System.Windows.Markup.IComponentConnector");
            CompilationContext.EmitEngine.Add("{");

            EmitMDIFields();
            EmitFunctionCtxClasses();
            EmitDisposeMethod();
            if (CompileTargetExtension.IsGUIType(CompilationContext.CompileTarget))
                EmitWpfInitializeComponent();
            else
                EmitInitializeComponent();
            if (CompileTargetExtension.IsGUIType(CompilationContext.CompileTarget))
                EmitConnect();
            EmitConstructor();
            EmitShowMethod();
            EmitMyRefGetMethod();
            EmitMDIControlEventMethods();
            if (mHasMenu)
                EmitMenuCode();
            EmitFormMethods();
            EmitMDIEventMethods();
            EmitUserEventMethod();
            EmitSharedConstructor();
            EmitMyRefProperty();

            CompilationContext.EmitEngine.Add("} // end of class " + mFullName);
            CompilationContext.EmitEngine.Add("");
            // Forms and grids are emitted after the closing brace, so they appear as separate
            // top-level classes.
            foreach (ISALDOM item in mChildren)
            {
                if (item is Form || item is TopLevelGrid)
                    item.Emit();
            }
        }

        public override void MarkDirty()
        {
            base.MarkDirty();
            // mSideLink is cleared after the base marks the node dirty.
            mSideLink = null;
        }

        public override Int32 Size(Boolean includeCode)
        {
            // The extra 1 counts mHasAutoCreatedForms.
            return base.Size(includeCode) + 1;  // add 1 for mHasAutoCreatedForms
        }

        #region ISymbol and related members

        public Typhoon.ISymbol ClassSymbol
        {
            // An index of -1 means no class with true inheritance, so null is returned.
            get { return mClassWithTrueInheritance == -1 ? null : mClasses[mClassWithTrueInheritance]; }
        }

        public Typhoon.Datatype DataType
        {
            get { return Datatype.MDI; }
        }

        public Boolean DerivesFrom(Typhoon.ISymbol obj)
        {
            return false;
        }

        public Boolean DerivesFromIndirect(Typhoon.ISymbol obj, ref List<Typhoon.ISymbol> delegateSymbols)
        {
            return false;
        }

        /// <summary>
        /// The frame's own name and "hWndMDI" resolve to this with the reference "this". "hWndForm"
        /// fails at once, without searching children. Other names are matched against non-message
        /// children, and Form and TopLevelGrid hits push a StaticOrFormClass scope switch. Toolbars
        /// search their own items, and finally each class in mClasses is searched in order.
        /// searchParent is only passed on to those classes.
        /// </summary>
        public Boolean FindItem(String itemName, ref String newReference, ref Typhoon.ISymbol foundItem, Typhoon.ScopeSwitchList scopeList, Boolean searchParent)
        {
            if (itemName == mName || itemName == "hWndMDI")
            {
                foundItem = this;
                newReference = "this";
                return true;
            }
            if (itemName == "hWndForm")
                return false;
            foreach (ISALDOM item in mChildren)
            {
                if (!(item is Function) || !(item as Function).IsMessage)
                {
                    if (item.Name == itemName)
                    {
                        foundItem = (Typhoon.ISymbol)item;
                        if (item is Form || item is TopLevelGrid)
                            scopeList.Add(Typhoon.ScopeSwitchType.StaticOrFormClass, itemName);
                        newReference = item.TrueInheritedClass + " " + item.FullName;
                        return true;
                    }
                    else if (item is Toolbar && (item as Toolbar).FindItem(itemName, ref newReference, ref foundItem, scopeList))
                        return true;
                }
            }
            if (mClasses.Count > 0)
            {
                foreach (SALDOMBase item in mClasses)
                {
                    if ((item as Typhoon.ISymbol).FindItem(itemName, ref newReference, ref foundItem, scopeList, searchParent))
                        return true;
                }
            }
            return false;
        }

        public Typhoon.SALContext GetContext()
        {
            return new Typhoon.SALContext(mName);
        }

        /// <summary>
        /// Writes XAML for direct Control and Toolbar children into wpfControlList; other children
        /// add nothing.
        /// </summary>
        public override void WriteChildrenWithoutContainer(List<ISALDOM> wpfControlList)
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child is Control)
                    (child as Control).EmitXaml(wpfControlList);
                else if (child is Toolbar)
                    (child as Toolbar).EmitXaml(wpfControlList);

            }
        }

        public Boolean IsModalDlg
        {
            get { return false; }
        }

        public String ValuePropSource
        {
            // Always empty; the setter discards the value.
            get { return ""; }
            set { }
        }

        /// <summary>
        /// Only the first entry of mClasses is asked, and includeCurrent is always passed as true,
        /// whatever value the caller gave.
        /// </summary>
        public Typhoon.InheritedMsgKind FindInheritedMessageToUse(String sClassName, int itemMsgNum, Boolean includeCurrent, ref Typhoon.FoundMsgSymbolInfo foundMsgItem, Typhoon.ScopeSwitchList scopeSwitchList, ref int nDepth)
        {
            if (mClasses.Count > 0)
                return (mClasses[0] as Typhoon.IGUISymbol).FindInheritedMessageToUse(sClassName, itemMsgNum, true, ref foundMsgItem, scopeSwitchList, ref nDepth);
            return Typhoon.InheritedMsgKind.None;
        }

        public Typhoon.InheritedMsgKind FindEmbeddedMessageToUse(int itemMsgNum, Boolean includeCurrent, ref Typhoon.FoundMsgSymbolInfo foundMsgItem, Typhoon.ScopeSwitchList scopeSwitchList, ref int nDepth)
        {
            return Typhoon.InheritedMsgKind.None;
        }
        #endregion

    }
}
