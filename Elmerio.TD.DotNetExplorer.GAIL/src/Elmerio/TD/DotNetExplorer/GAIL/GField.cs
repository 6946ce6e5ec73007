using System;
using System.Collections.Generic;
using System.Reflection;
using System.Xml;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
	/// <summary>
	/// Represents a Value-Field in the .NET class
	/// </summary>
	public class GField
	{
		public IGClass GClassObject { get; set; }
		public System.Reflection.FieldInfo InternalFieldInfo { get; set; }
		public string Name { get; set; }
		public string TDName { get; set; }

		public GField(IGClass gClass, FieldInfo field)
		{
			this.GClassObject = gClass;
			this.Name = field.Name;
			this.InternalFieldInfo = field;
		}

		public void Analyze(bool forWebService)
		{
			// Fields do not need to be analyzed as property/value will take care of Composite data types.
			bool outOrRef = false;
		}


		/// <summary>
		/// Emits a &lt;field&gt; with both the original and the TD-converted name, followed by its
		/// type element. loadasglobal is always false.
		/// </summary>
		internal void EmitSymbolInfo(XmlWriter writer)
		{
			writer.WriteStartElement("field");
			writer.WriteAttributeString("name", Name);
			writer.WriteAttributeString("symbol", Utils.ConvertToTDString(Name));
			writer.WriteAttributeString("loadasglobal", "false");
			writer.WriteString(Environment.NewLine);

			GBaseMethod.EmitTypeElement(writer, this.InternalFieldInfo.FieldType);

			writer.WriteString(Environment.NewLine);
			writer.WriteEndElement();
		}
	}

	/// <summary>
	/// List of fields
	/// </summary>
	public class GFieldList : List<GField>
	{

	}
}
