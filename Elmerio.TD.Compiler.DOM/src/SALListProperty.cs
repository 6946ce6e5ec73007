using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// The list values of a list box or combo box, one item a line. In IL each item is added to
    /// the control's Items collection.
    /// </summary>
    public class SALListProperty : SALStringProperty
    {
        public SALListProperty(PropertyType newPropType, Datatype parentType, string newPropValue,
            SALPropertyInstruction newPropInstruction, PropertyTargetInfo newTargetInfo)
            : base(newPropType, parentType, newPropValue, newPropInstruction, newTargetInfo)
        {
        }

        public override void EmitAsIL(ISALDOM parent)
        {
            if (mPropInstruction == SALPropertyInstruction.UseInheritedValue)
                return;
            Convert(parent);
            EmitList(parent, parent.hItem);
        }
    }
}
