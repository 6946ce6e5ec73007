/*
 * Models a named toolbar as a global symbol in the compiler's tree and writes it out as IL text
 * for a class whose children are toolbar items. Emit writes the class header and each child's
 * field declaration. It then writes a constructor and a ResetEnabledChildren method, followed by
 * code for button children only. The constructor instantiates each child, sets its properties,
 * wires button events and adds the child to the toolbar's Items collection. Symbol lookup resolves
 * only the reserved name btn_prop_temp, and resource generation is handed down to children that
 * can produce resources.
 */
using System;
using System.Collections.Generic;
using Elmerio.TD.Compiler.Typhoon;
using System.Reflection.Emit;
using System.Collections;

namespace Elmerio.TD.Compiler.DOM
{
    public class NamedToolbar : SALDOMBase, ISymbol, IResourceable
    {
        /// <summary>
        /// Reserved name that FindItem answers with a freshly built Boolean variable; any other
        /// name is not found through this symbol.
        /// </summary>
        internal const string BTN_EXPRESSION_VARIABLE = "btn_prop_temp";
        private ISymbol mSideLink = null; // this is the symbol that the item's name field links to
        private string mTitle = "";

        /// <summary>Tool tip associated with this toolbar</summary>
        public string Title
        {
            get { return mTitle; }
            set { mTitle = value; }
        }

        public NamedToolbar()
            : base()
        {
            mType = Datatype.NamedToolbar;
            mIsSymbol = true;
        }

        public NamedToolbar(ISALDOM parent)
            : base(parent)
        {
            mType = Datatype.NamedToolbar;
            mIsSymbol = true;
        }

        /// <summary>
        /// Validate that correct types of children are being inserted
        /// </summary>
        protected override bool IsValidChild(ISALDOM newChild)
        {
            // Only NamedToolbarItem children are accepted, and the later loops rely on this when
            // they cast every child to NamedToolbarItem.
            return newChild is NamedToolbarItem;
        }

        protected override void SetFullName()
        {
            // The full name is the application namespace in single quotes, a dot, then the IL-safe
            // form of the toolbar name, e.g. namespace App and name tbMain give 'App'. followed by
            // the safe form of tbMain.
            mFullName = "'" + Application.Namespace + "'." +
                              Elmerio.TD.Compiler.Typhoon.Utils.GetILSafeValue(mName);
        }

        private void EmitConstructor()
        {
            int methodToken = 0;

            CompilationContext.EmitEngine.Add("  .method public hidebysig specialname rtspecialname ");
            CompilationContext.EmitEngine.Add("            instance void  .ctor() cil managed");
            CompilationContext.EmitEngine.Add("  {");
            CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);

            // - call the inherited .ctor
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            // Everything after the first space of the inherited class string is kept, e.g. "class
            // [Lib]Ns.Base" becomes "[Lib]Ns.Base"; with no space, IndexOf gives -1, so the whole
            // string is used.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                "instance void " + this.mTrueInheritedClass.Substring(this.mTrueInheritedClass.IndexOf(" ") + 1) + "::.ctor()", mhItem);

            // call each item's instantiation and property methods
            foreach (NamedToolbarItem tbi in mChildren)
            {
                // setup instantiation and set properties
                tbi.EmitInstantiation();
                // Properties are set only after the same child's instantiation has been emitted
                // earlier in this constructor.
                tbi.EmitProperties();

                // for buttons, wire up the event handlers
                if (tbi.Itemtype == NamedToolbarItem.ToolbarItemType.Button)
                {
                    // Event handlers are wired only for buttons; other item types get
                    // instantiation and properties only.
                    tbi.EmitEventSetup();
                }

                // register the new item with the Items member array
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                // Pushes the toolbar's Items collection; the child field is then loaded onto the
                // stack as the argument to Add.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                    "instance class [PresentationFramework] System.Windows.Controls.ItemCollection " + this.mFullName + "::get_Items()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld,
                    tbi.TrueInheritedClass + " " + tbi.FullName, mhItem);
               
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                    "instance int32 [PresentationFramework] System.Windows.Controls.ItemCollection::Add(object)", mhItem);

                // ItemCollection.Add returns the new index as int32, which is discarded here so
                // the stack is empty again after each child.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Pop, mhItem); 
            }

            // if any items have WHEN expressions, activate the timer to poll them
            if (ChildButtonItemHasWhenEvent())
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                // The polling timer is enabled only when at least one button has an enabled-when
                // expression.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                    "instance void [Elmerio.TD.Runtime.Wpf.Windows]Elmerio.TD.Runtime.Windows.SalNamedToolbar::EnableTimer()", mhItem);
            }

            // Closes the body opened by BeginMethod; the textual closing brace must follow it.
            CompilationContext.EmitEngine.EndMethod(ref methodToken);
            CompilationContext.EmitEngine.Add("  } // end of method " + mName + "::.ctor");
            CompilationContext.EmitEngine.Add("");
        }
        private void EmitEnableChildrenMethod()
        {
            int methodToken = 0;
            Datatype dt = Datatype.ObjectNative;
            // A local object array named TD$0$0000 is declared before any child emits its
            // enabled-when code into this method.
            dt.IsArray = true;

            CompilationContext.EmitEngine.Add("  .method public hidebysig virtual ");
            CompilationContext.EmitEngine.Add("            instance void  ResetEnabledChildren() cil managed");
            CompilationContext.EmitEngine.Add("  {");
            CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);

            CompilationContext.EmitEngine.AddLocalVarNamed(dt, "TD" + "$0" + "$0000");

            foreach (ISALDOM item in mChildren)
            {
                // Only button children contribute enabled-when code to ResetEnabledChildren.
                if ((item as NamedToolbarItem).Itemtype == NamedToolbarItem.ToolbarItemType.Button)
                {
                    (item as NamedToolbarItem).EmitEnabledWhenExpression();
                }
            }

            CompilationContext.EmitEngine.EndMethod(ref methodToken);
            CompilationContext.EmitEngine.Add("  }");
        }

        /// <summary>
        /// Check if any child button items have an WHEN_ expression
        /// </summary>
        private bool ChildButtonItemHasWhenEvent()
        {
            foreach (ISALDOM child in mChildren)
            {
                // Stops at the first button with an enabled-when expression; an empty toolbar or
                // one without such buttons yields false.
                if (
                    (child as NamedToolbarItem).Itemtype == NamedToolbarItem.ToolbarItemType.Button &&
                    (child as NamedToolbarItem).HasEnabledWhen
                    )
                {
                    return true; 
                }
            }
            return false; 
        }

        public override void Analyze(AnalyzeScope scope)
        {
            base.Analyze(scope);
        }

        public override void Emit()
        { 
            try
            {                
                // Child field declarations are written inside the class body before the
                // constructor, which loads those fields with ldfld.
                CompilationContext.EmitEngine.Add(".class public auto ansi beforefieldinit " + mFullName);
                CompilationContext.EmitEngine.Add("       extends " + mTrueInheritedClass.Substring(this.mTrueInheritedClass.IndexOf(" ") + 1));
                CompilationContext.EmitEngine.Add("{");

                // emit each child item declaration
                foreach (NamedToolbarItem item in mChildren)
                {
                    item.EmitDeclaration();
                }

                // emit the primary constructor
                EmitConstructor();

                // emit the method that resets the enabled state of the child items
                EmitEnableChildrenMethod();

                // emit the code for button statements only;
                // menus have no code attached to a method

                foreach (NamedToolbarItem item in mChildren)
                {
                    if (item.Itemtype == NamedToolbarItem.ToolbarItemType.Button)
                    {
                        // Only buttons get code emitted; other item types have no method body.
                        item.EmitCode();
                    }
                }

                CompilationContext.EmitEngine.Add("} // end of class " + mFullName);
            }
            catch(EmitException ee)
            {
                // An EmitException is rethrown only at Terminator severity; at any other severity
                // it is swallowed and emission of this class stops.
                if (ee.FailureSeverity == ErrorSeverity.Terminator)
                    throw ee;
            }
            catch
            {
                // Any other exception is recorded as a fatal internal inconsistency against this
                // item and is not rethrown.
                CompilationContext.ErrorEngine.Add(ErrorPhase.Emit, ErrorCode.InternalCompilerInconsistency,
                    ErrorSeverity.Fatal, mhItem, mName);
            }
        }

        public ISymbol ClassSymbol
        {
            get { return null; }
        }

        public Datatype DataType
        {
            get { return Datatype.NamedToolbar; }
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
        }

        public bool FindItem(string itemName, ref string newReference, ref ISymbol foundItem,
            ScopeSwitchList scopeList, bool searchParent)
        {
            // The comparison is case-sensitive; each match builds a new Variable parented to this
            // toolbar's parent, so repeated lookups return distinct objects.
            if (itemName.Equals(BTN_EXPRESSION_VARIABLE))
            {
                Variable enabledWhenResult = new Variable(mParent);
                enabledWhenResult.Name = BTN_EXPRESSION_VARIABLE;
                enabledWhenResult.Type = Datatype.Boolean;
                foundItem = enabledWhenResult;
                return true; 
            }
            // On a miss, newReference and foundItem keep whatever the caller passed in.
            return false;
        }

        public SALContext GetContext()
        {
            return new SALContext(this.mName);
        }

        public string GetResolvedValue()
        {
            return "";
        }

        public bool GetChild(string name, ref ISymbol foundChild)
        {
            return false;
        }

        public bool IsGlobalSymbol
        {
            get { return true; }
        }

        public void LoadArgInfo(ArgInfoList argInfo)
        {
        }

        /// <summary>
        /// Mark this item used
        /// </summary>
        public override void MarkUsed()
        {
            // Only the first call increments the shared used-item counter, so marking the same
            // toolbar twice counts once.
            if (mIsUsed == false)
            {
                mIsUsed = true;
                // add it to the count of things used
                mItemsMarkedUsed++;
            }
        }

        public ISymbol ParentSymbol
        {
            get { return mParent as ISymbol; }
        }

        public ISymbol SideLink
        {
            get { return mSideLink; }
            set
            {
                mSideLink = value;
            }
        }

        public string SymbolName
        {
            get { return mName; }
        }

        public SymbolType SymbolType
        {
            get
            {
                return SymbolType.Toolbar;
            }
        }

        bool IResourceable.HasResource
        {
            get
            {
                // The toolbar reports no resource of its own, yet GenerateResource still forwards
                // to its children.
                return false;
            }
        }

        void IResourceable.EnumerateResources(List<string> resList)
        {
        }

        void IResourceable.GenerateResource(System.Resources.IResourceWriter resWriter, ref bool resFileCreated)
        {
            // Each child that implements IResourceable receives the same writer and the same
            // resFileCreated flag, so whichever child creates the file sets it for the rest.
            foreach (ISALDOM child in mChildren)
            {
                if (child is IResourceable)
                {
                    (child as IResourceable).GenerateResource(resWriter, ref resFileCreated);
                }
            }
        }
    }
}
