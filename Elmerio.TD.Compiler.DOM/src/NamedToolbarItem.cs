/*
 * Models one toolbar entry, either a WPF Button or a Separator, and emits its IL field, its
 * construction, its click wiring, its content and tooltip, and the image resource it uses. Analyze
 * must run first: the Structure pass resolves the picture path and resource name that
 * EmitProperties and the resource methods read, and the Code pass analyzes the optional
 * enabled-when expression. The emit methods build field and method names from mName, mFullName and
 * the parent's full name, so those names must stay in step with SetFullName. EmitCode writes a
 * guarded name_Click handler that calls a name$Click method holding the child code blocks.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Reflection.Emit;

namespace Elmerio.TD.Compiler.DOM
{
    public class NamedToolbarItem : SALDOMBase, ISALDOM, IResourceable
    {
        public enum ToolbarItemType
        {
            Button,
            Separator
        }

    
        #region Private Members

        /// <summary>
        /// Null unless SetEnabledWhen received a non-empty expression. Whether it is set decides if
        /// the delegate field is declared, created and invoked.
        /// </summary>
        CodeLine mEnabledWhen;
        string mPictureFile = "";
        /// <summary>
        /// Absolute picture path, filled in by AnalyzeEmbeddedImage. It stays empty until the
        /// Structure pass has run, which is the condition EnumerateResources checks.
        /// </summary>
        string mQualifiedPictureFile = "";

        ToolbarItemType mItemType;
        
        string mTitle = "";
        string mTooltip;

        /// <summary>
        /// Set only when the picture file exists. It is the resource key both when the image is
        /// written and in the emitted GetObjectAsImage calls.
        /// </summary>
        string mResourceName;
        #endregion

        #region Constructors/Destructors

        public NamedToolbarItem()
            : base()
        {
        }

        public NamedToolbarItem(ISALDOM parent)
            : base(parent)
        {
        }

        #endregion

        #region Overridden properties

        /// <summary>
        /// Reads mItemType, so the item type must be set before this runs. The chosen class string
        /// is used unchanged in field declarations, constructor calls and field references.
        /// </summary>
        internal override void InitializeInheritance()
        {
            mClassWithTrueInheritance = -1;
            if (mItemType == ToolbarItemType.Button)
                mTrueInheritedClass = "class [PresentationFramework]System.Windows.Controls.Button";
            else
                mTrueInheritedClass = "class [PresentationFramework]System.Windows.Controls.Separator";
        }

        #endregion

        #region Overridden methods

        /// <summary>
        /// Only CodeBlock children are accepted; these become the body of the name$Click method in
        /// EmitCode.
        /// </summary>
        protected override bool IsValidChild(ISALDOM newChild)
        {
            if (newChild as CodeBlock != null)
                return true;

            return false;
            
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Wraps the expression as an assignment to btn_prop_temp so it can be analyzed like
        /// ordinary code; only its expression part is emitted later. Only the empty string leaves
        /// mEnabledWhen unset, and a second call replaces the earlier line.
        /// </summary>
        public void SetEnabledWhen(string expression, int hItem)
        {
            if (expression != "")
            {
                mEnabledWhen = new CodeLine(this);
                mEnabledWhen.StatementType = Typhoon.StatementType.Assignment;
                mEnabledWhen.Text = "btn_prop_temp" + " = " + expression;
                mEnabledWhen.hItem = hItem;
            }
        }

        #endregion

        #region Internal methods

        protected override void SetFullName()
        {
            // Example: a parent full name P and an item name Save give P:: followed by the IL-safe
            // form of Save.
            mFullName = mParent.FullName + "::" + Typhoon.Utils.GetILSafeValue(mName);
        }

        private static string EscapeILString(string value)
        {
            if (value == null)
                return value;
            // Backslashes are doubled before quotes are escaped, so the backslash added for a
            // quote is not doubled again. For example, a"b becomes a\"b.
            return value.Replace("\\", "\\\\").Replace("\"", "\\\"");
        }

        void AnalyzeEmbeddedImage()
        {
            //Make sure file can be loaded.
            if (mPictureFile != "")
            {
                // The picture path is taken relative to the application path. If the file is
                // missing, a blocking error is logged and mResourceName stays unset.
                mQualifiedPictureFile = Path.Combine(Application.GetApplication().AppPath , mPictureFile);
                if (!File.Exists(mQualifiedPictureFile))
                {
                    Typhoon.CompilationContext.ErrorEngine.Add(Typhoon.ErrorPhase.Analyze, Typhoon.ErrorCode.ImageFileDoesNotExist, Typhoon.ErrorSeverity.Blocking, mhItem, "");
                    return;
                }

                //Store away the resource name...
                mResourceName = SALImageProperty.CreateResourceName(mQualifiedPictureFile);
            }
        }



        internal void EmitDeclaration()
        {
            // Declared with assembly visibility under the IL-safe item name. Every other emit
            // method loads this field through mFullName.
            Typhoon.CompilationContext.EmitEngine.Add("  .field assembly " + mTrueInheritedClass + " " + Typhoon.Utils.GetILSafeValue(mName));

            ///If there's an isenabledwhen expression, we need to attach a delegate to the button
            ///and invoke that delegate in the OnActivate method.
            if (mItemType == ToolbarItemType.Button)
            {
                if (mEnabledWhen != null)
                {
                    // Extra field for the delegate that EmitInstantiation creates and
                    // EmitEnabledWhenExpression invokes; separators never get one.
                    Typhoon.CompilationContext.EmitEngine.Add("  .field public class [mscorlib]System.Delegate " + Typhoon.Utils.GetILSafeValue(mName + "$Delegate"));
                }
            }

        }

        internal void EmitInstantiation()
        {
            
            // Stack order is this, then the new control; stfld stores the control into the field
            // declared in EmitDeclaration.
            Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void " + mTrueInheritedClass + "::.ctor()", mhItem);
            Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, mTrueInheritedClass + " " + mFullName, mhItem);

            ///Also need to create delegate for isenabledwhen expression
            if (mItemType == ToolbarItemType.Button)
            {
                if (mEnabledWhen != null)
                {
                    //Generate code to setup delegate
                    //Syntax: Delegate.CreateDelegate(typeof(mTrueInheritedClass), bmCallbackToolbarButton, "set_Enabled");
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    // Builds CreateDelegate(typeof(MySetDelegate), button, "set_IsEnabled"). The
                    // delegate type token becomes a Type, the button is the target, and the method
                    // is named by string, so the result is bound to this button's IsEnabled
                    // setter.
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldtoken, "[Elmerio.TD.Runtime.Wpf.Windows]Elmerio.TD.Runtime.Windows.SalNamedToolbar/MySetDelegate", mhItem);
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "class [mscorlib]System.Type [mscorlib]System.Type::GetTypeFromHandle(valuetype [mscorlib]System.RuntimeTypeHandle)", mhItem);
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [PresentationFramework]System.Windows.Controls.Button " + mFullName, mhItem);
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"set_IsEnabled\"", mhItem);
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "class [mscorlib]System.Delegate [mscorlib]System.Delegate::CreateDelegate(class [mscorlib]System.Type, object, string)", mhItem);
                    // The delegate is stored in the field named under the parent's full name,
                    // which is the same field EmitEnabledWhenExpression loads.
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, "class [mscorlib]System.Delegate " + mParent.FullName + "::" + Typhoon.Utils.GetILSafeValue(mName + "$Delegate"), mhItem);
                }
            }
        }

        internal void EmitEventSetup()
        {
            // Pushes the control, then builds a RoutedEventHandler from this and the virtual
            // function pointer of the click handler, and attaches it through add_Click.
            Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);

            Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Dup, mhItem);
            // Drops the last character of mFullName and appends _Click' to form the handler
            // reference. The result has to name the method that EmitCode declares.
            Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldvirtftn, "instance void " + mFullName.Substring(0, mFullName.Length - 1) + "_Click'(object,class [PresentationCore]System.Windows.RoutedEventArgs)", mhItem);
            Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [PresentationCore]System.Windows.RoutedEventHandler::.ctor(object,native int)", mhItem);
            Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + mTrueInheritedClass + "::add_Click(class [PresentationCore]System.Windows.RoutedEventHandler)", mhItem);

        }


        internal void EmitProperties()
        {
            // Separators get no content or tooltip. For buttons, a picture and a title together
            // use the two-argument GetObjectAsImage. A picture alone uses the one-argument form,
            // which returns an Image. Otherwise the title string alone becomes the content.
            if (mItemType == ToolbarItemType.Button)
            {
                // Example: PictureFile save.png with Title Save takes this branch; the same
                // picture with an empty Title takes the next branch.
                if (mPictureFile != "" && mTitle != "")
                {
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [PresentationFramework]System.Windows.Controls.Button " + mFullName, mhItem);
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + mResourceName + "\"", mhItem);
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + EscapeILString(mTitle) + "\"", mhItem);
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "object [Elmerio.TD.Runtime.Wpf.Windows]Elmerio.TD.Runtime.Windows.SalResource::GetObjectAsImage(string, string)", mhItem);
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [PresentationFramework]System.Windows.Controls.Button::set_Content(object)", mhItem);
                    
                }
                else if (mPictureFile != "")
                {
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [PresentationFramework]System.Windows.Controls.Button " + mFullName, mhItem);
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + mResourceName + "\"", mhItem);
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "class [PresentationFramework]System.Windows.Controls.Image [Elmerio.TD.Runtime.Wpf.Windows]Elmerio.TD.Runtime.Windows.SalResource::GetObjectAsImage(string)", mhItem);
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [PresentationFramework]System.Windows.Controls.Button::set_Content(object)", mhItem);
                }
                else
                {
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [PresentationFramework]System.Windows.Controls.Button " + mFullName, mhItem);
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + EscapeILString(mTitle) + "\"", mhItem);
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [PresentationFramework]System.Windows.Controls.Button::set_Content(object)", mhItem);
                }

                //Set tool tip
                if (mTooltip != "")
                {
                    // Only an empty tooltip is skipped. The text set through StatusText is escaped
                    // the same way as the title.
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [PresentationFramework]System.Windows.Controls.Button " + mFullName, mhItem);
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + EscapeILString(mTooltip) + "\"", mhItem);
                    Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [PresentationFramework]System.Windows.Controls.Button::set_ToolTip(object)", mhItem);
                }
            }
        }

        internal void EmitCode()
        {
            // Counters are to be used with EndMethod routine
            int lineNumber = 0;
            
            //Generate the click event handler for this button, wrapped in a try/catch block.

            //private void MyToolbar_MyToolbar1_Click(object sender, RoutedEventArgs ea)
            Typhoon.CompilationContext.EmitEngine.Add("  .method family instance void  " + Typhoon.Utils.GetILSafeValue(mName + "_Click") + "(object sender, class [PresentationCore]System.Windows.RoutedEventArgs ea) cil managed");
            Typhoon.CompilationContext.EmitEngine.Add("  {");
            Typhoon.CompilationContext.EmitEngine.Add("    .maxstack  40");

            // This will add .locals init (< localName > i, < localName > e, < localName > a) to method header 
            Typhoon.CompilationContext.EmitEngine.BeginMethod(Typhoon.Datatype.NoneVoid, mhItem);

            //Add corresponding try-catch handler to the click event handler this calls
            Typhoon.CompilationContext.EmitEngine.BeginTry(mhItem);

            //    mTB_smMenu_mTool(this);
            Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            // The wrapper only calls name$Click on this. The user code lives in that second
            // method, so the try/catch surrounds all of it.
            Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void " + mParent.FullName + "::" + Typhoon.Utils.GetILSafeValue(mName + "$Click") + "()", mhItem);

            // A SalQuitException ends the application through AppQuit. It is caught before the
            // general handler so it is not reported as an error.
            Typhoon.CompilationContext.EmitEngine.BeginCatch("[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.Flat.SalQuitException", mhItem);
            Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "void " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalManagedForm::AppQuit()", 0);

            // Any other exception is passed to ProcessException through local e, and then
            // SignalNetError is called; the exception is not rethrown.
            Typhoon.CompilationContext.EmitEngine.BeginCatch(mhItem);
            //			Sal::ProcessException( e );
            Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, "e", mhItem);
            Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "void [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.Flat.Sal::ProcessException(class[mscorlib]System.Exception)", mhItem);
            //          Sal::SignalNetError();
            Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "void [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.Flat.Sal::SignalNetError()", mhItem);

            Typhoon.CompilationContext.EmitEngine.EndTryCatch(mhItem);

            // lineNumber is passed by ref to both EndMethod calls, so the count carries over from
            // the wrapper into the second method.
            Typhoon.CompilationContext.EmitEngine.EndMethod(ref lineNumber);

            Typhoon.CompilationContext.EmitEngine.Add("  }");

            
            //Now emit the actual click event handler (after AnalyzeSourceCode has added SAL statements)
            //private void mTB_smMenu_mTool(object sender, RoutedEventArgs ea)
            Typhoon.CompilationContext.EmitEngine.Add("  .method family instance void  " + Typhoon.Utils.GetILSafeValue(mName + "$Click") + "() cil managed");
            Typhoon.CompilationContext.EmitEngine.Add("  {");
            Typhoon.CompilationContext.EmitEngine.Add("    .maxstack  40");

            // This will add .locals init (< localName > i) to method header 
            Typhoon.CompilationContext.EmitEngine.BeginMethod(Typhoon.Datatype.NoneVoid, mhItem);

            // Emit all the child statements.
            foreach (ISALDOM item in mChildren)
                if (item as CodeBlock != null)
                    item.Emit();

            Typhoon.CompilationContext.EmitEngine.EndMethod(ref lineNumber);

            Typhoon.CompilationContext.EmitEngine.Add("  }");

        }

        internal void EmitEnabledWhenExpression()
        {
            if (mEnabledWhen != null)
            {
                //Use the dispatcher to invoke the Set_IsEnabled delegeate
                Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [PresentationFramework]System.Windows.Controls.Button " + mFullName, mhItem);
                Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [WindowsBase]System.Windows.Threading.Dispatcher [WindowsBase]System.Windows.Threading.DispatcherObject::get_Dispatcher()", mhItem);
                Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [mscorlib]System.Delegate " + mParent.FullName + "::" + Typhoon.Utils.GetILSafeValue(mName + "$Delegate"), mhItem);
                Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_1, mhItem);
                Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newarr, "[mscorlib]System.Object", mhItem);
                // The one-element argument array is kept in local slot 0 of whatever method is
                // being emitted, then reloaded so the boxed Boolean can be stored at index 0.
                Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc_0, mhItem);
                Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_0, mhItem);
                Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
                // The expression value is emitted onto the stack and boxed as Boolean. This gives
                // Dispatcher.Invoke(delegate, new object[] { value }), which runs the IsEnabled
                // setter on the button's dispatcher.
                mEnabledWhen.CodeLineExpression.Emit(false);
                Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Box, "[mscorlib]System.Boolean", mhItem);
                Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stelem_Ref, mhItem);
                Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_0, mhItem);
                Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance object [WindowsBase]System.Windows.Threading.Dispatcher::Invoke(class [mscorlib]System.Delegate,object[])", mhItem);
                //Ignore the result of the invocation.
                Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Pop, mhItem);
            }

        }
        #endregion

        #region public Properties

        //No Datatype for a toolbar item.
        public ToolbarItemType Itemtype
        {
            get { return mItemType; }
            set { mItemType = value; }
        }

        public string PictureFile
        {
            get { return mPictureFile; }
            set { mPictureFile = value; }
        }

        public string StatusText
        {
            get { return mTooltip; }
            set { mTooltip = value; }
        }

        public string Title
        {
            get { return mTitle; }
            set { mTitle = value; }
        }

        internal bool HasEnabledWhen { get { return mEnabledWhen != null; } }
        #endregion

        #region Analyze and Emit

        /// <summary>
        /// The picture is checked in the Structure pass; the enabled-when expression is analyzed
        /// only in the Code pass.
        /// </summary>
        public override void Analyze(AnalyzeScope scope)
        {
            // The two passes are handled separately, and base.Analyze runs afterwards for every
            // scope.
            if (scope == AnalyzeScope.Structure)
                AnalyzeEmbeddedImage();

            else if (scope == AnalyzeScope.Code && mEnabledWhen != null)
                mEnabledWhen.Analyze(scope);


            base.Analyze(scope);

        }

        #endregion

        #region IResourceable Members

        bool IResourceable.HasResource
        {
            // Based on the raw picture name, so it is true even before Analyze runs or when the
            // file was missing.
            get { return mPictureFile != ""; }
        }

        void IResourceable.EnumerateResources(List<string> resList)
        {
            // Uses the qualified path, so only analyzed items contribute, and each path is added
            // only once.
            if (mQualifiedPictureFile != "")
                if (!resList.Contains(mQualifiedPictureFile))
                    resList.Add(mQualifiedPictureFile);
        }

        void IResourceable.GenerateResource(System.Resources.IResourceWriter resWriter, ref bool resFileCreated)
        {
            if (mPictureFile != "")
            {
                // Files ending in .ICO, in any letter case, are stored as Icon objects; all other
                // files are loaded as Image. Both are stored under mResourceName.
                if (mPictureFile.EndsWith(".ICO", StringComparison.OrdinalIgnoreCase))
        		{
                    System.Drawing.Icon ic = new System.Drawing.Icon(mQualifiedPictureFile);
			        resWriter.AddResource(mResourceName, ic);
                    ic = null;
                }
                else
                {
                    System.Drawing.Image im = System.Drawing.Image.FromFile(mQualifiedPictureFile);
                    resWriter.AddResource(mResourceName, im);
                    im = null;
                }

                // Set only when this item wrote a resource; children may also set it through the
                // same ref argument.
                resFileCreated = true;
            }

            //Need to enumerate resources on children.
            foreach (ISALDOM child in mChildren)
            {
                if (child is IResourceable)
                {
                    (child as IResourceable).GenerateResource(resWriter, ref resFileCreated);
                }
            }
        }

        #endregion
    }
}
