/*
 * An ordered linked list of scope switch steps kept in the order lookup records them. The Add
 * overloads append at the end, building the ScopeSwitchInfo from a kind and an optional name, and
 * the extra AddFirst overload prepends a newly built step.
 */
#region Using directives

using System.Collections.Generic;

#endregion

namespace Elmerio.TD.Compiler.Typhoon
{
    #region class ScopeSwitchList
    public class ScopeSwitchList : LinkedList<ScopeSwitchInfo>
    {
        public ScopeSwitchList()
        {
        }

        /// <summary>
        /// Copies the entries into the new list but shares the ScopeSwitchInfo objects, so changing
        /// SwitchType through either list shows in both.
        /// </summary>
        public ScopeSwitchList(ScopeSwitchList scopeSwitchList)
        {
            foreach (var item in scopeSwitchList)
            {
                Add(item);
            }
        }

        /*
        Add Last
        */
        public void Add(ScopeSwitchInfo scopeInfo)
        {
            AddLast(scopeInfo);
        }

        /*
        Add Last
        But using convenient overload constructors
        */
        public void Add(ScopeSwitchType newSwitchType)
        {
            AddLast(new ScopeSwitchInfo(newSwitchType));
        }

        public void Add(ScopeSwitchType newSwitchType,
                                 string newScopeName)
        {
            AddLast(new ScopeSwitchInfo(newSwitchType, newScopeName));
        }


        /// <summary>
        /// The inner call passes a ScopeSwitchInfo, so it resolves to LinkedList's own AddFirst
        /// rather than calling this overload again.
        /// </summary>
        public void AddFirst(
                 ScopeSwitchType newSwitchType,
                 string newScopeName)
        {
            this.AddFirst(
                new ScopeSwitchInfo(newSwitchType, newScopeName));
        }

    } // end ScopeSwitchList


    #endregion
}
