/*
 * Represents an enumeration node in the compiler's DOM whose children can only be Constant nodes,
 * and lets it act as a global symbol. During the structure analysis pass, it fills in each
 * constant's missing value by counting up from the previous value. Values come from hex literals,
 * plain numbers, or constant expressions that are parsed and resolved through the statement
 * parser. FindItem returns the matching constant's value text, so lookups made after that pass see
 * the assigned numbers. The inheritance-related symbol members mostly return null, false or
 * nothing, because an enumeration has no class links.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Forms;

using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    public class Enumeration : SALDOMBase, ISALDOM, Elmerio.TD.Compiler.Typhoon.ISymbol 
    {
        public Enumeration(ISALDOM parent)
            : base(parent)
        {
            // Setting mIsSymbol makes the base LoadSymbols register this node in the symbol table
            // under mhItem.
            mIsSymbol = true;
            mType = Datatype.Enumeration;
        }

        /// <summary>
        /// Rejecting everything but Constant makes the base AddChild throw
        /// SALDOMInvalidChildException for other children, which is what lets Analyze and FindItem
        /// treat every child as a Constant.
        /// </summary>
        protected override bool IsValidChild(ISALDOM newChild)
        {
            if (newChild is Constant)
                return true;
            else
                return false;
        }

        public override string ToString()
        {
            return "Enumeration DOM object: " + mName;
        }

        #region Analyze state...

        /// <summary>
        /// Analyzes the enumeration to be sure that the values are correct.
        /// </summary>
        public override void Analyze(AnalyzeScope scope)
        {
            bool first = true;
            // cur holds the value of the last constant that parsed or resolved; a failed parse
            // leaves it unchanged, so the next empty constant counts on from the earlier value.
            decimal cur = 0;

            if (scope == AnalyzeScope.Structure)
            {
                // Assign the values as required...
                foreach (Constant c in mChildren)
                {
                    // Assign the current value if we cannot determine one
                    // from the current psoition...
                    if (c.Value == "")
                    {
                        // Example: values "", "5", "" become "0", "5", "6". The first defaults to
                        // 0, the second sets cur to 5, and the third takes ++cur.
                        if (first)
                            c.Value = "0";
                        else
                            c.Value = (++cur).ToString();
                    }

                    // first is cleared after the leading child whether or not it had a value, so
                    // only that constant can default to zero.
                    first = false;

                    // Note the fact that the enumerations are always integer values (default base equal to zero),
                    // unless the first 2 characters of the string are 0x to indicate hex string...
                    if (c.Value.StartsWith("0x"))
                    {
                        try
                        {
                            // The prefix check is case-sensitive and parses as an int. On failure
                            // a warning is logged and cur keeps its previous value, and continue
                            // skips the decimal path either way.
                            cur = int.Parse(c.Value.Substring("0x".Length), NumberStyles.HexNumber);
                        }
                        catch (System.Exception)
                        {
                            CompilationContext.ErrorEngine.Add(new ErrorItem(ErrorCode.InvalidEnumeration, ErrorSeverity.Warning, mhItem, ""));
                        }
                        continue;
                    }
                    // Find it the simple way first (since we do numbers a LOT)...
                    bool numeric;
                    try
                    {
                        cur = decimal.Parse(c.Value);
                        numeric = true;
                    }
                    catch (System.Exception)
                    {
                        numeric = false;
                    }

                    // We need to resolve it manually..
                    string result = null;
                    // Expression resolution runs only when the text is not a plain number. When
                    // ResolveEnumValue fails it has already logged its own warning, and cur is
                    // left as it was.
                    if (!numeric && ResolveEnumValue(c.Value, ref result))
                    {
                        try
                        {
                            cur = decimal.Parse(result);
                        }
                        catch (System.Exception)
                        {
                            CompilationContext.ErrorEngine.Add(new ErrorItem(ErrorCode.InvalidEnumeration, ErrorSeverity.Warning, mhItem, ""));
                        }
                    }
                }
            }

            // NOW call the parent for any other child package state analyzers...
            base.Analyze(scope);
        }

        private bool ResolveEnumValue(string enumString, ref string newString)
        {
            Statement s = new Statement();
            Parser parser = new Parser();

            // Parse it...
            try
            {
                // The value text is parsed as a standalone statement with a fresh Parser, and any
                // exception becomes an InvalidEnumeration warning with a false result.
                s.Parse(StatementType.None, enumString, parser, null);
            }
            catch
            {
                CompilationContext.ErrorEngine.Add(new ErrorItem(ErrorCode.InvalidEnumeration, ErrorSeverity.Warning, mhItem, ""));
                return false;
            }

            // Get the resolved value...
            newString = s.StateExpression.ResolveConstant(Datatype.DecimalNative, mhItem);
            newString = newString.Replace(System.Environment.NewLine, " ");
            return true;
        }

        #endregion

        #region "ISymbol Interface..."
        private ISymbol mSideLink;

        public ISymbol ClassSymbol
        {
            get { return null; }
        }

        public Datatype DataType
        {
            get { return mType; }
        }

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
            // Does nothing at this level since we have no parent...
            return;
        }

        /// <summary>
        /// The search is linear on exact Name, and the first matching child wins if names repeat.
        /// newReference receives the constant's value text, and scopeList and searchParent are not
        /// used.
        /// </summary>
        public bool FindItem(string itemName, ref string newReference, ref ISymbol foundItem, ScopeSwitchList scopeList, bool searchParent)
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child.Name == itemName)
                {
                    newReference = (child as Constant).Value;
                    foundItem = child as ISymbol;
                    return true;
                }
            }
            return false;
        }

        public SALContext GetContext()
        {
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
            get { return true; }
        }

        public void LoadArgInfo(ArgInfoList argInfo)
        {
        }

        public override void LoadClassLinks()
        {
            // Nothing to do here...  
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

        public SymbolType SymbolType
        {
            get { return SymbolType.Enumeration; }
        }
        #endregion
    }
}
