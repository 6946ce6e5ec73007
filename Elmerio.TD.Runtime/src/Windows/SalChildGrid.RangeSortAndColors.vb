' Fills, sorts, navigates and colors the rows of a SalChildGrid that is backed by a DataTable.
' SetRange and SetRangeOnExistingData build the row set by sending SAM_FetchRow for each row
' through SalWindows.SendMsg, and the value that comes back decides whether the row is kept or
' dropped. SetRange builds on an empty table, and SetRangeOnExistingData works over rows already
' present. Flags, sorting and searching all act on the same DataTable and its DefaultView. Before
' searching, the find methods drain any pending lazy population through LazyPopulateNext or
' LazySetRangeNext, so rows not yet fetched are searched too. The color methods convert between
' SAL color integers and System.Drawing.Color and hand the work to the base ExtendedDataGrid.
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports Elmerio.TD.Common
Imports Elmerio.TD.Runtime.Database
Imports Elmerio.TD.Runtime.SalSystem

Imports Elmerio.TD.Runtime.Wpf.Emulation.DataGrid

Namespace Windows

    Partial Public Class SalChildGrid
        Inherits ExtendedDataGrid


#Region "Set Range Variables"

#End Region


        ''' <summary>
        ''' Populates the grid from intMinRow up to intMaxRow by asking the application for each
        ''' row, and returns False only when the bounds are rejected. A non-empty table is handed to
        ''' SetRangeOnExistingData. Otherwise rows 0 to intMinRow - 1 are added as placeholders and
        ''' fetching starts at intMinRow. With bFillNormal the loop stops after fillNormalBlockSize
        ''' rows and records m_blnSetRangeNormal and m_SetRangeMaxRow, so the rest of the range can
        ''' be fetched later.
        ''' </summary>
        Public Function SetRange(ByVal intMinRow As Int64, ByVal intMaxRow As Int64, ByVal bFillNormal As Boolean) As Boolean
            Dim dFillDynamic As Boolean
            Dim fillNormalBlockSize As Int32
            ' Rejects an inverted or negative upper bound; for example SetRange(5, 3, False)
            ' returns False without touching the table.
            If intMaxRow < intMinRow OrElse intMaxRow < 0 Then
                Return False
            End If
            ' On a non-empty table intMinRow may equal the row count but not exceed it. On an
            ' empty table any non-negative minimum is accepted, and the gap is filled with
            ' placeholder rows below.
            If (intMinRow < 0) OrElse (Me.DataTable.Rows.Count <> 0 AndAlso intMinRow > Me.DataTable.Rows.Count) Then
                Return False
            End If

            ' These two maximum values switch to dynamic mode. The fetch loop then runs until the
            ' handler returns 0 rather than stopping at a row number, and the block size becomes
            ' the visible row count or 10, whichever is larger.
            If intMaxRow = 2147483632 OrElse intMaxRow = 2147483631 Then
                intMaxRow = intMinRow
                dFillDynamic = True
                fillNormalBlockSize = Math.Max(Me.VisibleRowCount, 10)
            Else
                ' Fixed ranges use the configured block size as the cutoff for filling in blocks.
                fillNormalBlockSize = CType(m_FillNormalBlockSize, Int32)
            End If

            Dim oldselection = ItemsSource
            Dim myTable = Me.DataTable
            Dim NewRow As DataRow
            ' A non-empty table is refreshed in place rather than rebuilt; the early return
            ' happens before BeginLoadData is called.
            If myTable.Rows.Count > 0 Then
                Return Me.SetRangeOnExistingData(intMinRow, intMaxRow, bFillNormal, dFillDynamic)
            End If

            ' BeginLoadData suspends notifications and constraint checks while rows are
            ' bulk-added; EndLoadData after the fetch loop turns them back on.
            myTable.BeginLoadData()

            ' Pads the table with blank rows ahead of the first fetched row, and each gets flag
            ' 32768 through AddRowFlags. For intMinRow = 3 this adds rows 0, 1 and 2, and fetching
            ' begins with row 3.
            For i As Int32 = 0 To intMinRow - 1
                ' The row comes from the first table of the owning DataSet, so it carries that
                ' table's columns.
                NewRow = myTable.DataSet.Tables(0).NewRow
                myTable.Rows.Add(NewRow)
                Me.AddRowFlags(i, 32768)
            Next

            ' m_numRowsPopulated counts the rows in the table so far; it starts at the number of
            ' placeholder rows.
            m_numRowsPopulated = CType(intMinRow, Int32)
            Dim numRowsFetched As Int32
            ' Starts at -1 so the first increment inside the loop sends 0 as the fetch count with
            ' the first SAM_FetchRow.
            m_SetRangeFetchCount = -1

            Dim okToContinue As Boolean = True
            numRowsFetched = 1
            While okToContinue

                ' CurrentRowNum points at the row being fetched so the message handler can address
                ' it. A new row is appended only once the counter passes the table length.
                CurrentRowNum = m_numRowsPopulated
                m_numRowsPopulated += 1
                m_SetRangeFetchCount += 1
                If m_numRowsPopulated > myTable.Rows.Count Then
                    NewRow = myTable.DataSet.Tables(0).NewRow
                    myTable.Rows.Add(NewRow)
                End If

                ' The message result decides the row's fate. Nothing counts as 1, 1 sends message
                ' 8237 for the row, and 0 or 2 discard it. A result of 0 also ends the loop.
                Dim vSuccess = SalWindows.SendMsg(Me, SalWindows.SAM_FetchRow, 0, Me.m_SetRangeFetchCount)

                If vSuccess IsNot Nothing Then
                    numRowsFetched = Convert.ToInt32(vSuccess)
                Else
                    numRowsFetched = 1
                End If

                ' In fixed mode the loop ends once the counter passes intMaxRow or a fetch returns
                ' 0; in dynamic mode only a 0 result ends it. For SetRange(0, 4, False) with every
                ' fetch returning 1, rows 0 to 4 are fetched, and the loop ends after the fifth
                ' fetch because m_numRowsPopulated is then 5.
                If dFillDynamic = False Then
                    If m_numRowsPopulated > intMaxRow OrElse numRowsFetched = 0 Then
                        okToContinue = False
                    End If
                Else
                    If numRowsFetched = 0 Then
                        okToContinue = False
                    End If
                End If

                'special check for lazy populate - if the user has been selecting text, goto lazy populate now
                If okToContinue Then
                    ' Once fillNormalBlockSize rows are in the table the loop stops early.
                    ' m_SetRangeMaxRow remembers where a later fill must stop, storing the dynamic
                    ' value again in dynamic mode, and the first row is selected.
                    If bFillNormal Then
                        ' Example: with block size 10 and range 0 to 99, the loop stops after row
                        ' 9 is fetched, since m_numRowsPopulated is then 10. Row 9 still goes
                        ' through the keep-or-discard step below.
                        If m_numRowsPopulated >= fillNormalBlockSize Then
                            okToContinue = False
                            Me.m_blnSetRangeNormal = True
                            If dFillDynamic Then
                                Me.m_SetRangeMaxRow = 2147483632
                            Else
                                Me.m_SetRangeMaxRow = CType(intMaxRow, Int32)
                            End If
                            Me.SelectedIndex = 0
                        End If
                    End If
                End If

                ' Removes the row just appended at index m_numRowsPopulated - 1 and steps the
                ' counter back, so the next fetch reuses that index. m_blnRowSetContextNoMsg is
                ' True only while the removal runs.
                If numRowsFetched = 0 OrElse numRowsFetched = 2 Then
                    'this is an empty row, definately discard it
                    m_blnRowSetContextNoMsg = True
                    myTable.Rows.RemoveAt(m_numRowsPopulated - 1)
                    m_numRowsPopulated -= 1
                    m_blnRowSetContextNoMsg = False
                ElseIf numRowsFetched = 1 Then
                    ' CurrentRowNum still holds the index the row was fetched into, so the
                    ' follow-up message names the row that was kept.
                    SalWindows.SendMsg(Me, SalWindows.SAM_FetchRowDone, 0, CurrentRowNum)
                End If
            End While

            ' EndLoadData turns notifications back on, and AcceptChanges marks every loaded row
            ' Unchanged so the fetched data does not count as pending edits.
            myTable.EndLoadData()
            myTable.AcceptChanges()

            ' Setting ItemsSource to Nothing and then back to the saved source makes the grid
            ' rebuild its rows from the reloaded table.
            ItemsSource = Nothing
            ItemsSource = oldselection

            ' Clearing CurrentItem leaves no row current after the reload.
            CurrentItem = Nothing

            Return True

        End Function

        ''' <summary>
        ''' Reconciles a table that already has rows with a new range. Rows below intMinRow are
        ''' blanked and flagged, existing rows up to intMaxRow are left as they are, new rows are
        ''' fetched and appended only past the current end, and rows beyond intMaxRow are trimmed.
        ''' Dynamic mode replaces intMaxRow with 1000000 and stops appending at the first 0 fetch
        ''' result. The method always returns True.
        ''' </summary>
        Private Function SetRangeOnExistingData(ByVal intMinRow As Int64, ByVal intMaxRow As Int64, ByVal bFillNormal As Boolean, ByVal bDynamic As Boolean) As Boolean
            Dim FetchCount As Int32 = 0
            Dim returnValue As Boolean
            Dim myTable = Me.DataTable
            returnValue = False
            If bDynamic Then
                intMaxRow = 1000000
            End If
            myTable.BeginLoadData()
            Dim existingRow As DataRow
            ' Every column except column 0 in each row below intMinRow is set to DBNull, and the
            ' row gets flag 32768. AcceptChanges on each row keeps the blanking from counting as
            ' an edit.
            While FetchCount < intMinRow AndAlso FetchCount < Me.DataTable.Rows.Count AndAlso FetchCount <= intMaxRow
                Me.AddRowFlags(FetchCount, 32768)
                existingRow = myTable.Rows(FetchCount)
                existingRow.BeginEdit()
                For column As Int32 = 1 To myTable.Columns.Count - 1
                    existingRow.Item(column) = DBNull.Value
                Next
                existingRow.EndEdit()
                existingRow.AcceptChanges()
                FetchCount += 1
            End While
            ' Steps past existing rows inside the range without fetching them again. With 8 rows,
            ' intMinRow 2 and intMaxRow 20, FetchCount leaves the first loop at 2 and this loop at
            ' 8.
            While FetchCount < Me.DataTable.Rows.Count AndAlso FetchCount <= intMaxRow
                FetchCount += 1
            End While
            Dim NewRow As DataRow
            ' Appends a row and sends SAM_FetchRow with its index until FetchCount passes
            ' intMaxRow; in the example above, rows 8 through 20 are added. Here returnValue only
            ' serves as the stop signal set by a dynamic 0 result.
            While FetchCount <= intMaxRow AndAlso Not returnValue
                NewRow = myTable.DataSet.Tables(0).NewRow
                myTable.Rows.Add(NewRow)
                Me.CurrentRowNum = FetchCount
                Dim blnEmpty As Object = SalWindows.SendMsg(Me, SalWindows.SAM_FetchRow, 0, FetchCount)
                Dim blnEmpty1 As Int32
                If blnEmpty IsNot Nothing Then
                    ' The handler's result may come back as a SalDecimal, which is converted
                    ' through its own cast before the Int32 test; Nothing counts as 1.
                    If TypeOf blnEmpty Is SalDecimal Then
                        blnEmpty1 = CType(CType(blnEmpty, SalDecimal), Int32)
                    Else
                        blnEmpty1 = CType(blnEmpty, Int32)
                    End If
                Else
                    blnEmpty1 = 1
                End If

                ' Only dynamic mode acts on the result: the empty last row is removed and the loop
                ' ends. In fixed mode every appended row stays, whatever the handler returns.
                If bDynamic And (blnEmpty1 = 0) Then
                    returnValue = True
                    m_blnRowSetContextNoMsg = True
                    myTable.Rows.RemoveAt(myTable.Rows.Count - 1)
                    m_blnRowSetContextNoMsg = False
                End If
                FetchCount += 1
            End While

            ' A table longer than the range is trimmed from the end. With 30 rows and intMaxRow
            ' 20, FetchCount ends at 21 and rows 21 to 29 are removed, leaving 21 rows.
            If FetchCount < Me.DataTable.Rows.Count Then
                While (Me.DataTable.Rows.Count > intMaxRow + 1)
                    Me.DataTable.Rows.RemoveAt(Me.DataTable.Rows.Count - 1)
                End While
            End If
            myTable.EndLoadData()
            myTable.AcceptChanges()
            Return True
        End Function

        ''' <summary>
        ''' Moves the selection by a position code and returns the resulting index. Code 3 selects
        ''' the first row and returns 0, code 2 selects the last row, code 0 steps forward one row
        ''' and code 1 steps back one row. Any other code returns -1 without moving.
        ''' </summary>
        Public Function SetRow(ByVal intRowPos As Int64) As Int64 Implements ISalGrid.SetRow
            Select Case intRowPos
                Case 3
                    Me.SelectedIndex = 0
                    Return 0
                Case 2
                    ' On an empty grid the selection is left alone, but RowCount - 1, which is -1,
                    ' is still returned.
                    If Me.RowCount > 0 Then
                        Me.SelectedIndex = Me.RowCount - 1
                    End If
                    Return Me.RowCount - 1
                Case 0
                    ' The result is read back from SelectedIndex after the assignment rather than
                    ' computed from the old value.
                    Me.SelectedIndex += 1
                    Return Me.SelectedIndex
                Case 1
                    Me.SelectedIndex -= 1
                    Return Me.SelectedIndex
                Case Else
                    Return -1

            End Select
        End Function

        ''' <summary>
        ''' Sets or clears intFlags on a row through AddRowFlags or ClearRowFlags, and keeps the
        ''' grid's selected indexes in step with bit 2. When setting, it returns True only if
        ''' intFlags includes at least one of bits 2, 4, 8, 32, 64, 128 or 256; setting 32768 alone
        ''' stores the flag but returns False. Clearing always returns True, and an invalid row
        ''' returns False before any change.
        ''' </summary>
        Public Function SetRowFlags(ByVal intRow As Int64, ByVal intFlags As Int64, ByVal bSet As Boolean) As Boolean Implements ISalGrid.SetRowFlags
            Dim returnValue As Boolean
            Dim rowIndex As Int32
            If Not IsValidRowNumber(intRow) Then Return False
            If bSet Then
                Me.AddRowFlags(intRow, intFlags)
                ' Bit 2 also adds the row to the grid's selected indexes, and clearing bit 2 below
                ' removes it again.
                If (intFlags And 2) <> 0 Then
                    If (rowIndex > -1 And (intRow >= 0)) Then
                        AddSelectedIndex(intRow)
                    End If
                    returnValue = True
                End If
                If (intFlags And 64) <> 0 Then
                    returnValue = True
                End If
                If (intFlags And 32) <> 0 Then
                    returnValue = True
                End If
                If (intFlags And 8) <> 0 Then
                    returnValue = True
                End If
                If (intFlags And 4) <> 0 Then
                    returnValue = True
                End If
                If (intFlags And 128) <> 0 Then
                    returnValue = True
                End If
                If (intFlags And 256) <> 0 Then
                    returnValue = True
                End If

            Else
                Me.ClearRowFlags(intRow, intFlags)
                If (intFlags And 2) <> 0 Then
                    Me.RemoveSelectedIndex(intRow)
                End If
                returnValue = True
            End If

            ' When intFlags includes bit 8192 the grid is rebound, whether flags were set or
            ' cleared; otherwise Refresh is called.
            If (intFlags And 8192) = 8192 Then
                Me.Rebind()
            Else
                Refresh()
            End If
            Return returnValue

        End Function

#Region "Geometry and Attributes"

        ''' <summary>
        ''' Scales the row height as a percentage of the height seen on the first call, so repeated
        ''' calls do not compound. With a base of 20, SetRowHeight(150) gives 30, and a later
        ''' SetRowHeight(100) returns to 20.
        ''' </summary>
        Public Function SetRowHeight(ByVal newPercent As Int64) As Boolean Implements ISalGrid.SetRowHeight
            If m_BaseRowHeight = 0 Then
                m_BaseRowHeight = RowHeight
            End If
            RowHeight = m_BaseRowHeight * (newPercent / 100)
            Return True
        End Function

        ''' <summary>
        ''' Updates TableFlags by OR-ing in or masking out intFlags, then applies the visible effect
        ''' of each recognised bit. Bit 4096 switches between single and extended selection, bit 2
        ''' controls column reordering, bit 1 controls column resizing and bit 2048 controls grid
        ''' lines. The method always returns True.
        ''' </summary>
        Public Function SetTableFlags(ByVal intFlags As Int64, ByVal bSet As Boolean) As Boolean Implements ISalGrid.SetTableFlags
            Dim tmpFlags As Int32
            If bSet Then
                TableFlags = TableFlags Or CType(intFlags, Int32)
            Else
                ' The hex literal is all ones as a 64-bit value, so subtracting intFlags gives its
                ' bitwise complement before the And. Clearing 2 from TableFlags 7 therefore yields
                ' 5.
                tmpFlags = CType((TableFlags And &HFFFFFFFFFFFFFFFF - intFlags), Int32)
                TableFlags = tmpFlags
            End If
            If (intFlags And 4096) <> 0 Then
                If bSet Then
                    'For browse selection, turn off Extension, set Single.
                    SelectionMode = SelectionMode.Single
                Else
                    'For single selection, just turn off Browse
                    SelectionMode = SelectionMode.Extended
                End If
            End If
            If (intFlags And 2) <> 0 Then
                If bSet Then
                    CanUserReorderColumns = True
                Else
                    CanUserReorderColumns = False
                End If
            End If
            If (intFlags And 1) <> 0 Then
                If bSet Then
                    CanUserResizeColumns = True
                Else
                    CanUserResizeColumns = False
                End If
            End If

            If (intFlags And 2048) <> 0 Then
                If bSet Then
                    Me.GridLinesVisibility = Telerik.Windows.Controls.GridView.GridLinesVisibility.Both
                Else
                    Me.GridLinesVisibility = Telerik.Windows.Controls.GridView.GridLinesVisibility.None
                End If
            End If

            ' Header visibility is the inverse of bSet: setting bit 65536 hides the column headers
            ' and clearing it shows them.
            If (intFlags And 65536) <> 0 Then
                ShowColumnHeaders = Not bSet
            End If

            Return True
        End Function
#End Region

        ''' <summary>
        ''' Sorts by one column by setting DataTable.DefaultView.Sort to that column's BindingPath,
        ''' and marks the Telerik column's SortingState to match. Column 0, indexes past the table's
        ''' columns and a Discardable grid all return False. An nOrder other than 1 or 0 leaves the
        ''' sort as it was and still returns True.
        ''' </summary>
        Public Function SortRows(ByVal nColumnID As Int64, ByVal nOrder As Int64) As Boolean Implements ISalGrid.SortRows
            Dim bFound As Boolean = False
            Dim intRow As Int32
            If Me.Discardable = True Then
                Return False
            End If
            If (nColumnID <= 0) OrElse (nColumnID >= Me.DataTable.Columns.Count) Then
                Return False
            End If

            AcceptDSChanges(-1)
            Dim szFieldName As String = CType(Me.Columns(CType(nColumnID, Int32)), Elmerio.TD.Common.IDataGridColumn).BindingPath

            If nOrder = 1 Then
                'Ascending
                Me.DataTable.DefaultView.Sort = szFieldName
                Me.Columns(CType(nColumnID, Int32)).SortingState = Telerik.Windows.Controls.SortingState.Ascending
            ElseIf nOrder = 0 Then
                'Descending
                Me.DataTable.DefaultView.Sort = szFieldName + " DESC"
                Me.Columns(CType(nColumnID, Int32)).SortingState = Telerik.Windows.Controls.SortingState.Descending
            End If

            ' After the sort expression changes, every row index that has flag bit 2 is added to
            ' the grid's selected indexes.
            For intRow = 0 To Me.RowCount - 1
                If Me.RowHasFlags(intRow, 2) Then
                    Me.AddSelectedIndex(intRow)
                    bFound = True
                End If
            Next intRow

            Return True
        End Function

        ''' <summary>
        ''' Sorts by a primary and a secondary column in one direction, building a comma-separated
        ''' DefaultView.Sort string from the SalColumn BindingPaths reached through ColumnHandler.
        ''' Both IDs must lie between 1 and the column count minus 1. For fields A and B, nOrder 0
        ''' gives "A DESC, B DESC".
        ''' </summary>
        Public Function SortByTwoColumns(ByVal nColumnID1 As Int64, ByVal nColumnID2 As Int64, ByVal nOrder As Int64) As Boolean
            If (nColumnID1 <= 0) OrElse (nColumnID1 >= Me.DataTable.Columns.Count) OrElse (nColumnID2 <= 0) OrElse (nColumnID2 >= Me.DataTable.Columns.Count) Then
                Return False
            End If

            AcceptDSChanges(-1)

            Dim szFieldName1 As String = CType(ColumnHandler(CType(nColumnID1, Int32)), SalColumn).m_MySalColumn.BindingPath
            Dim szFieldName2 As String = CType(ColumnHandler(CType(nColumnID2, Int32)), SalColumn).m_MySalColumn.BindingPath

            Select Case nOrder
                Case 1 'SAL_SORT_ASCEND
                    Me.DataTable.DefaultView.Sort = szFieldName1 + ", " + szFieldName2
                    Me.Columns(CType(nColumnID1, Int32)).SortingState = Telerik.Windows.Controls.SortingState.Ascending
                    Me.Columns(CType(nColumnID2, Int32)).SortingState = Telerik.Windows.Controls.SortingState.Ascending

                Case 0 'SAL_SORT_DESCEND
                    Me.DataTable.DefaultView.Sort = szFieldName1 + " DESC, " + szFieldName2 + " DESC"
                    Me.Columns(CType(nColumnID1, Int32)).SortingState = Telerik.Windows.Controls.SortingState.Descending
                    Me.Columns(CType(nColumnID2, Int32)).SortingState = Telerik.Windows.Controls.SortingState.Descending
            End Select

            Return True

        End Function

        ''' <summary>
        ''' Sorts by any list of columns. Every ID is range-checked before anything changes, then
        ''' one sort expression is built in array order, and every listed column gets the same
        ''' SortingState. IDs for fields A, B and C with nOrder 0 give "A DESC,B DESC,C DESC". An
        ''' empty array passes the checks and sets an empty expression, which removes the view's
        ''' sort.
        ''' </summary>
        Public Function SortRowsMultiColumn(ByVal columnIDs() As Int64, ByVal nOrder As Int64) As Boolean Implements ISalGrid.SortRowsMultiColumn
            If Me.Discardable = True Then
                Return False
            End If

            Dim ID As Int64
            For Each ID In columnIDs
                If (ID <= 0) OrElse (ID >= Me.DataTable.Columns.Count) Then
                    Return False
                End If
            Next

            AcceptDSChanges(-1)

            Dim sortStr As New StringBuilder
            Dim gridSortState As Telerik.Windows.Controls.SortingState
            ' With an nOrder other than 1 or 0, gridSortState keeps its default value and no DESC
            ' suffix is appended.
            If nOrder = 1 Then
                gridSortState = Telerik.Windows.Controls.SortingState.Ascending
            ElseIf nOrder = 0 Then
                gridSortState = Telerik.Windows.Controls.SortingState.Descending
            End If
            Dim i As Integer
            For i = 0 To columnIDs.Length - 1
                Dim colIdx As Integer = CType(columnIDs(i), Int32)
                Dim szFieldName As String = CType(Me.Columns(colIdx), Elmerio.TD.Common.IDataGridColumn).BindingPath
                If i > 0 Then
                    sortStr.Append(",")
                End If
                sortStr.Append(szFieldName)
                If nOrder = 0 Then
                    'Descending
                    sortStr.Append(" DESC")
                End If
                Me.Columns(colIdx).SortingState = gridSortState
            Next i

            Me.DataTable.DefaultView.Sort = sortStr.ToString()
            Return True

        End Function
#Region "Table Data"
        Public Function TableDataSource() As DataTable Implements ISalGrid.TableDataSource
            If Me.DataTable IsNot Nothing Then
                Return Me.DataTable
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Scrolls a row into view. When hCol is given, the column is also brought into view by
        ''' turning its ColumnId into a display index. Rows outside 0 to RowCount - 1 return False.
        ''' </summary>
        Public Function TblScroll(ByVal intRow As Int64, ByVal hCol As SalColumn, ByVal intTBLScroll As Int64) As Boolean Implements ISalGrid.TblScroll
            If intRow < 0 OrElse intRow >= Me.RowCount Then
                Return False
            End If
            If hCol IsNot Nothing Then
                Me.ScrollIntoView(CType(intRow, Int32), GetDisplayIndex(hCol.ColumnId))
            Else
                Me.ScrollIntoView(CType(intRow, Int32))
            End If
            Return True
        End Function

        ''' <summary>
        ''' Sets Auto width on one column, or on every column in MyColumns when hCol is Nothing, by
        ''' casting the wrapped m_MySalColumn to a Telerik GridViewColumn.
        ''' </summary>
        Public Function VisTblAutoSizeColumn(ByVal hCol As SalColumn) As Boolean Implements ISalGrid.VisTblAutoSizeColumn
            Dim col As SalColumn
            If hCol Is Nothing Then
                For Each col In Me.MyColumns
                    CType(col.m_MySalColumn, Telerik.Windows.Controls.GridViewColumn).Width = Telerik.Windows.Controls.GridViewLength.Auto
                Next
            Else
                CType(hCol.m_MySalColumn, Telerik.Windows.Controls.GridViewColumn).Width = Telerik.Windows.Controls.GridViewLength.Auto
            End If
            Return True
        End Function


#Region "Table Data colors"

#Region "Column Data Colors and fonts"
        ''' <summary>
        ''' Color setters convert each SAL color integer with SalColorToDotNetColor and pass the
        ''' System.Drawing colors to the base grid; the getters convert back with
        ''' DotNetColorToSalColor.
        ''' </summary>
        Public Function VisTblSetColColor(ByVal intCol As Int64, ByVal foreColor As Int64, ByVal backColor As Int64) As Boolean Implements ISalGrid.VisTblSetColColor
            Dim fcolor As System.Drawing.Color = SalWindows.SalColorToDotNetColor(foreColor, 0)
            Dim bcolor As System.Drawing.Color = SalWindows.SalColorToDotNetColor(backColor, 0)
            Return MyBase.SetColumnColor(CType(intCol, Int32), fcolor, bcolor)
        End Function

        ''' <summary>
        ''' The ByRef outputs are written whatever the base lookup returns, and the base method's
        ''' result is passed back unchanged.
        ''' </summary>
        Public Function VisTblGetColColor(ByVal intCol As Int64, ByRef foreColor As Int64, ByRef backColor As Int64) As Boolean Implements ISalGrid.VisTblGetColColor
            Dim dotForeColor As System.Drawing.Color
            Dim dotBackColor As System.Drawing.Color
            Dim returnValue As Boolean = MyBase.GetColumnColor(CType(intCol, Int32), dotForeColor, dotBackColor)
            foreColor = Elmerio.TD.Runtime.Windows.SalWindows.DotNetColorToSalColor(dotForeColor, 0)
            backColor = Elmerio.TD.Runtime.Windows.SalWindows.DotNetColorToSalColor(dotBackColor, 0)
            Return returnValue
        End Function
        Public Function VisTblSetColHdrColor(ByVal intCol As Int64, ByVal foreColor As Int64, ByVal backColor As Int64) As Boolean Implements ISalGrid.VisTblSetColHdrColor
            Dim fcolor As System.Drawing.Color = SalWindows.SalColorToDotNetColor(foreColor, 0)
            Dim bcolor As System.Drawing.Color = SalWindows.SalColorToDotNetColor(backColor, 0)
            Return MyBase.SetColumnHeaderColor(CType(intCol, Int32), fcolor, bcolor)
        End Function

        Public Function VisTblGetColHdrColor(ByVal intCol As Int64, ByRef foreColor As Int64, ByRef backColor As Int64) As Boolean Implements ISalGrid.VisTblGetColHdrColor
            Dim dotForeColor As System.Drawing.Color
            Dim dotBackColor As System.Drawing.Color
            Dim returnValue As Boolean = MyBase.GetColumnHeaderColor(CType(intCol, Int32), dotForeColor, dotBackColor)
            foreColor = Elmerio.TD.Runtime.Windows.SalWindows.DotNetColorToSalColor(dotForeColor, 0)
            backColor = Elmerio.TD.Runtime.Windows.SalWindows.DotNetColorToSalColor(dotBackColor, 0)
            Return returnValue
        End Function

#End Region
        ''' <summary>
        ''' Sets one color for the whole row through the single-color SetRowColor overload; invalid
        ''' rows return False.
        ''' </summary>
        Public Function VisTblSetRowColor(ByVal intRow As Int64, ByVal intColor As Int64) As Boolean Implements ISalGrid.VisTblSetRowColor
            If Not IsValidRowNumber(intRow) Then Return False
            Dim rowColor As System.Drawing.Color = SalWindows.SalColorToDotNetColor(intColor, 0)
            MyBase.SetRowColor(CType(intRow, Int32), rowColor)
            Return True
        End Function

        Public Function VisTblSetRowColorEx(ByVal intRow As Int64, ByVal foreColor As Int64, ByVal backColor As Int64) As Boolean Implements ISalGrid.VisTblSetRowColorEx
            If Not IsValidRowNumber(intRow) Then Return False
            Dim dotForeColor As System.Drawing.Color = SalWindows.SalColorToDotNetColor(foreColor, 0)
            Dim dotBackColor As System.Drawing.Color = SalWindows.SalColorToDotNetColor(backColor, 0)
            MyBase.SetRowColor(CType(intRow, Int32), dotForeColor, dotBackColor)
            Return True
        End Function

        ''' <summary>
        ''' Returns True for any valid row without checking the base lookup, unlike the column
        ''' getters, which pass the base result through.
        ''' </summary>
        Public Function VisTblGetRowColor(ByVal intRow As Int64, ByRef foreColor As Int64, ByRef backColor As Int64) As Boolean Implements ISalGrid.VisTblGetRowColor
            If Not IsValidRowNumber(intRow) Then Return False
            Dim dotForeColor As System.Drawing.Color
            Dim dotBackColor As System.Drawing.Color
            MyBase.GetRowColor(CType(intRow, Int32), dotForeColor, dotBackColor)
            foreColor = Elmerio.TD.Runtime.Windows.SalWindows.DotNetColorToSalColor(dotForeColor, 0)
            backColor = Elmerio.TD.Runtime.Windows.SalWindows.DotNetColorToSalColor(dotBackColor, 0)
            Return True
        End Function

        ''' <summary>
        ''' Row header colors are stored and read as the cell colors of column 0.
        ''' </summary>
        Public Function VisTblSetRowHdrColor(ByVal intRow As Int64, ByVal foreColor As Int64, ByVal backColor As Int64) As Boolean Implements ISalGrid.VisTblSetRowHdrColor
            Return VisTblSetCellColor(intRow, 0, foreColor, backColor)
        End Function

        Public Function VisTblGetRowHdrColor(ByVal intRow As Int64, ByRef foreColor As Int64, ByRef backColor As Int64) As Boolean Implements ISalGrid.VisTblGetRowHdrColor
            Return VisTblGetCellColor(intRow, 0, foreColor, backColor)
        End Function

        ''' <summary>
        ''' Row fonts have no effect here: the setter always returns False and the getter always
        ''' returns 0.
        ''' </summary>
        Public Function VisTblSetRowFont(ByVal intRow As Int64, ByVal fontFlag As Int64) As Boolean Implements ISalGrid.VisTblSetRowFont
            Return False
        End Function

        Public Function VisTblGetRowFont(ByVal intRow As Int64) As Int64 Implements ISalGrid.VisTblGetRowFont
            Return 0
        End Function

        ''' <summary>
        ''' Only the row is validated; intCol is passed to the base grid as given.
        ''' </summary>
        Public Function VisTblSetCellColor(ByVal intRow As Int64, ByVal intCol As Int64, ByVal foreColor As Int64, ByVal backColor As Int64) As Boolean Implements ISalGrid.VisTblSetCellColor
            If Not IsValidRowNumber(intRow) Then Return False
            Dim dotForeColor As System.Drawing.Color = SalWindows.SalColorToDotNetColor(foreColor, 0)
            Dim dotBackColor As System.Drawing.Color = SalWindows.SalColorToDotNetColor(backColor, 0)
            MyBase.SetCellColor(CType(intRow, Int32), CType(intCol, Int32), dotForeColor, dotBackColor)
            Return True
        End Function

        Public Function VisTblGetCellColor(ByVal intRow As Int64, ByVal intCol As Int64, ByRef foreColor As Int64, ByRef backColor As Int64) As Boolean Implements ISalGrid.VisTblGetCellColor
            If Not IsValidRowNumber(intRow) Then Return False
            Dim dotForeColor As System.Drawing.Color
            Dim dotBackColor As System.Drawing.Color
            MyBase.GetCellColor(CType(intRow, Int32), CType(intCol, Int32), dotForeColor, dotBackColor)
            foreColor = Elmerio.TD.Runtime.Windows.SalWindows.DotNetColorToSalColor(dotForeColor, 0)
            backColor = Elmerio.TD.Runtime.Windows.SalWindows.DotNetColorToSalColor(dotBackColor, 0)
            Return True
        End Function

        ''' <summary>
        ''' Cell fonts behave like row fonts: the setter always returns False and the getter always
        ''' returns 0.
        ''' </summary>
        Public Function VisTblSetCellFont(ByVal intRow As Int64, ByVal intCol As Int64, ByVal fontFlag As Int64) As Boolean Implements ISalGrid.VisTblSetCellFont
            Return False
        End Function

        Public Function VisTblGetCellFont(ByVal intRow As Int64, ByVal intCol As Int64) As Int64 Implements ISalGrid.VisTblGetCellFont
            Return 0
        End Function

#End Region


#Region "Find Number"
        ''' <summary>
        ''' Searches one column from intStartRow to the last row for a value equal to intNumber, and
        ''' selects and returns the first match. Before the search it fetches outstanding rows,
        ''' either by calling LazyPopulateNext until it returns False or by calling LazySetRangeNext
        ''' while a SetRange fill is pending. With no match the last row is selected when its index
        ''' is above 0, and -1 is returned.
        ''' </summary>
        Public Function VisTblFindNumber(ByVal intStartRow As Int64, ByVal hWndColumn As SalColumn, ByVal intNumber As Decimal) As Int64 Implements ISalGrid.VisTblFindNumber
            If hWndColumn Is Nothing Then
                Return -1
            End If
            Dim LazyPopulateDone As Boolean
            ' After the drain the populate flags are cleared so later searches skip this step. If
            ' m_PopulateHandle is Nothing, nothing is fetched and the flags stay as they are.
            If m_blnFillNormal AndAlso Not m_blnLazyPopulateDone Then
                If m_PopulateHandle IsNot Nothing Then
                    LazyPopulateDone = False
                    While Not LazyPopulateDone
                        LazyPopulateDone = Not LazyPopulateNext(False)
                    End While
                    m_blnLazyPopulateDone = True
                    m_blnFillNormal = False
                End If
            Else
                If m_blnSetRangeNormal Then
                    While m_blnSetRangeNormal
                        m_blnSetRangeNormal = LazySetRangeNext(True, True)
                    End While
                End If
            End If

            Dim col As Int32 = hWndColumn.ColumnIndex
            Dim blnFound As Boolean
            Dim i As Int32
            ' This check comes after the fill, so a negative start still fetches all rows before
            ' returning -1.
            If intStartRow < 0 Then
                Return -1
            End If
            For i = CType(intStartRow, Int32) To Me.RowCount - 1
                ' DBNull cells are skipped before Equals is called on the cell value.
                If ColumnHandler(col)(i) IsNot DBNull.Value Then
                    If ColumnHandler(col)(i).Equals(intNumber) Then
                        blnFound = True
                        Exit For
                    End If
                End If
            Next
            If blnFound Then
                Me.SelectedIndex = i
                Return i
            Else
                i = Me.RowCount - 1
                If i > 0 Then
                    Me.SelectedIndex = i
                End If
                Return -1
            End If

        End Function

#End Region

#Region "Find String"

        ''' <summary>
        ''' Scans columns startCol to endCol, and within each column rows startRow to endRow,
        ''' returning the first row whose lower-cased text matches the Like pattern. The scan is
        ''' column by column, so a match in an earlier column wins over an earlier row in a later
        ''' column.
        ''' </summary>
        Private Function FindRow(ByVal startRow As Integer, ByVal endRow As Integer, ByVal startCol As Integer, ByVal endCol As Integer, ByVal strString As String) As Integer
            If Me.DataTable Is Nothing Then
                Return -1
            End If

            Dim rows As DataRowCollection = Me.DataTable.Rows

            For col As Integer = startCol To endCol
                Dim gridColumn As Object = Me.Columns(col)
                ' Checkbox and radio columns are compared through the column's lower-cased checked
                ' and unchecked strings, and a DBNull cell counts as unchecked.
                If TypeOf gridColumn Is CheckBoxColumn OrElse TypeOf gridColumn Is RadioButtonColumn Then

                    'checkbox columns need special handling, cannot use like on a bool
                    Dim checkedVal As String = ColumnHandler(col).CheckBoxValue.ToLower()
                    Dim uncheckedVal As String = ColumnHandler(col).UnCheckBoxValue.ToLower()
                    Dim stringCompare As String


                    ' If startRow is past endRow the loop body does not run, and this column
                    ' yields no match.
                    For row = startRow To endRow

                        Dim theData As Object = rows(row)(col)

                        If TypeOf theData Is DBNull Then
                            stringCompare = uncheckedVal
                        Else
                            If Convert.ToBoolean(theData) Then
                                stringCompare = checkedVal
                            Else
                                stringCompare = uncheckedVal
                            End If
                        End If

                        If stringCompare Like strString Then
                            Return row
                        End If

                    Next

                Else
                    For row = startRow To endRow
                        Dim theData As Object = rows(row)(col)
                        If Not TypeOf theData Is DBNull Then
                            ' Other cells are compared through their ToString text; DBNull cells
                            ' are skipped rather than treated as empty text.
                            Dim dataAsString As String = theData.ToString().ToLower()
                            If dataAsString Like strString Then Return row
                        End If
                    Next
                End If
            Next

            Return -1

        End Function

        ''' <summary>
        ''' Finds the first row at or after startRow whose value matches a SAL-style pattern. It
        ''' looks in hWndColumn, or in every column from 1 on when hWndColumn is Nothing. Loaded
        ''' rows are searched first, then more rows are fetched in batches and only the new rows are
        ''' searched each time. A match is selected and returned; otherwise the last row is selected
        ''' when its index is above 0, and -1 is returned.
        ''' </summary>
        Public Function VisTblFindString(ByVal startRow As Int64, ByVal hWndColumn As SalColumn, ByVal strString As String) As Int64 Implements ISalGrid.VisTblFindString
            Dim rowNum As Integer = CType(startRow, Int32)
            Dim startCol As Integer
            Dim endCol As Integer

            If hWndColumn Is Nothing Then
                startCol = 1
                endCol = Me.Columns.Count - 1
            Else
                startCol = hWndColumn.ColumnIndex
                endCol = startCol
            End If

            ' The pattern is lower-cased to match the lower-cased cell text, and the wildcard
            ' replacement turns "ab%" into "ab*" and "a_c" into "a?c".
            strString = strString.ToLower()
            'Replace sal wildcards for .Net wildcards
            strString = strString.Replace("_", "?")
            strString = strString.Replace("%", "*")

            'needed for a separate var otherwise we can get an infinite loop when file is big
            Dim endRow As Integer
            endRow = Me.RowCount - 1

            rowNum = FindRow(rowNum, endRow, startCol, endCol, strString)

            If rowNum = -1 Then
                ' Each pass fetches one more batch, then searches only from the old endRow + 1
                ' onward so rows already checked are not scanned again.
                While m_blnFillNormal AndAlso Not m_blnLazyPopulateDone AndAlso rowNum = -1

                    If m_PopulateHandle IsNot Nothing Then
                        LazyPopulateNext(False)
                        rowNum = endRow + 1
                        endRow = Me.RowCount - 1 'could be more since prev call
                        rowNum = FindRow(rowNum, endRow, startCol, endCol, strString)
                    Else
                        m_blnLazyPopulateDone = True
                        m_blnFillNormal = False
                    End If
                End While
            End If

            If rowNum = -1 Then

                ' The same batch search for a pending SetRange fill. LazySetRangeNext's result is
                ' stored in m_blnSetRangeNormal, so a False result ends the loop.
                While m_blnSetRangeNormal AndAlso rowNum = -1
                    m_blnSetRangeNormal = LazySetRangeNext(True, True)
                    rowNum = endRow + 1
                    endRow = Me.RowCount - 1 'could be more since prev call
                    rowNum = FindRow(rowNum, endRow, startCol, endCol, strString)
                End While
            End If

            If rowNum <> -1 Then

                Me.SelectedIndex = CType(rowNum, Int32)

                Return rowNum
            Else

                rowNum = Me.RowCount - 1
                If rowNum > 0 Then
                    Me.SelectedIndex = rowNum
                End If
                Return -1
            End If


        End Function


#End Region

#Region "Image"
        ''' <summary>
        ''' Resolves the picture handle through SalResource.GetResource and passes the resource to
        ''' the other VisTblSetRowPicture overload.
        ''' </summary>
        Public Overloads Function VisTblSetRowPicture(ByVal intflags As Int64, ByVal hPic As Int32) As Boolean Implements ISalGrid.VisTblSetRowPicture
            Return VisTblSetRowPicture(intflags, SalResource.GetResource(hPic))
        End Function
#End Region

#End Region


    End Class


End Namespace
