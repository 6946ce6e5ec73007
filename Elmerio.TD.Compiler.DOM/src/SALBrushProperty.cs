using System;
using Elmerio.TD.Compiler.Typhoon;
using System.Windows;

namespace Elmerio.TD.Compiler.DOM
{
    public class SALBrushProperty : SALPropertyBase
    {
        string mILValue;
        bool mSkipXAML = false;

        public SALBrushProperty(
            PropertyType newPropType, Datatype parentType, string newPropValue,
            SALPropertyInstruction newPropInstruction, PropertyTargetInfo newTargetInfo)
            : base(newPropType, parentType, newPropValue, newPropInstruction, newTargetInfo)
        {
        }

        /// <summary>
        /// The value of the color to be piped to the IL generation
        /// </summary>
        public override string ILValue
        {
            // mILValue stays null until Convert has set it, and a skipped value never sets it.
            get { return mILValue; }
        }

        /// <summary>
        /// If no mapping is defined, there is no XAML in a definition
        /// of the brush. This flag is used to determine whether to skip
        /// the property.
        /// </summary>
        internal bool SkipXAML
        {
            get { return mSkipXAML; }
            set { mSkipXAML = value; }
        }

        /// <summary>
        /// Convert the brush value to its XAML form:
        /// an empty or "(none)" value is skipped, except on MDI
        /// windows, which get a grey color; any other value
        /// becomes a reference to a static resource.
        /// </summary>
        public override void Convert(ISALDOM parent)
        {
            if (mIsDirty == true)
            {
                // An empty or "(none)" value is skipped, so the control is left transparent,
                // except on MDI windows, which get a fixed grey instead.
                if (mOriginalValue == "" || mOriginalValue == "(none)")
                {
                    // if none, check if MDI window, and convert to grey;
                    // otherwise, skip the property since the control will be transparent
                    if (mParentType != Datatype.MDI)
                    {
                        mSkipXAML = true;
                    }
                    else
                    {
                        mILValue = "#FFABABAB";
                    }
                }
                else
                {
                    // For example, a value of Red becomes "{StaticResource Red}", so the XAML must
                    // have a resource with that key.
                    mILValue = "{StaticResource " + mOriginalValue + "}";
                }
                // Clearing the flag makes a second call do nothing until the value is marked dirty
                // again.
                mIsDirty = false;
            }
        }

        /// <summary>
        /// Required because the object is a sub-class:
        /// Basically, all of the work is done in
        /// Convert()
        /// </summary>
        protected override void EmitConvertedValue(int hItem)
        {
        }

        public override void EmitXamlProperties()
        {

            // The skip check must come first; otherwise a null mILValue would be written as an
            // attribute.
            if (SkipProperty() || mSkipXAML)
            {
                return;
            }

            XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, mILValue);
        }
    }
}
