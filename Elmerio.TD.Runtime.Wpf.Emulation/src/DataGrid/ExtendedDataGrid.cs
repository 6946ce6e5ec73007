/*
 * A Telerik RadGridView that lets the runtime address rows and columns by number. A row number
 * indexes the DataView bound as ItemsSource, or Items when no DataView is bound. Colours, pictures
 * and other cell properties are kept in dictionaries keyed by row number and column index, apart
 * from the grid's own visuals. GetCellProperties merges them into the values a cell is drawn with.
 * The selection is kept twice: as row numbers in SelectedRows and as items in SelectedItems. The
 * static EditGrid points at the grid whose cell is open, from a successful BeginEdit until a
 * successful CommitEdit. Column resizing runs from StartResize through mouse moves to the left
 * button going up, while the mouse is captured.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using Elmerio.TD.Common;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using GridViewColumn = Telerik.Windows.Controls.GridViewColumn;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
    /// <summary>
    /// The grid of the runtime's child tables: rows of a data view, per-row flags, the selection
    /// as row numbers, and colours and pictures per cell, row and column that the column types
    /// read when they build their cells.
    /// </summary>
    public class ExtendedDataGrid : RadGridView, IControl
    {
        // SAL row flags.
        public const int ROW_SELECTED = 2;
        /// <summary>
        /// Each flag is its own bit, so flags can be combined with OR: ROW_SELECTED | ROW_EDITED is
        /// 6.
        /// </summary>
        public const int ROW_HIDEMARKS = 0x40;
        public const int ROW_EDITED = 4;
        public const int ROW_NEW = 8;
        public const int ROW_HIDDEN = 8192;
        public const int ROW_MARKDELETED = 32;
        public const int ROW_UNUSED_FLAG1 = 128;
        public const int ROW_UNUSED_FLAG2 = 256;

        /// <summary>
        /// One shared instance, so callers that need a zero padding do not allocate a new Thickness
        /// each time.
        /// </summary>
        public static readonly Thickness PaddingZero = new Thickness(0);
        /// <summary>The text colour of read-only columns in a grid with no colour of its own.</summary>
        public static readonly Brush ReadOnlyBrush = Brushes.DimGray;

        /// <summary>The grid whose cell is being edited, if any.</summary>
        public static ExtendedDataGrid EditGrid { get; private set; }

        /// <summary>
        /// Keyed by (row number, column index). PropertiesAt adds an entry on the first write, so a
        /// missing key means the cell has no properties of its own.
        /// </summary>
        private readonly Dictionary<Tuple<int, int>, CellProperties> cellProperties = new Dictionary<Tuple<int, int>, CellProperties>();
        /// <summary>
        /// Holds only cells that have a picture; SetCellPicture removes the key when it is given
        /// null.
        /// </summary>
        private readonly Dictionary<Tuple<int, int>, ImageSource> cellPictures = new Dictionary<Tuple<int, int>, ImageSource>();
        /// <summary>
        /// Item1 is the text colour and Item2 the background. Color.Empty in either slot means not
        /// set, and GetCellProperties then falls through to the next source.
        /// </summary>
        private readonly Dictionary<int, Tuple<System.Drawing.Color, System.Drawing.Color>> rowColors = new Dictionary<int, Tuple<System.Drawing.Color, System.Drawing.Color>>();
        private readonly Dictionary<int, Tuple<System.Drawing.Color, System.Drawing.Color>> columnColors = new Dictionary<int, Tuple<System.Drawing.Color, System.Drawing.Color>>();
        /// <summary>
        /// Only SetColumnHeaderColor writes this map, and KillCellStyleArrays leaves it as it is.
        /// </summary>
        private readonly Dictionary<int, Tuple<System.Drawing.Color, System.Drawing.Color>> headerColors = new Dictionary<int, Tuple<System.Drawing.Color, System.Drawing.Color>>();
        /// <summary>
        /// Maps a row number to the column indexes the user has edited in that row.
        /// </summary>
        private readonly Dictionary<int, HashSet<int>> editedColumns = new Dictionary<int, HashSet<int>>();
        /// <summary>
        /// Built lazily by HeaderContextMenu. UpdateContextMenu sets it back to null so the next
        /// read builds it again.
        /// </summary>
        private ContextMenu headerContextMenu;

        /// <summary>
        /// Subscribes to the grid's own validation event, so every edit passes through
        /// ExtendedDataGrid_CellValidating.
        /// </summary>
        public ExtendedDataGrid()
        {
            SelectedRows = new List<int>();
            LinesPerRow = 1;
            CellValidating += ExtendedDataGrid_CellValidating;
        }

        /// <summary>The selected rows, by row number.</summary>
        public List<int> SelectedRows { get; private set; }
        public bool setFocusPending { get; set; }
        /// <summary>
        /// Sets the default row height through RowHeightOrDefault, at 22 units per line.
        /// </summary>
        public int LinesPerRow { get; set; }
        /// <summary>
        /// The background for cells in even rows that have no background from the cell, the row or
        /// the column; AltRowColorOdd covers odd rows.
        /// </summary>
        public System.Drawing.Color AltRowColorEven { get; set; }
        public System.Drawing.Color AltRowColorOdd { get; set; }
        public Style FooterRowStyle { get; set; }

        /// <summary>
        /// Raised from ExtendedDataGrid_CellValidating with a wrapper around Telerik's event
        /// arguments.
        /// </summary>
        public event EventHandler<CellValidatingEventArgs> CellValidate;
        public event EventHandler GridClicked;
        public event ScrollChangedEventHandler GridScroll;
        public event EventHandler CurrentColumnChanged;

        #region Rows

        /// <summary>
        /// Null whenever ItemsSource is not a DataView; the row methods then use Items instead.
        /// </summary>
        private DataView View
        {
            get { return ItemsSource as DataView; }
        }

        /// <summary>The number of rows: those of the data view, else the items.</summary>
        public int RowCount
        {
            // Counts the data view's rows when there is one, else Items.
            get { return View != null ? View.Count : Items.Count; }
        }

        public bool IsValidRowNumber(int row)
        {
            // Every method that turns a row number into an item checks it here first. The valid
            // range is 0 to RowCount - 1.
            return row >= 0 && row < RowCount;
        }

        /// <summary>
        /// Returns null for any out-of-range number, so callers can test for null instead of
        /// catching an index error.
        /// </summary>
        private object RowItem(int row)
        {
            if (!IsValidRowNumber(row)) return null;
            return View != null ? View[row] : Items[row];
        }

        /// <summary>
        /// Scans the view from the start, so the cost grows with the row count. An entry matches if
        /// it is the same DataRowView or wraps the same DataRow, because two DataRowView objects
        /// can stand for one row. An item not found in the view is looked up in Items, which gives
        /// -1 when it is absent there too.
        /// </summary>
        private int RowOf(object item)
        {
            if (item == null) return -1;
            if (View != null)
                for (int i = 0; i < View.Count; i++)
                    if (View[i] == item || View[i].Row == (item as DataRowView)?.Row)
                        return i;
            return Items.IndexOf(item);
        }

        /// <summary>The row number of the current item; setting it makes that row current.</summary>
        public int SelectedIndex
        {
            // Uses CurrentItem when there is one, else SelectedItem; -1 when both are null.
            get { return RowOf(CurrentItem ?? SelectedItem); }
            // An out-of-range number gives a null item and empties SelectedItems. A valid number
            // adds its item without removing the others, and SelectedRows is not changed here.
            set
            {
                object item = RowItem(value);
                CurrentItem = item;
                SelectedItem = item;
                if (item == null) SelectedItems.Clear();
                else if (!SelectedItems.Contains(item)) SelectedItems.Add(item);
            }
        }

        /// <summary>The display index of the current column; -1 when there is none.</summary>
        public int SelectedColumnIndex
        {
            // This is the index in the Columns collection, which can differ from the column's
            // DisplayIndex once the user reorders columns.
            get { return CurrentColumn == null ? -1 : Columns.IndexOf(CurrentColumn); }
        }

        public int CurrentColumnIdx
        {
            get { return SelectedColumnIndex; }
            set
            {
                // An out-of-range value leaves no current column. CurrentColumnChanged is raised
                // even when the column does not change.
                CurrentColumn = value >= 0 && value < Columns.Count ? Columns[value] : null;
                if (CurrentColumnChanged != null) CurrentColumnChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>The value of the column in the row, or null for a row that does not exist.</summary>
        public object GetCellValue(GridViewColumn column, int rowIdx)
        {
            // When the row is a DataRowView and the column has a binding path, returns that field,
            // which can be DBNull. Otherwise it returns the whole row item, or null for a missing
            // row.
            object item = RowItem(rowIdx);
            string path = (column as IDataGridColumn)?.BindingPath;
            var rowView = item as DataRowView;
            if (rowView != null && !string.IsNullOrEmpty(path))
                return rowView[path];
            return item;
        }

        public object GetCellValue(int col, int row)
        {
            // This overload takes the column first and the row second, while the int overload of
            // SetCellValue takes the row first.
            return col >= 0 && col < Columns.Count ? GetCellValue(Columns[col], row) : null;
        }

        /// <summary>Writes the value into the column's field of the row.</summary>
        public void SetCellValue(GridViewColumn column, int row, object value)
        {
            // Does nothing when the row is not a DataRowView or the column has no binding path, so
            // grids bound to plain items cannot be written this way.
            var rowView = RowItem(row) as DataRowView;
            string path = (column as IDataGridColumn)?.BindingPath;
            if (rowView == null || string.IsNullOrEmpty(path))
                return;
            // Stores null as DBNull.Value, because a DataRow field cannot hold null.
            rowView[path] = value ?? DBNull.Value;
        }

        public void SetCellValue(int row, int col, object value)
        {
            if (col >= 0 && col < Columns.Count)
                SetCellValue(Columns[col], row, value);
        }

        /// <summary>True while the cell being edited holds text other than its value.</summary>
        public bool CanUndoCurrentCell()
        {
            // Only a TextBox editor counts; a cell with any other editor, or no current cell,
            // gives false.
            var editor = CurrentCell == null ? null : CurrentCell.GetEditingElement() as System.Windows.Controls.TextBox;
            return editor != null && editor.CanUndo;
        }

        /// <summary>Whether the user may change the height of the rows.</summary>
        public bool AllowRowSizing { get { return CanUserResizeRows; } set { CanUserResizeRows = value; } }

        /// <summary>Groups the rows by the column.</summary>
        public void AddGroupedColumn(IDataGridColumn column)
        {
            // Groups by the bound field and shows the column's header text as the group label.
            GroupDescriptors.Add(new Telerik.Windows.Data.GroupDescriptor { Member = column.BindingPath, DisplayContent = column.HeaderText });
        }

        public void RemoveGroupedColumn(IDataGridColumn column)
        {
            // Runs backwards so that RemoveAt does not shift an unchecked descriptor past the
            // index; every descriptor on that field is removed.
            for (int i = GroupDescriptors.Count - 1; i >= 0; i--)
                if (GroupDescriptors[i].Member == column.BindingPath)
                    GroupDescriptors.RemoveAt(i);
        }

        /// <summary>Builds the column header menu again, so it lists the columns the grid has now.</summary>
        public void UpdateContextMenu()
        {
            // Drops the cached menu only; HeaderContextMenu builds the new one on its next read.
            headerContextMenu = null;
        }

        /// <summary>The row element of the row number.</summary>
        public UIElement GetRow(int row)
        {
            // Searches the visual tree for the row element that shows the item. Gives null for a
            // row number out of range or a row with no element in the tree.
            object item = RowItem(row);
            if (item != null)
                foreach (var element in Utils.FindVisualChildren<GridViewRow>(this))
                    if (element.Item == item)
                        return element;
            return null;
        }

        /// <summary>
        /// Ignores invalid rows and rows already listed, so SelectedRows holds no duplicates.
        /// SelectedItems is updated as well, keeping both selections in step.
        /// </summary>
        public void AddSelectedIndex(int row)
        {
            if (!IsValidRowNumber(row) || SelectedRows.Contains(row)) return;
            SelectedRows.Add(row);
            object item = RowItem(row);
            if (!SelectedItems.Contains(item)) SelectedItems.Add(item);
        }

        public void RemoveSelectedIndex(int row)
        {
            SelectedRows.Remove(row);
            SelectedItems.Remove(RowItem(row));
        }

        /// <summary>True when the row is selected; index is its place among the selected rows.</summary>
        public bool IsRowInCollection(int row, out int index)
        {
            // For example, with SelectedRows [7, 3] row 3 gives true and index 1, and row 5 gives
            // false and index -1.
            index = SelectedRows.IndexOf(row);
            return index >= 0;
        }

        /// <summary>Accepts the changes of the data view: all rows for -1, else the one row.</summary>
        public void AcceptDSChanges(int row)
        {
            // Does nothing without a data view. Any negative row accepts the whole table, and a
            // positive row out of range is ignored.
            if (View == null) return;
            if (row < 0) View.Table.AcceptChanges();
            else if (IsValidRowNumber(row)) View[row].Row.AcceptChanges();
        }

        /// <summary>
        /// Falls back when RowHeight is NaN or not positive: a LinesPerRow of 2 gives 44 units.
        /// </summary>
        private double RowHeightOrDefault { get { return double.IsNaN(RowHeight) || RowHeight <= 0 ? 22 * LinesPerRow : RowHeight; } }

        /// <summary>The number of rows the grid can show at once.</summary>
        public int VisibleRowCount
        {
            // Counts only whole rows and never goes below 1: a height of 230 at 22 units per row
            // gives 10, and a height of 0 gives 1.
            get { return Math.Max(1, (int)(ActualHeight / RowHeightOrDefault)); }
        }

        /// <summary>The row number of the first row shown.</summary>
        public int FirstVisibileRowIdx
        {
            get
            {
                var viewer = Utils.FindVisualChild<ScrollViewer>(this);
                // Assumes every row is RowHeightOrDefault tall: an offset of 110 at 22 units gives
                // row 5. Without a ScrollViewer the result is 0.
                return viewer == null ? 0 : (int)(viewer.VerticalOffset / RowHeightOrDefault);
            }
        }

        #endregion

        #region Cell look

        private Tuple<int, int> KeyOf(GridViewCell cell)
        {
            // Builds the same (row, column index) key the setters use, so a drawn cell finds what
            // was stored for its numbers. A cell with no parent row gets row -1.
            return Tuple.Create(cell.ParentRow == null ? -1 : RowOf(cell.ParentRow.Item), Columns.IndexOf(cell.Column));
        }

        /// <summary>
        /// Creates and stores an empty entry on the first access, so a setter always has an object
        /// to write into.
        /// </summary>
        private CellProperties PropertiesAt(int row, int col)
        {
            CellProperties props;
            var key = Tuple.Create(row, col);
            if (!cellProperties.TryGetValue(key, out props))
                cellProperties[key] = props = new CellProperties();
            return props;
        }

        /// <summary>
        /// The properties the cell is drawn with: its own colours, else its row's, else its
        /// column's, else the alternate row colour; its other properties as they were set.
        /// </summary>
        public CellProperties GetCellProperties(GridViewCell cell)
        {
            // Copies the stored values into a new object, so the caller can change the result
            // without touching the stored properties.
            var key = KeyOf(cell);
            var result = new CellProperties();
            CellProperties own;
            if (cellProperties.TryGetValue(key, out own))
                foreach (CellProperty p in Enum.GetValues(typeof(CellProperty)))
                    result[p] = own[p];
            var fore = (System.Drawing.Color)result[CellProperty.TextColor];
            var back = (System.Drawing.Color)result[CellProperty.BackgroundColor];
            Tuple<System.Drawing.Color, System.Drawing.Color> colors;
            // The row comes first in this array, so row colours win over column colours. Text and
            // background are filled separately: a cell with its own red text and a row with a blue
            // background is drawn red on blue.
            foreach (var source in new[] { rowColors.TryGetValue(key.Item1, out colors) ? colors : null,
                                           columnColors.TryGetValue(key.Item2, out colors) ? colors : null })
            {
                if (source == null) continue;
                if (fore.IsEmpty) fore = source.Item1;
                if (back.IsEmpty) back = source.Item2;
            }
            // Alternating colours apply only to the background and only to real rows. A cell still
            // has an empty background when the alternate colour for its row is empty too.
            if (back.IsEmpty && key.Item1 >= 0)
                back = key.Item1 % 2 == 0 ? AltRowColorEven : AltRowColorOdd;
            result[CellProperty.TextColor] = fore;
            result[CellProperty.BackgroundColor] = back;
            return result;
        }

        /// <summary>Sets a property of one cell.</summary>
        public void SetCellProperty(int row, int col, CellProperty property, object value)
        {
            // Only the named property changes; any other property already set on the cell is kept.
            PropertiesAt(row, col)[property] = value;
        }

        public ImageSource GetCellPicture(GridViewCell cell)
        {
            ImageSource picture;
            // Gives only a picture set for this very cell; there is no row or column fallback.
            return cellPictures.TryGetValue(KeyOf(cell), out picture) ? picture : null;
        }

        public void SetCellPicture(int row, int col, ImageSource picture)
        {
            var key = Tuple.Create(row, col);
            // Null removes the entry instead of storing it, so GetCellPicture finds no key and
            // returns null.
            if (picture == null) cellPictures.Remove(key);
            else cellPictures[key] = picture;
        }

        /// <summary>
        /// When nothing is stored, the ref arguments keep the caller's values and the method
        /// returns false.
        /// </summary>
        private static bool GetColors(Dictionary<int, Tuple<System.Drawing.Color, System.Drawing.Color>> map, int key, ref System.Drawing.Color fore, ref System.Drawing.Color back)
        {
            Tuple<System.Drawing.Color, System.Drawing.Color> colors;
            if (!map.TryGetValue(key, out colors)) return false;
            fore = colors.Item1;
            back = colors.Item2;
            return true;
        }

        /// <summary>
        /// Always returns true and overwrites both colours of the cell. Passing Color.Empty for one
        /// colour lets GetCellProperties take that colour from the row, the column or the alternate
        /// row colours.
        /// </summary>
        public bool SetCellColor(int row, int col, System.Drawing.Color fore, System.Drawing.Color back)
        {
            var props = PropertiesAt(row, col);
            props[CellProperty.TextColor] = fore;
            props[CellProperty.BackgroundColor] = back;
            return true;
        }

        public bool GetCellColor(int row, int col, ref System.Drawing.Color fore, ref System.Drawing.Color back)
        {
            CellProperties props;
            // Reports only the colours set on the cell itself, not the ones it inherits when
            // drawn.
            if (!cellProperties.TryGetValue(Tuple.Create(row, col), out props)) return false;
            fore = (System.Drawing.Color)props[CellProperty.TextColor];
            back = (System.Drawing.Color)props[CellProperty.BackgroundColor];
            return true;
        }

        public bool SetRowColor(int row, System.Drawing.Color fore, System.Drawing.Color back)
        {
            rowColors[row] = Tuple.Create(fore, back);
            return true;
        }

        /// <summary>Sets the text colour of the row.</summary>
        public bool SetRowColor(int row, System.Drawing.Color fore)
        {
            // The empty background lets such cells take their background from the column or the
            // alternate row colours.
            return SetRowColor(row, fore, System.Drawing.Color.Empty);
        }

        public bool GetRowColor(int row, ref System.Drawing.Color fore, ref System.Drawing.Color back)
        {
            return GetColors(rowColors, row, ref fore, ref back);
        }

        public bool SetColumnColor(int col, System.Drawing.Color fore, System.Drawing.Color back)
        {
            columnColors[col] = Tuple.Create(fore, back);
            return true;
        }

        public bool GetColumnColor(int col, ref System.Drawing.Color fore, ref System.Drawing.Color back)
        {
            return GetColors(columnColors, col, ref fore, ref back);
        }

        /// <summary>Sets the colours of a column's header.</summary>
        public bool SetColumnHeaderColor(int col, System.Drawing.Color fore, System.Drawing.Color back)
        {
            // The colours are stored even for a column number out of range. Only the background is
            // applied to a real column; the text colour is only stored.
            headerColors[col] = Tuple.Create(fore, back);
            if (col >= 0 && col < Columns.Count)
                Columns[col].Background = Utils.ToBrush(back);
            return true;
        }

        public bool GetColumnHeaderColor(int col, ref System.Drawing.Color fore, ref System.Drawing.Color back)
        {
            return GetColors(headerColors, col, ref fore, ref back);
        }

        /// <summary>Forgets every cell, row and column colour and picture.</summary>
        public void KillCellStyleArrays()
        {
            // The header colours and the edit flags are kept.
            cellProperties.Clear();
            cellPictures.Clear();
            rowColors.Clear();
            columnColors.Clear();
        }

        /// <summary>Marks a cell of the row as edited by the user.</summary>
        public void AddColumnEditFlag(int row, int col)
        {
            // Creates the row's set on the first flag. Because it is a set, marking a cell twice
            // adds nothing.
            HashSet<int> cols;
            if (!editedColumns.TryGetValue(row, out cols))
                editedColumns[row] = cols = new HashSet<int>();
            cols.Add(col);
        }

        public bool QueryColumnEditFlag(int row, int col)
        {
            HashSet<int> cols;
            return editedColumns.TryGetValue(row, out cols) && cols.Contains(col);
        }

        /// <summary>Clears the edit mark of a cell, or of the whole row for column -1.</summary>
        public void ClearColumnEditFlag(int row, int col)
        {
            HashSet<int> cols;
            if (!editedColumns.TryGetValue(row, out cols)) return;
            // Any negative column removes the row's whole entry; a row that was never flagged is
            // left alone.
            if (col < 0) editedColumns.Remove(row);
            else cols.Remove(col);
        }

        #endregion

        #region Columns

        /// <summary>The position of the column of the id; -1 when there is none.</summary>
        public int GetDisplayIndex(string columnId)
        {
            // Returns the DisplayIndex of the first column with that id, which is its place on
            // screen, not its index in Columns.
            for (int i = 0; i < Columns.Count; i++)
                if ((Columns[i] as IDataGridColumn)?.ColumnId == columnId)
                    return Columns[i].DisplayIndex;
            return -1;
        }

        /// <summary>Hooks the change event of every column so edits mark their cells.</summary>
        public void InitializeColumnHandlers()
        {
            foreach (var column in Columns)
            {
                var dataColumn = column as IDataGridColumn;
                if (dataColumn == null) continue;
                // The removal first makes the call repeatable: running it again after columns
                // change does not subscribe a column twice.
                dataColumn.OnChange -= ColumnChanged;
                dataColumn.OnChange += ColumnChanged;
            }
        }

        private void ColumnChanged(object sender, EventArgs e)
        {
            // Marks the current row and column, not the column that raised the event. A change
            // with no current cell marks nothing.
            if (SelectedIndex >= 0 && SelectedColumnIndex >= 0)
                AddColumnEditFlag(SelectedIndex, SelectedColumnIndex);
        }

        /// <summary>The menu shown on a right click on a column header.</summary>
        public virtual ContextMenu HeaderContextMenu
        {
            // Built from the grid's columns on the first read and cached until UpdateContextMenu
            // clears it.
            get { return headerContextMenu ?? (headerContextMenu = GridHeaderContextMenu.Create(this)); }
        }

        #endregion

        #region Editing and focus

        public bool IsInEditMode
        {
            // False when there is no current cell.
            get { return CurrentCell != null && CurrentCell.IsInEditMode; }
        }

        /// <summary>Starts editing the current cell; the grid is then the one being edited.</summary>
        public override bool BeginEdit()
        {
            // EditGrid is set only when Telerik actually started the edit.
            if (!base.BeginEdit()) return false;
            EditGrid = this;
            return true;
        }

        /// <summary>Ends the edit of the current cell; false when validation keeps it open.</summary>
        public override bool CommitEdit()
        {
            // Clears EditGrid only if it still points at this grid, so committing here never
            // clears another grid's open edit.
            if (!base.CommitEdit()) return false;
            if (EditGrid == this) EditGrid = null;
            return true;
        }

        public bool CommitCellEdit()
        {
            // Another name for CommitEdit, with the same result.
            return CommitEdit();
        }

        /// <summary>Writes the text of the cell being edited into the data view.</summary>
        public void UpdateDataView()
        {
            // Pushes the editor's Text or SelectedValue binding to the data source without ending
            // the edit. An editor bound through any other property is not written.
            var editor = CurrentCell == null ? null : CurrentCell.GetEditingElement();
            if (editor == null) return;
            foreach (var property in new[] { System.Windows.Controls.TextBox.TextProperty, System.Windows.Controls.Primitives.Selector.SelectedValueProperty })
            {
                var binding = System.Windows.Data.BindingOperations.GetBindingExpression(editor, property);
                if (binding != null) binding.UpdateSource();
            }
        }

        /// <summary>Moves to the next cell after Tab: the next editable column, else the first of the next row.</summary>
        public void TabPressed(int row, int col)
        {
            // If the commit fails, the caret stays in the invalid cell. Hidden and read-only
            // columns are skipped. A move to the next row always goes to its column 0, whatever
            // that column's state. Tab in the last editable column of the last row does nothing.
            if (!CommitCellEdit()) return;
            for (int c = col + 1; c < Columns.Count; c++)
            {
                if (Columns[c].IsVisible && !Columns[c].IsReadOnly)
                {
                    FocusOnCell(row, c);
                    return;
                }
            }
            if (row + 1 < RowCount)
                FocusOnCell(row + 1, 0);
        }

        /// <summary>Makes the cell current and gives the grid the focus.</summary>
        public void FocusOnCell(int row, int col)
        {
            // The row is set first, so the column is chosen inside the new current row; focus
            // comes last.
            SelectedIndex = row;
            CurrentColumnIdx = col;
            FocusInternal();
        }

        /// <summary>The cell element of the row number and column number; null when it is not shown.</summary>
        public GridViewCell GetCell(int row, int col)
        {
            // Scans the cell elements in the visual tree; null for an invalid row or column, or
            // when no cell element shows that row and column.
            object item = RowItem(row);
            if (item == null || col < 0 || col >= Columns.Count) return null;
            foreach (var cell in Utils.FindVisualChildren<GridViewCell>(this))
                if (cell.Column == Columns[col] && cell.ParentRow != null && cell.ParentRow.Item == item)
                    return cell;
            return null;
        }

        /// <summary>Scrolls the row number into view, and the column at the display index when it is 0 or more.</summary>
        public void ScrollIntoView(int row, int displayIndex)
        {
            // Works on the fixed row height. A row above the view is scrolled to the top. A row
            // below it is scrolled to the bottom: with 22-unit rows and 10 visible rows, row 15
            // gives offset (15-10+1)*22 = 132, so row 6 is first and row 15 is last.
            var viewer = Utils.FindVisualChild<ScrollViewer>(this);
            if (viewer == null || !IsValidRowNumber(row)) return;
            int first = FirstVisibileRowIdx;
            if (row < first)
                viewer.ScrollToVerticalOffset(row * RowHeightOrDefault);
            else if (row >= first + VisibleRowCount)
                viewer.ScrollToVerticalOffset((row - VisibleRowCount + 1) * RowHeightOrDefault);
            if (displayIndex < 0) return;
            // The left edge is the sum of the widths of the visible columns shown before the
            // target. It scrolls only when that edge lies outside the viewport.
            double left = 0;
            foreach (var column in Columns)
                if (column.IsVisible && column.DisplayIndex < displayIndex)
                    left += column.ActualWidth;
            if (left < viewer.HorizontalOffset || left > viewer.HorizontalOffset + viewer.ViewportWidth)
                viewer.ScrollToHorizontalOffset(left);
        }

        public void ScrollIntoView(int row)
        {
            ScrollIntoView(row, -1);
        }

        public void FocusOnRow(int row)
        {
            SelectedIndex = row;
            FocusInternal();
        }

        public void FocusInternal()
        {
            Focus();
            Keyboard.Focus(this);
        }

        /// <summary>Leaves no cell current.</summary>
        public void ClearSelectedCell()
        {
            CommitCellEdit();
            if (CurrentCell != null) CurrentCell.IsCurrent = false;
            CurrentCell = null;
            CurrentColumn = null;
        }

        private GridViewColumn resizing;
        private double resizeStart;
        private double resizeWidth;

        /// <summary>Starts resizing the cell's column when the press is on its right edge; true then.</summary>
        public bool StartResize(GridViewCell cell)
        {
            // Only a press within 3 units of the cell's right edge starts a resize. Capturing the
            // mouse keeps the moves and the release coming to the grid when the pointer leaves it.
            if (!CanUserResizeColumns || cell.Column == null) return false;
            Point p = Mouse.GetPosition(cell);
            if (p.X < cell.ActualWidth - 3) return false;
            resizing = cell.Column;
            resizeStart = Mouse.GetPosition(this).X;
            resizeWidth = cell.ActualWidth;
            CaptureMouse();
            return true;
        }

        protected override void OnMouseMove(System.Windows.Input.MouseEventArgs e)
        {
            base.OnMouseMove(e);
            // The new width is the start width plus the drag distance, never under 4. A width of
            // 100 started at x 300 and now at x 250 gives 50.
            if (resizing != null)
                resizing.Width = new GridViewLength(Math.Max(4, resizeWidth + e.GetPosition(this).X - resizeStart));
        }

        protected override void OnMouseLeftButtonUp(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonUp(e);
            // A release with no resize in progress changes nothing, and the capture is released
            // only by the resize that took it.
            if (resizing == null) return;
            resizing = null;
            ReleaseMouseCapture();
        }

        /// <summary>Passes the grid's validation of an edit to the handlers of CellValidate.</summary>
        public void ExtendedDataGrid_CellValidating(object sender, GridViewCellValidatingEventArgs e)
        {
            // The CellValidate handlers run first; e.IsValid is read after they have run. A valid
            // edit then flags its cell through the same map that ColumnChanged uses.
            var args = new CellValidatingEventArgs(e);
            if (CellValidate != null) CellValidate(this, args);
            if (e.IsValid && e.Cell != null && e.Cell.ParentRow != null)
                AddColumnEditFlag(RowOf(e.Cell.ParentRow.Item), Columns.IndexOf(e.Cell.Column));
        }

        #endregion

        #region Hit testing

        /// <summary>The row number under the element; -1 when it is in no row.</summary>
        public int RowContaining(object source)
        {
            // Accepts the row element itself or any element inside it. A source that is not a
            // DependencyObject, or lies in no row, gives -1.
            var row = source as GridViewRowItem ?? (source is DependencyObject ? Utils.FindVisualParent<GridViewRowItem>((DependencyObject)source) : null);
            return row == null ? -1 : RowOf(row.Item);
        }

        public int RowContaining(Point location)
        {
            // The point is in the grid's own coordinates, because InputHitTest is called on the
            // grid.
            return RowContaining(InputHitTest(location));
        }

        /// <summary>The column number at the point; -1 when there is none.</summary>
        public int ColContaining(Point location)
        {
            var hit = InputHitTest(location) as DependencyObject;
            // Accepts header and data cells alike, since both derive from GridViewCellBase.
            var cell = hit as GridViewCellBase ?? (hit == null ? null : Utils.FindVisualParent<GridViewCellBase>(hit));
            return cell == null ? -1 : Columns.IndexOf(cell.Column);
        }

        /// <summary>The row number and column at the point.</summary>
        public void GetObjectsFromPoint(double x, double y, ref int row, ref IDataGridColumn column)
        {
            var point = new Point(x, y);
            row = RowContaining(point);
            int col = ColContaining(point);
            // The column is null when the point is over no cell or the column does not implement
            // IDataGridColumn; the row is then whatever RowContaining found, possibly -1.
            column = col >= 0 ? Columns[col] as IDataGridColumn : null;
        }

        #endregion

        #region Events raised to the program

        /// <summary>Called by the form when a data cell was clicked.</summary>
        public virtual void OnCellClick(EventArgs e)
        {
            // Raises the same GridClicked event as OnClick.
            if (GridClicked != null) GridClicked(this, e);
        }

        /// <summary>Called by the form when the mouse moves over the grid.</summary>
        public virtual void OnMouseMove(MouseEventArgs e) { }

        /// <summary>Called when a column header was clicked.</summary>
        public virtual void OnHeadClick(EventArgs e, int colIndex) { }

        /// <summary>
        /// Empty hooks for subclasses; nothing in this class calls them.
        /// </summary>
        protected virtual void HandleClicked(object sender, EventArgs e) { }
        protected virtual void HandleScroll(object sender, ScrollChangedEventArgs e) { }
        protected virtual void HandleKeyboardLostFocus(object sender, KeyboardFocusChangedEventArgs e) { }
        protected virtual void OnCellValidating(object sender, CellValidatingEventArgs e) { }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // The ScrollViewer exists only once the template is applied, which is why GridScroll
            // is wired here and not in the constructor.
            var viewer = Utils.FindVisualChild<ScrollViewer>(this);
            if (viewer != null)
                viewer.ScrollChanged += (s, e) => { if (GridScroll != null) GridScroll(this, e); };
        }

        public void Refresh()
        {
            // Rebinds the grid to its source so it shows the current data.
            Rebind();
        }

        public void Show() { Visibility = Visibility.Visible; }
        /// <summary>
        /// Collapsed, not Hidden, so the hidden grid takes no space in the layout.
        /// </summary>
        public void Hide() { Visibility = Visibility.Collapsed; }

        /// <summary>Shows the visible columns and the rows of the grid as a table in the print preview window.</summary>
        public void Preview()
        {
            // Columns are sorted by DisplayIndex so the preview shows them in screen order. Values
            // come from GetCellValue through Convert.ToString, so null and DBNull print as empty
            // text.
            var table = new System.Windows.Documents.Table { CellSpacing = 0 };
            var group = new System.Windows.Documents.TableRowGroup();
            var columns = new List<GridViewColumn>();
            foreach (var column in Columns)
                if (column.IsVisible)
                    columns.Add(column);
            columns.Sort((a, b) => a.DisplayIndex.CompareTo(b.DisplayIndex));
            var header = new System.Windows.Documents.TableRow { FontWeight = FontWeights.Bold };
            foreach (var column in columns)
            {
                table.Columns.Add(new System.Windows.Documents.TableColumn());
                header.Cells.Add(new System.Windows.Documents.TableCell(new System.Windows.Documents.Paragraph(new System.Windows.Documents.Run(Convert.ToString(column.Header)))));
            }
            group.Rows.Add(header);
            for (int row = 0; row < RowCount; row++)
            {
                var line = new System.Windows.Documents.TableRow();
                foreach (var column in columns)
                    line.Cells.Add(new System.Windows.Documents.TableCell(new System.Windows.Documents.Paragraph(new System.Windows.Documents.Run(Convert.ToString(GetCellValue(column, row))))));
                group.Rows.Add(line);
            }
            table.RowGroups.Add(group);
            // Passes no owner window to the preview.
            PrintPreviewWindow.Show(null, new System.Windows.Documents.FlowDocument(table));
        }

        #endregion

        #region IControl
        private ControlList controls;
        public ControlList Controls { get { return controls ?? (controls = new ControlList(this)); } }
        public double Left { get { return Utils.GetLeft(this); } set { Utils.SetLeft(this, value); } }
        public double Top { get { return Utils.GetTop(this); } set { Utils.SetTop(this, value); } }
        public System.Drawing.Color BackColor { get { return Utils.GetBackColor(this); } set { Utils.SetBackColor(this, value); } }
        public System.Drawing.Color ForeColor { get { return Utils.GetForeColor(this); } set { Utils.SetForeColor(this, value); } }
        public System.Drawing.Font Font { get { return Utils.GetFont(this); } set { Utils.SetFont(this, value); } }
        public bool Enabled { get { return Utils.GetEnabled(this); } set { Utils.SetEnabled(this, value); } }
        public bool Visible { get { return Utils.GetVisible(this); } set { Utils.SetVisible(this, value); } }
        /// <summary>
        /// A stored flag only; it does not follow the grid's real keyboard focus.
        /// </summary>
        public bool Focused { get; set; }
        public bool TabStop { get { return Utils.GetTabStop(this); } set { Utils.SetTabStop(this, value); } }
        public virtual string Text { get { return Utils.GetText(this); } set { Utils.SetText(this, value); } }
        public string StatusText { get; set; }
        public string InternalName { get; set; }
        public bool IsDisposed { get; set; }
        public IControl ParentControl { get { return Utils.GetParentControl(this); } set { Utils.SetParentControl(this, value); } }
        public Form ParentForm { get { return FindForm(); } }
        public Form FindForm() { return Form.FindForm(this); }
        public void DoDragDrop(object value, DragDropEffects effects) { DragDrop.DoDragDrop(this, value, effects); }
        /// <summary>
        /// A header is found only when e is a RoutedEventArgs. GridClicked is raised afterwards in
        /// every case, header clicks included. A header whose column is not in Columns reports -1.
        /// </summary>
        public virtual void OnClick(EventArgs e)
        {
            // A click on a column header (column 0's is the corner) is reported to OnHeadClick first.
            var source = e is RoutedEventArgs ? ((RoutedEventArgs)e).OriginalSource as DependencyObject : null;
            var header = source as GridViewHeaderCell ?? (source == null ? null : Utils.FindVisualParent<GridViewHeaderCell>(source));
            if (header != null) OnHeadClick(e, Columns.IndexOf(header.Column));
            if (GridClicked != null) GridClicked(this, e);
        }
        public virtual void OnDoubleClick(EventArgs e) { }
        public virtual void OnDragDrop(DragEventArgs e) { }
        public virtual void OnDragEnter(DragEventArgs e) { }
        public virtual void OnDragLeave(DragEventArgs e) { }
        public virtual void OnDragStart(DragEventArgs e) { }
        public virtual void OnDragOver(DragEventArgs e) { }
        public virtual void OnGiveFeedback(GiveFeedbackEventArgs e) { }
        public virtual void OnQueryContinueDrag(QueryContinueDragEventArgs e) { }
        public virtual void OnGotFocus(EventArgs e) { }
        public virtual void OnLostFocus(EventArgs e) { }
        public virtual void OnEnter(EventArgs e) { }
        public virtual void OnLeave(EventArgs e) { }
        public virtual void OnKeyDown(KeyEventArgs e) { }
        public virtual void OnKeyPress(KeyEventArgs e) { }
        public virtual void OnKeyUp(KeyEventArgs e) { }
        public virtual void OnMouseDown(MouseEventArgs e) { }
        public virtual void OnMouseEnter(EventArgs e) { }
        public virtual void OnMouseUp(MouseEventArgs e) { }
        public virtual void OnValidating(System.ComponentModel.CancelEventArgs e) { }
        #endregion
    }
}
