' Gives a grid control name and index access to its columns, column aggregates, column creation
' and removal at run time, and row-by-row database operations. Each data column has a SalColumn
' wrapper in m_SalColumnHandler. Grid position 0 is the row header column, so the wrapper for grid
' position n sits in slot n - 1, and m_intNumColumns counts the slots plus one. The aggregate and
' database methods pick rows by their flags and make each picked row current through CurrentRowNum
' before reading values or executing a statement. A statement runs through a SalContext built on
' this grid.
Imports Elmerio.TD.Runtime.Wpf.Emulation

Imports Elmerio.TD.Runtime.Flat
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Common
Imports System.Reflection

Imports GridView = Telerik.Windows.Controls.GridView
Imports Data = Telerik.Windows.Data
Imports Controls = Telerik.Windows.Controls
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports System.Windows.Threading
Imports System.Windows
Imports Elmerio.TD.Runtime.NumberDate.Conversion
Imports Elmerio.TD.Runtime.Wpf.Emulation.Funcs
Imports Elmerio.TD.Runtime.Wpf.Emulation.Extensions
Imports NamingConventions = Elmerio.TD.Runtime.WindowControls.WindowExtensions.NamingConventions

Namespace Windows
    Partial Public Class SalChildGrid
        Inherits Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.ExtendedDataGrid
        Implements IMessageable, ISalParentWindow, ISalGrid, Elmerio.TD.Runtime.SalSystem.IVarLookupTopLevel, ISalDragDrop
        ''' <summary>
        ''' Compares names without regard to case against each grid column's BindingPath, casting
        ''' every grid column to IDataGridColumn. A match at grid position i is returned through
        ''' ColumnHandler(i), which reads slot i - 1. A match at position 0, the row header,
        ''' therefore gives Nothing.
        ''' </summary>
        Public Function Column(ByVal strColumnName As String) As Elmerio.TD.Runtime.Windows.SalColumn Implements ISalGrid.Column
            Dim i As Integer
            For i = 0 To Me.Columns.Count - 1
                If UCase(strColumnName) = UCase(CType(Me.Columns(i), Elmerio.TD.Common.IDataGridColumn).BindingPath) Then
                    m_intColIndex = i
                    Return ColumnHandler(i)
                End If
            Next i
            ' When no binding path matches, Nothing is returned and m_intColIndex is left as it
            ' was.
            Return Nothing
        End Function
        ''' <summary>
        ''' Each typed accessor calls Column twice and casts the wrapper with CType. If the name
        ''' matches a wrapper of another class, the cast throws InvalidCastException rather than
        ''' returning Nothing.
        ''' </summary>
        Public Function ColumnDate(ByVal strColumnName As String) As Elmerio.TD.Runtime.Windows.SalColumnDate Implements ISalGrid.ColumnDate
            If Not Column(strColumnName) Is Nothing Then
                Return CType(Column(strColumnName), SalColumnDate)
            Else
                Return Nothing
            End If
        End Function
        Public Function ColumnDecimal(ByVal strColumnName As String) As Elmerio.TD.Runtime.Windows.SalColumnDecimal Implements ISalGrid.ColumnDecimal

            If Not Column(strColumnName) Is Nothing Then
                Return CType(Column(strColumnName), SalColumnDecimal)
            Else
                Return Nothing
            End If
        End Function
        Public Function ColumnLong(ByVal strColumnName As String) As Elmerio.TD.Runtime.Windows.SalColumnLong Implements ISalGrid.ColumnLong
            If Not Column(strColumnName) Is Nothing Then
                Return CType(Column(strColumnName), SalColumnLong)
            Else
                Return Nothing
            End If
        End Function
        Public Function ColumnString(ByVal strColumnName As String) As Elmerio.TD.Runtime.Windows.SalColumnString Implements ISalGrid.ColumnString
            If Not Column(strColumnName) Is Nothing Then
                Return CType(Column(strColumnName), SalColumnString)
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' A flag argument of 0 turns that filter off. Only rows with all of intFlagsOn and none of
        ''' intFlagsOff are counted. For example, with no filters, values "4", "x" and 8 give a
        ''' total of 12 over a count of 3, so the result is 4. The unparsable string is counted but
        ''' adds nothing.
        ''' </summary>
        Public Function ColumnAverage(ByVal intColumn As Long, ByVal intFlagsOn As Long, ByVal intFlagsOff As Long) As Decimal Implements ISalGrid.ColumnAverage
            Dim Counter As Long = 0
            Dim decTotal As Decimal
            ' The current row and validation state are saved here because the loop changes both;
            ' they are put back after the loop.
            Dim lngCurrRow As Long = CurrentRowNum
            Dim bIsValidating = m_bIsValidating
            Dim intRow As Integer

            Dim strVal As Object, decVal As Decimal
            For intRow = 0 To CInt(Me.RowCount - 1)


                If (intFlagsOn = 0 OrElse Me.RowHasFlags(intRow, intFlagsOn)) AndAlso (intFlagsOff = 0 OrElse Me.RowDoesNotHaveFlags(intRow, intFlagsOff)) Then
                    CurrentRowNum = intRow
                    Counter += 1
                    ' While validating, m_bIsValidating stays true only for the row that was
                    ' current on entry. Every other visited row is read with it false.
                    If bIsValidating Then
                        If CurrentRowNum = lngCurrRow Then
                            m_bIsValidating = True
                        Else
                            m_bIsValidating = False
                        End If
                    End If

                    ' Values read as strings are parsed with Decimal.TryParse. Any other value
                    ' goes through CDec, which throws on a value it cannot convert, and that
                    ' exception is not caught here.
                    strVal = ColumnHandler(intColumn)(intRow)
                    If TypeOf strVal Is String Then
                        If Decimal.TryParse(CStr(strVal), decVal) Then
                            decTotal += decVal
                        End If
                    Else
                        decVal = CDec(ColumnHandler(intColumn)(intRow))
                        decTotal += decVal
                    End If
                End If
            Next intRow
            CurrentRowNum = CInt(lngCurrRow)
            m_bIsValidating = bIsValidating

            ' With no matching rows the result is 0 rather than a division by zero.
            If Not Counter = 0L Then
                Return decTotal / Counter
            Else
                Return 0
            End If
        End Function
        ''' <summary>
        ''' Default one-based index over the data columns. The valid range is 1 to Columns.Count -
        ''' 1, because grid position 0 is the row header. For example, with 4 grid columns, indexes
        ''' 1 to 3 return slots 0 to 2, while 0 or 4 return Nothing. A successful get also stores
        ''' the slot in m_intColIndex.
        ''' </summary>
        Default Public Property ColumnHandler(ByVal lngColumn As Long) As Elmerio.TD.Runtime.Windows.SalColumn Implements ISalGrid.ColumnHandler
            Get
                If lngColumn > 0 AndAlso lngColumn < Me.Columns.Count Then
                    m_intColIndex = CInt(lngColumn) - 1
                    Return Me.m_SalColumnHandler(m_intColIndex)
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal Value As Elmerio.TD.Runtime.Windows.SalColumn)
                ' The setter ignores lngColumn and places the wrapper by its own ColumnIndex, in
                ' slot ColumnIndex - 1.
                Dim selectIndex As Integer = Value.ColumnIndex - 1

                Me.m_SalColumnHandler(selectIndex) = Value
            End Set
        End Property
        ''' <summary>
        ''' Sums only when the wrapper reports data type 3; for any other type the result is 0. Row
        ''' values come straight from DataTable column intColumn, unlike ColumnHandler, which
        ''' subtracts one. An index out of range leaves hCol as Nothing, and the outer handler
        ''' traces the error and returns the total reached so far. Unlike ColumnAverage,
        ''' CurrentRowNum is not moved.
        ''' </summary>
        Public Function ColumnSum(ByVal intColumn As Long, ByVal intFlagsOn As Long, ByVal intFlagsOff As Long) As Decimal Implements ISalGrid.ColumnSum
            Dim intRow As Integer
            Dim decTotal As Decimal
            Dim decValue As Decimal
            Try

                Dim hCol As SalColumn
                hCol = ColumnHandler(intColumn)
                Dim colType As Long = hCol.DataType
                If colType = 3 Then
                    For intRow = 0 To CInt(Me.RowCount - 1)
                        If (intFlagsOn = 0 OrElse Me.RowHasFlags(intRow, intFlagsOn)) AndAlso (intFlagsOff = 0 OrElse Me.RowDoesNotHaveFlags(intRow, intFlagsOff)) Then
                            Try
                                ' Resetting to 0 before each read means a row whose value fails to
                                ' convert, such as DBNull, adds 0 instead of repeating the last
                                ' value.
                                decValue = 0
                                ' While the current row is being validated, its value is taken
                                ' from the decimal or long wrapper rather than from the DataTable.
                                ' Other wrapper classes fall back to the table.
                                If m_bIsValidating AndAlso CurrentRowNum = intRow Then
                                    If TypeOf (ColumnHandler(intColumn)) Is SalColumnDecimal Then
                                        decValue = CType(ColumnHandler(intColumn), SalColumnDecimal).Value

                                    ElseIf TypeOf (ColumnHandler(intColumn)) Is SalColumnLong Then
                                        decValue = Convert.ToDecimal(CType(ColumnHandler(intColumn), SalColumnLong).Value)

                                    Else
                                        decValue = CDec(DataTable.Rows(intRow)(CInt(intColumn)))
                                    End If
                                Else
                                    decValue = CDec(DataTable.Rows(intRow)(CInt(intColumn)))
                                End If
                            Catch ex As Exception

                            End Try
                            decTotal = decTotal + decValue
                        End If
                    Next intRow
                End If
            Catch ex As Exception
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalGrid", "ColumnSum", "Exception occured: " & ex.Message, TraceLevel.Error)

            End Try
            Return decTotal
        End Function
        ''' <summary>
        ''' Builds tab-separated text from grid positions 1 onward for each row that passes the flag
        ''' filters, one line per row. Each copied row is made current in turn. The clipboard is set
        ''' and True returned only when at least one row produced text.
        ''' </summary>
        Public Function CopyRows(ByVal intFlagsOn As Long, ByVal intFlagsOff As Long) As Boolean Implements ISalGrid.CopyRows
            Dim intCol As Integer
            Dim intRow As Integer
            Dim strText As String
            Dim intOriginalRowNum As Long = CurrentRowNum

            Dim lngNumColumns As Integer = Me.Columns.Count
            strText = ""
            For intRow = 0 To CInt(Me.RowCount - 1)
                If (intFlagsOn = 0 OrElse Me.RowHasFlags(intRow, intFlagsOn)) AndAlso (intFlagsOff = 0 OrElse Me.RowDoesNotHaveFlags(intRow, intFlagsOff)) Then
                    CurrentRowNum = intRow

                    For intCol = 1 To lngNumColumns - 1
                        strText = strText & (ColumnHandler(intCol)).CellText(intRow)
                        ' The last column, lngNumColumns - 1, gets no tab after it. With two data
                        ' columns a line is "a", tab, "b", CR, LF.
                        If intCol < lngNumColumns - 1 Then
                            strText = strText & vbTab
                        End If
                    Next intCol
                    strText = strText & vbCrLf
                End If
            Next intRow
            If strText <> "" Then
                Elmerio.TD.Runtime.Wpf.Emulation.Clipboard.SetDataObject(strText)
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Forwards to CreateColumnEx with data type 5 and with the title and maximum length in
        ''' swapped argument positions. The column is created only if 5 equals one of the three type
        ''' constants CreateColumnEx accepts; otherwise the result is 0.
        ''' </summary>
        Public Function CreateColumn(ByVal intColumnPos As Long, ByVal intDispWidth As Decimal, ByVal intMaxChars As Long, ByVal strTitle As String) As Long Implements ISalGrid.CreateColumn


            Return CreateColumnEx(intColumnPos, intDispWidth, strTitle, intMaxChars, 5)
        End Function
        ''' <summary>
        ''' Accepts only DT_String, DT_Number and DT_DateTime, returning 0 for any other type. It
        ''' adds a String DataTable column whatever the type, creates the matching wrapper and
        ''' appends it to m_SalColumnHandler. The result is the wrapper's one-based handler index.
        ''' Exceptions are traced, and the function then returns its default of 0.
        ''' </summary>
        Public Function CreateColumnEx(ByVal intColumnPos As Long, ByVal intDispWidth As Decimal, ByVal strTitle As String, ByVal intMaxChars As Long, ByVal nDataType As Long) As Long Implements ISalGrid.CreateColumnEx
            Dim g As Integer
            Dim iCount As Integer
            Dim NewDataColumn As New System.Data.DataColumn
            Dim strColName, strNewColName As String
            Dim hSalColumn As SalColumn
            Try
                If nDataType <> SalWindows.DT_String AndAlso nDataType <> SalWindows.DT_Number AndAlso nDataType <> SalWindows.DT_DateTime Then
                    CreateColumnEx = 0
                    Exit Function
                End If

                'Add a identical underlying datacolumn
                'create a name. no spaces, just underscores.
                'this field does not exist in the datatable, create one
                iCount = DataTable.Columns.Count
                ' An empty title gives "Column" followed by the current DataTable column count.
                ' Otherwise the title has its spaces removed, so "Total Cost" becomes "TotalCost".
                If strTitle = String.Empty Then
                    strNewColName = "Column" & iCount.ToString
                Else
                    strNewColName = strTitle.Replace(" ", "")
                End If


                ' Only the first duplicate is handled, by appending the column count, and the new
                ' name is not checked again. For example, "TotalCost" in a table of 5 columns
                ' becomes "TotalCost5". The caption and header then use the stripped title
                ' "TotalCost".
                For g = 0 To (iCount - 1)
                    strColName = DataTable.Columns(g).ColumnName
                    If strColName = strNewColName Then
                        strTitle = strNewColName
                        strNewColName = strNewColName & iCount.ToString
                        Exit For
                    End If
                Next
                NewDataColumn.ColumnName = strNewColName
                NewDataColumn.Caption = strNewColName
                NewDataColumn.DataType = GetType(String)
                NewDataColumn.Caption = strTitle
                NewDataColumn.AllowDBNull = True
                ' A maximum of 0 maps to MaxLength -1, which DataColumn treats as no limit.
                If intMaxChars = 0 Then
                    NewDataColumn.MaxLength = -1
                Else
                    NewDataColumn.MaxLength = CInt(intMaxChars)
                End If
                DataTable.Columns.Add(NewDataColumn)



                iCount = Me.Columns.Count
                NewDataColumn = Nothing
                ' A count of 0 is first raised to 1 to account for the row header position, then
                ' incremented for the new column. On an empty grid the count goes 0, 1, 2, the
                ' array becomes 0 To 0, the wrapper goes in slot 0, and 1 is returned, matching
                ' ColumnHandler(1).
                If m_intNumColumns = 0 Then
                    m_intNumColumns = 1
                End If
                m_intNumColumns = m_intNumColumns + 1
                Select Case nDataType
                    Case SalWindows.DT_String
                        ' The wrapper receives the grid column count read after the DataTable
                        ' column was added.
                        hSalColumn = New SalColumnString(Me, iCount)
                    Case SalWindows.DT_Number
                        hSalColumn = New SalColumnDecimal(Me, iCount)
                    Case SalWindows.DT_DateTime
                        hSalColumn = New SalColumnDate(Me, iCount)
                End Select
                hSalColumn.IsRunTimeColumn = True
                hSalColumn.SetColumnWidth(intDispWidth)
                hSalColumn.m_MySalColumn.HeaderText = strTitle
                ReDim Preserve m_SalColumnHandler(0 To m_intNumColumns - 2)
                m_SalColumnHandler(m_intNumColumns - 2) = hSalColumn
                m_bColChangedByCode = True
                m_bColChangedByCode = False
                ' The requested position is applied only through DisplayIndex, after the wrapper
                ' is stored. The wrapper's slot in the array is always the last one.
                hSalColumn.m_MySalColumn.DisplayIndex = CInt(intColumnPos)
                CreateColumnEx = m_intNumColumns - 1
            Catch ex As Exception
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalGrid", "CreateColumn", "Exception occured: " & ex.Message, TraceLevel.Error)
                m_bColChangedByCode = False
            End Try
        End Function
        ''' <summary>
        ''' Resolves a class by name with Sal.GetFunctionalClassType. Nothing is returned unless the
        ''' class exists and derives from SalColumn. The class must expose a public instance method
        ''' "SAL$InitializeColumn" and a constructor taking the grid and a column index, or an
        ''' exception is thrown.
        ''' </summary>
        Public Function CreateColumnFromClass(ByVal strClassName As String, ByVal colPos As Integer) As ISalWindow Implements ISalGrid.CreateColumnFromClass
            Dim colDataType As Type
            Dim myColumn As IDataGridColumn
            Dim colClassType As Type = Elmerio.TD.Runtime.Flat.Sal.GetFunctionalClassType(strClassName)

            If Not colClassType Is Nothing Then
                If GetType(SalColumn).IsAssignableFrom(colClassType) Then
                    'Get the InitializeColumn function
                    Dim initColumnFunction As System.Reflection.MethodInfo
                    initColumnFunction = colClassType.GetMethod("SAL$InitializeColumn", BindingFlags.Public Or BindingFlags.Instance)
                    If initColumnFunction Is Nothing Then
                        Throw New Exception("InitializeColumn function not defined")
                    End If
                    'Create an on-the-fly column, based on the cellType property, if specified.
                    Dim cellAttribute As ColumnCellTypeAttribute() = colClassType.GetCustomAttributes(GetType(ColumnCellTypeAttribute), False)

                    ' The first ColumnCellTypeAttribute is read without a length check, so a class
                    ' without the attribute throws here.
                    Dim cellType As String = cellAttribute(0).CellType
                    Select Case cellType
                        Case "Standard"
                            myColumn = New Wpf.Emulation.DataGrid.TextColumn()
                        Case "Drop Down List"
                            myColumn = New Wpf.Emulation.DataGrid.DropDownColumn()
                        Case "Popup Edit"
                            myColumn = New Wpf.Emulation.DataGrid.PopupEditColumn()
                        Case "Check Box"
                            myColumn = New Wpf.Emulation.DataGrid.CheckBoxColumn()
                        ' "Check Box" and "Checkbox Title" both produce a check box column.
                        Case "Checkbox Title"
                            myColumn = New Wpf.Emulation.DataGrid.CheckBoxColumn()
                        Case "Radio Button"
                            myColumn = New Wpf.Emulation.DataGrid.RadioButtonColumn()
                        Case "Date Time"
                            myColumn = New Wpf.Emulation.DataGrid.DateTimeColumn()
                        Case Else
                            ' No cell type, or one without its own case, gives a standard column.
                            myColumn = New Wpf.Emulation.DataGrid.TextColumn()
                    End Select

                    ' Each DataTable column equal to the current name appends the table's column
                    ' count, and later columns are compared against the lengthened name. In a
                    ' 3-column table holding "New Column", the name becomes "New Column3".
                    Dim colName As String = "New Column"

                    For Each col As System.Data.DataColumn In DataTable.Columns
                        Dim colHeader As String = col.ColumnName
                        If colHeader = colName Then
                            colName &= DataTable.Columns.Count
                        End If
                    Next

                    myColumn.HeaderText = colName
                    myColumn.BindingPath = colName
                    Dim newDataColumn As New System.Data.DataColumn
                    newDataColumn.ColumnName = colName
                    newDataColumn.Caption = colName
                    newDataColumn.AllowDBNull = True

                    ' The first matching base class decides the DataTable type, tested in the
                    ' order string, binary, date, decimal, long.
                    If GetType(SalColumnString).IsAssignableFrom(colClassType) Then
                        colDataType = GetType(String)
                    ElseIf GetType(SalColumnBinary).IsAssignableFrom(colClassType) Then
                        colDataType = GetType(Byte())
                    ElseIf GetType(SalColumnDate).IsAssignableFrom(colClassType) Then
                        colDataType = GetType(Date)
                    ElseIf GetType(SalColumnDecimal).IsAssignableFrom(colClassType) Then
                        colDataType = GetType(Decimal)
                    ElseIf GetType(SalColumnLong).IsAssignableFrom(colClassType) Then
                        colDataType = GetType(Long)
                    End If

                    newDataColumn.DataType = colDataType
                    ' A negative position means after the last existing grid column.
                    If colPos < 0 Then
                        colPos = Columns.Count
                    End If

                    DataTable.Columns.Add(newDataColumn)
                    Columns.Add(myColumn)

                    'Create an instance of the column class.
                    Dim colArguments(1) As Object
                    colArguments(0) = Me
                    ' The wrapper is built with this grid and the position of the grid column just
                    ' appended.
                    colArguments(1) = Columns.Count - 1

                    Dim hSalColumn As SalColumn = Activator.CreateInstance(colClassType, colArguments)

                    'Call the InitializeColumn routine for the column.
                    initColumnFunction.Invoke(hSalColumn, Nothing)
                    ' InitializeColumn runs before the display position is set. Then the wrapper
                    ' is appended to the handler array with the same count bookkeeping as
                    ' CreateColumnEx.
                    hSalColumn.m_MySalColumn.DisplayIndex = colPos


                    If m_intNumColumns = 0 Then m_intNumColumns = 1
                    m_intNumColumns += 1
                    ReDim Preserve m_SalColumnHandler(0 To m_intNumColumns - 2)
                    m_SalColumnHandler(m_intNumColumns - 2) = hSalColumn
                    Return hSalColumn
                End If
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Configures grid position 0, which is cast to FlagColumn, from flag bits. It is shown
        ''' with the given width only when bit 8 is set and intWidth is positive; otherwise it is
        ''' hidden. Bit 1 switches header icons on or off. Bit 32 can turn row sizing on but never
        ''' off. The grid is rebound afterwards, and the result is always True.
        ''' </summary>
        Public Function DefineRowHeader(ByVal strTitle As String, ByVal intWidth As Long, ByVal intFlags As Long, ByVal hCol As SalColumn) As Boolean Implements ISalGrid.DefineRowHeader
            Dim bWidthSet As Boolean
            RowHeaderFlags = CInt(intFlags)
            If (intFlags And 8) <> 0 Then
                If intWidth > 0 Then
                    Me.Columns.Item(0).IsVisible = True
                    CType(Me.Columns(0), IDataGridColumn).ColumnWidth = intWidth
                    bWidthSet = True
                End If

            End If


            If (intFlags And 1) <> 0 Then
                CType(Me.Columns(0), Wpf.Emulation.DataGrid.FlagColumn).ShowHeaderIcons = True
            Else
                CType(Me.Columns(0), Wpf.Emulation.DataGrid.FlagColumn).ShowHeaderIcons = False
            End If

            If (intFlags And 32) <> 0 Then
                Me.AllowRowSizing = True
            End If

            If (Not bWidthSet) Then
                Me.Columns.Item(0).IsVisible = False
            End If
            ' With a column given, the header mirrors that column's ColumnIndex. Without one, the
            ' mirror is cleared with -1.
            If (Not hCol Is Nothing) Then
                m_colRowHeader = hCol
                CType(Me.Columns(0), Wpf.Emulation.DataGrid.FlagColumn).MirrorColumn = hCol.ColumnIndex
            Else
                m_colRowHeader = Nothing
                CType(Me.Columns(0), Wpf.Emulation.DataGrid.FlagColumn).MirrorColumn = -1
            End If
            Me.Columns.Item(0).Header = strTitle
            Me.Rebind()
            DefineRowHeader = True
        End Function
        Public Function DefineSplitWindow(ByVal rowsInLowerHalf As Long, ByVal bDragAdjust As Boolean) As Boolean Implements ISalGrid.DefineSplitWindow
            Return False
        End Function
        ''' <summary>
        ''' The index is checked against DataTable.Rows.Count but applied to DataTable.DefaultView,
        ''' so it addresses the row in view order. AcceptChanges removes the deleted row from the
        ''' table instead of leaving it in the Deleted state.
        ''' </summary>
        Public Function DeleteRow(ByVal intRow As Elmerio.TD.Runtime.SalSystem.SalLong, ByVal intFlag As Long) As Boolean Implements ISalGrid.DeleteRow
            Dim lngCurrentRow As Integer = CInt(intRow.Value)
            If lngCurrentRow >= 0 AndAlso lngCurrentRow < DataTable.Rows.Count Then
                DataTable.DefaultView.Item(lngCurrentRow).Delete()
                DataTable.AcceptChanges()
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' For each row with flag 2, the row is made current, the statement is executed, and the
        ''' row is removed from the selection and from the DataTable. The first failed statement
        ''' returns False, and rows deleted before it stay deleted.
        ''' </summary>
        Public Function DeleteSelected(ByVal objDBHandle As Elmerio.TD.Runtime.Database.SqlHandle) As Boolean Implements ISalGrid.DeleteSelected

            Dim lngCurr As Integer
            Dim i As Integer
            Dim lngRowCount As Integer
            Dim lngCurrRow As Integer = Me.SelectedIndex
            Dim objContext As SalContext
            i = 0
            lngRowCount = 0
            lngCurr = Me.CurrentRowNum
            lngRowCount = RowCount
            objContext = New SalContext(Me)
            While (i < lngRowCount)
                If CBool(Me.RowHasFlags(i, 2)) Then
                    CurrentRowNum = i
                    If Not (objDBHandle.Execute(objContext)) Then
                        Return False
                    End If
                    RemoveSelectedIndex(i)

                    DataTable.Rows.RemoveAt(i)
                    DataTable.AcceptChanges()
                    ' Stepping back and shrinking the local count makes the next pass test the row
                    ' that moved into this index.
                    i -= 1
                    lngRowCount -= 1
                End If
                i = i + 1
            End While

            ' The previous current row is restored, clamped to the new last row. For example, with
            ' 5 rows, current row 4, and rows 1 and 3 deleted, the current row becomes 2.
            If lngCurr >= RowCount Then
                CurrentRowNum = RowCount - 1
            Else
                CurrentRowNum = lngCurr
            End If
            SetFocusRow(CurrentRowNum)
            Return True
        End Function

        ''' <summary>
        ''' If any stored wrapper is not a run-time column, the method returns False before removing
        ''' anything. Otherwise, it walks indexes from the highest grid position down to 0 and uses
        ''' each as a handler slot. Each run-time wrapper found has its grid column and DataTable
        ''' column removed at its ColumnIndex.
        ''' </summary>
        Public Function DestroyColumns() As Boolean Implements ISalGrid.DestroyColumns

            Dim lngCurrentColumn As Integer
            Dim lngColumnIndex As Integer

            ' If the column is permanent,
            ' DestroyColumn will not delete it
            For lngCurrentColumn = 0 To UBound(m_SalColumnHandler)
                If (Not m_SalColumnHandler(lngCurrentColumn) Is Nothing) Then
                    If (Not m_SalColumnHandler(lngCurrentColumn).IsRunTimeColumn) Then
                        Return False
                    End If
                End If
            Next lngCurrentColumn

            Dim lngNumOfCols As Integer = Me.Columns.Count() - 1

            ' With only one grid column, the row header, nothing is removed, but the handler array
            ' is still emptied.
            If lngNumOfCols > 0 Then
                For lngCurrentColumn = lngNumOfCols To 0 Step -1

                    If lngCurrentColumn <= UBound(m_SalColumnHandler) Then
                        If (Not m_SalColumnHandler(lngCurrentColumn) Is Nothing) Then
                            If m_SalColumnHandler(lngCurrentColumn).IsRunTimeColumn Then
                                lngColumnIndex = m_SalColumnHandler(lngCurrentColumn).ColumnIndex()
                                Me.Columns.RemoveAt(lngColumnIndex)

                                Me.DataTable.Columns.RemoveAt(lngColumnIndex)
                                Me.DataTable.AcceptChanges()
                                DestroyColumns = True
                            End If
                        End If
                    End If
                Next lngCurrentColumn
            End If

            ' ReDim with an upper bound of -1 leaves an empty handler array, and the count is
            ' reset to the remaining grid columns.
            m_intNumColumns = Me.Columns.Count()
            ReDim m_SalColumnHandler(-1)
            Return True
        End Function
        Public Function DoDeletes(ByVal objDBHandle As Elmerio.TD.Runtime.Database.SqlHandle, ByVal intFlagOn As Long) As Boolean Implements ISalGrid.DoDeletes

            Dim lngCurr As Long
            Dim i As Long
            Dim lngRowCount As Long
            Dim objContext As SalContext
            Dim dtTable = DataTable

            ' Only flag values 32 and 2 are accepted; any other value returns False without
            ' executing anything.
            If intFlagOn <> 32 AndAlso intFlagOn <> 2 Then Return False

            i = 0
            lngRowCount = 0
            lngCurr = Me.CurrentRowNum
            objContext = New SalContext(Me)
            ' RowCount is re-read on every pass, and after a removal the index steps back so the
            ' row that moved up is tested. A failed statement returns False at once, and rows
            ' removed before it stay removed.
            While (i < RowCount)
                If Me.RowHasFlags(CInt(i), intFlagOn) Then
                    CurrentRowNum = CInt(i)
                    If Not (objDBHandle.Execute(objContext)) Then
                        Return False
                    End If
                    dtTable.Rows.RemoveAt(CInt(i))
                    i -= 1
                End If
                i = i + 1
            End While
            SetFocusRow(CurrentRowNum)
            Return True
        End Function
        ''' <summary>
        ''' Executes the statement for each row with flag 8, in row order, with that row current.
        ''' The first failure shows an error and returns False. Rows already handled keep their
        ''' results and, when bClearFlag is set, have flag 8 cleared.
        ''' </summary>
        Public Function DoInserts(ByVal objDBHandle As Elmerio.TD.Runtime.Database.SqlHandle, ByVal bClearFlag As Boolean) As Boolean Implements ISalGrid.DoInserts
            Dim lngCurrentRow As Integer
            Dim objContext As New SalContext(Me)
            Dim bStatus As Boolean = False
            Dim bRefresh As Boolean = False
            Dim bIsValidating = m_bIsValidating
            For lngCurrentRow = 0 To RowCount - 1
                If Me.RowHasFlags(lngCurrentRow, 8) = True Then
                    Me.CurrentRowNum = CInt(lngCurrentRow)
                    ' m_bIsValidating is set before each statement and is restored to its value
                    ' at entry once the statement has run.
                    m_bIsValidating = True
                    If Not (objDBHandle.Execute(objContext)) Then
                        m_bIsValidating = bIsValidating
                        Sal.ShowError("Execute statement failed in DoInserts function." & vbCrLf & " Error Number: ", "Team Developer")
                        bStatus = False
                        Return bStatus
                    End If
                    m_bIsValidating = bIsValidating
                    If bClearFlag = True Then
                        Me.ClearRowFlags(lngCurrentRow, 8)
                        bRefresh = True
                    End If
                End If
            Next lngCurrentRow
            bStatus = True

            DoInserts = bStatus
        End Function
        ''' <summary>
        ''' Executes the statement for each row with flag 4, stopping with False at the first
        ''' failure. When bClearFlag is set, each successful row has flag 4 cleared, and the grid is
        ''' refreshed once at the end if any flag was cleared.
        ''' </summary>
        Public Function DoUpdates(ByVal objDBHandle As Elmerio.TD.Runtime.Database.SqlHandle, ByVal bClearFlag As Boolean) As Boolean Implements ISalGrid.DoUpdates

            Dim objContext As New SalContext(Me)

            Dim bStatus As Boolean = False
            Dim bRefresh As Boolean = False
            Dim lngCurrentRow As Long = 0

            For lngCurrentRow = 0 To RowCount - 1
                If Me.RowHasFlags(CInt(lngCurrentRow), 4) = True Then
                    Me.CurrentRowNum = CInt(lngCurrentRow)
                    If Not (objDBHandle.Execute(objContext)) Then
                        bStatus = False
                        Return bStatus
                    Else
                        If bClearFlag = True Then
                            bRefresh = True
                            Me.ClearRowFlags(lngCurrentRow, 4)
                        End If
                    End If

                End If
            Next lngCurrentRow

            If bRefresh = True Then
                Me.Refresh()
            End If
            bStatus = True
            DoUpdates = bStatus
        End Function

        ''' <summary>
        ''' Makes a row current and returns 1 only for an index from 0 to RowCount - 1. An index at
        ''' or past RowCount, or a negative one, returns 0. For example, with 10 rows, FetchRow(9)
        ''' gives 1, while FetchRow(10) and FetchRow(-1) give 0.
        ''' </summary>
        Public Function FetchRow(ByVal intRow As Long) As Long Implements ISalGrid.FetchRow
            FetchRow = 0

            If intRow >= RowCount() Then
                'We have entirely fetched the datatable.
                FetchRow = 0
            ElseIf (intRow <= RowCount AndAlso intRow > -1) Then
                CurrentRowNum = CInt(intRow)
                FetchRow = 1
            End If

        End Function

    End Class
End Namespace
