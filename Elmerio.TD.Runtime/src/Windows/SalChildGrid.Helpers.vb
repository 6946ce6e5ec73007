Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Data
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Data
Imports Elmerio.TD.Runtime.SalSystem
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Collections.ObjectModel
Imports Elmerio.TD.Common
Imports System.Windows
Imports System.Windows.Data
Imports Elmerio.TD.Runtime.Database
Imports System.Windows.Threading
Imports System.Windows.Media.Media3D

Namespace Windows
Partial Public Class SalChildGrid
   Inherits Wpf.Emulation.DataGrid.ExtendedDataGrid
   Implements IMessageable, ISalParentWindow, ISalGrid, Elmerio.TD.Runtime.SalSystem.IVarLookupTopLevel, ISalDragDrop

#Region " Protected Fields "

   ' Not used as array, members are sparsely populated.

#End Region

#Region " Private Fields "
   '' inc'ed each fetch in the grid, 1st time =1,2nd time =2 .. depends on grid visible number of columns.
#End Region   ' Private Fields

   

#Region " Helper functions "

   ''' <summary>
   ''' True if any requested bit is set in column 0. The Selected bit is also satisfied by the row
   ''' being selected in the grid, even when column 0 is null or lacks that bit.
   ''' </summary>
   Private Overloads Function RowHasFlags(ByVal rowIdx As Integer, ByVal intFlags As Long) As Boolean
      Dim oValue As Object
      Dim row As System.Data.DataRowView = DataTable.DefaultView.Item(rowIdx)
      oValue = row.Item(0)
      If Not IsDBNull(oValue) Then
         Dim nFlags As Integer = CInt(oValue)
         If (nFlags And intFlags) <> 0 Then Return True
      End If     ' did we get any DB flags?
      If (intFlags And SalConst.SalRowFlag.Selected) <> 0 Then
         Return Me.SelectedRows.Contains(rowIdx)
      End If
      Return False
   End Function

   ''' <summary>
   ''' True only when every requested bit is set: stored flags 5 match a request of 4 but not 6.
   ''' Out-of-range rows, null and string values give False.
   ''' </summary>
   Private Overloads Function RowHasAllFlags(ByVal intRow As Integer, ByVal intFlags As Long) As Boolean
      If intRow > -1 AndAlso intRow < Me.RowCount Then
         Dim oValue As Object = DataTable.DefaultView.Item(intRow).Item(0)
         If Not (oValue Is Nothing) Then
            If Not (IsDBNull(oValue)) Then
               If Not (TypeOf (oValue) Is String) Then
                  Dim nFlags As Integer = CInt(oValue)
                  If (nFlags And intFlags) = intFlags Then Return True
                  Return False
               End If
            End If
         End If
      End If
      Return False
   End Function

   ''' <summary>
   ''' Out-of-range rows, DBNull and unparsable strings count as having none of the flags and return
   ''' True; unlike RowHasAllFlags, numeric strings are parsed.
   ''' </summary>
   Private Overloads Function RowDoesNotHaveFlags(ByVal intRow As Long, ByVal intFlags As Long) As Boolean
      Dim nFlags As Integer
      If intRow > -1 AndAlso intRow < RowCount Then
         Dim oValue As Object = DataTable.DefaultView.Item(CInt(intRow)).Item(0)
         If Not (IsDBNull(oValue)) Then
            If TypeOf oValue Is String Then
               If Not Integer.TryParse(CType(oValue, String), nFlags) Then Return True
            Else
               nFlags = CType(oValue, Integer)
            End If
            Return ((nFlags And intFlags) = 0)
         End If
      End If
      Return True
   End Function

   Private Function LazySetRangeNext(ByVal blnLoadData As Boolean, ByVal blnSetReDraw As Boolean) As Boolean
      Dim retVal As Boolean = True
      Try
         ' A max row equal to this value selects open-ended mode, where fetching runs in
         ' visible-window blocks until the FetchRowDone handler returns 0; otherwise the loop
         ' stops at m_SetRangeMaxRow.
         Dim blnLazyOpenEnded As Boolean = (m_SetRangeMaxRow = 2147483632)
         If blnLoadData Then Me.DataTable.BeginLoadData()

         ' LazyOpenEnded - Removed usage of DefaultRowsToDisplayCount/VisibleRowCount as it
         '                  only returns the number of rows allowed to display and not the number of rows currently
         '                  displayed. Because DefaultRowsToDisplayCount does not change when scrolling and/or after
         '                  populating rows it causes only the default rows to be fetched eventhough it could be more.
         '                  So we check now on VisibleRowCount which is correctely updated by the runtime. It will only
         '                  give us the number of rows currently displayed, which may not be the total number of rows to
         '                  display, so everytime we fetchnext more rows, the VisibleRowCount will increase and we will
         '                  have a larger visible rows window. But once it reaches the default rows to display, it will
         '                  stop growing. So we must use the max of both values and then it will work either when scrolling
         '                  down, or when fetchnext more rows.

         ' We now make the max of both at least 10 or greater to satisfy customer request
         '                  that the default is 10 rows so fetchnext more than once fetches 10 rows each time.

         Dim intBlockSize As Integer
         Dim intFetchStatus As Integer = 1
         Dim fContinue As Boolean = True

         If blnLazyOpenEnded Then
            ' The block end is absolute: with 20 rows populated and 7 visible it fetches until 30
            ' rows exist. The fixed block size below is likewise compared with the total populated
            ' count, not with rows added in this call.
            intBlockSize = Me.m_numRowsPopulated + (Math.Max(Me.VisibleRowCount, 10))
         Else
            intBlockSize = Me.m_FillNormalBlockSize
         End If

         While (fContinue)
            '' This is what we want to do actually, add a new row to the Grid and call our SendMsg to fetchNext
            '' Setting the SelectedIndex will reflect clicking inside the Grid, when this is detected a row is added 
            '' which will call the fetchNext to fill up the row with data from DB.
            Me.CurrentRowNum = Me.m_numRowsPopulated
            Me.m_numRowsPopulated += 1
            Me.m_SetRangeFetchCount += 1 '' to be used when the grid is not Open Ended and scroll to the end and it reach the TOP fetchNo then any more records there 
            '' will be ignored.
            Dim r As System.Data.DataRow
            ' Existing rows are reused by index; a new row is appended only past the end of the
            ' table.
            If Me.CurrentRowNum < DataTable.Rows.Count Then
               r = Me.DataTable.Rows(CurrentRowNum)
            Else
               r = DataTable.NewRow
               Me.DataTable.Rows.Add(r)
            End If
            Me.SelectedIndex = CurrentRowNum

            ' this is the same code as our (Sal)SetRowContext and 
            '                  Runtime_ComboBox.CallOnDropDown
            Dim oValue As Object = SalWindows.SendMsg(Me, SalConst.SalEventType.On_FetchRowDone, 0, Me.m_SetRangeFetchCount)
            ' A handler that returns nothing counts as status 1, keeping the row.
            If oValue IsNot Nothing Then
               intFetchStatus = Convert.ToInt32(oValue)
            Else
               intFetchStatus = 1
            End If
            If (Not blnLazyOpenEnded) Then
               ' Stops once the populated count reaches the maximum: with m_SetRangeMaxRow 5 the
               ' loop ends after the fifth row. In this mode status 0 drops the row and also
               ' ends the loop.
               If (Me.m_numRowsPopulated + 1) > Me.m_SetRangeMaxRow OrElse intFetchStatus = 0 Then
                  fContinue = False	'' no more fetchnext to be done.
                  retVal = False
               End If
            Else
               If intFetchStatus = 0 Then
                  fContinue = False
                  retVal = False
               End If
            End If
            If fContinue Then
               If Me.m_numRowsPopulated >= intBlockSize Then
                  fContinue = False
               End If
            End If
            ' Status 0 or 2 removes the row just filled and rewinds the count, so the next pass
            ' refills the same index; status 1 keeps it with all flags cleared.
            If intFetchStatus = 0 OrElse intFetchStatus = 2 Then
               ' The flag is also lowered in Finally, so an exception during removal cannot leave
               ' it set.
               Me.m_blnRowSetContextNoMsg = True
               Me.DataTable.Rows.RemoveAt(Me.m_numRowsPopulated - 1)
               Me.m_numRowsPopulated -= 1
               Me.m_blnRowSetContextNoMsg = False
            ElseIf intFetchStatus = 1 Then
               Me.ClearRowFlags(Me.CurrentRowNum, SalConst.SalRowFlag.All)
               SalWindows.SendMsg(Me, SalConst.SalEventType.On_SelChangeRow, 0, Me.CurrentRowNum)
            End If

         End While   '' Loop until the grid is full or no more fetch data.

      Catch excp As Exception
         SalTrace.WriteLine("SalChildGrid", "LazySetRangeNext", excp.Message, TraceLevel.Error)
         retVal = False
      Finally
         ' EndLoadData and AcceptChanges run only when this call began the load. Exceptions are
         ' logged and swallowed, and retVal is then False.
         If blnLoadData Then
            Me.DataTable.EndLoadData()
            Me.DataTable.AcceptChanges()
         End If
         Me.Refresh()

         Me.m_blnRowSetContextNoMsg = False
      End Try

      Return retVal
   End Function

   Private Overloads Function LazyPopulateNext(ByVal bulkLoad As Boolean) As Boolean
      Dim rcRows As SalLong
      Dim params(m_intNumColumns - 1) As Object
      Dim myRow As System.Data.DataRow
      Dim intIdx As Integer
      Dim checkboxIndexes As New Collection
      Dim isCheckboxSet As Boolean

      If Not bulkLoad Then
         Me.DataTable.BeginLoadData()
      End If

      myRow = DataTable.NewRow
      ' Rows are read only while the populate query is still the handle's current statement;
      ' otherwise False is returned with nothing fetched.
      If m_PopulateQuery Is m_PopulateHandle.CurrentStatement Then
         GetCheckboxColumnIndexes(checkboxIndexes, m_PopulateQuery.IntoColumns)

         isCheckboxSet = checkboxIndexes.Count > 0

         intIdx = m_numRowsPopulated
         ' In block mode the row-count test short-circuits, so FetchNext is not called once the
         ' block is full; with 50 rows populated and a block size of 20 it reads rows 50 to 69.
         While (bulkLoad OrElse intIdx < m_numRowsPopulated + m_FillNormalBlockSize) AndAlso m_PopulateHandle.FetchNext(rcRows)

            m_PopulateQuery.GetGridRow(myRow, params)                        ' get data
            If isCheckboxSet Then ProcessCheckboxValues(params, checkboxIndexes)

            ' With fAcceptChanges False the rows stay Added until AcceptChanges; in bulk mode
            ' neither that nor EndLoadData is called here.
            DataTable.LoadDataRow(params, False)         ' add a row from the fetched data

            If m_bFetchRowDoneMode Then    ' only set current row in FETCHROWDONE mode
               Me.m_ContextRow = intIdx
               SalWindows.SendMsg(Me, SalConst.SalEventType.On_SelChangeRow, 0, intIdx)
            End If
            intIdx = intIdx + 1
         End While
         If Not bulkLoad Then
            DataTable.AcceptChanges()     ' DataTable is buffered, flush to DataGrid
            DataTable.EndLoadData()
         End If

         If params IsNot Nothing Then params = Nothing

         ' The populated count only grows; it marks where the next block starts.
         If intIdx > m_numRowsPopulated Then m_numRowsPopulated = intIdx ' reset pointer to last known row read
         Me.Refresh()
         ' rcRows holds the result of the last FetchNext actually called. Only end of query
         ' releases the connection, and after that m_PopulateHandle is Nothing until it is
         ' assigned again.
         If rcRows.Value = SalConst.SqlMessage.SAL_SQL_END_OF_QUERY Then
            m_PopulateHandle.KillExclusiveConnection()

            '' Clear the handle since the TDE2.2 doesn't have a way when the new grid is populated. so if the Grid is populated again the _PopulateHandle will have
            '' the last query result used !!!
            m_PopulateHandle = Nothing

            Return False   ' tell Runtime that no more rows are pending
         End If
         Return True       ' tell Runtime that more rows are pending
      End If
      If Not bulkLoad Then DataTable.EndLoadData()
      Return False         ' tell Runtime that no more rows are pending

   End Function

   ''' <summary>
   ''' Returns the select-list names, comma separated, with aliases in place of expressions: "SELECT
   ''' a.x, COUNT(b,c) AS n FROM t" gives "a.x,n", and a star list gives "*".
   ''' </summary>
   Private Function ParseSqlStatementIntoColumnNames(ByVal strSql As String) As String
      Dim strTemp As String = strSql.Trim
      Dim intStart As Integer = 0
      Dim intCommaPos As Integer = 0
      Dim intSpacePos As Integer = 0
      Dim nestPos As Integer = 0
      Dim cTarget As Char
      Dim nestCount As Integer = 0
      Dim intPos As Integer = 0

      'Replace newline and tab characters
      strTemp = strTemp.Replace(vbLf, " ")
      strTemp = strTemp.Replace(vbTab, " ")

      'Check to see if select not given
      If Microsoft.VisualBasic.Left(strTemp, 6).ToUpper = "SELECT" Then
         strTemp = Microsoft.VisualBasic.Right(strTemp, strTemp.Length - 6)
      End If
      strTemp = strTemp.Trim
      'Get rid of distinct, if found
      If Microsoft.VisualBasic.Left(strTemp, 8).ToUpper = "DISTINCT" Then
         strTemp = Microsoft.VisualBasic.Right(strTemp, strTemp.Length - 8)
      End If
      ''get rid of the column list
      intStart = InStr(strTemp.ToUpper, " FROM ", CompareMethod.Text)
      If intStart > 0 Then
         ' InStr is 1-based, so this keeps the select list up to and including the space before
         ' FROM; that space is trimmed when each item is appended.
         strTemp = strTemp.Substring(0, intStart)
      End If

      'Get rid of any info between nested () which contain commas
      nestCount = 0
      intPos = 0
      For Each cTarget In strTemp.ToCharArray
         If cTarget.ToString = "(" Then
            nestCount += 1
         End If
         If cTarget.ToString = ")" Then
            nestCount -= 1
         End If
         If cTarget.ToString = "," And nestCount > 0 Then
            ' Commas inside parentheses are dropped so the split below gives one entry per select
            ' item: "a, ISNULL(b,0) AS c" becomes "a, ISNULL(b0) AS c". The loop walks a copy of
            ' the characters, so intPos steps back to stay aligned with the shortened string.
            strTemp = strTemp.Remove(intPos, 1)
            intPos -= 1
         End If
         intPos += 1
      Next

      Dim sb As New System.Text.StringBuilder
      Dim intoColumns() As String = strTemp.Split(","c)
      For intPos = 0 To intoColumns.Length - 1
         intStart = InStr(intoColumns(intPos), "(", CompareMethod.Text)
         nestPos = 1
         ' The search for " AS " starts at the last closing parenthesis, so an AS inside a call
         ' such as CAST(x AS INT) is not taken for an alias; with no parentheses nestPos stays 1.
         While intStart > 0
            intStart = InStrRev(intoColumns(intPos), ")", -1, CompareMethod.Text)
            nestPos = intStart
            intStart = InStr(intStart, intoColumns(intPos), "(", CompareMethod.Text)
         End While
         intStart = InStr(nestPos, intoColumns(intPos).ToUpper, " AS ", CompareMethod.Text)
         If intStart > 0 Then
            ' intStart is the 1-based position of the space before AS, so Length - intStart - 3
            ' keeps only the alias: for "CAST(x AS INT) AS y" (19 chars, match at 15) that is the
            ' last 1 char, "y".
            intoColumns(intPos) = Microsoft.VisualBasic.Right(intoColumns(intPos), intoColumns(intPos).Length - intStart - 3)
         End If
         ' The End Trim() is unnecessary because of the above replace of tabs by spaces !!
         sb.Append(intoColumns(intPos).Trim)
         If intPos < intoColumns.Length - 1 Then
            sb.Append(",")
         End If
      Next

      Return sb.ToString

   End Function

   ''' <summary>
   ''' Rebuilds table and grid columns from the select list, keeping column 0, which the row-flag
   ''' helpers read. For a "*" list no columns are built and isStar comes back True.
   ''' </summary>
   Private Function CreateDynamicColumns(ByVal mySqlQuery As SqlStatement, ByRef isStar As Boolean) As Boolean
      '' isStar is used from inside the function to indicate In_DgInitLoad - Row has '*' in the intoColumns

      Dim colWidth As Decimal = 2

      '' Reset the indicator for the calling functions
      isStar = False
      Try
         Dim init As Integer
         Dim i As Integer
         Dim s As String
         Dim v As Object = Me.ItemsSource

         With DataTable

            'remove all existing columns from the DataTable
            For init = .Columns.Count - 1 To 1 Step -1
               .Columns.RemoveAt(init)
               Me.Columns.RemoveAt(init)
            Next

            ReDim Me.m_SalColumnHandler(-1)

            ' Re-assigning the same source after clearing it makes the grid rebind to the changed
            ' column set.
            Me.ItemsSource = Nothing
            Me.ItemsSource = v

            'get columns
            s = ParseSqlStatementIntoColumnNames(mySqlQuery.SQLStatement)

            ' Returning here leaves m_SalColumnHandler empty from the ReDim above and
            ' m_intNumColumns unchanged.
            If s.StartsWith("*") Then 'automatic intos

               isStar = True
               Return True

            Else
               Dim strArray() As String = Microsoft.VisualBasic.Split(s, ",")

               'replace filed seperator in strings
               For i = 0 To UBound(strArray)
                  ' Column names become binding paths, where a dot reads as a nested property;
                  ' "t.name" becomes "t_name".
                  strArray(i) = strArray(i).Replace(".", "_")
               Next

               'create column name list
               s = Microsoft.VisualBasic.Join(strArray, ",")
               mySqlQuery.IntoColumns = s

               For init = 0 To UBound(strArray)
                  If Not strArray(init) = "" Then
                     Dim orig As String = strArray(init).Replace(" ", "")
                     Dim colName As String = orig
                     Dim counter As Integer = 1
                     Dim changed As Boolean = False
                     ' Suffixes accumulate on repeated clashes: with "id" and "id_1" taken, a
                     ' third "id" becomes "id_1_2". "ROW" in any case is always renamed.
                     While DataTableHasColumn(colName) OrElse colName.ToUpper = "ROW"
                        colName = colName & "_" & counter
                        changed = True
                        counter += 1
                     End While
                     If changed Then
                        ' IntoColumns was set before de-duplication, so only renamed entries are
                        ' patched here.
                        mySqlQuery.IntoColumnList(init) = colName
                     End If

                     Dim myColumnData As New System.Data.DataColumn

                     With myColumnData
                        .ColumnName = colName
                        .Caption = colName
                        .DataType = GetType(String)
                        .AllowDBNull = True
                        .MaxLength = -1   ' unlimited 
                     End With

                     With Me.DataTable
                        .Columns.Add(myColumnData)
                     End With
                     '' Add the grid column
                     Dim newGridColumn As New Wpf.Emulation.DataGrid.TextColumn
                     ' The header keeps the parsed name; the binding uses the unique one.
                     newGridColumn.HeaderText = orig
                     newGridColumn.BindingPath = colName
                     Me.Columns.Add(newGridColumn)
                  End If
               Next
            End If

            'adjust array sizes, temp fix
            Me.m_intNumColumns = Me.Columns.Count
            ReDim Me.m_SalColumnHandler(Me.m_intNumColumns - 1)

            'set correct handler objects
            For i = 1 To Me.m_intNumColumns - 1
               Dim width1 As Integer = CInt(SalWindows.FormUnitsToPixels(colWidth, False, Me.FindForm))
               CType(Me.Columns(i), IDataGridColumn).ColumnWidth = CDbl(width1)
               Me.ColumnHandler(i) = New SalColumnString(Me, i)
               Me.ColumnHandler(i).IsRunTimeColumn = True
            Next

            Me.Refresh()

         End With

         Return True

      Catch exp As Exception
         SalTrace.WriteLine("SalChildGrid", "CreateDynamicColumns", "Exception occurred: " & exp.Message, TraceLevel.Error)
         Me.m_bColChangedByCode = False
      End Try

      Return False

   End Function

   Private Function DataTableHasColumn(ByVal colName As String) As Boolean
      With DataTable
         For Each col As DataColumn In .Columns
            If col.ColumnName = colName Then Return True
         Next
      End With

      Return False
   End Function

   ''' <summary>
   ''' types(i - 1) is read for each grid column i from 1, so it needs one entry per added column,
   ''' in the same order.
   ''' </summary>
   Private Function CreateDynamicColumns(ByVal mySqlQuery As SqlStatement, ByVal columns As String(), _
                                         ByVal types As String()) As Boolean

      Dim colWidth As Decimal = 2

      Try
         Dim init As Integer
         Dim i As Integer
         Dim labelstring As String
         Dim sb As New System.Text.StringBuilder
         Dim myColumnData As DataColumn
         Dim theTable As DataTable = Me.DataTable

         For init = 0 To (columns.Length - 1)
            If init > 0 Then sb.Append(", ")
            sb.Append(columns(init))
         Next
         ' IntoColumns keeps the names as given, joined with ", ", while the column names have
         ' spaces removed.
         mySqlQuery.IntoColumns = sb.ToString

         'remove all existing columns
         For init = theTable.Columns.Count - 1 To 1 Step -1
            theTable.Columns.RemoveAt(init)
         Next

         Do While Me.Columns.Count > 1
            Me.Columns.RemoveAt(Me.Columns.Count - 1)
         Loop
         'create column defintions
         For i = 0 To UBound(columns)
            Dim columnName As String
            If Not (columns(i) = "") Then
               columnName = columns(i).Replace(" ", "")
               myColumnData = New DataColumn

               With myColumnData
                  .ColumnName = columnName
                  .Caption = columnName
                  .DataType = GetType(String)
                  .AllowDBNull = True
                  .MaxLength = -1   ' unlimited 
               End With
               theTable.Columns.Add(myColumnData)
               'now create the column
               Dim newGridColumn As New Wpf.Emulation.DataGrid.TextColumn
               newGridColumn.HeaderText = columnName
               newGridColumn.BindingPath = columnName
               newGridColumn.DataType = GetType(String)
               Me.Columns.Add(newGridColumn)
            End If
         Next

         'adjust array sizes, temp fix
         Me.m_intNumColumns = Me.Columns.Count
         ReDim Me.m_SalColumnHandler(Me.m_intNumColumns - 2)

         'set correct handler objects
         For i = 1 To Me.m_intNumColumns - 1
            Dim width1 As Integer = CInt(SalWindows.FormUnitsToPixels(colWidth, False, Me.FindForm))
            CType(Me.Columns(i), IDataGridColumn).ColumnWidth = CDbl(width1)
            labelstring = types(i - 1)
            If labelstring = "System.Int16" Then 'IND_TYPE_SHORT 3
               Me.ColumnHandler(i) = New SalColumnDecimal(Me, i)
            ElseIf labelstring = "System.Decimal" Then 'IND_TYPE_DEC 7
               Me.ColumnHandler(i) = New SalColumnDecimal(Me, i)
            ElseIf labelstring = "System.DateTime" Then 'IND_TYPE_USERDATE 13
               Me.ColumnHandler(i) = New SalColumnString(Me, i)
            Else
               Me.ColumnHandler(i) = New SalColumnString(Me, i)
            End If
            Me.ColumnHandler(i).IsRunTimeColumn = True
         Next

         Me.Refresh()

         Return True

      Catch exp As Exception
         SalTrace.WriteLine("SalChildGrid", "CreateDynamicColumns", "Exception occurred: " & exp.Message, TraceLevel.Error)
         Me.m_bColChangedByCode = False
      End Try

      Return False
   End Function

   ''' <summary>
   ''' Resolves each INTO target to a grid column name and stores the list in IntoColumns. Unmatched
   ''' targets set mixedIntos and leave an empty entry; a "*" list returns True with isStar set and
   ''' the statement unchanged.
   ''' </summary>
   Private Function CreateDynamicIntosForCols(ByVal mySqlQuery As SqlStatement, ByRef isStar As Boolean, ByRef mixedIntos As Boolean) As Boolean
      '' isStar is used from inside the function to indicate SqlGrid Into columns are default (*) - Row has '*' in the intoColumns

      Dim result As Boolean = True
      Dim hasIntos As Boolean
      Dim pointerPos As Integer
      Dim sqlIntoPos As Integer
      Dim strColumnName As String = String.Empty
      Dim intoColumns() As String
      Dim strSql As String = String.Empty

      Dim oColName, oSqlColumns, oSqlIntoArrays As SalArray(Of String)
      Dim strCalculatedColumns As String
      strCalculatedColumns = Nothing
      Try
         strSql = mySqlQuery.SQLStatement
         Dim parser As New SqlParser
         oSqlColumns = New SalArray(Of String)
         oColName = New SalArray(Of String)
         oSqlIntoArrays = New SalArray(Of String)
         ReDim intoColumns(0)
         mixedIntos = False
         '' Parser will take care of the Into arraysand the Column Intos

         parser.Parse(strSql, mySqlQuery.ProviderType, oSqlColumns, oColName, oSqlIntoArrays, strCalculatedColumns, mySqlQuery.Type)
         If oSqlColumns.Count <> 0 Then
            hasIntos = True
            ReDim intoColumns(oSqlColumns.Count - 1)
            oSqlColumns.CopyTo(intoColumns, 0)
         Else
            ' Fallback when the parser finds no INTO list. sqlIntoPos is the 1-based start of "
            ' INTO ", so Substring(sqlIntoPos + 4) keeps the text from the space after INTO;
            ' without INTO the select list itself is parsed.
            sqlIntoPos = InStr(strSql.ToUpper.Replace(vbTab, " "), " INTO ", CompareMethod.Text)
            If sqlIntoPos > 0 Then
               hasIntos = True
               strSql = strSql.Substring(sqlIntoPos + 4)
            End If
            ' strSql is used also if only Into arrays were specified
            '' Columns only
            strColumnName = ParseSqlStatementIntoColumnNames(strSql)

            '' reset isStar
            isStar = False
            If strColumnName = "*" Then
               isStar = True
               Return True
            End If

            intoColumns = Microsoft.VisualBasic.Split(strColumnName.Replace(" ", ""), ",")
         End If
         Dim addIntos As Boolean = True
         ' When IntoArrayToString returns True the resolved names are not written back to
         ' IntoColumns.
         If mySqlQuery.IntoArrayToString() Then
            addIntos = False
         End If

         For n As Integer = 0 To intoColumns.Length - 1
            ' Without an INTO list, position n maps to DataTable column n + 1, skipping flag
            ' column 0.
            If hasIntos Then
               strColumnName = intoColumns(n)
               strColumnName = strColumnName.Trim(ControlChars.Tab, " "c)


               If strColumnName.StartsWith(":") Then
                  strColumnName = strColumnName.Substring(1)
               End If

               ' For a qualified name only the part after the last dot is matched: "frm.colA"
               ' resolves to "colA" when that column exists.
               sqlIntoPos = strColumnName.LastIndexOf(".")
               If sqlIntoPos <> -1 Then
                  If (Me.Column(strColumnName.Substring(sqlIntoPos + 1))) IsNot Nothing Then
                     strColumnName = strColumnName.Substring(sqlIntoPos + 1)
                  Else

                     mixedIntos = True
                     strColumnName = ""
                  End If
               Else
                  If (Me.Column(strColumnName)) Is Nothing Then
                     ' A "#n" suffix names a DataTable column by index, so "x#3" gives column 3's
                     ' name. A non-numeric suffix exits with False, leaving IntoColumns and Type
                     ' unchanged.
                     Dim hashSignPos As Integer = strColumnName.IndexOf("#")
                     If hashSignPos <> -1 Then

                        Dim strColumnNumber As String = strColumnName.Substring(hashSignPos + 1)
                        If IsNumeric(strColumnNumber) = False Then
                           result = False
                           Exit Try
                        Else
                           strColumnName = CType(Me.DataTable.Columns(Integer.Parse(strColumnNumber)), DataColumn).ColumnName
                        End If
                     Else

                        mixedIntos = True
                        strColumnName = ""
                     End If
                  End If
               End If

               intoColumns.SetValue(strColumnName, n)
            Else
               '' may use columns where the names may differ from the binding paths. For dynamic columns in development,
               '' we's use binding path. '
               intoColumns.SetValue(Me.DataTable.Columns(n + 1).ColumnName, n)
            End If

         Next

         If addIntos = True Then
            strColumnName = Microsoft.VisualBasic.Join(intoColumns, ",")
            mySqlQuery.IntoColumns = strColumnName
         End If

         ' Any unresolved target switches the statement to SQL_INSERTFETCH; otherwise it is a
         ' plain SQL_SELECT.
         If mixedIntos Then
            mySqlQuery.Type = SqlStatement.SQLType.SQL_INSERTFETCH
         Else
            mySqlQuery.Type = SqlStatement.SQLType.SQL_SELECT
         End If

         result = True
      Catch excp As Exception
         SalTrace.WriteLine("SalChildGrid", "CreateDynamicIntosForCols", "Exception occured: " & excp.Message, System.Diagnostics.TraceLevel.Error)
         Me.m_bColChangedByCode = False
         result = False
      End Try

      Return result
   End Function

   Private Overloads Function HasColumn(ByVal colName As String) As Boolean
   End Function

#End Region

End Class

End Namespace
