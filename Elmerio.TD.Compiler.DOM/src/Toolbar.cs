/*
 * Models a window's tool bar during compilation and writes the IL that creates it, fills it and
 * wires up its controls. The tool bar accepts only Control children and exposes them through the
 * lazy Controls view. Each internal Emit step walks that view and either writes IL itself or calls
 * the same step on each control. Several steps load fields that EmitInstantations stores, so
 * instantiation must come before the collection, property and reclassing steps. Embedded controls
 * are skipped when fields are declared and when controls are added; only embedded child grids get
 * their own treatment.
 */
using System.Collections.Generic;
using System.Reflection.Emit;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// The tool bar of a form, MDI window or window class. It is the form's field "toolbar" and
    /// holds controls that belong to the form; each emit step runs the same step on its controls.
    /// </summary>
    public class Toolbar : GUIBase, ISALDOM
    {
        public Toolbar()
        {
        }

        /// <summary>
        /// Calls SetFullName at once, so the class and the field reference
        /// "ParentFullName::toolbar" are ready before any emit step reads mTrueInheritedClass or
        /// mFullName.
        /// </summary>
        public Toolbar(ISALDOM parent)
            : base(parent)
        {
            SetFullName();
        }

        /// <summary>
        /// The highest radio group number of the parent window, so groups on the tool bar follow on.
        /// </summary>
        public int HighestRadioGroup { get; set; }

        /// <summary>
        /// The IL type reference of the tool bar: the "class" keyword, the runtime assembly
        /// reference from Utils.GetIL, then the type name. Field operands use it whole, while the
        /// constructor call strips the keyword.
        /// </summary>
        private string ToolbarClass
        {
            get { return "class " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalToolbar"; }
        }

        protected override void SetFullName()
        {
            // The class is set even without a parent, but the full name needs one: a parent whose
            // full name is "P" gives "P::toolbar".
            mTrueInheritedClass = ToolbarClass;
            if (mParent != null)
                mFullName = mParent.FullName + "::toolbar";
        }

        protected override bool IsValidChild(ISALDOM newChild)
        {
            // Only controls may be added and any other child is refused, which is why Controls can
            // cast every child it yields.
            return newChild is Control;
        }

        private IEnumerable<Control> Controls
        {
            get
            {
                // A lazy filter over mChildren that runs again on each enumeration, so every emit
                // step sees the children as they are at that moment.
                foreach (ISALDOM child in mChildren)
                    if (child is Control)
                        yield return child as Control;
            }
        }

        /// <summary>
        /// Reports through originItem the first non-embedded control whose name equals
        /// childToFind's. Embedded controls with that name are passed over, so only controls this
        /// tool bar defines itself count. Matching is by name alone.
        /// </summary>
        public bool DefinesEmbeddedItem(ISALDOM childToFind, ref ISALDOM originItem)
        {
            foreach (Control child in Controls)
            {
                if (!child.IsEmbedded && child.Name == childToFind.Name)
                {
                    originItem = child;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// On a match, newReference becomes the ldfld operand "TrueInheritedClass FullName" of the
        /// control's field, and foundItem becomes the control.
        /// </summary>
        public bool FindItem(string itemName, ref string newReference, ref ISymbol foundItem, ScopeSwitchList scopeList)
        {
            foreach (Control child in Controls)
            {
                // The search stops at the first control with that name, so an embedded non-grid
                // control returns false even if a later child has the same name.
                if (child.Name == itemName)
                {
                    // Embedded controls are reached through their class, except child grids.
                    if (child.IsEmbedded && child.Type != Datatype.ChildGrid)
                        return false;
                    foundItem = child;
                    newReference = child.TrueInheritedClass + " " + child.FullName;
                    return true;
                }
            }
            return false;
        }

        #region Emit

        /// <summary>
        /// Declares a field for every control defined here; embedded controls get no declaration
        /// from this tool bar.
        /// </summary>
        internal void EmitControlDefinitions()
        {
            foreach (Control child in Controls)
                if (!child.IsEmbedded)
                    child.EmitDeclaration();
        }

        internal void EmitInstantations()
        {
            // An embedded tool bar creates no object of its own; otherwise a new SalToolbar is
            // stored in its field. Controls are instantiated in both cases, embedded ones
            // included.
            if (!mIsEmbedded)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                // Substring(6) drops the six characters "class " from ToolbarClass, because newobj
                // names the constructor without that keyword.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void " + ToolbarClass.Substring(6) + "::.ctor()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, mTrueInheritedClass + " " + mFullName, mhItem);
            }
            foreach (Control child in Controls)
                child.EmitInstantiation();
        }

        /// <summary>
        /// Adds the tool bar's own controls to its Controls collection.
        /// </summary>
        internal void EmitControlCollection()
        {
            // Embedded controls are not added here; EmitEmbeddedGridReclassing adds the embedded
            // child grids itself.
            foreach (Control child in Controls)
                if (!child.IsEmbedded)
                    EmitToolbarControls(child, "Add");
        }

        internal void EmitControlProperties()
        {
            foreach (Control child in Controls)
                child.EmitProperties();
        }

        internal void EmitControlEventSetup()
        {
            foreach (Control child in Controls)
            {
                child.EmitEventSetup();
                child.EmitUserEventSetup();
            }
        }

        internal void EmitControlEvents()
        {
            foreach (Control child in Controls)
            {
                child.EmitEventMethods();
                child.EmitUserEventMethod();
            }
        }

        internal void EmitBeginInits()
        {
            // Only child grids take begin and end init calls. This method and EmitEndInits select
            // the same set of children, so the calls come in pairs.
            foreach (Control child in Controls)
                if (child.Type == Datatype.ChildGrid)
                    child.EmitBeginInits();
        }

        internal void EmitEndInits()
        {
            foreach (Control child in Controls)
                if (child.Type == Datatype.ChildGrid)
                    child.EmitEndInits();
        }

        /// <summary>
        /// An embedded child grid is replaced by an instance of its own class, as the form does for
        /// the grids on its content panel.
        /// </summary>
        internal void EmitEmbeddedGridReclassing()
        {
            foreach (Control child in Controls)
            {
                // Only embedded child grids are reclassed; every other control keeps the instance
                // created during instantiation.
                if (!child.IsEmbedded || child.Type != Datatype.ChildGrid)
                    continue;
                // Remove must run before the field is overwritten, because it loads the field to
                // find the old instance in the tool bar's Controls. The new instance of
                // child.Class(0) then goes into the same field and is added back.
                EmitToolbarControls(child, "Remove");
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void " + child.Class(0).FullName + "::.ctor()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, child.TrueInheritedClass + " " + child.FullName, mhItem);
                EmitToolbarControls(child, "Add");
            }
        }

        /// <summary>
        /// Emits this.toolbar.Controls.method(this.child): the collection and then the control are
        /// pushed for the callvirt. method must name a ControlCollection method that takes one
        /// Control, as "Add" and "Remove" do.
        /// </summary>
        private void EmitToolbarControls(Control child, string method)
        {
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection [System.Windows.Forms]System.Windows.Forms.Control::get_Controls()", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, child.TrueInheritedClass + " " + child.FullName, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection::" + method + "(class [System.Windows.Forms]System.Windows.Forms.Control)", mhItem);
        }

        /// <summary>
        /// XAML events of a control embedded from this tool bar are wired by the class that owns it.
        /// </summary>
        internal void EmitEmbeddedXAMLEventSetup(string controlName, List<string> events)
        {
            // Only a parent GUIClass handles these calls; under any other parent nothing is
            // emitted.
            if (mParent is GUIClass)
                (mParent as GUIClass).EmitEmbeddedXAMLEventSetup(controlName, events);
        }

        internal void EmitEmbeddedXAMLEvent(string controlName, List<string> events)
        {
            if (mParent is GUIClass)
                (mParent as GUIClass).EmitEmbeddedXAMLEvent(controlName, events);
        }

        protected override void EmitXamlControlChildren(List<ISALDOM> wpfControlList)
        {
            foreach (Control child in Controls)
                child.EmitXaml(wpfControlList);
        }

        #endregion
    }
}
