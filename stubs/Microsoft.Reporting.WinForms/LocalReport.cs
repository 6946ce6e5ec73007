// Stand-in for Microsoft ReportViewer's local report and viewer (outside code no registry here serves):
// called members only, written from the callers. Render writes the rows of the report's data
// sources as tab-separated text, RowsPerPage rows to a page, one stream per page; it lays out nothing.
using System;
using System.Collections.ObjectModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;

namespace Microsoft.Reporting.WinForms
{
	public enum ProcessingMode { Local, Remote }

	public delegate Stream CreateStreamCallback(string name, string extension, Encoding encoding, string mimeType, bool willSeek);

	public class Warning
	{
		public string Message { get; set; }
	}

	public class ReportDataSource
	{
		public ReportDataSource(string name, object dataSourceValue)
		{
			Name = name;
			Value = dataSourceValue;
		}
		public string Name { get; set; }
		public object Value { get; set; }
	}

	public class ReportDataSourceCollection : Collection<ReportDataSource> { }

	public class LocalReport
	{
		public const int RowsPerPage = 50;
		public string ReportPath { get; set; }
		public ReportDataSourceCollection DataSources { get; } = new ReportDataSourceCollection();

		DataRow[] Rows() => DataSources.Select(d => d.Value).OfType<DataTable>().SelectMany(t => t.Rows.Cast<DataRow>()).ToArray();

		public int GetTotalPages() => Math.Max(1, (Rows().Length + RowsPerPage - 1) / RowsPerPage);

		public void Render(string format, string deviceInfo, CreateStreamCallback createStream, out Warning[] warnings)
		{
			DataRow[] rows = Rows();
			for (int page = 0; page < GetTotalPages(); page++)
			{
				Stream stream = createStream(Path.GetFileNameWithoutExtension(ReportPath) + "_" + (page + 1), "txt", Encoding.UTF8, "text/plain", false);
				var writer = new StreamWriter(stream, Encoding.UTF8);
				foreach (DataRow row in rows.Skip(page * RowsPerPage).Take(RowsPerPage))
					writer.WriteLine(string.Join("\t", row.ItemArray));
				writer.Flush();
			}
			warnings = new Warning[0];
		}
	}

	/// <summary>Keeps the local report and the page it shows; it draws nothing.</summary>
	public class ReportViewer : System.Windows.Forms.Control
	{
		public ProcessingMode ProcessingMode { get; set; }
		public LocalReport LocalReport { get; } = new LocalReport();
		public int CurrentPage { get; set; } = 1;
		public System.Windows.Forms.DialogResult PrintDialog() => new System.Windows.Forms.PrintDialog().ShowDialog();
	}
}
