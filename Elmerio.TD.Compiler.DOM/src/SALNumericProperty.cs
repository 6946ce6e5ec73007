/*
 * Compiles a numeric SAL property. Convert maps the TD text to an integer IL value and a WPF name
 * through the target's ValidValues. It uses the first entry for UseDefaultValue, otherwise an
 * entry whose TDName matches, or a plain integer parse when the list is empty. EmitConvertedValue
 * then pushes that integer as a 4- or 8-byte constant. EmitXamlProperties writes one XAML
 * attribute chosen by PropertyType, using GetEnumName to map the integer back to a WPF name for
 * enum-like properties. mIsDirty, mTargetInfo, mPropInstruction and mOriginalValue come from
 * SALPropertyBase.
 */
using System;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// Handles i2, i4, i8 values
    /// </summary>
    public class SALNumericProperty : SALPropertyBase
    {
        /// <summary>
        /// Stays 0 until Convert assigns it, and ILValue and the emitters read it as is.
        /// </summary>
        private int mILValue = 0;
        /// <summary>
        /// Null until Convert assigns it.
        /// </summary>
        private string mWPFValue;
        #region "Constructors"

        public SALNumericProperty(PropertyType newPropType, Datatype parentType, string newPropValue, SALPropertyInstruction newPropInstruction, PropertyTargetInfo newTargetInfo)
            : base(newPropType, parentType, newPropValue, newPropInstruction, newTargetInfo)
        {
        }

        public override string ILValue
        {
            get
            {
                return mILValue.ToString();
            }
        }

        #endregion
        #region "Functions"

        public override void Convert(ISALDOM parent)
        {

            // Works only while mIsDirty is set. Once it is cleared, later calls do nothing.
            if (mIsDirty)
            {
                if (mTargetInfo != null)
                {
                    // With UseDefaultValue, the first ValidValues entry is the default, so the
                    // order of that list decides the default.
                    if (mPropInstruction == SALPropertyInstruction.UseDefaultValue && mTargetInfo.ValidValues.Count > 0)
                    {
                        mILValue = mTargetInfo.ValidValues[0].ILVal;
                        mWPFValue = mTargetInfo.ValidValues[0].WPFName;
                        return;
                    }

                    if (mTargetInfo.ValidValues.Count == 0)//It is possible that there are no valid values specified in the XML
                    {                                 //In this case we mus just convert the string to an integer
                        int iVal;
                        // TryParse leaves 0 on failure: "12" gives 12, while "abc" or an empty
                        // string gives 0. The WPF value is then the decimal text, e.g. "12".
                        Int32.TryParse(this.mOriginalValue, out iVal);
                        mILValue = iVal;
                        mWPFValue = mILValue.ToString();
                    }
                    else
                    {
                        // TDName is compared with ==, which is exact and case-sensitive, and the
                        // first match wins.
                        foreach (PropValidValue validVal in mTargetInfo.ValidValues)
                        {
                            if (validVal.TDName == mOriginalValue)
                            {
                                mILValue = validVal.ILVal;
                                mWPFValue = validVal.WPFName;
                                return;
                            }
                        }

                    }
                }//end if targetinfo
                mIsDirty = false;
            }        
        }//end convert()

        protected override void EmitConvertedValue(int hItem)
        {
            // Any PropSize other than "i2" or "i4" is emitted as a 64-bit load.
            if (mTargetInfo.PropSize == "i4" || mTargetInfo.PropSize == "i2")
            {
                // The operand is the decimal text of mILValue for both opcode sizes.
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I4, mILValue.ToString(), hItem);
            }//end if
            else
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I8, mILValue.ToString(), hItem);
            }


        }


        public override void EmitXamlProperties()
        {
            bool ignoreXaml;
            string xamlValue;
            // SkipProperty, inherited from the base, decides whether this property writes any
            // XAML.
            bool skip = this.SkipProperty();
            if (skip)
                return;

                    switch (mPropType)
                    {

                        case PropertyType.Justify:

                            // Justify writes the raw TD text, not the converted value.
                            XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, mOriginalValue);
                            break;

                        // Datatype writes no attribute.
                        case PropertyType.Datatype:
                            break;

                        case PropertyType.ImageStyle:
                        case PropertyType.InitialState:
                            if (mPropType == PropertyType.InitialState)
                            {
                                xamlValue = mOriginalValue;
                                // InitialState writes an attribute literally named WindowState
                                // holding the TD text.
                                XamlEngine.Instance.Writer.WriteAttributeString("WindowState", mOriginalValue);
                            }
                            else
                            {
                                xamlValue = GetEnumName(mILValue, out ignoreXaml);
                                if (!ignoreXaml)
                                    XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, xamlValue);
                            }
                            break;

                        case PropertyType.TabStyle:
                            // Uses the PropertyType overload, so the attribute name is the enum
                            // member's name. Spaces are stripped from the value, e.g. "A B"
                            // becomes "AB".
                            XamlEngine.Instance.Writer.WriteAttributeString(mPropType, mOriginalValue.Replace(" ",""));
                            break;


                        case PropertyType.Border:

                            xamlValue = GetEnumName(mILValue, out ignoreXaml);

                            if (!ignoreXaml)
                            {
                                XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, xamlValue);
                            }
                            break;

                        case PropertyType.Country :
                        case PropertyType.Corners :
                        case PropertyType.LineThickness :
                        case PropertyType.ButtonAppearance : 
                        case PropertyType.KeyboardAccelerator :
                        case PropertyType.TextAlignment:
                        case PropertyType.TextImageRelation:
                        case PropertyType.VerticalScroll:
                        case PropertyType.StringType:
                        case PropertyType.AutoFill:
                        case PropertyType.FileStorage:
                        case PropertyType.BorderThickness :
                        case PropertyType.DisplayStyle:
                        case PropertyType.ToolbarPosition : 
                        case PropertyType.ButtonStyle:
                        case PropertyType.Orientation:
                            // Reverse lookup from mILValue to its WPF name; skipped when the
                            // matching entry is flagged ignoreXaml.
                            xamlValue = GetEnumName(mILValue, out ignoreXaml);
                            if (!ignoreXaml)
                                XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, xamlValue);
                            break;

                        case PropertyType.LeftMargin:
                        case PropertyType.RightMargin:
                        case PropertyType.TopMargin:
                        case PropertyType.BottomMargin:
                            // Margins write the integer through the int overload.
                            XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, this.mILValue);
                            break;

                        case PropertyType.DockingOrientation : 
                            // Written only when Convert produced a non-empty WPF value.
                            if (mWPFValue != "" && mWPFValue != null)
                                XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, mWPFValue);
                            break;

                        default:
                            // Prefers the WPF name and falls back to the integer text when the WPF
                            // name is empty.
                            if (mWPFValue != "")
                                XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, mWPFValue);
                            else
                                XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, this.mILValue);
                            break;
                }
         }//end EmitXamlProperties

        #region "Helper Methods"

        /// <summary>
        /// Returns the WPFName of the first ValidValues entry whose ILVal equals value, and reports
        /// that entry's ignoreXaml flag. For example, with entries {0,"None"} and {1,"Single"}, a
        /// value of 1 gives "Single". With no match it returns an empty string and false, so
        /// callers then write an empty attribute.
        /// </summary>
        internal string GetEnumName(int value, out bool ignoreXaml)
        {
            string enumName;
            foreach (PropValidValue validVal in mTargetInfo.ValidValues)
            {
                if (validVal.ILVal == value)
                {
                    ignoreXaml = validVal.ignoreXaml;
                    enumName = validVal.WPFName;
                    return enumName;
                }
            }
            ignoreXaml = false;
            return String.Empty;
        }
        #endregion

        #endregion
    }

}
