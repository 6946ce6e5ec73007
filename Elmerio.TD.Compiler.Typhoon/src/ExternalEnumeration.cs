/*
 * Represents an externally declared enumeration as a symbol whose members are constant values.
 * LoadFromXML turns each ENUMVALUE child into an ExternalConstant of type LongNative. It then
 * builds FullName from Assembly and from the node's namespace and name attributes, reading
 * Assembly at that moment. FindItem is the only lookup that does real work: it resolves a constant
 * name to its value string. Most other ISymbol members return fixed answers, since an enumeration
 * here has no parent, children or inheritance.
 */
using System;
using System.Collections.Generic;
using System.Xml;

using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.Typhoon
{
    class ExternalEnumeration : ISymbol, ICloneable
    {
        string mName = "";
        string mNamespace = "";

        /// <summary>
        /// Constants are kept in document order, duplicates included; FindItem returns the first
        /// match.
        /// </summary>
        List<ExternalConstant> mValues = new List<ExternalConstant>();

        internal string Assembly
        { get; set; }

        internal string Name
        {
            get
            {
                return (mName);
            }

            set
            {
                mName = value;
            }
        }

        internal string Namespace
        {
            get
            {
                return (mNamespace);
            }

            set
            {
                mNamespace = value;
            }
        }

        /// <summary>
        /// Errors are passed on to the caller; a bad node may leave the symbol partly filled, possibly
        /// with values already added but no FullName or symbol name.
        /// </summary>
        internal void LoadFromXML(XmlNode enumerationNode)
        {
            try
            {
                XmlAttribute attribute;
                ExternalConstant newConstant;

                /* First create externalconstant for each value */
                foreach (XmlNode constantNode in enumerationNode.ChildNodes)
                {
                    // Element names match without regard to case, and other child elements are
                    // ignored.
                    if (constantNode.Name.Equals("ENUMVALUE", StringComparison.OrdinalIgnoreCase))
                    {
                        newConstant = new ExternalConstant();

                        XmlAttribute name = constantNode.Attributes["name"];
                        XmlAttribute value = constantNode.Attributes["value"];
                        // A value element without name or value throws here and aborts the rest of
                        // the load, passing the error to the caller.
                        newConstant.Name = name.Value;
                        newConstant.Value = value.Value;
                        // Every constant is typed LongNative; its value is stored as the raw
                        // attribute text.
                        newConstant.DataType = Datatype.LongNative;

                        mValues.Add(newConstant);
                    }
                }

                XmlAttribute symbol = enumerationNode.Attributes["symbol"];
                XmlAttribute nr = enumerationNode.Attributes["namespace"];
                attribute = enumerationNode.Attributes["name"];

                if (attribute == null)
                {
                    throw new Exception("enumeration - missing name attribute");
                }
                if (nr == null)
                {
                    throw new Exception("enumeration - missing namespace attribute");
                }
                if (symbol != null)
                {
                    mSymbol = symbol.Value;
                }
                else
                {
                    // Without a symbol attribute, the symbol name falls back to the Name property
                    // as it stands; this method never assigns Name from the XML.
                    mSymbol = mName;
                }

                // Example: Assembly Lib, namespace Ns and name Color give [Lib]Ns.Color; a null
                // Assembly leaves the brackets empty.
                FullName = "[" + Assembly + "]" + nr.Value + "." + attribute.Value;
            }
            catch
            {
                throw;
            }
        }

        #region Getters
        
        #region ISymbol Members

        public ISymbol ClassSymbol
        {
            get { return null; }
        }

        public Datatype DataType
        {
            get { return Datatype.Enumeration; }
        }

        /// <summary>
        /// Derivation checks always fail, because an enumeration has no base symbol here.
        /// </summary>
        public bool DerivesFrom(ISymbol obj)
        {
            return false;
        }

        public bool DerivesFromIndirect(ISymbol obj, ref List<ISymbol> delegateSymbols)
        {
            return false;
        }

        public void FindAllInheritedItems(string name, bool includeCurrent, FoundSymbolInfoList foundItems, IList<string> delegateScopeShifts)
        {
            return;
        }

        /// <summary>
        /// Matches names case-sensitively and in list order; on a hit, newReference receives the
        /// constant's value text and foundItem receives the constant.
        /// </summary>
        public bool FindItem(string itemName, ref string newReference, ref ISymbol foundItem, ScopeSwitchList scopeList, bool searchParent)
        {
            foreach (var cons in mValues)
            {
                if (cons.Name == itemName)
                {
                    newReference = cons.Value;
                    foundItem = cons;

                    return true;
                }
            }

            return false;
        }

        public string FullName
        {
            get;
            set;
        }

        public SALContext GetContext()
        {
            // Builds a new context from mName on each call.
            return new SALContext(mName);
        }

        public string GetResolvedValue()
        {
            return "";
        }

        public bool GetChild(string name, ref ISymbol child)
        {
            return false;
        }

        public bool IsGlobalSymbol
        {
            // Reported as global regardless of namespace.
            get { return true; }
        }

        public void LoadArgInfo(ArgInfoList argInfo)
        {
            return;
        }

        /// <summary>
        /// Adds a MemberwiseClone, a shallow copy that shares mValues with this object, so
        /// constants added later show up in both.
        /// </summary>
        public void LoadSymbols(SALSymbolTable st)
        {
            st.AddItem(this.Clone() as ISymbol);
        }

        public void MarkUsed()
        {
            return;
        }

        public ISymbol ParentSymbol
        {
            get { return null; }
        }

        public ISymbol SideLink
        {
            get
            {
                return (mSideLink);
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
                return (mSymbol);
            }

            set
            {
                mSymbol = value;
            }
        }

        public SymbolType SymbolType
        {
            get { return SymbolType.EnumerationSymbol; }
        }

        public string TrueInheritedClass
        {
            get { return null; }
        }

        #endregion

        #endregion

        #region ICloneable Members

        public object Clone()
        {
            return MemberwiseClone();
        }

        #endregion //ICloneable

        ISymbol mSideLink = null;
        /// <summary>
        /// Stays null until LoadFromXML or the SymbolName setter assigns it.
        /// </summary>
        string mSymbol = null;
    }
}
