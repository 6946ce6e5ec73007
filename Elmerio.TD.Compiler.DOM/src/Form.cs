/*
 * Turns a form window node of the DOM into IL assembler text and resolves names used inside that
 * window. Emit writes the class header and then calls a fixed sequence of emitters through the
 * shared CompilationContext.EmitEngine. For a non-GUI compile target, EmitInitializeComponent
 * builds the Windows Forms setup: it creates every child, suspends layout, sets properties and
 * events, fills the content panel, sets the form's own properties and resumes layout. Dialog boxes
 * that are not Modeless get a static ShowDialog plus an instance ShowMe, and every other form gets
 * EmitShowMethod. FindItem searches this window, then its first class, then an MDI parent.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Reflection.Emit;
using System.IO;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// DOM object for a form window.
    /// </summary>
    public class Form : FormBase, ISALDOM, IGUISymbol
    {
        public Form()
            : base()
        {
            mType = Datatype.Form;
            // This reads mType, so it has to come after the assignment above; the property set
            // then knows that it belongs to a form.
            mProperties.ParentType = mType;
        }

        /// <summary>
        /// Creates a new SalForm
        /// </summary>
        /// <param name="parent"></param>
        public Form(ISALDOM parent)
            : base(parent)
        {
            // Same setup as the parameterless constructor, for a form created under a parent node.
            mType = Datatype.Form;
            mProperties.ParentType = mType;
        }

        /// <summary>
        /// Writes the header and locals as raw text, then uses two passes over mChildren. The first
        /// pass instantiates every Control and Toolbar. The second pass sets their properties and
        /// wires events, so any child can be referenced by then. After both passes it adds menus,
        /// form properties, the controls collection, form events and the end-inits, all inside one
        /// BeginMethod/EndMethod pair. An EmitException is rethrown only for StopCompile and is
        /// dropped otherwise. Any other exception is reported as an internal error that aborts this
        /// method.
        /// </summary>
        private void EmitInitializeComponent()
        {
            int localToken = 0;
            Control previousControl = null;

            try
            {
                CompilationContext.EmitEngine.Add("  .method private hidebysig instance void ");
                CompilationContext.EmitEngine.Add("          InitializeComponent() cil managed");
                CompilationContext.EmitEngine.Add("  {");
                CompilationContext.EmitEngine.Add("  .locals init ([0] class [System]System.ComponentModel.ComponentResourceManager resources,");
                CompilationContext.EmitEngine.Add("            [1] class [System.Windows.Forms]System.Windows.Forms.Control[] CS$0$0000)");

                CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [System]System.ComponentModel.Container::.ctor()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, "class [System]System.ComponentModel.IContainer " + mFullName + "::components", mhItem);

                // Call constructor for each control after instantiating all containers ( ExternalClassChild is a container )
                foreach (ISALDOM obj in mChildren)
                {
                    if (obj is Control)
                    {
                        (obj as Control).EmitInstantiation();
                    }
                    else if (obj is Toolbar)
                    {
                        (obj as Toolbar).EmitInstantations();
                        (obj as Toolbar).EmitControlCollection();
                    }
                }

                if (mHasMenu)
                {
                    EmitMenuInitialization();
                }

                EmitBeginInits();

                int nTabIndex = 0;
                foreach (ISALDOM obj in mChildren)
                {
                    if (obj is Control)
                    {
                        (obj as Control).EmitProperties();
                        // Assign tab index increment as property
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, obj.TrueInheritedClass + " " + obj.FullName, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, nTabIndex.ToString(), mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.Control::set_TabIndex(int32)", mhItem);
                        nTabIndex++;

                        // For radio button set his tabstop to true
                        if (obj.Type == Datatype.Radio)
                        {
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, obj.TrueInheritedClass + " " + obj.FullName, mhItem);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_1, mhItem);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.RadioButton::set_TabStop(bool)", mhItem);
                        }

                        // When this control had a label, associate that label with this control
                        if (previousControl != null && previousControl.Type == Datatype.Label)
                        {
                            (obj as Control).EmitLabelAssociation(previousControl);
                        }

                        (obj as Control).EmitEventSetup();
                        (obj as Control).EmitUserEventSetup();
                        previousControl = obj as Control;
                    }
                    else if (obj is Toolbar)
                    {
                        (obj as Toolbar).EmitControlProperties();
                        (obj as Toolbar).EmitControlEventSetup();
                    }
                    else
                    {
                        previousControl = null;
                    }
                }

                if (mHasMenu)
                {
                    EmitMenuSetup();
                }

                EmitFormProperties1();
                EmitControlsCollection();
                EmitFormProperties2();
                EmitFormEventSetup();
                EmitFormUserEventSetup();
                EmitEndInits();

                CompilationContext.EmitEngine.EndMethod(ref localToken);
                CompilationContext.EmitEngine.Add("  } // end of method " + mName + "::InitializeComponent");
                CompilationContext.EmitEngine.Add("");
            }
            catch (EmitException eex)
            {
                // Throws compile halt,continue otherwise
                if (eex.FailureSeverity == ErrorSeverity.StopCompile)
                {
                    throw eex;
                }
                // Report to continue
            }
            catch (Exception ex)
            {
                // fallback
                CompilationContext.ErrorEngine.Add(ErrorPhase.CodeGeneration, ErrorCode.InternalCompilerError, ErrorSeverity.AbortMethod, mhItem, mName + "->InitializeComponent");
            }
        }

        /// <summary>
        /// Opens initialization for the form's children. Begin-init calls go only to ChildGrid
        /// controls and to all toolbars. EmitEndInits mirrors the same selection, so the begin and
        /// end calls stay paired.
        /// </summary>
        private void EmitBeginInits()
        {
            // Call begin initialization on all embedded child windows
            foreach (ISALDOM obj in mChildren)
            {
                if (obj is Control)
                {
                    if (obj.Type == Datatype.ChildGrid)
                    {
                        (obj as Control).EmitBeginInits();
                    }
                }
                else if (obj is Toolbar)
                {
                    (obj as Toolbar).EmitBeginInits();
                }
            }

            // The form's own SuspendLayout comes after the children's begin-inits. It stays in
            // effect until the ResumeLayout emitted by EmitEndInits.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void [System.Windows.Forms]System.Windows.Forms.Control::SuspendLayout()", mhItem);
        }

        /// <summary>
        /// Closes what EmitBeginInits opened. It ends initialization of the ChildGrid controls and
        /// toolbars, then ends the content panel's init and resumes layout on the content panel and
        /// the form.
        /// </summary>
        private void EmitEndInits()
        {
            // Call end initialization on all embedded child windows
            foreach (ISALDOM obj in mChildren)
            {
                if (obj is Control)
                {
                    if (obj.Type == Datatype.ChildGrid)
                    {
                        (obj as Control).EmitEndInits();
                    }
                }
                else if (obj is Toolbar)
                {
                    (obj as Toolbar).EmitEndInits();
                }
            }

            // The content panel's EndInit is emitted after the children's end-inits and before any
            // layout resumes.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance class " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ContentPanel " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalManagedForm::get_ContentPanelControl()", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ContentPanel::EndInit()", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            // ResumeLayout(false) re-enables layout on the content panel without forcing an
            // immediate layout pass.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance class " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ContentPanel " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalManagedForm::get_ContentPanelControl()", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.Control::ResumeLayout(bool)", mhItem);
            // The form's ResumeLayout(false) comes last, so the form resumes layout only after its
            // content panel has.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void [System.Windows.Forms]System.Windows.Forms.Control::ResumeLayout(bool)", mhItem);
        }

        /// <summary>
        /// Emits two methods. The first is a static ShowDialog that creates a new instance,
        /// forwards parentWindow and the parameters to the instance method ShowMe, disposes the
        /// instance and returns ShowMe's result. The second is ShowMe, which registers the
        /// instance, copies the parameters into fields, shows the dialog through SalManagedForm,
        /// copies by-reference values back and returns the form's ReturnValue.
        /// </summary>
        private void EmitShowDialog()
        {
            string strParamList = "", strParamILMethodSig = "", strArgsILMethodSig = "";
            int nRefArgCount = 0, nStackPosition = 0;
            // GetParameterList fills the declared parameter list, the ShowMe parameter signature
            // and the argument type signature. It also sets nStackPosition, which the code below
            // uses as the number of extra arguments to forward.
            bool bHasParams = GetParameterList(ref strParamList, ref strParamILMethodSig, ref strArgsILMethodSig, ref nStackPosition);
            int i;

            // Segment 1
            CompilationContext.EmitEngine.Add(".method public hidebysig static int64  ShowDialog(class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.ISalWindow parentWindow" + strParamList + ") cil managed");
            CompilationContext.EmitEngine.Add("  {");
            // The stack limit grows with the parameter count; for example, 3 parameters give 3 + 8
            // = 11.
            CompilationContext.EmitEngine.Add("  .maxstack  " + (nStackPosition + 8));
            CompilationContext.EmitEngine.BeginMethod(Datatype.LongNative);
            // Local 0 holds the new instance and local 1 its result; the Stloc_0/Stloc_1 and
            // Ldloc_0/Ldloc_1 instructions below rely on this order.
            CompilationContext.EmitEngine.AddLocalVar(Datatype.Object, "newDialog", "class " + mFullName);
            CompilationContext.EmitEngine.AddLocalVar(Datatype.LongNative, "returnValue");

            // Stores the new form in local 0 and reloads it as the target of the ShowMe call.
            // Because this method is static, Ldarg_0 then pushes parentWindow.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void " + mFullName + "::.ctor()", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc_0);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_0);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0);

            if (bHasParams)
            {
                // Forwards the parameters in order. With two parameters this emits ldarg 1 and
                // ldarg 2 after parentWindow.
                for (i = 1; i <= nStackPosition; i++)
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, i.ToString(), mhItem);
                }
            }

            // The call site uses only the argument types in strArgsILMethodSig, and these must
            // match the ShowMe declaration emitted below.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance int64 " + mFullName + "::ShowMe(class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.ISalWindow" + strArgsILMethodSig + ")", mhItem);
            // The result is saved in local 1 before disposal, so the value still exists after the
            // instance is disposed.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc_1);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_0);

            // The Dispose target depends on the compile target: a GUI target calls the WPF
            // emulation Form's Dispose, and any other target calls Component.Dispose.
            if (CompilationContext.CompileTarget.IsGUIType())
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [Elmerio.TD.Runtime.Wpf.Emulation]Elmerio.TD.Runtime.Wpf.Emulation.Form::Dispose()", mhItem);
            }
            else
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System]System.ComponentModel.Component::Dispose()", mhItem);
            }

            // Clears the instance local, then leaves the saved result on the stack as the return
            // value.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldnull);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc_0);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_1);
            CompilationContext.EmitEngine.EndMethod(ref nRefArgCount);
            CompilationContext.EmitEngine.Add("  } // end of method " + mName + "::ShowDialog");
            CompilationContext.EmitEngine.Add("");

            // Segment 2
            CompilationContext.EmitEngine.Add("  .method family hidebysig instance int64 ");
            // ShowMe is emitted as family access, so only the class and its subclasses can call
            // it; its parameter list comes from strParamILMethodSig.
            CompilationContext.EmitEngine.Add("          ShowMe(class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.ISalWindow parentWindow" + strParamILMethodSig + ") cil managed");
            CompilationContext.EmitEngine.Add("  {");
            CompilationContext.EmitEngine.BeginMethod(Datatype.LongNative);
            // Local 0 holds the int64 result and local 1 the boolean branch flag used by the
            // registration step.
            CompilationContext.EmitEngine.AddLocalVar(Datatype.LongNative, "CS$1$0000");
            CompilationContext.EmitEngine.AddLocalVar(Datatype.Boolean, "CS$4$0001");

            // Adds this instance to the static _myrefs list and discards the index that
            // ArrayList.Add returns.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldsfld, "class [mscorlib]System.Collections.ArrayList " + mFullName + "::_myrefs", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance int32 [mscorlib]System.Collections.ArrayList::Add(object)", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Pop, mhItem);
            // Computes flag = !(Count > 1). If this is the only registered instance (Count 1 gives
            // 0 for cgt, which ceq against 0 turns into 1), the branch stores this in _myref. If
            // there are two or more instances (Count 2 gives 1, then 0), the code falls through
            // and stores null.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldsfld, "class [mscorlib]System.Collections.ArrayList " + mFullName + "::_myrefs", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance int32 [mscorlib]System.Collections.ArrayList::get_Count()", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_1, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Cgt, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc_1, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_1, mhItem);
            // The negative numbers act as branch labels: the target line is emitted with the same
            // number, -12 on the Ldarg_0 below and -14 on the closing Nop.
            CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Brtrue_S, -12, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldnull, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stsfld, "class " + mFullName + " " + mFullName + "::_myref", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, mhItem);
            CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Br_S, -14, mhItem);
            // Branch target for the single-instance case: _myref is set to this instance.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, -12);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stsfld, "class " + mFullName + " " + mFullName + "::_myref", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, -14);

            // assign to any pass by reference variables
            nStackPosition = 1;
            // Copies each parameter Variable, in child order, into its field. Argument 0 is this
            // and argument 1 is parentWindow, so nStackPosition starts at 1 and is incremented
            // first; the first parameter is therefore ldarg 2 and the second is ldarg 3.
            foreach (ISALDOM obj in mChildren)
            {
                if (obj is Variable)
                {
                    Variable var = obj as Variable;
                    if (var.IsParameter)
                    {
                        nStackPosition++;
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, nStackPosition.ToString(), mhItem);
                        if (var.IsByRef)
                        {
                            // A by-reference argument is an address, so it is dereferenced with a
                            // load that matches the type: ldind.ref for reference types, ldind.i1
                            // for Boolean, ldind.i8 for LongNative, ldind.i4 for FileHandle, and
                            // ldobj with the IL type for Date and Decimal.
                            if (var.Type.IsReferenceType)
                            {

                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldind_Ref, "", mhItem);
                            }
                            else if (var.Type == Datatype.Boolean || var.Type == Datatype.LongNative)
                            {
                                CompilationContext.EmitEngine.AddCodeLine(var.Type == Datatype.LongNative ? OpCodes.Ldind_I8 : OpCodes.Ldind_I1, "", mhItem);
                            }
                            else if (var.Type == Datatype.FileHandle)
                            {
                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldind_I4, "", mhItem);
                            }
                            else if (var.Type == Datatype.Date || var.Type == Datatype.Decimal)
                            {
                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldobj, var.Type.ToILString(""), mhItem);
                            }
                        }
                        // Stores the value, either as passed or dereferenced, into the form field
                        // that has the same name as the parameter.
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, obj.TrueInheritedClass + " " + obj.FullName, mhItem);
                    }
                }
            }

            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1, mhItem);
            // Shows the form modally through SalManagedForm, passing parentWindow from argument 1.
            // The write-back below runs only after this call returns.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalManagedForm::ShowDialog(class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.ISalWindow)", mhItem);

            // assign any pass by reference variables back
            nStackPosition = 1;
            // Uses the same argument numbering as the copy-in loop. For each by-reference
            // parameter it pushes the caller's address, then the field's current value, then
            // stores through the address. This way the caller sees changes made while the dialog
            // was open.
            foreach (ISALDOM obj in mChildren)
            {
                if (obj is Variable)
                {
                    if ((obj as Variable).IsParameter)
                    {
                        nStackPosition++;
                        if ((obj as Variable).IsByRef)
                        {
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, nStackPosition.ToString(), mhItem);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, obj.TrueInheritedClass + " " + obj.FullName, mhItem);
                            // The store instruction matches the type, mirroring the loads above:
                            // stind.i1 or stind.i8, stind.i4 for FileHandle, stobj for Date and
                            // Decimal, and stind.ref for reference types.
                            if (obj.Type == Datatype.Boolean || obj.Type == Datatype.LongNative)
                            {
                                CompilationContext.EmitEngine.AddCodeLine(obj.Type == Datatype.LongNative ? OpCodes.Stind_I8 : OpCodes.Stind_I1, mhItem);
                            }
                            else if (obj.Type == Datatype.FileHandle)
                            {
                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stind_I4, mhItem);
                            }
                            else if (obj.Type == Datatype.Date || obj.Type == Datatype.Decimal)
                            {
                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stobj, obj.Type.ToILString(""), mhItem);
                            }
                            else if (obj.Type.IsReferenceType)
                            {
                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stind_Ref, mhItem);
                            }
                        }
                    }
                }
            }

            // The method result is the form's ReturnValue, read through SalForm after the dialog
            // closes.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance int64 " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalForm::get_ReturnValue()", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_0, mhItem);
            CompilationContext.EmitEngine.EndMethod(ref nRefArgCount);
            CompilationContext.EmitEngine.Add("  } // end of method " + mName + "::ShowMe");
        }

        /// <summary>
        /// Emits the initialization of the form for Windows.
        /// </summary>
        private void EmitFormProperties1()
        {
            // Emit Auto Scale?
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            // The value 0 is AutoScaleMode.None, so no automatic scaling is applied.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void [System.Windows.Forms]System.Windows.Forms.ContainerControl::set_AutoScaleMode(valuetype [System.Windows.Forms]System.Windows.Forms.AutoScaleMode)", mhItem);

            // Force all child Forms to have AutoScroll enabled
            // Under windows, this sets the scrolling automatically.
            // Under DotNet, I have to do it myself during resize.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            // AutoScroll is set to true for every form.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_1, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.ScrollableControl::set_AutoScroll(bool)", mhItem);

            // Form name
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            // The form's DOM name is emitted as an IL string literal and becomes the Name of the
            // control.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + mName + "\"", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void [System.Windows.Forms]System.Windows.Forms.Control::set_Name(string)", mhItem);
        }

        /// <summary>
        /// Places the children into the control tree. Controls that are not on a tab, not on a
        /// navigator and not embedded go into the content panel. Toolbars that are not embedded go
        /// straight into the form's Controls. Tabs and GroupBox controls are then sent to the back
        /// of the z-order.
        /// </summary>
        private void EmitControlsCollection()
        {
            // Child controls
            foreach (ISALDOM obj in mChildren)
            {
                if (obj is Menu)
                {
                    if (!InheritedGUIBaseHasMenu())
                    {
                        continue;
                    }
                }
                else if (obj is Control && !(obj as Control).IsOnTab && !(obj as Control).IsOnNavigator && !(obj as Control).IsEmbedded)
                {
                    // AddControl is called on the content panel, so these controls are not added
                    // to the form's Controls collection.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance class " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ContentPanel " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalManagedForm::get_ContentPanelControl()", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, obj.TrueInheritedClass + " " + obj.FullName, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ContentPanel::AddControl(class [System.Windows.Forms]System.Windows.Forms.Control)", mhItem);
                    continue;
                }
                else if (obj is Toolbar && !(obj as Toolbar).IsEmbedded)
                {
                    // Toolbars are added to the form itself and not to the content panel.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance class [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection [System.Windows.Forms]System.Windows.Forms.Control::get_Controls()", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, obj.TrueInheritedClass + " " + obj.FullName, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection::Add(class [System.Windows.Forms]System.Windows.Forms.Control)", mhItem);
                }
            }

            // Control under base class
            if (mClassWithTrueInheritance == -1)
            {
                // Only a form without a true-inheritance class (index -1) adds the content panel
                // to its own Controls and brings it to the front.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance class [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection [System.Windows.Forms]System.Windows.Forms.Control::get_Controls()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance class " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ContentPanel " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalManagedForm::get_ContentPanelControl()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection::Add(class [System.Windows.Forms]System.Windows.Forms.Control)", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance class " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ContentPanel " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalManagedForm::get_ContentPanelControl()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void [System.Windows.Forms]System.Windows.Forms.Control::BringToFront()", mhItem);
            }

            foreach (ISALDOM obj in mChildren)
            {
                // Runs for every Control child wherever it was placed. Sending Tabs and GroupBox
                // controls to the back keeps the controls placed over them visible.
                if (obj is Control)
                {
                    Control ctl = obj as Control;
                    // Set to bottom?
                    if (ctl.DataType == Datatype.Tabs || ctl.DataType == Datatype.GroupBox)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, obj.TrueInheritedClass + " " + obj.FullName, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.Control::SendToBack()", mhItem);
                    }
                }
            }
        }

        /// <summary>
        /// Emits the second set of form properties.
        /// </summary>
        private void EmitFormProperties2()
        {
            // Emit the items that need special handling: titlebar
            mProperties.Emit(this);

            // Only the first Toolbar child is considered, because of the break below. Each of its
            // four toolbar properties is emitted only when it is defined.
            foreach (ISALDOM obj in mChildren)
            {
                if (obj is Toolbar)
                {
                    if ((obj as Toolbar).Properties.IsDefined(PropertyType.ToolbarVisible))
                    {
                        (obj as Toolbar).Properties[PropertyType.ToolbarVisible].Emit(this);
                    }
                    if ((obj as Toolbar).Properties.IsDefined(PropertyType.ToolbarSize))
                    {
                        (obj as Toolbar).Properties[PropertyType.ToolbarSize].Emit(this);
                    }
                    if ((obj as Toolbar).Properties.IsDefined(PropertyType.ToolbarPosition))
                    {
                        (obj as Toolbar).Properties[PropertyType.ToolbarPosition].Emit(this);
                    }
                    if ((obj as Toolbar).Properties.IsDefined(PropertyType.DockingToolbar))
                    {
                        (obj as Toolbar).Properties[PropertyType.DockingToolbar].Emit(this);
                    }
                    break;
                }
            }

            // Set up the stuff for the Form
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            // The value 0 is FormStartPosition.Manual, so the form does not center itself.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void [System.Windows.Forms]System.Windows.Forms.Form::set_StartPosition(valuetype [System.Windows.Forms]System.Windows.Forms.FormStartPosition)", mhItem);

            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance class " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ContentPanel " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalManagedForm::get_ContentPanelControl()", mhItem);
            // Width and height are applied to the content panel and not to the form. Their values
            // come from the ILValue of the form's Width and Height properties.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, mProperties[PropertyType.Width].ILValue, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.Control::set_Width(int32)", mhItem);

            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance class " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ContentPanel " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalManagedForm::get_ContentPanelControl()", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, mProperties[PropertyType.Height].ILValue, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.Control::set_Height(int32)", mhItem);

            // Also if this is a dialog box, give it a fixed dialog border.
            if (FormType == FormBase.FormTypes.DialogBox)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                // FormBorderStyle value 3 is FixedDialog, the border style for dialog boxes.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, "3", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.Form::set_FormBorderStyle(valuetype [System.Windows.Forms]System.Windows.Forms.FormBorderStyle)", mhItem);
            }

            if (mHasMenu)
            {
                // Loads this twice: once as the target of set_Menu and once to read the MainMenu1
                // field that becomes the form's menu.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.MainMenu " + mFullName + "::MainMenu1", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void [System.Windows.Forms]System.Windows.Forms.Form::set_Menu(class [System.Windows.Forms]System.Windows.Forms.MainMenu)", mhItem);
            }
        }

        /// <summary>
        /// Emits the handler method bodies for every Control and Toolbar child. These are the
        /// methods that the EmitEventSetup and EmitControlEventSetup calls in InitializeComponent
        /// wire up.
        /// </summary>
        private void EmitFormControlEventMethods()
        {
            foreach (ISALDOM obj in mChildren)
            {
                if (obj is Control)
                {
                    ((Control)obj).EmitEventMethods();
                    ((Control)obj).EmitUserEventMethod();
                }
                else if (obj is Toolbar)
                {
                    ((Toolbar)obj).EmitControlEvents();
                }
            }
        }

        /// <summary>
        /// Checks only the direct children of the first class in mClasses. It returns false when
        /// there are no classes or when none of those children is a Menu.
        /// </summary>
        private bool InheritedGUIBaseHasMenu()
        {
            if (mClasses.Count > 0)
            {
                foreach (ISALDOM obj in ((ISALDOM)mClasses[0]).Children)
                {
                    if (obj is Menu)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        //============================================================================
        //==============================================  ISALDOM implementations ====
        //============================================================================
        protected override bool IsValidChild(ISALDOM newChild)
        {
            // A form accepts only variables, controls, functions, toolbars and menus as children;
            // every other kind of node is rejected.
            if (newChild is Variable || newChild is Control || newChild is Function || newChild is Toolbar || newChild is Menu)
            {
                return true;
            }

            return false;
        }

        //============================================
        // Save
        // Writes out a valid XML for this object
        //============================================
        internal override void Save(StreamWriter saveFile)
        {
            // Writes a Form element with the name attribute, then the properties, then each
            // child's own Save output in child order.
            saveFile.WriteLine("<Form name=\"" + mName + "\">");
            mProperties.Save(saveFile);
            foreach (SALDOMBase obj in mChildren)
            {
                obj.Save(saveFile);
            }
            saveFile.WriteLine("</Form>");
        }

        ///////////
        // ToString
        ///////////
        public override string ToString()
        {
            return "Form Window DOM object: " + mName;
        }

        //////////
        // Analyze
        //////////
        public override void Analyze(AnalyzeScope scope)
        {
            // During the Structure analysis, every dialog box gets AutoCreate set to "No", whether
            // by overwriting the existing value or by adding the property. This happens before
            // base.Analyze runs for the same scope.
            if (scope == AnalyzeScope.Structure && mFormType == FormBase.FormTypes.DialogBox)
            {
                if (mProperties.IsDefined(PropertyType.AutoCreate))
                {
                    mProperties[PropertyType.AutoCreate].Value = "No";
                }
                else
                    mProperties.Add(PropertyType.AutoCreate, "No");
            }

            base.Analyze(scope);
        }

        /// <summary>
        /// Emits the IL code.
        /// </summary>
        public override void Emit()
        {
            try
            {
                // Class visibility follows mAccessLevel. The base type is taken from the text
                // after the first space of mTrueInheritedClass; for example, "class [A]B.C"
                // becomes "[A]B.C".
                CompilationContext.EmitEngine.Add(".class " + (mAccessLevel == AccessLevel.PublicAccess ? "public" : "private") + " auto ansi beforefieldinit " + mFullName);
                CompilationContext.EmitEngine.Add("       extends " + mTrueInheritedClass.Substring((mTrueInheritedClass.IndexOf(" ") + 1)));

                // Only a GUI target implements IComponentConnector. It also gets the WPF
                // InitializeComponent and Connect in place of the Windows Forms
                // InitializeComponent.
                if (CompilationContext.CompileTarget.IsGUIType())
                {
                    CompilationContext.EmitEngine.Add("       implements [WindowsBase]System.Windows.Markup.IComponentConnector");
                }
                CompilationContext.EmitEngine.Add("{");

                // Fields, the function context classes and Dispose are emitted before
                // InitializeComponent and the other methods.
                EmitFormFields();
                EmitFunctionCtxClasses();
                EmitDisposeMethod();

                if (CompilationContext.CompileTarget.IsGUIType())
                {
                    EmitWpfInitializeComponent();
                }
                else
                {
                    EmitInitializeComponent();
                }

                if (CompilationContext.CompileTarget.IsGUIType())
                {
                    EmitConnect();
                }

                EmitConstructor();

                // A DialogBox whose DialogType is defined and is not "Modeless" gets
                // ShowDialog/ShowMe. A DialogBox without a DialogType property takes the
                // EmitShowMethod path, like every non-dialog form.
                if (mFormType == FormBase.FormTypes.DialogBox && mProperties.IsDefined(PropertyType.DialogType) && mProperties[PropertyType.DialogType].Value != "Modeless")
                {
                    EmitShowDialog();
                }
                else
                {
                    EmitShowMethod();
                }

                EmitSetWindowParamsMethod();
                EmitMyRefGetMethod();

                EmitFormControlEventMethods();
                EmitFormMethods();

                if (mHasMenu)
                {
                    EmitMenuCode();
                }
                EmitFormEventMethods();
                EmitUserEventMethod();

                EmitSharedConstructor();
                EmitMyRefProperty();
                if (CompilationContext.CompileTarget.IsGUIType())
                {
                    EmitGetDataSourceMethods();
                }

                CompilationContext.EmitEngine.Add("} // end of class " + mFullName);
                CompilationContext.EmitEngine.Add("");
            }
            catch (EmitException eex)
            {
                // Throws compile halt,continue otherwise
                if (eex.FailureSeverity == ErrorSeverity.StopCompile)
                {
                    // Only StopCompile errors leave Emit. Other EmitExceptions end this class's
                    // emission without a report at this point.
                    throw eex;
                }
                // Report to continue
            }
            catch (Exception ex)
            {
                // fallback
                CompilationContext.ErrorEngine.Add(ErrorPhase.CodeGeneration, ErrorCode.InternalCompilerError, ErrorSeverity.AbortMethod, mhItem, mName);
            }
        }

        /// <summary>
        /// Called when any change is made to this object.<br/>
        /// Breaks any of the possible links to saved names.
        /// </summary>
        public override void MarkDirty()
        {
            // After the base class marks the object dirty, the side link is dropped so that no
            // stale saved name is used.
            base.MarkDirty();

            // Sidelinks...
            mSideLink = null;
        }

        /// <summary>
        /// Size of control in bytes
        /// </summary>
        /// <param name="includeCode">Includes size of all methods if true</param>
        /// <returns>Approximate size of this object</returns>
        public override int Size(bool includeCode)
        {
            // Adds one unit to the base estimate for the form itself.
            return base.Size(includeCode) + 1;
        }

        #region ISALDOM members

        /// <summary>
        /// Returns null when no true-inheritance class is recorded (index -1); otherwise returns
        /// the class at that index in mClasses.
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

        /// <summary>
        /// Gets the Datatype for this module.
        /// </summary>
        public Datatype DataType
        {
            // A table window reports itself as ParentGrid, and every other form type reports Form.
            get
            {
                if (FormType == FormBase.FormTypes.TableWindow)
                {
                    return Datatype.ParentGrid;
                }
                else
                {
                    return Datatype.Form;
                }
            }
        }

        /// <summary>
        /// A form is not tested for derivation here: this always returns false.
        /// </summary>
        /// <param name="obj">The object to test for.</param>
        /// <returns>Always false.</returns>
        public bool DerivesFrom(ISymbol obj)
        {
            return false;
        }

        /// <summary>
        /// A form is not tested for derivation here: this always returns false.
        /// </summary>
        /// <param name="obj">The object to test for.</param>
        /// <returns>Always false.</returns>
        public bool DerivesFromIndirect(ISymbol obj, ref List<ISymbol> delegateSymbols)
        {
            return false;
        }

        /// <summary>
        /// Gets a <see cref="SALContext"/> for this form.
        /// </summary>
        /// <returns></returns>
        public SALContext GetContext()
        {
            // Creates a new context on each call, keyed only by the form's name.
            return new SALContext(mName);
        }


        /// <summary>
        /// Returns true (and the information about the object) if the specified item is found and is accessible
        /// from the current context.<br/>
        /// <br/>
        /// Note: "self" is specified specially, since it is part of this window.<br/>
        /// Note: looks only at the current scope, not in child or parent scopes.
        /// </summary>
        /// <param name="itemName">Name of the item to find (case sensitive).</param>
        /// <param name="newReference">Name for use in code generation.</param>
        /// <param name="foundItem">The element found, or null.</param>
        /// <param name="scopeList">List of scope switches required to get to newReference string.</param>
        /// <param name="searchParent">If true, search parent time.</param>
        /// <returns>True if found.</returns>
        public bool FindItem(string itemName, ref string newReference, ref ISymbol foundItem, ScopeSwitchList scopeList, bool searchParent)
        {
            // "self" is specified specially, since it is part of this window.
            if (itemName == mName || itemName == "hWndForm" || itemName == "hWndFrame")
                // IL assumes form name will never clash with
                // native implementations of WND and FRAME
            {
                // The form's own name, hWndForm and hWndFrame all resolve to this form and are
                // referenced as "this" in generated code.
                foundItem = this;
                newReference = "this";
                return true;
            }

            // Not self, so have a look through all of our children and grandchildren...
            foreach (ISALDOM obj in mChildren)
            {
                // Do not report a function definition since it is the MESSAGE (that is not accessible), not
                // a reference that can be accessed within a window
                if (!(obj is Function && (obj as Function).IsMessage))
                {
                    // Names are compared with ordinal, case-sensitive string equality, and only
                    // direct children are matched here. Functions marked as messages are skipped
                    // by the check above.
                    if (obj.Name == itemName)
                    {
                        foundItem = obj as ISymbol;
                        if (foundItem is Variable || foundItem is Function)
                        {
                            newReference = obj.TrueInheritedClass + " " + obj.FullName;
                        }
                        else if (foundItem is Control)
                        {
                            // Controls which are embedded child windows cannot be directly accessed
                            // unless the item found is the control itself (i.e. obj)
                            if ((foundItem as Control).IsEmbedded && obj.Type != Datatype.ChildGrid)
                                break;
                            // This line is reached only for a control that is not embedded, or for
                            // a ChildGrid. An embedded control of any other kind breaks out of the
                            // loop, so the lookup moves on to the class chain.
                            newReference = obj.TrueInheritedClass + " " + obj.FullName;
                        }
                        return true;
                    }
                    // Toolbars are searched for items nested inside them. Only the first toolbar
                    // that finds the name ends the search.
                    if (obj is Toolbar && (obj as Toolbar).FindItem(itemName, ref newReference, ref foundItem, scopeList)) return true;
                }
            }

            // Items in embedded child and parent windows are accessed through inheritance.
            // If we don't find it, look at any of our ancestors which will find the member in their naming scopes and reference through the classes. 
            if (mClasses.Count > 0 && mClasses[0].FindItem(itemName, ref newReference, ref foundItem, scopeList, searchParent))
                return true;

            // check parent to look for global items in GUI window
            if (mParent is MDI && ((ISymbol)mParent).FindItem(itemName, ref newReference, ref foundItem, scopeList, searchParent))
            {
                // A name found in an MDI parent is returned only after a Parent scope switch is
                // recorded. Code generation then reaches the name through the parent.
                scopeList.Add(ScopeSwitchType.Parent, mParent.Name);
                return true;
            }
            else
                return false;
        }

        /// <summary>
        /// Tests if this window represents a modal dialog box.
        /// </summary>
        /// <returns>True of False.</returns>
        public bool IsModalDlg
        {
            get
            {
                // Returns true only when DialogType is exactly "Modal" and false when the property
                // is undefined. Emit chooses ShowDialog by a different test, namely that the type
                // is not "Modeless".
                if (mProperties.IsDefined(PropertyType.DialogType))
                {
                    if (mProperties[PropertyType.DialogType].Value == "Modal")
                    {
                        return true;
                    }
                }
                return false;
            }
        }

        public string ValuePropSource
        {
            // Always reads as an empty string, and assigned values are discarded.
            get { return ""; }
            set { }
        }

        public InheritedMsgKind FindEmbeddedMessageToUse(int itemMsgNum, bool includeCurrent, ref FoundMsgSymbolInfo foundMsgItem, ScopeSwitchList scopeSwitchList, ref int nDepth)
        {
            // Always reports no embedded message for a form.
            return InheritedMsgKind.None;
        }

        public InheritedMsgKind FindInheritedMessageToUse(string sClassName, int itemMsgNum, bool includeCurrent, ref FoundMsgSymbolInfo foundMsgItem, ScopeSwitchList scopeSwitchList, ref int nDepth)
        {
            // Main window has no inheritance defined for messages
            if (mClasses.Count > 0)
            {
                // Delegates to the first class unless it is an ExternalClass; otherwise, and also
                // when there are no classes, the result is None.
                if (!(mClasses[0] is Elmerio.TD.Compiler.Typhoon.ExternalClass))
                {
                    return ((IGUISymbol)mClasses[0]).FindInheritedMessageToUse(sClassName, itemMsgNum, true, ref foundMsgItem, scopeSwitchList, ref nDepth);     // true, since the current window has not been searched yet.
                }
            }
            return InheritedMsgKind.None;
        }
        #endregion
    }

}
