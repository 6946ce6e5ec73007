/*
 * Holds a SAL property whose value is text and emits it either as IL that loads a string literal
 * or as a XAML attribute. Convert copies the original text once while the property is dirty. The
 * emit methods then escape or rewrite that copy according to the property type, with Format values
 * passed through RefineFormatValue. EmitList turns a multi-line value into one Items.Add call per
 * line on a ComboBox or list box field.
 */
using System.Reflection.Emit;
using Elmerio.TD.Compiler.Typhoon;
namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// Use for any properties with String values.
    /// </summary>
    public class SALStringProperty : SALPropertyBase
    {

        string mILValue;
        public SALStringProperty(PropertyType newPropType, Datatype parentType, string newPropValue, 
            SALPropertyInstruction newPropInstruction, PropertyTargetInfo newTargetInfoWinform) :
            base(newPropType, parentType, newPropValue, newPropInstruction, newTargetInfoWinform)
        { 
        }

        public override string ILValue
        {
            get
            {
                return this.mILValue;
            }
        }

        public override void Convert(ISALDOM parent)
        {
            if (mIsDirty)
            {
                // No trimming or translation happens here; all rewriting is done at emit time.
                mILValue = mOriginalValue;
                this.mIsDirty = false;
            }
        }

        protected override void EmitConvertedValue(int hItem)
        {
            // InputMask and Format with the text Unformatted load an empty string literal. The
            // test reads mOriginalValue, which Convert copied into mILValue.
            if (mPropType == PropertyType.InputMask)
            {
                if (mOriginalValue.Equals("Unformatted"))
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + "\"", hItem);
                }
                else
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + AddEscapeCharacters(mILValue) + "\"", hItem);
                }
            }
            else if (mPropType == PropertyType.Format)
            {
                if (mOriginalValue.Equals("Unformatted"))
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + "\"", hItem);
                }
                else
                {
                    // Format values are rewritten by RefineFormatValue instead of being escaped.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + RefineFormatValue(mILValue) + "\"", hItem);
                }
            }
            else
            {
                // Other values are escaped so the quoted text stays a single IL string literal.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + AddEscapeCharacters(mILValue) + "\"", hItem);
            }
        }

        /// <summary>
        /// For each CRLF-separated line of the value, emits a fixed IL sequence. It loads this,
        /// loads the field named by the parent's TrueInheritedClass and FullName, and gets its
        /// Items collection. It then loads the line, calls Add, and pops the returned index so the
        /// stack stays balanced. Splitting keeps empty entries, so an empty value adds one empty
        /// item and A CRLF B adds two.
        /// </summary>
        public void EmitList(ISALDOM parent, int hItem)
        {
            string[] comboBoxValues = this.mILValue.Split(new string[] { "\r\n" }, System.StringSplitOptions.None);
            for (int loop = 0; loop < comboBoxValues.Length; loop++)
            {
				CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, hItem);
				CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, parent.TrueInheritedClass + " " + parent.FullName, hItem);
                if (mParentType == Datatype.ComboBox)
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [System.Windows.Forms]System.Windows.Forms.ComboBox/ObjectCollection [System.Windows.Forms]System.Windows.Forms.ComboBox::get_Items()", hItem);
                }
                else if (this.mParentType == Datatype.List)
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [System.Windows.Forms]System.Windows.Forms.ListBox/ObjectCollection [System.Windows.Forms]System.Windows.Forms.ListBox::get_Items()", hItem);
                }
                // Items are escaped, like other string values.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + AddEscapeCharacters(comboBoxValues[loop]) + "\"", hItem);
                if (mParentType == Datatype.ComboBox)
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance int32 [System.Windows.Forms]System.Windows.Forms.ComboBox/ObjectCollection::Add(object)", hItem);
                }
                else
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance int32 [System.Windows.Forms]System.Windows.Forms.ListBox/ObjectCollection::Add(object)", hItem);
                }

				CompilationContext.EmitEngine.AddCodeLine(OpCodes.Pop, hItem);
            }
        }

        public override void EmitXamlProperties()
        {
            switch (mPropType)
            {
                case PropertyType.Format:
                {
                    // Format is written under the fixed name ExtendedFormat instead of
                    // mTargetInfo.XamlProp.
                    XamlEngine.Instance.Writer.WriteAttributeString("ExtendedFormat", RefineFormatValue(this.mILValue));
                    break;
                }
                case PropertyType.InputMask:
                {
                    if (mILValue.Equals("Unformatted"))
                    {
                        break;
					}
                    XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, this.mILValue);
                    break;
                }
                case PropertyType.ToolTip:
                {
                    if (string.IsNullOrEmpty(mILValue))
                    {
                        break;
					}
                    XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, this.mILValue);
                    break;
                }
                case PropertyType.XAMLStyle:
                {
                    if (string.IsNullOrEmpty(mILValue))
                    {
                        break;
					}
                    // A style name S is written as {StaticResource S}.
                    XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, "{StaticResource " + this.mILValue + "}");
                    break;
                }
                // Brush and chart properties never produce a XAML attribute here.
                case PropertyType.BackgroundBrush:
                case PropertyType.TextBrush:
                case PropertyType.ChartProps:
					break;
                case PropertyType.SummaryBar:
                case PropertyType.SummaryStatistic:
                default:
                {
                    XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, this.mILValue);
                    break;
                }
            }
        }

        /// <summary>
        /// Maps control characters 1, 2 and 3 to comma, period and dollar sign, and drops every
        /// other character below a space, such as tabs and line breaks. For example, #, char 1,
        /// ##0, char 2, 00 becomes #,##0.00.
        /// </summary>
        private string RefineFormatValue(string ilValue)
        {
            System.Text.StringBuilder result = new System.Text.StringBuilder(ilValue.Length);
            foreach (char c in ilValue)
            {
                if (c == 0x01)
                {
                    result.Append(',');
                }
                else if (c == 0x02)
                {
                    result.Append('.');
                }
                else if (c == 0x03)
                {
                    result.Append('$');
                }
                else if( c >= ' ')
                {
                    result.Append(c);
                }
            }
            return result.ToString();
        }
        //<header>
        //<summary>
        //add Backslashes and quote escape
        //</summary>
        //<returns></returns>
        //</header>
        private string AddEscapeCharacters(string currentValue)
        {
            // Backslashes are doubled before quotes are escaped; in the other order, the backslash
            // added before each quote would be doubled too. The text a"b\c becomes a\"b\\c.
            return currentValue.Replace("\\", "\\\\").Replace("\"", "\\\"");
        }
    } 

} //end of namespace Elmerio.TD.Compiler.DOM
