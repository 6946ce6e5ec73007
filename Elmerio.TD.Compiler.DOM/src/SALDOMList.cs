/*
 * Keeps an ordered list of DOM children plus a set of the names of those added through AddChild.
 * Validate can then report one duplicate name, and GetUniqueName can produce names not yet used.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Elmerio.TD.Compiler.Typhoon;


namespace Elmerio.TD.Compiler.DOM
{
    public class SALDOMList : List<ISALDOM>
    {
        /// <summary>
        /// Names are compared case-sensitively, and children added with the inherited Add are not
        /// recorded.
        /// </summary>
        HashSet<string> mChildNames = new HashSet<string>();
        /// <summary>
        /// Only the first repeated child is kept, so Validate reports at most one duplicate.
        /// </summary>
        ISALDOM mDupSymbol;

        internal void AddChild(ISALDOM child)
        {
            if (!String.IsNullOrEmpty(child.Name))
            {
                if (mChildNames.Contains(child.Name) && mDupSymbol == null)
                    mDupSymbol = child;

                mChildNames.Add(child.Name);
            }
            this.Add(child);
        }

        internal void Validate()
        {
            if (mDupSymbol != null)
            {
                if (mDupSymbol.Type == Datatype.TabPage)
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.BuildDom, ErrorCode.BuildDom_DupTabPageName, ErrorSeverity.Continuable, mDupSymbol.hItem, mDupSymbol.Name);
                }
                else
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.BuildDom, ErrorCode.BuildDom_DupSymbolName, ErrorSeverity.Continuable, mDupSymbol.hItem, mDupSymbol.Name);
                }
            }
        }

        /// <summary>
        /// Tries the base name, then the base plus 1, 2 and so on: with "Tab" and "Tab1" taken it
        /// returns "Tab2" without adding it to the set.
        /// </summary>
        internal string GetUniqueName(string nameBase)
        {
            int i = 0;
            bool found = false;
            string candidate = nameBase;
            while (!found)
            {
                found = true;
                candidate = (i == 0) ? nameBase : nameBase + i.ToString();
                if (mChildNames.Contains(candidate))
                {
                    found = false;
                }
                i++;
            }
            return candidate;
        }
    }
}
