/*
 * Loads property descriptions from the embedded Property_xref XML into a dictionary keyed by each
 * entry's TD property name. Callers then ask, by PropertyType, which base property type applies
 * and which target entry fits a given control type. A target whose control type is AnyWindow
 * matches every control.
 */
using System.Collections.Generic;
using System.IO;
using System.Xml;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    public class PropertyLookupInfoList : Dictionary<string, PropertyLookupInfo>
    {
        public PropertyLookupInfoList(CompileTarget ct)
        {
            Initialize();
        }

        public PropertyLookupInfo this[PropertyType propType]
        {
            get
            {
                // Linear scan over the values, returning the first entry found with that
                // PropertyType, or null if none has it.
                foreach (PropertyLookupInfo pli in Values)
                {
                    if (pli.PropType == propType)
                        return pli;
                }
                return null;
            }
        }

        /// <summary>
        /// Determine the correct XAML property and destination object
        /// based upon a PropertyType and the host Control
        /// </summary>
        public bool LookupConversionTarget(
            PropertyType propType, Datatype controlType,
            ref BasePropType baseType, ref PropertyTargetInfo targetInfoWinform)
        {
            PropertyLookupInfo pli = this[propType];
            if (pli != null)
            {
                // The base type is written whenever the entry exists, even when no control target
                // matches and the method returns false.
                baseType = pli.BasePropType;

                foreach (PropertyTargetInfo pti_Sub in pli.ControlTargets)
                {
                    // The first target that is either the exact control type or AnyWindow wins, so
                    // the order of ControlTargets decides between an exact match and the wildcard.
                    if (pti_Sub.ControlTarget == controlType || pti_Sub.ControlTarget == Datatype.AnyWindow)
                    {
                        targetInfoWinform = pti_Sub;
                        if (targetInfoWinform != null)
                            break;
                    }
                }
            }

            return pli != null && targetInfoWinform != null;
        }

        /// <summary>
        /// Determine if the specified PropertyType is valid for the given host Control
        /// </summary>
        public bool IsValidPropType(PropertyType propType, Datatype controlType)
        {
            PropertyLookupInfo pli = this[propType];
            if (pli != null)
            {
                foreach (PropertyTargetInfo pti_Sub in pli.ControlTargets)
                {
                    // Same matching rule as LookupConversionTarget, but only reports whether any
                    // target fits.
                    if (pti_Sub.ControlTarget == controlType || pti_Sub.ControlTarget == Datatype.AnyWindow)
                        return true;
                }
            }
            return false;
        }

        public void Initialize()
        {
            StringReader sr = new StringReader(Elmerio.TD.Compiler.DOM.Resources.Property_xref);
            using (sr)
            {
                XmlDocument doc = new XmlDocument();
                doc.Load(sr);
                XmlNodeList nodeList = doc.GetElementsByTagName("property");
                foreach (XmlNode node in nodeList)
                {
                    PropertyLookupInfo pli = new PropertyLookupInfo();
                    pli.Populate(node);

                    // Dictionary.Add throws on a duplicate key, so each TD property name must
                    // appear once in the XML, and calling Initialize again on a filled list
                    // throws.
                    Add(pli.TDPropertyName, pli);
                }
            }
        }
    }
}
