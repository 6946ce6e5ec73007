Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Database
Imports Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
Imports Elmerio.TD.Runtime.Wpf.Common

Namespace Windows

  Partial Public Class SalColumn
    Implements ISalField, IMessageable, ISalList, ISalCheckable, IVarLookupColumn

#Region "public members"

    Public Function SalColorGet(salColorIndex As Long) As Long Implements ISalField.SalColorGet
      Dim clrValue As System.Drawing.Color

      Select Case salColorIndex
        Case SalWindows.COLOR_IndexWindow
          clrValue = CType(m_MySalGrid.GetCellProperty(74, 0, ColumnId), System.Drawing.Color)
          ' Transparent and Empty both count as "no color set" and fall back to white. A caller
          ' therefore never receives a transparent background.
          If clrValue = System.Drawing.Color.Transparent OrElse clrValue = System.Drawing.Color.Empty Then
            clrValue = System.Drawing.Color.White
          End If

        Case SalWindows.COLOR_IndexWindowText
          clrValue = CType(m_MySalGrid.GetCellProperty(73, 0, ColumnId), System.Drawing.Color)
          If clrValue = System.Drawing.Color.Transparent OrElse clrValue = System.Drawing.Color.Empty Then
            clrValue = System.Drawing.Color.Black
          End If

        ' Index 101 is always reported as 0, and SalColorSet rejects it. Any index not listed
        ' leaves clrValue at its default before conversion.
        Case SalWindows.COLOR_IndexTransparent
          Return 0

        Case SalWindows.COLOR_IndexCellText
          ' Outside a valid current row (for example -1 before any row exists, or a row at or past
          ' RowCount) the color reads as black.
          If m_MySalGrid.CurrentRowNum >= 0 AndAlso m_MySalGrid.CurrentRowNum < m_MySalGrid.RowCount Then
            ' Index 100 reads the same property as index 8, but for the current row instead of row
            ' 0.
            clrValue = CType(m_MySalGrid.GetCellProperty(73, m_MySalGrid.CurrentRowNum, ColumnId), System.Drawing.Color)
            If clrValue = System.Drawing.Color.Transparent OrElse clrValue = System.Drawing.Color.Empty Then
              clrValue = System.Drawing.Color.Black
            End If
          Else
            clrValue = System.Drawing.Color.Black
          End If

      End Select

      Return SalWindows.DotNetColorToSalColor(clrValue, 0)
    End Function

    Public Function SalColorSet(salColorIndex As Long, salColor As Long) As Boolean Implements ISalField.SalColorSet
      ' The conversion runs before the index is checked, so an unsupported index still converts
      ' the color and then returns False.
      Dim clrValue As System.Drawing.Color = SalWindows.SalColorToDotNetColor(salColor, 0)
      Dim blnResult As Boolean

      Select Case salColorIndex
        Case SalWindows.COLOR_IndexWindow
          m_MySalGrid.SetCellProperty(1, 74, 0, ColumnId, clrValue)
          blnResult = True

        Case SalWindows.COLOR_IndexWindowText
          m_MySalGrid.SetCellProperty(1, 73, 0, ColumnId, clrValue)
          blnResult = True

        Case SalWindows.COLOR_IndexTransparent
          blnResult = False

        Case SalWindows.COLOR_IndexCellText
          ' The per-row color is written only when a current row exists. Otherwise nothing changes
          ' and False is returned.
          If m_MySalGrid.CurrentRowNum >= 0 AndAlso m_MySalGrid.CurrentRowNum < m_MySalGrid.RowCount Then
            m_MySalGrid.SetCellProperty(2, 73, m_MySalGrid.CurrentRowNum, ColumnId, clrValue)
            blnResult = True
          Else
            blnResult = False
          End If

      End Select

      Return blnResult
    End Function

    Public Function StrToField(strValue As String, blnFormat As Boolean) As Boolean Implements ISalField.StrToField
      Dim blnResult As Boolean = False

      Try
        Dim decTemp As Decimal
        Dim dtTemp As Date

        ' The flag marks the coming cell write as programmatic for the grid. Finally clears it
        ' again even when CDec or CDate throws.
        m_MySalGrid.SetValueByCode = True


        Select Case Me.DataType
          Case SalDataType.SAL_DECIMAL, SalDataType.SAL_NUMERIC, SalDataType.SAL_MONEY
            ' CDec and CDate convert with the current culture. Text they cannot convert raises,
            ' and the method then returns False with the cell unchanged.
            decTemp = CDec(strValue)
            Me.FormatData(decTemp)
            blnResult = True

          Case SalDataType.SAL_DATE_TIME
            dtTemp = CDate(strValue)
            Me.FormatData(dtTemp)
            blnResult = True

          Case Else
            ' Only the text path raises TextChange. Numeric and date values are formatted without
            ' it.
            Me.FormatData(strValue)
            Me.TextChange()
            blnResult = True

        End Select

      Catch ex As Exception
        blnResult = False
      Finally
        m_MySalGrid.SetValueByCode = False
      End Try

      Return blnResult
    End Function

    Public Function SetMaxDataLength(lngLength As Long) As Boolean Implements ISalField.SetMaxDataLength
      Me.MaxDataLength = lngLength
      Return True
    End Function

    Public Function TrackPopupMenu(menuName As SalContextMenu, flags As Long, xPos As Long, yPos As Long) As Boolean Implements ISalField.TrackPopupMenu
      If menuName IsNot Nothing Then
        m_ContextMenu = menuName
        ' The menu is remembered and the grid is told which column it belongs to. A Nothing menu
        ' keeps the previous one.
        m_MySalGrid.SetContextMenuColumnIndex(Me.ColumnIndex)
        Return True
      End If
    End Function

    Public Function UnmaskInput(ByRef strInput As String) As Boolean Implements ISalField.UnmaskInput
      ' 2147483647 (Integer.MaxValue) lets the full cell text through. StripMask then rewrites
      ' strInput in place using m_strMask.
      GetText(strInput, 2147483647)
      Return SalFormat.StripMask(strInput, m_strMask)
    End Function

    Public Function ValidateField(intValidate As Long) As Boolean Implements ISalField.ValidateField
      Return True
    End Function

#End Region 'public members

#Region "protected members"

    ' Assume that strText has already been stripped of its mask, and may be
    ' in the standard currency representation (ie 123.456) or with
    ' separators and currency symbols
    Protected Overridable Function UnformatDecimal(strText As String) As Decimal
      ' Trims only the outer whitespace. The text is assumed to be already stripped of its mask,
      ' so separators, currency symbols and a percent sign may still be present.
      Dim strWork As String = strText.Trim
      Dim bPercent As Boolean = False

      ' A picture containing the quoted literal '%' shows the sign for display only. The sign is
      ' removed and the number is kept as written, so "12.5%" gives 12.5.
      If m_strPicture.Length > 0 AndAlso InStr(m_strPicture, Chr(&H27) & "%" & Chr(&H27)) > 0 Then
        strWork = Replace(strWork, "%", String.Empty)
      ElseIf strWork.EndsWith("%") Then
        'In the case, where the Picture property isn't enough to tell whether we should 
        'multiply the value by 100 (probably due to some bad coding), we can still check whether 
        'a % charachter is at the end of the string.
        strWork = Replace(strWork, " %", String.Empty)
        ' The " %" form is removed first so that no space is left behind. Only a trailing sign
        ' gets here, and that sign marks the value as a percentage that must be divided by 100.
        strWork = Replace(strWork, "%", String.Empty)
        bPercent = True
      End If

      Try
        ' NumberStyles.Any accepts group separators, currency symbols, parentheses and exponents.
        ' The format provider follows the column's Country, so "1.234,5" parses only where comma
        ' is the decimal separator.
        Dim decRet As Decimal = Decimal.Parse(strWork, NumberStyles.Any, SalFormat.GetFormatProvider(Country))

        ' A trailing percent without a quoted picture literal scales the value down, so "12.5 %"
        ' becomes 0.125.
        If bPercent Then
          decRet = decRet / 100
        End If
        Return decRet
      Catch ex As Exception
        ' Any parse failure returns 0, which callers cannot tell apart from a real zero.
        Return 0
      End Try

    End Function

#End Region 'protected members

#Region "ISalList implementation"

    Public Function SetMultiSelect(intIndex As Long, blnSelect As Boolean) As Boolean Implements ISalList.SetMultiSelect
      Return Nothing
    End Function

    Public Function GetMultiSelect(selectedArray As SalLongArray) As Boolean Implements ISalList.GetMultiSelect
      Return Nothing
    End Function

    Public Function GetMultiSelect(selectedArray As SalNumericArray(Of SalLong)) As Boolean Implements ISalList.GetMultiSelect
      Return Nothing
    End Function

    Public Function GetMultiSelect(selectedArray As SalDecimalArray) As Boolean Implements ISalList.GetMultiSelect
      Return Nothing
    End Function

    Public Function GetMultiSelect(selectedArray As SalNumericArray(Of SalDecimal)) As Boolean Implements ISalList.GetMultiSelect
      Return Nothing
    End Function

    Public Function QueryMultiCount() As Long Implements ISalList.QueryMultiCount
      Return Nothing
    End Function

    Public Function Add(strValue As String) As Long Implements ISalList.Add
      If (TypeOf m_MySalColumn Is DropDownColumn) Then
        Dim DropDownColumn As DropDownColumn = CType(m_MySalColumn, DropDownColumn)
        ' The new item is always appended, so its index is the count minus one.
        DropDownColumn.Items.Add(strValue)
        Return DropDownColumn.Items.Count - 1
      End If

    End Function

    Public Function Clear() As Boolean Implements ISalList.Clear
      If (TypeOf m_MySalColumn Is DropDownColumn) Then
        Dim DropDownColumn As DropDownColumn = CType(m_MySalColumn, DropDownColumn)
        DropDownColumn.Items.Clear()
        Return True
      End If
    End Function

    Public Function Delete(intIndex As Long) As Long Implements ISalList.Delete
      If (TypeOf m_MySalColumn Is DropDownColumn) Then
        Dim DropDownColumn As DropDownColumn = CType(m_MySalColumn, DropDownColumn)
        ' The Long index is narrowed to Integer, and values outside the Integer range raise an
        ' OverflowException.
        DropDownColumn.Items.RemoveAt(CType(intIndex, Integer))
      End If
    End Function

    Public Function Files(strPath As SalTextBoxString, ByRef strPathName As String, nFlags As Long) As Boolean Implements ISalList.Files
      Return Nothing
    End Function

    Public Function Insert(intIndex As Long, strAdd As String) As Long Implements ISalList.Insert
      If (TypeOf m_MySalColumn Is DropDownColumn) Then
        Dim DropDownColumn As DropDownColumn = CType(m_MySalColumn, DropDownColumn)
        DropDownColumn.Items.Insert(CType(intIndex, Integer), strAdd)
        Return intIndex
      End If
    End Function

    Public Function Populate(dbHandle As SqlHandle, Query As SqlStatement) As Boolean Implements ISalList.Populate
      Return Populate(dbHandle, Query, Nothing, False)
    End Function

    Public Function Populate(dbHandle As SqlHandle, query As SqlStatement, useErrException As Boolean) As Boolean Implements ISalList.Populate
      Return Populate(dbHandle, query, Nothing, useErrException)
    End Function

    Public Function Populate(dbHandle As SqlHandle, query As SqlStatement, hContext As SalContext) As Boolean Implements ISalList.Populate
      Return Populate(dbHandle, query, hContext, False)
    End Function

    Public Function Populate(dbHandle As SqlHandle, Query As SqlStatement, hContext As SalContext, useErrException As Boolean) As Boolean Implements ISalList.Populate
      Dim rec As SalLong
      Dim strTemp As String = String.Empty

      If TypeOf m_MySalColumn Is DropDownColumn Then
        Dim DropDownColumn As DropDownColumn = CType(m_MySalColumn, DropDownColumn)
        Dim sqlstmt As SqlStatement
        Dim DropDownlist As DropDownColumn

        If Query IsNot Nothing Then
          ' Without a Query the handle's current statement is used, and its Type is changed for
          ' every later user of that handle.
          sqlstmt = Query
        Else
          sqlstmt = dbHandle.CurrentStatement
        End If

        ' The statement is switched to list mode before it executes. Each fetched row supplies
        ' only its first column.
        sqlstmt.Type = SqlStatement.SQLType.ttSqlList

        DropDownlist = DropDownColumn
        ' The list is emptied before the query runs, so a failed execution leaves it empty rather
        ' than unchanged.
        DropDownlist.Clear()

        If dbHandle.PrepareAndExecute(sqlstmt, hContext, useErrException) = True Then
          rec = 1
          While dbHandle.FetchNext(rec, hContext, useErrException) = True
            sqlstmt.GetInto(1, strTemp)
            DropDownlist.Add(strTemp)
          End While
        End If

        DropDownlist = Nothing
        sqlstmt = Nothing

        ' True is returned whether or not the statement executed. Only a non-dropdown column falls
        ' through to the default False.
        Return True
      End If
    End Function

    Public Function QueryCount() As Long Implements ISalList.QueryCount
      Return Nothing
    End Function

    Public Function QueryFile(ByRef strFileName As String) As Boolean Implements ISalList.QueryFile
      Return Nothing
    End Function

    Public Function QuerySelection() As Long Implements ISalList.QuerySelection
      Dim lngReturn As Long = -1
      Dim DropDownColumn As DropDownColumn
      If (TypeOf m_MySalColumn IsNot DropDownColumn) Then
        Return lngReturn
      Else
        DropDownColumn = CType(m_MySalColumn, DropDownColumn)
      End If

      Dim sItemText As String
      Dim count As Long
      ' The current row's cell text is matched against the items, and the first equal item wins.
      ' Text not in the list gives -1.
      sItemText = CellText(m_MySalGrid.CurrentRowNum)
      For count = 0 To DropDownColumn.Items.Count - 1
        If sItemText = DropDownColumn.Items(CType(count, Integer)) Then
          lngReturn = count
          Exit For
        End If
      Next count
      Return lngReturn
    End Function

    Public Function QueryState(intIndex As Long) As Boolean Implements ISalList.QueryState
      Return Nothing
    End Function

    Public Function QueryText(intIndex As Long, ByRef strText As String) As Long Implements ISalList.QueryText
      Dim lngReturn As Long = -1
      If (TypeOf m_MySalColumn IsNot DropDownColumn) Then
        Return lngReturn
      End If

      Dim DropDownColumn As DropDownColumn = CType(m_MySalColumn, DropDownColumn)
      ' On success strText receives the item and its length is returned. An index out of range
      ' clears strText and gives -1.
      If intIndex > -1 AndAlso intIndex < DropDownColumn.Items.Count Then
        strText = DropDownColumn.Items(CType(intIndex, Integer))
        Return Len(strText)
      Else
        strText = String.Empty
        Return -1
      End If


    End Function

    Public Function QueryTextLength(intIndex As Long) As Long Implements ISalList.QueryTextLength
      Dim lngReturn As Long = -1
      If (TypeOf m_MySalColumn IsNot DropDownColumn) Then
        Return lngReturn
      End If

      Dim strText As String
      Dim DropDownColumn As DropDownColumn = CType(m_MySalColumn, DropDownColumn)
      If intIndex > -1 AndAlso intIndex < DropDownColumn.Items.Count Then
        strText = DropDownColumn.Items(CType(intIndex, Integer))
        Return Len(strText)
      Else
        Return -1
      End If


    End Function

    Public Function QueryTextX(intIndex As Long) As String Implements ISalList.QueryTextX
      If (TypeOf m_MySalColumn IsNot DropDownColumn) Then
        Return String.Empty
      End If

      Dim DropDownColumn As DropDownColumn = CType(m_MySalColumn, DropDownColumn)
      If intIndex > -1 AndAlso intIndex < DropDownColumn.Items.Count Then
        Return DropDownColumn.Items(CType(intIndex, Integer))
      Else
        Return String.Empty
      End If


    End Function

    ''' <summary>
    ''' Only the flag is reported back. Nothing is redrawn or suspended here.
    ''' </summary>
    Public Function Redraw(bRedraw As Boolean) As Boolean Implements ISalList.Redraw
      If bRedraw Then
      Else
        Return False
      End If

      Return True
    End Function

    Public Function SelectString(intIndexStart As Long, strText As String) As Long Implements ISalList.SelectString
      Dim lngReturn As Long = -1
      If (TypeOf m_MySalColumn IsNot DropDownColumn) Then
        Return lngReturn
      Else
        Dim DropDownColumn As DropDownColumn = CType(m_MySalColumn, DropDownColumn)
        Try
          'find in lower part
          Dim found As Boolean = False
          ' The search wraps around. It first checks items after intIndexStart, then those from 0
          ' up to intIndexStart. With 5 items and a start of 2 the order is 3, 4, 0, 1, 2. A start
          ' of -1 scans the whole list in the first pass, and anything below -1 returns -1 without
          ' searching.
          If intIndexStart > -2 Then
            With DropDownColumn.Items
              Dim Idx As Long
              For Idx = intIndexStart + 1 To .Count - 1
                If strText = DropDownColumn.Items(CType(Idx, Integer)) Then
                  ' A match is also written into the current cell, marked as programmatic so the
                  ' grid does not treat it as user input.
                  m_MySalGrid.SetValueByCode = True
                  Me.CurrentCellValue = strText
                  m_MySalGrid.SetValueByCode = False
                  lngReturn = Idx
                  found = True
                  Exit For
                End If
              Next Idx

              If Not found Then
                'find in higher part
                If intIndexStart > .Count - 1 Then
                  intIndexStart = .Count - 1
                End If
                For Idx = 0 To intIndexStart
                  If strText = DropDownColumn.Items(CType(Idx, Integer)) Then
                    m_MySalGrid.SetValueByCode = True
                    Me.CurrentCellValue = strText
                    m_MySalGrid.SetValueByCode = False
                    lngReturn = Idx
                    Exit For
                  End If
                Next Idx
              End If

            End With
          End If
        Catch ex As Exception
          SalTrace.WriteLine("SalColumn", "SelectString", ex.Message, TraceLevel.Error)
        Finally
          ' The flag is cleared here as well, so an exception thrown while the cell is written
          ' cannot leave it set.
          m_MySalGrid.SetValueByCode = False
        End Try
        Return lngReturn
      End If

    End Function

    Public Function SetSelect(intIndex As Long) As Boolean Implements ISalList.SetSelect
      If (TypeOf m_MySalColumn IsNot DropDownColumn) Then
        Return False
      Else
        Dim DropDownColumn As DropDownColumn = CType(m_MySalColumn, DropDownColumn)

        ' The item is selected by writing its text into the current cell. An index outside 0 to
        ' Count-1 returns False and changes nothing.
        If intIndex > -1 AndAlso intIndex < DropDownColumn.Items.Count Then
          m_MySalGrid.SetValueByCode = True
          Me.CurrentCellValue = DropDownColumn.Items(CType(intIndex, Integer))
          m_MySalGrid.SetValueByCode = False
          Return True
        Else
          Return False
        End If

      End If


    End Function

    Public Function SetTabs(nArrayTabStops As SalDecimalArray) As Boolean Implements ISalList.SetTabs
      Return Nothing
    End Function

    Public Function SetTabs(nArrayTabStops As SalNumericArray(Of SalDecimal)) As Boolean Implements ISalList.SetTabs
      Return Nothing
    End Function

    ''' <summary>
    '''	searches the list from a specified start and index for a specific substring without knowing the Item Data value that appears with the required text in the list control
    ''' </summary>
    ''' <param name="startIndex">index from which to start the search. The index of the first item in the list control is 0</param>
    ''' <param name="textToFind">string that represents the text to be found</param>
    ''' <returns>
    '''	the index of the first matching item if one is found. 
    '''	-1 if no match is found or if the list does not contain any text
    ''' </returns>
    Public Function VisListFindString(ByVal startIndex As Long, ByVal textToFind As String) As Long Implements ISalList.VisListFindString
      Try
        If (TypeOf Me.m_MySalColumn Is DropDownColumn) Then
          Dim ddColumn As DropDownColumn = CType(Me.m_MySalColumn, DropDownColumn)

          Dim itemIndex As Integer
          Dim isFound As Boolean

          ' The scan starts at 0 whatever startIndex holds, and it matches whole items by
          ' equality.
          For itemIndex = 0 To ddColumn.Items.Count - 1
            If ddColumn.Items(itemIndex) = textToFind Then
              isFound = True
              Return itemIndex
            End If
          Next
          If isFound = False Then
            Return -1
          End If
        Else
          Return -1
        End If
      Catch aoor As System.ArgumentOutOfRangeException
        SalTrace.WriteLine("SalGrid", "VisListFindString", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Error)
        Return -1
      Catch nre As System.NullReferenceException
        SalTrace.WriteLine("SalGrid", "VisListFindString", "Null Reference Exception.", TraceLevel.Error)
        Return -1
      End Try
    End Function

    ''' <summary>
    '''	replaces the existing contents of the list control with the array items in sText.
    ''' </summary>
    ''' <param name="sText">StringArray containing the text to populate in the list.</param>
    ''' <returns>
    '''	a positive number(number of items added in the listbox), if successful. Otherwise returns a negative number
    ''' </returns>
    Public Function VisListArrayPopulate(ByVal sText As StringArray) As Long Implements ISalList.VisListArrayPopulate
    End Function

    ''' <summary>
    '''	replaces the existing contents of the list with the items in sText.
    ''' </summary>
    ''' <param name="sText">SalStringArray containing the text for the items to add to the list</param>
    ''' <returns>
    ''' the number of items added to the list, if successful. If error, it returns 0.
    ''' </returns>
    Public Function VisListArrayPopulate(ByVal sText As SalArray(Of String)) As Long Implements ISalList.VisListArrayPopulate
      If (TypeOf Me.m_MySalColumn Is DropDownColumn) Then
        Dim ddColumn As DropDownColumn = CType(Me.m_MySalColumn, DropDownColumn)
        ddColumn.Clear()
        Dim value As String
        Dim addedCount As Long = 0

        ' Null and empty entries are skipped and not counted. {"a",
        ' "", "b"} adds 2 items and returns 2.
        For Each value In sText
          If Not String.IsNullOrEmpty(value) Then
            ddColumn.Add(value)
            addedCount += 1
          End If
        Next

        Return addedCount
      End If
      Return 0
    End Function

    ''' <summary>
    '''	returns the text of the item at the index specified by listItemIndex
    ''' </summary>
    ''' <param name="listItemIndex">index of the item for which to retrieve text</param>
    ''' <returns>the text of the item at the specified by listItemIndex</returns>
    Public Function VisListGetText(ByVal listItemIndex As Long) As String Implements ISalList.VisListGetText
      Try
        ' QueryTextX already returns an empty string for an index outside the list.
        Return Me.QueryTextX(listItemIndex)
      Catch aoorex As ArgumentOutOfRangeException
        SalTrace.WriteLine("SalGrid", "VisListGetText", "The specified index was outside the range of valid values.", TraceLevel.Error)
        Return String.Empty
      End Try
    End Function

    ''' <summary>
    '''	returns the index of the selected item with the focus rectangle in a list component (listbox etc)
    ''' </summary>
    ''' <returns>
    '''	the index of the item with the focus. -1 if no item is selected or if an error occurs
    ''' </returns>
    Public Function VisListGetFocusIndex() As Long Implements ISalList.VisListGetFocusIndex
      Try
        ' 0 is always reported as the focus index.
        Return 0
      Catch ex As Exception
        SalTrace.WriteLine("SalGrid", "VisListGetFocusIndex", "Exception occured", TraceLevel.Error)
        Return -1
      End Try

    End Function

    ''' <summary>
    ''' sets the focus and the corresponding index (selected item) in the listbox
    ''' </summary>
    ''' <param name="listItemIndex">index/position of the item to be set as the current item</param>
    ''' <returns>
    ''' previously focused index, if successful. Otherwise -1
    ''' </returns>
    Public Function VisListSetFocusIndex(ByVal listItemIndex As Long) As Long Implements ISalList.VisListSetFocusIndex
    End Function

    ''' <summary>
    '''	adds the string <paramref name="strTextToAdd"/> to its list definition at the end of the current list definition and also associates value <paramref name="intValueToAdd"/> with it
    ''' </summary>    
    ''' <param name="strTextToAdd">text to be added to the dropdown</param>
    ''' <param name="intValueToAdd">value to be associated with the <paramref name="strTextToAdd"/> being added to the list based on an item=data relationship. Ignored</param>
    ''' <returns>
    '''	The position of the item added if successful. Otherwise -1
    ''' </returns>
    Public Function VisListAddValue(ByVal strTextToAdd As String, ByVal intValueToAdd As Long) As Long Implements ISalList.VisListAddValue
      Try
        ' intValueToAdd is not stored. If the column is not a dropdown, the failed cast is a
        ' SystemException and is caught below, giving -1.
        CType(Me.m_MySalColumn, DropDownColumn).Items.Add(strTextToAdd)
        Return CType(Me.m_MySalColumn, DropDownColumn).Items.Count() - 1
      Catch aoorex As ArgumentOutOfRangeException
        SalTrace.WriteLine("SalListBOx", "VisListAddValue", "Index was out of range.", TraceLevel.Error)
        Return -1
      Catch nre As NullReferenceException
        SalTrace.WriteLine("SalListBOx", "VisListAddValue", "Null Reference Exception.", TraceLevel.Error)
        Return -1
      Catch sysex As SystemException
        SalTrace.WriteLine("SalListBOx", "VisListAddValue", "There is insufficient space available to add the new item to the list.", TraceLevel.Error)
        Return -1
      End Try
    End Function

    ''' <summary>
    ''' inserts a string <paramref name="strTextToInsert"/> at a specified position in the current list definition <paramref name="IndexToInsert"/> 
    ''' and associates the value <paramref name="intValueToInsert"/> with the text added to the list
    ''' </summary>
    ''' <param name="IndexToInsert">position in the current list at which the string will be inserted</param>
    ''' <param name="strTextToInsert">text to insert in the list</param>
    ''' <param name="intValueToInsert">value associated with the text being inserted to the list based on an item=data relationship. Ignored</param>
    ''' <returns>
    ''' position in the list at which the string was inserted. Otherwise -1
    ''' </returns>
    Public Function VisListInsertValue(ByVal IndexToInsert As Long, ByVal strTextToInsert As String, ByVal intValueToInsert As Long) As Long Implements ISalList.VisListInsertValue
      Dim lngReturn As Long = -1
      Dim DropDownColumn As DropDownColumn

      Try
        DropDownColumn = CType(m_MySalColumn, DropDownColumn)

        ' -1 appends and returns the new last index. Indexes below -1 change nothing.
        If IndexToInsert > -1 Then 'insert text here
          DropDownColumn.Items.Insert(CType(IndexToInsert, Integer), strTextToInsert)
          lngReturn = IndexToInsert
        ElseIf IndexToInsert = -1 Then 'append 
          DropDownColumn.Items.Add(strTextToInsert)
          lngReturn = DropDownColumn.Items.Count() - 1
        End If

      Catch aoorex As ArgumentOutOfRangeException
        SalTrace.WriteLine("SalListBox", "VisListInsertValue", "The index was greater than the count of items in the collection" & _
        "OR the index was less than zero.", TraceLevel.Error)
        lngReturn = -1
      Catch icex As InvalidCastException
        SalTrace.WriteLine("SalListBox", "VisListInsertValue", "The column is not a dropdown column.", TraceLevel.Error)
        lngReturn = -1
      End Try

      Return lngReturn
    End Function

    ''' <summary>
    '''	searches the list for the specified Item Data value.
    ''' </summary>
    ''' <param name="intStartIndex">index from which to start the search. The index of the first item in the list control is 0</param>
    ''' <param name="intValue">the value corresponding the text to be found in the list</param>
    ''' <returns>
    '''	the index of the first matching item, if a match is found. Otherwise if no match is found, returns -1
    ''' </returns>
    Public Function VisListFindValue(ByVal intStartIndex As Long, ByVal intValue As Long) As Long Implements ISalList.VisListFindValue
      Dim result As Long = -1
      Dim found As Boolean = False

      If intStartIndex > -2 AndAlso TypeOf m_MySalColumn Is DropDownColumn Then
        With CType(m_MySalColumn, DropDownColumn).Items

          Dim idx As Long
          Dim itemValue As Long


          ' Items are parsed as Long while they are compared, and items without numeric text
          ' are skipped. The search wraps around in the same way as SelectString.
          For idx = intStartIndex + 1 To .Count - 1
            If Long.TryParse(.Item(CInt(idx)), itemValue) AndAlso intValue = itemValue Then
              ' As in SelectString, this write sets SetValueByCode, so the grid treats it as
              ' programmatic.
              m_MySalGrid.SetValueByCode = True
              Me.CurrentCellValue = intValue
              m_MySalGrid.SetValueByCode = False
              result = idx
              found = True
              Exit For
            End If
          Next

          If Not found Then
            'find in higher part
            If intStartIndex > .Count - 1 Then
              intStartIndex = .Count - 1
            End If

            For idx = 0 To intStartIndex
              If Long.TryParse(.Item(CInt(idx)), itemValue) AndAlso intValue = itemValue Then
                m_MySalGrid.SetValueByCode = True
                Me.CurrentCellValue = intValue
                m_MySalGrid.SetValueByCode = False
                result = idx
                Exit For
              End If
            Next
          End If
        End With
      End If

      Return result
    End Function

    ''' <summary>
    ''' retrieves the value associated with the item at the specified index
    ''' </summary>
    ''' <param name="index">Item Data index for which the associated value is to be returned</param>
    ''' <returns>the value that is associated with the item at the specified index. If there was an error, -1 is returned</returns>
    Public Function VisListGetValue(ByVal index As Long) As Long Implements ISalList.VisListGetValue
      Dim text As String
      Dim result As Long
      Try
        text = CType(Me.m_MySalColumn, DropDownColumn).Items.Item(CInt(index))
        ' The associated value is the item's own text read as a number, so an item with
        ' non-numeric text raises a FormatException, which is caught and gives -1.
        result = Long.Parse(text)
        text = Nothing
      Catch aoorex As ArgumentOutOfRangeException
        SalTrace.WriteLine("SalListBox", "VisListGetValue", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Error)
        result = -1
      Catch nre As NullReferenceException
        SalTrace.WriteLine("SalListBOx", "VisListGetValue", "Null Reference Exception.", TraceLevel.Error)
        result = -1
      Catch fex As FormatException
        SalTrace.WriteLine("SalListBox", "VisListGetValue", "The item text is not a number.", TraceLevel.Error)
        result = -1
      Catch icex As InvalidCastException
        SalTrace.WriteLine("SalListBox", "VisListGetValue", "The column is not a dropdown column.", TraceLevel.Error)
        result = -1
      End Try

      Return result
    End Function

    Public Function VisListClearSelection() As Boolean Implements ISalList.VisListClearSelection
      Return True
    End Function

    Public Function VisListDeleteSelected() As Long Implements ISalList.VisListDeleteSelected
    End Function

    Public Function VisListScroll(ByVal nIdx As Long) As Long Implements ISalList.VisListScroll
    End Function

    Public Function VisListSetText(ByVal nIdx As Long, ByVal newText As String) As Long Implements ISalList.VisListSetText
      Try
        If (TypeOf Me.m_MySalColumn Is DropDownColumn) = False Then
          Return -1
        End If

        ' 0 means the text was replaced. An index outside the list, or a column that is not a
        ' dropdown, gives -1.
        If nIdx < 0 OrElse nIdx >= CType(Me.m_MySalColumn, DropDownColumn).Items.Count Then
          Return -1
        End If

        CType(Me.m_MySalColumn, DropDownColumn).Items(CInt(nIdx)) = newText
        Return 0
      Catch ex As Exception
        SalTrace.WriteLine("SalColumn", "VisListSetText", "Exception occured: " & ex.Message, TraceLevel.Error)
        Return -1
      End Try
    End Function

#End Region 'ISalList implementation

  End Class 'SalColumn
End Namespace
