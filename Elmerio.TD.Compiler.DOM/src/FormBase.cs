/*
 * Represents one top-level window in the compiler's document tree and writes its IL as text lines
 * to the emit engine, plus XAML markup for XAML targets. The structure scope of Analyze scans the
 * children and sets the menu, tab, splitter, status-bar, redraw and radio-group state and the
 * z-order, and the emit methods then read those flags. The generated Show and Dispose keep a
 * static list of live instances and a static single-instance reference, which the generated myref
 * getter reads. GenerateXaml rebuilds mWpfControlList in the order elements are written, and the
 * generated Connect method maps each connection id to a field by its position in that list, so
 * Connect relies on the list being built first. Show, SetWindowParameters, GetParameterList and
 * LoadArgInfo each walk the parameter variables in child order, so that order is the argument
 * order everywhere.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;
using Elmerio.TD.Compiler.Typhoon;
using System.Reflection.Emit;
using System.Text;
using System.Reflection;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// The form's emit state is shared across Analyze and the emit methods. The structure scope of
    /// Analyze sets the boolean flags below, and the IL and XAML writers only read them. Until
    /// Analyze has run, every flag keeps its default of false, and mFormType keeps its default
    /// value.
    /// </summary>
    public class FormBase : GUIBase, ISALDOM
    {
        /// <summary>
        /// Backing store for the SideLink property; nothing else in this class reads or writes it.
        /// </summary>
        protected ISymbol mSideLink;
        /// <summary>
        /// EmitXaml fills this in the order elements are written, and EmitConnect reads it, where
        /// each position is a XAML connection id. It stays null until GenerateXaml runs, and
        /// GenerateXaml replaces it with a fresh list on every call.
        /// </summary>
        protected List<ISALDOM> mWpfControlList;
        /// <summary>
        /// True only when a direct Tabs child has TileToParent set to exactly "Yes". Exposed
        /// read-only through HasTab.
        /// </summary>
        protected bool mHasTab;
        /// <summary>
        /// Decided in the structure scope of Analyze from AccessoriesEnabled. When true,
        /// EmitFormFields declares a statusbar field. When false, Analyze forces StatusBarVisible
        /// to "No".
        /// </summary>
        protected bool mParentDefinesStatusbar;
        /// <summary>
        /// Set by the menu scan when a named menu definition is a direct child. EmitFormNamedMenus
        /// checks it on child forms to decide whether to recurse into them.
        /// </summary>
        bool mHasNamedMenuDefinitions;
        /// <summary>
        /// Decides whether EmitXaml reserves a null connection slot. The menu scan sets it, Analyze
        /// then clears it, and any message function among the children sets it again.
        /// </summary>
        private bool mHasXamlEvents = false;
        protected FormTypes mFormType;
        /// <summary>
        /// When true, the form gets a __RedrawMenuBar method, its add_RedrawMenuBar wiring, a
        /// RedrawMenuBar XAML attribute, and possibly a reserved connection slot. It is set by
        /// menus with EnabledWhen or CheckedWhen, by named menu instances, or by a true-inheritance
        /// class that needs the event itself.
        /// </summary>
        protected bool mNeedsRedrawMenuEvent;

        /// <summary>
        /// When true, WriteChildrenWithoutContainer writes only the splitter bars among the form's
        /// controls, while toolbars are still written.
        /// </summary>
        protected bool mHasSplitter;


        /// <summary>
        /// This field is shared by all forms. GenerateXaml overwrites it with the form whose XAML
        /// is being written. After an MDI with subforms finishes, it therefore refers to the last
        /// subform processed, not to the MDI.
        /// </summary>
        public static FormBase CurrentForm;

        /// <summary>
        /// Both constructors mark the form as a symbol and as the root of its own XAML document.
        /// </summary>
        public FormBase()
        {
            mIsSymbol = true;
            mIsXamlRoot = true;
        }

        public FormBase(ISALDOM parent)
            : base(parent)
        {
            mIsSymbol = true;
            mIsXamlRoot = true;
        }

        public FormTypes FormType
        {
            get { return mFormType; }
            set { mFormType = value; }
        }
        /// <summary>
        /// Reads and writes only the first entry of mBaseClasses. A read with no entries gives an
        /// empty string. A write with no entries adds one; otherwise it replaces entry 0, and later
        /// entries are left alone. For example, with ["A","B"], setting "C" gives ["C","B"].
        /// </summary>
        public string BaseClass
        {
            get { return mBaseClasses.Count > 0 ? mBaseClasses[0] : ""; }
            set
            {
                if (mBaseClasses.Count == 0)
                {
                    mBaseClasses.Add(value);
                }
                else
                {
                    mBaseClasses[0] = value;
                }
            }
        }

        internal bool HasNamedMenuDefinitions
        {
            get { return mHasNamedMenuDefinitions; }
            set { mHasNamedMenuDefinitions = value; }
        }

        /// <summary>
        /// True when no class gives true inheritance, or when the only class is external.
        /// </summary>
        private bool BaseClassIsFromRuntime
        {
            get
            {
                if (mClassWithTrueInheritance == -1)
                {
                    return true;
                }
                return mClasses.Count == 1 && mClasses[0] is ExternalClass;
            }
        }

        public bool HasTab
        {
            get { return mHasTab; }
        }

        public bool ParentDefinesStatusbar
        {
            get { return mParentDefinesStatusbar; }
        }

        #region Emit_IL Code
        /// <summary>
        /// Emits Dispose(bool). It removes this instance from _myrefs, then sets _myref to the
        /// remaining instance if exactly one is left, or to null otherwise. It disposes components
        /// only when disposing is true and components is not null, then calls the base Dispose.
        /// </summary>
        protected void EmitDisposeMethod()
        {
            // The method is written as IL source text. Each IL_xxxx label is a name that the
            // branch instructions refer to, so every branch target string must keep matching an
            // existing label line. The form's full name is spliced into every field and type
            // reference.
            CompilationContext.EmitEngine.Add(@"  .method family hidebysig virtual instance void ");
            CompilationContext.EmitEngine.Add(@"          Dispose(bool disposing) cil managed");
            CompilationContext.EmitEngine.Add(@"  {");
            CompilationContext.EmitEngine.Add(@"    .maxstack  2");
            CompilationContext.EmitEngine.Add(@"    .locals init ([0] bool CS$4$0000)");
            CompilationContext.EmitEngine.Add(@"    IL_0000:  nop");
            // The instance is removed first, so the count tested next reflects only the forms
            // still alive once this one goes.
            CompilationContext.EmitEngine.Add(@"    IL_0001:  ldsfld     class [mscorlib]System.Collections.ArrayList " + mFullName + "::_myrefs");
            CompilationContext.EmitEngine.Add(@"    IL_0006:  ldarg.0");
            CompilationContext.EmitEngine.Add(@"    IL_0007:  callvirt   instance void [mscorlib]System.Collections.ArrayList::Remove(object)");
            CompilationContext.EmitEngine.Add(@"    IL_000c:  nop");
            // Computes count == 1, then negates it into local 0. For example, with two forms shown
            // and one disposed, the count is 1 and the local is false. No branch is taken, and the
            // survivor at index 0 becomes _myref. With 0 or 2 or more left, the branch goes to
            // IL_003a, which stores null.
            CompilationContext.EmitEngine.Add(@"    IL_000d:  ldsfld     class [mscorlib]System.Collections.ArrayList " + mFullName + "::_myrefs");
            CompilationContext.EmitEngine.Add(@"    IL_0012:  callvirt   instance int32 [mscorlib]System.Collections.ArrayList::get_Count()");
            CompilationContext.EmitEngine.Add(@"    IL_0017:  ldc.i4.1");
            CompilationContext.EmitEngine.Add(@"    IL_0018:  ceq");
            CompilationContext.EmitEngine.Add(@"    IL_001a:  ldc.i4.0");
            CompilationContext.EmitEngine.Add(@"    IL_001b:  ceq");
            CompilationContext.EmitEngine.Add(@"    IL_001d:  stloc.0");
            CompilationContext.EmitEngine.Add(@"    IL_001e:  ldloc.0");
            CompilationContext.EmitEngine.Add(@"    IL_001f:  brtrue.s   IL_003a");
            CompilationContext.EmitEngine.Add(@"");
            CompilationContext.EmitEngine.Add(@"    IL_0021:  nop");
            CompilationContext.EmitEngine.Add(@"    IL_0022:  ldsfld     class [mscorlib]System.Collections.ArrayList " + mFullName + "::_myrefs");
            CompilationContext.EmitEngine.Add(@"    IL_0027:  ldc.i4.0");
            CompilationContext.EmitEngine.Add(@"    IL_0028:  callvirt   instance object [mscorlib]System.Collections.ArrayList::get_Item(int32)");
            CompilationContext.EmitEngine.Add(@"    IL_002d:  castclass  " + mFullName);
            CompilationContext.EmitEngine.Add(@"    IL_0032:  stsfld     class " + mFullName + " " + mFullName + "::_myref");
            CompilationContext.EmitEngine.Add(@"    IL_0037:  nop");
            CompilationContext.EmitEngine.Add(@"    IL_0038:  br.s  IL_0042");
            CompilationContext.EmitEngine.Add(@"");
            CompilationContext.EmitEngine.Add(@"    IL_003a:  nop");
            CompilationContext.EmitEngine.Add(@"    IL_003b:  ldnull");
            CompilationContext.EmitEngine.Add(@"    IL_003c:  stsfld     class " + mFullName + " " + mFullName + "::_myref");
            CompilationContext.EmitEngine.Add(@"    IL_0041:  nop");
            // Local 0 is reused as a skip flag. It becomes true when disposing is false (through
            // IL_0050) or when components is null, and in either case IL_0053 jumps past the
            // components Dispose call.
            CompilationContext.EmitEngine.Add(@"    IL_0042:  ldarg.1");
            CompilationContext.EmitEngine.Add(@"    IL_0043:  brfalse.s  IL_0050");
            CompilationContext.EmitEngine.Add(@"");
            CompilationContext.EmitEngine.Add(@"    IL_0045:  ldarg.0");
            CompilationContext.EmitEngine.Add(@"    IL_0046:  ldfld      class [System]System.ComponentModel.IContainer " + mFullName + "::components");
            CompilationContext.EmitEngine.Add(@"    IL_004b:  ldnull");
            CompilationContext.EmitEngine.Add(@"    IL_004c:  ceq");
            CompilationContext.EmitEngine.Add(@"    IL_004e:  br.s  IL_0051");
            CompilationContext.EmitEngine.Add(@"");
            CompilationContext.EmitEngine.Add(@"    IL_0050:  ldc.i4.1");
            CompilationContext.EmitEngine.Add(@"    IL_0051:  stloc.0");
            CompilationContext.EmitEngine.Add(@"    IL_0052:  ldloc.0");
            CompilationContext.EmitEngine.Add(@"    IL_0053:  brtrue.s   IL_0063");
            CompilationContext.EmitEngine.Add(@"");
            CompilationContext.EmitEngine.Add(@"    IL_0055:  nop");
            CompilationContext.EmitEngine.Add(@"    IL_0056:  ldarg.0");
            CompilationContext.EmitEngine.Add(@"    IL_0057:  ldfld      class [System]System.ComponentModel.IContainer " + mFullName + "::components");
            CompilationContext.EmitEngine.Add(@"    IL_005c:  callvirt   instance void [mscorlib]System.IDisposable::Dispose()");
            CompilationContext.EmitEngine.Add(@"    IL_0061:  nop");
            CompilationContext.EmitEngine.Add(@"    IL_0062:  nop");
            CompilationContext.EmitEngine.Add(@"    IL_0063:  ldarg.0");
            CompilationContext.EmitEngine.Add(@"    IL_0064:  ldarg.1");
            // Both paths meet here and chain to SalManagedForm's Dispose(bool) with the same
            // disposing argument the method received.
            CompilationContext.EmitEngine.Add(@"    IL_0065:  call       instance void " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalManagedForm::Dispose(bool)");
            CompilationContext.EmitEngine.Add(@"    IL_006a:  nop");
            CompilationContext.EmitEngine.Add(@"    IL_006b:  ret");
            CompilationContext.EmitEngine.Add(@"  } // end of method " + mName + "::Dispose");
            CompilationContext.EmitEngine.Add(@"");
        }

        /// <summary>
        /// Declares fields. _myrefs and _myref must exist before Show, Dispose and get_myref, which
        /// refer to them by name.
        /// </summary>
        protected virtual void EmitFormFields()
        {
            // The generated Connect and InitializeComponent methods read and set _contentLoaded
            // only for GUI targets, so it is declared only for them.
            if (CompilationContext.CompileTarget.IsGUIType())
            {
                CompilationContext.EmitEngine.Add("  .field private bool _contentLoaded");
            }
            // components is always declared, because the generated constructor nulls it and the
            // generated Dispose reads it.
            CompilationContext.EmitEngine.Add("  .field private class [System]System.ComponentModel.IContainer components");
            if (this.mParentDefinesStatusbar)
            {
                CompilationContext.EmitEngine.Add(" .field private class [System.Windows.Forms]System.Windows.Forms.StatusBar statusbar");
            }

            foreach (ISALDOM item in mChildren)
            {
                // Child controls declare their own fields. A toolbar gets the single toolbar field
                // only when it is not embedded, but the controls it contains are declared in both
                // cases.
                if (item is Control)
                {
                    (item as Control).EmitDeclaration();
                }
                else if (item is Toolbar)
                {
                    Toolbar tb = (item as Toolbar);
                    if (!tb.IsEmbedded)
                        CompilationContext.EmitEngine.Add(" .field private class " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalToolbar toolbar");

                    tb.EmitControlDefinitions();
                }
            }

            // Menu fields are declared only when mHasMenu is set, which the scan does for every
            // menu except a named menu definition.
            if (this.mHasMenu)
            {
                this.EmitMenuFields();
            }

            // Both fields are static, so every instance of the same form class shares one instance
            // list and one single-instance reference.
            CompilationContext.EmitEngine.Add("  .field private static class [mscorlib]System.Collections.ArrayList _myrefs");
            CompilationContext.EmitEngine.Add("  .field private static class " + mFullName + " _myref");

            // A second pass adds the form variables and each function's static variables as
            // fields, after the control fields and the instance bookkeeping fields.
            foreach (ISALDOM item in mChildren)
            {
                if (item is Variable)
                {
                    item.Emit();
                }
                else if (item is Function)
                {
                    (item as Function).EmitStaticVariables();
                }
            }
        }

        /// <summary>
        /// Emits handler bodies for message functions only, and skips those whose EventName is
        /// "hardcode"; EmitFormEventSetup uses the same "hardcode" exclusion when it wires handlers
        /// by name.
        /// </summary>
        protected void EmitFormEventMethods()
        {
            foreach (ISALDOM item in mChildren)
            {
                if (item is Function)
                {
                    if ((item as Function).IsMessage && (item as Function).EventName != "hardcode")
                    {
                        item.Emit();
                    }
                }
            }
            // The redraw handler is emitted here so that the add_RedrawMenuBar wiring and the
            // RedrawMenuBar XAML attribute have a method to name.
            if (mNeedsRedrawMenuEvent)
            {
                EmitRedrawMenuBarEvent();
            }
        }
        protected void EmitFormEventSetup()
        {
            foreach (ISALDOM item in mChildren)
            {
                // User messages are wired through a single UserEvent handler in
                // EmitFormUserEventSetup, not one by one.
                if (item is Function
                    && !(item as Function).IsUserMessage
                    && (item as Function).IsMessage
                    && !(item as Function).IsUserMessage
                    && (item as Function).EventName != "hardcode")
                {
                    (item as Function).EmitEventSetup(false);
                }
            }

            if (mNeedsRedrawMenuEvent)
            {
                // Builds a delegate and subscribes it. The first this is the target of
                // add_RedrawMenuBar and the second is the delegate's target object. ldftn pushes
                // the handler pointer, and newobj combines the last two into a
                // RedrawMenuBarEventHandler.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldftn, "instance void " + mFullName + "::" + Utils.GetILSafeValue(mName + "__RedrawMenuBar") + "()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void " + mType.ToILString("") + "/RedrawMenuBarEventHandler::.ctor(object, native int)", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void " + mType.ToILString("", false) + "::add_RedrawMenuBar(" + mType.ToILString("", true) + "/RedrawMenuBarEventHandler)", mhItem);

            }
        }
        /// <summary>
        /// Wires one UserEvent handler named after the form when the form has user messages. The
        /// handler type comes from the runtime Form, MDI or ParentGrid type, not from
        /// TrueInheritedClass, which is overwritten right away.
        /// </summary>
        protected void EmitFormUserEventSetup()
        {
            // With no user messages, nothing is emitted and no UserEvent handler is wired.
            if (UserMessages.Count > 0)
            {
                try
                {
                    Datatype mType;
                    string type = "";
                    if (this is Form)
                    {
                        mType = Datatype.Form;
                    }
                    else if (this is MDI)
                    {
                        mType = Datatype.MDI;
                    }
                    else
                    {
                        mType = Datatype.ParentGrid;
                    }
                    type = TrueInheritedClass;
                    // The event-owner type name is the runtime type's IL string with everything up
                    // to and including its first space removed. The delegate type used for newobj
                    // is nested in it as UserEventEventHandler.
                    string parentType = mType.ToILString("");
                    type = parentType.Substring(parentType.IndexOf(" ") + 1);

                    // This follows the same stack pattern as the redraw wiring: this for the add
                    // call, then this and the handler pointer for the delegate constructor. The
                    // handler name <form>_UserEvent matches the attribute that EmitXamlEvents
                    // writes.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldftn, "instance void " + mFullName + "::" + Utils.GetILSafeValue(mName + "_UserEvent") + "(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void " + type + "/UserEventEventHandler::.ctor(object, native int)", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void " + type + "::add_UserEvent(" + mType.ToILString("") + "/UserEventEventHandler)", mhItem);
                }
                catch (Exception ex)
                {
                    throw ex;
                }
            }
        }
        /// <summary>
        /// Emits ordinary functions. EmitFormEventMethods emits the message functions, so between
        /// them each child function is emitted once, except "hardcode" messages, which neither
        /// emits.
        /// </summary>
        protected void EmitFormMethods()
        {
            foreach (ISALDOM item in mChildren)
            {
                if (item is Function)
                {
                    if (!(item as Function).IsMessage)
                    {
                        item.Emit();
                    }
                }
            }
        }
        /// <summary>
        /// Emits the static myref getter. It throws InvalidFormReferenceException when _myref is
        /// null, so a form accessed by name must have exactly one live instance.
        /// </summary>
        protected void EmitMyRefGetMethod()
        {
            CompilationContext.EmitEngine.Add(@"  .method public hidebysig specialname static ");
            CompilationContext.EmitEngine.Add(@"          class " + mFullName + "  get_myref() cil managed");
            CompilationContext.EmitEngine.Add(@"  {");
            CompilationContext.EmitEngine.Add(@"    .maxstack  2");
            CompilationContext.EmitEngine.Add(@"    .locals init ([0] class " + mFullName + " CS$1$0000,");
            CompilationContext.EmitEngine.Add(@"            [1] bool CS$4$0001)");
            CompilationContext.EmitEngine.Add(@"    IL_0000:  nop");
            // Tests _myref != null into local 1. For example, with two live instances, Show and
            // Dispose leave _myref null: the flag is false, no branch is taken, and the exception
            // is thrown. With one instance, the branch reaches IL_0017 and returns it.
            CompilationContext.EmitEngine.Add(@"    IL_0001:  ldsfld     class " + mFullName + " " + mFullName + "::_myref");
            CompilationContext.EmitEngine.Add(@"    IL_0006:  ldnull");
            CompilationContext.EmitEngine.Add(@"    IL_0007:  ceq");
            CompilationContext.EmitEngine.Add(@"    IL_0009:  ldc.i4.0");
            CompilationContext.EmitEngine.Add(@"    IL_000a:  ceq");
            CompilationContext.EmitEngine.Add(@"    IL_000c:  stloc.1");
            CompilationContext.EmitEngine.Add(@"    IL_000d:  ldloc.1");
            CompilationContext.EmitEngine.Add(@"    IL_000e:  brtrue.s   IL_0017");
            CompilationContext.EmitEngine.Add(@"");
            CompilationContext.EmitEngine.Add(@"    IL_0010:  nop");
            CompilationContext.EmitEngine.Add(@"    IL_0011:  newobj     instance void " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.InvalidFormReferenceException::.ctor()");
            CompilationContext.EmitEngine.Add(@"    IL_0016:  throw");
            CompilationContext.EmitEngine.Add(@"");
            CompilationContext.EmitEngine.Add(@"    IL_0017:  nop");
            CompilationContext.EmitEngine.Add(@"    IL_0018:  ldsfld     class " + mFullName + " " + mFullName + "::_myref");
            CompilationContext.EmitEngine.Add(@"    IL_001d:  stloc.0");
            CompilationContext.EmitEngine.Add(@"    IL_001e:  br.s       IL_0020");
            CompilationContext.EmitEngine.Add(@"");
            CompilationContext.EmitEngine.Add(@"    IL_0020:  ldloc.0");
            CompilationContext.EmitEngine.Add(@"    IL_0021:  ret");
            CompilationContext.EmitEngine.Add(@"  } // end of method " + mName + "::get_myref");
            CompilationContext.EmitEngine.Add(@"");
        }
        protected void EmitMyRefProperty()
        {
            // Declares the myref property with get_myref as its getter; the type in the
            // declaration and in .get must match the getter's return type.
            CompilationContext.EmitEngine.Add(@"  .property class " + this.mFullName + " myref()");
            CompilationContext.EmitEngine.Add(@"  {");
            CompilationContext.EmitEngine.Add(@"    .get class " + mFullName + " " + mFullName + "::get_myref()");
            CompilationContext.EmitEngine.Add(@"  }");
        }
        /// <summary>
        /// The static constructor creates _myrefs before any instance can be shown, then emits the
        /// static variables of each function.
        /// </summary>
        protected void EmitSharedConstructor()
        {
            int hItem = 0;
            CompilationContext.EmitEngine.Add(@"  .method private hidebysig specialname rtspecialname static ");
            CompilationContext.EmitEngine.Add(@"          void  .cctor() cil managed");
            CompilationContext.EmitEngine.Add(@"  {");
            CompilationContext.EmitEngine.Add(@"    .maxstack  8");
            CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);
            // Creates _myrefs with an initial capacity of 1; the list still grows as more
            // instances are shown.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_1, hItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, @" instance void [mscorlib]System.Collections.ArrayList::.ctor(int32)", hItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stsfld, @" class [mscorlib]System.Collections.ArrayList " + mFullName + "::_myrefs", hItem);
            // After the list is stored, each function's EmitStaticVars adds its own static
            // initialization to the same .cctor body, before EndMethod closes it.
            foreach (ISALDOM item in mChildren)
            {
                if (item is Function)
                {
                    (item as Function).EmitStaticVars();
                }
            }
            CompilationContext.EmitEngine.EndMethod(ref hItem);
            CompilationContext.EmitEngine.Add(@"  } // end of method " + mName + "::.cctor");
            CompilationContext.EmitEngine.Add(@"");
        }
        /// <summary>
        /// Emits Show. It adds this to _myrefs and sets _myref to this only when it is the single
        /// instance, or to null when more exist. It copies arguments into the form's parameter
        /// fields, calls the base Show, then writes by-ref parameters back. Argument 1 is
        /// parentWindow, so form parameters start at argument 2.
        /// </summary>
        protected void EmitShowMethod()
        {
            string paramSigs = "", paramSigs2 = "", paramTypes = "";
            int numParams = 0;
            int hItem = 0;

            // paramSigs2 is filled with positional names arg1 to argN, so the Show signature uses
            // those names and not the variables' own names; it must be empty on entry.
            GetParameterList(ref paramSigs, ref paramSigs2, ref paramTypes, ref numParams);

            // Overrides Show with parentWindow as the first argument, followed by the form's
            // parameters in child order.
            CompilationContext.EmitEngine.Add(@"  .method public hidebysig virtual instance class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.ISalTopLevelWindow ");
            CompilationContext.EmitEngine.Add(@"          Show(class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.ISalWindow parentWindow" + paramSigs2 + ") cil managed");
            CompilationContext.EmitEngine.Add(@"  {");
            CompilationContext.EmitEngine.BeginMethod(Datatype.TopLevel);
            // Local 0 holds the returned window and local 1 holds the branch flag computed from
            // the instance count.
            CompilationContext.EmitEngine.AddLocalVar(Datatype.Object, "CS$1$0000", "class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.ISalTopLevelWindow");
            CompilationContext.EmitEngine.AddLocalVar(Datatype.Boolean, "CS$4$0001");
            // ArrayList.Add returns the new index, which is popped because only the list contents
            // matter here.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldsfld, "class [mscorlib]System.Collections.ArrayList " + this.mFullName + "::_myrefs", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, @"instance int32 [mscorlib]System.Collections.ArrayList::Add(object)", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Pop, mhItem);
            // Computes flag = !(count > 1). For example, the first Show gives count 1 and flag
            // true, so the branch skips the null store and lands on the store of this. A second
            // live instance gives count 2 and flag false, so _myref becomes null.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldsfld, @"class [mscorlib]System.Collections.ArrayList " + this.mFullName + "::_myrefs", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, @"instance int32 [mscorlib]System.Collections.ArrayList::get_Count()", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_1, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Cgt, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc_1, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_1, mhItem);
            // The branch offsets 5 and 3 count bytes in the instruction stream. Adding or removing
            // instructions between here and the target breaks the jumps.
            CompilationContext.EmitEngine.AddCodeBranchILOffset(OpCodes.Brtrue_S, mhItem, mhItem, 5);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldnull, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stsfld, @"class " + this.mFullName + " " + this.mFullName + "::_myref", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, mhItem);
            CompilationContext.EmitEngine.AddCodeBranchILOffset(OpCodes.Br_S, mhItem, mhItem, 3);
            // The this and parentWindow pushed here stay on the stack under the parameter-copy
            // loop and become the arguments of the SalManagedForm Show call after it. Each copy in
            // the loop pushes this and a value and consumes both with stfld, so the stack is
            // balanced around them.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stsfld, @"class " + this.mFullName + " " + this.mFullName + "::_myref", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1, mhItem);
            // Go through items to find parameters
            int iParamIdx = 1;

            foreach (ISALDOM item in mChildren)
            {
                if (item is Variable && (item as Variable).IsParameter)
                {
                    // The index is incremented before use, so the n-th parameter variable loads
                    // argument n + 1.
                    iParamIdx++;
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, iParamIdx.ToString(), mhItem);
                    // Loads the value behind a by-ref argument using a width chosen by data type.
                    // Any other value type matches no branch, so the address itself is stored.
                    if ((item as Variable).IsByRef)
                    {
                        if (item.Type.IsReferenceType)
                        {
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldind_Ref, "", mhItem);
                        }
                        else if (item.Type == Datatype.Boolean || item.Type == Datatype.LongNative)
                        {
                            // Booleans are read as one byte, LongNative as eight bytes and
                            // FileHandle as four bytes. Date and Decimal are copied as whole value
                            // types with ldobj, using the type's IL string.
                            CompilationContext.EmitEngine.AddCodeLine(item.Type == Datatype.LongNative ? OpCodes.Ldind_I8 : OpCodes.Ldind_I1, "", mhItem);
                        }
                        else if (item.Type == Datatype.FileHandle)
                        {
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldind_I4, "", mhItem);
                        }
                        else if (item.Type == Datatype.Date || item.Type == Datatype.Decimal)
                        {
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldobj, ((item as Variable).Type.ToILString("")), mhItem);
                        }
                    }
                    // Stores into the field named by the variable's full name, typed by its
                    // TrueInheritedClass string.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, item.TrueInheritedClass + " " + item.FullName, mhItem);
                }
            }

            // Calls SalManagedForm Show non-virtually with the this and parentWindow still on the
            // stack, and discards its result; the method returns this instead.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.ISalTopLevelWindow " +
                                                                     Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalManagedForm::Show(class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.ISalWindow)", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Pop, mhItem);
            // Go through items to find parameters again
            iParamIdx = 1;

            foreach (ISALDOM item in mChildren)
            {
                Variable itemAsVar = item as Variable;
                if (itemAsVar != null && itemAsVar.IsParameter)
                {
                    // The index is counted the same way as in the first loop, so the n-th
                    // parameter writes back to argument n + 1.
                    iParamIdx++;
                    // Writes field values back after Show returns, so by-ref arguments see any
                    // changes made during Show. The type-to-opcode mapping must match the loads
                    // above.
                    if (itemAsVar.IsByRef)
                    {
                        // An indirect store needs the destination address below the value, so the
                        // argument address is pushed first and the field value after it.
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, iParamIdx.ToString(), mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, item.TrueInheritedClass + " " + item.FullName, mhItem);
                        if (itemAsVar.Type.IsReferenceType)
                        {
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stind_Ref, "", mhItem);
                        }
                        else if (itemAsVar.Type == Datatype.Boolean || itemAsVar.Type == Datatype.LongNative)
                        {
                            CompilationContext.EmitEngine.AddCodeLine(itemAsVar.Type == Datatype.LongNative ? OpCodes.Stind_I8 : OpCodes.Stind_I1, "", mhItem);
                        }
                        else if (itemAsVar.Type == Datatype.FileHandle)
                        {
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stind_I4, "", mhItem);
                        }
                        else if (itemAsVar.Type == Datatype.Date || itemAsVar.Type == Datatype.Decimal)
                        {
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stobj, itemAsVar.Type.ToILString(""), mhItem);
                        }
                    }
                }
            }

            // Leaves this as the result; it passes through local 0 before it is loaded again as
            // the returned window.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_0, mhItem);
            CompilationContext.EmitEngine.EndMethod(ref hItem);
            CompilationContext.EmitEngine.Add(@"  } // end of method " + mName + "::Show");
        }
        /// <summary>
        /// Emits SetWindowParameters. It copies winParams[i] into the i-th parameter field in child
        /// order, which must match the order GetParameterList gives Show. Reference types are cast,
        /// value types unboxed.
        /// </summary>
        protected void EmitSetWindowParamsMethod()
        {
            CompilationContext.EmitEngine.Add(@"  .method family hidebysig virtual instance void SetWindowParameters(object[] winParams) cil managed");
            CompilationContext.EmitEngine.Add(@"  {");
            CompilationContext.EmitEngine.BeginMethod(Datatype.TopLevel);
            // Go through items to find parameters
            int iParamIdx = 0;

            foreach (ISALDOM item in mChildren)
            {
                Variable itemAsVar = item as Variable;
                if (itemAsVar != null && (item as Variable).IsParameter)
                {
                    // Pushes this, then loads winParams[index] as an object reference for the
                    // conversion below.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, iParamIdx.ToString(), mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldelem_Ref, mhItem);
                    // Converts the element to the TrueInheritedClass string, by cast for reference
                    // types and by unbox for value types. An element of another type in winParams
                    // therefore fails at run time.
                    if (itemAsVar.DataType.IsReferenceType)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Castclass, itemAsVar.TrueInheritedClass, mhItem);
                    }
                    else
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Unbox_Any, itemAsVar.TrueInheritedClass, mhItem);
                    }
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, item.TrueInheritedClass + " " + item.FullName, mhItem);
                    iParamIdx++;
                }
            }
            // A separate hItem local, starting at 0, is what EndMethod receives here.
            int hItem = 0;
            CompilationContext.EmitEngine.EndMethod(ref hItem);
            CompilationContext.EmitEngine.Add(@"  } // end of method " + mName + "::SetWindowParameters");
        }
        /// <summary>
        /// Emits the instance constructor. Variable initializers run before the base constructor
        /// call. Embedded child grids are replaced and the dialog flag is set before
        /// InitializeComponent is invoked.
        /// </summary>
        protected void EmitConstructor()
        {
            int hItem = 0;
            CompilationContext.EmitEngine.Add(@"  .method public hidebysig specialname rtspecialname ");
            CompilationContext.EmitEngine.Add(@"          instance void  .ctor() cil managed");
            CompilationContext.EmitEngine.Add(@"  {");
            CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);
            // components is set to null before any variable initializer or base constructor runs.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, hItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldnull, hItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, "class [System]System.ComponentModel.IContainer " + mFullName + "::components", hItem);
            // Each variable writes its own initializer here, ahead of the base constructor call
            // below.
            foreach (ISALDOM item in mChildren)
            {
                if (item is Variable)
                {
                    (item as Variable).EmitInitialization();
                }
            }
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, hItem);
            // The text after the first space of mTrueInheritedClass is the base type name, for
            // example "class X" becomes "X".
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::.ctor()", hItem);

            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, hItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, hItem);
            EmitEmbeddedGridReclassing();

            // Dialog boxes set IsDialog on the new instance before InitializeComponent is invoked.
            // The setter belongs to the WPF emulation Form for GUI targets and to SalManagedForm
            // for all others.
            if (mFormType == FormTypes.DialogBox)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_1);
                if (CompilationContext.CompileTarget.IsGUIType()) // WPF
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void " + Utils.GetIL(RuntimeAssembly.Wpf) + "Elmerio.TD.Runtime.Wpf.Emulation.Form::set_IsDialog(bool)", mhItem);
                }
                else // Winforms
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalManagedForm::set_IsDialog(bool)", mhItem);
                }
            }
            // InvokeInitializeComponent is called for every target and form type, as the final
            // call in the constructor, after grid reclassing and the dialog flag.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalManagedForm::InvokeInitializeComponent()", hItem);

            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop);

            CompilationContext.EmitEngine.EndMethod(ref hItem);
            CompilationContext.EmitEngine.Add(@"  } // end of method " + mName + "::.ctor");
            CompilationContext.EmitEngine.Add(@"");
        }
        /// <summary>
        /// In Windows Forms only, each embedded child grid is removed from the content panel,
        /// replaced by a new instance of its own class, and added back. The field then holds the
        /// derived grid type.
        /// </summary>
        private void EmitEmbeddedGridReclassing()
        {
            // Other compile targets emit nothing here.
            if (CompilationContext.CompileTarget == CompileTarget.Windows)
            {
                //only include embedded child grids
                foreach (ISALDOM item in mChildren)
                {
                    if (item is Control)
                    {
                        if ((item as Control).IsEmbedded && (item as Control).Type == Datatype.ChildGrid)
                        {
                            // The existing grid is removed from the content panel before its field
                            // is overwritten; otherwise the old instance would stay in the panel
                            // with no field pointing to it.
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);//this
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance class " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ContentPanel " +
                                                Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalManagedForm::get_ContentPanelControl()", mhItem);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);//this
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, item.TrueInheritedClass + " " + item.FullName, mhItem);//field access
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + Utils.GetIL(RuntimeAssembly.Windows) +
                                                                                        "Elmerio.TD.Runtime.Windows.ContentPanel::RemoveControl(class [System.Windows.Forms]System.Windows.Forms.Control)", mhItem);

                            // Creates the grid from the control's first class (Class(0)) and
                            // stores it in the same field.
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);//this
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void " + (item as Control).Class(0).FullName + "::.ctor()", mhItem);//new inst of child grid
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, item.TrueInheritedClass + " " + item.FullName, mhItem);//field set


                            // The new instance, read back from the field, is added to the content
                            // panel.
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);//this
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance class " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ContentPanel " +
                                                Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalManagedForm::get_ContentPanelControl()", mhItem);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);//this
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, item.TrueInheritedClass + " " + item.FullName, mhItem);//field access
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + Utils.GetIL(RuntimeAssembly.Windows) +
                                                                                        "Elmerio.TD.Runtime.Windows.ContentPanel::AddControl(class [System.Windows.Forms]System.Windows.Forms.Control)", mhItem);
                        }
                    }
                    else if (item is Toolbar)
                    {
                        (item as Toolbar).EmitEmbeddedGridReclassing();
                    }
                }
            }

        }
        /// <summary>
        /// Emits IComponentConnector.Connect. Each non-null entry in mWpfControlList gets one
        /// block, guarded by connectionId == its index, and wrapped in try/catch. A failure shows a
        /// message box and does not propagate. Labels count down from -100, two per block: one for
        /// the end of the block and one for the next test.
        /// </summary>
        protected virtual void EmitConnect()
        {
            int hItem = 0;
            // Starts the label ids. Each non-null block consumes two consecutive ids going down,
            // one for its end and one for the next test.
            int labelIdx = -100;
            try
            {
                CompilationContext.EmitEngine.Add(@"  .method private hidebysig newslot virtual final ");
                CompilationContext.EmitEngine.Add(@"          instance void System.Windows.Markup.IComponentConnector.Connect(int32 connectionId, object target) cil managed");
                CompilationContext.EmitEngine.Add(@"  {");
                CompilationContext.EmitEngine.Add(@"  .override [WindowsBase]System.Windows.Markup.IComponentConnector::Connect");
                CompilationContext.EmitEngine.Add(@"  .maxstack 4");

                CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);
                int tmpJumpLabel = 0;
                CompilationContext.EmitEngine.AddLocalVar(Datatype.Integer, ref tmpJumpLabel);
                // With EmitXaml off, Connect gets an empty body and never sets _contentLoaded.
                if (CompilationContext.CompileSettings.EmitXaml)
                {
                    for (int i = 0; i < mWpfControlList.Count; i++)
                    {
                        ISALDOM controlItem = mWpfControlList[i];
                        if (controlItem != null)
                        {
                            // The label on this first instruction is the target of the previous
                            // block's failed test. For example, block 0 puts -100 here, uses -101
                            // as its end, and branches to -102 on a mismatch. The next block then
                            // puts -102 on its own ldarg.1.
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1, labelIdx);
                            int endLabel = labelIdx - 1;
                            labelIdx -= 2;

                            // Compares connectionId with the list index i and negates the result,
                            // so the branch is taken when they differ. Null entries are skipped
                            // but still use up an index, so the ids stay aligned with positions in
                            // mWpfControlList.
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, i.ToString(), 0);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq);

                            // When the id does not match, jumps to the next block's label. That
                            // label is attached to the first instruction of the next block, or to
                            // the final _contentLoaded store after the last block.
                            CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Brtrue, labelIdx, 0);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop);

                            bool isForm = false;
                            // The form itself gets no field assignment. Its own event wiring is
                            // emitted here only when its base class comes from the runtime.
                            if (controlItem == this)
                            {
                                isForm = true;
                            }
                            // Each block runs inside its own try/catch tied to the item's handle,
                            // so an exception while connecting one item is reported in a message
                            // box instead of leaving Connect.
                            CompilationContext.EmitEngine.BeginTry(controlItem.hItem);
                            if (isForm)
                            {
                                // A form whose base class is user-defined gets no event wiring in
                                // its own block.
                                if (BaseClassIsFromRuntime)
                                {
                                    EmitFormEventSetup();
                                    EmitFormUserEventSetup();
                                }
                            }
                            else
                            {
                                if (!(controlItem is TabPage))
                                {
                                    string trueInheritedClass;
                                    // An embedded text box takes the class of the innermost source
                                    // it is embedded from, so the cast and the field type agree.
                                    if (controlItem is Control && (controlItem as Control).Type.IsDescendantOf(Datatype.TextBox) && (controlItem as Control).IsEmbedded)
                                    {
                                        ISALDOM embeddedSrc = (controlItem as Control).EmbeddedSource;
                                        while ((embeddedSrc as Control).IsEmbedded)
                                        {
                                            embeddedSrc = (embeddedSrc as Control).EmbeddedSource;
                                        }
                                        trueInheritedClass = embeddedSrc.TrueInheritedClass;
                                    }
                                    else
                                    {
                                        trueInheritedClass = controlItem.TrueInheritedClass;
                                    }
                                    // Assumes TrueInheritedClass starts with "class ". A
                                    // value-type or differently prefixed string would cut the
                                    // wrong characters.
                                    string castClass = trueInheritedClass.Substring("class ".Length);
                                    // Pushes this and the target object, casts target to the
                                    // field's class, and stores it in the control's field.
                                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0);
                                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_2);
                                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Castclass, castClass, controlItem.hItem);
                                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, trueInheritedClass + " " + controlItem.FullName, 0);
                                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop);
                                    if (controlItem is Control)
                                    {
                                        if (NeedXAMLEventSetup(controlItem))
                                        {
                                            (controlItem as Control).EmitXAMLEventSetup();
                                        }
                                        // ActiveX controls get their own event wiring after the
                                        // field store, whether or not XAML event setup was needed.
                                        if (controlItem.Type == Datatype.ActiveX)
                                        {
                                            (controlItem as Control).EmitActiveXEventSetup();
                                        }
                                    }
                                    else if (controlItem is Menu && !(controlItem as Menu).IsNamedMenu)
                                    {
                                        (controlItem as Menu).EmitEventSetup(false);
                                    }
                                }
                                else
                                {
                                    // Tab pages have no field to assign, so their block holds only
                                    // a nop inside the try.
                                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop);
                                }
                            }
                            // The catch handler shows a message box naming the form and the
                            // control, with a style argument of 0, then pops the box result.
                            CompilationContext.EmitEngine.BeginCatch(controlItem.hItem);
                            string exceptionMessage = "\"Error occured connecting XAML in " + Name + ", while connecting " + controlItem.Name + ". This probably occured because custom XAML is incorrect or out of sync with application\"";
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, exceptionMessage, controlItem.hItem);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, @"""XAML Connect Exception """, controlItem.hItem);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I8, "0", controlItem.hItem);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, Datatype.LongNative.ToILString("") + " [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalMessageBox::Show(string, string, int64)", controlItem.hItem);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Pop, controlItem.hItem);
                            // Closes the try/catch so that it leaves to endLabel, which is placed
                            // on the nop right after it.
                            CompilationContext.EmitEngine.EndTryCatch(endLabel);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, endLabel);
                            // Label -1 is taken to be the method's exit, so a matched id leaves
                            // Connect after its block. _contentLoaded and OnContentInitialized
                            // then run only when no block matched.
                            CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Br, -1, 0);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop);
                        }
                    }
                    // This label receives the last block's failed test. When the list has no
                    // non-null entries, no test branches here and the code runs directly; with one
                    // non-null entry the label is -102.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, labelIdx);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_1);
                    // Marks the content as loaded, then calls OnContentInitialized on the
                    // SalManagedForm base.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, "bool " + mFullName + "::_contentLoaded", 0);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0); // this
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalManagedForm::OnContentInitialized()", 0);
                }
                CompilationContext.EmitEngine.EndMethod(ref hItem);
                CompilationContext.EmitEngine.Add(@"  } // end of method " + mName + "::Connect");
                CompilationContext.EmitEngine.Add(@"");
            }
            catch
            {
                // Any exception while building Connect becomes a compile warning naming
                // <form>::Connect, and compilation goes on.
                CompilationContext.ErrorEngine.Add(ErrorPhase.Compile, ErrorCode.E_E_GeneratingIL, ErrorSeverity.Warning, mhItem, mName + "::" + "Connect");
            }
        }
        /// <summary>
        /// Decides whether Connect should wire this control's XAML events. It returns false when
        /// the inherited class definition, or a non-external class on the control, already handles
        /// them. An embedded item the base class does not define is an internal error.
        /// </summary>
        private bool NeedXAMLEventSetup(ISALDOM controlItem)
        {
            if ((controlItem as Control).IsEmbedded)
            {
                ISALDOM embeddedItem = null;
                // If the form has no classes, or its first class is not a GUIClass, an embedded
                // control falls through and gets event setup.
                if (mClasses.Count > 0 && mClasses[0] is GUIClass)
                {
                    if ((mClasses[0] as GUIClass).DefinesEmbeddedItem(controlItem, ref embeddedItem))
                    {
                        // When the base class defines the embedded item, setup is skipped only if
                        // that base item has classes of its own; otherwise Connect wires the
                        // events.
                        if ((embeddedItem as Control).Classes.Count > 0)
                        {
                            return false;
                        }
                    }
                    else
                    {
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Compile, ErrorCode.E_E_GeneratingXaml, ErrorSeverity.Internal, controlItem.hItem, controlItem.Name);
                        return false;
                    }
                }
            }
            else
            {
                // A non-embedded control is skipped only when its first class is not external. A
                // control with no classes, or with an external first class, gets setup.
                if ((controlItem as Control).Classes.Count > 0 && !((controlItem as Control).Classes[0] is ExternalClass))
                {
                    return false;
                }
            }
            return true;
        }
        /// <summary>
        /// Writes one method per child grid, named Get&lt;grid&gt;DataSource, that returns the
        /// DefaultView of the form's &lt;grid&gt;_dt DataTable field, so that field must exist
        /// under exactly that name.
        /// </summary>
        protected virtual void EmitGetDataSourceMethods()
        {
            IList<Control> grids = GetChildGrids();

            foreach (Control grid in grids)
            {
                CompilationContext.EmitEngine.Add(@"  .method public hidebysig instance class [System.Data]System.Data.DataView ");
                CompilationContext.EmitEngine.Add(@"          " + Utils.GetILSafeValue("Get" + grid.Name + "DataSource") + "() cil managed");
                CompilationContext.EmitEngine.Add(@"  {");
                CompilationContext.EmitEngine.Add(@"    // Code size       17 (0x11)");
                CompilationContext.EmitEngine.Add(@"    .maxstack  1");
                CompilationContext.EmitEngine.Add(@"  .locals init ([0] class [System.Data]System.Data.DataView CS$1$0000)");
                CompilationContext.EmitEngine.Add(@"    IL_0000:  nop");
                CompilationContext.EmitEngine.Add(@"    IL_0001:  ldarg.0");
                CompilationContext.EmitEngine.Add(@"    IL_0002:  ldfld      class [System.Data]System.Data.DataTable " + mFullName + "::" + Utils.GetILSafeValue(grid.Name + "_dt"));
                CompilationContext.EmitEngine.Add(@"    IL_0007:  callvirt   instance class [System.Data]System.Data.DataView [System.Data]System.Data.DataTable::get_DefaultView()");
                CompilationContext.EmitEngine.Add(@"    IL_000c:  stloc.0");
                // The branch goes to the very next instruction; the result passes through local 0
                // before ret.
                CompilationContext.EmitEngine.Add(@"    IL_000d:  br.s       IL_000f");
                CompilationContext.EmitEngine.Add(@"    IL_000f:  ldloc.0");
                CompilationContext.EmitEngine.Add(@"    IL_0010:  ret");
                CompilationContext.EmitEngine.Add(@"  } // end of method " + mName + "::" + "Get" + grid.Name + "DataSource");
                CompilationContext.EmitEngine.Add(@"");
            }
        }
        /// <summary>
        /// Emits WPF InitializeComponent. It creates grid data objects each time, but loads the
        /// XAML resource only while _contentLoaded is false.
        /// </summary>
        protected virtual void EmitWpfInitializeComponent()
        {
            int hItem = 0;
            CompilationContext.EmitEngine.Add(@"  .method public hidebysig newslot virtual final ");
            CompilationContext.EmitEngine.Add(@"          instance void InitializeComponent() cil managed");
            CompilationContext.EmitEngine.Add(@"  {");
            CompilationContext.EmitEngine.Add(@"  .locals init ([0] class [System]System.Uri resourceLocater,");
            CompilationContext.EmitEngine.Add(@"            [1] bool CS$4$0000)");

            CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);
            IList<Control> grids = GetChildGrids();
            foreach (Control grid in grids)
            {
                grid.EmitDataObjectsInstantiation();
                grid.EmitDataSource();
            }
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "bool " + mFullName + "::_contentLoaded", 0);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc_1);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_1);
            CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Brtrue_S, -25, 0);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop);
            CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Br_S, -1, 0);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, -25);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_1);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, "bool " + mFullName + "::_contentLoaded", 0);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, @"""" + Uri.EscapeUriString("/" + Application.GetApplication().Name + ";component/" + mName + ".xaml").ToLower() + @"""", 0);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_2);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [System]System.Uri::.ctor(string, valuetype [System]System.UriKind)", 0);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc_0);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_0);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "void [PresentationFramework]System.Windows.Application::LoadComponent(object, class [System]System.Uri)", 0);
            CompilationContext.EmitEngine.EndMethod(ref hItem);
            CompilationContext.EmitEngine.Add(@"  } // end of method " + mName + "::InitializeComponent");
            CompilationContext.EmitEngine.Add(@"");
        }
        #endregion
        /// <summary>
        /// Emits named menu definitions among the direct children, and recurses only into child
        /// forms whose HasNamedMenuDefinitions flag is set.
        /// </summary>
        internal void EmitFormNamedMenus()
        {
            foreach (ISALDOM item in mChildren)
            {
                if (item is Menu
                    && (item as Menu).IsNamedMenu)
                {
                    item.Emit();
                }
                else
                {
                    if (item is FormBase && (item as FormBase).HasNamedMenuDefinitions)
                    {
                        (item as FormBase).EmitFormNamedMenus();
                    }
                }
            }
        }
        /// <summary>
        /// The handler re-evaluates EnabledWhen and CheckedWhen for each unnamed menu, or resets
        /// each named menu instance, then appends the true-inheritance class's own part.
        /// </summary>
        protected void EmitRedrawMenuBarEvent()
        {
            int hItem = 0;
            CompilationContext.EmitEngine.Add(@"  .method family hidebysig virtual ");
            CompilationContext.EmitEngine.Add(@"        instance void  " + mName + "__RedrawMenuBar() cil managed");
            CompilationContext.EmitEngine.Add(@"  {");
            CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);

            foreach (ISALDOM item in mChildren)
            {
                if (item is Menu
                    && !(item as Menu).IsNamedMenu)
                {
                    Menu menu = (item as Menu);
                    if (!menu.IsNamedMenuInstance)
                    {
                        if (menu.EnabledWhen != null)
                        {
                            // Passes the menu's condition expression and the setter to call:
                            // set_Enabled here and set_Checked below.
                            menu.EmitPopupEventCodeBody(menu, menu.EnabledWhen.CodeLineExpression, "set_Enabled", false);
                        }
                        if (menu.CheckedWhen != null)
                        {
                            menu.EmitPopupEventCodeBody(menu, menu.CheckedWhen.CodeLineExpression, "set_Checked", false);
                        }
                    }
                    else
                    {
                        // Named menu instances call ResetEnabled through their field. Substring(5)
                        // drops the first five characters of TrueInheritedClass; with a "class "
                        // prefix, this leaves the type name with a leading space.
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, menu.TrueInheritedClass + " " + menu.FullName, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void " + menu.TrueInheritedClass.Substring(5) + "::ResetEnabled()", mhItem);
                    }
                }
            }
            // Base-class parts go into the same method body, after this form's own menu updates.
            if (mClassWithTrueInheritance != -1 && mClasses[mClassWithTrueInheritance] != null)
            {
                (mClasses[mClassWithTrueInheritance] as GUIClass).EmitRedrawMenuBarEvent();
            }
            CompilationContext.EmitEngine.EndMethod(ref hItem);
            CompilationContext.EmitEngine.Add(@"  }");
        }

        /// <summary>
        /// Assigns z-order in three passes. Frames, group boxes and lines come first in child
        /// order. Labels come next in reverse child order. Every control still at zero comes last,
        /// also in reverse. For example, children [Frame, Label A, Edit, Label B] get Frame=1,
        /// Label B=2, Label A=3, Edit=4.
        /// </summary>
        private void SetZOrder()
        {
            // order is shared by all three passes, so the numbers run upward from 1 without
            // repeats; only Control children receive one.
            int order = 1;
            for (int i = 0; i < mChildren.Count; i++)
            {
                Control con = mChildren[i] as Control;
                if (con != null)
                {
                    if (con.Type == Datatype.Frame || con.Type == Datatype.GroupBox || con.Type == Datatype.Line)
                        con.ZOrder = order++;
                }
            }
            for (int i = mChildren.Count - 1; i >= 0; i--)
            {
                Control con = mChildren[i] as Control;
                if (con != null && con.Type == Datatype.Label)
                {
                    con.ZOrder = order++;
                }
            }
            for (int i = mChildren.Count - 1; i >= 0; i--)
            {
                Control con = mChildren[i] as Control;
                // A control already placed in the first two passes is nonzero here and is skipped.
                // This only holds if ZOrder starts at zero on every control.
                if (con != null && con.ZOrder == 0)
                    con.ZOrder = order++;
            }

        }
        /// <summary>
        /// Walks the true-inheritance chain and returns true at the first GUIClass that has a menu.
        /// It returns false when the chain ends or reaches a class that is not a GUIClass. For
        /// example, if the form's base B has no menu but B's base C does, the result is true.
        /// </summary>
        protected bool InheritsMenu()
        {
            if (mClassWithTrueInheritance != -1 && mClasses[mClassWithTrueInheritance] is GUIClass)
            {
                if ((mClasses[mClassWithTrueInheritance] as GUIClass).HasMenu)
                {
                    return true;
                }
                else
                {
                    return ((mClasses[mClassWithTrueInheritance] as GUIClass).InheritsMenu() ? true : false);
                }
            }
            return false;
        }
        protected override void SetFullName()
        {
            // Builds '<namespace>'.<safe name> with the namespace in single quotes;
            // EmitXamlElementHeader strips the quotes for x:Class.
            mFullName = "'" + Application.Namespace + "'." + Utils.GetILSafeValue(mName);
        }
        /// <summary>
        /// Collects named menu definitions among the direct children and recurses into every child
        /// form. EmitFormNamedMenus, by contrast, checks HasNamedMenuDefinitions first.
        /// </summary>
        internal void ListNamedMenus(SALDOMList namedMenus)
        {
            foreach (ISALDOM item in mChildren)
            {
                if (item is Menu
                    && (item as Menu).IsNamedMenu)
                {
                    namedMenus.Add(item);
                }
                else
                {
                    if (item is FormBase)
                    {
                        (item as FormBase).ListNamedMenus(namedMenus);
                    }
                }
            }
        }
        /// <summary>
        /// Searches recursively. Tab pages also match "&lt;parent&gt;_&lt;name&gt;", and
        /// navigation-pane separators match "&lt;grandparent&gt;_&lt;parent&gt;_&lt;name&gt;". Only
        /// menus, toolbars, tree nodes and tab, tree, navigator or nav-pane containers are
        /// searched.
        /// </summary>
        protected virtual bool FindChild(string childName, ref ISALDOM foundItem, SALDOMList items)
        {
            foreach (ISALDOM child in items)
            {
                // For example, a page p1 inside a Tabs control tabs1 matches both "p1" and
                // "tabs1_p1".
                if (child.Name == childName || (child is TabPage && childName == child.Parent.Name + "_" + child.Name))
                {
                    foundItem = child;
                    return true;
                }
                else if ((child is NavPaneSeparator) && (childName == child.Parent.Parent.Name + "_" + child.Parent.Name + "_" + child.Name))
                {
                    foundItem = child;
                    return true;
                }
                else if ((child is Menu) && (child.Children.Count > 0) && FindChild(childName, ref foundItem, child.Children))
                {
                    return true;
                }
                else if (child is Toolbar && child.Children.Count > 0 && FindChild(childName, ref foundItem, child.Children))
                {
                    return true;
                }
                else if (child is TreeNode && child.Children.Count > 0 && FindChild(childName, ref foundItem, child.Children))
                {
                    return true;
                }
                else if ((child is Control || child is NavPane) && (child.Type == Datatype.Tabs || child.Type == Datatype.TreeControl || child.Type == Datatype.Navigator || child.Type == Datatype.NavPane)
                    && child.Children.Count > 0 && FindChild(childName, ref foundItem, child.Children)
                    )
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Returns nameBase followed by the first number from 1 that no child uses. For example,
        /// with "btn1" taken, "btn" gives "btn2".
        /// </summary>
        internal string CreateUniqueName(string nameBase)
        {
            bool foundMatch = false;
            int i = 0;
            string testName = "";
            ISALDOM foundItem = null;
            while (!foundMatch)
            {
                i++;
                testName = nameBase + i.ToString();
                // foundMatch is true when the candidate is free, because FindChild returned false.
                // The search covers nested menus, toolbars and containers, not only direct
                // children.
                foundMatch = !FindChild(testName, ref foundItem, mChildren);
            }
            return testName;
        }
        /// <summary>
        /// A top-level grid is wrapped in a synthetic Control that shares its children, so it is
        /// treated as a grid. Only child grids on toolbars are added besides it. Other forms
        /// collect direct child grids and those on toolbars.
        /// </summary>
        protected IList<Control> GetChildGrids()
        {
            List<Control> result = new List<Control>();
            if (this is TopLevelGrid)
            {
                // Each call builds a new wrapper around the same children, so two calls return
                // different wrapper objects.
                Control toplevelgrid = new Control(this);
                toplevelgrid.Name = this.mName;
                toplevelgrid.FullName = this.mFullName + "::" + this.mName;
                toplevelgrid.DataSourceName = this.mFullName + "::'" + this.mName;
                toplevelgrid.Children.AddRange(this.mChildren);
                result.Add(toplevelgrid);

                foreach (ISALDOM child in this.mChildren)
                {
                    // Child grids of a top-level grid are not added one by one; only grids inside
                    // its toolbars are added.
                    if (child is Toolbar)
                    {
                        foreach (ISALDOM tbarChild in child.Children)
                        {
                            if (tbarChild is Control)
                            {
                                Control con = tbarChild as Control;
                                if (con.Type == Datatype.ChildGrid)
                                {
                                    result.Add(con);
                                }
                            }
                        }
                    }
                }
            }
            else
            {
                // Only direct children and toolbar contents are searched, not grids nested inside
                // other containers.
                foreach (ISALDOM child in this.mChildren)
                {
                    if (child is Control)
                    {
                        Control con = child as Control;
                        if (con.Type == Datatype.ChildGrid)
                        {
                            result.Add(con);
                        }
                    }
                    else if (child is Toolbar)
                    {
                        foreach (ISALDOM tbarChild in child.Children)
                        {
                            if (tbarChild is Control)
                            {
                                Control con = tbarChild as Control;
                                if (con.Type == Datatype.ChildGrid)
                                {
                                    result.Add(con);
                                }
                            }
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Builds comma-prefixed signatures, for example ",int32&amp; x" and ",int32&amp; arg1".
        /// paramSigs2 is not reset here and is appended to, so callers must pass it in empty.
        /// Returns true when any parameter exists.
        /// </summary>
        protected bool GetParameterList(ref string paramSigs1, ref string paramSigs2, ref string paramTypes, ref int numParams)
        {
            paramSigs1 = "";
            paramTypes = "";
            numParams = 0;

            foreach (ISALDOM item in mChildren)
            {
                if (item is Variable && (item as Variable).IsParameter)
                {
                    // numParams is incremented before it is used in the positional name, so names
                    // start at arg1.
                    numParams++;

                    // For example, a by-ref parameter of class string T followed by one of class
                    // string U gives paramTypes ",T&,U" and paramSigs2 ",T& arg1,U arg2".
                    paramTypes = paramTypes + "," + item.TrueInheritedClass;

                    paramSigs1 = paramSigs1 + "," + item.TrueInheritedClass;
                    paramSigs2 = paramSigs2 + "," + item.TrueInheritedClass;
                    if ((item as Variable).IsByRef)
                    {
                        paramSigs1 = paramSigs1 + "&";
                        paramSigs2 = paramSigs2 + "&";
                        paramTypes = paramTypes + "&";
                    }

                    paramSigs1 = paramSigs1 + " " + Utils.GetILSafeValue(item.Name);
                    paramSigs2 = paramSigs2 + " arg" + numParams.ToString();
                }
            }
            // Whether any parameter was found is judged by paramSigs1, which is non-empty exactly
            // when numParams is above zero.
            return (paramSigs1 != "");
        }
        /// <summary>
        /// Checks direct children only; nested forms are not searched.
        /// </summary>
        internal virtual bool HasNamedMenu(string menuName)
        {
            foreach (ISALDOM item in mChildren)
            {
                if (item is Menu && (item as Menu).IsNamedMenu && item.Name == menuName)
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Sets the menu, tab, splitter and redraw flags, and numbers radio groups. Consecutive
        /// radio controls share a group index, and the first of each run is marked FirstInGroup.
        /// </summary>
        private void ScanForMenusTabsSplitters(ref int groupIdx)
        {
            ISALDOM last = null;
            //Scan for Splitter
            foreach (ISALDOM item in mChildren)
            {
                // Three kinds of menu are told apart. Named definitions set the named-menu flags.
                // Named instances, and menus with EnabledWhen or CheckedWhen, request the redraw
                // event. Every menu except a named definition sets mHasMenu.
                if (item is Menu)
                {
                    if ((item as Menu).IsNamedMenu)
                    {
                        this.mHasNamedMenuDefinitions = true;
                        // The MDI parent is flagged as well, so EmitFormNamedMenus on the MDI
                        // recurses into this form.
                        if (this.mParent is MDI)
                        {
                            (this.mParent as MDI).HasNamedMenuDefinitions = true;
                        }
                    }
                    else if ((item as Menu).IsNamedMenuInstance)
                    {
                        mNeedsRedrawMenuEvent = true;
                        this.mHasXamlEvents = true;
                        this.mHasMenu = true;
                    }
                    else
                    {
                        if ((item as Menu).CheckedWhen != null || (item as Menu).EnabledWhen != null)
                        {
                            mNeedsRedrawMenuEvent = true;
                            this.mHasXamlEvents = true;
                        }
                        this.mHasMenu = true;
                    }
                }
                else if (item is Control)
                {
                    if (item.Type == Datatype.Tabs)
                    {
                        // Only a TileToParent value of exactly "Yes" counts, because the
                        // comparison is case-sensitive.
                        if ((item as Control).Properties.IsDefined(PropertyType.TileToParent) &&
                            (item as Control).Properties[PropertyType.TileToParent].Value == "Yes")
                        {
                            this.mHasTab = true;
                        }
                    }
                    else if (item.Type == Datatype.SplitterBar)
                    {
                        this.mHasSplitter = true;
                    }
                    else if (item.Type == Datatype.Radio)
                    {
                        // Only a radio button that follows a non-radio control, or opens the list,
                        // starts a new group. Menus and other non-control children do not reset
                        // last, so radio buttons separated only by them stay in one group.
                        if (last == null || last.Type != Datatype.Radio)
                        {
                            // For example, children Radio, Radio, Edit, Radio, starting from
                            // groupIdx 0, get groups 1, 1 and 2. The first and fourth are marked
                            // FirstInGroup, and groupIdx ends at 2 for the caller.
                            groupIdx++;
                            (item as Control).FirstInGroup = true;
                        }
                        (item as Control).GroupIdx = groupIdx;

                    }
                    // Only controls update last, so the grouping looks at adjacent controls, not
                    // adjacent children.
                    last = item;
                }
            }
            // A form also needs the redraw event when its true-inheritance class needs one. That
            // class emits its own part from EmitRedrawMenuBarEvent.
            if (mClassWithTrueInheritance != -1 && mClasses[mClassWithTrueInheritance] != null && (mClasses[mClassWithTrueInheritance] as GUIClass).NeedsRedrawMenuEvent)
            {
                mNeedsRedrawMenuEvent = true;
            }
        }
        /// <summary>
        /// Warns when the form's name resolves to more than one symbol. A match that is a child
        /// grid is not counted, so a form may share its name with a child grid.
        /// </summary>
        private void CheckForUniqueFormName()
        {
            ISymbol symbol = null;
            // Looks up the symbol for the form's name, then every symbol that shares it.
            CompilationContext.SymbolTable.FindItem(mName, out symbol);
            IList<ISymbol> symbols = CompilationContext.SymbolTable.FindAllItems(symbol);

            if (symbols.Count != 1)//If only 1 - we know symbol trying to find it is the only match
            {
                IList<ISymbol> matchingCompKeywordsSymbols = new List<ISymbol>();
                foreach (ISymbol item in symbols)
                {
                    // Only system, library and form symbols count; other symbol kinds with the
                    // same name are ignored.
                    if ((item.SymbolType == SymbolType.System
                            || item.SymbolType == SymbolType.Library
                                || item.SymbolType == SymbolType.Form))
                    {
                        //A system function can match form name.
                        //This is allowed for ChildGrid that forms don't inherit from
                        if (item.DataType != Datatype.ChildGrid)
                        {
                            matchingCompKeywordsSymbols.Add(item);
                        }
                    }
                }

                // For example, the form plus a system function of the same name gives 2 and a
                // warning. The form plus a child-grid form gives 1 and no warning. A count of 0
                // also warns.
                if (matchingCompKeywordsSymbols.Count != 1)
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.E_E_DuplicateFormName, ErrorSeverity.Warning, mhItem, mName);
                }
            }
        }
        //*******IPARSER methods*****
        public override void Analyze(AnalyzeScope scope)
        {
            int groupIdx = 0;
            // The structure scope runs the form's own checks and scans; the usage scope only
            // decides whether the form counts as used.
            if (scope == AnalyzeScope.Structure)
            {
                // For WPF and custom-XAML Windows targets, the form gets an incompatible-app-type
                // warning, but analysis goes on.
                if (CompilationContext.CompileTarget == CompileTarget.WPF || CompilationContext.CompileTarget == CompileTarget.WinCustomXaml)
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.E_E_IncompatibleAppType, ErrorSeverity.Warning, mhItem, mName);
                }
                // Containership and the name check come first, then the form's properties are
                // converted before the child scan.
                ScanForContainership();

                CheckForUniqueFormName();

                mProperties.Convert(this);

                // After the scan, groupIdx holds the highest radio group number used on the form,
                // and the loop below hands it to each toolbar.
                ScanForMenusTabsSplitters(ref groupIdx);

                // Resets the flag set during the scan above. From here it is recomputed from
                // message functions only, so a menu alone no longer sets it.
                mHasXamlEvents = false;
                SetZOrder();
                foreach (ISALDOM item in mChildren)
                {
                    // Controls and columns inherit the form's UseFontRatio setting.
                    if (item is Control)
                    {
                        (item as Control).Properties.UseFontRatio = this.mProperties.UseFontRatio;
                    }
                    else if (item is Column)
                    {
                        (item as Column).Properties.UseFontRatio = this.mProperties.UseFontRatio;
                    }
                    else if (item is Toolbar)
                    {
                        (item as Toolbar).HighestRadioGroup = groupIdx;
                        // When the form's AccessoriesEnabled is "No" in any letter case, each
                        // toolbar's ToolbarVisible is replaced with "No".
                        ISALProperty prop = this.mProperties[PropertyType.AccessoriesEnabled];
                        if (prop != null && prop.Value.Equals("No", StringComparison.OrdinalIgnoreCase))
                        {
                            (item as Toolbar).Properties.Remove((item as Toolbar).Properties[PropertyType.ToolbarVisible]);
                            (item as Toolbar).Properties.Add(PropertyType.ToolbarVisible, "No");
                        }
                    }
                    else if (item is Function)
                    {
                        if ((item as Function).IsMessage)
                        {
                            mHasXamlEvents = true;
                        }
                    }
                }

                // With an inherited status-bar setting, the first class must be a GUIBase.
                // Otherwise only "No" turns the status bar off. When the status bar is off,
                // StatusBarVisible is forced to "No" and reconverted.
                ISALProperty statusProp = this.mProperties[PropertyType.AccessoriesEnabled];
                // When AccessoriesEnabled is not defined, nothing in this block runs and
                // mParentDefinesStatusbar stays false.
                if (statusProp != null)
                {
                    if ((statusProp as SALBooleanProperty).Instruction == SALPropertyInstruction.UseInheritedValue)
                    {
                        mParentDefinesStatusbar = (Classes[0] as GUIBase).DefinesStatusBar();
                    }
                    else
                    {
                        if (statusProp.Value.Equals("No", StringComparison.OrdinalIgnoreCase))
                        {
                            mParentDefinesStatusbar = false;
                        }
                        else
                        {
                            mParentDefinesStatusbar = true;
                        }
                    }
                    if (!mParentDefinesStatusbar)
                    {
                        // Convert runs again after the change, so the property is processed with
                        // its new "No" value.
                        this.mProperties[PropertyType.StatusBarVisible].Value = "No";
                        this.mProperties[PropertyType.StatusBarVisible].Convert(this);
                    }
                }
            }
            else if (scope == AnalyzeScope.Usage)
            {
                // An unused form is still marked used when AutoCreate is "Yes". An unused form
                // skips base analysis in the usage scope.
                if (!mIsUsed && mProperties.IsDefined(PropertyType.AutoCreate) && mProperties[PropertyType.AutoCreate].Value == "Yes")
                {
                    this.MarkUsed();
                }
                if (!mIsUsed)
                {
                    return;
                }
            }
            // Structure and other scopes always reach the base analysis; the usage scope reaches
            // it only for forms that are used.
            base.Analyze(scope);
        }
        //*******ISymbol methods*****
        public override void SaveSymbols(XmlNode parentNode)
        {
            // Writes a form element with name, symbol and namespace attributes, then type,
            // functions and parameters children.
            XmlElement formNode = parentNode.OwnerDocument.CreateElement("form");
            formNode.SetAttribute("name", mName);
            formNode.SetAttribute("symbol", mName);
            formNode.SetAttribute("namespace", Application.Namespace);
            parentNode.AppendChild(formNode);

            // The type element records the name of the form's datatype enum value.
            XmlElement parentType = parentNode.OwnerDocument.CreateElement("type");
            parentType.SetAttribute("enum", this.mType.ToString());
            formNode.AppendChild(parentType);

            XmlElement functionsNode;
            functionsNode = parentNode.OwnerDocument.CreateElement("functions");
            formNode.AppendChild(functionsNode);
            foreach (ISALDOM item in mChildren)
            {
                if (item is Function)
                {
                    // Only non-message functions are saved as callable functions.
                    if (!(item as Function).IsMessage)
                        item.SaveSymbols(functionsNode);
                }
            }
            XmlElement parametersNode;
            parametersNode = parentNode.OwnerDocument.CreateElement("parameters");
            formNode.AppendChild(parametersNode);
            foreach (ISALDOM item in mChildren)
            {
                if (item is Variable)
                {
                    if ((item as Variable).IsParameter)
                        item.SaveSymbols(parametersNode);
                }
            }
            // Public nested forms are saved under parentNode, as siblings of this form's element,
            // not inside it.
            foreach (ISALDOM item in mChildren)
            {
                if (item is FormBase)
                {
                    if (item.ExportAccessLevel == AccessLevel.PublicAccess)
                        item.SaveSymbols(parentNode);
                }
            }
        }

        /// <summary>
        /// Searches only the first class, always passing includeCurrent as true. A form with no
        /// classes adds nothing to foundItems.
        /// </summary>
        public void FindAllInheritedItems(string name, bool includeCurrent, FoundSymbolInfoList foundItems, IList<string> delegateScopeShifts)
        {
            if (mClasses.Count > 0)
            {
                mClasses[0].FindAllInheritedItems(name, true, foundItems, delegateScopeShifts);
            }
        }
        public string GetResolvedValue()
        {
            // A form has no resolved value, so the result is always the empty string.
            return "";
        }
        public bool IsGlobalSymbol
        {
            get { return true; }
        }
        public void LoadArgInfo(ArgInfoList argInfo)
        {
            // Adds one entry per parameter variable, in the child order that Show also uses. The
            // class string is passed only for Object, ObjectNative and ComProxy types and is empty
            // for all others.
            foreach (ISALDOM item in mChildren)
            {
                Variable iAsVar = item as Variable;
                if (iAsVar != null && iAsVar.IsParameter)
                {
                    argInfo.Add(new FcnArgInfo(iAsVar.Type, iAsVar.IsByRef, (iAsVar.Type == Datatype.Object || iAsVar.Type == Datatype.ObjectNative || iAsVar.Type == Datatype.ComProxy) ? item.TrueInheritedClass : "", iAsVar));
                }
            }
        }
        /// <summary>
        /// Counts the form once, but marks its controls, toolbars, columns and unnamed menus on
        /// every call.
        /// </summary>
        public override void MarkUsed()
        {
            // mItemsMarkedUsed is a shared counter, incremented only on the first call for this
            // form.
            if (!mIsUsed)
            {
                mIsUsed = true;
                SALDOMBase.mItemsMarkedUsed++;
            }

            // Named menu definitions and other child kinds are not marked when the form is.
            foreach (SALDOMBase item in mChildren)
            {
                if (item is Control || item is Toolbar || item is Column)
                {
                    item.MarkUsed();
                }
                else if (item is Menu && !(item as Menu).IsNamedMenu)
                {
                    item.MarkUsed();
                }
            }
        }
        public ISymbol ParentSymbol
        {
            // Returns null when the parent is the Application, so top-level forms have no parent
            // symbol.
            get { return (mParent is Application) ? null : (ISymbol)mParent; }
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
            get { return SymbolType.Form; }
        }
        #region WPF Methods/Properties
        public Control LastProcessedControl
        {
            get;
            set;
        }
        /// <summary>
        /// Sets CurrentForm and rebuilds mWpfControlList, which Connect later reads. An MDI writes
        /// its subforms' XAML after its own. Only internal emit errors propagate.
        /// </summary>
        public void GenerateXaml()
        {
            try
            {
                // The writer and the namespace map are set up before any element is written,
                // because the header writes one prefix attribute per map entry.
                XamlEngine.Instance.InitializeWriter();
                LoadNamespaces();
                XamlEngine.Instance.NSParser.PostBuildMap();

                CurrentForm = this;

                // A new list is made per call, so the ids used by Connect reflect only the latest
                // XAML written.
                mWpfControlList = new List<ISALDOM>();
                EmitXaml(mWpfControlList);

                // The file is saved under the form name before the writer is finalized.
                XamlEngine.Instance.SaveXamlFile(mName);

                XamlEngine.Instance.FinalizeWriter();
                if (this is MDI)
                {
                    GenerateXamlForSubforms();
                }
            }
            catch (EmitException ee)
            {
                // A non-internal EmitException ends generation for this form without adding an
                // error here; internal ones are rethrown.
                if (ee.FailureSeverity == ErrorSeverity.Internal)
                {
                    throw ee;
                }
            }
            catch (Exception)
            {
                // Any other exception is recorded as an internal XAML error with item handle 0.
                CompilationContext.ErrorEngine.Add(ErrorPhase.Compile, ErrorCode.E_E_GeneratingXaml, ErrorSeverity.Internal, 0, mName);
            }
        }
        internal override void EmitXaml(List<ISALDOM> wpfControlList)
        {
            try
            {
                // The form adds itself before its children, so in a fresh list it takes id 0. For
                // example, a form with message handlers and no base classes yields [form, null,
                // ...], so the first entry its children add gets id 2.
                EmitXamlElementHeader();
                EmitXamlProperties();
                EmitXamlEvents();
                wpfControlList.Add(this);
                // Connect numbers XAML connection ids by position in this list. A null entry
                // reserves an id that has no field to assign. The order must match the order of
                // the XAML written here.
                if (mBaseClasses.Count == 0 && (mHasXamlEvents || mNeedsRedrawMenuEvent || this is MDI && (this as MDI).HasAutoCreateForms))
                {
                    wpfControlList.Add(null); //Add null for UserEvent, RedrawMenuBar or Load (MDI)
                }
                else if (BaseClassIsFromRuntime && mHasXamlEvents)
                {
                    wpfControlList.Add(null);
                }
                EmitXamlControlChildren(wpfControlList);
                XamlEngine.Instance.Writer.WriteEndElement();
                XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
            }
            catch (EmitException ee)
            {
                if (ee.FailureSeverity == ErrorSeverity.Internal)
                {
                    throw ee;
                }
            }
            catch (Exception)
            {
                // Other failures become a warning named <parent>::<form>.
                CompilationContext.ErrorEngine.Add(ErrorPhase.Compile, ErrorCode.E_E_GeneratingXaml, ErrorSeverity.Warning, mhItem, mParent.Name + "::" + mName);
            }
        }
        private void GenerateXamlForSubforms()
        {
            // Each subform resets CurrentForm and builds its own list and file; this runs only
            // after the MDI's own file is saved.
            foreach (ISALDOM item in mChildren)
            {
                if (item is FormBase)
                {
                    (item as FormBase).GenerateXaml();
                }
            }
        }
        protected void EmitXamlElementHeader()
        {
            XamlEngine.Instance.Writer.WriteStartElement(GetStartElementNameAndPrefix());
            // x:Class is the full name with the quotes from SetFullName removed.
            XamlEngine.Instance.Writer.WriteAttributeString("x:Class", this.mFullName.Replace("'", ""));
            foreach (string prefix in XamlEngine.Instance.NSMap.Keys)
            {
                // Each mapped namespace gets a clr-namespace declaration, with ;assembly= added
                // only when the map holds an assembly name. For example, namespace N with assembly
                // A becomes "clr-namespace:N;assembly=A".
                string asm = XamlEngine.Instance.NSMap.GetAssemblyName(prefix);
                string xamlns = null;
                if (string.IsNullOrEmpty(asm))
                {
                    xamlns = string.Format("clr-namespace:{0}", prefix);
                }
                else
                {
                    xamlns = string.Format("clr-namespace:{0};assembly={1}", prefix, asm);
                }
                XamlEngine.Instance.Writer.WritePrefixAttributeString(XamlEngine.Instance.NSMap.GetPrefix(prefix), xamlns);
            }
            // The default presentation and XAML namespaces are written after the mapped ones.
            XamlEngine.Instance.Writer.WriteAttributeString("xmlns", "http://schemas.microsoft.com/winfx/2006/xaml/presentation");
            XamlEngine.Instance.Writer.WriteAttributeString("xmlns:x", "http://schemas.microsoft.com/winfx/2006/xaml");
        }
        protected override void EmitXamlProperties()
        {
            try
            {
                foreach (SALDOMBase item in mChildren)
                {
                    // Each toolbar's visibility, size and position properties are written as
                    // attributes of the form element.
                    if (item is Toolbar)
                    {
                        Toolbar tb = item as Toolbar;
                        if (tb.Properties.IsDefined(PropertyType.ToolbarVisible))
                        {
                            tb.Properties[PropertyType.ToolbarVisible].Emit(this);
                        }
                        if (tb.Properties.IsDefined(PropertyType.ToolbarSize))
                        {
                            (tb.Properties[PropertyType.ToolbarSize] as SALPropertyBase).EmitXamlProperties();
                        }
                        // ToolbarPosition is skipped only when both DockingToolbar and the form's
                        // AllowChildDocking are "Yes". In every other case where it is defined, it
                        // is written.
                        if (tb.Properties.IsDefined(PropertyType.DockingToolbar) && Properties.IsDefined(PropertyType.AllowChildDocking))
                        {
                            if (!((tb.Properties[PropertyType.DockingToolbar].Value == "Yes") && (Properties[PropertyType.AllowChildDocking].Value == "Yes")) && tb.Properties.IsDefined(PropertyType.ToolbarPosition))
                            {
                                (tb.Properties[PropertyType.ToolbarPosition] as SALPropertyBase).EmitXamlProperties();
                            }
                        }
                        else if (tb.Properties.IsDefined(PropertyType.ToolbarPosition))
                        {
                            (tb.Properties[PropertyType.ToolbarPosition] as SALPropertyBase).EmitXamlProperties();
                        }
                    }
                }

                // Dialog boxes omit StartPosition; all other form types get "Manual".
                if (this.mFormType != FormTypes.DialogBox)
                {
                    XamlEngine.Instance.Writer.WriteAttributeString("StartPosition", "Manual");
                }

                // AutoCreate is compared here by its IL value, while Analyze compares its plain
                // value.
                if (mProperties.IsDefined(PropertyType.AutoCreate) && mProperties[PropertyType.AutoCreate].ILValue == "Yes")
                {
                    XamlEngine.Instance.SetStartupFormProperties(mProperties);
                }
                // The form's own properties are written last, after the toolbar and start-up
                // attributes.
                mProperties.Emit(this);
            }
            catch (EmitException ee)
            {
                if (ee.FailureSeverity == ErrorSeverity.Internal)
                {
                    throw ee;
                }
            }
            catch
            {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Compile, ErrorCode.E_E_GeneratingXaml, ErrorSeverity.Warning, mhItem, mName + "(properties)");
            }
        }
        public override void EmitXamlEvents()
        {
            Function function;
            bool userEventAdded = false;
            foreach (ISALDOM item in mChildren)
            {
                if (item is Function)
                {
                    function = item as Function;
                    // Each ordinary message becomes one attribute, named by the event and pointing
                    // to the handler. User messages and "hardcode" messages collapse into a single
                    // UserEvent attribute, written once.
                    if (function.IsMessage)
                    {
                        if (!function.IsUserMessage && function.EventName != "hardcode")
                        {
                            XamlEngine.Instance.Writer.WriteAttributeString(function.EventName, function.EventMethodName);
                        }
                        else
                        {
                            if (!userEventAdded)
                            {
                                XamlEngine.Instance.Writer.WriteAttributeString("UserEvent", mName + "_UserEvent");
                                userEventAdded = true;
                            }
                        }
                    }
                }
            }
            if (mNeedsRedrawMenuEvent)
            {
                // Points RedrawMenuBar to the handler emitted by EmitRedrawMenuBarEvent; the
                // double underscore must match that method's name.
                XamlEngine.Instance.Writer.WriteAttributeString("RedrawMenuBar", mName + "__RedrawMenuBar");
            }
        }

        protected override void EmitXamlControlChildren(List<ISALDOM> wpfControlList)
        {
            // The SalCanvas element is written only when there is content for it: a child control,
            // toolbar or form, or a menu of the form's own or inherited.
            if (HasChildControl() || mHasMenu || InheritsMenu())
            {
                XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
                string runtimeWpfPrefix = XamlEngine.Instance.NSMap.GetPrefix("Elmerio.TD.Runtime.Wpf.Emulation");
                XamlEngine.Instance.Writer.WritePrefixStartElement(runtimeWpfPrefix, "SalCanvas");
                XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
                if (mHasMenu || InheritsMenu())
                {
                    // Menu items go into the canvas before other children, which also places them
                    // first in wpfControlList after the form's own entries.
                    WriteMenuItems(wpfControlList);
                }
                WriteChildrenWithoutContainer(wpfControlList);
                XamlEngine.Instance.Writer.WriteEndElement();
                XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
            }
        }
        /// <summary>
        /// When the form has a splitter, only splitter bars are written here. Controls on tabs or
        /// navigators and group separators are left out.
        /// </summary>
        public virtual void WriteChildrenWithoutContainer(List<ISALDOM> wpfControlList)
        {
            // Toolbars are written whatever the splitter flag is.
            foreach (ISALDOM item in mChildren)
            {
                if (item is Control)
                {
                    if (mHasSplitter)
                    {
                        if (item.Type == Datatype.SplitterBar)
                        {
                            (item as Control).EmitXaml(wpfControlList);
                        }
                    }
                    else if (!(item as Control).IsOnTab && !(item as Control).IsOnNavigator && item.Type != Datatype.GroupSeparator)
                    {
                        (item as Control).EmitXaml(wpfControlList);
                    }
                }
                else if (item is Toolbar)
                {
                    (item as Toolbar).EmitXaml(wpfControlList);
                }
            }
        }
        public virtual bool HasChildControl()
        {
            bool result = false;
            foreach (ISALDOM item in mChildren)
            {
                // A child Form counts as content here, although WriteChildrenWithoutContainer
                // writes only controls and toolbars.
                if (item is Control || item is Toolbar || item is Form)
                {
                    result = true;
                    break;
                }
            }
            return result;
        }
        #endregion
        /// <summary>
        /// DialogBox is the only value this class tests. It sets IsDialog in the constructor and
        /// suppresses the StartPosition attribute.
        /// </summary>
        public enum FormTypes
        {
            NotForm = 0,
            FormWindow = 1,
            DialogBox = 2,
            TableWindow = 3
        }
    }
}
