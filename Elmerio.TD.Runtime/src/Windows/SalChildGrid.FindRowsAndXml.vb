' Implements the grid's search, row navigation, column lookup, row insertion, clipboard paste and
' XML loading. FindDateTime first scans rows already in the grid, then pulls more rows through
' lazy population and then range fetching, scanning each new batch until it finds a match or
' nothing more arrives. The SalDecimal overloads of FindNextRow and FindPrevRow convert to SalLong
' and delegate to the SalLong versions. The methods share m_SalColumnHandler, which maps a column
' index to its handler, and the backing DataTable. The lazy-load flags are read and cleared by the
' search, and the row-set message suppression is raised during bulk changes and lowered
' afterwards. PopulateFromXML collects rows into maps keyed by their rowNumber attribute, then
' loads them in sorted order, using SelectNodes and GetAttribute to walk the document.
Imports System.Xml
Imports Elmerio.TD.Common
Imports Elmerio.TD.Runtime.Database
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.Wpf.Emulation.DataGrid

Namespace Windows

    Partial Public Class SalChildGrid
        Inherits ExtendedDataGrid
        Implements IMessageable, ISalParentWindow, ISalGrid, IVarLookupTopLevel, ISalDragDrop

#Region "Variables"

#End Region

#Region "ISalGrid Members"

        ''' <summary>
        ''' Only columns whose handler is a SalColumnDate take part in the search. Each such
        ''' handler's Value is compared with dtDateTime by DateTime.Compare, which demands exact
        ''' tick equality, so a time part of even one tick makes the values differ.
        ''' </summary>
        Public Function FindDateTime(ByVal intStartRow As Long, ByVal hWndColumn As SalColumn, ByVal dtDateTime As DateTime) As Long Implements ISalGrid.FindDateTime
            Dim found As Boolean
            Dim colIndex As Integer
            Dim lastCol As Integer
            Dim lastRow As Integer
            Dim rowIndex As Integer
            Dim firstCol As Integer
            Dim dateCol As SalColumnDate
            Dim colValue As DateTime

            ' With no column given, the search spans indexes 1 to Columns.Count - 1 and never
            ' looks at column 0. Otherwise only the given column's index is searched.
            If hWndColumn Is Nothing Then
                firstCol = 1
                lastCol = Columns.Count - 1
            Else
                firstCol = hWndColumn.ColumnIndex
                lastCol = firstCol
            End If
            ' lastRow is kept so that each later phase can start scanning at lastRow + 1 and look
            ' only at rows added by the latest fetch.
            lastRow = RowCount - 1
            For rowIndex = CInt(intStartRow) To lastRow
                For colIndex = firstCol To lastCol
                    If TypeOf m_SalColumnHandler(colIndex) Is SalColumnDate Then
                        dateCol = CType(m_SalColumnHandler(colIndex), SalColumnDate)
                        colValue = dateCol.Value
                        If DateTime.Compare(colValue, dtDateTime) = 0 Then
                            found = True
                            ' This Exit For leaves only the column loop. The found test below then
                            ' breaks the row loop, leaving rowIndex on the matching row.
                            Exit For
                        End If
                    End If
                Next
                If found Then
                    Exit For
                End If
            Next

            ' Second phase: while a normal fill is in progress and lazy population is unfinished,
            ' fetch the next batch and scan only the new rows. For example, with 50 rows loaded
            ' and a batch that adds 25, rows 50 to 74 are scanned.
            If Not found Then
                Do While m_blnFillNormal AndAlso Not m_blnLazyPopulateDone AndAlso Not found
                    ' Without a populate handle nothing more can be fetched. Both flags are
                    ' therefore cleared, which ends this loop and also keeps later searches from
                    ' entering it.
                    If m_PopulateHandle IsNot Nothing Then
                        LazyPopulateNext(False)
                        intStartRow = lastRow + 1
                        lastRow = RowCount - 1
                        For rowIndex = CInt(intStartRow) To lastRow
                            For colIndex = firstCol To lastCol
                                If TypeOf m_SalColumnHandler(colIndex) Is SalColumnDate Then
                                    dateCol = CType(m_SalColumnHandler(colIndex), SalColumnDate)
                                    colValue = dateCol.Value
                                    If DateTime.Compare(colValue, dtDateTime) = 0 Then
                                        found = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If found Then
                                Exit For
                            End If
                        Next
                    Else
                        m_blnLazyPopulateDone = True
                        m_blnFillNormal = False
                    End If
                Loop
            End If

            ' Third phase: the return value of LazySetRangeNext decides whether another pass runs,
            ' and each pass scans only the rows appended since the last one.
            If Not found Then
                Do While m_blnSetRangeNormal AndAlso Not found
                    m_blnSetRangeNormal = LazySetRangeNext(True, True)
                    intStartRow = lastRow + 1
                    lastRow = RowCount - 1
                    For rowIndex = CInt(intStartRow) To lastRow
                        For colIndex = firstCol To lastCol
                            If TypeOf m_SalColumnHandler(colIndex) Is SalColumnDate Then
                                dateCol = CType(m_SalColumnHandler(colIndex), SalColumnDate)
                                colValue = dateCol.Value
                                If DateTime.Compare(colValue, dtDateTime) = 0 Then
                                    found = True
                                    Exit For
                                End If
                            End If
                        Next
                        If found Then
                            Exit For
                        End If
                    Next
                Loop
            End If

            If found Then
                SelectedIndex = rowIndex
                Return rowIndex
            Else
                ' A failed search still moves the selection to the last row, but only when that
                ' index is above 0. A grid with one row therefore keeps its selection, and the
                ' method returns -1.
                rowIndex = RowCount - 1
                If rowIndex > 0 Then SelectedIndex = rowIndex
                Return -1
            End If
        End Function

        ''' <summary>
        ''' CLng rounds the decimal row to the nearest whole number, with ties going to even. The
        ''' SalLong overload may move the row, which is then written back as a decimal.
        ''' </summary>
        Public Function FindNextRow(ByRef intRow As SalDecimal, ByVal intFlagsOn As Long, ByVal intFlagsOff As Long) As Boolean Implements ISalGrid.FindNextRow
            Dim result As Boolean
            Dim lngRow As SalLong
            lngRow.Value = CLng(intRow.Value)
            result = FindNextRow(lngRow, intFlagsOn, intFlagsOff)
            intRow.Value = CDec(lngRow.Value)
            Return result
        End Function

        ''' <summary>
        ''' The search starts one row after intRow, or at row 0 when intRow is -2147483632. intRow
        ''' is changed only when a row is found. A flag mask of zero skips that test, and with both
        ''' masks zero the next row is accepted without any check.
        ''' </summary>
        Public Function FindNextRow(ByRef intRow As SalLong, ByVal intFlagsOn As Long, ByVal intFlagsOff As Long) As Boolean Implements ISalGrid.FindNextRow
            Dim result As Boolean = False
            Dim inRange As Boolean
            Dim lngRow As Long = intRow.Value
            If lngRow = -2147483632 Then
                lngRow = 0
            Else
                lngRow = lngRow + 1
            End If
            inRange = False
            ' A start past the end fails without searching. For example, intRow 4 with RowCount 5
            ' gives a start of 5, which is out of range, so the method returns False.
            If lngRow >= 0 AndAlso lngRow <= RowCount - 1 Then inRange = True
            If Not inRange Then
                result = False
            Else
                If intFlagsOn = 0 AndAlso intFlagsOff = 0 Then
                    intRow.Value = lngRow
                    result = True
                Else
                    While lngRow <= RowCount - 1
                        ' A row qualifies when RowHasFlags passes for intFlagsOn and
                        ' RowDoesNotHaveFlags passes for intFlagsOff. Rows that fail are skipped
                        ' until the last row is reached.
                        If (intFlagsOn = 0 OrElse RowHasFlags(CInt(lngRow), intFlagsOn)) AndAlso (intFlagsOff = 0 OrElse RowDoesNotHaveFlags(lngRow, intFlagsOff)) Then
                            intRow.Value = lngRow
                            result = True
                            Exit While
                        End If
                        lngRow = lngRow + 1
                    End While
                End If
            End If
            Return result
        End Function

        Public Function FindPrevRow(ByRef intRow As SalDecimal, ByVal intFlagsOn As Long, ByVal intFlagsOff As Long) As Boolean Implements ISalGrid.FindPrevRow
            Dim result As Boolean
            Dim lngRow As SalLong
            lngRow.Value = CLng(intRow.Value)
            result = FindPrevRow(lngRow, intFlagsOn, intFlagsOff)
            intRow.Value = CDec(lngRow.Value)
            Return result
        End Function

        ''' <summary>
        ''' This mirrors FindNextRow going backwards: 2147483632 starts the search at the last row,
        ''' and any other value starts one row earlier. For example, intRow 0 gives -1, which fails
        ''' the range check and returns False.
        ''' </summary>
        Public Function FindPrevRow(ByRef intRow As SalLong, ByVal intFlagsOn As Long, ByVal intFlagsOff As Long) As Boolean Implements ISalGrid.FindPrevRow
            Dim result As Boolean = False
            Dim inRange As Boolean
            Dim lngRow As Long = intRow.Value
            If lngRow = 2147483632 Then
                lngRow = RowCount - 1
            Else
                lngRow = lngRow - 1
            End If
            inRange = False
            If lngRow >= 0 AndAlso lngRow <= RowCount - 1 Then inRange = True
            If Not inRange Then
                result = False
            Else
                ' The search walks towards row 0. The loop rechecks RowCount on every pass, and
                ' the first row that passes both flag tests is written to intRow and returned at
                ' once.
                While lngRow >= 0 AndAlso lngRow < RowCount
                    If (intFlagsOn = 0 OrElse RowHasFlags(CInt(lngRow), intFlagsOn)) AndAlso (intFlagsOff = 0 OrElse RowDoesNotHaveFlags(lngRow, intFlagsOff)) Then
                        intRow.Value = lngRow
                        result = True
                        Return result
                    End If
                    lngRow = lngRow - 1
                End While
                result = False
            End If
            Return result
        End Function

        ''' <summary>
        ''' Column 0 and out-of-range numbers give an empty string and False. A missing handler
        ''' returns False and leaves strText as it was. Run-time columns are read with
        ''' SetValueByCode raised around the read.
        ''' </summary>
        Public Function GetColumnText(ByVal lngColumnNum As Long, ByRef strText As String) As Boolean Implements ISalGrid.GetColumnText
            Dim col As SalColumn
            If lngColumnNum = 0 Then
                strText = String.Empty
                Return False
            Else
                If lngColumnNum > Columns.Count - 1 OrElse lngColumnNum < 0 Then
                    strText = String.Empty
                    Return False
                Else
                    col = ColumnHandler(lngColumnNum)
                    If col Is Nothing Then
                        Return False
                    ElseIf col.IsRunTimeColumn Then
                        SetValueByCode = True
                        strText = col.Text
                        SetValueByCode = False
                        col = Nothing
                        Return True
                    Else
                        ' Check box and radio button columns do not return the raw cell text. They
                        ' return the column's CheckBoxValue or UnCheckBoxValue strings instead.
                        If TypeOf col.m_MySalColumn Is CheckBoxColumn OrElse TypeOf col.m_MySalColumn Is RadioButtonColumn Then
                            Try
                                ' The cell of the current row is compared as a string with "True",
                                ' so any other text, including an empty one, counts as unchecked.
                                ' An InvalidCastException falls back to the unchecked value as
                                ' well.
                                If ColumnHandler(CInt(lngColumnNum)).CellText(CurrentRowNum) = "True" Then
                                    strText = col.CheckBoxValue
                                Else
                                    strText = col.UnCheckBoxValue
                                End If
                            Catch ex As InvalidCastException
                                strText = col.UnCheckBoxValue
                            End Try
                        Else
                            strText = col.Text
                        End If
                        col = Nothing
                        Return True
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' lngMaxLength is tested only for zero, which returns 0 and leaves strTitle untouched.
        ''' Otherwise the header text of the column at the handle's queried position is returned,
        ''' with its length measured by Len. A null handle also returns 0.
        ''' </summary>
        Public Function GetColumnTitle(ByVal hCol As SalColumn, ByRef strTitle As String, ByVal lngMaxLength As Long) As Long Implements ISalGrid.GetColumnTitle
            Dim titleLength As Long
            Dim colPos As Integer
            If lngMaxLength = 0 Then
                titleLength = 0
            Else
                If hCol IsNot Nothing Then
                    colPos = CInt(QueryColumnPos(hCol))
                    strTitle = CType(Columns(colPos), IDataGridColumn).HeaderText
                    titleLength = Len(strTitle)
                End If
            End If
            Return titleLength
        End Function

        ''' <summary>
        ''' Valid column numbers run from 1 to Columns.Count - 1. Flag 0 looks the column up by
        ''' index and flag 1 by display position, and any other flag value returns Nothing.
        ''' Exceptions are traced and also give Nothing.
        ''' </summary>
        Public Function GetColumnWindow(ByVal intColumn As Long, ByVal intFlags As Long) As SalColumn Implements ISalGrid.GetColumnWindow
            Dim lastCol As Integer
            Dim noneDisplayed As Boolean
            Dim colIndex As Integer
            Try
                lastCol = Columns.Count - 1
                If intColumn > lastCol OrElse intColumn < 1 Then
                    Return Nothing
                End If
                Select Case intFlags
                    Case 0
                        Return ColumnHandler(intColumn)
                    Case 1
                        noneDisplayed = True
                        ' This loop returns the first column whose DisplayIndex equals intColumn.
                        ' It also records whether any column has a DisplayIndex other than -1.
                        For colIndex = 1 To Columns.Count - 1
                            If Columns(colIndex).DisplayIndex = CInt(intColumn) Then
                                Return ColumnHandler(colIndex)
                            End If
                            If Columns(colIndex).DisplayIndex <> -1 Then
                                noneDisplayed = False
                            End If
                        Next
                        ' When every column has a DisplayIndex of -1, there is no display order to
                        ' match, so the lookup falls back to the plain index.
                        If noneDisplayed Then
                            Return ColumnHandler(intColumn)
                        End If
                End Select
            Catch ex As Exception
                SalTrace.WriteLine("SalChildGrid", "GetColumnWindow", ex.Message, TraceLevel.Error)
            End Try
            Return Nothing
        End Function

        Public Function GetGrid() As SalChildGrid Implements ISalGrid.GetGrid
            Return Me
        End Function

        Public Sub PrintPreview() Implements ISalGrid.PrintPreview
            Preview()
        End Sub

        ''' <summary>
        ''' PrintIt and PrintPreview behave the same way, since both call Preview.
        ''' </summary>
        Public Sub PrintIt() Implements ISalGrid.PrintIt
            Preview()
        End Sub

        ''' <summary>
        ''' New rows are written to the first table of DataTable's DataSet. The row's first field is
        ''' set to 8 before the row is added.
        ''' </summary>
        Public Function InsertRow(ByVal intRow As SalLong) As Long Implements ISalGrid.InsertRow
            Dim result As Long
            Try
                Dim newRow As DataRow
                Dim table As System.Data.DataTable
                Dim bSpecialRow As Boolean
                Dim rowIndex As Integer
                Dim rowsBefore As Integer
                Dim bAppend As Boolean
                Try
                    table = DataTable.DataSet.Tables(0)
                    ' The Finally block clears this flag on every exit path, including the early
                    ' Returns in the validation below.
                    m_blnRowSetContextNoMsg = True
                    bSpecialRow = False
                    rowIndex = CInt(intRow.Value)
                    ' On an empty grid, only 0, 1 and 2147483632 are accepted. Any other value
                    ' sets intRow to -1 and returns 2147483633.
                    If RowCount = 0 Then
                        Select Case rowIndex
                            Case 0, 1, 2147483632
                            Case Else
                                intRow.Value = -1
                                Return 2147483633
                        End Select
                    End If
                    bAppend = False
                    ' 2147483632 appends the row at the end. -2147483632 and -2147423630 also
                    ' insert at RowCount. Values above RowCount + 1 and any other negative value
                    ' return 2147483633.
                    If rowIndex = 2147483632 Then
                        bAppend = True
                        rowIndex = RowCount
                    Else
                        If rowIndex > RowCount + 1 Then
                            result = -1
                            Return 2147483633
                        End If
                        If rowIndex = -2147483632 Then
                            rowIndex = RowCount
                            bSpecialRow = True
                        ElseIf rowIndex = -2147423630 Then
                            rowIndex = RowCount
                            bSpecialRow = True
                        ElseIf rowIndex < 0 Then
                            result = -1
                            Return 2147483633
                        End If
                    End If
                    DataTable.BeginLoadData()
                    newRow = table.NewRow()
                    newRow(0) = 8L
                    rowsBefore = DataTable.Rows.Count
                    If bAppend Then
                        table.Rows.Add(newRow)
                    Else
                        ' DataRowCollection.InsertAt adds the row at the end when the position is
                        ' beyond the row count, so a rowIndex of RowCount + 1 still succeeds.
                        table.Rows.InsertAt(newRow, rowIndex)
                    End If
                    DataTable.EndLoadData()
                    ' This keeps the current row inside the table. For example, with 3 rows and
                    ' rowIndex 4, the row lands at position 3 and CurrentRowNum becomes 3, while 4
                    ' is returned.
                    If rowIndex > rowsBefore Then
                        CurrentRowNum = rowsBefore
                    Else
                        CurrentRowNum = rowIndex
                    End If
                    Return rowIndex
                Catch ex As Exception
                    SalTrace.WriteLine("SalChildGrid", "InsertRow", "Exception occurred: " & ex.Message, TraceLevel.Error)
                    result = 2147483633
                End Try
            Finally
                m_blnRowSetContextNoMsg = False
            End Try
            Return result
        End Function

        ''' <summary>
        ''' CommitEdit finishes any pending cell edit, and the method reports True whatever the
        ''' outcome.
        ''' </summary>
        Public Function KillEdit() As Boolean Implements ISalGrid.KillEdit
            CommitEdit()
            Return True
        End Function

        Public Function KillFocused() As Boolean Implements ISalGrid.KillFocused
            Return True
        End Function

        ''' <summary>
        ''' GetObjectsFromPoint resolves the point to a row and a column. The returned flags start
        ''' at 1 when the row is -1 and at 4 for a data row.
        ''' </summary>
        Public Function ObjectsFromPoint(ByVal intX As Long, ByVal intY As Long, ByRef intRow As SalDecimal, ByRef hCol As ISalWindow, ByRef intFlags As SalDecimal) As Boolean Implements ISalGrid.ObjectsFromPoint
            Dim column As IDataGridColumn
            Dim rowIndex As Integer
            Dim flags As Long = 0
            GetObjectsFromPoint(CDbl(intX), CDbl(intY), rowIndex, column)
            Dim result As Boolean
            If rowIndex = -1 Then
                flags = 1
            Else
                flags = 4
            End If
            intRow = CType(CDec(rowIndex), SalDecimal)
            If column IsNot Nothing Then
                ' A flag column on row -1 adds 256 to the flags, giving 257. On a data row the
                ' flags are replaced by 256. In both cases hCol stays unset.
                If TypeOf column Is FlagColumn Then
                    If rowIndex = -1 Then
                        flags = flags + 256
                    Else
                        flags = 256
                    End If
                    result = True
                Else
                    ' Any other column is matched to its handler by ColumnId, which becomes hCol,
                    ' and 1024 is added to the flags. For example, a data row gives 1028. Only a
                    ' hit on a column makes the result True.
                    For Each colHandler As SalColumn In m_SalColumnHandler
                        If colHandler.m_MySalColumn.ColumnId = column.ColumnId Then
                            hCol = colHandler
                            flags = flags + 1024
                            result = True
                        End If
                    Next
                End If
            End If
            intFlags = CType(CDec(flags), SalDecimal)
            Return result
        End Function

        ''' <summary>
        ''' Pastes tab-separated clipboard text as new rows at the end of the table. Empty or
        ''' missing text returns False.
        ''' </summary>
        Public Function PasteRows() As Boolean Implements ISalGrid.PasteRows
            Dim result As Boolean
            Dim newRow As DataRow
            Dim cells As String()
            Dim lines As String()
            Dim dataObj As System.Windows.IDataObject = Elmerio.TD.Runtime.Wpf.Emulation.Clipboard.GetDataObject()
            Dim colIndex As Integer
            Dim lineIndex As Long
            Dim clipText As String = String.Empty
            Dim line As String
            Try
                If dataObj.GetDataPresent(System.Windows.DataFormats.Text) Then
                    clipText = CStr(dataObj.GetData(System.Windows.DataFormats.Text))
                End If
                If clipText = "" Then
                    Return False
                End If
                ' Lines are split on CR LF and empty lines are skipped. Within a line, cell i goes
                ' to table column i + 1 and is converted according to the type of handler i. For
                ' example, "a<tab>b" fills columns 1 and 2.
                lines = Split(clipText, vbCrLf)
                For lineIndex = 0 To UBound(lines)
                    If lines(lineIndex) <> "" Then
                        newRow = DataTable.NewRow()
                        newRow(0) = 8L
                        line = lines(lineIndex)
                        cells = Split(line, vbTab)
                        For colIndex = 0 To UBound(cells)
                            ' Empty cells become DBNull. Cells whose handler is none of the listed
                            ' types leave their column unset.
                            If cells(colIndex) Is String.Empty OrElse cells(colIndex) = "" Then
                                newRow(colIndex + 1) = DBNull.Value
                            ElseIf TypeOf m_SalColumnHandler(colIndex) Is SalColumnBinary Then
                                newRow(colIndex + 1) = cells(colIndex)
                            ElseIf TypeOf m_SalColumnHandler(colIndex) Is SalColumnDate Then
                                newRow(colIndex + 1) = CDate(cells(colIndex))
                            ElseIf TypeOf m_SalColumnHandler(colIndex) Is SalColumnDecimal Then
                                newRow(colIndex + 1) = CDec(cells(colIndex))
                            ElseIf TypeOf m_SalColumnHandler(colIndex) Is SalColumnLong Then
                                newRow(colIndex + 1) = CLng(cells(colIndex))
                            ElseIf TypeOf m_SalColumnHandler(colIndex) Is SalColumnString Then
                                newRow(colIndex + 1) = cells(colIndex)
                            End If
                        Next
                        DataTable.Rows.Add(newRow)
                        ' Each row is accepted as soon as it is added, so pasted rows are in the
                        ' unchanged state. If a conversion such as CDate throws, the rows already
                        ' added stay and the method returns False.
                        DataTable.AcceptChanges()
                    End If
                Next
                result = True
            Catch ex As Exception
                SalTrace.WriteLine("SalChildGrid", "PasteRows", "Exception occured: " & ex.Message, TraceLevel.Error)
            End Try
            Return result
        End Function

        'Populates the grid with values read from an XML file
        Public Function PopulateFromXML(ByVal file As String, ByVal rootNode As String, ByVal isTableNode As Boolean, ByVal useSchema As Boolean) As Boolean Implements ISalGrid.PopulateFromXML
            Dim failed As Boolean
            Dim numRowsPopulated As Integer
            Dim bCheckBoxFlag As Boolean
            Dim ref As Collection = New Collection()
            Dim sqlstmt As SqlStatement = Nothing
            Dim dr As DataRow
            Dim curRowNo As Integer
            ' The current selection and the parent form's position are captured here so they can
            ' be restored after the reload. When the grid is empty, m_lastSelectedRow is used
            ' instead of SelectedIndex.
            Dim windowPosition As System.Windows.Point = CType(ParentForm, Elmerio.TD.Runtime.Wpf.Emulation.Form).WindowPosition
            If RowCount = 0 Then
                curRowNo = m_lastSelectedRow
            Else
                curRowNo = SelectedIndex
            End If
            Try
                Dim notifyParent As Boolean = False
                ' Lazy population is reset and row-set messages are suppressed for the load. A
                ' grid that was populated before also loses its cell style arrays and column edit
                ' flags.
                m_blnLazyPopulateDone = False
                RowSetContextNoMsg = True
                m_bNotAnUpdate = True
                If bPopulated Then
                    KillCellStyleArrays()
                    ColumnEditFlagDictionary.Clear()
                End If

                ' With no DataTable, the loading is skipped, but the state reset below still runs
                ' and the method returns True with zero rows.
                If Not DataTable Is Nothing Then
                    'data available
                    DataTable.Clear()
                    DataTable.BeginLoadData()
                    dr = DataTable.NewRow

                    FillNormal = True

                    Dim xmlDoc As New XmlDocument
                    ' With no resolver, XmlDocument does not fetch external resources such as DTDs
                    ' while loading.
                    xmlDoc.XmlResolver = Nothing
                    Dim rowFlagMap As IDictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)
                    Dim rowValueMap As IDictionary(Of Integer, Object()) = New Dictionary(Of Integer, Object())

                    xmlDoc.Load(file)

                    ' The root is the document's last top-level node. Rows are its direct children
                    ' named "row" when isTableNode is set, and otherwise children named rootNode,
                    ' matched by exact name.
                    Dim rootNodeE As XmlNode = xmlDoc.LastChild
                    Dim rowList As List(Of XmlNode)
                    If isTableNode Then
                        rowList = SelectNodes(rootNodeE, "row")
                    Else
                        rowList = SelectNodes(rootNodeE, rootNode)
                    End If


                    ' The text after the first colon of the root's xmlns attribute names a schema
                    ' file, resolved against the XML file's folder. For example, dir\a.xml with
                    ' xmlns "x:s.xsd" gives dir\s.xsd. With no colon, the load stops and returns
                    ' False.
                    If useSchema Then
                        Dim schemaAttr As XmlAttribute = rootNodeE.Attributes.Item("xmlns")
                        If schemaAttr.Value Is Nothing Then
                            Return False
                        End If

                        Dim schema As String = schemaAttr.Value
                        Dim indexOfSplit As Integer = schema.IndexOf(":")
                        If indexOfSplit = -1 Then
                            DataTable.EndLoadData()
                            RowSetContextNoMsg = False
                            m_bNotAnUpdate = False
                            Return False
                        End If

                        Dim schemaFile As String
                        Dim lastFileSep As Integer = file.LastIndexOf("\")
                        If lastFileSep = -1 Then
                            schemaFile = schema.Substring(indexOfSplit + 1)
                        Else
                            schemaFile = file.Substring(0, lastFileSep) & "\" & schema.Substring(indexOfSplit + 1)
                        End If
                        ' A schema that fails to load only shows an error, and the rows are still
                        ' read.
                        If (Not SetFromXMLSchema(schemaFile)) Then
                            Elmerio.TD.Runtime.Flat.Sal.ShowError("Schema file" + schemaFile + " could not be opened ", "Team Developer")
                        End If
                    End If

                    'Have to deal with Grid without Column Names
                    Dim rowNumStr As String
                    Dim rowFlagStr As String
                    Dim rowNum As Integer
                    Dim flag As Integer

                    For Each rowN As XmlNode In rowList
                        rowNumStr = GetAttribute(rowN, "rowNumber")
                        rowFlagStr = GetAttribute(rowN, "rowFlags")

                        ' Every row element needs an integer rowNumber attribute, otherwise
                        ' Integer.Parse throws and the load returns False. rowFlags is optional
                        ' and defaults to 0. A repeated rowNumber replaces the earlier values and
                        ' flag.
                        rowNum = Integer.Parse(rowNumStr)

                        If rowFlagStr = String.Empty Then
                            flag = 0
                        Else
                            flag = Integer.Parse(rowFlagStr)
                        End If

                        ' Each row gets an array of m_intNumColumns cells. A cell is placed either
                        ' by its colID attribute or by matching its element name to a DataTable
                        ' column name. Unmatched names are ignored, and a colID out of range
                        ' throws.
                        Dim values As String() = New String(m_intNumColumns - 1) {}
                        rowValueMap.Item(rowNum) = values
                        rowFlagMap(rowNum) = flag

                        Dim colIndexStr As String
                        Dim colName As String
                        Dim colIndex As Integer
                        For Each col As XmlNode In rowN.ChildNodes
                            colName = col.Name
                            colIndexStr = GetAttribute(col, "colID")

                            If String.IsNullOrEmpty(colIndexStr) Then
                                ' For ColName
                                For i As Integer = 0 To DataTable.Columns.Count - 1
                                    If DataTable.Columns(i).ColumnName = colName Then
                                        values(i) = col.InnerText
                                        Exit For
                                    End If
                                Next
                            Else
                                'For ColId
                                colIndex = Integer.Parse(colIndexStr)
                                values(colIndex) = col.InnerText
                            End If
                        Next
                    Next

                    Dim keys As List(Of Integer) = New List(Of Integer)

                    keys.AddRange(rowValueMap.Keys)

                    Dim arr As Integer() = keys.ToArray()

                    ' Rows are loaded in ascending rowNumber order whatever their order in the
                    ' document. For example, numbers 5, 2 and 9 load as 2, 5 and 9.
                    Array.Sort(Of Integer)(arr)

                    For Each nextRow As Integer In arr
                        Dim values As Object() = rowValueMap.Item(nextRow)

                        If bCheckBoxFlag Then
                            ProcessCheckboxValues(values, ref)
                        End If

                        ' LoadDataRow adds the row, or updates one that matches the table's
                        ' primary key, and AcceptChanges after the loop commits all of them. Flags
                        ' go to the index equal to rowNumber, which matches the loaded position
                        ' only when numbers run 0, 1, 2 and so on.
                        DataTable.LoadDataRow(values, False)
                        SetRowFlags(nextRow, rowFlagMap(nextRow), True)

                        'fire the fetch row event
                        If m_bFetchRowDoneMode Then
                            ' Both notifications carry, as lParam, the zero-based count of rows
                            ' loaded before this one.
                            SalWindows.SendMsg(Me, SalWindows.SAM_FetchRowDone, 0, numRowsPopulated)
                        End If

                        SalWindows.SendMsg(Me, SalWindows.SAM_XMLRowDone, 0, numRowsPopulated)
                        numRowsPopulated += 1
                    Next

                    DataTable.EndLoadData()
                    DataTable.AcceptChanges()
                    rowValueMap = Nothing
                    rowFlagMap = Nothing
                End If
                ' After loading, the row count is stored, row 0 becomes current, messages are
                ' re-enabled and the grid is marked populated.
                m_numRowsPopulated = numRowsPopulated
                sqlstmt = Nothing

                m_bNotAnUpdate = False
                CurrentRowNum = 0
                RowSetContextNoMsg = False
                If notifyParent Then
                    SalWindows.SendMsg(Me, SalWindows.SAM_FetchDone, 0, 0)
                End If
                bPopulated = True
                ' The earlier selection and window position are restored only when that row still
                ' exists after the reload.
                If curRowNo >= 0 AndAlso curRowNo < RowCount Then
                    SelectedIndex = curRowNo
                    CType(ParentForm, Elmerio.TD.Runtime.Wpf.Emulation.Form).WindowPosition = windowPosition
                End If
                ' This value is True when the load completes and False when an exception is
                ' caught, and it is what the method returns.
                failed = True
            Catch ex As Exception
                SalTrace.WriteLine("SalChildGrid", "PopulateFromXml", "Exception occured: " & ex.Message, TraceLevel.Error)
                failed = False
                RowSetContextNoMsg = False
                m_bNotAnUpdate = False
            End Try
            Return failed
        End Function

        ''' <summary>
        ''' Only direct children are searched, in document order, by exact Name match including any
        ''' prefix. No XPath is involved.
        ''' </summary>
        Private Function SelectNodes(ByVal node As XmlNode, ByVal name As String) As List(Of XmlNode)
            Dim lst As List(Of XmlNode) = New List(Of XmlNode)
            For Each n As XmlNode In node.ChildNodes
                If n.Name = name Then
                    lst.Add(n)
                End If
            Next
            Return lst
        End Function

        ''' <summary>
        ''' A missing attribute gives an empty string. node must be an element, because
        ''' XmlNode.Attributes is Nothing for other node kinds.
        ''' </summary>
        Private Function GetAttribute(ByVal node As XmlNode, ByVal name As String) As String
            Dim a As XmlAttribute = node.Attributes.Item(name)
            If a Is Nothing Then
                Return String.Empty
            Else
                Return a.Value
            End If
        End Function

        ''' <summary>
        ''' Returns the first direct child with the exact name, or Nothing when there is none.
        ''' </summary>
        Private Function SelectSingleNode(ByVal node As XmlNode, ByVal name As String) As XmlNode
            For Each n As XmlNode In node.ChildNodes
                If n.Name = name Then
                    Return n
                End If
            Next
            Return Nothing
        End Function
#End Region 'ISalGrid Members

    End Class

End Namespace
