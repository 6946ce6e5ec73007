using System.Collections.Generic;
using System.Xml;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// Where a property's value goes for one control type: the XAML attribute, the IL setter (its
    /// class, property and type) and the valid source values with their IL and WPF forms. Read from
    /// a target element of Property_xref, e.g.
    /// &lt;target xamlprop="Width" ilclass="..." ilprop="Width" iltype="int32" size="i4"&gt;.
    /// </summary>
    public class PropertyTargetInfo
    {
        private List<PropValidValue> mValidValues = new List<PropValidValue>();

        public PropertyTargetInfo()
        {
            AutoGen = true;
            XamlProp = "";
            ILClass = "";
            ILProperty = "";
            ILType = "";
            PropSize = "i4";
        }

        public CompileTarget CompileTarget { get; set; }
        public Datatype ControlTarget { get; set; }
        /// <summary>
        /// The value is fixed by the control and not taken from the source.
        /// </summary>
        public bool HardCode { get; set; }
        public bool AutoGen { get; set; }
        public string XamlProp { get; set; }
        public string ILClass { get; set; }
        public string ILProperty { get; set; }
        public string ILType { get; set; }
        /// <summary>
        /// "i2" and "i4" load a 32-bit value; any other size loads 64 bits.
        /// </summary>
        public string PropSize { get; set; }

        internal List<PropValidValue> ValidValues
        {
            get { return mValidValues; }
        }

        private static string Attribute(XmlNode node, string name, string defaultValue)
        {
            XmlAttribute attr = node.Attributes[name];
            return attr == null ? defaultValue : attr.Value;
        }

        public void Populate(XmlNode targetNode, Datatype controlType, bool autoGen)
        {
            ControlTarget = controlType;
            AutoGen = autoGen;
            XamlProp = Attribute(targetNode, "xamlprop", XamlProp);
            ILClass = Attribute(targetNode, "ilclass", ILClass);
            ILProperty = Attribute(targetNode, "ilprop", ILProperty);
            ILType = Attribute(targetNode, "iltype", ILType);
            PropSize = Attribute(targetNode, "size", PropSize);
            foreach (XmlNode valueNode in targetNode.ChildNodes)
            {
                if (valueNode.Name != "validvalue")
                    continue;
                PropValidValue value = new PropValidValue();
                value.TDName = Attribute(valueNode, "td", "");
                value.ILVal = int.Parse(Attribute(valueNode, "il", "0"));
                value.WPFName = Attribute(valueNode, "wpf", value.TDName);
                value.ignoreXaml = Attribute(valueNode, "ignorexaml", "false") == "true";
                mValidValues.Add(value);
            }
        }

        public PropertyTargetInfo Clone()
        {
            PropertyTargetInfo copy = (PropertyTargetInfo)MemberwiseClone();
            copy.mValidValues = new List<PropValidValue>(mValidValues);
            return copy;
        }
    }
}
