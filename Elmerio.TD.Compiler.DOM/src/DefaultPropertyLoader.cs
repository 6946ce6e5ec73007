/*
 * Loads default property values from the embedded XML resource Resources.Property_Defaults. It
 * parses the text in memory and finds every Control element. Each element's Enum attribute is
 * turned into a Datatype, which selects that control's default SALPropertyList. Each child element
 * then adds one PropertyType and value pair to that list. Controls for which GetControlDefaultList
 * returns null are skipped. The work is all static, and the constructor does nothing.
 */
using System;
using System.Xml;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    public class DefaultPropertyLoader
    {
        private const string KWD_ENUM = "Enum";
        private const string KWD_CONTROL = "Control";
        public DefaultPropertyLoader()
        {

        }

        public static void LoadDefaultProperties()
        {
            using (System.IO.StringReader txtReader = new System.IO.StringReader(Resources.Property_Defaults))
            {
                XmlDocument xDoc = new XmlDocument();
                xDoc.Load(txtReader);
                XmlNodeList controlNodes = xDoc.GetElementsByTagName(KWD_CONTROL);

                string controlEnumName;
                Datatype controlType;
                SALPropertyList propList; 
                foreach (XmlNode controlNode in controlNodes)
                {
                    controlEnumName = controlNode.Attributes[KWD_ENUM].Value;
                    controlType = Datatype.Parse(controlEnumName);
                    //Get the list of default properties for the current control
                    propList = SALPropertyList.GetControlDefaultList(controlType);
                    if (propList != null)
                    {
                        LoadProperties(propList, controlNode);  //Load the default values for each property enum
                    }
                }
            }//Using reader;
        }

        /// <summary>
        /// Every child of a Control element must be an element with an Enum attribute naming a
        /// PropertyType member (Enum.Parse is case-sensitive and throws on unknown names). The
        /// stored value is the text of the element's first child.
        /// </summary>
        private static void LoadProperties(SALPropertyList list, XmlNode controlNode)
        {
            string propEnumName;
            PropertyType propertyType;
            foreach (XmlNode propNode in controlNode.ChildNodes)
            {
                propEnumName = propNode.Attributes[KWD_ENUM].Value;
                propertyType = (PropertyType)Enum.Parse(typeof(PropertyType), propEnumName);
                list.Add ( propertyType, propNode.FirstChild.InnerText);
            }
        }
      
    }
}
