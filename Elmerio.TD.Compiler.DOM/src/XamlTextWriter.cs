/*
 * XmlTextWriter with helpers for XAML output. They write a namespace declaration as xmlns or
 * xmlns:prefix and an element name as prefix:name by joining strings, and they convert
 * PropertyType names, ints and bools to attribute text.
 */
using System.Xml;
using System.IO;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
	public class XamlTextWriter : XmlTextWriter
	{


        public XamlTextWriter(StringWriter writer)
            : base(writer)
        {

        }

        public void WritePrefixAttributeString(string prefix, string localName)
        {
            // A null or empty prefix declares the default namespace, e.g. xmlns="..."; otherwise
            // xmlns:x="...".
            if (string.IsNullOrEmpty(prefix))
                WriteAttributeString("xmlns", localName);
            else
                WriteAttributeString("xmlns:" + prefix, localName);
        }

        public void WritePrefixStartElement(string prefix, string localName)
        {
            if (string.IsNullOrEmpty(prefix))
                WriteStartElement(localName);
            else
                WriteStartElement(prefix + ":" + localName);
        }

        /// <summary>
        /// The attribute name is the PropertyType member's name, e.g. TabStyle.
        /// </summary>
        public void WriteAttributeString(PropertyType localName, string value)
        {

            WriteAttributeString(localName.ToString(), value.ToString());
        }

        public void WriteAttributeString(PropertyType localName, int value)
        {

            WriteAttributeString(localName.ToString(), value.ToString());
        }

        public void WriteAttributeString( string localName, int value)
        {

            WriteAttributeString(localName, value.ToString());
        }

        public void WriteAttributeString(string localName, bool value)
        {

            // bool.ToString gives "True" or "False", capitalized.
            WriteAttributeString(localName, value.ToString());
        }
	}
}
