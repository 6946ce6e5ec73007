/*
 * Converts SAL size and position text, given in inches with an optional trailing inch mark, into
 * whole device units by scaling with the vertical or horizontal DPI of a FontSizeRatio. The result
 * is emitted as an IL integer constant or as XAML layout attributes. Convert does the scaling once
 * while the property is dirty. For LocationX and LocationY it then either subtracts the offset of
 * a relative-position control at once, or stores the ratio so CalculateRelativePositionIfNeed can
 * do it later. AdjustSize lets callers shift the converted value afterwards.
 */
using System;
using System.Globalization;
using System.Reflection.Emit;
using Elmerio.TD.Compiler.Typhoon;
namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// Size properties: Window and control size and locations
    /// </summary>
    public class SALSizeProperty : SALPropertyBase
    {
        /// <summary>
        /// Converted value in device units after scaling and flooring.
        /// </summary>
        private int mILValue;
        /// <summary>
        /// Makes ToolbarSize scale by DpiY instead of DpiX plus 5; callers set it before Convert.
        /// </summary>
        private bool mConvertVertical;
        /// <summary>
        /// Records whether the relative-position offset has been applied to a location value; only
        /// Convert and AdjustPositionToParent set it.
        /// </summary>
        private RelativePosition mRelativePositionCalculated;
        /// <summary>
        /// Ratio saved by Convert so a later CalculateRelativePositionIfNeed scales with the same
        /// DPI.
        /// </summary>
        private FontSizeRatio mFontRatio;

        public bool ConvertVertical
        {
            get
            {
                return mConvertVertical;
            }
            set
            {
                mConvertVertical = value;
            }
        }

        public RelativePosition RelativePositionCalculated
        {
            get
            {
                return mRelativePositionCalculated;
            }
        }

        public SALSizeProperty(PropertyType newPropType, Datatype parentType, string newPropValue, SALPropertyInstruction newPropInstruction,
            PropertyTargetInfo newTargetInfo)
            : base(newPropType, parentType, newPropValue, newPropInstruction, newTargetInfo)
        { }

        public override string ILValue
        {
            get
            {
                return mILValue.ToString();
            }
        }

        public void Convert(ISALDOM parent, FontSizeRatio useFontRatio)
        {
            if (mIsDirty)
            {
                // Properties taking a default, inherited or parent value get a fixed text from
                // SetDefaultSize: 0 inches for locations and top/left margins, 0.5 for
                // ToolbarSize. Other types keep their text. The instruction is then switched to
                // UseSpecifiedValue.
                if (mPropInstruction == SALPropertyInstruction.UseDefaultValue || mPropInstruction == SALPropertyInstruction.UseInheritedValue || mPropInstruction == SALPropertyInstruction.UseParentValue)
                {
                    SetDefaultSize();
                    this.mPropInstruction = SALPropertyInstruction.UseSpecifiedValue;
                }

                decimal decOrgValue;
                // Parsing uses en-US rules, so a period is the decimal separator on any machine
                // culture. If TryParse fails, decOrgValue is 0 and the property converts to 0.
                CultureInfo en = new CultureInfo("en-US");
                string CurValue = mOriginalValue;
                // Strips a trailing double quote, so 1.5 followed by an inch mark parses as 1.5.
                if (CurValue.EndsWith("\""))
                {
                    CurValue = CurValue.Substring(0, CurValue.Length - 1);
                }
                decimal.TryParse(CurValue, System.Globalization.NumberStyles.Number, en, out decOrgValue);
                // A ComboBox without AlwaysShowList ignores its stored height and gets a quarter
                // inch instead; at DpiY 96 that is 24.
                if (mPropType == PropertyType.Height && mParentType == Datatype.ComboBox && !((GUIBase)parent).Properties.IsDefined(PropertyType.AlwaysShowList))
                {
                    decOrgValue = (decimal)(double)(0.25 * useFontRatio.DpiY); //Thickness of a thin border
                }
                else
                    if (mPropType == PropertyType.LocationY || mPropType == PropertyType.Height || mPropType == PropertyType.BeginY || mPropType == PropertyType.EndY 
                        || mPropType == PropertyType.TopMargin || mPropType == PropertyType.BottomMargin)
                {
					// Vertical quantities scale by DpiY, so 1.5 at 96 gives 144. TextBox heights
					// then lose 8 percent: 144 minus 11.52 is 132.48, which is floored to 132.
					decOrgValue = decOrgValue * useFontRatio.DpiY;
                    if (mPropType == PropertyType.Height && mParentType == Datatype.TextBox)
                    {
                        decOrgValue = decOrgValue - (0.08m * decOrgValue);
                    }
                }
                else if (mPropType == PropertyType.ToolbarSize)
                {
                    if (mConvertVertical)
                    {
                        decOrgValue = decOrgValue * useFontRatio.DpiY;
                    }
                    else
                    {
                        // A horizontal toolbar adds 5 units after scaling, so 0.5 inch at DpiX 96
                        // gives 53.
                        decOrgValue = (decOrgValue * useFontRatio.DpiX) + 5;
                    }
                }
                else
                {
					// All remaining types, including LocationX, Width, BeginX, EndX and
					// LeftMargin, scale by DpiX.
					decOrgValue = decOrgValue * useFontRatio.DpiX;
                }

                mILValue = (int)Math.Floor(decOrgValue);

                // Only location properties are offset, and only at once when the owning Control
                // reports EmitRelativePosition. Otherwise the value is marked NotCalculated for
                // CalculateRelativePositionIfNeed.
                if (mPropType == PropertyType.LocationX || mPropType == PropertyType.LocationY)
                {
                    if (((parent as Control) != null && (parent as Control).EmitRelativePosition))
                    {
                        AdjustPositionToParent((parent as Control), useFontRatio);
                    }
                    else
                    {
                        mFontRatio = useFontRatio;
                        mRelativePositionCalculated = RelativePosition.NotCalculated;
                    }
                }
                

                this.mIsDirty = false;
            }
        }

        /// <summary>
        /// Subtracts the relative-position control's offset from this location. A Navigator
        /// contributes its own matching location value. A Tabs control that tiles to its parent
        /// contributes its TopMargin or LeftMargin, converting that margin first if it is still
        /// dirty so its ILValue is a number. For example, Y 200 under tiled Tabs with TopMargin 30
        /// becomes 170. Other control types leave the value unchanged. Every path marks it
        /// Calculated, so CalculateRelativePositionIfNeed will not subtract it again.
        /// </summary>
        private void AdjustPositionToParent(Control parent, FontSizeRatio useFontRatio)
        {
            Control relativePosControl = parent.RelativePositionControl;
            switch (relativePosControl.Type)
            {
                case Datatype t when t == Datatype.Navigator:
                    mILValue -= int.Parse(relativePosControl.Properties[this.mPropType].ILValue);
                    break;
                case Datatype t when t == Datatype.Tabs:
                {
                    if (relativePosControl.Properties[PropertyType.TileToParent].Value == "Yes")
                    {
                        if (mPropType == PropertyType.LocationY)
                        {
                            if (relativePosControl.Properties[PropertyType.TopMargin].IsDirty)
                            {
                                (relativePosControl.Properties[PropertyType.TopMargin] as SALSizeProperty).Convert(parent, useFontRatio);
                            }
                            mILValue -= int.Parse(relativePosControl.Properties[PropertyType.TopMargin].ILValue);
                        }
                        else if (mPropType == PropertyType.LocationX)
                        {
                            if (relativePosControl.Properties[PropertyType.LeftMargin].IsDirty)
                            {
                                (relativePosControl.Properties[PropertyType.LeftMargin] as SALSizeProperty).Convert(parent, useFontRatio);
                            }
                            mILValue -= int.Parse(relativePosControl.Properties[PropertyType.LeftMargin].ILValue);
                        }
                    }
                    break;
                }
                default:
                    break;
            }
            mRelativePositionCalculated = RelativePosition.Calculated;
        }
       
        public void CalculateRelativePositionIfNeed(ISALDOM parent)
        {
            // Acts only on values Convert marked NotCalculated, and uses the font ratio saved
            // then. parent must be a Control with a RelativePositionControl.
            if (mRelativePositionCalculated == RelativePosition.NotCalculated)
            {
                AdjustPositionToParent(parent as Control, mFontRatio);
            }
        }

        private void SetDefaultSize()
        {
            if (mPropType == PropertyType.LocationX || mPropType == PropertyType.LocationY || mPropType == PropertyType.TopMargin || mPropType == PropertyType.LeftMargin)
            {
                mOriginalValue = "0\"";
            }
            else if (mPropType == PropertyType.ToolbarSize)
            {
                mOriginalValue = "0.5\"";
            }
        }

        /// <summary>
        /// Shifts the converted value by a signed amount without changing the dirty flag. A later
        /// Convert on a dirty property recomputes the value and drops the shift.
        /// </summary>
        public void AdjustSize(int adjustment)
        {
            mILValue += adjustment;
        }

        protected override void EmitConvertedValue(int hItem)
        {
            // Pushes the value as a full 32-bit ldc.i4 constant, so any int size fits.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, this.mILValue.ToString(), hItem);
        }

        public override void EmitXamlProperties()
        {
            if (SkipProperty()) 
            { 
                return;
            }
            switch (mPropType)
            {
                case PropertyType.LocationX:
                {
                    if (mParentType.IsDescendantOf(Datatype.TopLevel))
                    {
                        //Top level windows like form, dialog etc.. uses different names for Location(X,Y) 
                        XamlEngine.Instance.Writer.WriteAttributeString("Left", this.mILValue);
					}
                    else
                    {
                        // Non-top-level elements sit in a Canvas, so their X goes into the
                        // attached Canvas.Left property, and Y into Canvas.Top below.
                        XamlEngine.Instance.Writer.WriteAttributeString("Canvas" + "." + "Left", this.mILValue);
					}
                    break;
                }
                case PropertyType.LocationY:
                {
                    if (mParentType.IsDescendantOf(Datatype.TopLevel))
                    {
                        XamlEngine.Instance.Writer.WriteAttributeString("Top", this.mILValue);
					}
                    else
                    {
                        XamlEngine.Instance.Writer.WriteAttributeString("Canvas" + "." + "Top", this.mILValue);
					}
                    break;
                }
                case PropertyType.Width:
                {
                    // A TabPage writes no Width, and in place of Height it writes Dock set to
                    // Fill.
                    if (mParentType == Datatype.TabPage)
                    {
                        break;
                    }
                    // Here the PropertyType value itself is passed as the attribute name, unlike
                    // the default branch, which uses mTargetInfo.XamlProp.
                    XamlEngine.Instance.Writer.WriteAttributeString(this.mPropType, this.mILValue);
                    break;
                }
                case PropertyType.Height:
                {
                    if (mParentType == Datatype.TabPage)
                    {
                        XamlEngine.Instance.Writer.WriteAttributeString("Dock", "Fill");
                        break;
                    }
                    XamlEngine.Instance.Writer.WriteAttributeString(this.mPropType, this.mILValue);
                    break;
                }
                case PropertyType.BeginX:
                {
                    // Line start points write both the Canvas position and the target property,
                    // with the same value.
                    XamlEngine.Instance.Writer.WriteAttributeString("Canvas" + "." + "Left", this.mILValue);
                    XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, this.mILValue);
                    break;
                }
                case PropertyType.BeginY:
                {
                    XamlEngine.Instance.Writer.WriteAttributeString("Canvas" + "." + "Top", this.mILValue);
                    XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, this.mILValue);
                    break;
                }
				default:
				{
					XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, this.mILValue);
					break;
				}
            }
        }
    }
} //end of namespace Elmerio.TD.Compiler.DOM
