/*
 * Represents a constant from an external assembly as a symbol with a name, an optional text value,
 * a data type and a side link, each of which callers may set freely. Name, FullName, SymbolName,
 * ToString and GetContext all read the one name field. Every lookup, inheritance and child query
 * answers false or null, leaves its ref and list arguments untouched, and loading members adds
 * nothing. Clone gives a shallow copy.
 */
using System;
using System.Collections.Generic;

namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// A named constant from an external assembly. It is always global, has no parent, and its
    /// value is given back as text.
    /// </summary>
    class ExternalConstant: ISymbol, ICloneable
    {
        private string mName = "";
        /// <summary>
        /// Stays null until Value is assigned; Value and GetResolvedValue both read this field.
        /// </summary>
        string mValue = null;

        /// <summary>
        /// The type is DecimalNative unless set otherwise.
        /// </summary>
        private Datatype mDataType = Datatype.DecimalNative;

        /// <summary>
        /// Only stored and handed back through SideLink; nothing else in this class reads it.
        /// </summary>
        private ISymbol mSideLink;
        /// <summary>
        /// Only stored; IsGlobalSymbol returns true whatever this flag holds.
        /// </summary>
        bool mLoadAsGlobal;


        public bool LoadAsGlobal 
        { 
            get 
            { 
               return mLoadAsGlobal;
            } 

            set 
            { 
                mLoadAsGlobal = value;
            }
        }

        public string Name
        {
            set {
                mName = value;
            }
            get { return mName; }
        }

        public string Value
        {
            get
            {
                return mValue;
            }
            set
            {
                mValue = value;
            }
        }

        public override string ToString()
        {
            return "External constant: " + mName;
        }

        public ISymbol ClassSymbol
        {
            get { return null; }
        }


        public Datatype DataType
        {
            get { return mDataType; }
            set { mDataType = value; }
        }


        /// <summary>
        /// False for any argument, null included, since the constant has no class to derive from.
        /// </summary>
        public bool DerivesFrom(ISymbol obj)
        {
            return false;
        }
        /// <summary>
        /// delegateSymbols is neither read nor changed.
        /// </summary>
        public bool DerivesFromIndirect(ISymbol obj, ref List<ISymbol> delegateSymbols)
        {
            return false;
        }


        /// <summary>
        /// Adds nothing to foundList, so a search over this symbol finds no inherited items.
        /// </summary>
        public void FindAllInheritedItems(string name, bool includeCurrent,
                FoundSymbolInfoList foundList, IList<string> delegateScopeShifts)
        {
            return;
        }     


        #region "FindItem"

        /// <summary>
        /// newReference and foundItem keep the values the caller passed in.
        /// </summary>
        public bool FindItem(string itemName, ref string newReference,
                                 ref ISymbol foundItem, ScopeSwitchList scopeList, bool searchParent) 
        { 
            return false; 
        }


        /// <summary>
        /// FullName is the same as the name. An assignment sets the name, and with it Name and
        /// SymbolName.
        /// </summary>
        public string FullName
        {
            get { return mName; }
            set { mName = value; }
        }

        /// <summary>
        /// Builds a new context on each call from the name as it is at that moment.
        /// </summary>
        public SALContext GetContext()
        {
            return new SALContext(mName);
        }

        /// <summary>
        /// Returns null until Value has been set.
        /// </summary>
        public string GetResolvedValue()
        {
            return mValue;
        }

        /// <summary>
        /// child is left as the caller passed it.
        /// </summary>
        public bool GetChild(string name, ref ISymbol child)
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


        public void LoadSymbols(SALSymbolTable st)
        {
            return;
        }


        public void MarkUsed()
        {

        }


        public ISymbol ParentSymbol
        {
            get { return null; }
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
            get { return mName; }
        }


        /// <summary>
        /// Stays ConstantSymbol even when DataType is changed.
        /// </summary>
        public SymbolType SymbolType
        {
            get
            {
                return SymbolType.ConstantSymbol;
            }
        }

        public string TrueInheritedClass
        {
            get { return null; }
        }

        #endregion

        /// <summary>
        /// Shallow copy: the clone shares the same SideLink object, while later assignments to its
        /// name or value do not affect the original.
        /// </summary>
        public object Clone()
        {
            return this.MemberwiseClone();
        }

    }
}
