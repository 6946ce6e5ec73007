// Stand-in for the Crystal Reports engine and viewer (outside code no registry serves): called members
// only, written from the callers. A report file is plain XML of its table fields, groups, parameters
// and report objects; Load reads it and SaveAs writes it back. It renders and prints nothing.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Xml.Linq;
using CrystalDecisions.Shared;

namespace CrystalDecisions.Shared
{
	public enum FieldValueType { UnknownField, NumberField, StringField, DateTimeField, BooleanField, BlobField }
}

namespace CrystalDecisions.CrystalReports.Engine
{
	/// <summary>
	/// <![CDATA[<Report><Table Name="T"><Field Name="A" Type="StringField"/></Table><Group Field="A"/>
	/// <Parameter Name="P"/><TextObject Name="Text1" Left="0" Width="0">x</TextObject><FieldObject Name="Column11"/></Report>]]>
	/// </summary>
	public class ReportDocument
	{
		public Database Database { get; } = new Database();
		public DataDefinition DataDefinition { get; } = new DataDefinition();
		public ReportDefinition ReportDefinition { get; } = new ReportDefinition();
		public ParameterFieldDefinitions ParameterFields { get; } = new ParameterFieldDefinitions();
		public PrintOptions PrintOptions { get; } = new PrintOptions();
		public DataSet DataSource { get; private set; }
		internal const int RowsPerPage = 50;
		internal int PageCount => Math.Max(1, ((DataSource?.Tables.Count > 0 ? DataSource.Tables[0].Rows.Count : 0) + RowsPerPage - 1) / RowsPerPage);

		public void Load(string filename)
		{
			XElement root = XDocument.Load(filename).Root;
			foreach (XElement t in root.Elements("Table"))
			{
				var table = new Table { Name = (string)t.Attribute("Name") };
				foreach (XElement f in t.Elements("Field"))
					table.Fields.Add(new DatabaseFieldDefinition { Name = (string)f.Attribute("Name"), ValueType = (FieldValueType)Enum.Parse(typeof(FieldValueType), (string)f.Attribute("Type")) });
				Database.Tables.Add(table);
			}
			foreach (XElement g in root.Elements("Group"))
			{
				string name = (string)g.Attribute("Field");
				DatabaseFieldDefinition field = Database.Tables.SelectMany(t => t.Fields).FirstOrDefault(f => f.Name == name);
				DataDefinition.Groups.Add(new Group { ConditionField = field ?? new DatabaseFieldDefinition { Name = name } });
			}
			foreach (XElement p in root.Elements("Parameter"))
				ParameterFields.Add(new ParameterFieldDefinition { Name = (string)p.Attribute("Name"), CurrentValue = (string)p.Attribute("Value") });
			foreach (XElement o in root.Elements().Where(e => e.Name == "TextObject" || e.Name == "FieldObject"))
			{
				ReportObject obj = o.Name == "TextObject" ? new TextObject { Text = o.Value } : (ReportObject)new FieldObject();
				obj.Name = (string)o.Attribute("Name");
				obj.Left = (int?)o.Attribute("Left") ?? 0;
				obj.Width = (int?)o.Attribute("Width") ?? 0;
				ReportDefinition.ReportObjects.Add(obj);
			}
		}

		/// <summary>Load reads the whole file and keeps no handle open, so there is nothing to release.</summary>
		public void Close() { }

		/// <summary>
		/// Releases nothing in this stub, unlike Crystal Reports, where Dispose frees the resources
		/// of the loaded report.
		/// </summary>
		public void Dispose() { }

		public void SetDataSource(DataSet dataSet) { DataSource = dataSet; }

		/// <summary>Parameter names match without regard to case.</summary>
		public void SetParameterValue(string name, object value)
		{
			ParameterFieldDefinition p = ParameterFields.FirstOrDefault(f => string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase));
			if (p == null)
				throw new ArgumentException("Invalid parameter name: " + name);
			p.CurrentValue = value;
		}

		/// <summary>
		/// Prints nothing and ignores every argument, unlike Crystal Reports, which sends the
		/// chosen pages and copies to the printer named in PrintOptions.
		/// </summary>
		public void PrintToPrinter(int nCopies, bool collated, int startPageN, int endPageN)
		{
		}

		public void SaveAs(string filename)
		{
			var root = new XElement("Report",
				Database.Tables.Select(t => new XElement("Table", new XAttribute("Name", t.Name ?? ""),
					t.Fields.Select(f => new XElement("Field", new XAttribute("Name", f.Name), new XAttribute("Type", f.ValueType))))),
				DataDefinition.Groups.Select(g => new XElement("Group", new XAttribute("Field", g.ConditionField.Name))),
				ParameterFields.Select(p => new XElement("Parameter", new XAttribute("Name", p.Name), p.CurrentValue == null ? null : new XAttribute("Value", p.CurrentValue))),
				ReportDefinition.ReportObjects.Select(o => new XElement(o.GetType().Name, new XAttribute("Name", o.Name),
					new XAttribute("Left", o.Left), new XAttribute("Width", o.Width), (o as TextObject)?.Text)));
			root.Save(filename);
		}
	}

	public class PrintOptions
	{
		public string PrinterName { get; set; }
	}

	public class Database { public Tables Tables { get; } = new Tables(); }
	public class Tables : List<Table> { }
	public class Table
	{
		public string Name { get; set; }
		public DatabaseFieldDefinitions Fields { get; } = new DatabaseFieldDefinitions();
	}
	public class DatabaseFieldDefinitions : List<DatabaseFieldDefinition> { }
	public class DatabaseFieldDefinition
	{
		public string Name { get; set; }
		public FieldValueType ValueType { get; set; }
	}

	public class DataDefinition { public Groups Groups { get; } = new Groups(); }
	public class Groups : List<Group> { }
	public class Group { public DatabaseFieldDefinition ConditionField { get; set; } }

	public class ParameterFieldDefinitions : List<ParameterFieldDefinition> { }
	public class ParameterFieldDefinition
	{
		public string Name { get; set; }
		public object CurrentValue { get; set; }
	}

	public class ReportDefinition { public ReportObjects ReportObjects { get; } = new ReportObjects(); }
	public class ReportObjects : List<ReportObject>
	{
		public ReportObject this[string name] => this.FirstOrDefault(o => o.Name == name);
	}
	public class ReportObject
	{
		public string Name { get; set; }
		public int Left { get; set; }
		public int Width { get; set; }
	}
	public class TextObject : ReportObject { public string Text { get; set; } }
	public class FieldObject : ReportObject { }
}

namespace CrystalDecisions.Windows.Forms
{
	/// <summary>Keeps the report it is given and the page it shows, RowsPerPage data rows to a page; it draws nothing.</summary>
	public class CrystalReportViewer : System.Windows.Forms.Control
	{
		public object ReportSource { get; set; }
		public bool ShowGotoPageButton { get; set; }
		public int CurrentPageNumber { get; private set; } = 1;
		public void ShowFirstPage() { CurrentPageNumber = 1; }
		int LastPage => (ReportSource as CrystalReports.Engine.ReportDocument)?.PageCount ?? 1;
		public void ShowLastPage() { CurrentPageNumber = LastPage; }
		public void ShowNextPage() { CurrentPageNumber = Math.Min(CurrentPageNumber + 1, LastPage); }
		public void ShowPreviousPage() { if (CurrentPageNumber > 1) CurrentPageNumber--; }
		/// <summary>
		/// Goes straight to PrintToPrinter with one copy and shows no print dialog, unlike the
		/// Crystal Reports viewer, whose PrintReport opens a print dialog first; PrintToPrinter in
		/// this stub prints nothing anyway.
		/// </summary>
		public void PrintReport() { (ReportSource as CrystalReports.Engine.ReportDocument)?.PrintToPrinter(1, false, 0, 0); }
	}
}
