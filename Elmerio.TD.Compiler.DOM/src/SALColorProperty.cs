/*
 * Turns a SAL color property value, either a "#" hex string or a color name, into a
 * System.Drawing.Color, then writes it out as IL or as a XAML attribute. Convert must run first:
 * it fills mILValue and mSkipXAML, which ILValue, EmitConvertedValue and EmitXamlProperties all
 * read. Some names resolve differently depending on the owning control's Datatype or the property
 * kind. System-color, default and unrecognised results set mSkipXAML, so EmitXamlProperties writes
 * no attribute for them.
 */
using System;
using System.Linq;
using System.Drawing;
using System.Reflection.Emit;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    public class SALColorProperty : SALPropertyBase
    {
        /// <summary>
        /// Result of Convert; holds the default (empty) Color until Convert runs on a dirty
        /// property.
        /// </summary>
        private Color mILValue;
        /// <summary>
        /// True when the converted color must not be written to XAML; Convert sets it for system
        /// colors, defaults and unrecognised names.
        /// </summary>
        private bool mSkipXAML = false;

        public SALColorProperty(PropertyType newPropType, Datatype parentType, string newPropValue, SALPropertyInstruction newPropInstruction, PropertyTargetInfo newTargetInfo)
            : base(newPropType, parentType, newPropValue, newPropInstruction, newTargetInfo)
        {
        }

        internal bool SkipXAML
        {
            get { return mSkipXAML; }
            set { mSkipXAML = value; }
        }

        public override string ILValue
        {
            get
            {
                // Color.ToString gives a descriptive form such as "Color [Black]" or "Color
                // [A=255, R=64, G=64, B=64]", not a hex value.
                return mILValue.ToString();
            }
        }

        /// <summary>
        /// Works only while mIsDirty is set and clears it at the end, so later calls keep the
        /// existing mILValue.
        /// </summary>
        public override void Convert(ISALDOM parent)
        {
            if (mIsDirty)
            {
                // Cleared first because the cases below only ever set it to true; without this, a
                // value once converted as a system color would keep suppressing XAML.
                mSkipXAML = false;
                // Inherited and default values overwrite the stored text with "Default", so they
                // take the "Default" case below.
                if (mPropInstruction == SALPropertyInstruction.UseDefaultValue || mPropInstruction == SALPropertyInstruction.UseParentValue)
                {
                    mOriginalValue = "Default";
                }

                // Convert value from SAL to IL
                if (mOriginalValue.StartsWith("#"))
                {
                    // The text after "#" is read as three two-digit hex pairs.
                    string colorAsHex = mOriginalValue.Substring(1);
                    // Short values are zero-filled on the left, so "#FF" becomes "0000FF" and a
                    // bare "#" becomes "000000"; longer values keep their extra digits, but only
                    // the first six are read.
                    colorAsHex = colorAsHex.PadLeft(6, '0');

                    int blue, green, red;

                    // Convert.ToInt32 with base 16 throws on characters that are not hex digits.
                    red = System.Convert.ToInt32(colorAsHex.Substring(0, 2), 16);
                    green = System.Convert.ToInt32(colorAsHex.Substring(2, 2), 16);
                    blue = System.Convert.ToInt32(colorAsHex.Substring(4, 2), 16);

                    // FromArgb takes red, green, blue in that order, so the first hex pair becomes
                    // the Color's blue channel and the last its red channel: "0000FF" gives R=255,
                    // G=0, B=0.
                    mILValue = Color.FromArgb(blue, green, red);
                }
                else
                {
                    // Names match exactly and case-sensitively, and several map to a different
                    // KnownColor than their own name, e.g. "Green" to LawnGreen and "Gray" or
                    // "Grey" to Silver.
                    switch (mOriginalValue)
                    {
                        case "Black":
                            mILValue = Color.FromKnownColor(KnownColor.Black);
                            break;
                        case "Red":
                            mILValue = Color.FromKnownColor(KnownColor.Red);
                            break;
                        case "Green":
                            mILValue = Color.FromKnownColor(KnownColor.LawnGreen);
                            break;
                        case "Yellow":
                            mILValue = Color.FromKnownColor(KnownColor.Yellow);
                            break;
                        case "Maize":
                            // Maize and Charcoal have no KnownColor, so they are built from RGB,
                            // and their XAML form is a "#" hex string.
                            mILValue = Color.FromArgb(255, 255, 128);
                            break;
                        case "Blue":
                            mILValue = Color.FromKnownColor(KnownColor.Blue);
                            break;
                        case "Royal Blue":
                            mILValue = Color.FromKnownColor(KnownColor.RoyalBlue);
                            break;
                        case "Magenta":
                            mILValue = Color.FromKnownColor(KnownColor.Magenta);
                            break;
                        case "Cyan":
                            mILValue = Color.FromKnownColor(KnownColor.Cyan);
                            break;
                        case "White":
                            mILValue = Color.FromKnownColor(KnownColor.White);
                            break;
                        case "Teal":
                            mILValue = Color.FromKnownColor(KnownColor.Teal);
                            break;
                        case "Gray":
                        case "Grey":
                            mILValue = Color.FromKnownColor(KnownColor.Silver);
                            break;
                        case "Dark Gray":
                            mILValue = Color.FromKnownColor(KnownColor.DarkGray);
                            break;
                        case "Light Gray":
                            mILValue = Color.FromKnownColor(KnownColor.LightGray);
                            break;
                        case "Sky":
                            mILValue = Color.FromKnownColor(KnownColor.PaleTurquoise);
                            break;
                        case "Dark Aqua":
                            mILValue = Color.FromKnownColor(KnownColor.LightSeaGreen);
                            break;
                        case "Marigold":
                            mILValue = Color.FromKnownColor(KnownColor.Coral);
                            break;
                        case "Salmon":
                            mILValue = Color.FromKnownColor(KnownColor.Salmon);
                            break;
                        case "Light Green":
                            mILValue = Color.FromKnownColor(KnownColor.LightGreen);
                            break;
                        case "Dark Green":
                            mILValue = Color.FromKnownColor(KnownColor.Green);
                            break;
                        case "Chartreuse":
                            mILValue = Color.FromKnownColor(KnownColor.Olive);
                            break;
                        case "Jade":
                            mILValue = Color.FromKnownColor(KnownColor.DarkSlateGray);
                            break;
                        case "Dark Red":
                            mILValue = Color.FromKnownColor(KnownColor.DarkRed);
                            break;
                        case "Burgundy":
                            mILValue = Color.FromKnownColor(KnownColor.Maroon);
                            break;
                        case "Light Aqua":
                            mILValue = Color.FromKnownColor(KnownColor.PaleTurquoise);
                            break;
                        case "Light Periwinkle":
                            mILValue = Color.FromKnownColor(KnownColor.LightSteelBlue);
                            break;
                        case "Periwinkle":
                            mILValue = Color.FromKnownColor(KnownColor.MediumSlateBlue);
                            break;
                        case "Dark Blue":
                            mILValue = Color.FromKnownColor(KnownColor.DarkBlue);
                            break;
                        case "Midnight Blue":
                            mILValue = Color.FromKnownColor(KnownColor.MidnightBlue);
                            break;
                        case "Orchid":
                            mILValue = Color.FromKnownColor(KnownColor.Orchid);
                            break;
                        case "Purple":
                            mILValue = Color.FromKnownColor(KnownColor.Purple);
                            break;
                        case "Charcoal":
                            mILValue = Color.FromArgb(64, 64, 64);
                            break;
                        case "3D Face Color":
                            // Text boxes and their descendants, and labels, get Transparent; group
                            // boxes get Black; only other controls get the Control system color,
                            // which also suppresses XAML.
                            if (mParentType.IsDescendantOf(Datatype.TextBox) || mParentType == Datatype.Label)
                            {
                                mILValue = Color.Transparent;
                            }
                            else if (mParentType == Datatype.GroupBox)
                            {
                                mILValue = Color.Black;
                            }
                            else
                            {
                                mILValue = SystemColors.Control;
                                mSkipXAML = true;
                            }
                            break;
                        case "System Default":
                        case "Default":
                            // Every result in this case is a system color or Black, and none of
                            // them is written to XAML.
                            mSkipXAML = true;
                            // For text color and background, a Form, MDI or ParentGrid owner gets
                            // the Window colors and any other control the Control colors; a border
                            // defaults to Black.
                            if(mPropType == PropertyType.TextColor)
                            {
                                if(mParentType == Datatype.Form || mParentType == Datatype.MDI || mParentType == Datatype.ParentGrid)
                                {
                                    mILValue = SystemColors.WindowText;
                                }
                                else
                                {
                                    mILValue = SystemColors.ControlText;
                                }
                            }
                            else if(mPropType == PropertyType.BorderColor)
                            {
                                mILValue = Color.FromKnownColor(KnownColor.Black);
                            }
                            else
                            {
                                if(mParentType == Datatype.Form || mParentType == Datatype.MDI || mParentType == Datatype.ParentGrid)
                                {
                                    mILValue = SystemColors.Window;
                                }
                                else
                                {
                                    mILValue = SystemColors.Control;
                                }
                            }                        
                            break;
                        case "3D Shadow Color":
                            mILValue = SystemColors.ControlDark;
                            mSkipXAML = true;
                            break;
                        case "3D Highlight Color":
                            mILValue = SystemColors.ControlLight;
                            mSkipXAML = true;
                            break;
                        case "System Frame Color":
                            mILValue = SystemColors.WindowFrame;
                            mSkipXAML = true;
                            break;
                        case "None":
                            mILValue = Color.Empty;
                            break;
                        case "System Text Color":
                            mILValue = SystemColors.WindowText;
                            mSkipXAML = true;
                            break;
                        case "System Window Color":
                            mILValue = SystemColors.Window;
                            mSkipXAML = true;
                            break;
                        // Any other name falls back as "Default" does but without the owner check:
                        // WindowText for text color, Window for everything else.
                        default:
                            mSkipXAML = true;
                            if (mPropType == PropertyType.TextColor)
                            {
                                mILValue = SystemColors.WindowText;
                            }
                            else
                            {
                                mILValue = SystemColors.Window;
                            }
                            break;
                    }
                }
                mIsDirty = false;
            }
        }

        /// <summary>
        /// Emits IL that leaves one Color on the evaluation stack: a system color is read back
        /// through its SystemColors getter, named from Color.Name, so it takes the value of the
        /// machine the program runs on; any other color is rebuilt from its channel bytes.
        /// </summary>
        protected override void EmitConvertedValue(int hItem)
        {
            if (mILValue.IsSystemColor)
            {
                // For SystemColors.Control the name is "Control", which gives a call to
                // SystemColors::get_Control().
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [System.Drawing]System.Drawing.Color [System.Drawing]System.Drawing.SystemColors::get_" + mILValue.Name + "()", hItem);
            }
            else
            {
                // R, G and B are pushed as int32 in the order FromArgb(int32,int32,int32) takes
                // them; Charcoal pushes 64, 64, 64.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, mILValue.R.ToString(), hItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, mILValue.G.ToString(), hItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, mILValue.B.ToString(), hItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [System.Drawing]System.Drawing.Color [System.Drawing]System.Drawing.Color::FromArgb(int32,int32,int32)", hItem);
            }
        }

        /// <summary>
        /// Writes the attribute named by mTargetInfo.XamlProp unless SkipProperty returns true or
        /// Convert marked the value to be skipped.
        /// </summary>
        public override void EmitXamlProperties()
        {
            if (SkipProperty() || mSkipXAML) return;

            // A known color is written by name, e.g. "LawnGreen"; a color built from RGB has an
            // eight-digit ARGB hex Name, so Maize becomes "#ffffff80".
            string valString = mILValue.Name;

            if (!mILValue.IsKnownColor)
                valString = "#" + valString;

            XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, valString);
        }
    }
}
