/*
 * Turns a SAL boolean property's text into a true/false flag and emits it either as an IL constant
 * or as a XAML attribute. Convert must run first, because both emit methods read the flag it sets,
 * and it only parses while the property is marked dirty.
 */
using System.Reflection.Emit;
using Elmerio.TD.Compiler.Typhoon;
namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// Boolean properties: Always enabled, Visible, Wrap Lines, Ctl3D
    /// </summary>
    public class SALBooleanProperty : SALPropertyBase
    {
        /// <summary>
        /// Parsed flag, false until Convert sees a value it accepts as true.
        /// </summary>
        private bool	mILValue;

        public SALBooleanProperty(PropertyType newPropType, Datatype parentType, string newPropValue, SALPropertyInstruction newPropInstruction,
            PropertyTargetInfo newTargetInfoWinform) :
            base(newPropType, parentType, newPropValue, newPropInstruction, newTargetInfoWinform)
        { 
        }

        public override string ILValue
        {
            get
            {
                // Reports the flag in SAL spelling, so a property read from True comes back as
                // Yes.
                return mILValue ? "Yes" : "No";
            }
        }

        public override void Convert(ISALDOM parent)
        {
            if (!mIsDirty)
            {
                return;
            }

            // Matching is exact and case-sensitive. Yes and True give true, and so does an empty
            // Visible value left at its default instruction. Text such as yes or 1 gives false.
            if (mOriginalValue == "Yes" || mOriginalValue == "True" ||
                ((mOriginalValue == "") && (mPropType == PropertyType.Visible) && (Instruction == SALPropertyInstruction.UseDefaultValue)))
            {
                mILValue = true;
            }
            else
            {
                mILValue = false;
            }
            mIsDirty = false;
        }
        
        protected override void EmitConvertedValue(int hItem)
        {
			// Disabled is loaded inverted: a true flag pushes 0 and a false flag pushes 1. Every
			// other property pushes 1 for true and 0 for false.
			if (mPropType == PropertyType.Disabled)
			{
                if (mILValue)
				{
					CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, hItem);
				}
				else
				{
					CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_1, hItem);
				}
            }
            else
            {
                if (mILValue)
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_1, hItem);
                }
                else
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, hItem);
                }
            }
        }

        public override void EmitXamlProperties()
        {
            switch (mPropType)
            {
                case PropertyType.Visible:
                {
                    if (mILValue == true)
                    {
                        //Default value of "Visible" is "true" in XAML so there is no need of including property, if its value is true
                        return; 
                    }
                    else
                    {
                        XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, this.mILValue);
                        break;
                    }
                }
                case PropertyType.Disabled:
                {
                    // As in the IL path, Disabled and HideColumnHeaders are written negated, so
                    // Disabled set to Yes writes false.
                    XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, !this.mILValue);
                    break;
                }
                case PropertyType.HideColumnHeaders:
                {
                    XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, !this.mILValue);
                    break;
                }
                case PropertyType.TileToParent:
                    {
                        // TileToParent is left out when mParentType is Datatype.UnknownControl.
                        if (mParentType != Datatype.UnknownControl)
                        {
                            XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, this.mILValue);
                        }
                        break;
                    }
                // AutoCreate never produces an attribute.
                case PropertyType.AutoCreate:
                    break;
                default:
                {
                    XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, this.mILValue);
                    break;
                }
            }
        }
    }
} //end of namespace Elmerio.TD.Compiler.DOM
