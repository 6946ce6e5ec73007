using System.IO;
using System.Reflection.Emit;
using System.Security;
using System.Xml;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// Base of the SAL*Property classes: the value as written in the source, the control type it
    /// belongs to and where the converted value goes. Each subclass converts the value and loads it
    /// for IL; this class writes the setter call or the XAML attribute around it.
    /// </summary>
    public abstract class SALPropertyBase : ISALProperty
    {
        protected PropertyType mPropType;
        protected Datatype mParentType;
        protected string mOriginalValue;
        protected SALPropertyInstruction mPropInstruction;
        protected PropertyTargetInfo mTargetInfo;
        /// <summary>
        /// Set whenever the value, instruction or target changes; Convert clears it.
        /// </summary>
        protected bool mIsDirty = true;

        protected SALPropertyBase(PropertyType newPropType, Datatype parentType, string newPropValue,
            SALPropertyInstruction newPropInstruction, PropertyTargetInfo newTargetInfo)
        {
            mPropType = newPropType;
            mParentType = parentType;
            mOriginalValue = newPropValue ?? "";
            mPropInstruction = newPropInstruction;
            mTargetInfo = newTargetInfo ?? new PropertyTargetInfo();
        }

        public bool AutoGen
        {
            get { return mTargetInfo.AutoGen; }
        }

        public bool IsDirty
        {
            get { return mIsDirty; }
        }

        public abstract string ILValue { get; }

        public SALPropertyInstruction Instruction
        {
            get { return mPropInstruction; }
            set
            {
                mPropInstruction = value;
                mIsDirty = true;
            }
        }

        public PropertyTargetInfo TargetInfo
        {
            get { return mTargetInfo; }
            set
            {
                mTargetInfo = value ?? new PropertyTargetInfo();
                mIsDirty = true;
            }
        }

        public PropertyType Type
        {
            get { return mPropType; }
            set { mPropType = value; }
        }

        public string Value
        {
            get { return mOriginalValue; }
            set
            {
                mOriginalValue = value ?? "";
                mIsDirty = true;
            }
        }

        public virtual void Convert(ISALDOM parent)
        {
            mIsDirty = false;
        }

        /// <summary>
        /// Pushes the converted value for the IL setter call.
        /// </summary>
        protected abstract void EmitConvertedValue(int hItem);

        /// <summary>
        /// A value taken from the base class is set by the base class's own code, and a property
        /// with no target has nowhere to go.
        /// </summary>
        protected bool SkipProperty()
        {
            return mPropInstruction == SALPropertyInstruction.UseInheritedValue ||
                (string.IsNullOrEmpty(mTargetInfo.XamlProp) && string.IsNullOrEmpty(mTargetInfo.ILProperty));
        }

        /// <summary>
        /// While a XAML file is being written the property goes there; otherwise it is set in IL.
        /// </summary>
        public void Emit(ISALDOM parent)
        {
            XamlTextWriter writer = XamlEngine.Instance.Writer;
            if (writer != null && writer.WriteState != WriteState.Closed)
                EmitXamlProperties();
            else
                EmitAsIL(parent);
        }

        /// <summary>
        /// this.field.set_Property(value) with the setter named by the target.
        /// </summary>
        public virtual void EmitAsIL(ISALDOM parent)
        {
            if (SkipProperty() || string.IsNullOrEmpty(mTargetInfo.ILProperty))
                return;
            Convert(parent);
            int hItem = parent.hItem;
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, hItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, parent.TrueInheritedClass + " " + parent.FullName, hItem);
            EmitConvertedValue(hItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + mTargetInfo.ILClass + "::set_" + mTargetInfo.ILProperty + "(" + mTargetInfo.ILType + ")", hItem);
        }

        /// <summary>
        /// Writes the converted value to the target's XAML attribute.
        /// </summary>
        public virtual void EmitXamlProperties()
        {
            if (SkipProperty() || string.IsNullOrEmpty(mTargetInfo.XamlProp))
                return;
            XamlEngine.Instance.Writer.WriteAttributeString(mTargetInfo.XamlProp, ILValue);
        }

        public void Save(StreamWriter savefile)
        {
            savefile.WriteLine("<Property type=\"" + mPropType.ToString() + "\" instruction=\"" + mPropInstruction.ToString() + "\">" +
                SecurityElement.Escape(mOriginalValue) + "</Property>");
        }

        public override string ToString()
        {
            return mPropType.ToString() + " = " + mOriginalValue;
        }
    }
}
