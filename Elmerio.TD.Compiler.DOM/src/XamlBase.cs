using System;
using System.Collections.Generic;

using Elmerio.TD.Compiler.Typhoon;
using Elmerio.TD.Compiler.DOM;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// A tree node that can write itself as a XAML element for the WPF front end. LoadNamespaces
    /// must run before EmitXaml, because element names use the prefixes it sets up.
    /// </summary>
    public class XamlBase : SALDOMBase, ISALDOM
    {
        protected bool mIsXamlRoot;
        protected bool mIsXamlSubform;
        public string XamlNamespace
        {
            get { return mXamlNamespace; }
            set { mXamlNamespace = value; }
        }
        protected string mXamlNamespace = "";
        protected string mXamlPrefix = "";
        public XamlBase()
        {
        }

        public XamlBase(ISALDOM parent)
            : base(parent)
        {
        }
      
        #region Generate of MSIL...

        /// <summary>
        /// Writes the start tag, then attributes, then child elements, and closes with an end tag
        /// followed by a newline. Attributes must come before children, because the XML writer
        /// accepts no attributes once child content has been written.
        /// </summary>
        internal virtual void EmitXaml(List<ISALDOM> wpfControlList)
        {
            try
            {
                // Write the start tag for the control....
                XamlEngine.Instance.Writer.WriteStartElement(GetStartElementNameAndPrefix());

                //Emit props and events...
                EmitXamlProperties();
                EmitXamlEvents();

                // Add the control to the WPF list which is built up in linear form (for use by
                // code in the current compilation context - "this"), since the list is only (currently)
                // used for building WPF css and mshtml files...
                if (mType == Datatype.PaneSeparator)
                    wpfControlList.Add(this);
                else if (mType == Datatype.SplitterBar)
                    wpfControlList.Add(null);
                else
                    if (mType != Datatype.TreeNode && mType != Datatype.NavPane && !(this is Menu && (this as Menu).IsSeparator))
                    wpfControlList.Add(this);

                //Emit control children...
                EmitXamlControlChildren(wpfControlList);

                // We finish this part here...
                XamlEngine.Instance.Writer.WriteEndElement();
                XamlEngine.Instance.Writer.WriteString(Environment.NewLine);
            }
            catch (EmitException e)
            {
                if (e.FailureSeverity == ErrorSeverity.Fatal)
                    throw e;
            }
            catch (System.Exception e)
            {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Emit, ErrorCode.EmitXamlFailed,
                    ErrorSeverity.Structural, mhItem, mParent.Name + "::" + mName);
            }
        }

        protected virtual void EmitXamlProperties()
        {
            //Nothing at base class...
        }

        protected virtual void EmitXamlControlChildren(List<ISALDOM> wpfControlList)
        {
            //Nothing at base class...
        }

        /// <summary>
        /// Writes one attribute for each built-in message handler, in the form event="method". User
        /// messages have no XAML event, so they are skipped.
        /// </summary>
        public virtual void EmitXamlEvents()
        {
            //Find any message functions and write them out...
            foreach (ISALDOM child in mChildren)
            {
                if (child is Function)
                {
                    var func = child as Function;
                    if (func.IsMessage)
                    {
                        if(!func.IsUserMessage)
                        XamlEngine.Instance.Writer.WriteAttributeString(func.EventName, func.EventMethodName);
                    }
                }
            }
        }

        /// <summary>
        /// Registers this node's namespace and type with the parser and caches the prefix. It then
        /// does the same for every XAML child in the subtree, recursively.
        /// </summary>
        internal void LoadNamespaces()
        {
            mXamlNamespace = GetNamespace();
            XamlEngine.Instance.NSParser.BuildMap(mXamlNamespace ,mTrueInheritedClass);
            mXamlPrefix = XamlEngine.Instance.NSMap.GetPrefix(mXamlNamespace);

            foreach (ISALDOM child in mChildren)
            {
                if (child is XamlBase)
                    (child as XamlBase).LoadNamespaces();
            }
        }

        /// <summary>
        /// Returns "prefix:Class", or just the class name if no prefix is found. Forms types are
        /// mapped to the runtime's WPF emulation namespace. A type with "[" takes the text after
        /// its last dot. A "class" reference drops the app namespace, so "class Ns.Form1" gives
        /// "Form1". Any other reference yields an empty name.
        /// </summary>
        protected string GetStartElementNameAndPrefix()
        {
            string nameAndPrefix = string.Empty;
            string ilReference, className = string.Empty, prefix = string.Empty;

            //Embedded WPFHost ILString is Elmerio::..etc
            //Embedded child grid ILString is whatever base considers it to be
            //all other controls extract from toIL

            //Check if control is embedded...
            if (!(this is Control) || !(this as Control).IsEmbedded || mType != Datatype.ChildGrid)
            {
                if (this is Control && (this as Control).IsEmbedded)
                    //Embedded control - take ILString from target...
                    ilReference = (this as Control).EmbeddedSource.TrueInheritedClass;
                    else
                    ilReference = TrueInheritedClass;

                //Replace namespace with the area of the code class library that we actually deal with...
                ilReference = ilReference.Replace("System.Windows.Forms", "Elmerio.TD.Runtime.Wpf.Emulation");
            }
            else
                //Special case for embedded child grid...
                ilReference = "class " + mClasses[0].FullName;

            //Remove legacy naming from other classes...
            ilReference = ilReference.Replace("'", "");

            //Do stuff to class name based on whats in IL reference...
            if (ilReference.Contains("["))
            {
                //Class is variant in global namespace...
                //Get class name from end of namespace...
                //Get namespace from full string...
                string nspace = GetNamespace();
                className = ilReference.Substring(ilReference.LastIndexOf(".") + 1);
                prefix = XamlEngine.Instance.NSMap.GetPrefix(nspace);
            }
            else if (ilReference.Contains("class"))
            {
                //Class is a user/designer object...
                prefix = XamlEngine.Instance.NSMap.GetPrefix(CompilationContext.AppNamespace);
                className = ilReference.Substring(ilReference.IndexOf("class ") + "class ".Length);
                className = className.Substring(className.IndexOf(CompilationContext.AppNamespace) + CompilationContext.AppNamespace.Length);
                className = className.Replace(".", "").Trim();
            }
            //else if not found we dont quite know what type we have and just leave it.

            //Check that we have no prefix still and if there is non ...
            nameAndPrefix = prefix.Length > 0 ? prefix + ":" + className : className;

            return nameAndPrefix;
        }

        /// <summary>
        /// Takes the namespace that follows a bracketed assembly prefix. For example, "[Asm]A.B.C"
        /// gives "A.B". Without brackets, the result is empty.
        /// </summary>
        protected string GetNamespace()
        {
            string nspace = string.Empty;
            string className = mTrueInheritedClass;
            //Hack for variant overrides - the type is not at the end of string...
            if (mType == Datatype.WPFHost)
                className = mType.ToILString("", true);

            //Remove the class name from the namespace...
            if (className.Contains("["))
            {
                string namespaceAndClass = className.Substring(className.LastIndexOf("]") + 1);
                int index = namespaceAndClass.LastIndexOf(".");
                if (index != -1 && index < namespaceAndClass.Length)
                {
                    nspace = namespaceAndClass.Substring(0, index);
                }
            }
            return nspace;
        }

        #endregion
    }
}
