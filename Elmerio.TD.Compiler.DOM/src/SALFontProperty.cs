/*
 * Converts a font property read from the source into its output value, covering face name, size
 * and enhancement flags. Convert picks a branch by property type and substitutes defaults when the
 * value would come from a default, parent or inheritance. It then fills ILValue and the flag
 * properties. The work runs only while the property is dirty, so ILValue and the flags hold
 * meaningful values only after Convert has run.
 */
using System;

namespace Elmerio.TD.Compiler.DOM {
  public class SALFontProperty : SALPropertyBase {
    private string mILValue;
    private bool mStrikeThrough = false;
    private bool mUnderline = false;
    private bool mNonTrueTypeFont = false;

    public bool NonTrueTypeFont {
      get { return mNonTrueTypeFont; }
    }
    public bool StrikeThrough {
      get { return mStrikeThrough; }
    }

    public bool Underline {
      get { return mUnderline; }
    }

    public SALFontProperty(
      PropertyType newPropType
      , Typhoon.Datatype parentType
      , string newPropValue
      , SALPropertyInstruction newPropInstruction
      , PropertyTargetInfo newTargetInfoWinform
    ) : base(newPropType, parentType, newPropValue, newPropInstruction, newTargetInfoWinform) { }

    public override string ILValue {
      get { return mILValue; }
    }

    public override void Convert(ISALDOM parent) {
      // mIsDirty is cleared at the end, so repeat calls do nothing until it is set again.
      if (mIsDirty) {
        switch (mPropType) {

          case PropertyType.FontName:

            // Default, parent and inherited instructions are resolved here to a fixed face name.
            // The instruction is switched to specified, so the value is treated as explicit from
            // then on.
            if (
              (mPropInstruction == SALPropertyInstruction.UseDefaultValue)
              || (mPropInstruction == SALPropertyInstruction.UseParentValue)
              || (mPropInstruction == SALPropertyInstruction.UseInheritedValue)
            ) {
              mOriginalValue = "Microsoft Sans Serif";
              mPropInstruction = SALPropertyInstruction.UseSpecifiedValue;
            }

            // A leading '@' is dropped before matching, so "@Courier" maps the same way as
            // "Courier".
            if (mOriginalValue.StartsWith("@")) {
              mOriginalValue = mOriginalValue.Substring(1);
            }

            // Legacy face names map to replacement faces, and names not listed pass through
            // unchanged. Some entries also set NonTrueTypeFont, and two names raise a bad-name
            // warning while still getting a replacement.
            switch (mOriginalValue) {
              case "Courier":
                mILValue = "Courier New";
                break;
              case "Modern":
                mILValue = "Arial Narrow";
                break;
              case "MS Sans Serif":
                mILValue = "Microsoft Sans Serif";
                break;
              case "MS Serif":
                mILValue = "Times New Roman";
                break;
              case "Helv":
                mILValue = "Helvetica";
                break;
              // An empty name only raises a warning, and its output value is empty.
              case "":
                mILValue = "";
                Typhoon.CompilationContext.ErrorEngine.Add(Typhoon.ErrorPhase.DOM, Typhoon.ErrorCode.Err_DOM_FontUndefined, Typhoon.ErrorSeverity.Warning, parent.hItem, parent.Name);
                break;
              case "Arial Unicode MS":
                mNonTrueTypeFont = true;
                mILValue = "Arial";
                break;
              case "System":
                mNonTrueTypeFont = true;
                mILValue = mOriginalValue;
                break;
              case "Roman":
              case "Script":
                mNonTrueTypeFont = true;
                mILValue = "Arial Narrow";
                Typhoon.CompilationContext.ErrorEngine.Add(Typhoon.ErrorPhase.DOM, Typhoon.ErrorCode.Err_DOM_BadFontName, Typhoon.ErrorSeverity.Warning, parent.hItem, mOriginalValue, parent.Name);
                break;
              default:
                mILValue = mOriginalValue;
                break;
            }
            break;

          case PropertyType.FontSize:

            // An unset size defaults to 8, and a size of 0 becomes 12. The value stays text and is
            // never parsed, so only the empty string is rejected.
            if (
              (mPropInstruction == SALPropertyInstruction.UseDefaultValue)
              || (mPropInstruction == SALPropertyInstruction.UseParentValue)
              || (mPropInstruction == SALPropertyInstruction.UseInheritedValue)
            ) {
              mOriginalValue = "8";
              mPropInstruction = SALPropertyInstruction.UseSpecifiedValue;
            }

            if (mOriginalValue == "0") {
              mOriginalValue = "12";
            }

            // This is reached only for an explicitly empty size, since the default path has
            // already replaced any unset value.
            if (mOriginalValue == "") {
              throw new Exception("Invalid font size");
            }

            mILValue = mOriginalValue;
            break;

          case PropertyType.FontEnh:

            // Enhancements are matched as substrings, so a value naming both sets both flags. This
            // branch only ever sets the flags to true and never clears them.
            if (
              (mPropInstruction == SALPropertyInstruction.UseDefaultValue)
              || (mPropInstruction == SALPropertyInstruction.UseParentValue)
              || (mPropInstruction == SALPropertyInstruction.UseInheritedValue)
            ) {
              mOriginalValue = "";
              mPropInstruction = SALPropertyInstruction.UseSpecifiedValue;
            }

            mILValue = mOriginalValue;

            if (mILValue.Contains("Strikeout")) { mStrikeThrough = true; }

            if (mILValue.Contains("Underline")) { mUnderline = true; }
            break;
        }
        mIsDirty = false;
      }
    }

    protected override void EmitConvertedValue(int hItem) {
    }

    public override void EmitXamlProperties() {
    }
  }
}
