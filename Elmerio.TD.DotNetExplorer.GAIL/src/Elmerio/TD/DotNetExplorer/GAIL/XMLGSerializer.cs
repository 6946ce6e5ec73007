/*
 * Turns ObjectValue lists into XML text under a "Parameter" root element and parses XML payloads
 * back into ObjectValue lists. Serialization uses one XmlTextWriter built in the constructor over
 * a StringWriter and StringBuilder. Each Serialize call opens the root, writes every value through
 * SerializeInternal (arrays recurse into their items), closes the root, then GetSerializedValue
 * takes the text and empties the builder for the next call. Deserialize loads the payload into an
 * XmlDocument and sends each child of the first node, by element name, to a reader for that kind.
 * Array readers call Deserialize again on their inner XML.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.IO;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
	/// <summary>
	/// Implements IXMLGSerializer and serializes using XML format
	/// </summary>
	public class XMLGSerializer : IXMLGSerializer
	{
		/// <summary>
		/// Element name that wraps every serialized payload, for both single values and lists.
		/// </summary>
		private const string ROOT_ELEMENT = "Parameter";

        /// <summary>
        /// Writer appends to StringWriterObject, which appends to StringBuilderObject; this shared
        /// buffer holds one payload at a time until GetSerializedValue clears it.
        /// </summary>
        private StringBuilder StringBuilderObject { get; set; }
        private StringWriter StringWriterObject { get; set; }
        private XmlTextWriter Writer { get; set; }

		/// <summary>
		/// Serializer class constructor
		/// </summary>
		public XMLGSerializer()
		{
            // The builder must exist before the StringWriter and the XmlTextWriter that write into
            // it.
            this.StringBuilderObject = new StringBuilder();
			this.StringWriterObject = new StringWriter(this.StringBuilderObject);
			Writer = new XmlTextWriter(StringWriterObject);
		}

		/// <summary>
		/// Start parameters in xml format
		/// </summary>
		private void AddRootStartElement()
		{
			Writer.WriteStartElement(ROOT_ELEMENT);
		}

		/// <summary>
		/// End parameter in xml format
		/// </summary>
		private void AddRootEndElement()
		{
			Writer.WriteEndElement();
		}

		/// <summary>
		/// Writes one element named by prefix. Null writes empty content, bool is upper-cased, and
		/// DateTime uses ToString, which follows the current culture. For example, prefix "NUMBER"
		/// and value true give &lt;NUMBER&gt;TRUE&lt;/NUMBER&gt;.
		/// </summary>
		private void SerializeValue(string prefix, object value)
		{
			Writer.WriteStartElement(prefix);
			if (value == null)
            {
				Writer.WriteValue(string.Empty);
            }
            else if (value is bool)
            {
				Writer.WriteValue(value.ToString().ToUpper());
            }
            else if (value is System.DateTime)
            {
				Writer.WriteValue(value.ToString());
            }
            else
            {
				Writer.WriteValue(value);
            }
			Writer.WriteEndElement();
		}

		/// <summary>
		/// Returns the serialized string
		/// </summary>
		private string GetSerializedValue()
		{
			// The text is read before the builder is emptied, so the returned payload survives the
			// clearing.
			string outString = StringWriterObject.ToString();
			StringWriterObject.Flush();
			// Emptying the builder lets the next Serialize call start from an empty buffer with
			// the same writer.
			StringBuilderObject.Remove(0, StringBuilderObject.Length);
			Writer.Flush();
			return outString;
		}

		#region Serialization

		/// <summary>
		/// Processes the type of the value
		/// </summary>
		/// <param name="value">Value to be processed</param>
		void SerializeInternal(ObjectValue value)
		{
			// The recursion starts at this logic
			// This method is called for each ObjectValue.
			if (value is ArrayValue)
			{
				// Arrays recurse, so nested arrays become nested elements.
				this.SerializeArray(value as ArrayValue);
			}
			else if (value is NullValue)
			{
				// NullValue is tested before IsComplexObject, so the shared null instance always
				// becomes an empty ObjectNull element.
				Writer.WriteStartElement("ObjectNull");
				Writer.WriteEndElement();
			}
			else if (!value.IsComplexObject)
			{
				// Simple values use their Prefix as the element name.
				this.SerializeValue(value.Prefix, value.Value);
			}
			else
			{
				//* Object Instance: Leave this!
				Writer.WriteStartElement("ObjectInstance");
				// Complex objects are written by reference: their Value is the object ID, paired
				// with the class name.
				this.SerializeValue("ObjectID", value.Value);
				this.SerializeValue("Class", value.ClassName);
				Writer.WriteEndElement();
			}
		}

		/// <summary>
		/// The length attribute is the item count, so three items give length="3". Each item goes
		/// back through SerializeInternal.
		/// </summary>
		private void SerializeArray(ArrayValue arrVal)
		{
			Writer.WriteStartElement("ARRAY");
			Writer.WriteAttributeString("length", arrVal.Items.Count.ToString());
			foreach (ObjectValue item in arrVal.Items)
			{
				this.SerializeInternal(item);
			}
			Writer.WriteEndElement();
		}

		/// <summary>
		/// Serializes an array of ObjectValue structures
		/// </summary>
		/// <param name="values">Array of Object Values</param>
		/// <returns></returns>
		public string Serialize(ObjectValueList values)
		{
			// Values are written in list order inside one root; an empty list yields an empty root
			// element.
			this.AddRootStartElement();
			foreach (ObjectValue value in values)
			{
				this.SerializeInternal(value);
			}
			this.AddRootEndElement();
			return this.GetSerializedValue();
		}

		public string Serialize(ObjectValue value)
		{
			this.AddRootStartElement();
			this.SerializeInternal(value);
			this.AddRootEndElement();
			return this.GetSerializedValue();
		}

		#endregion

		#region Deserialization
		/// <summary>
		/// Deserializes input string
		/// </summary>
		/// <param name="payLoad">string to be deserialized</param>
		/// <returns>List of objects after deserialization</returns>
		public ObjectValueList Deserialize(string payLoad)
		{
			// Null or empty input returns null, not an empty list, so callers must test for null.
			if (string.IsNullOrEmpty(payLoad))
			{
				return null;
			}

			ObjectValueList objValueList = new ObjectValueList();

			try
			{
				// Open an xml document
				System.Xml.XmlDocument xmlDoc = new System.Xml.XmlDocument();
				// With no resolver, the document does not fetch external resources such as DTDs
				// while loading.
				xmlDoc.XmlResolver = null;
				xmlDoc.Load(new System.IO.StringReader(payLoad));

				XmlNode mainNode = xmlDoc.FirstChild;
				ObjectValue objectValue;
				foreach (XmlNode childNode in mainNode)
				{
					objectValue = null;
					// Find the type of the node
					switch (childNode.Name)
					{
						// Element names pick the reader. Any name not listed here is read as a
						// simple value whose prefix is that name.
						case "ObjectInstance":
							objectValue = this.DesearilizeComplexObject(childNode);
							break;
						case "ObjectNull":
							objectValue = this.DesearilizeNullObject(childNode);
							break;
						case "Enum":
							objectValue = this.DesearilizeEnum(childNode);
							break;
						case "Array":
							objectValue = this.DesearilizeArray(childNode);
							break;
						case "Binary":
							objectValue = this.DeserializeBinary(childNode);
							break;
						default:
							objectValue = this.DesearilizeSimpleObject(childNode);
							break;
					}

					if (objectValue != null)
					{
						objValueList.Add(objectValue);
					}
				}
			}
			catch (Exception e)
			{
				// The error is logged and then rethrown, so malformed XML or bad Base64 still
				// reaches the caller.
				Utils.Log("Error parsing payload: " + e.ToString());
				throw;
			}

			return objValueList;
		}

		/// <summary>
		/// Reads child elements. The ObjectID text becomes Value as a string, and a ByRef child
		/// whose text is "true" marks a by-reference value. Other children are ignored.
		/// </summary>
		private ObjectValue DesearilizeComplexObject(XmlNode objInstNode)
		{
			ObjectValue outValue = new ObjectValue();
			outValue.IsComplexObject = true;

			foreach (XmlNode objInfoNode in objInstNode)
			{
				// Format: [Prefix]: [value]
				if (objInfoNode.Name == "ObjectID")
				{
					outValue.Value = objInfoNode.InnerText;
				}
				else if (objInfoNode.Name == "Class")
				{
					outValue.ClassName = objInfoNode.InnerText;
				}
				else if (objInfoNode.Name == "ByRef" && objInfoNode.InnerText == "true")
				{
					outValue.IsRefValue = true;
				}
			}

			return outValue;
		}

		/// <summary>
		/// Unlike the complex reader, this one takes Type, ByRef and Assembly from attributes
		/// rather than child elements.
		/// </summary>
		private ObjectValue DesearilizeNullObject(XmlNode objNullNode)
		{
			ObjectValue outValue = new ObjectValue();
			outValue.IsComplexObject = true;
			outValue.IsNull = true;

			XmlAttribute attrib = objNullNode.Attributes["Type"];
			if (attrib != null)
			{
				outValue.ClassName = attrib.Value;
			}

			attrib = objNullNode.Attributes["ByRef"];
			if (attrib != null && attrib.Value == "true")
			{
				outValue.IsRefValue = true;
			}

			attrib = objNullNode.Attributes["Assembly"];
			if (attrib != null)
			{
				outValue.Assembly = attrib.Value;
			}

			return outValue;
		}

		private ObjectValue DesearilizeArray(XmlNode arrayNode)
		{
			ArrayValue arrVal = new ArrayValue();

			// The attribute name here is lowercase "byref", unlike the "ByRef" used for objects.
			XmlAttribute refAttrib = arrayNode.Attributes["byref"];
			if (refAttrib != null)
			{
				string byRefAttribVal = refAttrib.Value;
				arrVal.IsRefValue = (byRefAttribVal == "true");
			}

			foreach (XmlNode node in arrayNode)
			{
				if (node.Name == "ArrayType")
				{
					arrVal.ClassName = node.InnerText;
				}
				else if (node.Name == "ArrayValues")
				{
					// The inner XML is wrapped in a new root and parsed by Deserialize, so items
					// of any kind, including arrays, are handled. If there is no ArrayValues
					// child, Items stays null.
					arrVal.Items = this.Deserialize("<Parameters>" + node.InnerXml + "</Parameters>");
				}
			}

			return arrVal;
		}

		/// <summary>
		/// The enum value is kept as text, together with its type name from the Type child.
		/// </summary>
		private ObjectValue DesearilizeEnum(XmlNode enumNode)
		{
			ObjectValue outValue = new ObjectValue();
			outValue.IsComplexObject = true;
			outValue.IsEnum = true;

			foreach (System.Xml.XmlNode enumProperty in enumNode)
			{
				if (enumProperty.Name == "Value")
				{
					outValue.Value = enumProperty.InnerText;
				}
				else if (enumProperty.Name == "Type")
				{
					outValue.ClassName = enumProperty.InnerText;
				}
			}
			return outValue;
		}

		private ObjectValue DeserializeBinary(XmlNode binaryValueNode)
		{
			ObjectValue outValue = new ObjectValue();

			outValue.Prefix = binaryValueNode.Name;
            // Invalid Base64 throws here. Deserialize catches it, logs it and rethrows it.
            byte[] binBuffer = System.Convert.FromBase64String(binaryValueNode.InnerText);
            outValue.Value = binBuffer;
			
			// Get Optional byref attribute
			XmlAttribute refAttrib = binaryValueNode.Attributes["byref"];
			if (refAttrib != null)
			{
				string byRefAttribVal = refAttrib.Value;
				outValue.IsRefValue = (byRefAttribVal == "true");
			}

			// Get Optional binarytype attribute
			XmlAttribute binTypeAttrib = binaryValueNode.Attributes["binarytype"];
			if (binTypeAttrib != null)
			{
				outValue.BinaryType = (string)binTypeAttrib.Value;
			}

			return outValue;
		}

		private ObjectValue DesearilizeSimpleObject(XmlNode simpleValueNode)
		{
			ObjectValue outValue = new ObjectValue();

			// Set Prefix and Value
			outValue.Prefix = simpleValueNode.Name;
			// Value is always the element's text as a string. For example, <NUMBER
			// numtype="int">5</NUMBER> gives Prefix "NUMBER", Value "5" and NumType "int".
			outValue.Value = simpleValueNode.InnerText;

			// Get Optional byref attribute
			XmlAttribute refAttrib = simpleValueNode.Attributes["byref"];
			if (refAttrib != null)
			{
				string byRefAttribVal = refAttrib.Value;
				outValue.IsRefValue = (byRefAttribVal == "true");
			}

			// Get Optional numtype attribute
			XmlAttribute numTypeAttrib = simpleValueNode.Attributes["numtype"];
			if (numTypeAttrib != null)
			{
				outValue.NumType = (string)numTypeAttrib.Value;
			}

			// Get Optional binarytype attribute
			XmlAttribute binTypeAttrib = simpleValueNode.Attributes["binarytype"];
			if (binTypeAttrib != null)
			{
				outValue.BinaryType = (string)binTypeAttrib.Value;
			}
			return outValue;
		}
		#endregion

		/// <summary>
		/// Finalizes the Serializer object so that any resources are released 
		/// in a controlled way.
		/// </summary>
		public void FinalizeWriter()
		{
			// After Close the shared writer is finished, so it cannot serialize any more payloads.
			Writer.Flush();
			Writer.Close();
		}
	}
}
