/*
 * Models one item of a menu tree and turns it into IL and XAML for either a Windows Forms or a WPF
 * target. The loader sets an item's flags and then its Name, and the name setter uses those flags
 * to choose a separator, instance or ordinary naming rule and to compute FullName.
 * InitializeInheritance then picks the runtime base type, Analyze resolves the picture and the
 * When expressions, and Emit writes the click and popup handlers. A named menu emits its own class
 * twice, once as a menu and once as a context menu with a "$Cxt" suffix. Its descendants become
 * fields of that class, and a generated SetupMenuItems method creates, configures and links them.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// Represents a menu item at any level of the menu hierarchy
	/// A hierarchy of TDMenu objects is stored in a MenuBar.
    /// </summary>
    /// <seealso cref="MenuBar"/>
	public class Menu : XamlBase, ISALDOM, IMenuSymbol, ISymbol, IResourceable
	{
        /// <summary>
        /// Name of the Boolean target that Enabled When and Checked When text is assigned to.
        /// FindItem answers this name with a temporary Boolean variable, so the expression can be
        /// analyzed as an ordinary assignment.
        /// </summary>
        private const string MENU_EXPRESSION_VARIABLE = "menu_prop_temp";

		/// <summary>
		/// Symbol stored and returned through SideLink; nothing else in this class reads it.
		/// </summary>
		ISymbol mSideLink;
        private bool mIsPopup;
		private bool mIsNamedMenu = false;
		private bool mIsNamedMenuInstance = false;
        private string mKeyboardAccelerator;
        /// <summary>
        /// Set by InitializeInheritance together with mEventArgsType, so every emit method that
        /// builds handler signatures needs that call to have run first.
        /// </summary>
        private string mEventHandlerType;
        private string mEventArgsType;
        private string mTitle = "";
        private string mPictureFile = "";
        /// <summary>
        /// Path resolved by AnalyzeEmbeddedImage, either relative to the application directory or
        /// found by a search. Resource enumeration and resource generation use this path.
        /// </summary>
        private string mQualifiedPictureFile = "";
        /// <summary>
        /// Resource name computed from the qualified picture path by AnalyzeEmbeddedImage. It stays
        /// unset when no picture is given or the file cannot be found.
        /// </summary>
        private string mResourceName;
        private CodeLine mEnabledWhen;
        private CodeLine mCheckedWhen;
        /// <summary>
        /// Shared by every Menu object rather than kept per menu bar. Each separator named through
        /// the Name setter takes the current value and then increments it, so separators get
        /// _menuSep_0, _menuSep_1 and so on.
        /// </summary>
        private static int mSepCounter = 0;
        private bool mIsSeparator = false;
        /// <summary>
        /// Set by EmitNamedMenuClass to the pass being emitted. Child items read it through
        /// GetRootParent to choose the context-menu form of their popup handler.
        /// </summary>
        private bool mIsNamedCtxMenu;
        private bool mIsWindowsMenu;
        /// <summary>
        /// Static flag that is true only while Emit runs the context-menu pass of a named menu.
        /// FullName reads it to add the $Cxt suffix.
        /// </summary>
        private static bool mEmitAsContext = false;

        #region instantiation

        /// <summary>
        /// Constructor used when loading from IdlSource
        /// </summary>
        public Menu()
		{
		}

		/// <summary>
		/// Constructor called as result of a user adding a new Menu from the MenuDesigner
		/// </summary>
		/// <param name="parent"></param>
		public Menu(ISALDOM parent) : base(parent)
		{
		}

		/// <summary>
		/// AddChild override for case of adding separator, we want to prevent
		/// the case of back to back separators and the last child as a separator
		/// </summary>
		/// <param name="newChild"></param>
		public override void AddChild(ISALDOM newChild)
		{
			// A separator is dropped, without an error, when the current last child is already a
			// separator. Any other child, and a separator that follows a non-separator or goes
			// into an empty list, is passed on to the base class.
			if (newChild is Menu && (newChild as Menu).IsSeparator)
			{
                ISALDOM lastChild = null;
                if (mChildren.Count > 0)
                {
                    lastChild = mChildren[mChildren.Count - 1];
                }
                if (((lastChild is Menu) && ((lastChild as Menu).IsSeparator)))
                {
                    return;
                }
            
                base.AddChild(newChild);
			}
			else
			{
				base.AddChild(newChild);
			}
		}

        #endregion instantiation

        #region properties

        /// <summary>
        /// Gets or sets whether this item is a named menu definition.
        /// </summary>
        public bool IsNamedMenu
        {
            get { return mIsNamedMenu; }
            set
            {
                mIsNamedMenu = value;
                // The symbol flag is set only when the parent is already the Application, so the
                // parent must be assigned before this flag. A named menu under a form does not
                // become a symbol here.
                if (mIsNamedMenu && mParent is Application)
                {
                    mIsSymbol = true;
                }
            }
        }

        /// <summary>
        /// Gets or sets whether this item is an instance of a named menu.
        /// </summary>
        public bool IsNamedMenuInstance
        {
            get { return mIsNamedMenuInstance; }
            set { mIsNamedMenuInstance = value; }
        }

        /// <summary>
        /// Gets or sets whether this item is the windows menu.
        /// </summary>
        public bool IsWindowsMenu
        {
            get { return mIsWindowsMenu; }
            set { mIsWindowsMenu = value; }
        }

        /// <summary>
        /// Gets or sets the 'checked when' code line.
        /// </summary>
        public CodeLine CheckedWhen
        {
            get { return mCheckedWhen; }
            set { mCheckedWhen = value; }
        }

        /// <summary>
        /// Gets or sets the 'enabled when' code line.
        /// </summary>
        public CodeLine EnabledWhen
        {
            get { return mEnabledWhen; }
            set { mEnabledWhen = value; }
        }

        /// <summary>
        /// Gets or sets whether this item is a popup menu.
        /// </summary>
        public bool IsPopup
        {
            get { return mIsPopup; }
            set { mIsPopup = value; }
        }

        /// <summary>
        /// Gets or sets whether this item is a separator.
        /// </summary>
        public bool IsSeparator
        {
            get { return mIsSeparator; }
            set { mIsSeparator = value; }
        }

        /// <summary>
        /// Gets or sets the keyboard accelerator text.
        /// </summary>
        public string KeyboardAccelerator
        {
            get { return mKeyboardAccelerator; }
            set { mKeyboardAccelerator = value; }
        }

		/// <summary>
		/// Inheritance must be set in Analyze because the named menu
		/// may not exist at load time.
		/// </summary>
		internal override void InitializeInheritance()
		{
			// mTrueInheritedClass always has the form "class " followed by a type reference. Emit
			// code strips everything up to the first space when it needs the bare type for a call
			// signature, and uses the whole string in field signatures.
			try
			{
                // An instance inherits from the class generated for its named menu. The code looks
                // first for a menu defined on the parent form, then on the grandparent form, and
                // otherwise uses the application-level class. Example: namespace App, form Form1
                // and base Edit give "class App.Form1_Edit".
                if (mIsNamedMenuInstance)
                {
					if (mParent is FormBase && (mParent as FormBase).HasNamedMenu(mBaseClasses[0]))
					{
						mTrueInheritedClass = "class " + Application.Namespace + "." + mParent.Name + "_" + mBaseClasses[0];
					}
					else if ((mParent.Parent != null) && (mParent.Parent is FormBase) && (mParent.Parent as FormBase).HasNamedMenu(mBaseClasses[0]))
					{
						mTrueInheritedClass = "class " + Application.Namespace + "." + mParent.Parent.Name + "_" + mBaseClasses[0];
					}
					else
					{
						mTrueInheritedClass = "class " + Application.Namespace + "." + mBaseClasses[0];
					}
                }
                else if (CompilationContext.CompileTarget == CompileTarget.CSharp)
                {
                    if (mIsSeparator)
                    {
                        mTrueInheritedClass = "class [System.Windows.Forms]System.Windows.Forms.ToolStripSeparator";
                    }
                    else
                    {
                        mTrueInheritedClass = "class [Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.ImageMenuItem";
                    }
                }
                else
                {
                    if (mIsSeparator)
                    {
                        mTrueInheritedClass = "class [PresentationFramework]System.Windows.Controls.Separator";
                    }
                    else
                    {
                        mTrueInheritedClass = "class [Elmerio.TD.Runtime.Wpf.Emulation]Elmerio.TD.Runtime.Wpf.Emulation.ImageMenuItem";
                    }
                }

                // Event types follow the target: EventHandler and EventArgs for Windows Forms,
                // RoutedEventHandler and RoutedEventArgs for WPF. The Click and Popup handlers and
                // their delegates are declared with these types.
                mEventHandlerType = CompilationContext.CompileTarget == CompileTarget.CSharp ?
                    "[mscorlib]System.EventHandler" : "[PresentationCore]System.Windows.RoutedEventHandler";

                mEventArgsType = CompilationContext.CompileTarget == CompileTarget.CSharp ?
                    "[mscorlib]System.EventArgs" : "[PresentationCore]System.Windows.RoutedEventArgs";

				// The recursion reaches every descendant menu. Each child has its own try, so a
				// non-fatal failure is handled in that child and its siblings are still processed.
				foreach (SALDOMBase c in mChildren)
				{
                    if (c is Menu)
                    {
                        (c as Menu).InitializeInheritance();
                    }
				}
			}
			catch (LoadException loadExcp)
			{
				// A fatal LoadException is rethrown and stops loading. A non-fatal one is
				// swallowed without a report, while any other exception becomes a recoverable
				// InitInheritErrNC error.
				if (loadExcp.FailureSeverity == ErrorSeverity.Fatal)
				{
					throw loadExcp;
				}
			}
			catch (Exception)
			{
				CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.InitInheritErrNC, ErrorSeverity.Recoverable, mhItem, mName);
			}
		}

        public override void LoadClassLinks()
        {
        }

		/// <summary>
		/// Implementation of ISALDOM interface
		/// With user's input we parse the name and set it in native form
		/// </summary>
		public override string Name
		{
			get { return base.Name; }

			set
			{
				// IsNamedMenuInstance, IsSeparator and IsNamedMenu must be set before Name,
				// because the setter picks its naming rule from them and then computes FullName.
				mName = value;

                // Example: an instance named Edit records Edit as its base class, which
                // InitializeInheritance reads as mBaseClasses[0], and is renamed namedMenu_Edit.
                if (mIsNamedMenuInstance)
                {
                    mBaseClasses.Add(mName);
                    mName = "namedMenu_" + mName;
                }
                else if (mIsSeparator)
                {
                    // The given name is discarded for separators; the shared counter makes each
                    // separator name unique.
                    mName = "_menuSep_" + mSepCounter;
                    mSepCounter++;
                }
                else if (!mIsNamedMenu)
                {
                    // A named menu keeps its name unchanged. An ordinary item is parsed, which
                    // also sets Title and requires the parent to be set already.
                    ParseName();
                }

				SetFullName();
            }
		}

        /// <summary>
        /// Gets or sets the picture file shown with the menu item.
        /// </summary>
        public string PictureFile
        {
            get { return mPictureFile; }
            set { mPictureFile = value; }
        }

        /// <summary>
        /// Gets or sets the menu title.
        /// </summary>
        public string Title
        {
            get { return mTitle; }
            set
            {
                mTitle = value;
                // Ampersands become underscores here only for named menus, and only if IsNamedMenu
                // was set before Title. Ordinary items get the same replacement through ParseName.
                if (mIsNamedMenu && mTitle.Contains("&"))
                {
                    mTitle = mTitle.Replace("&", "_");
                }
            }
        }

        /// <summary>
        /// Gets or sets the status bar text of the menu item.
        /// </summary>
        public string StatusText { get; set; }

		/// <summary>		
		/// Sets up the native FullName for this object
		/// </summary>
        protected override void SetFullName()
        {
            // A named menu is emitted as a class, so its full name is a quoted,
            // namespace-qualified class name. Any other item is a field, named as root class, then
            // "::", then the field name.
            if (mIsNamedMenu)
            {
                if (mParent is Application)
                {
                    // Example: namespace "App" and name "Edit" give "'App'.'Edit'".
                    mFullName = "'" + Application.Namespace + "'." + Utils.GetILSafeValue(mName);
                }
                else
                {
                    // Example: parent full name 'App'.'Form1' and name Edit give
                    // 'App'.'Form1'_Edit. Removing the quotes gives App.Form1_Edit, and splitting
                    // at the first dot gives 'App'.'Form1_Edit'.
                    mFullName = mParent.FullName + "_" + mName;

					mFullName = mFullName.Replace("'", "");
					// The name is split at its first dot and both parts are quoted, so this
					// needs a dot in the parent's full name.
					mFullName = "'" + mFullName.Substring(0, mFullName.IndexOf(".")) + "'." + Utils.GetILSafeValue(mFullName.Substring(mFullName.IndexOf(".") + 1));
                }
			}
			else
			{
				// Example: item menuFile under a form whose full name is 'App'.'Form1' gets
				// 'App'.'Form1'::'menuFile'. The emit code later turns this into a $Cxt reference
				// by replacing the quote that comes before "::".
				mFullName = GetRootParentName() + "::" + Utils.GetILSafeValue(mName);
			}
        }

        /// <summary>
        /// Sets the 'enabled when' expression.
        /// </summary>
        /// <param name="expression">The expression text</param>
        /// <param name="hItem">Handle of the menu item where this was defined</param>
        public void SetEnabledWhen(string expression, int hItem)
        {
            // A new CodeLine replaces any earlier one. Its text is an assignment to
            // MENU_EXPRESSION_VARIABLE, so analysis sees the expression as a value given to a
            // Boolean, and hItem ties any errors to the item that defined it.
            mEnabledWhen = new CodeLine(this);
            mEnabledWhen.StatementType = StatementType.Assignment;
            mEnabledWhen.Text = MENU_EXPRESSION_VARIABLE + " = " + expression;
            mEnabledWhen.hItem = hItem;
        }

        /// <summary>
        /// Sets the 'checked when' expression.
        /// </summary>
        /// <param name="expression">The expression text</param>
        /// <param name="hItem">Handle of the menu item where this was defined</param>
        public void SetCheckedWhen(string expression, int hItem)
        {
            // Built the same way as in SetEnabledWhen. The popup code later passes this result to
            // set_Checked instead of set_Enabled.
            mCheckedWhen = new CodeLine(this);
            mCheckedWhen.StatementType = StatementType.Assignment;
            mCheckedWhen.Text = MENU_EXPRESSION_VARIABLE + " = " + expression;
            mCheckedWhen.hItem = hItem;
        }

        #endregion properties

		#region analyze

        private void AnalyzeEmbeddedImage()
        {
            // Path.Combine returns the picture path unchanged when it is rooted. Absolute paths
            // are therefore checked as given, and relative ones against the application directory.
            if (mPictureFile != "")
            {
                mQualifiedPictureFile = Path.Combine(Application.GetApplication().AppPath, mPictureFile);

                if (!File.Exists(mQualifiedPictureFile))
                {
                    // Only a relative path missing from the application directory is searched for
                    // elsewhere. Otherwise a recoverable ImageInacey error is reported,
                    // mResourceName stays unset and compilation goes on.
                    if (!Path.IsPathRooted(mPictureFile) && FindFileInPath(mPictureFile, ref mQualifiedPictureFile))
                    {
                        mResourceName = SALImageProperty.CreateResourceName(mQualifiedPictureFile);
                        return;
                    }
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.ImageInacey, ErrorSeverity.Recoverable, mhItem, "");
                    return;
                }

                mResourceName = SALImageProperty.CreateResourceName(mQualifiedPictureFile);
            }
        }
        #endregion analyze

		#region emit

        private void EmitNamedMenuClass(bool asCxt)
        {
            // Set before anything is emitted, because child items call GetRootParent while they
            // emit and need to see which pass is running.
            mIsNamedCtxMenu = asCxt;

            string suffix = asCxt ? "$Cxt" : "";

			// FullName is used here rather than mFullName, so the context pass gets the $Cxt class
			// name.
			CompilationContext.EmitEngine.Add(".class public auto ansi beforefieldinit " + FullName);

            // The menu class extends the runtime item type, while the context class extends the
            // context-menu datatype.
            if (!asCxt)
            {
                CompilationContext.EmitEngine.Add("       extends " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1));
            }
            else
            {
                CompilationContext.EmitEngine.Add("       extends " + Datatype.ContextMenu.ToILString("", false));
            }
			
			CompilationContext.EmitEngine.Add("{");

			// EmitDeclaration recurses, so every descendant item becomes a field of this one
			// class; nested menus have no class of their own.
			foreach (SALDOMBase child in mChildren)
			{
				if (child is Menu)
				{
					(child as Menu).EmitDeclaration();
				}
			}

			// The constructor, the setup method and the popup handler come before the children's
			// methods. ResetEnabled is added only in the menu pass and skipped in the context
			// class.
			EmitNamedMenuConstructor(asCxt);
			EmitNamedMenuSetupMethod(asCxt);
			EmitPopupEventCode(asCxt);

			if (!asCxt)
			{
				EmitResetEnabledMethod();
			}

			// Emit children only at the named menu level
			foreach (SALDOMBase child in mChildren)
			{
				// Child Emit writes Click wrappers and popup handlers into this same class. It
				// reads IsNamedCtxMenu from this root to choose the handler form.
				if (child is Menu)
				{
					(child as Menu).Emit();
				}
			}

			CompilationContext.EmitEngine.Add("} // end of class " + mFullName + suffix);
		}

		/// <summary>
		/// This method is emitted for named menu to allow popup handler
		/// to trigger when sub menu is enabled.  This is a hook from
		/// the Enabled property of the parent for a SAL-defined menu.
		/// </summary>
		private void EmitResetEnabledMethod()
		{
            int saveOffset = 0;

			CompilationContext.EmitEngine.Add("  .method public hidebysig ");
			CompilationContext.EmitEngine.Add("            instance void  ResetEnabled() cil managed");
			CompilationContext.EmitEngine.Add("  {");
			CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);

			// Stack order for the setter call: this, then the Boolean value of this named menu's
			// own Enabled When. Without an Enabled When the method is still emitted, with an empty
			// body.
			if (mEnabledWhen != null)
			{
				// Emit statements to just call Enabled property set
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);

				mEnabledWhen.CodeLineExpression.Emit(false);
				mEnabledWhen.CodeLineExpression.ConvertedType.EmitTypeConversion(Datatype.Boolean, mhItem);

                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::set_Enabled(bool)", mhItem);
            }

			CompilationContext.EmitEngine.EndMethod(ref saveOffset);
			CompilationContext.EmitEngine.Add("  }");
		}

        /// <summary>
        /// Emits a class with only a constructor that calls the base constructor. Unlike
        /// EmitNamedMenuClass, it has no fields, no setup method and no handlers.
        /// </summary>
        internal void EmitStub()
		{
			CompilationContext.EmitEngine.Add(".class public auto ansi beforefieldinit " + FullName);
			CompilationContext.EmitEngine.Add("       extends " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1));
			
			CompilationContext.EmitEngine.Add("{");
			EmitStubConstructor();
			CompilationContext.EmitEngine.Add("} // end of class " + mFullName);
		}

		/// <summary>
		/// Constructor needed when instantiating a named menu, has to call setup menu method
		/// </summary>
		private void EmitNamedMenuConstructor(bool asCxt)
		{
			int saveOffset = 0;
            string suffix = asCxt ? "$Cxt" : "";

            CompilationContext.EmitEngine.Add("  .method public hidebysig specialname rtspecialname ");
            CompilationContext.EmitEngine.Add("            instance void  .ctor() cil managed");
            CompilationContext.EmitEngine.Add("  {");
			CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);
			CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);			

            // In the menu pass the base constructor runs first, and then Text is set from the
            // title. Windows Forms calls the setter through MenuItem, while WPF calls it on the
            // runtime item type.
            if (!asCxt)
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::.ctor()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldstr, "\"" + mTitle + "\"", mhItem);

                if (CompilationContext.CompileTarget == CompileTarget.CSharp)
				    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void [System.Windows.Forms]System.Windows.Forms.MenuItem::set_Text(string)", mhItem);
                else
                    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::set_Text(string)", mhItem);
            }
            else
            {
                // The context class calls the context-menu constructor and sets no text.
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + Datatype.ContextMenu.ToILString("", false) + "::.ctor()", mhItem);
            }

			// SetupMenuItems runs last, after the base object is built, so the child fields are
			// filled and linked before the constructor returns.
			CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
            // mFullName is expected to end in a quote. The last character is removed, the suffix
            // is added and the quote is put back. Example: "'App'.'Edit'" becomes
            // "'App'.'Edit$Cxt'::SetupMenuItems()".
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + mFullName.Substring(0, mFullName.Length - 1) + suffix + "\'::SetupMenuItems()", mhItem);
            CompilationContext.EmitEngine.EndMethod(ref saveOffset);
			CompilationContext.EmitEngine.Add("  } // end of method " + mName + suffix + "::.ctor");
            CompilationContext.EmitEngine.Add("");
		}

        private void EmitStubConstructor()
        {
            int saveOffset = 0;

            CompilationContext.EmitEngine.Add("  .method public hidebysig specialname rtspecialname ");
            CompilationContext.EmitEngine.Add("            instance void  .ctor() cil managed");
            CompilationContext.EmitEngine.Add("  {");
            CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);

            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::.ctor()", mhItem);
            
            CompilationContext.EmitEngine.EndMethod(ref saveOffset);
			CompilationContext.EmitEngine.Add("  } // end of method " + mName + "::.ctor");
			CompilationContext.EmitEngine.Add("");
		}

		private void EmitNamedMenuSetupMethod(bool asCxt)
		{
			int saveOffset = 0;

			CompilationContext.EmitEngine.Add("  .method private hidebysig instance void ");
            CompilationContext.EmitEngine.Add("          SetupMenuItems() cil managed");
            CompilationContext.EmitEngine.Add("  {");
            CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);

			// For each direct child: create the child's whole subtree, set its properties unless
			// it is a separator, then add it to this menu's collection. Property and event setup
			// always follow the creation of every field in that subtree.
			foreach (SALDOMBase child in mChildren)
			{
				if (child is Menu)
				{
                    (child as Menu).EmitInstantiation(asCxt);

                    if (!(child as Menu).IsSeparator)
                    {
                        (child as Menu).EmitProperties(asCxt);
                    }

                    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);

                    // Windows Forms reads the collection through Menu.get_MenuItems in both
                    // passes. The WPF menu pass uses the MenuItems getter of the runtime item
                    // type.
                    if (CompilationContext.CompileTarget == CompileTarget.CSharp)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance class [System.Windows.Forms]System.Windows.Forms.Menu/MenuItemCollection [System.Windows.Forms]System.Windows.Forms.Menu::get_MenuItems()", mhItem);
                    }
                    else
                    {
                        // The WPF context pass loads no collection. The child is added later with
                        // ItemsControl.AddChild, called on this object itself.
                        if (!asCxt)
                        {
                            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance class [PresentationFramework]System.Windows.Controls.ItemCollection " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::get_MenuItems()", mhItem);
                        }
                    }

                    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
                    // The field is read from this class in the menu pass and from the $Cxt class
                    // in the context pass. Replace inserts $Cxt before the quote that ends the
                    // class part, so 'App'.'Edit'::'menuFile' becomes
                    // 'App'.'Edit$Cxt'::'menuFile'.
                    if (!asCxt)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldfld, (child as Menu).TrueInheritedClass + " " + (child as Menu).FullName, mhItem);
                    }
                    else
                    {
                        CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldfld, (child as Menu).TrueInheritedClass + " " + (child as Menu).FullName.Replace("\'::", "$Cxt\'::"), mhItem);
                    }

                    if (CompilationContext.CompileTarget == CompileTarget.CSharp)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance int32 [System.Windows.Forms]System.Windows.Forms.Menu/MenuItemCollection::Add(class [System.Windows.Forms]System.Windows.Forms.MenuItem)", mhItem);
                        // Add returns the new index, which is popped so the stack is empty again.
                        // AddChild in the WPF context branch returns nothing, so no Pop follows
                        // it.
                        CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Pop, mhItem);
                    }
                    else
                    {
                        if (asCxt == false)
                        {
                            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance int32 [PresentationFramework]System.Windows.Controls.ItemCollection::Add(object)", mhItem);
                            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Pop, mhItem);
                        }
                        else
                        {
                            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance void [PresentationFramework]System.Windows.Controls.ItemsControl::AddChild(object)", mhItem);
                        }
                    }
				}
			}

			CompilationContext.EmitEngine.EndMethod(ref saveOffset);
			CompilationContext.EmitEngine.Add("  } // end of method " + mName + "::SetupMenuItems");
		}


		private void EmitNamedMenuPopupLogic(bool asCxt)
		{
			// Emitted at the start of the OnPopup or OnOpened override, before the When
			// expressions are evaluated. It declares one Boolean local, which the code below
			// reaches through Stloc_0 and Ldloc_0.
			int localBoolOffset = 0;

			CompilationContext.EmitEngine.AddLocalVar(Datatype.Boolean, ref localBoolOffset);
			CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Nop, mhItem);
			// The base handler is called first with the same event argument, so the runtime's own
			// popup handling still takes place.
			CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_1, mhItem);

            if (!asCxt)
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::OnPopup(class " + mEventArgsType + ")", mhItem);
            }
            else if (CompilationContext.CompileTarget == CompileTarget.CSharp)
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + Datatype.ContextMenu.ToILString("", false) + "::OnPopup(class [mscorlib]System.EventArgs)", mhItem);
            }
            else
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void [PresentationFramework]System.Windows.Controls.ContextMenu::OnOpened(class [PresentationCore]System.Windows.RoutedEventArgs)", mhItem);
            }

            // emits to define PARENTFORM for menu, MDITOPFORM or CXTPARENT, depending on whether this is a cxt menu
            if ((CompilationContext.CompileTarget == CompileTarget.CSharp) && (!asCxt))
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Nop, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);

                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance class [System.Windows.Forms]System.Windows.Forms.MainMenu [System.Windows.Forms]System.Windows.Forms.Menu::GetMainMenu()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance class [System.Windows.Forms]System.Windows.Forms.Form [System.Windows.Forms]System.Windows.Forms.MainMenu::GetForm()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Castclass, Datatype.ParentWindow.ToILString("", false), mhItem);

                if (!asCxt)
                {
                    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::set_ParentForm(object)", mhItem);
                }
                else
                {
                    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + Datatype.ContextMenu.ToILString("", false) + "::set_ParentForm(" + Datatype.ParentWindow.ToILString("", true) + ")", mhItem);
                }

            }

            // mActive_form_1 = parent(s)::get_ParentForm() is MDI? ((MDI)parent(s)::get_ParentForm()).ActiveMdiChild : null;
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
            if (!asCxt)
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance object " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::get_ParentForm()", mhItem);
            }
            else
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance " + Datatype.ParentWindow.ToILString("", true) + " " + Datatype.ContextMenu.ToILString("", false) + "::get_ParentForm()", mhItem);
            }

            // isinst, ldnull and cgt.un, followed by ceq with 0, leave 1 when ParentForm is not an
            // MDI form and 0 when it is. Brtrue_S branches away on 1, so the block that follows
            // runs only for an MDI parent.
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Isinst,  Datatype.MDI.ToILString("", false), mhItem);
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldnull, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Cgt_Un, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I4_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Stloc_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldloc_0, mhItem);
            CompilationContext.EmitEngine.AddCodeBranchILOffset(System.Reflection.Emit.OpCodes.Brtrue_S, mhItem, mhItem, 20);

            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Nop, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);

            if (!asCxt)
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance object " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::get_ParentForm()", mhItem);
            }
            else
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance " + Datatype.ParentWindow.ToILString("", true) + " " + Datatype.ContextMenu.ToILString("", false) + "::get_ParentForm()", mhItem);
            }

            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Castclass, Datatype.MDI.ToILString("", false), mhItem);
            
            if (CompilationContext.CompileTarget == CompileTarget.CSharp)
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance class [System.Windows.Forms]System.Windows.Forms.Form [System.Windows.Forms]System.Windows.Forms.Form::get_ActiveMdiChild()", mhItem);
            }
            else
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance class [Elmerio.TD.Runtime.Wpf.Emulation]Elmerio.TD.Runtime.Wpf.Emulation.Form [Elmerio.TD.Runtime.Wpf.Emulation]Elmerio.TD.Runtime.Wpf.Emulation.Form::get_ActiveMdiChild()", mhItem);
            }

            // ceq with null leaves 1 when the MDI form has no active child, and the branch then
            // skips the reassignment. Otherwise ParentForm is replaced by the active MDI child,
            // cast to the parent-window type.
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldnull, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Stloc_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldloc_0, mhItem);
            CompilationContext.EmitEngine.AddCodeBranchILOffset(System.Reflection.Emit.OpCodes.Brtrue_S, mhItem, mhItem, 10);
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Nop, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);

            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
            if (!asCxt)
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance object " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::get_ParentForm()", mhItem);
            }
            else
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance " + Datatype.ParentWindow.ToILString("", true) + " " + Datatype.ContextMenu.ToILString("", false) + "::get_ParentForm()", mhItem);
            }

            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Castclass, Datatype.MDI.ToILString("", false), mhItem);
            if (CompilationContext.CompileTarget == CompileTarget.CSharp)
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance class [System.Windows.Forms]System.Windows.Forms.Form [System.Windows.Forms]System.Windows.Forms.Form::get_ActiveMdiChild()", mhItem);
            }
            else
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance class [Elmerio.TD.Runtime.Wpf.Emulation]Elmerio.TD.Runtime.Wpf.Emulation.Form [Elmerio.TD.Runtime.Wpf.Emulation]Elmerio.TD.Runtime.Wpf.Emulation.Form::get_ActiveMdiChild()", mhItem);
            }

            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Castclass, Datatype.ParentWindow.ToILString("", false), mhItem);

            if (!asCxt)
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::set_ParentForm(object)", mhItem);
            }
            else
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + Datatype.ContextMenu.ToILString("", false) + "::set_ParentForm(" + Datatype.ParentWindow.ToILString("", true) + ")", mhItem);
            }

            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Nop, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Nop, mhItem);
		}
		#endregion emit

		#region RuntimePopupEventLogic
		/// <summary>
		/// Event declaration for menus needed for all levels of any menu, except named instance-level
		/// </summary>
		internal void EmitDeclaration()
		{
			// The field type is the full "class ..." string and the field name is the IL-safe item
			// name. Fields for every descendant follow, depth first.
			CompilationContext.EmitEngine.Add("  .field assembly " + this.mTrueInheritedClass  + " " + Utils.GetILSafeValue(mName));

			foreach (SALDOMBase child in mChildren)
			{
				if (child is Menu)
				{
					(child as Menu).EmitDeclaration();
				}
			}
		}

		internal void EmitInstantiation(bool asCxt)
		{
			// ldarg.0, newobj and stfld store a new item in this object's field. The recursion
			// creates every descendant depth first, before any property is set.
			CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
			CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Newobj, "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::.ctor()", mhItem);

            if (!asCxt)
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Stfld, mTrueInheritedClass + " " + mFullName, mhItem);
            }
            else
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Stfld, mTrueInheritedClass + " " + mFullName.Replace("\'::", "$Cxt\'::"), mhItem);
            }
			foreach (SALDOMBase child in mChildren)
			{
				if (child is Menu)
				{
					(child as Menu).EmitInstantiation(asCxt);
				}
			}
		}

		internal void EmitProperties(bool asCxt)
		{
            // if we are emitting the Menu$Cxt class, we must append "$Cxt"etc to the fullname
            string fullName = asCxt ? this.mFullName.Replace("\'::", "$Cxt\'::") : this.mFullName;

            // Separators get no text, but they still go through the image and event setup below.
            if (!mIsSeparator)
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldfld, mTrueInheritedClass + " " + fullName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldstr, "\"" + mTitle + "\"", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::set_Text(string)", mhItem);
            }

            // The image is passed by the resource name that AnalyzeEmbeddedImage computed and
            // handed to set_ImageName.
            if (mPictureFile != "")
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldfld, mTrueInheritedClass + " " + fullName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldstr, "\"" + mResourceName + "\"", mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::set_ImageName(string)", mhItem);
            }

            // Click and popup wiring for this item is emitted before its children are configured
            // and added.
            EmitEventSetup(asCxt);

			foreach (SALDOMBase child in mChildren)
			{
				if (child is Menu)
				{
					(child as Menu).EmitProperties(asCxt);

                    // now emit addition of child into parent's collection
                    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
                    // Children of a nested item are added to that item's own collection through
                    // the WPF ItemCollection: the item's MenuItems in the menu pass,
                    // ItemsControl.Items in the context pass. The index returned by Add is popped.
                    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldfld, mTrueInheritedClass + " " + fullName, mhItem);

                    if (! asCxt)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance class [PresentationFramework]System.Windows.Controls.ItemCollection " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::get_MenuItems()", mhItem);
                    }
                    else
                    {
                        CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance class [PresentationFramework]System.Windows.Controls.ItemCollection [PresentationFramework]System.Windows.Controls.ItemsControl::get_Items()", mhItem);
                    }

					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
                    if (!asCxt)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldfld, (child as ISALDOM).TrueInheritedClass + " " + (child as ISALDOM).FullName, mhItem);
                    }
                    else
                    {
                        CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldfld, (child as ISALDOM).TrueInheritedClass + " " + (child as ISALDOM).FullName.Replace("\'::", "$Cxt\'::"), mhItem);
                    }

                    if (!asCxt)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance int32 [PresentationFramework]System.Windows.Controls.ItemCollection::Add(object)", mhItem);
                    }
                    else
                    {
                        CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance int32 [PresentationFramework]System.Windows.Controls.ItemCollection::Add(object)", mhItem);
                    }
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Pop, mhItem);
				}					
			}
		}

		/// <summary>
		/// Called by menu emit for items with code.  This method called from EmitCode
		/// </summary>
		/// <param name="codeBlock"></param>
		private void EmitCode(CodeBlock codeBlock)
		{
            int saveOffset = 0;

			// Two methods are emitted. The first, named after the item plus "_Click", has the
			// event signature and is the delegate target built in EmitEventSetup. The second,
			// named after the item plus "$Click", holds the code block. The first calls the second
			// on the root, turns a SalQuitException into AppQuit, and passes other exceptions to
			// ProcessException followed by SignalNetError.
			CompilationContext.EmitEngine.Add("  .method family instance void  " + Utils.GetILSafeValue(mName + "_Click") + "(object SAL$MenuItem,");
			CompilationContext.EmitEngine.Add("                             class " + this.mEventArgsType + " e) cil managed");
            CompilationContext.EmitEngine.Add("  {");
            CompilationContext.EmitEngine.Add("    .maxstack  40");
            CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);
			CompilationContext.EmitEngine.BeginTry(mhItem);
			CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);

			// The call goes to the root's full name, so the body method belongs to the class of
			// the form, GUI class or named menu that owns this item.
			ISALDOM root = GetRootParent();
			
			CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + root.FullName + "::" + Utils.GetILSafeValue(mName + "$Click") + "()" , mhItem);
						
			CompilationContext.EmitEngine.BeginCatch("[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.Flat.SalQuitException", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "void " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalManagedForm::AppQuit()", 0);
            CompilationContext.EmitEngine.BeginCatch(mhItem);
			CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldloc, "e", mhItem);
			CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "void [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.Flat.Sal::ProcessException(class[mscorlib]System.Exception)", mhItem);

			CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "void [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.Flat.Sal::SignalNetError()", mhItem);
			CompilationContext.EmitEngine.EndTryCatch(mhItem);
            
            CompilationContext.EmitEngine.EndMethod(ref saveOffset);
            CompilationContext.EmitEngine.Add("  }");

			CompilationContext.EmitEngine.Add("  .method family instance void  " + Utils.GetILSafeValue(mName + "$Click") + "() cil managed");
            CompilationContext.EmitEngine.Add("  {");
            CompilationContext.EmitEngine.Add("    .maxstack  40");
            CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid, root.hItem);
			codeBlock.Emit();
			
			CompilationContext.EmitEngine.EndMethod(ref saveOffset);
            CompilationContext.EmitEngine.Add("  }");
			
		}

		internal void EmitEventSetup(bool asCxt)
		{
            // if we are emitting the Menu$Cxt class, we must append "$Cxt"etc to the fullname
            string fullName = asCxt ? this.mFullName.Replace("\'::", "$Cxt\'::") : this.mFullName;

			// Only the first CodeBlock child is wired. Example: the reference
			// 'App'.'Edit'::'menuFile' yields the method 'App'.'Edit'::'menuFile_Click', which
			// takes object and the target's event-argument type.
			foreach (SALDOMBase child in mChildren)
			{
				if (child is CodeBlock)
				{
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldfld, mTrueInheritedClass + " " + fullName, mhItem);
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
					// Dup keeps this on the stack as the delegate target while ldvirtftn consumes
					// the copy to find the method. newobj then builds the handler, and add_Click
					// attaches it to the item.
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Dup, mhItem);
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldvirtftn, "instance void " + fullName.Substring(0, fullName.Length - 1) + "_Click\'(object," + "class " + this.mEventArgsType + ")", mhItem);
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Newobj, "instance void " + mEventHandlerType + "::.ctor(object,native int)", mhItem);
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance void " + mTrueInheritedClass + "::add_Click(class " + this.mEventHandlerType + ")", mhItem);
					break;
				}
			}

			// For popup handlers, all menus must be set up to have a handler call
			EmitPopupEventSetup(asCxt);
		}

		internal void EmitPopupEventSetup(bool asCxt)
		{
            // if we are emitting the Menu$Cxt class, we must append "$Cxt"etc to the fullname
            string fullName = asCxt ? this.mFullName.Replace("\'::", "$Cxt\'::") : this.mFullName;
            
            // If any part of the hierarchy contains When events, need handler
			if (ChildMenuItemHasWhenEvent())
			{
				// The handler named after the item plus "_Popup" is attached to this item's field.
				// For items that are not named menus, EmitPopupEventCode writes that method.
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldfld, mTrueInheritedClass + " " + fullName, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Dup, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldvirtftn, "instance void " + fullName.Substring(0, fullName.Length - 1) + "_Popup\'(object," + "class " + this.mEventArgsType + ")", mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Newobj, "instance void " + mEventHandlerType + "::.ctor(object,native int)", mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance void " + mTrueInheritedClass + "::add_Popup(class " + this.mEventHandlerType + ")", mhItem);
			}
		}

		private void EmitPopupEventCode(bool asCxt)
		{
			// A named menu always gets a handler, an override of the base popup method, because
			// that handler also updates ParentForm. Other items get a "_Popup" method only when a
			// direct child has a When expression.
			if (ChildMenuItemHasWhenEvent() || mIsNamedMenu)
			{
				int saveOffset = 0;

                if (mIsNamedMenu)
                {
                    // Windows Forms overrides OnPopup in both passes. WPF overrides OnOpened in
                    // the context class and OnPopup in the runtime item class.
                    if (CompilationContext.CompileTarget == CompileTarget.CSharp)
                    {
						CompilationContext.EmitEngine.Add("  .method family hidebysig virtual instance void ");
						CompilationContext.EmitEngine.Add("          OnPopup(class [mscorlib]System.EventArgs e) cil managed");
                    }
					else if (asCxt)
					{
						CompilationContext.EmitEngine.Add("  .method family hidebysig virtual instance void ");
						CompilationContext.EmitEngine.Add("          OnOpened(class [PresentationCore]System.Windows.RoutedEventArgs e) cil managed");
					}
                    else
                    {
                        CompilationContext.EmitEngine.Add("  .method family hidebysig virtual instance void ");
						CompilationContext.EmitEngine.Add("          OnPopup(class [PresentationCore]System.Windows.RoutedEventArgs e) cil managed");
                    }
                }
                else
                {
                    CompilationContext.EmitEngine.Add("  .method family instance void  " + Utils.GetILSafeValue(mName + "_Popup") + "(object sender,");
                    CompilationContext.EmitEngine.Add("                             class " + this.mEventArgsType + " e) cil managed");
                }

                CompilationContext.EmitEngine.Add("  {");
			    CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);

				if (mIsNamedMenu)
				{
					EmitNamedMenuPopupLogic(asCxt);
				}
				
				// Each direct child's Enabled When and Checked When is evaluated again on every
				// popup and passed to set_Enabled or set_Checked. Grandchildren are handled by
				// their own parent's handler.
				foreach (SALDOMBase child in mChildren)
				{
					if (child is Menu)
					{
						Menu childItem = child as Menu;

						if (childItem.mEnabledWhen != null)
						{
							EmitPopupEventCodeBody(childItem, childItem.mEnabledWhen.CodeLineExpression, "set_Enabled", asCxt);
						}
						if (childItem.mCheckedWhen != null)
						{
							EmitPopupEventCodeBody(childItem, childItem.mCheckedWhen.CodeLineExpression, "set_Checked", asCxt);
						}
					}
				}

                CompilationContext.EmitEngine.EndMethod(ref saveOffset);
                CompilationContext.EmitEngine.Add("  }");
            }
		}

        internal void EmitPopupEventCodeBody(Menu item, Expression expression, string propertyName, bool asCxt)
        {
            Datatype type = Datatype.Boolean;

            // Stack: this, then the child's field (taken from the $Cxt class in the context pass),
            // then the Boolean result, ready for the property setter call at the end.
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldarg_0, mhItem);
            if (! asCxt)
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldfld, item.TrueInheritedClass + " " + item.FullName, mhItem);
            }
            else
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldfld, item.TrueInheritedClass + " " + item.FullName.Replace("\'::", "$Cxt\'::"), mhItem);
            }
            expression.Emit(false);

            // For field, check box and radio types, the value is first fetched with
            // EmitFieldValue, which updates type, and that type is then converted. Other results
            // are converted directly.
            if (expression.ConvertedType.IsField
                || expression.ConvertedType == Datatype.CheckBox
                || expression.ConvertedType == Datatype.Radio)
            {
                expression.EmitFieldValue(ref type);
                type.EmitTypeConversion(Datatype.Boolean, mhItem);
            }
            else
            {
                expression.ConvertedType.EmitTypeConversion(Datatype.Boolean, mhItem);
            }

            // A non-zero TargetID gets a no-op target line here, after the converted value and
            // before the setter call.
            if (expression.TargetID != 0)
            {
                CompilationContext.EmitEngine.AddTargetLine(System.Reflection.Emit.OpCodes.Nop, "", expression.hItem, expression.TargetID);
            }

            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance void " + item.TrueInheritedClass.Substring(item.TrueInheritedClass.IndexOf(" ") + 1) + "::" + propertyName + "(bool)", mhItem);
        }
        #endregion RuntimePopupEventLogic

        internal ISALDOM GetRootParent()
        {
            // Walks up through menu parents. A named menu is its own root; otherwise the root is
            // the first form or GUI class above the item, and every ancestor below that root must
            // be a Menu.
            if (mIsNamedMenu)
            {
                return this;
            }
            else if (mParent is FormBase || mParent is GUIClass)
            {
                return mParent;
            }
            else
            {
                return (mParent as Menu).GetRootParent();
            }
        }

        internal string GetRootParentName()
        {
            // Same walk as GetRootParent, but it returns the root's full name. A named menu
            // returns mFullName directly, so the name has no $Cxt suffix even in the context pass.
            if (mIsNamedMenu)
            {
                return mFullName;
            }
            else if (mParent is FormBase || mParent is GUIClass)
            {
                return mParent.FullName;
            }
            else
            {
                return (mParent as Menu).GetRootParentName();
            }
        }
		
		/// <summary>
		/// Preps name for scoping by Menubar's hierarchy.  We save and remove accelerator '&' characters.
		/// Also, validate string to be SALIdentifier
		/// </summary>
		private void ParseName()
		{
			// Example: "&File" becomes "_File", which is kept as the title. Under a form, a GUI
			// class or a named menu, the name becomes "menu" plus the identifier made from "_File"
			// with spaces removed. Deeper items use the parent's name, "_" and the parent's
			// current child count.
			mName = mName.Replace("!", "");

			// Remove local scoping symbols (.) from name
			mName = mName.Replace(".", "");

			// Replace accelerator character in mName
			mName = mName.Replace("&", "_");		

			// Our menu Title param is just the unparsed existing name.
			mTitle = mName;

			if ((mParent is FormBase) || (mParent is GUIClass) || ((mParent is Menu) && (mParent as Menu).IsNamedMenu))
			{
				mName = "menu" + Utils.MakeValidIdentifier(mName.Replace(" ", ""));
			}
			else
			{
				mName = Utils.MakeValidIdentifier(mParent.Name) + "_" + mParent.Children.Count.ToString();
			}

			// The final name is checked against the parent's children through GetUniqueName.
			mName = mParent.Children.GetUniqueName(mName);
		}

        /// <summary>
        /// Returns true if new parent can be associated with specified child.
        /// </summary>
        protected override bool IsValidChild(ISALDOM newChild)
        {
            // Only menu items and code blocks may be children; a code block supplies the item's
            // Click code.
            if ((newChild is Menu) || (newChild is CodeBlock))
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        #region utilityFunctions

        private bool ChildMenuItemHasWhenEvent()
		{
			// Looks only at direct child menus and stops at the first one with an Enabled When or
			// a Checked When. Popup wiring, popup handler emission and the XAML Popup attribute
			// all depend on this result.
			bool hasItem = false;

			foreach (SALDOMBase child in mChildren)
			{
				if (child is Menu)
				{
					Menu childItem = child as Menu;
					if (childItem.mEnabledWhen != null || childItem.mCheckedWhen != null)
					{
						hasItem = true;
						break;
					}
				}
			}

			return hasItem;
        }		
		#endregion utilityfunctions
        
        #region IsalDOM implementation

        public override void Analyze(AnalyzeScope scope)
        {
            // Code and Usage scopes analyze the When lines, and Usage does so only for items
            // marked used. Structure checks the target, resolves the picture and checks named menu
            // instances. Every scope ends in base.Analyze, except Usage for an unused item, which
            // returns early.
            if (scope == AnalyzeScope.Code)
            {
                // expressions may have to scan menu structure to resolve references 
                if (mEnabledWhen != null)
                {
                    mEnabledWhen.Analyze(scope);
                }

                if (mCheckedWhen != null)
                {
                    mCheckedWhen.Analyze(scope);
                }
            }
            else if (scope == AnalyzeScope.Structure)
            {
                // Check if we are in a project that does not support menus
                if (CompilationContext.CompileTarget == CompileTarget.WorkFlow ||
                    CompilationContext.CompileTarget == CompileTarget.Applet)
                {
                    // In WorkFlow and Applet targets the menu is reported as a recoverable error
                    // and analysis continues.
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.NoMenu, ErrorSeverity.Recoverable, mhItem, mName);
                }

                // Initialize all embedded property objects
                AnalyzeEmbeddedImage();

				// Check that the named menu of an instance can be found.
                ISymbol itemType;
                // An instance is accepted if its named menu is in the symbol table or on the
                // parent form, or, when the parent form lacks it, on the grandparent form. A
                // parent form and grandparent form that both lack it give SymNotFnd. A parent that
                // is not a FormBase gives no report.
                if (mIsNamedMenuInstance && (!CompilationContext.SymbolTable.FindItem(mBaseClasses[0], out itemType)))
				{
                    if (mParent is FormBase && !(mParent as FormBase).HasNamedMenu(mBaseClasses[0]))
                    {                        
						if (mParent.Parent != null && mParent.Parent is FormBase)
						{
							if (!(mParent.Parent as FormBase).HasNamedMenu(mBaseClasses[0]))
							{
								CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.SymNotFnd, ErrorSeverity.Recoverable, mhItem, mBaseClasses[0]);	
							}
						}
						else
						{
							CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.SymNotFnd, ErrorSeverity.Recoverable, mhItem, mBaseClasses[0]);
						}
                    }
                }
            }
            else if (scope == AnalyzeScope.Usage)
            {
                if (!mIsUsed)
                {
                    return;
                }

                // expressions may have to scan menu structure to resolve references
                if (mEnabledWhen != null)
                {
                    mEnabledWhen.Analyze(scope);
                }

                if (mCheckedWhen != null)
                {
                    mCheckedWhen.Analyze(scope);
                }
            }

            base.Analyze(scope);
        }

        /// <summary>
        /// Writes event and function IL at end of SAL file.
        /// </summary>
        public override void Emit()
        {
            try
            {
                // A named menu emits its class twice: first the menu class, then the $Cxt context
                // class while mEmitAsContext makes FullName return the suffixed name. Other items
                // emit their Click code and recurse into child menus. They emit a popup handler
                // only if they are popup or Windows menus, in the context form when the root named
                // menu is in its context pass.
                if (mIsNamedMenu)
                {
					EmitNamedMenuClass(false);

					mEmitAsContext = true;
					EmitNamedMenuClass(true);
					mEmitAsContext = false;
				}
				else
				{
					// Output at each level that it is necessary, but don't emit named menus
					foreach (SALDOMBase child in mChildren)
					{
						if (child is CodeBlock)
						{
							EmitCode(child as CodeBlock);
						}
						else if (child is Menu)
						{
							child.Emit();
						}
					}

                    if (mIsPopup || mIsWindowsMenu)
                    {
                        ISALDOM root = GetRootParent();
                        if (root is Menu && (root as Menu).IsNamedCtxMenu)
                        {
                            EmitPopupEventCode(true);
                        }
                        else
                        {
                            EmitPopupEventCode(false);
                        }
                    }
				}

			}
            catch(EmitException loadExcp)
            {
                // Fatal emit errors propagate. Non-fatal EmitExceptions are dropped without a
                // report, and any other exception is reported as EmitErrMenu with the title.
                if (loadExcp.FailureSeverity == ErrorSeverity.Fatal)
                {
                    throw loadExcp;
                }
			}
            catch 
            {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Emit, ErrorCode.EmitErrMenu, ErrorSeverity.Recoverable, mhItem, "menu " + mTitle);
            }
        }

		public override string FullName
		{
			get
			{
				// Only a named menu changes its name between passes. Items keep mFullName and get
				// $Cxt through explicit Replace calls in the emit code.
				if (mIsNamedMenu && mEmitAsContext)
				{
					// Example: "'App'.'Edit'" becomes "'App'.'Edit$Cxt'" during the context pass.
					return mFullName.Substring(0, mFullName.Length - 1) + "$Cxt\'";
				}
				else
				{
					return mFullName;
				}
			}	
		}

        #endregion IsalDOM implementation

        #region ISymbol members

        public ISymbol ClassSymbol
        {
            // A menu symbol has no class symbol, reports the AnyMenu type and derives from
            // nothing.
            get { return null; }
        }

        public Datatype DataType
        {
            get { return Datatype.AnyMenu; }
        }

        public bool DerivesFrom(ISymbol obj)
        {
            return false;
        }

        public bool DerivesFromIndirect(ISymbol obj, ref System.Collections.Generic.List<ISymbol> delegateSymbols)
        {
            return false;
        }

        /// <summary>
        /// Searches this object for the passed in name.
        /// </summary>
        /// <param name="name">The item to find</param>
        /// <param name="includeCurrent">Include this object in the search or start at parent?</param>
        /// <param name="foundItems">The DataSet to return the found information to.</param>
        /// <param name="delegateScopeShifts">Delegate symbols to locate for all scope shifts in the DataSet.</param>
        public void FindAllInheritedItems(string name, bool includeCurrent, FoundSymbolInfoList foundItems, System.Collections.Generic.IList<string> delegateScopeShifts)
        {
        }

        public bool FindItem(string itemName, ref string newReference, ref ISymbol foundItem, ScopeSwitchList scopeList, bool searchParent)
        {
            // The temporary Boolean answers only to MENU_EXPRESSION_VARIABLE. A new one is created
            // on each lookup, with the parent as its owner.
            if (itemName.Equals(MENU_EXPRESSION_VARIABLE))
            {
                // Locally created member for evaluating predicate
                Variable tempVariable = new Variable(mParent);
                tempVariable.Name = MENU_EXPRESSION_VARIABLE;
                tempVariable.Type = Datatype.Boolean;
                foundItem = tempVariable;

                return true;
            }
            else if (mParent is Application)
            {
                // For a menu owned directly by the Application, the search ends here.
                return false;
            }
            else if ((mParent as ISymbol).FindItem(itemName, ref newReference, ref foundItem, scopeList, searchParent))
            {
                // When the parent resolves the name and is a form, a grid, an MDI window or a GUI
                // class of those types, a scope switch is recorded. A named menu reaches the item
                // through a field named after its parent; other items go through this.
                if ((mParent is Form)
                    || (mParent is TopLevelGrid)
                    || (mParent is MDI)
                    || ((mParent is GUIClass)
                        && ((mParent.Type == Datatype.Form)
                            || (mParent.Type == Datatype.ParentGrid)
                            || (mParent.Type == Datatype.MDI))))
                {
                    if (mIsNamedMenu)
                    {
                        scopeList.Add(ScopeSwitchType.Field, mParent.Name);
                    }
                    else
                    {
                        scopeList.Add(ScopeSwitchType.This);
                    }
                }

                return true;
            }
            else
            {
                return false;
            }
        }
        #endregion ISymbol members

        #region IMenuSymbol members

        public SALContext GetContext()
        {
            // The context is keyed by the item's internal name, not by its title.
            return new SALContext(mName);
        }

        #endregion IMenuSymbol members

        #region ITypdSymbol members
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
            get
            {
                // Only a named menu owned directly by the Application is global.
                return mIsNamedMenu && (mParent is Application);
            }
        }

        public void LoadArgInfo(ArgInfoList argInfo)
        {
        }

        public override void MarkUsed()
        {
            // The shared counter grows only once per item, however often the item is marked, but
            // child menus are visited again on every call.
            if (!mIsUsed)
            {
                mIsUsed = true;
                SALDOMBase.mItemsMarkedUsed++;
            }

            // Menu items require processing of child menu items
            foreach (SALDOMBase child in mChildren)
            {
                if (child is Menu)
                {
                    child.MarkUsed();
                }
            }
        }

        public ISymbol ParentSymbol
        {
            get
            {
                // For an item inside an ordinary menu, the symbol parent is that menu's own
                // parent, one level up. An item directly inside a named menu reports the named
                // menu definition.
                if (mParent is Menu)
                {
                    // lookup named menu definition, not instantiation
                    if ((mParent as Menu).IsNamedMenu)
                    {
                        return mParent as ISymbol;
                    }
                    else
                    {
                        return mParent.Parent as ISymbol;
                    }
                }
                else
                {
                    return mParent as ISymbol;
                }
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
            get
            {
                return SymbolType.Menu;
            }
        }

        #endregion ITypdSymbol members

        #region XamlInterface
        protected override void EmitXamlProperties()
        {
            // Separators get no name and no text, and instances get a name but no Text attribute.
            if (!mIsSeparator)
            {
                XamlEngine.Instance.Writer.WriteAttributeString("x:Name", mName);

                if (!mIsNamedMenuInstance)
                {
                    XamlEngine.Instance.Writer.WriteAttributeString("Text", mTitle);
                }
            }

            if (!String.IsNullOrEmpty(mPictureFile))
            {
                XamlEngine.Instance.Writer.WriteAttributeString("Image", mResourceName);
            }
            if (!String.IsNullOrEmpty(StatusText))
            {
                XamlEngine.Instance.Writer.WriteAttributeString("StatusText", StatusText);
            }
            // The value "(none)" counts as no accelerator.
            if (!String.IsNullOrEmpty(mKeyboardAccelerator) && mKeyboardAccelerator != "(none)")
            {
                XamlEngine.Instance.Writer.WriteAttributeString("Shortcut", mKeyboardAccelerator);
            }
            if (mIsWindowsMenu)
                XamlEngine.Instance.Writer.WriteAttributeString("IsWindowsMenu", "true");

            // IsCheckable is written whenever a Checked When exists, matching the set_Checked
            // calls in the popup code.
            if (mCheckedWhen != null)
                XamlEngine.Instance.Writer.WriteAttributeString("IsCheckable", "true");
        }

        public override void EmitXamlEvents()
        {
            // Handler names match the IL methods: the item name plus "_Click" when there is a code
            // block child, and the item name plus "_Popup" when a direct child has a When
            // expression.
            foreach (ISALDOM child in mChildren)
            {
                if (child is CodeBlock)
                {
                    string eventName = "Click";
                    string event_Name = mName + "_Click";
                    XamlEngine.Instance.Writer.WriteAttributeString(eventName, event_Name);
                    break;
                }
            }

			{
				if (ChildMenuItemHasWhenEvent())
				{
					string eventName = "Popup";
					string event_Name = mName + "_Popup";
					XamlEngine.Instance.Writer.WriteAttributeString(eventName, event_Name);
				}
			}
		}

        protected override void EmitXamlControlChildren(List<ISALDOM> wpfControlList)
        {
            // Only child menus are written as elements; code blocks show up as the Click attribute
            // instead.
            foreach (ISALDOM child in mChildren)
            {
                if (child is Menu)
                {
                    (child as Menu).EmitXaml(wpfControlList);
                }
            }
        }

        bool IResourceable.HasResource
        {
            get
            {
                // True whenever a picture file name is set.
                if (mPictureFile != "")
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        void IResourceable.EnumerateResources(List<string> resList)
        {
            // Adds the resolved picture path once and skips a path that is already in the list.
            if (mQualifiedPictureFile != "")
                if (! resList.Contains(mQualifiedPictureFile) )
                        resList.Add(mQualifiedPictureFile);
        }

        void IResourceable.GenerateResource(System.Resources.IResourceWriter resWriter, ref bool resFileCreated)
        {
            if (mPictureFile != "")
            {
                // Icons are recognised by a case-insensitive .ICO suffix and stored as Icon
                // objects; other pictures are loaded as Image objects. Both are added under
                // mResourceName, the name also given to set_ImageName and to the XAML Image
                // attribute.
                if (mPictureFile.EndsWith(".ICO", StringComparison.OrdinalIgnoreCase))
                {
                    System.Drawing.Icon icon = new System.Drawing.Icon(mQualifiedPictureFile);
                    resWriter.AddResource(mResourceName, icon);
                    icon = null;
                }
                else
                {
                    System.Drawing.Image imageObject = System.Drawing.Image.FromFile(mQualifiedPictureFile);
                    resWriter.AddResource(mResourceName, imageObject);
                    imageObject = null;
                }

                resFileCreated = true;
            }

            // Resource generation recurses into every resourceable child, so one call on a top
            // item covers its whole subtree.
            foreach (ISALDOM child in mChildren)
            {
                if (child is IResourceable)
                {
                    (child as IResourceable).GenerateResource(resWriter, ref resFileCreated);
                }
            }
        }

        #endregion

        public bool IsNamedCtxMenu
        {
            // Reflects the last EmitNamedMenuClass pass, so after Emit of a named menu it stays
            // true until the next menu pass resets it.
            get { return mIsNamedCtxMenu; }
        }
    }
}
