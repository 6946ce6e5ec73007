/*
 * Hosts an editable WPF rich-text document inside a content control and exposes it through a
 * WinForms-style text-control API, with toolbars, font combos, a ruler, a context menu and table
 * editing commands. Most property setters only cache a value in a field until Loaded takes the
 * inner editor from the container, and Loaded then copies every cached value onto it. Files pass
 * through RTF strings: LoadFile and TextInternal load them, while printing and saving rebuild a
 * separate FlowDocument from the RTF and carry page breaks across as paragraph ordinals. The
 * pageBreaks list, the search fields and the mouse fields are state shared between these paths.
 * Mouse handlers let the user drag the control's edges to resize it and drag table column borders
 * to change column widths.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Threading;
using System.Xml;
using System.Windows.Controls.Primitives;
using System.ComponentModel;
using Elmerio.TD.Common;
using System.Windows.Forms.Integration;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
	public partial class RichTextBox : ContentControl, ITextControl, IControl, ILoaded
	{
		/// <summary>
		/// Border thickness used for new tables when the caller gives none; DoInsertTable also
		/// rejects any border thinner than this.
		/// </summary>
		private const int CELL_BORDER_THICKNESS = 1;
		/// <summary>
		/// Left and right padding that SetCellProperties gives every table cell.
		/// </summary>
		private const double CELL_SIDE_PADDING = 7.2;
		/// <summary>
		/// Subtracted from every mouse X read in the textbox handlers before it is compared with
		/// column width sums or used as a drag origin.
		/// </summary>
		private const double CELL_MOUSE_OFFSET = 9.5;
		/// <summary>
		/// Distance in pixels from an edge within which HitTestCorner treats the pointer as on that
		/// edge; a point at X = 3 counts as the left edge, X = 4 does not.
		/// </summary>
		private const double MOUSE_DELTA = 4;
		/// <summary>
		/// Constant false, so Trace writes nothing.
		/// </summary>
		private const bool TRACE = false;
		/// <summary>
		/// Height given to the ruler host in Loaded.
		/// </summary>
		private const double INDENT = 20.0;

		/// <summary>
		/// Bit flags combined in the flags argument of Find; for example 3 means search upward with
		/// case matched.
		/// </summary>
		private const int SEARCH_UP = 1;
		private const int SEARCH_MATCH_CASE = 2;
		private const int SEARCH_WORD = 4;

		/// <summary>
		/// Button IDs outside buttonIDMap that EnableToolbarButton maps to the font family and font
		/// size combos.
		/// </summary>
		private const int FONT_LABEL = 22;
		private const int FONT_SIZE_LABEL = 23;

		/// <summary>
		/// Inner editor taken from the container in Loaded; null before then, so members that use
		/// it directly need Loaded to have run.
		/// </summary>
		private MyRichTextBox textbox;
		private ControlList controls;
		/// <summary>
		/// Search state kept between Find and FindNext: the string, the current position, the
		/// lowest index a backward search may return, and the flags.
		/// </summary>
		private string searchString;
		private int searchOffset;
		private int searchStartOffset;
		private int searchFlags;
		private bool wordWrap;
		private string filePath;
		/// <summary>
		/// True while SelectionChanged updates the combos, so their change handlers don't write the
		/// font back onto the selection.
		/// </summary>
		private bool selectionChanging;
		/// <summary>
		/// Set by a left press in the textbox and cleared on release; a column drag only happens
		/// while it is true.
		/// </summary>
		private bool mouseDown;
		/// <summary>
		/// Last mouse position: form coordinates during a control-edge resize, textbox X minus
		/// CELL_MOUSE_OFFSET during a column drag. Each path resets it on its own mouse down.
		/// </summary>
		private double mouseX;
		private double mouseY;
		private RulerControl rulerControl;
		/// <summary>
		/// Cell whose column the next drag will resize, chosen when the pointer is near a column
		/// border; null when none is chosen.
		/// </summary>
		private TableCell resizeCell;
		/// <summary>
		/// These values are cached by their setters and copied onto the textbox in Loaded.
		/// </summary>
		private bool vScrollBar;
		private bool hScrollBar;
		private int tabIndex;
		private bool multiline;
		private bool readOnly;
		private System.Drawing.Color backColor;
		private System.Drawing.Color foreColor;
		/// <summary>
		/// Set while content is loaded into the document; TextInternal clears it after its own
		/// load, and OpenFileClick clears it after LoadFile.
		/// </summary>
		internal bool loading;
		/// <summary>
		/// Instance whose edge the pointer last hovered with Resizable on; any mouse up clears it.
		/// </summary>
		private static RichTextBox resizeBox;
		/// <summary>
		/// Last instance that finished Loaded.
		/// </summary>
		internal static RichTextBox theBox;
		private ForegroundButton ForegroundButton;
		private BackgroundButton BackgroundButton;
		private System.Windows.Controls.ComboBox FontFamilyCombo;
		private System.Windows.Controls.ComboBox FontSizeCombo;
		private System.Windows.Controls.Button InsertTable;
		private Popup MyPopup;
		private MyRichTextBoxPanel container;
		private System.Windows.Controls.ToolBar toolbar;
		private System.Windows.Controls.ToolBar fontToolbar;
		private ToggleButton BoldButton;
		private ToggleButton ItalicButton;
		private ToggleButton UnderlineButton;
		private BorderStyle borderStyle;
		private WindowsFormsHost host;
		private StackPanel mainStack;
		private bool fontUnderline;
		private bool fontStrikethrough;

		/// <summary>
		/// Edge found under the pointer at the last mouse down; chooses the branch in
		/// HandleMouseMove.
		/// </summary>
		private Corner corner = Corner.None;
		/// <summary>
		/// Top-level paragraph blocks of the live document that begin a new page. PageCount is
		/// their count plus one, and printing and saving turn them into paragraph ordinals.
		/// </summary>
		private List<Block> pageBreaks = new List<Block>();
		private bool isRulerVisible = true;
		private bool isToolBarVisible = true;
		private bool statusBarVisible = true;

		/// <summary>
		/// Indexed by the integer value of a Corner, so its nine entries must stay in the same
		/// order as that enumeration.
		/// </summary>
		private static Cursor[] cursors = new Cursor[]
		{
			Cursors.SizeNS, Cursors.SizeNESW, Cursors.SizeNWSE, Cursors.SizeWE, Cursors.SizeWE,
			Cursors.SizeNS, Cursors.SizeNESW, Cursors.SizeNWSE, Cursors.Arrow
		};

		/// <summary>
		/// Font sizes listed in the size combo; a selection size not in this list leaves the combo
		/// with nothing selected.
		/// </summary>
		private static string[] sizes = new string[]
		{
			"8", "9", "10", "11", "12", "13", "14", "15", "16", "18", "20",
			"22", "24", "26", "28", "30", "32", "34", "36", "48", "72"
		};

		/// <summary>
		/// Toolbar element names by button ID for EnableToolbarButton; 18 and 19 have no entry and
		/// no case, so those IDs return false.
		/// </summary>
		private static readonly Dictionary<int, string> buttonIDMap = new Dictionary<int, string>
		{
			{ 0, "NewFile" },
			{ 1, "OpenFile" },
			{ 2, "SaveFile" },
			{ 3, "Print" },
			{ 4, "Cut" },
			{ 5, "Copy" },
			{ 6, "Paste" },
			{ 7, "BoldButton" },
			{ 8, "ItalicButton" },
			{ 9, "UnderlineButton" },
			{ 10, "ForegroundButton" },
			{ 11, "Numbering" },
			{ 12, "Bullets" },
			{ 13, "Left" },
			{ 14, "Center" },
			{ 15, "Right" },
			{ 16, "IncIndent" },
			{ 17, "DecIndent" },
			{ 20, "InsertImage" },
			{ 21, "InsertTable" }
		};

		/// <summary>
		/// Commands
		/// </summary>

		internal static RoutedUICommand ForegroundCommand = new RoutedUICommand("Foreground...", "Foreground", typeof(RichTextBox));
		/// <summary>
		/// Like the command above, routed commands bound in the constructor and reached from the
		/// context menu built in Loaded.
		/// </summary>
		internal static RoutedUICommand BackgroundCommand = new RoutedUICommand("Background...", "Background", typeof(RichTextBox));
		internal static RoutedUICommand InsertTableCommand = new RoutedUICommand("Insert Table...", "InsertTable", typeof(RichTextBox));
		internal static RoutedUICommand TablePropertiesCommand = new RoutedUICommand("Table Properties...", "TableProperties", typeof(RichTextBox));
		internal static RoutedUICommand InsertRowCommand = new RoutedUICommand("Insert Row", "InsertRow", typeof(RichTextBox));
		internal static RoutedUICommand InsertColumnCommand = new RoutedUICommand("Insert Column", "InsertColumn", typeof(RichTextBox));
		internal static RoutedUICommand DeleteRowCommand = new RoutedUICommand("Delete Row", "DeleteRow", typeof(RichTextBox));
		internal static RoutedUICommand DeleteColumnCommand = new RoutedUICommand("Deleta Column", "DeletaColumn", typeof(RichTextBox));

		/// <summary>
		/// Setting Multiline here only stores the field, because textbox is still null; Loaded
		/// applies it as AcceptsReturn. The insert-table and table-editing bindings carry
		/// CanExecute handlers, so their menu items grey out when the selection is not in a
		/// suitable place.
		/// </summary>
		public RichTextBox()
		{
			Application.LoadXaml(this, typeof(RichTextBox), "RichTextXaml.xaml");
			controls = new ControlList(this);
			ForegroundButton.TextBox = this;
			BackgroundButton.TextBox = this;
			Multiline = true;

			var foregroundCommandBinding = new CommandBinding(ForegroundCommand, DoForegroundCommand);
			var backgroundCommandBinding = new CommandBinding(BackgroundCommand, DoBackgroundCommand);
			var insertTableCommandBinding = new CommandBinding(InsertTableCommand, DoInsertTableCommand, CanExecuteInsertTableCommand);
			var tablePropertiesCommandBinding = new CommandBinding(TablePropertiesCommand, DoTablePropertiesCommand, CanExecuteTablePropertiesCommand);
			var insertRowCommandBinding = new CommandBinding(InsertRowCommand, DoInsertRowCommand, CanChangeTable);
			var insertColumnCommandBinding = new CommandBinding(InsertColumnCommand, DoInsertColumnCommand, CanChangeTable);
			var deleteRowCommandBinding = new CommandBinding(DeleteRowCommand, DoDeleteRowCommand, CanChangeTable);
			var deleteColumnCommandBinding = new CommandBinding(DeleteColumnCommand, DoDeleteColumnCommand, CanChangeTable);

			this.CommandBindings.Add(foregroundCommandBinding);
			this.CommandBindings.Add(backgroundCommandBinding);
			this.CommandBindings.Add(insertTableCommandBinding);
			this.CommandBindings.Add(tablePropertiesCommandBinding);
			this.CommandBindings.Add(insertRowCommandBinding);
			this.CommandBindings.Add(insertColumnCommandBinding);
			this.CommandBindings.Add(deleteRowCommandBinding);
			this.CommandBindings.Add(deleteColumnCommandBinding);

			// The family combo lists each family installed for System.Drawing by name; the size
			// combo takes the static sizes list.
			foreach (System.Drawing.FontFamily font in System.Drawing.FontFamily.Families)
			{
				FontFamilyCombo.Items.Add(new StringComboBoxItem(font.Name));
			}
			foreach (string size in sizes)
			{
				FontSizeCombo.Items.Add(new StringComboBoxItem(size));
			}
			//localize
			Utils.Localize(this, "RT");
		}

		/// <summary>
		/// Opens a colour picker popup centred over the control, aimed at the background of the
		/// selected text.
		/// </summary>
		private void DoBackgroundCommand(object sender, ExecutedRoutedEventArgs arg)
		{
			ColorPicker picker = new PopupColorPicker(MyPopup, this, TextElement.BackgroundProperty);

			MyPopup.Child = picker;
			MyPopup.Placement = PlacementMode.Center;
			MyPopup.PlacementTarget = this;
			MyPopup.IsOpen = true;
		}

		/// <summary>
		/// Removes the whole row containing the cell around the selection; CanChangeTable keeps
		/// this disabled when no cell is found.
		/// </summary>
		private void DoDeleteRowCommand(object sender, ExecutedRoutedEventArgs arg)
		{
			TableCell cell = GetSelectedTableCell();
			TableRow row = cell.Parent as TableRow;
			TableRowGroup group = row.Parent as TableRowGroup;
			group.Rows.Remove(row);
		}

		/// <summary>
		/// Removes the selected cell's column index from every row of the first row group and then
		/// the column definition itself. Example: a cell at index 2 removes the third cell of each
		/// row.
		/// </summary>
		private void DoDeleteColumnCommand(object sender, ExecutedRoutedEventArgs arg)
		{
			Table table = GetSelectedTable();
			TableCell tableCell = GetSelectedTableCell();
			TableRow row = tableCell.Parent as TableRow;
			int idx = row.Cells.IndexOf(tableCell);
			TableRowGroup group = table.RowGroups[0];
			foreach (TableRow r in group.Rows)
			{
				r.Cells.RemoveAt(idx);
			}
			table.Columns.RemoveAt(idx);
		}

		private void DoForegroundCommand(object sender, ExecutedRoutedEventArgs arg)
		{
			ColorPicker picker = new PopupColorPicker(MyPopup, this, TextElement.ForegroundProperty);

			MyPopup.Child = picker;
			MyPopup.Placement = PlacementMode.Center;
			MyPopup.PlacementTarget = this;
			MyPopup.IsOpen = true;
		}

		/// <summary>
		/// The new row gets one cell per table column and is inserted at the current row's index,
		/// so it appears above the row holding the selection.
		/// </summary>
		private void DoInsertRowCommand(object sender, ExecutedRoutedEventArgs arg)
		{
			Table table = GetSelectedTable();
			TableCell tableCell = GetSelectedTableCell();
			TableRow row = tableCell.Parent as TableRow;
			TableRowGroup rowGroup = row.Parent as TableRowGroup;
			int rowIndex = rowGroup.Rows.IndexOf(row);
			TableRow newRow = new TableRow();
			int nCols = table.Columns.Count;
			for (int i = 0; i < nCols; i++)
			{
				newRow.Cells.Add(CreateTableCell(rowIndex == rowGroup.Rows.Count - 1, i == nCols - 1, table.BorderBrush, table.BorderThickness));
			}
			rowGroup.Rows.Insert(rowIndex, newRow);
		}

		/// <summary>
		/// Adds a 100-pixel column right after the selected cell's column. nColumns already counts
		/// the new column, so index == nColumns - 2 holds when the selected cell was last: with 3
		/// columns and the cell at index 2, nColumns is 4 and the new cells get a right border.
		/// </summary>
		private void DoInsertColumnCommand(object sender, ExecutedRoutedEventArgs arg)
		{
			Table table = GetSelectedTable();
			TableCell tableCell = GetSelectedTableCell();
			TableRow row = tableCell.Parent as TableRow;
			TableRowGroup rowGroup = row.Parent as TableRowGroup;
			int index = row.Cells.IndexOf(tableCell);
			TableColumn tableColumn = new TableColumn();
			int nRows = rowGroup.Rows.Count;
			int nColumns = table.Columns.Count + 1;
			tableColumn.Width = new System.Windows.GridLength(100, GridUnitType.Pixel);

			for (int i = 0; i < nRows; i++)
			{
				TableRow r = rowGroup.Rows[i];
				TableCell cell = CreateTableCell(i == nRows - 1, index == nColumns - 2, table.BorderBrush, table.BorderThickness);
				r.Cells.Insert(index + 1, cell);
			}
			table.Columns.Insert(index + 1, tableColumn);
		}

		/// <summary>
		/// Starts the dialog at 4 columns by 6 rows with a black border of CELL_BORDER_THICKNESS
		/// and inserts a table only when the dialog returns true. The toolbar button also calls
		/// this with null arguments, which are not read.
		/// </summary>
		private void DoInsertTableCommand(object sender, ExecutedRoutedEventArgs arg)
		{
			TablePropertiesDialog dialog = new TablePropertiesDialog(true);

			dialog.Columns = 4;
			dialog.Rows = 6;
			dialog.TableBorderBrush = Brushes.Black;
			dialog.TableBorderThickness = CELL_BORDER_THICKNESS;
			dialog.ShowDialog(Form.ActiveWindow);

			if (dialog.DialogResult.Value)
			{
				DoInsertTable(dialog.Rows, dialog.Columns, dialog.TableBorderBrush, dialog.TableBorderThickness);
			}
		}

		private void CanExecuteSelectTableCommand(object sender, CanExecuteRoutedEventArgs arg)
		{
			arg.CanExecute = GetSelectedTable() != null;
		}

		/// <summary>
		/// Inserting a table is offered only when the selection is not inside a table and the
		/// control is writable.
		/// </summary>
		private void CanExecuteInsertTableCommand(object sender, CanExecuteRoutedEventArgs arg)
		{
			arg.CanExecute = GetSelectedTable() == null && !readOnly;
		}

		private void CanExecuteTablePropertiesCommand(object sender, CanExecuteRoutedEventArgs arg)
		{
			arg.CanExecute = GetSelectedTable() != null;
		}

		/// <summary>
		/// Shared by insert and delete of rows and columns: each needs a table cell around the
		/// selection.
		/// </summary>
		private void CanChangeTable(object sender, CanExecuteRoutedEventArgs arg)
		{
			arg.CanExecute = GetSelectedTableCell() != null;
		}

		/// <summary>
		/// Fills the dialog from the selected table, adding a row group if it has none, and
		/// reshapes the table to the new row and column counts on OK. Border thickness is read from
		/// the top side only; any exception while reshaping is swallowed.
		/// </summary>
		private void DoTablePropertiesCommand(object sender, ExecutedRoutedEventArgs arg)
		{
			TablePropertiesDialog dialog = new TablePropertiesDialog(true);
			Table table = GetSelectedTable();
			TableRowGroup group = null;
			int nRows = 0;

			if (table.RowGroups.Count == 0)
			{
				table.RowGroups.Add(new TableRowGroup());
			}
			group = table.RowGroups[0];
			nRows = group.Rows.Count;
			dialog.Columns = table.Columns.Count;
			dialog.Rows = nRows;
			dialog.TableBorderBrush = table.BorderBrush;
			dialog.TableBorderThickness = (int)table.BorderThickness.Top;
			dialog.ShowDialog(Form.ActiveWindow);

			if (dialog.DialogResult.Value)
			{
				try
				{
					int columns = table.Columns.Count;
					int newRows = dialog.Rows;
					int newColumns = dialog.Columns;

					table.BorderBrush = dialog.TableBorderBrush;
					table.BorderThickness = new Thickness(dialog.TableBorderThickness);
					// Example: going from 4 to 3 columns removes one column definition and the
					// cell at index 3 of each row.
					if (newColumns < columns)
					{
						table.Columns.RemoveRange(newColumns, columns - newColumns);
						foreach (TableRow row in group.Rows)
						{
							row.Cells.RemoveRange(newColumns, columns - newColumns);
						}
					}
					else if (newColumns > columns)
					{
						// Existing rows get the new cells appended at their end; rows added
						// further down are built directly at the new column count.
						int add = newColumns - columns;
						for (int i = 0; i < add; i++)
						{
							TableColumn tableColumn = new TableColumn();
							tableColumn.Width = new System.Windows.GridLength(100, GridUnitType.Pixel);
							table.Columns.Add(tableColumn);
						}
						for (int r = 0; r < group.Rows.Count; r++)
						{
							TableRow row = group.Rows[r];
							for (int i = 0; i < add; i++)
							{
								row.Cells.Add(CreateTableCell(r == nRows - 1, i == add - 1, table.BorderBrush, table.BorderThickness));
							}
						}
					}
					if (newRows < nRows)
					{
						group.Rows.RemoveRange(newRows, nRows - newRows);
					}
					else
					{
						for (int r = nRows; r < newRows; r++)
						{
							TableRow row = new TableRow();
							for (int i = 0; i < newColumns; i++)
							{
								row.Cells.Add(CreateTableCell(r == newRows - 1, i == newColumns - 1, table.BorderBrush, table.BorderThickness));
							}
							group.Rows.Add(row);
						}
					}
					// Every cell's borders are recomputed because the bottom row or last column
					// may have moved, and SetCellProperties draws bottom and right borders only on
					// the outer cells.
					for (int r = 0; r < group.Rows.Count; r++)
					{
						TableRow row = group.Rows[r];
						for (int i = 0; i < row.Cells.Count; i++)
						{
							SetCellProperties(row.Cells[i], r == newRows - 1, i == newColumns - 1, table.BorderBrush, table.BorderThickness);
						}
					}
				}
				catch
				{
				}
			}
		}

		/// <summary>
		/// Applies the chosen family to the selection unless SelectionChanged is the one changing
		/// the combo.
		/// </summary>
		private void FontFamilyComboChanged(object sender, RoutedEventArgs e)
		{
			if (!selectionChanging)
			{
				SelectionFontFamily = GetSelectedText(FontFamilyCombo);
			}
		}

		/// <summary>
		/// Parses the chosen size as an int; the combo is filled only with the whole-number strings
		/// from sizes.
		/// </summary>
		private void FontSizeComboChanged(object sender, RoutedEventArgs e)
		{
			if (!selectionChanging)
			{
				SelectionFontSize = int.Parse(GetSelectedText(FontSizeCombo));
			}
		}

		/// <summary>
		/// Any exception during the load, such as an unreadable file, is reported as one error
		/// message.
		/// </summary>
		private void InsertImageClick(object sender, RoutedEventArgs e)
		{
			OpenFileDialog dialog = new OpenFileDialog();

			dialog.Filter = "Image Files|*.png;*.bmp;*.gif;*.bmp|All Files(*.*)|*.*";
			if (dialog.ShowDialog() == DialogResult.OK)
			{
				try
				{
					InsertImage(dialog.FileName, true);
				}
				catch
				{
					Utils.Error("There was an error loading the image");
				}
			}
		}

		private void InsertTableClick(object sender, RoutedEventArgs e)
		{
			DoInsertTableCommand(null, null);
		}

		/// <summary>
		/// Clears the file path so the next save asks for one, empties the text and forgets every
		/// page break.
		/// </summary>
		private void NewFileClick(object sender, RoutedEventArgs e)
		{
			filePath = null;
			Text = string.Empty;
			pageBreaks.Clear();
		}

		/// <summary>
		/// Shows a placeholder text, then loads the file through the dispatcher at Background
		/// priority, after pending higher-priority work such as rendering. On failure it resets to
		/// a new document; in every case loading is cleared and the caret goes to the start.
		/// </summary>
		private void OpenFileClick(object sender, RoutedEventArgs e)
		{
			OpenFileDialog dialog = new OpenFileDialog();

			dialog.Filter = "RTF Files(*.rtf)|*.rtf|Text Files(*.txt)|*.txt|All Files(*.*)|*.*";
			if (dialog.ShowDialog() == DialogResult.OK)
			{
				filePath = dialog.FileName;
				Text = "Loading...";
				this.Dispatcher.BeginInvoke(new Action(() =>
				{
					try
					{
						LoadFile(filePath);
						OnFileOpened(new EventArgs());
					}
					catch
					{
						Utils.Error("There was an error opening the file");
						NewFileClick(null, null);
					}
					finally
					{
						loading = false;
					}
					textbox.CaretPosition = textbox.Document.ContentStart;
				}), DispatcherPriority.Background);
			}
		}

		/// <summary>
		/// RTF files are read through a WinForms RichTextBox to get their RTF text, which is
		/// scanned for paragraphs preceded by a page break and then loaded with TextInternal; any
		/// other extension loads as plain text.
		/// </summary>
		private void LoadFile(string path)
		{
			pageBreaks.Clear();
			if (Path.GetExtension(path).ToLower().Equals(".rtf"))
			{
				List<int> breaksList = new List<int>();
				List<Paragraph> paraList = new List<Paragraph>();
				int paraNo = 0;
				int cursor = 0;
				System.Windows.Forms.RichTextBox temp = new System.Windows.Forms.RichTextBox();
				temp.LoadFile(path, System.Windows.Forms.RichTextBoxStreamType.RichText);
				string textSoFar = temp.Rtf;
				int length = textSoFar.Length;
				int paraLength = "\\par".Length;

				// search for page breaks
				int breakLoc = textSoFar.IndexOf("\\page", cursor);

				// Each pass finds the next \par control word that is followed by a space, a
				// carriage return, or exactly one last character, so longer words such as \pard
				// are passed over. If a \page came before that \par, the paragraph number is
				// recorded. Example: in "a\par b\page c\par " the second \par follows the \page,
				// so paragraph 1 is recorded.
				while (cursor < length)
				{
					int search = cursor;
					int parLoc;
					while (true)
					{
						parLoc = textSoFar.IndexOf("\\par", search);

						if (parLoc == -1)
						{
							break;
						}
						if (parLoc + paraLength == length - 1 || textSoFar[parLoc + paraLength] == ' ' || textSoFar[parLoc + paraLength] == '\r')
						{
							break;
						}
						search = parLoc + "//par".Length;
					}
					if (parLoc == -1) break;

					if (breakLoc >= 0 && breakLoc < parLoc)
					{
						breaksList.Add(paraNo);
						breakLoc = textSoFar.IndexOf("\\page", parLoc + "\\par".Length);
					}
					paraNo++;
					cursor = parLoc + "\\par".Length;
				}
				TextInternal = textSoFar;

				// generate pagebreaklist
				paraNo = 0;
				textbox.Document.PagePadding = new Thickness(0);

				// Only top-level Paragraph blocks are counted, in document order, to match the
				// counted \par words; blocks whose number was recorded become pageBreaks entries.
				foreach (Block block in textbox.Document.Blocks)
				{
					if (block is Paragraph)
					{
						if (breaksList.Contains(paraNo))
						{
							pageBreaks.Add(block);
						}
						paraNo++;
					}
				}
			}
			else
			{
				// Plain-text load; loading is set here and cleared by OpenFileClick when it is the
				// caller.
				using (FileStream stream = new FileStream(path, FileMode.Open))
				{
					TextRange range = new TextRange(textbox.Document.ContentStart, textbox.Document.ContentEnd);
					loading = true;
					range.Load(stream, DataFormats.Text);
				}
			}
		}

		public virtual void FileModified()
		{
		}

		public virtual void FileExists()
		{
		}

		/// <summary>
		/// Toolbar print shows the print dialog first, unlike Print() which prints straight away.
		/// </summary>
		private void Print(object sender, RoutedEventArgs e)
		{
			Print(true);
		}
		#region ILoaded interface
		/// <summary>
		/// Runs once the template parts exist: takes the inner editor from the container, builds
		/// the ruler and context menu, hooks the textbox mouse events and copies every cached
		/// property onto the editor. Setters that check textbox for null rely on this to apply
		/// values given before loading.
		/// </summary>
		public void Loaded()
		{
			textbox = container.TextBox;
			textbox.TextBox = this;
			textbox.SelectionChanged += SelectionChanged;
			// Removes the border drawn by the content when BorderStyle is None.
			if (borderStyle == BorderStyle.None)
			{
				(Content as Border).BorderThickness = new Thickness(0);
			}
			// A solid white TextBrush resource gives a dark-grey ruler with white text; any other
			// value keeps the ruler's default colours.
			object theResource = this.TryFindResource("TextBrush");
			host = new WindowsFormsHost();
			rulerControl = new RulerControl();
			rulerControl.DivisionMarkFactor = 5;
			rulerControl.Divisions = 10;
			rulerControl.ForeColor = System.Drawing.SystemColors.ControlText;
			rulerControl.Location = new System.Drawing.Point(2, 50);
			rulerControl.MajorInterval = 1;
			rulerControl.MiddleMarkFactor = 3;
			rulerControl.Name = "ruler";
			rulerControl.Orientation = enumOrientation.Horizontal;
			rulerControl.RulerAlignment = enumRulerAlignment.Top_Left;
			rulerControl.ScaleMode = enumScaleMode.Proportional;
			rulerControl.Size = new System.Drawing.Size(616, 20);
			rulerControl.StartValue = 0;
			rulerControl.TabIndex = 0;
			rulerControl.VerticalNumbers = false;
			rulerControl.ZoomFactor = 2;
			rulerControl.Width = (int)Width - 10;
			rulerControl.Height = 20;
			host.Child = rulerControl;
			host.Width = Width - 10;
			host.Height = INDENT;
			rulerControl.Font = new System.Drawing.Font(rulerControl.Font.FontFamily, 8);
			if (theResource != null)
			{
				if (theResource is SolidColorBrush)
				{
					if ((theResource as SolidColorBrush).Color == Colors.White)
					{
						rulerControl.BackColor = System.Drawing.Color.DarkGray;
						rulerControl.ForeColor = System.Drawing.Color.White;
					}
				}
			}
			mainStack.Children.Add(host);
			ContextMenu menu = new ContextMenu();
			// Items created with update true are disabled and given no command when the control is
			// read-only; Copy passes false so it stays usable.
			ImageMenuItem insertItem = CreateMenuItem("Insert", null, true);
			ImageMenuItem deleteItem = CreateMenuItem(textbox, "Delete", null, true);

			menu.Items.Add(CreateMenuItem(textbox, "Cut", ApplicationCommands.Cut, true));
			menu.Items.Add(CreateMenuItem(textbox, "Copy", ApplicationCommands.Copy, false));
			menu.Items.Add(CreateMenuItem("Paste", ApplicationCommands.Paste, true));
			menu.Items.Add(new Separator());
			menu.Items.Add(CreateMenuItem(textbox, "Bold", EditingCommands.ToggleBold, true));
			menu.Items.Add(CreateMenuItem(textbox, "Italic", EditingCommands.ToggleItalic, true));
			menu.Items.Add(CreateMenuItem(textbox, "Underline", EditingCommands.ToggleUnderline, true));
			menu.Items.Add(CreateMenuItem(textbox, "Bullet", EditingCommands.ToggleBullets, true));
			menu.Items.Add(CreateMenuItem(textbox, "Number", EditingCommands.ToggleNumbering, true));
			menu.Items.Add(new Separator());
			menu.Items.Add(CreateMenuItem("Foreground...", ForegroundCommand, true));
			menu.Items.Add(CreateMenuItem("Background...", BackgroundCommand, true));
			menu.Items.Add(new Separator());
			menu.Items.Add(CreateMenuItem("Table Properties...", TablePropertiesCommand, true));
			insertItem.Items.Add(CreateMenuItem("Row", InsertRowCommand, true));
			insertItem.Items.Add(CreateMenuItem("Column", InsertColumnCommand, true));
			insertItem.Items.Add(CreateMenuItem("Table...", InsertTableCommand, true));
			deleteItem.Items.Add(CreateMenuItem("Row", DeleteRowCommand, true));
			deleteItem.Items.Add(CreateMenuItem("Column", DeleteColumnCommand, true));
			menu.Items.Add(insertItem);
			menu.Items.Add(deleteItem);
			Elmerio.TD.Runtime.Wpf.Emulation.Utils.Localize(menu, "RTMenu");

			textbox.ContextMenu = menu;
			textbox.PreviewMouseMove += TextBoxPreviewMouseMove;
			textbox.PreviewMouseUp += TextBoxPreviewMouseUp;
			textbox.PreviewMouseDown += TextBoxPreviewMouseDown;

			// In read-only mode every main toolbar element except those named OpenFile and Copy is
			// disabled, along with the whole font toolbar.
			if (readOnly)
			{
				foreach (UIElement element in this.toolbar.Items)
				{
					if (element is FrameworkElement)
					{
						FrameworkElement fe = element as FrameworkElement;
						string name = fe.Name;

						if (!name.Equals("OpenFile") && !name.Equals("Copy"))
						{
							fe.IsEnabled = false;
						}
					}
				}
				foreach (UIElement element in this.fontToolbar.Items)
				{
					element.IsEnabled = false;
				}
			}
			textbox.SelectAll();
			if (wordWrap)
			{
				textbox.Document.PageWidth = textbox.ViewportWidth;
			}

			textbox.CaretPosition = textbox.Document.ContentStart;

			// Loaded maps true to Auto scroll bars, while the VScrollBar and HScrollBar setters
			// later map it to Visible. Likewise a hidden ruler is Hidden here but Collapsed
			// through IsRulerVisible.
			textbox.VerticalScrollBarVisibility = vScrollBar ? ScrollBarVisibility.Auto : ScrollBarVisibility.Hidden;
			textbox.HorizontalScrollBarVisibility = hScrollBar ? ScrollBarVisibility.Auto : ScrollBarVisibility.Hidden;
			textbox.IsReadOnly = readOnly;
			textbox.AcceptsReturn = multiline;
			textbox.TabIndex = tabIndex;
			textbox.Foreground = Foreground;

			host.Visibility = isRulerVisible ? Visibility.Visible : System.Windows.Visibility.Hidden;
			toolbar.Visibility = isToolBarVisible ? Visibility.Visible : System.Windows.Visibility.Collapsed;
			fontToolbar.Visibility = isToolBarVisible ? Visibility.Visible : System.Windows.Visibility.Collapsed;
			container.StatusBarVisible = statusBarVisible;
			// Background is copied only when set locally on this control, so an inherited or
			// styled value does not replace the editor's own.
			if (this.ReadLocalValue(Control.BackgroundProperty) != DependencyProperty.UnsetValue)
			{
			textbox.Background = this.Background;
			}

			theBox = this;
		}
		#endregion
		/// <summary>
		/// Background, Foreground and TextDecorations set on the control are applied both to the
		/// editor and to every run in the document, replacing per-run values; before Loaded nothing
		/// is forwarded.
		/// </summary>
		protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
		{
			base.OnPropertyChanged(e);
			if (textbox != null)
			{
				if (e.Property == Control.BackgroundProperty ||
					e.Property == Control.ForegroundProperty ||
					e.Property == TextBlock.TextDecorationsProperty)
				{
					TextRange range = new TextRange(textbox.Document.ContentStart, textbox.Document.ContentEnd);

					textbox.SetValue(e.Property, e.NewValue);
					range.ApplyPropertyValue(e.Property, e.NewValue);
				}
			}
		}

		/// <summary>
		/// A press within MOUSE_DELTA of an edge on a Resizable control captures the mouse and
		/// stores the press point in form coordinates as the drag origin.
		/// </summary>
		protected override void OnPreviewMouseDown(MouseButtonEventArgs e)
		{
			base.OnPreviewMouseDown(e);
			corner = GetCorner(e.GetPosition(this));
			if (corner != Corner.None && Resizable)
			{
				Point p = e.GetPosition(Form.FindForm(this));

				mouseX = p.X;
				mouseY = p.Y;
				this.CaptureMouse();
				Trace(" set resizeBox");
			}
		}

		/// <summary>
		/// Any release ends a resize: clears resizeBox and corner, releases capture and restores
		/// the arrow cursor.
		/// </summary>
		protected override void OnPreviewMouseUp(MouseButtonEventArgs e)
		{
			base.OnPreviewMouseUp(e);
			resizeBox = null;
			corner = Corner.None;
			this.ReleaseMouseCapture();
			SetCursor(Corner.None);
		}

		/// <summary>
		/// Updates the edge cursor and marks this control as resizeBox while the pointer is on an
		/// edge.
		/// </summary>
		protected override void OnPreviewMouseMove(System.Windows.Input.MouseEventArgs e)
		{
			base.OnPreviewMouseMove(e);
			if (Resizable)
			{
				SetCursor(e.GetPosition(this));
				if (GetCorner(e.GetPosition(this)) != Corner.None)
				{
					Trace("Move " + GetCorner(e.GetPosition(this)));
					resizeBox = this;
				}
			}
		}

		/// <summary>
		/// Applies one drag step while the mouse is captured, doing nothing until layout has caught
		/// up with the previous size change. Dragging the top or left edge moves the Canvas
		/// position and shrinks by the same amount so the opposite edge stays still; dragging the
		/// top edge down 5 adds 5 to Top and takes 5 from Height. The origin then moves to the
		/// current point, so each step uses only the newest delta.
		/// </summary>
		internal void HandleMouseMove(System.Windows.Input.MouseEventArgs e, bool isMouseDown)
		{
			Point p = e.GetPosition(Form.FindForm(this));

			if (Width != ActualWidth || Height != ActualHeight)
			{
				return;
			}
			Trace("handle " + corner);
			if (this.IsMouseCaptured)
			{
				double deltaX = p.X - mouseX;
				double deltaY = p.Y - mouseY;

				switch (corner)
				{
					case Corner.Top:
						if (this.Height - deltaY > 0)
						{
							Canvas.SetTop(this, Canvas.GetTop(this) + deltaY);
							this.Height -= deltaY;
						}
						break;
					case Corner.TopRight:
						if (this.Height - deltaY > 0 && this.Width + deltaX > 0)
						{
							Canvas.SetTop(this, Canvas.GetTop(this) + deltaY);
							this.Height -= deltaY;
						}
						this.Width = Math.Max(1, this.Width + deltaX);
						break;
					case Corner.TopLeft:
						if (this.Height - deltaY >= 0 && this.Width - deltaX > 0)
						{
							Canvas.SetTop(this, Canvas.GetTop(this) + deltaY);
							this.Height -= deltaY;
						}
						if (this.Width - deltaX > 0)
						{
							Canvas.SetLeft(this, Canvas.GetLeft(this) + deltaX);
							this.Width -= deltaX;
						}
						break;
					case Corner.Left:
						if (this.Width - deltaX > 0)
						{
							Canvas.SetLeft(this, Canvas.GetLeft(this) + deltaX);
							this.Width -= deltaX;
						}
						break;
					case Corner.Right:
						if (deltaX != 0)
						{
							this.Width = Math.Max(1, this.Width + deltaX);
						}
						break;
					case Corner.Bottom:
						this.Height = Math.Max(1, this.Height + deltaY);
						break;
					case Corner.BottomLeft:
						if (this.Width - deltaX > 0)
						{
							Canvas.SetLeft(this, Canvas.GetLeft(this) + deltaX);
							this.Width -= deltaX;
						}
						this.Height = Math.Max(1, this.Height + deltaY);
						break;
					case Corner.BottomRight:
						if (this.Height + deltaY > 0 && this.Width + deltaX > 0)
						{
							this.Width += deltaX;
						}
						this.Height = Math.Max(1, this.Height + deltaY);
						break;
				}
				mouseX = p.X;
				mouseY = p.Y;
				this.InvalidateMeasure();
			}
			else if (Resizable)
			{
				SetCursor(e.GetPosition(this));
			}
		}

		/// <summary>
		/// Keeps the ruler 10 pixels narrower than the control and, with word wrap on, the page as
		/// wide as the editor.
		/// </summary>
		protected override void  OnRenderSizeChanged(SizeChangedInfo sizeInfo)
		{
			base.OnRenderSizeChanged(sizeInfo);
			if (rulerControl != null)
			{
				rulerControl.Width = (int)ActualWidth - 10;
			}
			if (host != null)
			{
				host.Width = (int)ActualWidth - 10;
			}
			if (wordWrap)
			{
				textbox.Document.PageWidth = textbox.ActualWidth;
			}
		}

		/// <summary>
		/// Asks for a path only when none is known, confirming before replacing an existing file
		/// and then calling OnFileExists. RTF is written when the path ends in "rtf", plain text
		/// otherwise; failures show one error message.
		/// </summary>
		private void SaveFileClick(object sender, RoutedEventArgs e)
		{
			if (filePath == null)
			{
				SaveFileDialog dialog = new SaveFileDialog();
				dialog.Filter = "RTF Files(*.rtf)|*.rtf|Text Files(*.txt)|*.txt|All Files(*.*)|*.*";
				if (dialog.ShowDialog() != DialogResult.OK)
				{
					return;
				}
				if (System.IO.File.Exists(dialog.FileName))
				{
					MessageBoxResult result = MessageBox.Show("File " + dialog.FileName + " already exists.  Do you want to replace it?", "Replace Existing File", MessageBoxButton.YesNo);

					if (result == MessageBoxResult.No)
					{
						return;
					}
					OnFileExists(new EventArgs());
				}
				filePath = dialog.FileName;
			}
			try
			{
				Save(filePath, filePath.EndsWith("rtf"));
			}
			catch
			{
				Utils.Error("There was an error saving the file");
			}
		}

		/// <summary>
		/// Syncs the toolbar with the new selection. Mixed font sizes read as int.MinValue, which
		/// matches no entry in sizes, so the size combo is cleared; a mixed or unlisted family
		/// clears the family combo the same way.
		/// </summary>
		private void SelectionChanged(object sender, System.Windows.RoutedEventArgs e)
		{
			object objFontStyle = textbox.Selection.GetPropertyValue(TextElement.FontStyleProperty);
			FontStyle fStyle = objFontStyle == DependencyProperty.UnsetValue ? FontStyles.Normal : (FontStyle)objFontStyle;
			object objFontWeight = textbox.Selection.GetPropertyValue(TextElement.FontWeightProperty);
			FontWeight fWeight = objFontWeight == DependencyProperty.UnsetValue ? FontWeights.Normal : (FontWeight)objFontWeight;
			string xaml = GetText(DataFormats.Xaml);
			Paragraph paragraph = textbox.Selection.Start.Paragraph;

			InsertTable.IsEnabled = GetSelectedTable() == null && !readOnly;

			// Guards the combo change handlers; it must be reset after the updates below.
			selectionChanging = true;

			SetSelectedItem(FontFamilyCombo, SelectionFontFamily);
			SetSelectedItem(FontSizeCombo, SelectionFontSize.ToString());

			BoldButton.IsChecked = fWeight == FontWeights.Bold;
			ItalicButton.IsChecked = fStyle == FontStyles.Italic;
			UnderlineButton.IsChecked = IsUnderlined(textbox.Selection);

			selectionChanging = false;
		}

		public virtual void OnTextChanged(EventArgs arg)
		{
		}

		public virtual void OnFileOpened(EventArgs args)
		{
		}

		public virtual void OnFileExists(EventArgs args)
		{
		}

		private void TextBoxPreviewMouseUp(object sender, System.Windows.Input.MouseButtonEventArgs e)
		{
			mouseDown = false;
			textbox.Cursor = System.Windows.Input.Cursors.IBeam;
		}

		/// <summary>
		/// Records the press X relative to the textbox as the origin of a possible column drag.
		/// </summary>
		private void TextBoxPreviewMouseDown(object sender, MouseButtonEventArgs arg)
		{
			if (arg.LeftButton == MouseButtonState.Pressed)
			{
				mouseDown = true;
				mouseX = arg.GetPosition(textbox).X - CELL_MOUSE_OFFSET;
			}
		}

		/// <summary>
		/// Over a table cell it decides whether the pointer sits on a column border; elsewhere,
		/// while the left button is held and a border was chosen, it widens or narrows that column.
		/// </summary>
		private void TextBoxPreviewMouseMove(object sender, System.Windows.Input.MouseEventArgs arg)
		{
			if (arg.OriginalSource is TableCell)
			{
				TableCell cell = arg.OriginalSource as TableCell;
				TableRow row = cell.Parent as TableRow;
				TableRowGroup group = row.Parent as TableRowGroup;
				Table table = group.Parent as Table;
				int n = row.Cells.IndexOf(cell);
				double totalWidth = 0;
				double widthBeforeCell = 0;
				double pos = arg.GetPosition(cell).X - CELL_MOUSE_OFFSET;

				// Sums column widths up to and including this cell, and up to just before it.
				// Example: widths 100 and 120 with the pointer in cell 1 give 220 and 100; pos 218
				// picks cell 1's own column, pos 102 picks cell 0's column.
				for (int i = 0; i <= n; i++)
				{
					totalWidth += table.Columns[i].Width.Value;
					if (i < n)
					{
						widthBeforeCell += table.Columns[i].Width.Value;
					}
				}
				if (Math.Abs(pos - totalWidth) < 4)
				{
					textbox.Cursor = Cursors.SizeWE;
					resizeCell = cell;
				}
				else if (n > 0 && pos - widthBeforeCell < 4)
				{
					textbox.Cursor = Cursors.SizeWE;
					resizeCell = row.Cells[n - 1];
				}
				else
				{
					textbox.Cursor = Cursors.IBeam;
					resizeCell = null;
				}
			}
			else if (resizeCell != null && mouseDown)
			{
				TableRow row = resizeCell.Parent as TableRow;
				TableRowGroup group = row.Parent as TableRowGroup;
				Table table = group.Parent as Table;
				int n = row.Cells.IndexOf(resizeCell);
				double pos = arg.GetPosition(resizeCell).X - CELL_MOUSE_OFFSET;
				TableColumn tableColumn = table.Columns[n];
				// Each move adds only the change since the previous move and then moves the origin
				// to pos, so the total width change follows the pointer.
				double delta = pos - mouseX;

				textbox.Cursor = Cursors.Hand;
				// The width is kept from going below zero when dragging far to the left.
				tableColumn.Width = new GridLength(Math.Max(0, tableColumn.Width.Value + delta), GridUnitType.Pixel);
				mouseX = pos;
			}
			else if (Elmerio.TD.Runtime.Wpf.Emulation.Form.HasAncestorOfType(arg.OriginalSource, typeof(TableCell)))
			{
				textbox.Cursor = Cursors.IBeam;
				resizeCell = null;
			}
		}

		#region IControl interface implementation
		#region IButton Interfacec

		/// <summary>
		/// Fixed3D and None both give zero thickness; only FixedSingle draws a one-pixel border.
		/// For None, Loaded also clears the content's border.
		/// </summary>
		public BorderStyle BorderStyle
		{
			get
			{
				return borderStyle;
			}
			set
			{
				borderStyle = value;
				switch (value)
				{
					case BorderStyle.Fixed3D:
						this.BorderThickness = new Thickness(0.0);
						break;
					case BorderStyle.FixedSingle:
						this.BorderThickness = new Thickness(1.0);
						break;
					case BorderStyle.None:
						this.BorderThickness = new Thickness(0.0);
						break;
				}
			}
		}

		#endregion
		#region ITextControl Interface
		public bool CanUndo
		{
			get
			{
				return textbox.CanUndo;
			}
		}

		/// <summary>
		/// Offsets are TextPointer symbol offsets from the document start, which count element
		/// boundaries as well as characters, so they differ from indexes into the plain text.
		/// </summary>
		public int CaretPosition
		{
			get
			{
				return GetOffset(textbox.Selection.Start);
			}
			set
			{
				TextPointer pointer = textbox.Document.ContentStart.GetPositionAtOffset(value);
				textbox.Selection.Select(pointer, pointer);
			}
		}

		/// <summary>
		/// Measures from the start of the caret's line to the start of the next line, or to the
		/// document end on the last line, minus 2 and never below 0. Example: offsets 10 and 25
		/// give 13.
		/// </summary>
		public int CurrentLineLength
		{
			get
			{
				TextSelection selection = textbox.Selection;
				TextPointer start = selection.Start.GetLineStartPosition(0);
				TextPointer next = selection.Start.GetLineStartPosition(1);
				int startOffset = GetOffset(start);
				int endOffset = GetOffset(next ?? textbox.Document.ContentEnd);
				return Math.Max(0, endOffset - startOffset - 2);
			}
		}

		public TextAlignment CurrentParagraphAlignment
		{
			get
			{
				TextSelection selection = textbox.Selection;
				Paragraph paragraph = selection.Start.Paragraph;
				return paragraph.TextAlignment;
			}
			set
			{
				TextSelection selection = textbox.Selection;
				Paragraph paragraph = selection.Start.Paragraph;
				paragraph.TextAlignment = value;
			}
		}

		/// <summary>
		/// Reports the paragraph's left margin as twips, treating 100 margin units as 1440.
		/// Example: a margin of 50 reads as 720.
		/// </summary>
		public double CurrentParagraphIndent
		{
			get
			{
				TextSelection selection = textbox.Selection;
				Paragraph paragraph = selection.Start.Paragraph;
				return paragraph.Margin.Left / 100 * 1440; //twips
			}
			// Indents by selecting the whole paragraph and running IncreaseIndentation five times
			// per full 1440; 2880 runs it ten times. The previous selection is restored
			// afterwards.
			set
			{
				if (value < 0)
				{
					throw new Exception("Indent must be zero or greater");
				}
				TextSelection selection = textbox.Selection;
				Paragraph paragraph = selection.Start.Paragraph;
				TextPointer start = selection.Start;
				TextPointer end = selection.End;
				int nLeftSpaces = (int)value / 1440 * 5;
				selection.Select(paragraph.ContentStart, paragraph.ContentEnd);
				for (int i = 0; i < nLeftSpaces; i++)
				{
					EditingCommands.IncreaseIndentation.Execute(null, textbox);
				}
				selection.Select(start, end);
			}
		}

		/// <summary>
		/// Same conversion as the indent getter; the setter divides the int value by 1440 before
		/// multiplying by 100, so 2880 gives a margin of 200.
		/// </summary>
		public int CurrentParagraphLeftMargin
		{
			get
			{
				TextSelection selection = textbox.Selection;
				Paragraph paragraph = selection.Start.Paragraph;
				return (int)(paragraph.Margin.Left / 100 * 1440); //twips
			}
			set
			{
				TextSelection selection = textbox.Selection;
				Paragraph paragraph = selection.Start.Paragraph;
				Thickness thickness = paragraph.Margin;

				paragraph.Margin = new Thickness(value / 1440 * 100, thickness.Top, thickness.Right, thickness.Bottom);
			}
		}

		/// <summary>
		/// The setter stores value / 1440 * 100 + 96, the reverse of the getter; a right margin of
		/// 196 reads as 1440.
		/// </summary>
		public int CurrentParagraphRightMargin
		{
			get
			{
				TextSelection selection = textbox.Selection;
				Paragraph paragraph = selection.Start.Paragraph;
				//96 is 2 * 48
				return (int)((paragraph.Margin.Right - 96) / 100 * 1440); //twips
			}
			set
			{
				TextSelection selection = textbox.Selection;
				Paragraph paragraph = selection.Start.Paragraph;
				Thickness thickness = paragraph.Margin;

				paragraph.Margin = new Thickness(thickness.Left, thickness.Top, value / 1440 * 100 + 96, thickness.Bottom);
			}
		}

		/// <summary>
		/// Spacing is the paragraph's top plus bottom margin; setting it splits the value between
		/// top and bottom and sets left and right margins to 0. Example: 12 gives 6 above and 6
		/// below.
		/// </summary>
		public int CurrentParagraphSpacing
		{
			get
			{
				TextSelection selection = textbox.Selection;
				Paragraph paragraph = selection.Start.Paragraph;
				Thickness thickness = paragraph.Margin;
				return (int)(thickness.Top + paragraph.Margin.Bottom);
			}
			set
			{
				TextSelection selection = textbox.Selection;
				Paragraph paragraph = selection.Start.Paragraph;

				paragraph.Margin = new Thickness(0, value / 2, 0, value / 2);
			}
		}

		public bool DesignMode { get; set; }

		/// <summary>
		/// Before Loaded only the field changes; Loaded applies it.
		/// </summary>
		public bool HScrollBar
		{
			get
			{
				return hScrollBar;
			}
			set
			{
				hScrollBar = value;
				if (textbox != null)
				{
					textbox.HorizontalScrollBarVisibility = value ? ScrollBarVisibility.Visible : ScrollBarVisibility.Hidden;
				}
			}
		}

		public bool IsPreviewWindowOpen { get { return PrintPreviewWindow.IsPreviewWindowOpen; } }

		public bool IsRulerVisible
		{
			get
			{
				return isRulerVisible;
			}
			set
			{
				isRulerVisible = value;
				if (host != null)
				{
					host.Visibility = value ? Visibility.Visible : Visibility.Collapsed;
				}
			}
		}

		/// <summary>
		/// A mixed weight reads as UnsetValue and counts as not bold.
		/// </summary>
		public bool IsSelectionBold
		{
			get
			{
				TextSelection selection = textbox.Selection;
				var objFontWeight = selection.GetPropertyValue(TextElement.FontWeightProperty);
				FontWeight fontWeight = objFontWeight == DependencyProperty.UnsetValue ? FontWeights.Normal : (FontWeight)objFontWeight;

				return fontWeight == FontWeights.Bold;
			}
			set
			{
				TextSelection selection = textbox.Selection;
				selection.ApplyPropertyValue(TextElement.FontWeightProperty, value ? FontWeights.Bold : FontWeights.Normal);
			}
		}

		public bool IsSelectionItalic
		{
			get
			{
				TextSelection selection = textbox.Selection;
				var objFontStyle = selection.GetPropertyValue(TextElement.FontStyleProperty);
				FontStyle fontStyle = objFontStyle == DependencyProperty.UnsetValue ? FontStyles.Normal : (FontStyle)objFontStyle;

				return fontStyle == FontStyles.Italic;
			}
			set
			{
				TextSelection selection = textbox.Selection;
				selection.ApplyPropertyValue(TextElement.FontStyleProperty, value ? FontStyles.Italic : FontStyles.Normal);
			}
		}

		public bool IsSelectionUnderlined
		{
			get
			{
				TextSelection selection = textbox.Selection;

				return IsUnderlined(selection);
			}
			set
			{
				TextSelection selection = textbox.Selection;
				SetUnderlined(selection, value);
			}
		}

		public bool IsToolBarVisible
		{
			get
			{
				return isToolBarVisible;
			}
			set
			{
				isToolBarVisible = value;
				if (toolbar != null)
				{
					toolbar.Visibility = value ? Visibility.Visible : Visibility.Collapsed;
				}
				if (fontToolbar != null)
				{
					fontToolbar.Visibility = value ? Visibility.Visible : Visibility.Collapsed;
				}
			}
		}

		/// <summary>
		/// Counts lines by structure, not layout: each paragraph counts its top-level inlines with
		/// a minimum of 1, tables count rows, lists count items, sections recurse and UI containers
		/// count 1. Example: a paragraph of Run, LineBreak, Run counts 3.
		/// </summary>
		private static int GetLineCount(BlockCollection blocks)
		{
			int count = 0;

			foreach (Block block in blocks)
			{
				if (block is Paragraph)
				{
					count += Math.Max((block as Paragraph).Inlines.Count, 1);
				}
				else if (block is Table)
				{
					foreach (TableRowGroup group in (block as Table).RowGroups)
					{
						count += group.Rows.Count;
					}
				}
				else if (block is System.Windows.Documents.List)
				{
					count += (block as System.Windows.Documents.List).ListItems.Count;
				}
				else if (block is Section)
				{
					count += GetLineCount((block as Section).Blocks);
				}
				else if (block is BlockUIContainer)
				{
					++count;
				}
			}
			return count;
		}

		public int LineCount
		{
			get
			{
				return GetLineCount(textbox.Document.Blocks);
			}
		}

		public int MaxLength { get; set; }

		/// <summary>
		/// True whenever the editor has undo history, with no comparison against the saved file.
		/// </summary>
		public bool Modified
		{
			get
			{
				return textbox.CanUndo;
			}
		}

		public bool Multiline
		{
			get
			{
				return multiline;
			}
			set
			{
				multiline = value;
				if (textbox != null)
				{
					textbox.AcceptsReturn = value;
				}
			}
		}

		public int PageCount
		{
			get
			{
				return pageBreaks.Count + 1;
			}
		}

		public bool ReadOnly
		{
			get
			{
				return readOnly;
			}
			set
			{
				readOnly = value;
				if (textbox != null)
				{
					textbox.IsReadOnly = value;
				}
			}
		}

		internal static RichTextBox ResizeBox { get { return resizeBox; } }

		/// <summary>
		/// Reads the selection as RTF but writes plain text in its place.
		/// </summary>
		public string SelectedText
		{
			get
			{
				return GetSelectedText(DataFormats.Rtf);
			}
			set
			{
				textbox.Selection.Text = value;
			}
		}

		public string SelectedPlainText
		{
			get
			{
				return GetSelectedText(DataFormats.Text);
			}
		}

		/// <summary>
		/// Walks context positions across the selection and returns the shared paragraph alignment
		/// name, or null when two paragraphs differ. If no position lies in a paragraph it returns
		/// "Center".
		/// </summary>
		public string SelectionAlignment
		{
			get
			{
				TextSelection selection = textbox.Selection;
				TextPointer start = selection.Start;
				TextPointer end = selection.End;
				bool first = true;
				TextAlignment alignment = TextAlignment.Center;

				do
				{
					Paragraph paragraph = start.Paragraph;

					if (paragraph != null)
					{
						if (first)
						{
							alignment = paragraph.TextAlignment;
							first = false;
						}
						else
						{
							if (paragraph.TextAlignment != alignment)
							{
								return null;
							}
						}
					}
					if (start.CompareTo(end) >= 0)
					{
						break;
					}
					start = start.GetNextContextPosition(LogicalDirection.Forward);
				} while (start != null);
				return alignment.ToString();
			}
			// Accepts only exact TextAlignment member names such as "Left" or "Justify", matched
			// case-sensitively; anything else throws InvalidDataException. Every paragraph touched
			// by the selection gets the alignment.
			set
			{
				TextSelection selection = textbox.Selection;
				TextPointer start = selection.Start;
				TextPointer end = selection.End;

				if (!Enum.IsDefined(typeof(TextAlignment), value))
				{
					throw new InvalidDataException("the value is not valid");
				}
				TextAlignment alignment = (TextAlignment)Enum.Parse(typeof(TextAlignment), value);
				do
				{
					Paragraph paragraph = start.Paragraph;

					if (paragraph != null)
					{
						paragraph.TextAlignment = alignment;
					}
					if (start.CompareTo(end) >= 0)
					{
						break;
					}
					start = start.GetNextContextPosition(LogicalDirection.Forward);
				} while (start != null);
			}
		}

		/// <summary>
		/// The setter keeps the current start and moves only the end.
		/// </summary>
		public int SelectionEnd
		{
			get
			{
				return GetOffset(textbox.Selection.End);
			}
			set
			{
				TextPointer offset = textbox.Document.ContentStart.GetPositionAtOffset(value);
				textbox.Selection.Select(textbox.Selection.Start, offset);
			}
		}

		public int SelectionStart
		{
			get
			{
				return CaretPosition;
			}
			set
			{
				CaretPosition = value;
			}
		}

		public string SelectionFontFamily
		{
			get
			{
				TextSelection selection = textbox.Selection;
				var objFontFamily = selection.GetPropertyValue(TextElement.FontFamilyProperty);
				FontFamily family = objFontFamily as FontFamily;

				if (family != null)
				{
					return family.Source;
				}
				return null;
			}
			set
			{
				if (value != null)
				{
					TextSelection selection = textbox.Selection;
					selection.ApplyPropertyValue(TextElement.FontFamilyProperty, new FontFamily(value));
				}
			}
		}

		/// <summary>
		/// Returns int.MinValue when the selection holds mixed sizes; fractional sizes are
		/// truncated.
		/// </summary>
		public int SelectionFontSize
		{
			get
			{
				TextSelection selection = textbox.Selection;
				var size = selection.GetPropertyValue(TextElement.FontSizeProperty);

				if (size != DependencyProperty.UnsetValue)
				{
					return (int)(double)size;
				}
				return int.MinValue;
			}
			set
			{
				TextSelection selection = textbox.Selection;

				selection.ApplyPropertyValue(TextElement.FontSizeProperty, (double)value);
			}
		}

		/// <summary>
		/// Line spacing of the selection's font family, or 0 when the family is mixed.
		/// </summary>
		public double SelectionFontSpacing
		{
			get
			{
				TextSelection selection = textbox.Selection;
				var objFontFamily = selection.GetPropertyValue(TextElement.FontFamilyProperty);
				FontFamily family = objFontFamily as FontFamily;

				if (family != null)
				{
					return family.LineSpacing;
				}
				return 0;
			}
		}

		/// <summary>
		/// Black when the foreground is mixed or is not a solid brush.
		/// </summary>
		public System.Windows.Media.Color SelectionForeground
		{
			get
			{
				TextSelection selection = textbox.Selection;
				SolidColorBrush brush = selection.GetPropertyValue(TextElement.ForegroundProperty) as SolidColorBrush;

				return (brush ?? Brushes.Black).Color;
			}
			set
			{
				TextSelection selection = textbox.Selection;
				SolidColorBrush brush = new SolidColorBrush(value);

				selection.ApplyPropertyValue(TextElement.ForegroundProperty, brush);
			}
		}

		public int TabIndex
		{
			get
			{
				return tabIndex;
			}
			set
			{
				tabIndex = value;
				if (textbox != null)
				{
					textbox.TabIndex = value;
				}
			}
		}

		/// <summary>
		/// The whole document as RTF text. The setter loads RTF when the value starts with {\rtf1
		/// and plain text otherwise; a failed RTF load rewinds the stream and loads it as plain
		/// text. loading is true only during the load.
		/// </summary>
		public virtual string TextInternal
		{
			get
			{
				TextRange range = new TextRange(textbox.Document.ContentStart, textbox.Document.ContentEnd);

				using (MemoryStream ms = new MemoryStream())
				{
					range.Save(ms, DataFormats.Rtf);
					ms.Position = 0;
					using (StreamReader sr = new StreamReader(ms))
					{
						return sr.ReadToEnd();
					}
				}
			}
			set
			{
				TextRange range = new TextRange(textbox.Document.ContentStart, textbox.Document.ContentEnd);

				using (Stream stream = new MemoryStream())
				{
					StreamWriter writer = new StreamWriter(stream);
					writer.Write(value);
					writer.Flush();
					stream.Position = 0;
					try
					{
						loading = true;
						range.Load(stream, value.StartsWith(@"{\rtf1") ? DataFormats.Rtf : DataFormats.Text);
					}
					catch
					{
						stream.Position = 0;
						range.Load(stream, DataFormats.Text);
					}
					finally
					{
						loading = false;
					}
				}
			}
		}

		public bool StatusBarVisible
		{
			get
			{
				return statusBarVisible;
			}
			set
			{
				statusBarVisible = value;
				if (container != null)
				{
					container.StatusBarVisible = value;
				}
			}
		}
		#endregion
		/// <summary>
		/// Gates the edge-drag resizing in the preview mouse handlers and HandleMouseMove.
		/// </summary>
		public bool Resizable { get; set; }
		#endregion

		public bool VScrollBar
		{
			get
			{
				return vScrollBar;
			}
			set
			{
				vScrollBar = value;
				if (textbox != null)
				{
					textbox.VerticalScrollBarVisibility = value ? ScrollBarVisibility.Visible : ScrollBarVisibility.Hidden;
				}
			}
		}

		/// <summary>
		/// Off, the page width becomes 10000 so lines run on; on, it follows the editor's width,
		/// and OnRenderSizeChanged keeps it following.
		/// </summary>
		public bool WordWrap
		{
			get
			{
				return wordWrap;
			}
			set
			{
				wordWrap = value;
				if (textbox != null)
				{
					textbox.Document.PageWidth = value ? textbox.ActualWidth : 10000;
				}
			}
		}

		/// <summary>
		/// The selection's RTF is read before copying; Cut needs this order because the cut removes
		/// the selection.
		/// </summary>
		public string Copy()
		{
			string text = GetSelectedText(DataFormats.Rtf);

			textbox.Copy();
			return text;
		}

		public string Cut()
		{
			string text = GetSelectedText(DataFormats.Rtf);

			textbox.Cut();
			return text;
		}

		public void Paste()
		{
			textbox.Paste();
		}

		/// <summary>
		/// Mode 1 opens a preview of a freshly built print document; any other value hides the
		/// preview.
		/// </summary>
		public void SetPreviewMode(int mode)
		{
			if (mode == 1)
			{
				PrintPreviewWindow.Show(this, CreatePrintDocument());
			}
			else
			{
				PrintPreviewWindow.Hide();
			}
		}

		/// <summary>
		/// These three print at once, without showing a dialog.
		/// </summary>
		public void PrintClick(object sender, RoutedEventArgs e)
		{
			Print(false);
		}

		public void Print()
		{
			Print(false);
		}

		public void PrintRTF()
		{
			Print(false);
		}

		public void Undo()
		{
			textbox.Undo();
		}

		/// <summary>
		/// Offsets are 1-based: offset 1 starts at position 0, and searchStartOffset keeps offset -
		/// 1 as the lowest index a backward search may return.
		/// </summary>
		public int Find(string astring)
		{
			return Find(astring, 1, 0);
		}

		public int Find(string astring, int offset)
		{
			return Find(astring, offset, 0);
		}

		public int Find(string astring, int offset, int flags)
		{
			searchString = astring;
			searchStartOffset = offset - 1;
			// Upward searches start from the end of the plain text; downward ones from offset - 1.
			searchOffset = (flags & SEARCH_UP) == 0 ? (offset - 1) : GetText(DataFormats.Text).Length - 1;
			searchFlags = flags;
			return FindNext();
		}

		/// <summary>
		/// Case-insensitive searches lower both the text and the string. The backward path works on
		/// indexes into the plain text, the forward path on document symbol offsets.
		/// </summary>
		public int FindNext()
		{
			string text;
			string search;

			if ((searchFlags & SEARCH_MATCH_CASE) == 0)
			{
				text = GetText(DataFormats.Text).ToLower();
				search = searchString.ToLower();
			}
			else
			{
				text = GetText(DataFormats.Text);
				search = searchString;
			}
			if ((searchFlags & SEARCH_UP) == 0)
			{
				FlowDocument document = textbox.Document;
				TextPointer cursor;

				// A forward search walks insertion positions and compares the text span of the
				// search length. The whole-word flag is not applied on this path. It
				// returns -1 when nothing matches.
				for (cursor = document.ContentStart.GetPositionAtOffset(searchOffset) ?? document.ContentEnd; cursor != null; cursor = cursor.GetNextInsertionPosition(LogicalDirection.Forward))
				{
					TextPointer pointer = cursor.GetPositionAtOffset(search.Length);

					if (pointer != null)
					{
						TextRange range = new TextRange(cursor, pointer);
						string found = (searchFlags & SEARCH_MATCH_CASE) == 0 ? range.Text.ToLower() : range.Text;

						if (found == search)
						{
							textbox.Selection.Select(range.Start, range.End);
							// One past the match start, so the next FindNext moves on instead of
							// finding this match again.
							searchOffset = document.ContentStart.GetOffsetToPosition(cursor) + 1;
							break;
						}
					}
				}
				return cursor == null ? -1 : document.ContentStart.GetOffsetToPosition(cursor);
			}
			else
			{
				// Searches backward from just below the previous result; with SEARCH_WORD it steps
				// past matches with a letter on either side. Example: "cat" whole-word in "cat
				// concat" skips index 7, which follows 'n', and returns 0.
				int loc = searchOffset - 1;

				for (;;)
				{
					int index = text.LastIndexOf(search, loc);

					if (index < searchStartOffset || index < 0)
					{
						return -1;
					}
					if ((searchFlags & SEARCH_WORD) == 0)
					{
						searchOffset = index;
						return index;
					}
					bool startsWord = index == 0 || !char.IsLetter(text[index - 1]);
					bool endsWord = index + search.Length >= text.Length || !char.IsLetter(text[index + search.Length]);

					if (startsWord && endsWord)
					{
						searchOffset = index;
						return index;
					}
					if (index == 0)
					{
						return -1;
					}
					loc = index - 1;
				}
			}
		}

		/// <summary>
		/// An empty document or overwrite true replaces the content through LoadFile; otherwise the
		/// file goes in at the selection's end, trying RTF for .rtf paths and falling back to plain
		/// text.
		/// </summary>
		public void InsertFile(string path, bool overwrite)
		{
			if (IsDocumentEmpty() || overwrite)
			{
				LoadFile(path);
			}
			else
			{
				using (Stream stream = new FileStream(path, FileMode.Open))
				{
					TextSelection selection = textbox.Selection;
					TextPointer start = selection.End.IsAtInsertionPosition ? selection.End :
								selection.End.GetNextInsertionPosition(LogicalDirection.Forward);
					TextRange range = new TextRange(start, start);

					if (path.ToLower().EndsWith(".rtf"))
					{
						try
						{
							range.Load(stream, DataFormats.Rtf);
							return;
						}
						catch { }
					}
					range.Load(stream, DataFormats.Text);
				}
			}
		}

		/// <summary>
		/// The image goes at the end of the caret's paragraph, not at the caret, sized to the
		/// source's own width and height.
		/// </summary>
		public void InsertImage(System.Drawing.Image theImage)
		{
			TextPointer pointer = textbox.CaretPosition;
			Paragraph paragraph = pointer.Paragraph;
			var aSource = Utils.GetImageSource(theImage);

			var image = new System.Windows.Controls.Image();
			image.Source = aSource;
			image.Width = aSource.Width;
			image.Height = aSource.Height;
			paragraph.Inlines.Add(image);
		}

		public void InsertImage(string path, bool apppendToSelection)
		{
			TextPointer pointer = textbox.CaretPosition;
			Paragraph paragraph = pointer.Paragraph;
			System.Windows.Controls.Image image = new System.Windows.Controls.Image();
			BitmapImage bitmapImage = new BitmapImage();

			// OnLoad caching reads the whole bitmap during EndInit, so it stays usable after the
			// stream is closed.
			using (System.IO.FileStream imageStream = new System.IO.FileStream(path, System.IO.FileMode.Open))
			{
				bitmapImage.BeginInit();
				bitmapImage.CacheOption = BitmapCacheOption.OnLoad;
				bitmapImage.StreamSource = imageStream;
				bitmapImage.EndInit();
			}
			image.Source = bitmapImage;
			image.Width = bitmapImage.Width;
			image.Height = bitmapImage.Height;
			// With the caret outside any paragraph, the image goes into the first block.
			if (paragraph == null)
			{
				paragraph = textbox.Document.Blocks.FirstBlock as Paragraph;
			}
			paragraph.Inlines.Add(image);
		}

		public bool DoInsertTable(int nrows, int ncols)
		{
			return DoInsertTable(nrows, ncols, Brushes.Black, CELL_BORDER_THICKNESS);
		}

		/// <summary>
		/// Replaces the clipboard contents with the string, as RTF when it starts with {\rtf1, then
		/// pastes it at the selection.
		/// </summary>
		public void Paste(string astring)
		{
			TextDataFormat format = astring.StartsWith(@"{\rtf1") ? TextDataFormat.Rtf : TextDataFormat.Text;

			System.Windows.Clipboard.SetText(astring, format);
			textbox.Paste();
		}

		public void ReplaceSelection(string newString)
		{
			textbox.Selection.Text = newString;
		}

		/// <summary>
		/// Nothing changes when either offset lies outside the document.
		/// </summary>
		public void Select(int start, int length)
		{

			TextPointer startPointer = textbox.Document.ContentStart.GetPositionAtOffset(start);
			TextPointer endPointer = textbox.Document.ContentStart.GetPositionAtOffset(start + length);

			if ((startPointer != null) && (endPointer != null))
			{
				textbox.Selection.Select(startPointer, endPointer);
			}
		}

		public void SelectAll()
		{
			textbox.SelectAll();
			Elmerio.TD.Runtime.Wpf.Emulation.Form.DoForceFocus(textbox);
		}

		/// <summary>
		/// Items with update set are disabled and left without a command in read-only mode;
		/// otherwise the command is routed to the given target.
		/// </summary>
		private ImageMenuItem CreateMenuItem(IInputElement element, string text, ICommand command, bool update)
		{
			ImageMenuItem mi = new ImageMenuItem();

			mi.Text = text;
			mi.CommandTarget = element;
			if (update && readOnly)
			{
				mi.Enabled = false;
			}
			else
			{
				mi.Command = command;
			}
			return mi;
		}

		private ImageMenuItem CreateMenuItem(string text, ICommand command, bool update)
		{
			return CreateMenuItem(this, text, command, update);
		}

		/// <summary>
		/// Builds a separate document for printing by reloading the RTF. Breaks are recorded as
		/// ordinals of top-level paragraphs in the live document and marked on the paragraphs with
		/// the same ordinals in the copy; a break block that is the third paragraph sets
		/// BreakPageBefore on the copy's third paragraph.
		/// </summary>
		private FlowDocument CreatePrintDocument()
		{
			string text = TextInternal;
			FlowDocument document = new FlowDocument();
			TextRange range = new TextRange(document.ContentStart, document.ContentEnd);
			List<int> breaksList = new List<int>();
			int paraNo = 0;

			//determine the page breaks
			foreach (Block block in textbox.Document.Blocks)
			{
				if (block is Paragraph)
				{
					if (pageBreaks.Contains(block))
					{
						breaksList.Add(paraNo);
					}
					paraNo++;
				}

			}

			using (Stream stream = new MemoryStream())
			{
				StreamWriter writer;

				try
				{
					writer = new StreamWriter(stream);
					writer.Write(text);
					writer.Flush();
					stream.Position = 0;
					range.Load(stream, DataFormats.Rtf);
				}
				finally
				{
					stream.Dispose();
				}

				document.ColumnWidth = 816;

				paraNo = 0;
				foreach (Block block in document.Blocks)
				{
					if (block is Paragraph)
					{
						if (breaksList.Contains(paraNo))
						{
							Paragraph p = block as Paragraph;

							p.BreakPageBefore = true;
						}
						paraNo++;
					}
				}
				return document;
			}
		}

		/// <summary>
		/// Rebuilds the document from its RTF for saving. pageBreaks holds blocks of the live
		/// document, so they are turned into paragraph ordinals and reapplied to the new copy.
		/// </summary>
		private FlowDocument CreateSaveDocument()
		{
			string text = TextInternal;
			FlowDocument document = new FlowDocument();
			TextRange range = new TextRange(document.ContentStart, document.ContentEnd);
			List<int> breaksList = new List<int>();
			List<Block> blocksList = new List<Block>();
			int breakNo = 0;

			//determine the page breaks
			foreach (Block block in textbox.Document.Blocks)
			{
				if (block is Paragraph)
				{
					if (pageBreaks.Contains(block))
					{
						breaksList.Add(breakNo);
					}
					++breakNo;
				}

			}

			using (Stream stream = new MemoryStream())
			{
				StreamWriter writer;

				try
				{
					writer = new StreamWriter(stream);
					writer.Write(text);
					writer.Flush();
					stream.Position = 0;
					range.Load(stream, DataFormats.Rtf);
				}
				finally
				{
					stream.Dispose();
				}

				document.ColumnWidth = 816;

				breakNo = 0;
				foreach (Block block in document.Blocks)
				{
					if (block is Paragraph)
					{
						if (breaksList.Contains(breakNo))
						{
							blocksList.Add(block);
						}
						++breakNo;
					}
				}
				// Each break gets an empty page-breaking paragraph inserted in front of it; the
				// blocks were collected first because Blocks can't be changed while a foreach runs
				// over it.
				foreach (Block block in blocksList)
				{
					Paragraph newPara = new Paragraph();

					newPara.BreakPageBefore = true;
					document.Blocks.InsertBefore(block, newPara);
				}
				return document;
			}
		}

		/// <summary>
		/// New cells hold a paragraph with one empty run.
		/// </summary>
		private TableCell CreateTableCell(bool bottomRow, bool lastCol, Brush borderBrush, Thickness borderThickness)
		{
			TableCell cell = new TableCell(new Paragraph(new Run()));

			SetCellProperties(cell, bottomRow, lastCol, borderBrush, borderThickness);
			return cell;
		}

		internal void DoSetFocus()
		{
			textbox.Focus();
		}

		/// <summary>
		/// Only the bottom row keeps its bottom border and only the last column its right border,
		/// so each shared edge is drawn once. Example: thickness 1 on an inner cell gives left 1,
		/// top 1, right 0, bottom 0.
		/// </summary>
		private void SetCellProperties(TableCell cell, bool bottomRow, bool lastCol, Brush borderBrush, Thickness borderThickness)
		{
			Thickness cellBorderThickness = borderThickness;
			Thickness padding = new Thickness(CELL_SIDE_PADDING, 0, CELL_SIDE_PADDING, 0);

			if (!bottomRow)
			{
				cellBorderThickness.Bottom = 0;
			}
			if (!lastCol)
			{
				cellBorderThickness.Right = 0;
			}
			cell.BorderBrush = borderBrush;
			cell.BorderThickness = cellBorderThickness;
			cell.Padding = padding;
		}

		/// <summary>
		/// Returns the first element of the type whose span covers the whole range, trying
		/// top-level blocks in order.
		/// </summary>
		private TheType FindChild <TheType>(FlowDocument document, TextRange range) where TheType : TextElement
		{
			foreach (Block block in document.Blocks)
			{
				TheType result = FindChild<TheType>(block, range);

				if (result != null)
				{
					return result;
				}
			}
			return null;
		}

		/// <summary>
		/// Descends only through elements that enclose the range, and only into sections and the
		/// table, row group and row levels; lists and paragraph content are not entered.
		/// </summary>
		private TheType FindChild<TheType>(TextElement root, TextRange range) where TheType : TextElement
		{
			if (GetOffset(root.ElementStart) <= GetOffset(range.Start) && GetOffset(root.ElementEnd) >= GetOffset(range.End))
			{
				TheType node = root as TheType;

				if (node != null)
				{
					return node;
				}
				else if (root is Section)
				{
					foreach (Block b in (root as Section).Blocks)
					{
						node = FindChild<TheType>(b, range);
						if (node != null)
						{
							return node;
						}
					}
				}
				else if (root is Table)
				{
					foreach (TableRowGroup trg in (root as Table).RowGroups)
					{
						node = FindChild<TheType>(trg, range);
						if (node != null)
						{
							return node;
						}
					}
				}
				else if (root is TableRowGroup)
				{
					foreach (TableRow tr in (root as TableRowGroup).Rows)
					{
						node = FindChild<TheType>(tr, range);
						if (node != null)
						{
							return node;
						}
					}
				}
				else if (root is TableRow)
				{
					foreach (TableCell tc in (root as TableRow).Cells)
					{
						node = FindChild<TheType>(tc, range);
						if (node != null)
						{
							return node;
						}
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Empty means exactly one block, a paragraph with no inlines.
		/// </summary>
		private bool IsDocumentEmpty()
		{
			return textbox.Document.Blocks.Count == 1 && (textbox.Document.Blocks.FirstBlock as Paragraph).Inlines.Count == 0;
		}

		private static bool IsWithinDelta(double value)
		{
			return Math.Abs(value) < MOUSE_DELTA;
		}

		private Corner GetCorner(Point point)
		{
			Corner corner = HitTestCorner(point);

			Trace(corner.ToString());
			return corner;
		}

		/// <summary>
		/// Check order settles overlaps. With Width 200 and Height 100: (198, 2) is TopRight, (100,
		/// 2) Top, (2, 98) BottomLeft, (2, 50) Left and (198, 98) BottomRight.
		/// </summary>
		private Corner HitTestCorner(Point point)
		{
			if (IsWithinDelta(point.X) && IsWithinDelta(point.Y))
			{
				return Corner.TopLeft;
			}
			if (IsWithinDelta(point.X - Width) && IsWithinDelta(point.Y))
			{
				return Corner.TopRight;
			}
			if (IsWithinDelta(point.Y))
			{
				return Corner.Top;
			}
			if (IsWithinDelta(point.X) && IsWithinDelta(point.Y - Height))
			{
				return Corner.BottomLeft;
			}
			if (IsWithinDelta(point.X))
			{
				return Corner.Left;
			}
			if (IsWithinDelta(point.X - Width) && IsWithinDelta(point.Y - Height))
			{
				return Corner.BottomRight;
			}
			if (IsWithinDelta(point.Y - Height))
			{
				return Corner.Bottom;
			}
			if (IsWithinDelta(point.X - Width))
			{
				return Corner.Right;
			}
			return Corner.None;
		}

		private int GetOffset(TextPointer pointer)
		{
			return this.textbox.Document.ContentStart.GetOffsetToPosition(pointer);
		}

		/// <summary>
		/// Table or cell enclosing the current selection, or null.
		/// </summary>
		private Table GetSelectedTable()
		{
			return FindChild<Table>(this.textbox.Document, this.textbox.Selection);
		}

		private TableCell GetSelectedTableCell()
		{
			return FindChild<TableCell>(this.textbox.Document, this.textbox.Selection);
		}

		/// <summary>
		/// Returns null when nothing is selected or the item is not a ListBoxItem.
		/// </summary>
		private string GetSelectedText(System.Windows.Controls.ComboBox combo)
		{
			if (combo.SelectedItem == null)
			{
				return null;
			}
			ListBoxItem item = combo.SelectedItem as ListBoxItem;

			if (item != null)
			{
				return item.Content as string;
			}
			else
			{
				return null;
			}
		}

		private string GetSelectedText(string format)
		{
			TextSelection textSelection = textbox.Selection;

			using (MemoryStream ms = new MemoryStream())
			{
				textSelection.Save(ms, format);
				ms.Position = 0;
				using (StreamReader sr = new StreamReader(ms))
				{
					return sr.ReadToEnd();
				}
			}
		}

		private string GetText(string format)
		{
			TextRange range = new TextRange(textbox.Document.ContentStart, textbox.Document.ContentEnd);

			using (MemoryStream ms = new MemoryStream())
			{
				range.Save(ms, format);
				ms.Position = 0;
				using (StreamReader sr = new StreamReader(ms))
				{
					return sr.ReadToEnd();
				}
			}
		}

		/// <summary>
		/// Rejects thin borders and empty sizes with false before changing the document. Columns
		/// share two thirds of the editor width equally: an editor 600 wide with 4 columns gives
		/// 100 each.
		/// </summary>
		private bool DoInsertTable(int nrows, int ncols, Brush borderBrush, int borderThickness)
		{
			Table table = new Table();
			double tableWidth = textbox.ActualWidth / 3 * 2;
			double colWidth = tableWidth / ncols;
			TableRowGroup mainRowGroup = new TableRowGroup();
			TextPointer pointer = textbox.CaretPosition;
			FlowDocument document = textbox.Document;

			if (borderThickness < CELL_BORDER_THICKNESS)
			{
				return false;
			}
			if (nrows < 1)
			{
				return false;
			}
			if (ncols < 1)
			{
				return false;
			}
			table.CellSpacing = 0;
			if (pointer == null)
			{
				pointer = textbox.Document.ContentStart;
			}
			table.BorderBrush = borderBrush;
			table.BorderThickness = new Thickness(borderThickness);
			for (int c = 0; c < ncols; c++)
			{
				TableColumn tableColumn = new TableColumn();

				tableColumn.Width = new System.Windows.GridLength(colWidth, GridUnitType.Pixel);
				table.Columns.Add(tableColumn);
			}
			for (int r = 0; r < nrows; r++)
			{
				TableRow tableRow = new TableRow();

				for (int c = 0; c < ncols; c++)
				{
					tableRow.Cells.Add(CreateTableCell(r == nrows - 1, c == ncols - 1, table.BorderBrush, table.BorderThickness));
				}
				mainRowGroup.Rows.Add(tableRow);
			}
			table.RowGroups.Add(mainRowGroup);
			// The table and an empty paragraph after it go after the caret's paragraph; if that
			// insert throws, for example when the paragraph is not a direct member of the
			// document's blocks, the table is added at the end instead.
			if (pointer.Paragraph != null)
			{
				try
				{
					document.Blocks.InsertAfter(pointer.Paragraph, table);
					document.Blocks.InsertAfter(table, new Paragraph());
				}
				catch (Exception)
				{
					document.Blocks.Add(table);
				}
			}
			else
			{
				document.Blocks.Add(table);
			}
			return true;
		}

		/// <summary>
		/// True only when every Run in the selection's XAML has a TextDecorations value containing
		/// Underline; an empty selection is false and a selection without any Run is true.
		/// </summary>
		private bool IsUnderlined(TextSelection selection)
		{
			MemoryStream stream = new MemoryStream();
			XmlDocument doc = new XmlDocument();

			doc.XmlResolver = null;
			if (selection.IsEmpty)
			{
				return false;
			}
			selection.Save(stream, DataFormats.Xaml, false);
			stream.Position = 0;
			doc.Load(stream);
			XmlNodeList nodeList = doc.GetElementsByTagName("Run");

			foreach (XmlNode node in nodeList)
			{
				XmlAttribute decorations = node.Attributes["TextDecorations"];

				if (decorations == null)
				{
					return false;
				}
				string deco = decorations.Value;

				if (deco.IndexOf("Underline") == -1)
				{
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// Non-interactive printing uses the dialog's default settings without showing it.
		/// </summary>
		private void Print(bool interactive)
		{
			System.Windows.Controls.PrintDialog dialog = new System.Windows.Controls.PrintDialog();

			if (!interactive || dialog.ShowDialog() == true)
			{
				FlowDocument document = CreatePrintDocument();

				dialog.PrintDocument(((IDocumentPaginatorSource)document).DocumentPaginator, "Document");
			}
		}

		/// <summary>
		/// Writes the rebuilt document so page breaks travel as page-breaking paragraphs;
		/// FileMode.Create replaces an existing file.
		/// </summary>
		public void Save(string path, bool rtf)
		{
			using (Stream stream = new FileStream(path, FileMode.Create))
			{
				FlowDocument document = CreateSaveDocument();
				TextRange range = new TextRange(document.ContentStart, document.ContentEnd);

				range.Save(stream, rtf ? DataFormats.Rtf : DataFormats.Text);
			}
		}

		private void SetCursor(Point point)
		{
			SetCursor(GetCorner(point));
		}

		private void SetCursor(Corner corner)
		{
			SetCursor(cursors[(int)corner]);
		}

		/// <summary>
		/// Applies the cursor to the control, the editor and the whole form.
		/// </summary>
		private void SetCursor(Cursor cursor)
		{
			this.Cursor = cursor;
			textbox.Cursor = this.Cursor;
			Form.FindForm(this).Cursor = this.Cursor;
		}

		internal void SetPropertyForSelection(DependencyProperty property, object value)
		{
			TextSelection selection = textbox.Selection;
			selection.ApplyPropertyValue(property, value);
		}

		/// <summary>
		/// Clears the combo when no item's content equals the string.
		/// </summary>
		private void SetSelectedItem(System.Windows.Controls.ComboBox combo, string str)
		{
			foreach (ListBoxItem item in combo.Items)
			{
				if (object.Equals(str, item.Content))
				{
					combo.SelectedItem = item;
					return;
				}
			}
			combo.SelectedItem = null;
		}

		/// <summary>
		/// Rebuilds the decoration set: on adds underline to the existing decorations, off keeps
		/// everything but underline. A mixed selection reads as having no decorations.
		/// </summary>
		private void SetUnderlined(TextSelection selection, bool underlined)
		{
			var theDeco = selection.GetPropertyValue(Inline.TextDecorationsProperty);
			TextDecorationCollection decorations = theDeco is TextDecorationCollection ? theDeco as TextDecorationCollection : new TextDecorationCollection();
			TextDecorationCollection newDecorations = new TextDecorationCollection();

			if (underlined)
			{
				foreach (TextDecoration dec in decorations)
				{
					newDecorations.Add(dec);
				}
				foreach (TextDecoration dec in TextDecorations.Underline)
				{
					newDecorations.Add(dec);
				}
			}
			else
			{
				foreach (TextDecoration dec in decorations)
				{
					if (!TextDecorations.Underline.Contains(dec))
					{
						newDecorations.Add(dec);
					}
				}
			}
			selection.ApplyPropertyValue(Inline.TextDecorationsProperty, newDecorations);
		}

		private void Trace(string str)
		{
			if (TRACE)
			{
				System.Diagnostics.Debug.WriteLine(str);
			}
		}

		#region ISetPropertyCommand membersx
		/// <summary>
		/// IDs from buttonIDMap find the main-toolbar element of that name; 22 and 23 toggle the
		/// combos. Returns false for unknown IDs or names not on the toolbar.
		/// </summary>
		protected bool EnableToolbarButton(int buttonID, bool bEnable)
		{
			string name;

			if (buttonIDMap.TryGetValue(buttonID, out name))
			{
				foreach (UIElement element in toolbar.Items)
				{
					if (element is FrameworkElement && (element as FrameworkElement).Name == name)
					{
						element.IsEnabled = bEnable;
						return true;
					}
				}
			}
			else switch (buttonID)
				{
					case FONT_LABEL:
						FontFamilyCombo.IsEnabled = bEnable;
						return true;
					case FONT_SIZE_LABEL:
						FontSizeCombo.IsEnabled = bEnable;
						return true;
				}
			return false;
		}

		#endregion

		#region IControl Interface implementation

		public string BaseTypeName { get; set; }

		public string StatusText { get; set; }

		[Browsable(false)]
		public ControlList Controls
		{
			get
			{
				return controls;
			}
		}

		/// <summary>
		/// An empty backColor means none was set here, so the value comes from Utils.
		/// </summary>
		[TypeConverter(typeof(System.Drawing.ColorConverter))]
		[Browsable(false)]
		public System.Drawing.Color BackColor
		{
			get
			{
				if (!backColor.IsEmpty)
				{
					return backColor;
				}
				return Utils.GetBackColor(this);
			}
			set
			{
				backColor = value;
				Utils.SetBackColor(this, value);
			}
		}

		[Browsable(false)]
		public bool Enabled
		{
			get
			{
				return Utils.GetEnabled(this);
			}
			set
			{
				Utils.SetEnabled(this, value);
			}
		}

		[Browsable(false)]
		public bool Focused { get; set; }

		[Browsable(false)]
		public System.Drawing.Font Font
		{
			get
			{
				return Utils.GetFont(this);
			}
			set
			{
				Utils.SetFont(this, value);
			}
		}

		[Browsable(false)]
		[TypeConverter(typeof(System.Drawing.ColorConverter))]
		public System.Drawing.Color ForeColor
		{
			get
			{
				// As with BackColor, an empty foreColor falls back to Utils.
				if (!foreColor.IsEmpty)
				{
					return foreColor;
				}
				return Utils.GetForeColor(this);
			}
			set
			{
				foreColor = value;
				Utils.SetForeColor(this, value);
			}
		}

		public bool FontUnderline
		{
			get
			{
				return fontUnderline;
			}

			set
			{
				fontUnderline = value;
				Utils.ApplyTextDecorations(this);
			}
		}

		public bool FontStrikethrough
		{
			get
			{
				return fontStrikethrough;
			}

			set
			{
				fontStrikethrough = value;
				Utils.ApplyTextDecorations(this);
			}
		}

		public string InternalName { get; set; }

		[Browsable(false)]
		public IntPtr Handle
		{
			// Always IntPtr.Zero.
			get
			{
				return IntPtr.Zero;
			}
		}

		[Browsable(false)]
		public bool IsDisposed { get; set; }

		[Browsable(false)]
		public double Left
		{
			get
			{
				return Utils.GetLeft(this);
			}
			set
			{
				Utils.SetLeft(this, value);
			}
		}

		[Browsable(false)]
		public IControl ParentControl
		{
			get
			{
				return Utils.GetParentControl(this);
			}
			set
			{
				Utils.SetParentControl(this, value);
			}
		}

		[Browsable(false)]
		public Form ParentForm
		{
			get
			{
				return FindForm();
			}
		}

		[Browsable(false)]
		public double Right
		{
			get
			{
				return Utils.GetRight(this);
			}
			set
			{
				Utils.SetRight(this, value);
			}
		}

		[Browsable(false)]
		public System.Windows.Size Size
		{
			get
			{
				return Utils.GetSize(this);
			}
			set
			{
				Utils.SetSize(this, value);
			}
		}

		[Browsable(false)]
		public bool TabStop
		{
			get
			{
				return Utils.GetTabStop(this);
			}
			set
			{
				Utils.SetTabStop(this, value);
			}
		}

		[Browsable(false)]
		public virtual string Text
		{
			// The document as plain text, without the break after its last paragraph; set, it
			// loads the document as TextInternal does.
			get
			{
				string text = new TextRange(textbox.Document.ContentStart, textbox.Document.ContentEnd).Text;
				return text.EndsWith("\r\n") ? text.Substring(0, text.Length - 2) : text;
			}
			set
			{
				Utils.SetText(this, value);
			}
		}

		[Browsable(false)]
		public double Top
		{
			get
			{
				return Utils.GetTop(this);
			}
			set
			{
				Utils.SetTop(this, value);
			}
		}

		[Browsable(false)]
		public bool Visible
		{
			get
			{
				return Utils.GetVisible(this);
			}
			set
			{
				Utils.SetVisible(this, value);
			}
		}

		[Browsable(false)]
		public double Bottom
		{
			get
			{
				return Utils.GetBottom(this);
			}
			set
			{
				Utils.SetBottom(this, value);
			}
		}

		public void BringToFront()
		{
			Utils.BringToFront(this);
		}

		public void DoDragDrop(object value, System.Windows.DragDropEffects effects)
		{
			System.Windows.DragDrop.DoDragDrop(this, value, effects);
		}

		/// <summary>
		/// Only marks the control as disposed.
		/// </summary>
		public void Dispose()
		{
			IsDisposed = true;
		}

		public Form FindForm()
		{
			return Form.FindForm(this);
		}

		public void Hide()
		{
			Visible = false;
		}

		/// <summary>
		/// Invalidate, Refresh, Update and SetStyle do nothing here.
		/// </summary>
		public void Invalidate()
		{
		}

		public void Select()
		{
			Utils.Select(this);
		}

		protected void SetStyle(ControlStyles flag, bool value)
		{
		}

		public void Refresh()
		{
		}

		public void Show()
		{
			Visible = true;
		}

		public void Update()
		{
		}

		public virtual void OnClick(EventArgs e)
		{
		}

		public virtual void OnDragDrop(DragEventArgs arg)
		{
		}

		public virtual void OnDragEnter(DragEventArgs arg)
		{
		}

		public virtual void OnDragLeave(DragEventArgs arg)
		{
		}

		public virtual void OnDragStart(DragEventArgs arg)
		{
		}

		public virtual void OnDragOver(DragEventArgs arg)
		{
		}

		public virtual void OnGotFocus(EventArgs arg)
		{
		}

		public virtual void OnEnter(EventArgs arg)
		{
		}

		public virtual void OnGiveFeedback(GiveFeedbackEventArgs gfbevent)
		{
		}

		public virtual void OnLeave(EventArgs arg)
		{
		}

		public virtual void OnLostFocus(EventArgs arg)
		{
		}

		public virtual void OnKeyDown(KeyEventArgs args)
		{
		}

		public virtual void OnKeyPress(KeyEventArgs args)
		{
		}

		public virtual void OnKeyUp(KeyEventArgs args)
		{
		}

		public virtual void OnMouseDown(MouseEventArgs arg)
		{
		}

		public virtual void OnMouseEnter(EventArgs arg)
		{
		}

		public virtual void OnMouseMove(MouseEventArgs arg)
		{
		}

		public virtual void OnMouseUp(MouseEventArgs arg)
		{
		}

		public virtual void OnDoubleClick(EventArgs arg)
		{
		}

		public virtual void OnQueryContinueDrag(QueryContinueDragEventArgs args)
		{
		}

		public virtual void OnValidating(CancelEventArgs args)
		{
		}

		#endregion

		/// <summary>
		/// Forwards to the WPF ToolTip property.
		/// </summary>
		object IControl.ToolTip 
		{
			get
			{
				return this.ToolTip;
			}
			set
			{
				this.ToolTip = value;
			}
		}
	}
}
