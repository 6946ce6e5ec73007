/*
 * Models a navigation pane in the compiler's object tree and turns it into IL text, XAML and
 * embedded image resources. The pane's own children can only be separators. Its hosted controls
 * are given by name and resolved to sibling controls of the pane's parent while `Analyze` runs in
 * the `Structure` scope. That pass fills `mHostedControlRefs` and the image paths and resource
 * names. `EmitProperties`, `EmitXamlControlChildren` and the `IResourceable` members read that
 * state, so they only give complete output after the Structure analysis has run. The emit methods
 * write their output through `CompilationContext.EmitEngine` and `XamlEngine.Instance.Writer`.
 */
using System;
using System.Collections.Generic;
using System.Reflection.Emit;

using Elmerio.TD.Compiler.Typhoon;
using WPF = System.Windows;
using WPFCtrl = System.Windows.Controls;
using System.Resources;
using System.CodeDom;
using System.IO;
using System.Drawing;

namespace Elmerio.TD.Compiler.DOM
{
    #region NavPane

    /// <summary>
    /// Title, picture paths and hosted control names come in through the public properties. The
    /// qualified picture paths and the resource names stay null until `AnalyzeEmbeddedImage` runs.
    /// </summary>
    public class NavPane : XamlBase, ISALDOM, IResourceable
    {
        #region Constructor

        public NavPane()
        {
            mType = Datatype.NavPane;
            mIsSymbol = false;
            // The emit methods use this IL type string both whole (field types) and with
            // everything up to its first space removed (constructor reference). That means the
            // string must hold a leading keyword separated by a space.
            mTrueInheritedClass = mType.ToILString("", true);
        }
        /// <summary>
        /// Same setup as the default constructor; the base constructor receives the parent, which
        /// `SetFullName`, `Analyze` and the emit methods later read through `mParent`.
        /// </summary>
        public NavPane(ISALDOM parent)
            :base(parent)
        {
            mType = Datatype.NavPane;
            mIsSymbol = false;
            mTrueInheritedClass = mType.ToILString("", true);
        }

        #endregion Constructor

        #region Valid Children

        /// <summary>
        /// Only separators are owned as children. Hosted controls are not added here; they are
        /// linked by name in `Analyze` and kept in `mHostedControlRefs`.
        /// </summary>
        protected override bool IsValidChild(ISALDOM newChild)
        {
            return (newChild is NavPaneSeparator);
        }
        #endregion

        #region SetFullName -- sets the full name of the NavPane object

        protected override void SetFullName()
        {
            // Keeps the part of the parent's full name before the first "::", then appends the
            // rest with apostrophes removed, plus "_" and this pane's name, made IL-safe. For
            // example, a parent "C::'Form1'" and the name "Nav1" give "C::" +
            // GetILSafeValue("Form1_Nav1"). The parent's full name must contain "::", or IndexOf
            // returns -1 and Substring throws.
            mFullName = mParent.FullName.Substring(0, mParent.FullName.IndexOf("::")).ToString()
                        + "::"
                        + Utils.GetILSafeValue(mParent.FullName.Substring(mParent.FullName.IndexOf("::") + 2).Replace("'", "").ToString() + "_" + mName);

        }
        #endregion

        #region EmitDeclaration()
        public void EmitDeclaration()
        {
            // Declares the pane's own public field first, then lets each separator child declare
            // its field. This way every field that `EmitProperties` later loads from a separator
            // exists in the class.
            CompilationContext.EmitEngine.Add("  .field public " + mTrueInheritedClass + " " + mParent.Name + "_" + mName);
            foreach (ISALDOM child in mChildren)
            {
                //====================================================================================
                // Emit the NavPaneSeparator declaration
                if (child is NavPaneSeparator)
                    (child as NavPaneSeparator).EmitDeclaration();
            }
        }
        #endregion EmitDeclaration()

        #region EmitInstantiation()
        /// <summary>
        /// Emits `this.&lt;field&gt; = new &lt;type&gt;()`: ldarg.0 pushes the owning instance,
        /// newobj builds the pane, and stfld stores it into the field named by mFullName.
        /// </summary>
        public void EmitInstantiation()
        {
            //====================================================================================
            // Instantiate the NavPane
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            // Drops the text before the first space of the type string so that only the type
            // reference stays in front of "::.ctor()".
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::.ctor()", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, mTrueInheritedClass + " " + mFullName, mhItem);

        }
        #endregion EmitInstantiation()

        #region EmitProperties()
        /// <summary>
        /// Each property set follows the same IL pattern: load this, load the pane field, push the
        /// argument, then callvirt the setter. String arguments are wrapped in double quotes
        /// because the engine takes IL source text.
        /// </summary>
        public void EmitProperties()
        {
            //====================================================================================
            // Emit any NavPane-specific properties
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + mParent.Name + "_" + mName + "\"", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.Control::set_Name(string)", mhItem);

            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + mTitle + "\"", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [" + AssemblyUtils.GetAssemblyName(RuntimeAssembly.TD) + "]Elmerio.TD.Runtime.Windows.NavigationPane::set_Title(string)", mhItem);

            // The image-name setters are emitted only when a picture path was given. The name
            // passed is the resource name that `AnalyzeEmbeddedImage` produced for that path.
            if (mCollapsedPicture != "")
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + mCollapsedResourceName + "\"", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + Datatype.NavPane.ToILString("", false) + "::set_CollapsedImageName(string)", mhItem);
            }
            if (mExpandedPicture != "")
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + mExpandedResourceName + "\"", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + Datatype.NavPane.ToILString("", false) + "::set_ExpandedImageName(string)", mhItem);
            }

            //====================================================================================
            // For each control referenced an ossociated separator, add it to the controls
            foreach (ISALDOM child in mHostedControlRefs)
            {
                // Walks the hosted references in the order `Analyze` built them (separators and
                // controls interleaved), so the runtime Controls collection gets them in that same
                // order.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + mFullName, mhItem);

                // Pushes the pane's ControlCollection. The next two lines push the child control,
                // and Add consumes both values from the stack.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection [System.Windows.Forms]System.Windows.Forms.Control::get_Controls()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                // Each reference, whether separator or control, is loaded through its own type
                // string and full name, so its field must already be declared and instantiated.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, child.TrueInheritedClass + " " + child.FullName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.Control/ControlCollection::Add(class [System.Windows.Forms]System.Windows.Forms.Control)", mhItem);
            }
        }
        #endregion EmitProperties()

        #region FindSeparator

        /// <summary>
        /// Linear scan that returns the first separator whose Position matches. If two separators
        /// share a position, the later one is never found. When there is no match, it sets
        /// `foundSep` to null and returns false.
        /// </summary>
        private bool FindSeparator(int position, out NavPaneSeparator foundSep)
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child is NavPaneSeparator)
                {
                    if ((child as NavPaneSeparator).Position == position)
                    {
                        foundSep = (child as NavPaneSeparator);
                        return true;
                    }
                }
            }
            foundSep = null;
            return false;
        }
        #endregion FindSeparator

        #region MarkUsed()

        public override void MarkUsed()
        {
            // The global counter is raised only on the first mark, so calling this again does not
            // count the pane twice.
            if (!mIsUsed)
            {
                mIsUsed = true;
                ++SALDOMBase.mItemsMarkedUsed;
            }
            // Separators are marked on every call because their fields are emitted together with
            // the pane's.
            foreach (var child in mChildren)
            {
                if (child is NavPaneSeparator)
                {
                    child.MarkUsed();
                }
            }
        }
        #endregion MarkUsed()

        #region Analyze()

        /// <summary>
        /// Builds `mHostedControlRefs` by slot: position starts at 1, and a separator whose
        /// Position equals the current slot is taken before the next named control. Example: names
        /// [A, B] with separators at positions 1 and 3 give sep1, A, sep3, B. Here A takes slot 2,
        /// B takes slot 4, and the trailing loop finds nothing at 5. A name that matches no control
        /// still uses up a slot. Separators placed after a gap in the numbering are never reached.
        /// </summary>
        public override void Analyze(AnalyzeScope scope)
        {
            if (scope == AnalyzeScope.Structure)
            {
                // Reference resolution runs only in the Structure scope. The base analysis runs for
                // every scope afterwards.
                SALDOMList ctrlrs = mParent.Parent.Children;
                int position = 1;
                foreach (string refCtrlName in mHostedControls)
                {
                    NavPaneSeparator foundSep;
                    while (FindSeparator(position, out foundSep))
                    {
                        mHostedControlRefs.Add(foundSep);
                        ++position;
                    }
                    // Controls are looked up among the children of the parent's parent, so
                    // `mParent.Parent` must be set before this runs.
                    foreach (ISALDOM child in ctrlrs)
                    {
                        // A match is switched to positioning relative to the pane's parent and
                        // flagged as hosted on the navigator. Only the first control with that
                        // name is linked, because of the break below.
                        if (child is Control &&
                            child.Name == refCtrlName)
                        {
                            (child as Control).EmitRelativePosition = true;
                            (child as Control).RelativePositionControl = mParent as Control;
                            (child as Control).IsOnNavigator = true;
                            mHostedControlRefs.Add(child);
                            break;
                        }
                    }
                    // Moves past the slot the named control took, whether or not a matching
                    // control was found.
                    ++position;
                }
                //====================================================================================
                // Push any remaining separators into the referenced controls list.
                NavPaneSeparator lastSep;
                // Adds separators that sit in consecutive slots after the last control. The loop
                // stops at the first position with no separator.
                while (FindSeparator(position, out lastSep))
                {
                    mHostedControlRefs.Add(lastSep);
                    ++position;
                }
                //==========================================================================================
                // Analyze the referenced embedded images.
                AnalyzeEmbeddedImage();
            }

            // Base analysis runs for every scope and comes after the reference resolution, so it
            // sees the filled reference list.
            base.Analyze(scope);
        }
        //====================================================================================================
        private void AnalyzeEmbeddedImage()
        {
            //==================================================================================================
            // Expanded picture
            if (!string.IsNullOrEmpty(mExpandedPicture))
            {
                // translate relative paths into full path
                mQualifiedExpandedPicture = Path.Combine(Application.GetApplication().AppPath, mExpandedPicture);
                // Path.Combine returns a rooted path unchanged, so a rooted path that does not
                // exist has nothing left to search. A relative path gets one more chance through
                // `FindFileInPath`, which can rewrite the qualified path. If both fail, only a
                // warning is logged and the qualified path is cleared, which keeps the image out
                // of the resource list.
                if (!File.Exists(mQualifiedExpandedPicture) &&
                    (Path.IsPathRooted(mExpandedPicture) ||
                     !FindFileInPath(mExpandedPicture, ref mQualifiedExpandedPicture)))
                {
                    //============================================================
                    // Log an error if we are unable to find the image source file
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Link,
                                                       ErrorCode.ImageSourceFileNotFound,
                                                       ErrorSeverity.Warn,
                                                       mhItem,
                                                       "");
                    mQualifiedExpandedPicture = null;
                }
                else
                {
                    // The resource name comes from the resolved full path. The IL setter, the XAML
                    // attribute and the resource writer all use this name, so they refer to the
                    // same resource.
                    mExpandedResourceName = SALImageProperty.CreateResourceName(mQualifiedExpandedPicture);
                }
            }

            //==================================================================================================
            // Collapsed picture
            if (!string.IsNullOrEmpty(mCollapsedPicture))
            {
                //==================================
                // translate relative paths into full path
                mQualifiedCollapsedPicture = Path.Combine(Application.GetApplication().AppPath, mCollapsedPicture);
                // Same lookup rules as for the expanded picture. The early return is safe because
                // the collapsed picture is the last step of this method.
                if (!File.Exists(mQualifiedCollapsedPicture))
                {
                    if (Path.IsPathRooted(mCollapsedPicture) ||
                        !FindFileInPath(mCollapsedPicture, ref mQualifiedCollapsedPicture))
                    {
                        //============================================================
                        // Log an error if we are unable to find the image source file
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Link,
                                                           ErrorCode.ImageSourceFileNotFound,
                                                           ErrorSeverity.Warn,
                                                           mhItem,
                                                           "");
                        mQualifiedCollapsedPicture = null;
                        return;
                    }
                }
                mCollapsedResourceName = SALImageProperty.CreateResourceName(mQualifiedCollapsedPicture);
            }
        }

        #endregion Analyze()

        #region EmitXaml

        #region EmitXamlProperties()

        /// <summary>
        /// Writes the title as "Text", the item handle, and, when a picture path was given, the
        /// matching resource name computed during analysis.
        /// </summary>
        protected override void EmitXamlProperties()
        {
            //===================================================
            // Emit the class-specific Xaml Properties
            XamlEngine.Instance.Writer.WriteAttributeString("Text", mTitle);
            XamlEngine.Instance.Writer.WriteAttributeString("hItem", mhItem.ToString());

            if (!string.IsNullOrEmpty(mCollapsedPicture))
            {
                XamlEngine.Instance.Writer.WriteAttributeString("CollapsedImage", 
                                                                mCollapsedResourceName);
            }

            if (!string.IsNullOrEmpty(mExpandedPicture))
            {
                XamlEngine.Instance.Writer.WriteAttributeString("ExpandedImage", 
                                                                mExpandedResourceName);
            }
        }
        #endregion EmitXamlProperties()

        #region EmitXamlControlChildren(List<ISALDOM> wpfControlList)

        protected override void EmitXamlControlChildren(List<ISALDOM> wpfControlList)
        {
            // Opens a property element named after the control's element name plus ".Children",
            // with line breaks around it for readable output.
            XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
            //=======================================================
            // StartElement ControlName.Children
            XamlEngine.Instance.Writer.WriteStartElement(GetStartElementNameAndPrefix() + ".Children");
            XamlEngine.Instance.Writer.WriteString(Environment.NewLine);

            //=======================================================
            // Emit only those children referenced by the NavPane.
            foreach (var child in mHostedControlRefs)
            {
                // Emits only the hosted references, in slot order, rather than `mChildren`. Any
                // reference that is not a `XamlBase` produces no XAML.
                if (child is XamlBase)
                    (child as XamlBase).EmitXaml(wpfControlList);
            }
            //=======================================================
            // EndElement ControlName.Children
            XamlEngine.Instance.Writer.WriteEndElement();
            XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
        }
        #endregion EmitXamlControlChildren(List<ISALDOM> wpfControlList)

        #endregion EmitXaml

        #region IResourceable Members

        #region HasResource

        bool IResourceable.HasResource
        {
            // Checks the raw picture paths, so it can be true even when analysis failed to find
            // the file. In that case `EnumerateResources` and `GenerateResource` add nothing.
            get { return ((!string.IsNullOrEmpty(mExpandedPicture)) ||
                          (!string.IsNullOrEmpty(mCollapsedPicture))); }
        }
        #endregion HasResource

        #region EnumerateResources()

        /// <summary>
        /// Adds the resolved full paths, skipping any already in the list, so an image file shared
        /// by several items is listed once.
        /// </summary>
        void IResourceable.EnumerateResources(List<string> resList)
        {
            if ((!string.IsNullOrEmpty(mQualifiedExpandedPicture)) &&
                (!resList.Contains(mQualifiedExpandedPicture)))
                resList.Add(mQualifiedExpandedPicture);

            if ((!string.IsNullOrEmpty(mQualifiedCollapsedPicture)) &&
                (!resList.Contains(mQualifiedCollapsedPicture)))
                resList.Add(mQualifiedCollapsedPicture);
        }
        #endregion EnumerateResources()

        #region GenerateResource()

        void IResourceable.GenerateResource(IResourceWriter resWriter, ref bool resFileCreated)
        {
            if (!string.IsNullOrEmpty(mQualifiedExpandedPicture))
            {
                // A case-insensitive ".ICO" ending loads the file as an Icon. Any other file is
                // loaded with Image.FromFile, which throws if the file is not a readable image.
                if (mQualifiedExpandedPicture.EndsWith(".ICO", StringComparison.OrdinalIgnoreCase))
                {
                    System.Drawing.Icon ico = new Icon(mQualifiedExpandedPicture);
                    resWriter.AddResource(mExpandedResourceName, ico);
                    ico = null;
                }
                else
                {
                    Image image = Image.FromFile(mQualifiedExpandedPicture);
                    resWriter.AddResource(mExpandedResourceName, image);
                    image = null;
                }
                // The flag is only ever set to true, so an earlier true from the caller is kept
                // when this pane adds nothing.
                resFileCreated = true;
            }
            if (!string.IsNullOrEmpty(mQualifiedCollapsedPicture))
            {
                if (mQualifiedCollapsedPicture.EndsWith(".ICO", StringComparison.OrdinalIgnoreCase))
                {
                    System.Drawing.Icon ico = new Icon(mQualifiedCollapsedPicture);
                    resWriter.AddResource(mCollapsedResourceName, ico);
                    ico = null;
                }
                else
                {
                    Image image = Image.FromFile(mQualifiedCollapsedPicture);
                    resWriter.AddResource(mCollapsedResourceName, image);
                    image = null;
                }
                resFileCreated = true;
            }
        }
        #endregion GenerateResource()

        #endregion

        #region Private Members

        /// <summary>
        /// Names of the hosted controls in slot order, filled by whoever builds the tree through
        /// `HostedControls`.
        /// </summary>
        private List<string> mHostedControls = new List<string>();
        /// <summary>
        /// Resolved separators and controls in the order built by `Analyze`; the IL and XAML
        /// emitters both read this list.
        /// </summary>
        private SALDOMList mHostedControlRefs = new SALDOMList();

        private string mTitle = "";
        private string mExpandedPicture = "";
        private string mCollapsedPicture = "";
        /// <summary>
        /// Full path of the expanded picture after lookup, or null when the picture is not set or
        /// was not found.
        /// </summary>
        private string mQualifiedExpandedPicture;
        /// <summary>
        /// Resource key for the expanded picture; it stays null if the file was not found.
        /// </summary>
        private string mExpandedResourceName;
        private string mQualifiedCollapsedPicture;
        private string mCollapsedResourceName;

        #endregion Private Members

        #region Public Members

        /// <summary>
        /// Exposes the live list, so names added by the caller are the ones resolved later in
        /// `Analyze`.
        /// </summary>
        public System.Collections.Generic.IList<string> HostedControls
        {
            get { return mHostedControls; }
        }
        public string Title
        {
            get { return mTitle; }
            set { mTitle = value; }
        }
        public string ExpandedPicture
        {
            get { return mExpandedPicture; }
            set { mExpandedPicture = value; }
        }
        public string CollapsedPicture
        {
            get { return mCollapsedPicture; }
            set { mCollapsedPicture = value; }
        }

        #endregion Public Members

    }
    #endregion NavPane
}
