' Writes typed values into the current row of the owning grid and swaps the grid column that backs
' this column. Each nullable FormatData overload writes DBNull when its value is null and
' otherwise forwards to its plain overload. The plain overloads, except the Long one, first check
' that the current row exists, then apply the column's format, length or case rules. The Date and
' String overloads then either push the value into the open editor or write it with SetCellValue.
' TextChange runs the column mask over the text and writes any change back through FormatData
' under re-entry guards. DefineColumn replaces the grid column at this column's index, and the
' Define/Query functions set or read type-specific flags.
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Input
Imports System.Windows
Imports Elmerio.TD.Runtime.Wpf.Emulation.DataGrid

Namespace Windows
Partial Public Class SalColumn
   Implements Elmerio.TD.Runtime.SalSystem.IVarLookupColumn

#Region "Members"

#End Region

#Region "Column properties"

#End Region

#Region "Format event handling"
   ''' <summary>
   ''' Performs data formatting for DateTime vals
   ''' </summary>
   ''' <param name="Val">Value set</param>
   Protected Overridable Sub FormatData(Val As Date)
      'if there is no displayable row bail out.
      If m_MySalGrid.CurrentRowNum >= m_MySalGrid.DataTable.Rows.Count Then Return
      'get underlying dataRowView
      Dim rowView As DataRowView = m_MySalGrid.DataTable.DefaultView(m_MySalGrid.CurrentRowNum)
      Dim sValue As String
      ' A DateTime column stores the raw Date unformatted. The editor is used only while the grid
      ' is editing this column and a current cell exists, so the new value reaches the open editor
      ' rather than only the row.
      If DataType = SalWindows.DT_DateTime Then
         If m_MySalGrid.IsInEditMode AndAlso m_MySalGrid.CurrentColumnIdx = m_intColumnIndex AndAlso m_MySalGrid.CurrentCell IsNot Nothing Then
            m_MySalGrid.CurrentCell.SetEditorValue(Val)
         Else
            m_MySalGrid.SetCellValue(m_MySalGrid.CurrentRowNum, m_intColumnIndex, Val)
         End If
         Return
      End If
      ' Other data types receive text built from m_intFormat; Country selects the format provider
      ' for the locale-dependent cases.
      Select Case m_intFormat
         Case SalFormat.Format.FMT_ShortDate
            sValue = Val.ToString("d", SalFormat.GetFormatProvider(Country))
            Exit Select
         Case SalFormat.Format.FMT_LongDate
            sValue = SalFormat.FormatDateTime(Val, Country)
            Exit Select
         Case SalFormat.Format.FMT_Time
            sValue = SalFormat.FormatTime(Val, Country)
            Exit Select
         Case SalFormat.Format.FMT_Custom
            sValue = Val.ToString(m_strPicture, SalFormat.GetFormatProvider(Country))
            Exit Select
         Case SalFormat.Format.FMT_SQLyyyy_mm_dd
            sValue = Val.ToString("yyyy-MM-dd-HH.mm.ss")
            ' Milliseconds are widened to a six-digit fraction: 5 ms becomes 5000, giving
            ' ".005000". Zero milliseconds add no fraction.
            If (Val.Millisecond <> 0) Then sValue += "." + (Val.Millisecond * 1000).ToString("D6")
         Case Else
            sValue = Val.ToString()
      End Select
      ' If writing the text throws, the raw Date is written instead.
      Try
         m_MySalGrid.SetCellValue(m_MySalGrid.CurrentRowNum, m_intColumnIndex, sValue)
      Catch ex As Exception
         m_MySalGrid.SetCellValue(m_MySalGrid.CurrentRowNum, m_intColumnIndex, Val)
      End Try
   End Sub

   ''' <summary>
   ''' Helper function which handles formatting of SalDate values.
   ''' </summary>
   ''' <param name="Val">Value set</param>
   Protected Overridable Sub FormatData(Val As SalSystem.SalDate)
      ' A null SalDate clears the cell to DBNull directly in the DefaultView, bypassing
      ' SetCellValue and the editor. This only happens when the current row index is inside the
      ' table.
      If Val.IsNull Then
         If m_MySalGrid.CurrentRowNum < m_MySalGrid.DataTable.Rows.Count Then
            m_MySalGrid.DataTable.DefaultView(m_MySalGrid.CurrentRowNum)(m_intColumnIndex) = DBNull.Value
         End If
      Else
         FormatData(Val.Value)
      End If
   End Sub

   ''' <summary>
   ''' Performs data formatting for text given as String
   ''' </summary>
   ''' <param name="Val">Value set</param>
   Protected Overridable Sub FormatData(Val As String)
      If m_MySalGrid.CurrentRowNum >= m_MySalGrid.DataTable.Rows.Count Then Return
      ' A null or empty string is stored as DBNull, never as empty text.
      If String.IsNullOrEmpty(Val) Then
         m_MySalGrid.DataTable.DefaultView(m_MySalGrid.CurrentRowNum)(m_intColumnIndex) = DBNull.Value
         Return
      End If
      ' m_maxDataLength truncates the text: with a limit of 5, "ABCDEFG" becomes "ABCDE". A limit
      ' of zero or less means no truncation.
      Dim nCount As Integer = CInt(m_maxDataLength)
      If nCount > 0 AndAlso nCount < Val.Length Then
         Val = Val.Substring(0, nCount)
      End If
      ' Case conversion happens after truncation and uses the current culture.
      If Format = SalFormat.Format.FMT_Lowercase Then
         Val = Val.ToLower()
      ElseIf Format = SalFormat.Format.FMT_Uppercase Then
         Val = Val.ToUpper()
      End If
      ' Uses the same editor-or-cell rule as the DateTime path.
      If (m_MySalGrid.IsInEditMode AndAlso m_MySalGrid.CurrentColumnIdx = m_intColumnIndex AndAlso m_MySalGrid.CurrentCell IsNot Nothing) Then
         m_MySalGrid.CurrentCell.SetEditorValue(Val)
      Else
         m_MySalGrid.SetCellValue(m_MySalGrid.CurrentRowNum, m_intColumnIndex, Val)
      End If
   End Sub

   ''' <summary>
   ''' Helper function which handles SalLong and Long values.
   ''' </summary>
   ''' <param name="Val">Long Value.</param>
   Protected Overridable Sub FormatData(Val As SalSystem.SalLong)
      ' Null handling is the same as for SalDate: DBNull is written only for an existing row.
      If Val.IsNull Then
         If m_MySalGrid.CurrentRowNum < m_MySalGrid.DataTable.Rows.Count Then
            m_MySalGrid.DataTable.DefaultView(m_MySalGrid.CurrentRowNum)(m_intColumnIndex) = DBNull.Value
         End If
      Else
         FormatData(Val.Value)
      End If
   End Sub

   ''' <summary>
   ''' Long values are written unformatted, whatever the format setting.
   ''' </summary>
   Protected Overridable Sub FormatData(Val As Long)
      If m_MySalGrid.CurrentRowNum >= m_MySalGrid.DataTable.Rows.Count Then Return
      m_MySalGrid.SetCellValue(m_MySalGrid.CurrentRowNum, m_intColumnIndex, Val)
   End Sub

   ''' <summary>
   ''' Helper that handles SalDecimal and decimal values.
   ''' </summary>
   ''' <param name="Val">Decimal Value</param>
   Protected Overridable Sub FormatData(Val As SalSystem.SalDecimal)
      ' Null handling is the same as for SalDate.
      If Val.IsNull Then
         If m_MySalGrid.CurrentRowNum < m_MySalGrid.DataTable.Rows.Count Then
            m_MySalGrid.DataTable.DefaultView(m_MySalGrid.CurrentRowNum)(m_intColumnIndex) = DBNull.Value
         End If
      Else
         FormatData(Val.Value)
      End If
   End Sub

   Protected Overridable Sub FormatData(Val As Decimal)
      If m_MySalGrid.CurrentRowNum >= m_MySalGrid.DataTable.Rows.Count Then Return
      ' Currency values are rounded before either write path, half away from zero, so 2.345
      ' becomes 2.35 and -2.345 becomes -2.35.
      If m_intFormat = SalFormat.Format.FMT_Currency Then
         Val = Decimal.Round(Val, 2, MidpointRounding.AwayFromZero)
      End If
      ' Number columns keep the decimal value. Other types get text formatted with the current
      ' culture, not Country as in the Date overload.
      If DataType = SalWindows.DT_Number Then
         m_MySalGrid.SetCellValue(m_MySalGrid.CurrentRowNum, m_intColumnIndex, Val)
      Else
         Dim sValue As String
         Select Case m_intFormat
             Case SalFormat.Format.FMT_Numeric
                 sValue = Val.ToString("N")
             Case SalFormat.Format.FMT_Percent
                 ' "P" multiplies by 100, so 0.25 shows as 25 with the culture's percent sign.
                 sValue = Val.ToString("P")
             Case SalFormat.Format.FMT_Currency
                sValue = Val.ToString("C")
             Case SalFormat.Format.FMT_Custom
                sValue = Val.ToString(m_strPicture)
             Case Else
                sValue = Val.ToString("G")
         End Select
         m_MySalGrid.SetCellValue(m_MySalGrid.CurrentRowNum, m_intColumnIndex, sValue)
      End If
   End Sub

#End Region

#Region "Define Column"

   ''' <summary>
   ''' Overridable hook, empty here; TextChange calls it before any mask is applied.
   ''' </summary>
   Protected Overridable Sub FormatChange()
   End Sub

   ''' <summary>
   ''' Called after the current cell's text changed, as a text field's text change: the format
   ''' change runs and the column's mask is applied to the text, which is written back by code.
   ''' </summary>
   Protected Sub TextChange()
      ' Writing the masked text back can raise a text change again; m_bChangingText stops that
      ' nested call from reapplying the mask.
      If m_bChangingText Then Return
      FormatChange()
      ' Without a mask only FormatChange runs.
      If m_strMask = String.Empty Then Return
      Dim str As String = Me.Text
      ' The masked text is written back only when ApplyMask reports success and str then differs
      ' from the current text.
      If SalFormat.ApplyMask(str, m_strMask) Then
         If str <> Me.Text Then
            ' SetValueByCode is raised for the write so it counts as code-made, then restored to
            ' the caller's setting.
            Dim origSkipEventFlag As Boolean = SetValueByCode
            m_bChangingText = True
            SetValueByCode = True
            FormatData(str)
            SetValueByCode = origSkipEventFlag
            m_bChangingText = False
         End If
         ' The masked text is recorded whenever ApplyMask succeeds, even when it matched the
         ' existing text.
         m_strExistingText = str
      End If
   End Sub

   Private Sub DefineColumn(colType As Type)
      ' Requesting the type the column already has changes nothing, so existing handlers and
      ' settings stay.
      If m_MySalColumn.[GetType]().Equals(colType) Then
         Return
      End If
      ' colType must have a parameterless constructor, implement IDataGridColumn and be a
      ' GridViewColumn, or the casts here and below throw.
      Dim newDataGridColumn = DirectCast(Activator.CreateInstance(colType), Common.IDataGridColumn)
      ' The font is read from the old column before replacement and reapplied once the new one is
      ' in the grid.
      Dim Font As System.Drawing.Font = m_MySalColumn.Font
      newDataGridColumn.ColumnId = ColumnId
      newDataGridColumn.HeaderText = m_MySalColumn.HeaderText
      newDataGridColumn.ColumnWidth = m_MySalColumn.ColumnWidth
      newDataGridColumn.Visible = True
      newDataGridColumn.BindingPath = m_MySalColumn.BindingPath
      ' The new column reports cell changes to HandleCellChanged like the one it replaces.
      AddHandler newDataGridColumn.OnChange, AddressOf HandleCellChanged
      m_MySalColumn = newDataGridColumn
      CType(newDataGridColumn, GridViewColumn).Background = m_MySalGrid.Background
      ' Removing and inserting at m_intColumnIndex keeps the column's position, so that index
      ' stays valid for the FormatData writes.
      m_MySalGrid.Columns.RemoveAt(m_intColumnIndex)
      m_MySalGrid.Columns.Insert(m_intColumnIndex, CType(newDataGridColumn, GridViewColumn))
      m_MySalColumn.Font = Font
   End Sub

    ''' <summary>
    ''' Bit 1 of flags only ever sets IgnoreCase to True; a clear bit leaves it as it was.
    ''' </summary>
    Public Function DefineCheckBoxColumn(flags As Long, checkedValue As String, uncheckValue As String) As Boolean
        DefineColumn(GetType(CheckBoxColumn))
        If ((flags And 1) = 1) Then IgnoreCase = True
        CheckBoxValue = checkedValue
        UnCheckBoxValue = uncheckValue
        Return True
    End Function

    ''' <summary>
    ''' Same rules as the check box version, with the flags test done on a SalDecimal.
    ''' </summary>
    Public Function DefineRadioButtonColumn(flags As SalSystem.SalDecimal, checkedValue As String, uncheckValue As String) As Boolean
        DefineColumn(GetType(RadioButtonColumn))
        If ((flags And 1) = 1) Then IgnoreCase = True
        CheckBoxValue = checkedValue
        UnCheckBoxValue = uncheckValue
        Return True
    End Function

   ''' <summary>
   ''' Bit 1 turns on ascending sorting and bit 8 enables the drop-down column; both are set on the
   ''' new column after the swap.
   ''' </summary>
   Public Function DefineDropDownListColumn(flags As Long, nLines As Long) As Boolean
      DefineColumn(GetType(DropDownColumn))
      Dim col As DropDownColumn = DirectCast(m_MySalColumn, DropDownColumn)
      If (flags And 1) = 1 Then col.SortingState = SortingState.Ascending
      If (flags And 8) = 8 Then col.IsEnabled = True
      Return True
   End Function

   ''' <summary>
   ''' Only swaps the column type; the arguments are not read.
   ''' </summary>
   Public Function DefinePopupEditColumn(flags As Long, nLines As Long) As Boolean
      DefineColumn(GetType(PopupEditColumn))
      Return True
   End Function

#Region "Future Column handling"

   ''' <summary>
   ''' Each Friend helper swaps in one column type and always returns True.
   ''' </summary>
   Friend Function DefineButtonColumn() As Boolean
      DefineColumn(GetType(ButtonColumn))
      Return True
   End Function

   Friend Function DefineDateTimeColumn() As Boolean
      DefineColumn(GetType(DateTimeColumn))
      Return True
   End Function

   Friend Function DefineTextColumn() As Boolean
      DefineColumn(GetType(TextColumn))
      Return True
   End Function

   Friend Function DefinePasswordColumn() As Boolean
      DefineColumn(GetType(PasswordColumn))
      Return True
   End Function

   Friend Function DefineProgressColumn() As Boolean
      DefineColumn(GetType(ProgressBarColumn))
      Return True
   End Function

   Friend Function DefineDurationColumn() As Boolean
      DefineColumn(GetType(DurationColumn))
      Return True
   End Function

   Friend Function DefineCheckBoxTitleColumn() As Boolean
      DefineColumn(GetType(CheckBoxTitleColumn))
      Return True
   End Function

   Friend Function DefineRadioColumn() As Boolean
      DefineColumn(GetType(RadioButtonColumn))
      Return True
   End Function

   Friend Function DefinePictureColumn() As Boolean
      DefineColumn(GetType(ImageColumn))
      Return True
   End Function

   Friend Function DefineHyperlinkColumn() As Boolean
      DefineColumn(GetType(HyperlinkColumn))
      Return True
   End Function

#End Region

#End Region

#Region "Query Column"

    ''' <summary>
    ''' The text values and flags are returned whatever the column type; the result is True only for
    ''' a CheckBoxColumn.
    ''' </summary>
    Public Function QueryCheckBoxColumn(ByRef flags As SalSystem.SalDecimal, ByRef checkedValue As String, ByRef uncheckValue As String) As Boolean
        checkedValue = m_CheckedValue
        uncheckValue = m_UnCheckedValue
        If m_IgnoreCase Then
            flags = 1D
        Else
            flags = 0D
        End If
        Return TypeOf m_MySalColumn Is CheckBoxColumn
    End Function

   ''' <summary>
   ''' Mirrors DefineDropDownListColumn. A sorted, enabled column reports 1 Or 8 = 9, and any sort
   ''' other than None, including descending, sets bit 1.
   ''' </summary>
   Public Function QueryDropDownListColumn(ByRef nFlags As Long, ByRef nLines As Long) As Boolean
      nFlags = 0
      If TypeOf m_MySalColumn Is DropDownColumn Then
         Dim col As DropDownColumn = DirectCast(m_MySalColumn, DropDownColumn)
         If Not col.SortingState = SortingState.None Then
            nFlags = 1
         End If
         If col.IsEnabled Then
            nFlags = nFlags Or 8
         End If
         Return True
      Else
         Return False
      End If
   End Function

   ''' <summary>
   ''' Always reports zero flags and lines; the result only tells whether the column is a
   ''' PopupEditColumn.
   ''' </summary>
   Public Function QueryPopupEditColumn(ByRef flags As SalSystem.SalDecimal, ByRef nLines As SalSystem.SalDecimal) As Boolean
      flags = 0D
      nLines = 0D
      Return TypeOf m_MySalColumn Is PopupEditColumn
   End Function

#End Region

End Class
End Namespace
