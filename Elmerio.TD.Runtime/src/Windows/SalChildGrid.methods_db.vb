' Implements the database fill and row-state side of the grid's ISalGrid contract. Populate runs a
' statement through the SqlHandle, builds or adjusts columns when the statement has no INTO list,
' and streams fetched rows into the bound DataTable, either in one pass or as a first block whose
' handle and statement are kept in fields for later fills. Fetch messages go to the grid along the
' way. The Query methods read current row, focus, scroll, visible range and flags back out, with
' SalDecimal overloads converting to SalLong and delegating. Reset, SetContext, SetFlagsAnyRows
' and the SetFocus methods change row state, and the CurrentRowNum set by SetContext is the row
' that SetColumnText writes into.
Imports Elmerio.TD.Runtime.Database
Imports Elmerio.TD.Runtime.SalSystem
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Data
Imports Telerik.Windows.Controls.GridView


Namespace Windows

    Partial Public Class SalChildGrid
        Inherits Wpf.Emulation.DataGrid.ExtendedDataGrid
        Implements IMessageable, ISalParentWindow, ISalGrid, Elmerio.TD.Runtime.SalSystem.IVarLookupTopLevel,
        ISalDragDrop



        ''' <summary>
        ''' Convenience overload: builds a SalContext from the grid itself and runs without
        ''' error-exception mode.
        ''' </summary>
        Public Function Populate(ByVal DBHandle As SqlHandle, ByVal SqlQuery As SqlStatement, _
 ByVal intFillMethod As Int64) As Boolean Implements ISalGrid.Populate
            Return Me.Populate(DBHandle, SqlQuery, intFillMethod, New SalContext(Me, CType(Me, Salsystem.IVarLookupWindow)), False)
        End Function

        ''' <summary>
        ''' Uses the caller's context, without error-exception mode.
        ''' </summary>
        Public Function Populate(ByVal DBHandle As SqlHandle, ByVal SqlQuery As SqlStatement, _
 ByVal intFillMethod As Int64, ByVal hContext As SalContext) As Boolean Implements ISalGrid.Populate
            Return Populate(DBHandle, SqlQuery, intFillMethod, hContext, False)
        End Function

        ''' <summary>
        ''' Builds a SalContext from the grid itself and passes the caller's error-exception choice
        ''' through.
        ''' </summary>
        Public Function Populate(ByVal DBHandle As SqlHandle, ByVal SqlQuery As SqlStatement, _
ByVal intFillMethod As Int64, ByVal useErrException As Boolean) As Boolean Implements ISalGrid.Populate
            Return Me.Populate(DBHandle, SqlQuery, intFillMethod, New SalContext(Me, CType(Me, Salsystem.IVarLookupWindow)), useErrException)
        End Function

        ''' <summary>
        ''' Returns True once rows are loaded, and also when there is no DataTable to fill. Returns
        ''' False when column creation or PrepareAndExecute fails or an exception is caught. bRet
        ''' only decides whether SAM_FetchDone is sent, and it is set only when the fill reached the
        ''' end of the result.
        ''' </summary>
        Public Function Populate(ByVal DBHandle As SqlHandle, ByVal SqlQuery As SqlStatement, _
        ByVal intFillMethod As Int64, ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean Implements ISalGrid.Populate
            Dim i As Integer
            Dim iRowCount As SalLong
            Dim bColumnsCreated As Boolean
            Dim lstColIdx As New VBCollection()
            Dim itemsSourceBackup As Object
            Dim bRet As Boolean
            Dim bHasCheckboxColumns As Boolean
            Dim bHasDynamicColumsFromSelectClause As Boolean = False
            Dim bHasDynamicColumnsFromIntoClause As Boolean = False
            Dim lastSelectedRow As Integer 'In A+ the current row is lost when we call Reset or Populate, so keep track of the last selected row

            ' The source is kept so it can be detached and reattached, forcing the grid to re-read
            ' the emptied table.
            itemsSourceBackup = ItemsSource
            ' Rows are accepted after Clear so the table carries no pending row state into the new
            ' fill.
            If (DataTable IsNot Nothing) AndAlso (DataTable.Rows.Count > 0) Then
                DataTable.Clear()
                DataTable.AcceptChanges() 'VERY IMPORTANT
                ItemsSource = Nothing
                ItemsSource = itemsSourceBackup
            End If
            ' An empty grid, for example after Reset, has no selection of its own, so the index
            ' Reset saved in m_lastSelectedRow is used instead.
            If Me.RowCount = 0 Then
                lastSelectedRow = m_lastSelectedRow
            Else
                lastSelectedRow = Me.SelectedIndex
            End If

            Try
                bRet = False
                ' Set back to True only when a normal fill reaches the end of the result.
                m_blnLazyPopulateDone = False

                ' Both flags suppress message and update handling while rows are loaded. The
                ' Finally block clears them on every exit, including the early Return False paths.
                RowSetContextNoMsg = True
                m_bNotAnUpdate = True

                ' A missing or blank statement falls back to the handle's current statement.
                If SqlQuery Is Nothing OrElse SqlQuery.SQLStatement.Trim = String.Empty Then 'If the SQL statement is not empty then use it
                    SqlQuery = DBHandle.CurrentStatement
                End If

                ' Columns are derived only when the statement has no INTO list. A dynamic grid
                ' rebuilds its columns. A grid with more than one column gets INTO targets
                ' generated for its existing columns. A grid with exactly one column gets columns
                ' created and switches to dynamic mode for good. With no columns nothing is done
                ' here.
                If SqlQuery.IntoColumns = String.Empty Then
                    'dynamic columns creation block -START
                    If m_ColsAreDynamic Then
                        If Not CreateDynamicColumns(SqlQuery, bHasDynamicColumsFromSelectClause) Then Return False
                        bColumnsCreated = True
                    ElseIf Columns.Count > 1 Then
                        If Not CreateDynamicIntosForCols(SqlQuery, bHasDynamicColumsFromSelectClause, _
                            bHasDynamicColumnsFromIntoClause) Then Return False
                    ElseIf Columns.Count = 1 Then
                        If Not CreateDynamicColumns(SqlQuery, bHasDynamicColumsFromSelectClause) Then Return False
                        m_ColsAreDynamic = True 'Column is created by code so from now on it should always be created dynamically
                        bColumnsCreated = True
                    End If
                    'dynamic columns creation block -END
                End If

                ' Checkbox columns are found from the INTO list. They are looked up again after
                ' execution, because columns built from the result set can change that list.
                GetCheckboxColumnIndexes(lstColIdx, SqlQuery.IntoColumns)
                bHasCheckboxColumns = lstColIdx.Count > 0

                'types are here and we create dynamic intos..
                If bHasDynamicColumnsFromIntoClause Then
                    SqlQuery.Type = SqlStatement.SQLType.SQL_SQLTable
                Else
                    SqlQuery.Type = SqlStatement.SQLType.SQL_GridSelect
                End If

                ' On failure the method returns False with the earlier rows already cleared.
                If (DBHandle.PrepareAndExecute(SqlQuery, hContext, useErrException) = True) Then

                    ' When columns come from the SELECT clause, real names and types are only
                    ' known after execution, so columns are created a second time from the
                    ' handle's result metadata.
                    If bHasDynamicColumsFromSelectClause Then

                        Dim columnNames As String()
                        Dim columnTypes As String()

                        columnNames = DBHandle.ColumnNames
                        columnTypes = DBHandle.ColumnTypes

                        If Not CreateDynamicColumns(SqlQuery, columnNames, columnTypes) Then Return False
                        GetCheckboxColumnIndexes(lstColIdx, SqlQuery.IntoColumns)
                        bHasCheckboxColumns = lstColIdx.Count > 0
                    End If

                    ' On a repopulate, cell styles and edit flags tied to the old rows are
                    ' dropped.
                    If bPopulated = True Then
                        KillCellStyleArrays()

                        ColumnEditFlagDictionary.Clear()
                    End If


                    If DataTable IsNot Nothing Then

                        Dim tb As DataTable = DataTable
                        Dim NewRow As DataRow
                        Dim rowData() As Object

                        ' Bit 1 of intFillMethod selects the fast fill. For example, 1 or 3 load
                        ' everything at once, while 0 or 2 take the block-limited normal fill
                        ' below.
                        If (intFillMethod And 1) = 1 Then 'If the current FillMethod is Fast regarless the grid type we load data at once

                            ' One buffer sized to m_intNumColumns is reused for every fetched row.
                            ReDim rowData(m_intNumColumns - 1)

                            ' BeginLoadData suspends notifications, index upkeep and constraints
                            ' until EndLoadData, which speeds up bulk loading.
                            tb.BeginLoadData()
                            NewRow = tb.NewRow()
                            While DBHandle.FetchNext(iRowCount, hContext, useErrException) = True

                                ' CurrentRowNum is moved to the row being fetched before
                                ' SAM_FetchRow, so handlers that address the current row see this
                                ' row.
                                Me.CurrentRowNum = i


                                SalWindows.SendMsg(Me, SalWindows.SAM_FetchRow, 0, i)

                                SqlQuery.GetGridRow(NewRow, rowData)

                                If bHasCheckboxColumns Then ProcessCheckboxValues(rowData, lstColIdx)

                                ' With False, rows are left pending; AcceptChanges below then
                                ' marks them unchanged.
                                tb.LoadDataRow(rowData, False)

                                If m_bFetchRowDoneMode Then SalWindows.SendMsg(Me, SalWindows.SAM_FetchRowDone, 0, i)


                                i += 1
                            End While


                            tb.EndLoadData()
                            tb.AcceptChanges() 'So that .net does not have a Row Status for newly inserted rows


                            m_Datasource = tb


                            If rowData IsNot Nothing Then
                                rowData = Nothing
                            End If

                            ' The whole result was read, so the transaction is committed and the
                            ' exclusive connection released.
                            DBHandle.Commit()
                            DBHandle.KillExclusiveConnection()
                            bRet = True

                        Else 'Normal Fill

                            ' The normal fill loads at most m_FillNormalBlockSize rows. For
                            ' example, with a block size of 100 and 250 result rows, rows 0 to 99
                            ' are loaded and i ends at 100. The block test comes before FetchNext,
                            ' so no row is fetched and then dropped once the block is full.
                            ReDim rowData(m_intNumColumns - 1)

                            DataTable.BeginLoadData()
                            NewRow = DataTable.NewRow()

                            Me.FillNormal = True
                            While (i < m_FillNormalBlockSize) AndAlso (DBHandle.FetchNext(iRowCount, hContext, useErrException) = True)

                                SalWindows.SendMsg(Me, SalWindows.SAM_FetchRow, 0, i)

                                SqlQuery.GetGridRow(NewRow, rowData)

                                If bHasCheckboxColumns Then ProcessCheckboxValues(rowData, lstColIdx)

                                DataTable.LoadDataRow(rowData, False)

                                If m_bFetchRowDoneMode Then
                                    ' Unlike the fast path, this path leaves CurrentRowNum alone
                                    ' and exposes the row to the FetchRowDone handler through
                                    ' m_ContextRow.
                                    m_ContextRow = i
                                    SalWindows.SendMsg(Me, SalWindows.SAM_FetchRowDone, 0, i)
                                End If

                                i += 1
                            End While

                            DataTable.EndLoadData()
                            DataTable.AcceptChanges() 'So that .net does not have a Row Status for newly inserted rows

                            If rowData IsNot Nothing Then
                                rowData = Nothing
                            End If

                            ' A FetchNext count of 1 is taken as a complete fill: the lazy fill is
                            ' marked done and the exclusive connection released. Otherwise the
                            ' handle and statement are kept so more rows can be fetched from the
                            ' still-open cursor.
                            If iRowCount.Value = 1 Then             'This fill was not lazy (incremental)
                                bRet = True
                                m_blnLazyPopulateDone = True
                                DBHandle.KillExclusiveConnection()
                            Else
                                'When the connection has pending results/cursors
                                'we do not want to kill the exclusive connection or commit
                                m_PopulateHandle = DBHandle
                                m_PopulateQuery = SqlQuery 'Save value of query in case we need to fill more rows.
                            End If
                        End If


                        ' Reattaching the source makes the grid pick up the newly loaded rows.
                        ItemsSource = Nothing
                        ItemsSource = itemsSourceBackup
                    End If

                Else
                    Return False
                End If

                ' i holds the number of rows loaded by this call.
                m_numRowsPopulated = i
                SqlQuery = Nothing
                m_bNotAnUpdate = False
                CurrentRowNum = 0
                RowSetContextNoMsg = False

                ' SAM_FetchDone is not sent after a partial normal block or when there was no
                ' table to fill.
                If bRet Then
                    SalWindows.SendMsg(Me, SalWindows.SAM_FetchDone, 0, 0)
                End If

                bPopulated = True


                ' The saved selection is restored only if the row still exists. For example, a
                ' saved index of 5 with only 3 rows loaded leaves the selection alone. CurrentItem
                ' is then cleared.
                If lastSelectedRow >= 0 AndAlso lastSelectedRow < RowCount Then SelectedIndex = lastSelectedRow 'select a row if it exists ...
                CurrentItem = Nothing

                Return True

            Catch ex As Exception
                ' Exceptions, including those raised under error-exception mode, are traced, shown
                ' in an alert and reported as False instead of propagating.
                SalTrace.WriteLine("SalChildGrid", "Populate", "Exception occured: " + ex.Message, System.Diagnostics.TraceLevel.Error)
                Wpf.Emulation.Utils.Alert(ex.Message, "SalTblPopulate")
                RowSetContextNoMsg = False
                m_bNotAnUpdate = False
                Return False
            Finally
                RowSetContextNoMsg = False
                m_bNotAnUpdate = False
            End Try

        End Function

        ''' <summary>
        ''' Builds an empty table with the same column names, types and captions as the table behind
        ''' ItemsSource, which must be a DataView. Rows, keys and constraints are not carried over.
        ''' </summary>
        Private Function CloneDataTable() As DataTable

            Dim dateTableData As DataTable = (CType(ItemsSource, System.Data.DataView)).Table
            Dim dataTableClone As DataTable = New DataTable()

            For Each columnSource As DataColumn In dateTableData.Columns
                Dim columnClone As DataColumn = New DataColumn(columnSource.ColumnName, columnSource.DataType)
                columnClone.Caption = columnSource.Caption
                dataTableClone.Columns.Add(columnClone)
            Next

            Return dataTableClone

        End Function

        ''' <summary>
        ''' Searches by reference through ColumnHandler and returns the internal zero-based index.
        ''' It returns -1 when hCol is Nothing or not found.
        ''' </summary>
        Public Function QueryColumnID(ByVal hCol As SalColumn) As Int64 Implements ISalGrid.QueryColumnID
            Dim i As Integer

            QueryColumnID = -1

            If hCol IsNot Nothing Then

                For i = 0 To Columns.Count - 1
                    If ColumnHandler(i) Is hCol Then
                        QueryColumnID = i
                        Exit Function
                    End If
                Next
            End If
        End Function

        ''' <summary>
        ''' Returns the on-screen display position, which can differ from QueryColumnID's internal
        ''' index after columns are reordered.
        ''' </summary>
        Public Function QueryColumnPos(ByVal hCol As SalColumn) As Int64 Implements ISalGrid.QueryColumnPos
            Return GetDisplayIndex(hCol.ColumnId)
        End Function

        ''' <summary>
        ''' QueryColumnPos only serves as an existence test here. The width comes from the column at
        ''' hCol.ColumnIndex and is converted from pixels to form units relative to the containing
        ''' form.
        ''' </summary>
        Public Function QueryColumnWidth _
 (ByVal hCol As SalColumn, ByRef dblWidth As Salsystem.SalDecimal) As Boolean Implements ISalGrid.QueryColumnWidth
            Dim i As Int64

            If Not (hCol Is Nothing) Then
                i = QueryColumnPos(hCol)
                If i <> -1 Then
                    dblWidth.Value = SalWindows.PixelsToFormUnits(CLng(DirectCast(columns(hCol.ColumnIndex), Common.IDataGridColumn).ColumnWidth), False, FindForm())
                    Return True
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' CurrentRowNum is set by SetContext and by the fast fill, and Populate resets it to 0.
        ''' </summary>
        Public Function QueryContext() As Int64 Implements ISalGrid.QueryContext

            Return CurrentRowNum
        End Function

        ''' <summary>
        ''' The row is narrowed with CInt first; the existing note explains why.
        ''' </summary>
        Public Overloads Function QueryFocus(ByRef intRow As Salsystem.SalDecimal, ByRef hCol As SalColumn) As Boolean Implements ISalGrid.QueryFocus
            hCol = GetColumnWindow(Col, 1)
            intRow = CInt(SelectedIndex) ' An VB system Integer is lost if passed by reference as Int64.
            Return True
        End Function

        Public Overloads Function QueryFocus(ByRef intRow As Salsystem.SalLong, ByRef hCol As SalColumn) As Boolean Implements ISalGrid.QueryFocus
            intRow.Value = SelectedIndex
            hCol = GetColumnWindow(Col, 1)

            Return True
        End Function

        ''' <summary>
        ''' An invalid row number gives False rather than an error.
        ''' </summary>
        Public Function QueryRowFlags(ByVal intRow As Int64, ByVal intFlags As Int64) As Boolean Implements ISalGrid.QueryRowFlags

            If Not IsValidRowNumber(intRow) Then
                Return False
            Else
                If RowHasFlags(intRow, intFlags) Then
                    Return True
                Else
                    Return False
                End If
            End If

        End Function

        ''' <summary>
        ''' The title is the caption of the first DataTable column, cut to intMaxTitle characters
        ''' when that is non-negative. For example, "Customer" with a limit of 4 gives "Cust". A
        ''' negative limit leaves it whole. The width comes from grid column 0.
        ''' </summary>
        Public Function QueryRowHeader(ByRef strTitle As String, ByVal intMaxTitle As Int64, _
            ByRef intWidth As Salsystem.SalLong, ByRef intFlags As Salsystem.SalLong, ByRef hCol As SalColumn) As Boolean Implements ISalGrid.QueryRowHeader

            strTitle = DataTable.Columns(0).Caption
            If intMaxTitle >= 0 AndAlso Len(strTitle) > intMaxTitle Then strTitle = strTitle.Substring(0, CInt(intMaxTitle))
            intWidth.Value = CLng(DirectCast(Columns(0), Common.IDataGridColumn).ColumnWidth)
            hCol = m_colRowHeader
            intFlags.Value = RowHeaderFlags
            Return True
        End Function

        ''' <summary>
        ''' Each mixed overload copies its SalDecimal arguments into SalLong temporaries, rounded by
        ''' CLng. It calls the all-SalLong overload and writes the results back. SalLong arguments
        ''' pass straight through.
        ''' </summary>
        Public Overloads Function QueryScroll(ByRef nPosition As Salsystem.SalLong, ByRef nMinRange As Salsystem.SalDecimal, _
                ByRef nMaxRange As Salsystem.SalLong) As Boolean Implements ISalGrid.QueryScroll
            Dim temp As SalLong
            temp.Value = CLng(nMinRange.Value)
            QueryScroll = QueryScroll(nPosition, temp, nMaxRange)
            nMinRange.Value = temp.Value

        End Function

        Public Overloads Function QueryScroll(ByRef nPosition As Salsystem.SalDecimal, ByRef nMinRange As Salsystem.SalLong, _
        ByRef nMaxRange As Salsystem.SalLong) As Boolean Implements ISalGrid.QueryScroll
            Dim temp As SalLong
            temp.Value = CLng(nPosition.Value)
            QueryScroll = QueryScroll(temp, nMinRange, nMaxRange)
            nPosition.Value = temp.Value

        End Function

        Public Overloads Function QueryScroll(ByRef nPosition As Salsystem.SalDecimal, ByRef nMinRange As Salsystem.SalLong, _
        ByRef nMaxRange As Salsystem.SalDecimal) As Boolean Implements ISalGrid.QueryScroll
            Dim nPos As SalLong
            Dim nMax As SalLong
            nPos.Value = CLng(nPosition.Value)
            nMax.Value = CLng(nMaxRange.Value)
            QueryScroll = QueryScroll(nPos, nMinRange, nMax)
            nPosition.Value = nPos.Value
            nMaxRange.Value = nMax.Value

        End Function

        Public Overloads Function QueryScroll(ByRef nPosition As Salsystem.SalDecimal, ByRef nMinRange As Salsystem.SalDecimal, _
        ByRef nMaxRange As Salsystem.SalLong) As Boolean Implements ISalGrid.QueryScroll

            Dim nMin As SalLong
            Dim nPos As SalLong
            nPos.Value = CLng(nPosition.Value)
            nMin.Value = CLng(nMinRange.Value)
            QueryScroll = QueryScroll(nPos, nMin, nMaxRange)
            nPosition.Value = nPos.Value
            nMinRange.Value = nMin.Value

        End Function

        Public Overloads Function QueryScroll(ByRef nPosition As Salsystem.SalLong, ByRef nMinRange As Salsystem.SalDecimal, _
        ByRef nMaxRange As Salsystem.SalDecimal) As Boolean Implements ISalGrid.QueryScroll
            Dim temp As SalLong
            temp.Value = CLng(nMaxRange.Value)
            Dim nMin As SalLong
            nMin.Value = CLng(nMinRange.Value)
            QueryScroll = QueryScroll(nPosition, nMin, temp)
            nMaxRange.Value = temp.Value
            nMinRange.Value = nMin.Value

        End Function

        Public Overloads Function QueryScroll(ByRef nPosition As Salsystem.SalLong, ByRef nMinRange As Salsystem.SalLong, _
        ByRef nMaxRange As Salsystem.SalDecimal) As Boolean Implements ISalGrid.QueryScroll
            Dim nMax As SalLong
            nMax.Value = nMax.Value
            QueryScroll = QueryScroll(nPosition, nMinRange, nMax)
            nMaxRange.Value = nMax.Value

        End Function

        Public Overloads Function QueryScroll(ByRef nPosition As Salsystem.SalDecimal, ByRef nMinRange As Salsystem.SalDecimal, _
        ByRef nMaxRange As Salsystem.SalDecimal) As Boolean Implements ISalGrid.QueryScroll
            Dim temp As SalLong
            temp.Value = CLng(nMaxRange.Value)
            Dim nMin As SalLong
            nMin.Value = CLng(nMinRange.Value)
            Dim nPos As SalLong
            nPos.Value = CLng(nPosition.Value)
            QueryScroll = QueryScroll(nPos, nMin, temp)
            nMaxRange.Value = temp.Value
            nMinRange.Value = nMin.Value
            nPosition.Value = nPos.Value

        End Function

        ''' <summary>
        ''' Position is the first visible row and the range is 0 to RowCount-1. For example, 50 rows
        ''' with row 10 at the top gives 10, 0 and 49. On an empty grid only the maximum is set, to
        ''' -1, and the result is False.
        ''' </summary>
        Public Overloads Function QueryScroll(ByRef nPosition As Salsystem.SalLong, ByRef nMinRange As Salsystem.SalLong, _
        ByRef nMaxRange As Salsystem.SalLong) As Boolean Implements ISalGrid.QueryScroll

            If RowCount > 0 Then
                nPosition.Value = FirstVisibileRowIdx
                nMinRange.Value = 0
                nMaxRange.Value = RowCount - 1
                Return True
            Else
                nMaxRange.Value = -1
                Return False
            End If

        End Function


        Public Function QuerySplitWindow(ByRef intRowsLowerHalf As Salsystem.SalDecimal, ByRef bDragAdjust As Boolean) _
            As Boolean Implements ISalGrid.QuerySplitWindow

        End Function

        ''' <summary>
        ''' True if any bit of intFlags is set in TableFlags. For example, TableFlags 5 with
        ''' intFlags 4 gives True; intFlags 0 always gives False.
        ''' </summary>
        Public Function QueryTableFlags(ByVal intFlags As Int64) As Boolean Implements ISalGrid.QueryTableFlags
            If (TableFlags And intFlags) <> 0 Then
                QueryTableFlags = True
            Else
                QueryTableFlags = False
            End If
        End Function

        ''' <summary>
        ''' The range runs from the first visible row through VisibleRowCount rows. For example,
        ''' first row 10 with 15 visible gives 10 to 24. All four overloads compute the same values
        ''' and always return True.
        ''' </summary>
        Public Overloads Function QueryVisibleRange _
        (ByRef intRangeMin As Salsystem.SalLong, ByRef intRangeMax As Salsystem.SalDecimal) As Boolean Implements ISalGrid.QueryVisibleRange

            intRangeMin.Value = FirstVisibileRowIdx
            intRangeMax.Value = FirstVisibileRowIdx + (VisibleRowCount - 1)

            Return True
        End Function

        Public Overloads Function QueryVisibleRange _
        (ByRef intRangeMin As Salsystem.SalDecimal, ByRef intRangeMax As Salsystem.SalLong) As Boolean Implements ISalGrid.QueryVisibleRange

            intRangeMin.Value = FirstVisibileRowIdx
            intRangeMax.Value = FirstVisibileRowIdx + (VisibleRowCount - 1)

            Return True
        End Function

        Public Overloads Function QueryVisibleRange _
        (ByRef intRangeMin As Salsystem.SalDecimal, ByRef intRangeMax As Salsystem.SalDecimal) As Boolean Implements ISalGrid.QueryVisibleRange

            intRangeMin.Value = FirstVisibileRowIdx
            intRangeMax.Value = FirstVisibileRowIdx + (VisibleRowCount - 1)

            Return True
        End Function

        Public Overloads Function QueryVisibleRange _
        (ByRef intRangeMin As Salsystem.SalLong, ByRef intRangeMax As Salsystem.SalLong) As Boolean Implements ISalGrid.QueryVisibleRange

            intRangeMin.Value = FirstVisibileRowIdx
            intRangeMax.Value = FirstVisibileRowIdx + (VisibleRowCount - 1)

            Return True
        End Function

        ''' <summary>
        ''' Clears sorting in both the view and the column indicators, clears rows, and drops
        ''' per-row styles and edit flags, leaving the columns in place. Returns False only when
        ''' there is no DataTable.
        ''' </summary>
        Public Function Reset() As Boolean Implements ISalGrid.Reset
            Dim column As GridViewColumn
            If Not DataTable Is Nothing Then

                If (DataTable.DefaultView.Sort <> "") Then
                    DataTable.DefaultView.Sort = String.Empty
                    For Each column In Columns
                        column.SortingState = SortingState.None
                    Next
                End If

                ' The selection is saved before the rows go, so the next Populate on the now empty
                ' grid can restore it.
                m_lastSelectedRow = SelectedIndex
                DataTable.Rows.Clear()
                m_upperRowInserted = False

                KillCellStyleArrays()
                ColumnEditFlagDictionary.Clear()

                Return True
            End If

            Return False

        End Function 'Reset

        ''' <summary>
        ''' Writes into the row at CurrentRowNum, which SetContext sets. Valid IDs run from 1 to
        ''' Columns.Count-1. The length limit is lifted during the write and restored afterwards,
        ''' and SetValueByCode is set around each assignment.
        ''' </summary>
        Public Overloads Function SetColumnText(ByVal intColumnID As Int64, ByVal strText As String) As Boolean Implements ISalGrid.SetColumnText
            Dim c As SalColumn
            Dim maxDataLength As Int64

            If intColumnID < 1 OrElse intColumnID > Columns.Count - 1 Then
                Return False
            End If

            c = ColumnHandler(intColumnID)
            intColumnID = QueryColumnPos(c)


            If c Is Nothing Then Exit Function

            maxDataLength = c.MaxDataLength
            c.MaxDataLength = -1 'disable the check of the cell text length. Runtime columns don’t truncate the text entered by code 

            ' Run-time columns take the text exactly as given, with no case formatting.
            If c.IsRunTimeColumn Then

                Me.SetValueByCode = True
                c(Me.CurrentRowNum) = strText
                Me.SetValueByCode = False

                c.MaxDataLength = maxDataLength
                c = Nothing
                Return True

            End If

            ' Lowercase and uppercase formats convert the text before storing it; any other format
            ' stores it unchanged.
            Select Case c.Format
                Case SalFormat.Format.FMT_Lowercase
                    SetValueByCode = True
                    c(Me.CurrentRowNum) = LCase(strText)
                    SetValueByCode = False

                Case SalFormat.Format.FMT_Uppercase
                    SetValueByCode = True
                    c(Me.CurrentRowNum) = UCase(strText)
                    SetValueByCode = False

                Case Else
                    SetValueByCode = True
                    c(Me.CurrentRowNum) = strText
                    SetValueByCode = False

            End Select

            c.MaxDataLength = maxDataLength
            c = Nothing
            Return True

        End Function

        ''' <summary>
        ''' Moves CurrentRowNum only for a valid row. The in-use and no-message flags stay True just
        ''' for the duration of the call. An exception is traced and yields False.
        ''' </summary>
        Public Function SetContext(ByVal intRow As Int64) As Boolean Implements ISalGrid.SetContext

            m_blnContextRowInUse = True
            RowSetContextNoMsg = True
            SetContext = False

            Try
                If (IsValidRowNumber(intRow)) Then

                    CurrentRowNum = intRow
                    If m_upperRowInserted Then
                    End If

                    SetContext = True
                End If

            Catch ex As Exception ' Avoid crash of GUI if there is an exception in SalTblSetContext
                SalTrace.WriteLine("SalChildGrid", "SetContext", "Exception occured: " + ex.Message, System.Diagnostics.TraceLevel.Error)
            Finally
                m_blnContextRowInUse = False
                RowSetContextNoMsg = False
            End Try

        End Function

        ''' <summary>
        ''' Sets or clears intFlags on each row that passes RowHasFlags for intFlagsOn and
        ''' RowDoesNotHaveFlags for intFlagsOff; a zero filter skips its test. For example, intFlags
        ''' = SelectedRow with blnSet True and both filters 0 flags and selects every row. Returns
        ''' True if any row matched.
        ''' </summary>
        Public Function SetFlagsAnyRows(ByVal intFlags As Int64, ByVal blnSet As Boolean, ByVal intFlagsOn As Int64, _
            ByVal intFlagsOff As Int64) As Boolean Implements ISalGrid.SetFlagsAnyRows

            Dim i As Integer
            Dim idx As Integer
            Dim blnGridNeedsRefresh As Boolean = False
            Dim blnColumnStateChanged As Boolean = False

            ' A zero flag mask changes nothing and returns False.
            If intFlags = 0 OrElse Me.RowCount < 0 Then
                SetFlagsAnyRows = False
                Exit Function
            End If

            Dim blnSelectedRowsFlagSet As Boolean = False

            For i = 0 To Me.RowCount - 1

                If (intFlagsOn <> 0 AndAlso Not Me.RowHasFlags(i, intFlagsOn)) OrElse _
                        (intFlagsOff <> 0 AndAlso Not Me.RowDoesNotHaveFlags(i, intFlagsOff)) Then Continue For

                If blnSet Then
                    Me.AddRowFlags(i, intFlags)
                    ' The SelectedRow bit is mirrored into the grid's selection so the flags and
                    ' the visible selection agree.
                    If (intFlags And RowFlags.SelectedRow) <> 0 Then
                        AddSelectedIndex(i)
                        blnSelectedRowsFlagSet = True
                    End If
                Else

                    Me.ClearRowFlags(i, intFlags)
                    If (intFlags And RowFlags.SelectedRow) <> 0 Then
                        If SelectedRows.Count > 0 AndAlso
                                              IsRowInCollection(i, idx) Then
                            SelectedRows.RemoveAt(idx)
                        End If
                    End If
                End If

                blnGridNeedsRefresh = True

                ' When a filter involves RowIsHidden, rows may appear or disappear, so the grid is
                ' rebound rather than just refreshed.
                If (intFlagsOn And RowFlags.RowIsHidden) = RowFlags.RowIsHidden OrElse _
                    (intFlagsOff And RowFlags.RowIsHidden) = RowFlags.RowIsHidden Then

                    blnColumnStateChanged = True

                End If

            Next 'loop through table rows ..

            If blnSelectedRowsFlagSet Then
                'sorry no msgs are sent to application  for UnSelects.. AddSelectedIndex() raises event for all selects of rows which is a design flaw
            End If

            If blnGridNeedsRefresh Then
                If blnColumnStateChanged Then
                    Me.Rebind()
                Else
                    Me.Refresh()
                End If
            End If
            Return blnGridNeedsRefresh

        End Function

        Public Function SetFocusCell(ByVal intRow As Int64, ByVal hCol As SalColumn, _
            ByVal intEditMin As Int64, ByVal intEditMax As Int64) As Boolean Implements ISalGrid.SetFocusCell
            ' The column is converted to its display position before the cell is focused. This
            ' method always returns True.
            Dim index As Integer = CType(QueryColumnPos(hCol), Integer)
            FocusOnCell(intRow, index)
            Return True

        End Function 'SetFocusCell

        Public Function SetFocusRow(ByVal intRow As Int64) As Boolean Implements ISalGrid.SetFocusRow

            ' The grid takes focus even when the row number is invalid and False is returned.
            Me.Focus()

            If Not IsValidRowNumber(intRow) Then
                Return False
            Else
                FocusOnRow(intRow)
                Return True
            End If

        End Function 'SetFocusRow

        ''' <summary>
        ''' Accepts 0 to Columns.Count-1. For example, a grid with 5 columns accepts 0 to 4.
        ''' </summary>
        Public Function SetLockedColumns(ByVal columnsToLock As Int64) As Boolean Implements ISalGrid.SetLockedColumns
            'Check Param
            If columnsToLock < 0 OrElse columnsToLock > (Columns.Count - 1) Then
                Return False
            End If

            LockedColumns = columnsToLock
            Return True 'succesfully applied

        End Function

        ''' <summary>
        ''' The array has one slot per column. Slot 0 stays False because the loop starts at 1, the
        ''' same numbering SetColumnText uses.
        ''' </summary>
        Private Function GetColumnsVisibility() As Boolean()
            Dim colVisibilityArray As Boolean()
            Dim index As Integer

            ReDim colVisibilityArray(Columns.Count - 1)
            For index = 1 To Columns.Count - 1

                colVisibilityArray(index) = ColumnHandler(index).Visible
            Next

            Return colVisibilityArray

        End Function

        ''' <summary>
        ''' Delegates with True as the third argument.
        ''' </summary>
        Public Function SetRange(ByVal intMinRow As Int64, ByVal intMaxRow As Int64) As Boolean Implements ISalGrid.SetRange
            Return SetRange(intMinRow, intMaxRow, True)

        End Function

    End Class

End Namespace
