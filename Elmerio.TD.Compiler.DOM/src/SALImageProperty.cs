using System.IO;
using System.Text;
using System.Reflection.Emit;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// An image file property (a picture's or button's file name). The converted value is the file
    /// found beside the program, and the image is embedded under ResourceName.
    /// </summary>
    public class SALImageProperty : SALPropertyBase
    {
        private string mILValue = "";

        public SALImageProperty(PropertyType newPropType, Datatype parentType, string newPropValue,
            SALPropertyInstruction newPropInstruction, PropertyTargetInfo newTargetInfo)
            : base(newPropType, parentType, newPropValue, newPropInstruction, newTargetInfo)
        {
        }

        /// <summary>
        /// The resource name of an image file: its file name with every character that is not a
        /// letter, digit or dot replaced by '_', e.g. "c:\img\new file.bmp" gives "new_file.bmp".
        /// </summary>
        public static string CreateResourceName(string fileName)
        {
            StringBuilder sb = new StringBuilder();
            foreach (char c in Path.GetFileName(fileName ?? ""))
                sb.Append(char.IsLetterOrDigit(c) || c == '.' ? c : '_');
            return sb.ToString();
        }

        public override string ILValue
        {
            get
            {
                if (mIsDirty)
                    Convert(null);
                return mILValue;
            }
        }

        public string ResourceName
        {
            get { return CreateResourceName(ILValue); }
        }

        public override void Convert(ISALDOM parent)
        {
            if (mIsDirty)
            {
                mILValue = mOriginalValue == "" ? "" : Application.SearchForFile(mOriginalValue);
                mIsDirty = false;
            }
        }

        protected override void EmitConvertedValue(int hItem)
        {
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + ResourceName + "\"", hItem);
        }

        public override void EmitXamlProperties()
        {
            if (SkipProperty() || string.IsNullOrEmpty(mTargetInfo.XamlProp) || ILValue == "")
                return;
            XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, ResourceName);
        }
    }
}
