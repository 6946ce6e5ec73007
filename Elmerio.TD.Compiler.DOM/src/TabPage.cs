/*
 * Models a tab page in the compiler's DOM and tracks the controls it hosts by name.
 * ScanForContainership matches those names against the children of the page's grandparent: it
 * claims controls that are free, records controls another tab already holds, and reports names it
 * cannot find. LoadEmbeddedLinks binds a page that has a nonzero child reference key to a child of
 * its first base class symbol, and may replace the page's full name. The resolved hosted controls
 * then feed Save, the IL that adds each control to the page's Controls collection, and the XAML
 * Canvas. The IL emitters depend on mFullName, which the Name setter or LoadEmbeddedLinks sets
 * beforehand.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Elmerio.TD.Compiler.Typhoon;
using System.IO;

namespace Elmerio.TD.Compiler.DOM
{
    public class TabPage : GUIBase, ISALDOM, IResourceable
    {

        /// <summary>
        /// Raw control names this page should host; ScanForContainership resolves them into
        /// mHostedControlRefs.
        /// </summary>
        private List<String> mHostedControls = new List<String>();
        /// <summary>
        /// Only the controls this page actually claimed, so controls held by another tab are never
        /// added here.
        /// </summary>
        private SALDOMList mHostedControlRefs = new SALDOMList();
        /// <summary>
        /// Names of matched controls that were already on another tab; EmitXamlProperties joins
        /// them into the ControlNames attribute.
        /// </summary>
        private List<String> mExternalHostedControls = new List<String>();
        /// <summary>
        /// Names that matched no candidate; each one also raised a BAD_TAB_REFERENCE error.
        /// </summary>
        private List<String> mBadHostedControls = new List<String>();
        /// <summary>
        /// Zero means the page is not embedded; LoadEmbeddedLinks and Analyze both branch on this
        /// value.
        /// </summary>
        private int mClassChildRefKey = 0;
        /// <summary>
        /// Only read by Save, which writes it as ChildKey.
        /// </summary>
        private int mClassChildKey = 0;
        private string mDisplayForm = "";

        public string DisplayForm
        {
            get
            {
                return mDisplayForm;
            }
            set
            {
                mDisplayForm = value;
            }
        }

        /// <summary>
        /// Returns the backing list itself, so names callers add here are the ones
        /// ScanForContainership later looks up.
        /// </summary>
        public IList<String> HostedControls
        {
            get
            {
                return mHostedControls;
            }
        }

        public SALDOMList HostedControlRefs
        {
            get
            {
                return mHostedControlRefs;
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
        /// <summary>
        /// Both constructors set the same type and non-symbol flag, and keep the property set's
        /// ParentType equal to mType.
        /// </summary>
        public TabPage()
        {
            mType = Typhoon.Datatype.TabPage;
            mIsSymbol = false;
            mProperties.ParentType = mType;
        }

        public TabPage(ISALDOM parent) :
            base(parent)
        {
            mType = Typhoon.Datatype.TabPage;
            mIsSymbol = false;
            mProperties.ParentType = mType;
        }

        internal override void LoadEmbeddedLinks()
        {
            ISALDOM findChild = null;

            try
            {
                if (mClassChildRefKey != 0)
                {
                    mIsEmbedded = true;
                    // Does this child reference from the Class Instance?
                    Typhoon.ISymbol symbol;
                    // If mBaseClasses is empty this index throws, and the general catch below
                    // turns that into a SYSTEM_EXCEPTION error.
                    if (CompilationContext.SymbolTable.FindItem(mBaseClasses[0], out symbol))
                    {  // Bind to the current one on the instance
                        // The two lookups differ only in the last flag. A hit on the first sets
                        // mEmbeddedSource; the second decides between dropping the base class and
                        // raising EMBEDDED_CONTROL_NOT_FOUND.
                        if ((symbol as GUIBase).FindEmbeddedChild(mClassChildRefKey, ref findChild, false))
                        {
                            mEmbeddedSource = findChild;
                        }
                        if ((symbol as GUIBase).FindEmbeddedChild(mClassChildRefKey, ref findChild, true))
                        {
                            // Remove this as a BaseClass - it is actually embedded.
                            mBaseClasses.Clear();
                            // From here on, the Ldfld and Stfld operands built from mFullName
                            // address the found child's field.
                            mFullName = findChild.FullName;
                        }
                        else
                        {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.ResolveSymbols, ErrorCode.EMBEDDED_CONTROL_NOT_FOUND, ErrorSeverity.Error, mhItem, mName);
                        }
                    }
                    else
                    {
                        CompilationContext.ErrorEngine.Add(ErrorPhase.ResolveSymbols, ErrorCode.UNDEFINED_SYMBOLS, ErrorSeverity.Error, mhItem, mBaseClasses[0]);
                    }
                }

                // Runs for every page, embedded or not, even after an error was recorded above.
                base.LoadEmbeddedLinks();
            }
            catch (Typhoon.LoadException loadException)
            {
                // Only fatal load failures leave this method; non-fatal ones are dropped here
                // without adding another error.
                if (loadException.FailureSeverity == ErrorSeverity.Fatal)
                {
                    throw;
                }
            }
            catch (Exception)
            {
                // Any other exception is logged against this page, and loading goes on.
                CompilationContext.ErrorEngine.Add(ErrorPhase.ResolveSymbols, ErrorCode.SYSTEM_EXCEPTION, ErrorSeverity.Error, mhItem, mName);
            }

        }

        public override string Name
        {
            get
            {
                return mName;
            }

            set
            {
                // Spaces become underscores before the full name is rebuilt, so "Page One" becomes
                // "Page_One" in every emitted name.
                mName = value.Replace(" ", "_");
                SetFullName();
            }
        }

        internal override void ScanForContainership()
        {
            bool found;
            // Candidates are the children of the parent's parent, that is, the siblings of the tab
            // control that owns this page.
            SALDOMList candidates = mParent.Parent.Children;
            // The inner loop has no break, so a name that matches several controls handles each of
            // them. Because IsOnTab is set first come, first served, the order in which pages are
            // scanned decides which tab owns a shared control.
            foreach (String reqControlName in mHostedControls)
            {
                found = false;
                foreach (ISALDOM candidate in candidates)
                {
                    Control candiateControl = candidate as Control;
                    if (candiateControl != null && candidate.Name == reqControlName)
                    {
                        found = true;
                        if (candiateControl.IsOnTab)
                        {  // claimed by another tab
                            mExternalHostedControls.Add(candiateControl.Name);
                        }
                        else
                        {
                            //This control becomes a child of the canvas home, but has its Xaml 
                            // moved to a different parent.
                            candiateControl.IsOnTab = true;
                            // The control's position is emitted relative to the owning tab
                            // control; the cast yields null when the parent is not a Control.
                            candiateControl.EmitRelativePosition = true;
                            candiateControl.RelativePositionControl = mParent as Control;
                            mHostedControlRefs.Add(candidate);
                        }
                    }
                }
                if (!found)
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.PreAnalysis, ErrorCode.BAD_TAB_REFERENCE, ErrorSeverity.Error, mhItem, reqControlName);
                    mBadHostedControls.Add(reqControlName);
                }
            }

        }

        /// <summary>
        /// Writes the page's attributes, then properties, base classes, display form, resolved
        /// hosted controls and children in that order. Names that did not resolve are not saved.
        /// </summary>
        internal override void Save(System.IO.StreamWriter saveFile)
        {
            saveFile.WriteLine("<TabPage name=\"" + mName + "\" ChildKey=\"" + mClassChildKey + "\" ChildRefKey=\"" + mClassChildRefKey + "\" >");
            mProperties.Save(saveFile);
            if (mClasses.Count != 0)
            {
                saveFile.WriteLine("<BaseClasses>");
                foreach (Typhoon.ISymbol sym in mClasses)
                {
                    saveFile.WriteLine("<Class name=\"" + sym.SymbolName + "\"/>");
                }
                saveFile.WriteLine("</BaseClasses>");
            }
            if (mDisplayForm.Length != 0)
            {
                saveFile.WriteLine("<PageDisplayForm name=\"" + mDisplayForm + "\"/>");

            }

            if (mHostedControlRefs.Count != 0)
            {
                saveFile.WriteLine("<HostedControls>");
                foreach (ISALDOM control in mHostedControlRefs)
                {
                    saveFile.WriteLine("<Control name=\"" + control.Name + "\"/>");
                }
                saveFile.WriteLine("</HostedControls>");
            }

            foreach (SALDOMBase child in mChildren)
            {
                child.Save(saveFile);
            }


            saveFile.WriteLine("</TabPage>");
        }

        public void EmitDeclaration()
        {
            if (mParent is GUIClass)
            {
                // Inside a class the field is named after the page alone. Otherwise it is
                // prefixed, so parent "tabMain" and page "Page_One" give field "tabMain_Page_One".
                CompilationContext.EmitEngine.Add("  .field public " + mTrueInheritedClass + " " + Utils.GetILSafeValue(mName));
            }
            else
            {
                CompilationContext.EmitEngine.Add("  .field public " + mTrueInheritedClass + " " + Utils.GetILSafeValue(mParent.Name + "_" + mName));
            }
        }

        public void EmitInstantiation()
        {
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
            // Keeps the text after the first space of the type string, so "class Foo" becomes
            // "Foo". With no space, IndexOf returns -1 and the whole string is kept.
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Newobj, "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::.ctor()", mhItem);
            // The Ldarg_0 pushed first is the target object, so Stfld stores the new instance into
            // this object's field.
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Stfld, mTrueInheritedClass + " " + mFullName, mhItem);
        }

        public void EmitProperties()
        {
            if (!mIsEmbedded)
            {  // Name not needed for embedded, which has key name already imbedded.
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
                // The runtime name is parent plus "_" plus page, which matches the non-class field
                // name and the XAML x:Name.
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldstr, "\"" + mParent.Name + "_" + mName + "\"", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.Control::set_Name(string)", mhItem);
            }

            // ChildWindow is set only when a grandparent exists, it is not a GUIClass, and a
            // display form was given.
            if (mParent.Parent != null && !(mParent.Parent is GUIClass) && mDisplayForm != "")
            {  // Form Type
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldstr, "\"" + mDisplayForm + "\"", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance void " + Typhoon.Datatype.TabPage.ToILString("", false) + "::set_ChildWindow(string)", mhItem);
            }

            //Properties
            mProperties.Emit(this);

            if (mParent.Parent != null && !(mParent.Parent is GUIClass))
            {  // Class building takes care of containership and the instantiate for embedded controls.
                foreach (Control hosted in mHostedControlRefs)
                {
                    // Container
                    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
                    // When the embedded source sits directly under a class, the page field is read
                    // through the parent's field, giving a this.parent.page load chain.
                    if (mIsEmbedded && mEmbeddedSource.Parent is GUIClass)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldfld, mParent.TrueInheritedClass + " " + mParent.FullName, mhItem);
                    }
                    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance class [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection [System.Windows.Forms]System.Windows.Forms.Control::get_Controls()", mhItem);
                    // Child
                    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldfld, hosted.TrueInheritedClass + " " + hosted.FullName, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection::Add(class [System.Windows.Forms]System.Windows.Forms.Control)", mhItem);
                }
            }
        }

        /// <summary>
        /// For a Control parent with full name "X::'tabMain'" and page "Page_One", the part before
        /// "::" is kept. The member part loses its quotes and has "_Page_One" appended before
        /// GetILSafeValue, giving "X::" plus the safe form of "tabMain_Page_One".
        /// </summary>
        protected override void SetFullName()
        {
            if (mParent is Control)
            {
                mFullName = mParent.FullName.Substring(0, mParent.FullName.IndexOf("::")) + "::" + Utils.GetILSafeValue(mParent.FullName.Substring(mParent.FullName.IndexOf("::") + 2).Replace("'", "") + "_" + mName);
            }
            else
            {
                // Any other parent simply gets the page's safe name appended after "::".
                mFullName = mParent.FullName + "::" + Utils.GetILSafeValue(mName);
            }
        }

        public override string ToString()
        {
            return "Tab page DOM object: " + mParent.Name + "->" + mName;
        }

        public override void Analyze(AnalyzeScope scope)
        {
            // Structure-scope work runs only once per scope value passed in; every scope still
            // reaches base.Analyze below.
            if (scope == AnalyzeScope.Structure)
            {
                //Properties
                if (!mProperties.IsDefined(PropertyType.Title))
                {
                    // A page with no Title gets its own name as the title.
                    mProperties.Add(PropertyType.Title, mName);
                }

                // Base classes are allowed only on embedded pages, that is, pages with a nonzero
                // child reference key.
                if (mBaseClasses.Count > 0 && mClassChildRefKey == 0)
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.PreAnalysis, ErrorCode.TAB_PAGE_BASE_CLASSED, ErrorSeverity.Error, mhItem, mBaseClasses[0]);
                }

                // Try to have the localizer get all the strings.
                mProperties.Convert(this);
            }

            base.Analyze(scope);
        }


        protected override void EmitXamlProperties()
        {
            // Must match the runtime name set in EmitProperties, which is parent plus "_" plus
            // page.
            XamlEngine.Instance.Writer.WriteAttributeString("x:Name", mParent.Name + "_" + mName);
            XamlEngine.Instance.Writer.WriteAttributeString("NameInApp", mName);
            mProperties.Emit(this);
            // Written even when mDisplayForm is empty, unlike the IL path, which skips an empty
            // form.
            XamlEngine.Instance.Writer.WriteAttributeString("ChildWindow", mDisplayForm);
            if (mExternalHostedControls.Count > 0)
            {
                System.Text.StringBuilder sb = new System.Text.StringBuilder();
                // Names are joined with semicolons and no trailing separator, so ["btnA","btnB"]
                // gives "btnA;btnB".
                foreach (string hostName in mExternalHostedControls)
                {
                    if (sb.Length != 0)
                    {
                        sb.Append(';');
                    }
                    sb.Append(hostName);
                }
                XamlEngine.Instance.Writer.WriteAttributeString("ControlNames", sb.ToString());
            }

        }
        /// <summary>
        /// Hosted controls are written inside a Canvas element, and wpfControlList is passed
        /// through to each one unchanged.
        /// </summary>
        protected override void EmitXamlControlChildren(List<ISALDOM> wpfControlList)
        {
            List<string> doneKids = new List<string>();
            XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
            XamlEngine.Instance.Writer.WriteStartElement("Canvas");
            XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
            // The guard tests the raw name list, but the loop walks the resolved references.
            if (mHostedControls.Count > 0)
            {
                foreach (ISALDOM candidate in mHostedControlRefs)
                {
                    if (candidate is Control)
                    {
                        // doneKids skips a control name already written, so a control matched
                        // twice appears only once in the Canvas.
                        if (!doneKids.Contains(candidate.Name))
                        {
                            (candidate as Control).EmitXaml(wpfControlList);
                            doneKids.Add(candidate.Name);
                        }
                    }
                    else
                    {
                        // Any resolved entry that is not a Control stops XAML output with an
                        // exception.
                        throw new NotSupportedException();
                    }
                }
            }
            XamlEngine.Instance.Writer.WriteEndElement();//</Canvas>
            XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
        }

        /// <summary>
        /// Does nothing here; subclasses can override it.
        /// </summary>
        public virtual void WriteChildrenWithoutContainer()
        {
        }

        /// <summary>
        /// Always returns true here; subclasses can override it.
        /// </summary>
        public virtual bool HasChildControl()
        {
            return true;
        }
    }
}
