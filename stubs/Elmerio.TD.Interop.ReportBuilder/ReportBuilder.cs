// Stand-in for the Report Builder COM server's interop (outside code no registry serves): called members
// only, written from the callers. A report is plain XML of its inputs, variables, formulas and groups
// (blocks, lines, fields). Printing, previewing and saving run the fetch protocol through the document's
// events and lay the fetched input values out as tab-separated text lines, RowsPerPage lines to a page;
// saving writes that text whatever format is asked for, printing reaches no printer.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Elmerio.TD.Interop.ReportBuilder
{
	/// <summary>
	/// Keeps one report as an in-memory tree: inputs with IDs from a per-document counter,
	/// variables, expressions, and groups keyed by type that hold blocks, lines and fields.
	/// OpenReportFile and SaveReportFile move that tree to and from XML. Print, SavePagesAs and
	/// SetPreviewWindow each regenerate by calling the handlers attached to FetchFirst, FetchNext
	/// and FetchInputData, raising GenerationNotify codes and extra break codes when a break
	/// input's value changes. Preview paging clamps the current page between 1 and the page count,
	/// which stays 1 until SetPreviewWindow has generated pages.
	/// </summary>
	public delegate bool DocumentEvents_FetchFirstEventHandler();
	public delegate bool DocumentEvents_FetchNextEventHandler();
	public delegate bool DocumentEvents_FetchInputDataEventHandler(int lIndex, string lpszInputName, int lDataType, ref object Value);
	public delegate void DocumentEvents_GenerationNotifyEventHandler(int lNotify);

	public class Application
	{
		public Documents Documents { get; } = new Documents();

		public void Quit()
		{
			foreach (Document d in Documents.ToList())
				d.Close(false);
		}

		/// <summary>Replaces the file name with the report's description.</summary>
		public bool GetFileInfo(ref string fileName)
		{
			var doc = new DocumentClass();
			if (!doc.OpenReportFile(fileName))
				return false;
			fileName = doc.Description;
			return true;
		}
	}

	public class ApplicationClass : Application { }

	public class Documents : List<Document>
	{
		public new Document Add()
		{
			var doc = new DocumentClass { Owner = this };
			base.Add(doc);
			return doc;
		}

		public Document Open(string fileName)
		{
			Document doc = Add();
			if (!doc.OpenReportFile(fileName))
			{
				doc.Close(false);
				return null;
			}
			return doc;
		}

		public Document OpenEx(string fileName, long previewOption) => Open(fileName);
	}

	public class Document
	{
		public const int RowsPerPage = 50;
		public event DocumentEvents_FetchFirstEventHandler FetchFirst;
		public event DocumentEvents_FetchNextEventHandler FetchNext;
		public event DocumentEvents_FetchInputDataEventHandler FetchInputData;
		public event DocumentEvents_GenerationNotifyEventHandler GenerationNotify;

		internal Documents Owner;
		internal string Description = "";
		internal readonly List<ReportInput> Inputs = new List<ReportInput>();
		internal readonly List<ReportVariable> Variables = new List<ReportVariable>();
		internal readonly List<ReportExpression> Expressions = new List<ReportExpression>();
		internal readonly Dictionary<int, ReportGroup> Groups = new Dictionary<int, ReportGroup>();
		int columns = 1, orientation, paperType, paperWidth, paperHeight, nextId = 1, currentPage = 1;
		string printerName = "", fileName;
		bool fetchOverride, designMode, actualSize;
		readonly Dictionary<int, string> trays = new Dictionary<int, string>();
		int[] margins = new int[4];
		List<string> preview;

		// ---- file ----
		public bool OpenReportFile(string path)
		{
			if (!File.Exists(path))
				return false;
			XElement root = XDocument.Load(path).Root;
			fileName = path;
			Description = (string)root.Attribute("Description") ?? "";
			columns = (int?)root.Attribute("Columns") ?? 1;
			orientation = (int?)root.Attribute("Orientation") ?? 0;
			foreach (XElement e in root.Elements("Input"))
				Inputs.Add(new ReportInput(this, (string)e.Attribute("Name"), (int)e.Attribute("Type"), nextId++));
			foreach (XElement e in root.Elements("Variable"))
				Variables.Add(new ReportVariable(this, (string)e.Attribute("Name"), (int)e.Attribute("Type")) { Value = (string)e.Attribute("Value") ?? "" });
			foreach (XElement e in root.Elements("Expression"))
				Expressions.Add(new ReportExpression((string)e.Attribute("Name"), e.Value, (int?)e.Attribute("Type") ?? 0));
			foreach (XElement g in root.Elements("Group"))
			{
				var group = new ReportGroup(this, (int)g.Attribute("Type"), (string)g.Attribute("Input"));
				Groups[group.Type] = group;
				foreach (XElement b in g.Elements("Block"))
				{
					ReportBlock block = group.CreateBlock((int)b.Attribute("Type"));
					block.FormulaIndex = (int?)b.Attribute("Formula") ?? -1;
					foreach (XElement l in b.Elements("Line"))
					{
						ReportLine line = block.AppendLine();
						line.SetFormulaText((string)l.Attribute("Formula") ?? "");
						foreach (XElement f in l.Elements("Field"))
						{
							ReportField field = line.CreateField();
							field.SetWidth((int?)f.Attribute("Width") ?? 0);
							field.SetFormulaText((string)f.Attribute("Formula") ?? "");
						}
					}
				}
			}
			return true;
		}

		public bool SaveReportFile(string path)
		{
			new XElement("ReportBuilder", new XAttribute("Description", Description), new XAttribute("Columns", columns), new XAttribute("Orientation", orientation),
				Inputs.Select(i => new XElement("Input", new XAttribute("Name", i.Name), new XAttribute("Type", i.DataType))),
				Variables.Select(v => new XElement("Variable", new XAttribute("Name", v.Name), new XAttribute("Type", v.DataType), new XAttribute("Value", v.Value))),
				Expressions.Select(x => new XElement("Expression", new XAttribute("Name", x.Name), new XAttribute("Type", x.DataType), x.Text)),
				Groups.Values.Select(g => new XElement("Group", new XAttribute("Type", g.Type), g.InputName == null ? null : new XAttribute("Input", g.InputName),
					g.Blocks.Select(b => new XElement("Block", new XAttribute("Type", b.Key), new XAttribute("Formula", b.Value.FormulaIndex),
						b.Value.Lines.Select(l => new XElement("Line", new XAttribute("Formula", l.Formula.Text),
							l.Fields.Select(f => new XElement("Field", new XAttribute("Width", f.Width), new XAttribute("Formula", f.Formula.Text))))))))))
				.Save(path);
			fileName = path;
			return true;
		}

		public bool ExportReportTemplate(string path) => SaveReportFile(path);

		public void Close(bool saveChanges)
		{
			if (saveChanges && fileName != null)
				SaveReportFile(fileName);
			Owner?.Remove(this);
			Owner = null;
		}

		// ---- design ----
		public void SetDesignMode(bool bDesign) { designMode = bDesign; }
		public void SetFetchOverride(bool bOverride) { fetchOverride = bOverride; }

		/// <summary>Report, page and detail groups, each with its header, detail or footer blocks.</summary>
		public bool CreateReportSkeleton()
		{
			foreach (int type in new[] { 9, 10 })
			{
				Groups[type] = new ReportGroup(this, type, null);
				Groups[type].CreateBlock(0);
				Groups[type].CreateBlock(2);
			}
			Groups[0] = new ReportGroup(this, 0, null);
			Groups[0].CreateBlock(1);
			return true;
		}

		/// <summary>One detail line with a field for each input.</summary>
		public void DefaultReport()
		{
			if (!Groups.ContainsKey(0))
				CreateReportSkeleton();
			ReportBlock detail = Groups[0].GetBlock(1) ?? Groups[0].CreateBlock(1);
			ReportLine line = detail.AppendLine();
			foreach (ReportInput input in Inputs)
				line.CreateField().SetFormulaText(input.Name);
		}

		public ReportInput InsertReportInput(string name, int dataType, int insertAfterId)
		{
			var input = new ReportInput(this, name, dataType, nextId++);
			Inputs.Insert(Inputs.FindIndex(i => i.ID == insertAfterId) + 1, input);
			return input;
		}

		public ReportVariable CreateReportVariable(string name, int dataType)
		{
			var variable = new ReportVariable(this, name, dataType);
			Variables.Add(variable);
			return variable;
		}

		public ReportExpression CreateReportExp(string expression, string name)
		{
			var exp = new ReportExpression(name, expression, 0);
			Expressions.Add(exp);
			return exp;
		}

		public ReportGroup CreateReportBreakGroup(int level, string inputName)
		{
			if (Inputs.All(i => i.Name != inputName))
				return null;
			return Groups[level] = new ReportGroup(this, level, inputName);
		}

		static int Join(IEnumerable<string> names, ref string list)
		{
			list = string.Join(",", names);
			return names.Count();
		}

		public int GetInputs(ref string names) => Join(Inputs.Select(i => i.Name), ref names);
		public int GetVariables(ref string names) => Join(Variables.Select(v => v.Name), ref names);
		public ReportInput GetInputFromName(string name) => Inputs.FirstOrDefault(i => i.Name == name);
		public ReportVariable GetVariableFromName(string name) => Variables.FirstOrDefault(v => v.Name == name);
		public ReportExpression GetReportExpByIndex(int index) => index >= 0 && index < Expressions.Count ? Expressions[index] : null;
		public bool GetReportExpCount(ref int count) { count = Expressions.Count; return true; }
		public ReportGroup GetReportGroup(long groupType) => Groups.TryGetValue((int)groupType, out ReportGroup g) ? g : null;
		public int GetColumnCount() => columns;
		public int GetOrientation() => orientation;

		// ---- printer ----
		public bool GetPrinterDevice(ref string device) { device = printerName; return true; }
		public bool GetPrinterDriver(ref string driver) { driver = ""; return true; }
		public bool GetPrinterPort(ref string port) { port = ""; return true; }

		public bool GetPrinterSettings(ref string name, ref long orient, ref long paper, ref long width, ref long height)
		{
			name = printerName; orient = orientation; paper = paperType; width = paperWidth; height = paperHeight;
			return true;
		}

		public bool SetPrinterSettings(string name, int orient, int paper, int width, int height)
		{
			printerName = name ?? ""; orientation = orient; paperType = paper; paperWidth = width; paperHeight = height;
			return true;
		}

		public bool SetPrinterTray(int page, string trayName) { trays[page] = trayName; return true; }
		public bool SetPageMargins(int top, int left, int bottom, int right) { margins = new[] { top, left, bottom, right }; return true; }

		// ---- generation ----
		void Notify(params int[] codes)
		{
			foreach (int code in codes)
				GenerationNotify?.Invoke(code);
		}

		/// <summary>
		/// Runs the fetch protocol: one text line of input values per fetched row, with the break
		/// group notifications (levels 1 to 8) whenever the value of a break input changes.
		/// </summary>
		List<string> Generate()
		{
			var lines = new List<string>();
			var breaks = Groups.Values.Where(g => g.Type >= 1 && g.Type <= 8).OrderBy(g => g.Type).ToList();
			var last = new Dictionary<int, string>();
			Notify(1, 2, 6, 27, 48, 4, 25, 46);
			bool more = FetchFirst != null && FetchFirst();
			while (more)
			{
				var values = new string[Inputs.Count];
				for (int i = 0; i < Inputs.Count; i++)
				{
					object value = null;
					if (FetchInputData != null && FetchInputData(i, Inputs[i].Name, Inputs[i].DataType, ref value))
						values[i] = value?.ToString() ?? "";
				}
				foreach (ReportGroup g in breaks)
				{
					string v = values[Inputs.FindIndex(i => i.Name == g.InputName)];
					if (last.TryGetValue(g.Type, out string old) && old == v)
						continue;
					if (last.ContainsKey(g.Type))
						Notify(16 + g.Type, 37 + g.Type, 58 + g.Type);
					Notify(8 + g.Type, 29 + g.Type, 50 + g.Type);
					last[g.Type] = v;
				}
				Notify(8, 29, 50);
				lines.Add(string.Join("\t", values));
				more = FetchNext != null && FetchNext();
			}
			foreach (ReportGroup g in Enumerable.Reverse(breaks).Where(b => last.ContainsKey(b.Type)))
				Notify(16 + g.Type, 37 + g.Type, 58 + g.Type);
			Notify(7, 28, 49, 5, 26, 47, 3);
			return lines;
		}

		static int PageCount(List<string> lines) => Math.Max(1, (lines.Count + RowsPerPage - 1) / RowsPerPage);

		static IEnumerable<string> Pages(List<string> lines, bool allPages, long first, long last) =>
			allPages ? lines : lines.Skip((int)(first - 1) * RowsPerPage).Take((int)(last - first + 1) * RowsPerPage);

		/// <summary>Returns the engine's codes: 7 for a bad page range, 10 for a bad copy count, 4 with no printer.</summary>
		public int Print(bool allPages, long firstPage, long lastPage, bool draft, bool collate, long copies, int flags, string device, string driver, string port)
		{
			if (!allPages && (firstPage < 1 || lastPage < firstPage))
				return 7;
			if (copies < 1)
				return 10;
			Generate();
			return string.IsNullOrEmpty(device) ? 4 : 0;
		}

		public int SavePagesAs(bool allPages, long firstPage, long lastPage, int format, string file)
		{
			if (!allPages && (firstPage < 1 || lastPage < firstPage))
				return 7;
			File.WriteAllLines(file, Pages(Generate(), allPages, firstPage, lastPage));
			return 0;
		}

		public int SavePagesAsPDF(bool allPages, long firstPage, long lastPage, int format, int fontOption, bool embed, int imageOption, bool suppress, string file) =>
			SavePagesAs(allPages, firstPage, lastPage, format, file);

		// ---- preview ----
		/// <summary>Generates the preview pages; there is no window to hand back.</summary>
		public int SetPreviewWindow(int hWndParent)
		{
			preview = Generate();
			currentPage = 1;
			return 0;
		}

		public void ResetPreview() { SetPreviewWindow(0); }
		public int GetCurrentPage() => currentPage;
		public bool IsActualSize() => actualSize;
		public void SetActualSize(bool bActual) { actualSize = bActual; }
		int LastPage => preview == null ? 1 : PageCount(preview);
		public void GotoFirstPage() { currentPage = 1; }
		public void GotoLastPage() { currentPage = LastPage; }
		public void GotoNextPage() { currentPage = Math.Min(currentPage + 1, LastPage); }
		public void GotoPreviousPage() { currentPage = Math.Max(currentPage - 1, 1); }
		/// <summary>The engine asks for the page in a dialog of its own; the stand-in has none.</summary>
		public void JumpToPage() { }

		/// <summary>The SAL report commands: 1 first, 2 last, 3 next, 4 print, 5 fit, 6 actual size, 8 previous.</summary>
		public void ExecReportCmd(int command)
		{
			switch (command)
			{
				case 1: GotoFirstPage(); break;
				case 2: GotoLastPage(); break;
				case 3: GotoNextPage(); break;
				case 4: Print(true, 0, -1, false, false, 1, 0, printerName, "", ""); break;
				case 5: SetActualSize(false); break;
				case 6: SetActualSize(true); break;
				case 8: GotoPreviousPage(); break;
				case 9: JumpToPage(); break;
			}
		}
	}

	public class DocumentClass : Document { }

	public class ReportExpression
	{
		internal string Name, Text;
		internal int DataType;
		internal ReportExpression(string name, string text, int dataType) { Name = name ?? ""; Text = text ?? ""; DataType = dataType; }
		public bool GetName(ref string name) { name = Name; return true; }
		public bool GetText(ref string text) { text = Text; return true; }
		public int GetDataType() => DataType;
	}

	public class ReportInput
	{
		readonly Document doc;
		internal string Name;
		internal int DataType;
		internal readonly int ID;
		internal ReportInput(Document doc, string name, int dataType, int id) { this.doc = doc; Name = name; DataType = dataType; ID = id; }
		public int GetID() => ID;
		public bool GetName(ref string name) { name = Name; return true; }
		public bool SetName(string name) { Name = name; return true; }
		public int GetDataType() => DataType;
		public bool SetDataType(int dataType) { DataType = dataType; return true; }
		public void Destroy() { doc.Inputs.Remove(this); }
	}

	public class ReportVariable
	{
		readonly Document doc;
		internal string Name, Value = "";
		internal int DataType;
		internal ReportVariable(Document doc, string name, int dataType) { this.doc = doc; Name = name; DataType = dataType; }
		public bool GetName(ref string name) { name = Name; return true; }
		public bool SetName(string name) { Name = name; return true; }
		public int GetDataType() => DataType;
		public bool SetDataType(int dataType) { DataType = dataType; return true; }
		public bool GetValue(ref string value) { value = Value; return true; }
		public bool SetValue(string value) { Value = value ?? ""; return true; }
		public void Destroy() { doc.Variables.Remove(this); }
	}

	public class ReportGroup
	{
		readonly Document doc;
		internal readonly int Type;
		internal readonly string InputName;
		internal readonly SortedDictionary<int, ReportBlock> Blocks = new SortedDictionary<int, ReportBlock>();
		internal ReportGroup(Document doc, int type, string inputName) { this.doc = doc; Type = type; InputName = inputName; }
		public ReportBlock GetBlock(long blockType) => Blocks.TryGetValue((int)blockType, out ReportBlock b) ? b : null;
		public ReportBlock CreateBlock(long blockType) => Blocks[(int)blockType] = new ReportBlock(doc);
		public void Destroy() { doc.Groups.Remove(Type); }
	}

	public class ReportBlock
	{
		readonly Document doc;
		internal int FormulaIndex = -1;
		internal readonly List<ReportLine> Lines = new List<ReportLine>();
		internal ReportBlock(Document doc) { this.doc = doc; }
		public int GetLineCount() => Lines.Count;
		public ReportLine GetLine(int index) => index >= 0 && index < Lines.Count ? Lines[index] : null;
		public ReportLine InsertLine(int afterIndex)
		{
			var line = new ReportLine(this);
			Lines.Insert(afterIndex + 1, line);
			return line;
		}
		public ReportLine AppendLine() => InsertLine(Lines.Count - 1);
		public ReportExpression GetFormula() => doc.GetReportExpByIndex(FormulaIndex);
		public void SetFormula(int expressionIndex) { FormulaIndex = expressionIndex; }
	}

	public class ReportLine
	{
		readonly ReportBlock block;
		internal ReportExpression Formula = new ReportExpression("", "", 0);
		internal readonly List<ReportField> Fields = new List<ReportField>();
		internal ReportLine(ReportBlock block) { this.block = block; }
		public int GetFieldCount() => Fields.Count;
		public ReportField GetField(long index) => index >= 0 && index < Fields.Count ? Fields[(int)index] : null;
		public ReportField CreateField()
		{
			var field = new ReportField(this);
			Fields.Add(field);
			return field;
		}
		public ReportExpression GetFormula() => Formula;
		public void SetFormulaText(string text) { Formula = new ReportExpression("", text, 0); }
		public void Destroy() { block.Lines.Remove(this); }
	}

	public class ReportField
	{
		readonly ReportLine line;
		internal int Width;
		internal ReportExpression Formula = new ReportExpression("", "", 0);
		internal ReportField(ReportLine line) { this.line = line; }
		public void SetWidth(int width) { Width = width; }
		public object GetFormula() => Formula;
		public void SetFormulaText(string text) { Formula = new ReportExpression("", text, 0); }
		public void Destroy() { line.Fields.Remove(this); }
	}
}
