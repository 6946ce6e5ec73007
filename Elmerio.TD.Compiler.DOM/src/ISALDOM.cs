using System.Collections.Generic;
using System.Xml;
using cTyphoon = Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM {
    /// <summary> 
    /// Interface that all SAL objects inherit.
    /// </summary>
    public interface ISALDOM {
        #region references
        /// <summary>
        /// Adds a child to this element; the rules for Parent and hItem are left to implementers.
        /// </summary>
        void AddChild(ISALDOM newChild);
        /// <summary>
        /// Returns the list of child DOM entries within this one.
        /// </summary>
        SALDOMList Children { get; }
        /// <summary>
        /// Returns the class symbol at the given index.
        /// </summary>
        /// <param name="idx">Index of class in Class array</param>
        cTyphoon.ISymbol Class(int idx);
        /// <summary>
        /// Clears the usage data that ListUnusedItems and usage analysis rely on.
        /// </summary>
        void ClearUsage();
        /// <summary>
        /// Analyze the conversion capabilities of this element.
        /// </summary>
        void Analyze(AnalyzeScope scope);
        /// <summary>
        /// Returns the number of children mounted on this element
        /// </summary>
        int Count { get; }
        /// <summary>
        /// Returns the child with index = idx.  No bounds checking, so call Count first.
        /// </summary>
        ISALDOM Child(int idx);
        /// <summary>
        /// Writes this element to the output; how it relates to ISALProperty.Emit depends on the
        /// implementer.
        /// </summary>
        void Emit();
        /// <summary>
        /// Sets the access level used when this element is exported; PublicAccess is the zero
        /// value.
        /// </summary>
        AccessLevel ExportAccessLevel { get; set; }
        string FullName { get; set; }
        /// <summary>
        /// An integer handle for the item, settable by callers.
        /// </summary>
        int hItem { get; set; }
        /// <summary>
        /// Appends to the caller's list and does not create a new one, so the caller owns the list
        /// and must pass one in.
        /// </summary>
        void ListUnusedItems(List<ISALDOM> unusedItems);
        void LoadClassLinks();
        void LoadSymbols();
        void MarkDirty();
        /// <summary>
        /// Marks the element as used, for the unused items list.
        /// </summary>
        void MarkUsed();
        /// <summary>
        /// Returns the name of this group
        /// </summary>
        string Name { get; set; }
        /// <summary>
        /// Parent object within the SALDOM
        /// </summary>
        ISALDOM Parent { get; set; }
        /// <summary>
        /// Writes symbol data under the given XML node, which the caller supplies.
        /// </summary>
        void SaveSymbols(System.Xml.XmlNode parentNode);
        /// <summary>
        /// Returns the size in bytes of this gadget and all sub-gadgets.
        /// </summary>
        int Size(bool includeCode);
        /// <summary>
        /// Returns the selected parent group that defines the inherited class of this dom item.
        /// </summary>
        string TrueInheritedClass { get; }
        /// <summary>
        /// The datatype of this element, which is a different type from ISALProperty.Type.
        /// </summary>
        cTyphoon.Datatype Type { get; }
        #endregion
    }
}
