' Lets a grid column act as a field control: late-bound member access, label and status-bar
' handling, clipboard operations on the current cell, display formatting, input masks, pictures
' and validation of the typed text. Reads and writes of the current cell go through
' CurrentCellValue, which picks the grid's row number and converts values to the DataTable
' column's type. Format, Picture and ExtendedFormat store the chosen format and push a .NET
' composite format string such as "{0:N}" onto the underlying grid column. Programmatic text
' changes are bracketed by raising and lowering a SetValueByCode flag. The validation methods
' parse Text or StrippedText with the format provider built from Country and report success only
' when parsing does not throw.
Imports System.Globalization

Imports Elmerio.TD.Common
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
Imports Elmerio.TD.Wpf.Common

Namespace Windows
Partial Public Class SalColumn
	Implements ISalField, IMessageable, ISalList, ISalCheckable, IVarLookupColumn
	' Member variables

	Public Function GetParentGrid() As IVarLookupParent Implements IVarLookupColumn.GetParentGrid
		Try
			' Returns the grid only when it implements IVarLookupParent; otherwise, or if the type
			' test throws, the exception is traced and the caller gets Nothing.
			If TypeOf m_MySalGrid Is IVarLookupParent Then
				Return m_MySalGrid
			End If
		Catch ex As Exception
			SalTrace.WriteLine("SalColumn", "GetParentGrid", ex.Message, TraceLevel.Error)
		End Try
		Return Nothing
	End Function
	Public Function LateGet(ByVal varName As String) As Object Implements Elmerio.TD.Runtime.SalSystem.IVarLookupColumn.LateGet
		' Convenience overload: a name that is not found yields Nothing instead of being treated
		' as an error.
		Return LateGet(varName, False)
	End Function

	Public Function LateGet(ByVal varName As String, ByVal errorOnNotFound As Boolean) As Object Implements Elmerio.TD.Runtime.SalSystem.IVarLookupColumn.LateGet
        Dim returnValue As Object = Nothing

        ' LateGetHelper fills returnValue by reference and reports whether the name resolved, so a
        ' missing name and a member that holds Nothing both come back as Nothing.
        If SalReflection.LateGetHelper(Me, varName, returnValue, errorOnNotFound) Then
            Return returnValue
        End If

        Return Nothing
	End Function

	Public Sub LateSet(ByVal varName As String, ByVal newValue As Object) Implements Elmerio.TD.Runtime.SalSystem.IVarLookupColumn.LateSet
        LateSet(varName, newValue, False)
	End Sub

    Public Sub LateSet(ByVal varName As String, ByVal newValue As Object, ByVal errorOnNotFound As Boolean) Implements Elmerio.TD.Runtime.SalSystem.IVarLookupColumn.LateSet
        ' The helper's result is discarded, so a failed set is only visible through whatever the
        ' helper itself does when errorOnNotFound is True.
        SalReflection.LateSetHelper(Me, varName, newValue, errorOnNotFound)
    End Sub

    Public Function ClearField() As Boolean Implements ISalControl.ClearField
        Try
            ' The flag is raised so change handlers can tell the empty text came from code rather
            ' than from the user; it is lowered again in both the success and the exception path
            ' so it is not left set.
            SetValueByCode = True
            Me.Text = String.Empty
            SetValueByCode = False
            ClearField = True
        Catch e As Exception
            SalTrace.WriteLine("SalColumn", "ClearField", "Exception occured: " & e.Message, TraceLevel.Error)
            SetValueByCode = False
            ClearField = False
        End Try
    End Function
    Public Function VisWinSetTabOrder(ByVal insertAfterControl As ISalControl) As Boolean Implements ISalControl.VisWinSetTabOrder

    End Function
    Public Function DisableControlAndLabel() As Boolean Implements ISalControl.DisableControlAndLabel
		' The label is optional, while the column is not checked for Nothing here; the column is
		' made read-only rather than disabled, and the result is always True.
		If Me.m_lblMyLabel IsNot Nothing Then
            Me.m_lblMyLabel.Enabled = False
		End If
		Me.m_MySalColumn.IsReadOnly = True
		Return True
	End Function

	Public Function EnableControlAndLabel() As Boolean Implements ISalControl.EnableControlAndLabel
		If Me.m_lblMyLabel IsNot Nothing Then
            Me.m_lblMyLabel.Enabled = True
		End If
		Me.m_MySalColumn.IsReadOnly = False
		Return True
	End Function

	Public Function GetControlLabelText(ByRef strText As String, ByVal Length As Long) As Long Implements ISalControl.GetControlLabelText
		If Me.m_lblMyLabel Is Nothing Then
			strText = String.Empty
			Return 0
        End If
		' Copies at most Length characters, e.g. label "Customer name" with Length 8 gives
		' "Customer" and returns 8; Math.Min stops Substring from running past the end when Length
		' exceeds the text.
		strText = Me.m_lblMyLabel.Text.Substring(0, CInt(Math.Min(Length, Me.m_lblMyLabel.Text.Length)))
		Return strText.Length
	End Function

	Public Function HideControlAndLabel() As Boolean Implements ISalControl.HideControlAndLabel
		' Returns True only when visibility actually changed; a missing column or one that is
		' already hidden gives False and leaves the label alone.
		If Me.m_MySalColumn Is Nothing Then
			Return False
		End If
		If Me.m_MySalColumn.IsVisible Then
			Me.m_MySalColumn.IsVisible = False
			If Not Me.m_lblMyLabel Is Nothing Then
                Me.m_lblMyLabel.Visible = False
			End If
			Return True
		Else
			Return False
        End If
    End Function

    Public Sub InitializeLabel() Implements ISalControl.InitializeLabel
        If Not String.IsNullOrEmpty(Me.m_labelName) Then
            ' Searches the grid's parent container for the first Label whose name matches
            ' m_labelName; if none matches, Label keeps its current value.
            For Each ctl As IControl In m_MySalGrid.ParentControl.Controls
                If ctl.Name = Me.m_labelName AndAlso TypeOf (ctl) Is Elmerio.TD.Runtime.Wpf.Emulation.Label Then
                    Me.Label = CType(ctl, Elmerio.TD.Runtime.Wpf.Emulation.Label)
                    Return
                End If
            Next
        End If
    End Sub

    Public Function SetControlLabelText(ByVal strText As String) As Boolean Implements ISalControl.SetControlLabelText
        ' Accepts the request and reports success without changing any text.
        Return True
    End Function

    Public Function StatusGetText(ByRef Text As String, ByVal MaxLen As Long) As Long Implements ISalControl.StatusGetText
        Dim currentIndex As Integer
        Dim returnLength As Long = 0
        Dim parentForm As Elmerio.TD.Runtime.Wpf.Emulation.Form = SalManagedForm.GetParentForm(Me)
        ' Uses the first control on the parent form whose runtime type name is exactly
        ' "StatusBar"; e.g. status text "Ready" with MaxLen 3 sets Text to "Rea" and returns 3,
        ' while no status bar leaves Text untouched and returns 0.
        For currentIndex = 0 To parentForm.Controls.Count - 1
            If TypeName(parentForm.Controls(currentIndex)) = "StatusBar" Then
                Text = Left(parentForm.Controls(currentIndex).Text, CInt(MaxLen))
                returnLength = Text.Length
                Exit For
            End If
        Next
        Return returnLength
    End Function

    Public Function StatusSetText(ByVal Text As String) As Boolean Implements ISalControl.StatusSetText
        Dim bSuccess As Boolean = False
        Dim currentIndex As Integer
        Dim parentForm As Elmerio.TD.Runtime.Wpf.Emulation.Form = SalManagedForm.GetParentForm(Me)
        ' Writes to the first control whose type name is "StatusBar" and returns False when the
        ' form has none.
        For currentIndex = 0 To parentForm.Controls.Count - 1
            If TypeName(parentForm.Controls(currentIndex)) = "StatusBar" Then
                parentForm.Controls(currentIndex).Text = Text
                bSuccess = True
                Exit For
            End If
        Next
        Return bSuccess
    End Function
    Public Function ShowControlAndLabel() As Boolean Implements ISalControl.ShowControlAndLabel
        ' Unlike HideControlAndLabel there is no check for a missing column or current visibility;
        ' the result is always True.
        Me.m_MySalColumn.IsVisible = True
        If Not Me.m_lblMyLabel Is Nothing Then
            Me.m_lblMyLabel.Visible = True
        End If
        Return True

    End Function
    Public Function GetWindowLabel() As ISalWindow Implements ISalControl.GetWindowLabel
        ' A label is exposed as a window only when the global bStaticsAsWindows switch is on and
        ' the label implements ISalWindow.
        If SalManagedForm.bStaticsAsWindows AndAlso TypeOf Me.Label Is ISalWindow Then
            Return CType(Me.Label, ISalWindow)
        End If
        Return Nothing
    End Function
    '/// ***** Methods supported by field controls *****
    Public Function C_u_t() As Boolean Implements ISalControl.C_u_t
        Try
            ' The value is placed on the clipboard before the cell is cleared, so a clipboard
            ' failure jumps to the Catch with the cell unchanged.
            Elmerio.TD.Runtime.Wpf.Emulation.Clipboard.SetDataObject(Me.CurrentCellValue)
            Me.CurrentCellValue = Nothing
            C_u_t = True
        Catch e As Exception
            SalTrace.WriteLine("SalColumn", "C_u_t", "Exception occured: " & e.Message, TraceLevel.Error)
            C_u_t = False
        End Try
    End Function
    Public Function Can_Cut() As Boolean Implements ISalControl.Can_Cut
        ' The grid is cast to Telerik's GridViewDataControl to read its current column, so cutting
        ' is offered only for an enabled column that currently holds focus in the grid.
        Can_Cut = (Me.Enabled AndAlso CType(Me.m_MySalGrid, Telerik.Windows.Controls.GridView.GridViewDataControl).CurrentColumn.Equals(Me.m_MySalColumn))
    End Function
    Public Function Can_Paste() As Boolean Implements ISalControl.Can_Paste
        Try
            If Me.Enabled Then
                ' The function result defaults to False, so a disabled column or a clipboard
                ' without text returns False without any assignment.
                If Elmerio.TD.Runtime.Wpf.Emulation.Clipboard.GetDataObject().GetDataPresent(System.Windows.DataFormats.Text) Then
                    Can_Paste = True
                    Exit Function
                End If
            End If
        Catch e As Exception
            SalTrace.WriteLine("SalColumn", "Can_Paste", "Exception occured: " & e.Message, TraceLevel.Error)
            Can_Paste = False
        End Try
    End Function
    Public Function Can_Undo() As Boolean Implements ISalControl.Can_Undo
        ' Undo state is owned by the grid; this column only asks about the current cell.
        Return m_MySalGrid.CanUndoCurrentCell()
    End Function
    Public Function Cleared() As Boolean Implements ISalControl.Cleared
        Return True
    End Function
    Public Function Copied() As Boolean Implements ISalControl.Copied
        ' On an exception the trace is written and the function falls through with its default
        ' result of False.
        Try
            Elmerio.TD.Runtime.Wpf.Emulation.Clipboard.SetDataObject(Me.CurrentCellValue)
            Return True
        Catch e As Exception
            SalTrace.WriteLine("SalColumn", "Copied", "Exception occured: " & e.Message, TraceLevel.Error)
        End Try
    End Function
    Public Function Pasted() As Boolean Implements ISalControl.Pasted
        Try
            Dim iDataObject As System.Windows.IDataObject = Elmerio.TD.Runtime.Wpf.Emulation.Clipboard.GetDataObject()

            ' When the clipboard holds no text nothing is written, yet the method still returns
            ' True below.
            If iDataObject.GetDataPresent(System.Windows.DataFormats.Text) Then
                ' in order to access DataRow items and assign new values we need to convert data from clipboard to the right type
                ' otherwise we will get following results
                ' DBNull: 1) if the value is not a number, hence FMT_Unformatted causes an arithmetic overflow
                '         2) the value is within a valid range, but format applied makes it invalid
                ' NO CHANGE: if we don't apply format, value will not be DBNull, whether it's valid or invalid, 
                '            but the value will not be formatted as per format rules

                Dim sValue As String = iDataObject.GetData(System.Windows.DataFormats.Text).ToString()
                ' Get the type of this field from the data table - this will prevent conversion errors
                Dim curType As Type = Me.m_MySalGrid.DataTable.Columns(m_intColumnIndex).DataType


                ' Uses the current culture, e.g. "12.5" becomes 12.5D for a Decimal column; text
                ' that cannot convert throws, is traced, and returns False before any cell is
                ' touched.
                Dim objValue As Object = Convert.ChangeType(sValue, curType)

                ' now since the value is set properly without any conversion exceptions, assign it to the cell
                Me.CellValue(Me.m_MySalGrid.CurrentRowNum) = objValue
                ' the cell value should be copied explicitly in the DB column
                Me.CurrentCellValue = sValue

                ' Recorded only after both the view row and the current cell were written.
                Me.m_bCanUndo = True
            End If
            Return True
        Catch e As Exception
            SalTrace.WriteLine("SalColumn", "Pasted", "Exception occured: " & e.Message, TraceLevel.Error)
        End Try

        Return False
    End Function
    Public Function Undone() As Boolean Implements ISalControl.Undone
        ' Only reports whether the grid could undo the current cell; no undo is carried out here.
        If Can_Undo() Then
            Return True
        End If
        Return False
    End Function
    '/// ***** Methods supported by context menu ******
    Public Function ContextMenuSetPopup(ByVal menuName As SalContextMenu, ByVal flags As Long) As Boolean Implements ISalField.ContextMenuSetPopup
        ' Writes a warning and returns the default False.
        SalTrace.WriteLine("SalColumn", "ContextMenuSetPopup", "Not implemented", TraceLevel.Warning)
    End Function

	'/// ***** Properties supported by field controls *****
	Public Overridable ReadOnly Property DataType() As Long Implements ISalField.DataType
		Get
			' The base column reports 0; each DataType-driven branch in this class compares the
			' value against the SalWindows DT_ constants.
			Return 0
		End Get
	End Property
	' Returns row value/text (simplifying gets/sets in this class)
	Friend Property CurrentCellValue() As Object
		Get
            ' Rows inside the grid's RowCount are read through the grid; a non-negative index past
            ' RowCount falls back to the DataTable rows, and a negative or out-of-table index
            ' gives Nothing.
            If m_MySalGrid.CurrentRowNum >= 0 AndAlso m_MySalGrid.CurrentRowNum < m_MySalGrid.RowCount Then
                Return m_MySalGrid.GetCellValue(Me.m_intColumnIndex, m_MySalGrid.CurrentRowNum)
            ElseIf m_MySalGrid.CurrentRowNum >= 0 Then
                Dim table As DataTable = m_MySalGrid.DataTable
                If m_MySalGrid.CurrentRowNum < table.Rows.Count Then
                    Return table.Rows(m_MySalGrid.CurrentRowNum)(m_intColumnIndex)
                End If
            End If
            Return Nothing
        End Get
        Set(ByVal value As Object)
            ' An empty string becomes DBNull for DateTime columns and Nothing for others, so
            ' clearing or undoing to empty does not fail type conversion; other values are
            ' converted to the column type, e.g. "42" into an Int32 column becomes 42.
            Dim objValue As Object = value
            If Not objValue Is Nothing Then
                Dim colType As Type = m_MySalGrid.DataTable.Columns(m_intColumnIndex).DataType
                If TypeOf (value) Is String AndAlso CStr(value) = "" Then
                    ' for undo empty value
                    If colType Is GetType(System.DateTime) Then
                        objValue = DBNull.Value
                    Else
                        objValue = Nothing
                    End If
                Else
                    Try
                        ' A failed conversion is swallowed and the original value is passed on
                        ' unchanged to SetCellValue.
                        objValue = Convert.ChangeType(objValue, colType)
                    Catch ex As Exception
                    End Try
                End If
            End If
            m_MySalGrid.SetCellValue(CType(m_MySalColumn, Telerik.Windows.Controls.GridViewColumn), m_MySalGrid.CurrentRowNum, objValue)
        End Set
    End Property
    Default Friend Property CellValue(ByVal rowIdx As Integer) As Object
        Get
            ' Reads go through the column, while writes go through DataTable.DefaultView, so on
            ' writes rowIdx is a position in the sorted or filtered view rather than in the table.
            Return Me.m_MySalColumn.GetCellValue(rowIdx)
        End Get
        Set(ByVal Value As Object)
            Me.m_MySalGrid.DataTable.DefaultView.Item(rowIdx).Item(m_intColumnIndex) = Value
        End Set
    End Property
    Friend ReadOnly Property CellText(ByVal rowIdx As Integer) As String
        Get
            ' Nothing becomes an empty string; DBNull.ToString also yields an empty string.
            Dim objValue As Object = CellValue(rowIdx)
            If objValue IsNot Nothing Then
                Return objValue.ToString()
            End If
            Return String.Empty
        End Get
    End Property

#Region " Datatype handling "

    Private Function GetFormattedText(ByVal value As Object, ByVal format As SalFormat.Format) As String
        ' A null cell value cannot be formatted (nor cast to boolean for CheckBox columns).
        If value Is Nothing OrElse TypeOf value Is DBNull Then
            Return String.Empty
        End If
        ' It is not safe to display a CheckBox column as "text" which is not user editable anyway.
        If (TypeOf m_MySalColumn Is CheckBoxColumn OrElse TypeOf m_MySalColumn Is RadioButtonColumn) Then
            ' Check and radio columns show CheckBoxValue or UnCheckBoxValue; a value that cannot
            ' convert to Boolean throws here.
            Dim value1 As Boolean = CType(value, Boolean)
            If value1 Then
                Return CheckBoxValue
            Else
                Return UnCheckBoxValue
            End If
        Else

            Select Case Me.DataType
                Case SalWindows.DT_Number
                    ' Number formatting applies only to a boxed Decimal; any other value type
                    ' drops through to the plain ToString below.
                    If TypeOf value Is Decimal Then
                        Return SalFormat.FormatNumber(CType(value, Decimal), format, Me.m_strPicture, Me.m_Country)
                    End If
                Case SalWindows.DT_DateTime
                    ' Likewise only a boxed Date is formatted with the picture and country; other
                    ' values fall through to ToString.
                    If TypeOf value Is Date Then
                        Return SalFormat.FormatDateTime(CType(value, Date), format, m_strPicture, Me.m_Country)
                    End If
                Case Else
                    ' convert text to lower case
                    If format = SalFormat.Format.FMT_Lowercase Then
                        Return value.ToString().ToLower()
                    ElseIf format = SalFormat.Format.FMT_Uppercase Then
                        Return value.ToString().ToUpper()
                    End If
            End Select


            Return value.ToString()
        End If
    End Function

    Public Function FieldToStr(ByRef strValue As String, ByVal blnFormat As Boolean) As Boolean Implements ISalField.FieldToStr
		If blnFormat Then
			' blnFormat picks between the column's own format and FMT_Unformatted; the same
			' CurrentCellValue is used either way and the result is always True.
			strValue = GetFormattedText(CurrentCellValue, m_intFormat)
		Else
			strValue = GetFormattedText(CurrentCellValue, SalFormat.Format.FMT_Unformatted)
        End If
        Return True
	End Function

	Public Property Format() As SalFormat.Format Implements ISalField.Format
		Get
			Return m_intFormat
		End Get
        Set(ByVal Value As SalFormat.Format)
            ' The format is stored first because SetColumnFormat reads m_intFormat to build the
            ' column's format string.
            m_intFormat = Value
            SetColumnFormat()
        End Set
    End Property

	Public Property ExtendedFormat() As String
		Get
			' For a picture the picture itself is returned; otherwise the enum name loses its
			' first four characters, e.g. FMT_Number gives "Number".
			If Me.m_intFormat = SalFormat.Format.FMT_Picture Then
                Return Me.Picture
            End If
            Return Me.Format.ToString().Substring(4)
        End Get
        Set(ByVal Value As String)
            Dim tdFormat As SalFormat.Format
            Dim tdPicture As String = Nothing
			' "Invisible" does not change the format; it makes the column color transparent
			' through the grid.
			If Value = "Invisible" Then
                Me.m_MySalGrid.SetCellProperty(SalReturnStatus.I_OK, SalCellProperty.P_Column_Color, 0, Me.ColumnId, System.Drawing.Color.Transparent)
			Else
				' No predefined enum member string exactly match the property string value.
				If String.IsNullOrEmpty(Value) Then
					Me.Format = SalFormat.Format.FMT_Unformatted
				Else
					' Parses the text into a format and optional picture; a picture goes through
					' the Picture setter, which sets FMT_Picture itself.
					SalFormat.ToFomratEnum(Value, tdFormat, tdPicture)
					If tdFormat = SalFormat.Format.FMT_Picture Then
						Me.Picture = tdPicture
					Else
						Me.Format = tdFormat
					End If
				End If
            End If

        End Set
    End Property

    ''' <summary>
    ''' Applies the format set on this column to the associated cell.
    ''' </summary>
    Private Sub SetAndApplyColumnFormat()
        Select Case Me.m_intFormat
            ' Unformatted leaves the text as is; lower and upper case rewrite the text, while any
            ' other format only reformats its display through FormatData.
            Case SalFormat.Format.FMT_Unformatted
            Case SalFormat.Format.FMT_Lowercase
                ' Raised on the grid rather than on this column so the grid treats the rewritten
                ' text as a programmatic change.
                Me.m_MySalGrid.SetValueByCode = True
                Me.Text = LCase(Me.Text)
                Me.m_MySalGrid.SetValueByCode = False
            Case SalFormat.Format.FMT_Uppercase
                Me.m_MySalGrid.SetValueByCode = True
                Me.Text = UCase(Me.Text)
                Me.m_MySalGrid.SetValueByCode = False
            Case Else
                'Base behavior is to not change the data end point (cell) 
                'but simply display it differently.
                Me.m_MySalGrid.SetValueByCode = True
                Me.FormatData(Me.Text)
                Me.m_MySalGrid.SetValueByCode = False
        End Select
    End Sub

    ''' <summary>
    ''' Sets the cell format for this column according to its data type.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetColumnFormat()
        ' Builds a composite format string from data type and format, e.g. FMT_Money on a number
        ' column gives "{0:C}", so values show as currency in the active culture.
        If Me.m_MySalColumn Is Nothing Then Return
        If Me.DataType = SalWindows.DT_Number Then
            Select Case m_intFormat
                Case SalFormat.Format.FMT_Unformatted
                    ' Unknown number formats also use the general "G" specifier.
                    Me.m_MySalColumn.Format = "{0:G}"
                Case SalFormat.Format.FMT_Number
                    Me.m_MySalColumn.Format = "{0:N}"
                Case SalFormat.Format.FMT_Percent
                    Me.m_MySalColumn.Format = "{0:P}"
                Case SalFormat.Format.FMT_Money
                    Me.m_MySalColumn.Format = "{0:C}"
                Case SalFormat.Format.FMT_Picture
                    Me.m_MySalColumn.Format = "{0:" & Me.m_strPicture & "}"
                Case Else
                    Me.m_MySalColumn.Format = "{0:G}"
            End Select
        ElseIf Me.DataType = SalWindows.DT_DateTime AndAlso Me.InputMask = String.Empty Then
            Select Case m_intFormat
                Case SalFormat.Format.FMT_Unformatted
                    ' Year-month-day-hour.minute.second with up to six fractional-second digits,
                    ' trailing zeros dropped by the F specifier.
                    Me.m_MySalColumn.Format = "{0:yyyy-MM-dd-HH.mm.ss.FFFFFF}"
                Case SalFormat.Format.FMT_Date
                    Me.m_MySalColumn.Format = "{0:d}"
                Case SalFormat.Format.FMT_Time
                    Me.m_MySalColumn.Format = "{0:T}"
                Case SalFormat.Format.FMT_DateTime
                    Me.m_MySalColumn.Format = "{0:G}"
                Case SalFormat.Format.FMT_Picture
                    Me.m_MySalColumn.Format = "{0:" & Me.m_strPicture & "}"
                Case Else
                    Me.m_MySalColumn.Format = "{0:yyyy-MM-dd-HH.mm.ss.FFFFFF}"
            End Select
        ElseIf TypeOf Me.m_MySalColumn Is IDataGridTextColumn Then
            ' The SalFormat value is cast numerically to TextFormat, so both enumerations must use
            ' the same underlying values for text formats.
            CType(Me.m_MySalColumn, IDataGridTextColumn).TextFormat = CType(Me.m_intFormat, Elmerio.TD.Common.TextFormat)
        End If
    End Sub

#End Region

    Public Function SetSelect(ByVal start As Long, ByVal endPos As Long) As Boolean Implements ISalField.SetSelect
		Return False
	End Function

	Public Function GetItemName(ByRef strItemName As String) As Boolean Implements ISalField.GetItemName
        If Not Me.m_MySalColumn Is Nothing Then
            ' The column's binding path serves as the item name; without a column the argument is
            ' untouched and the result is False.
            strItemName = Me.m_MySalColumn.BindingPath
            Return True
        End If
		Return False
	End Function

	Public Property InputMask() As String Implements ISalField.InputMask
		Get
            ' Re-adds the "^" prefix that the setter stripped, so "^999-99" set on the column
            ' reads back as "^999-99" with m_strMask holding "999-99".
            If Me.KeepMaskLocal Then
                Return "^" + m_strMask
            Else
                Return m_strMask
            End If
        End Get
        Set(ByVal Value As String)
            ' Nothing and empty both clear the mask and the local flag.
            If Value Is Nothing OrElse Value = String.Empty Then
                KeepMaskLocal = False
                m_strMask = String.Empty
            Else
                ' update KeepMaskLocal according to the mask content
                If Value.Chars(0) = "^"c Then
                    KeepMaskLocal = True
                    m_strMask = Value.Substring(1)
                Else
                    KeepMaskLocal = False
                    m_strMask = Value
                End If
            End If
            ' if mask value changes, but text remains the same, we need to display unmasked text from the cell, 
            ' despite the fact that cell value is already unmasked: since column can change mask value
            ' however, if text is displaying masked value, we will display masked value in the other columns which were correspondingly edited
            If Me.Text <> String.Empty Then
                ' Re-runs text change handling so non-empty text is redisplayed against the new
                ' mask.
                Me.TextChange()
            End If

            If Me.DataType = SalWindows.DT_DateTime Then
                ' Date-time columns also pass the bare mask, without any "^", to FmtSetInputMask.
                Me.FmtSetInputMask(m_strMask)
            End If
        End Set
    End Property

    Public Property IsEdited() As Boolean Implements ISalControl.IsEdited
        Get
            ' Edit state is looked up for the grid's SelectedIndex row, not for CurrentRowNum.
            Return Me.m_MySalGrid.QueryColumnEditFlag(Me.m_MySalGrid.SelectedIndex, ColumnIndex)
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                ' Marking as edited also sets row flag 4 on the row; clearing removes only the
                ' column flag and leaves the row flag as it is.
                Me.m_MySalGrid.SetRowFlags(Me.m_MySalGrid.SelectedIndex, 4, True)
                Me.m_MySalGrid.AddColumnEditFlag(Me.m_MySalGrid.SelectedIndex, ColumnIndex)
            Else
                Me.m_MySalGrid.ClearColumnEditFlag(Me.m_MySalGrid.SelectedIndex, ColumnIndex)
            End If
        End Set
    End Property


#Region " Validation "
    Public Function IsNull() As Boolean Implements ISalField.IsNull
        ' Uses StrippedText, so text that reduces to nothing when stripped counts as null.
        Return Me.StrippedText = String.Empty
    End Function

    Public Function IsValidDateTime() As Boolean Implements ISalField.IsValidDateTime
		Dim valueToTest As String = Me.Text
		' Unlike IsValidField, empty text is reported as not valid; only FormatException is caught
		' here.
		If Me.Text = String.Empty Then
			Return False
		End If
        Try
            Date.Parse(valueToTest, SalFormat.GetFormatProvider(Me.Country))
            Return True
        Catch ex As System.FormatException
            Return False
        End Try

	End Function

	Public Function IsValidDecimal(ByVal intPrecision As Long, ByVal intScale As Long) As Boolean Implements ISalField.IsValidDecimal
        Dim valueToTest As String = Me.StrippedText
        Dim isValid As Boolean = False
        If valueToTest <> String.Empty Then
            ' A lone ".", "-" or "-." counts as valid, while empty text gives False.
            If valueToTest <> "." AndAlso valueToTest <> "-" AndAlso valueToTest <> "-." Then
                Dim testValue As Decimal
                Dim testValueLength As Int64
                Dim testValueTruncated As Int64
                Dim intTestValueTruncatedNumOfDigits As Int64
                Dim valueDecimalLength As Int64
                Try
                    ' Worked example: "-123.45" with precision 5 and scale 2 becomes 123.45;
                    ' length 6 minus 1 is 5, the integer part 123 has 3 digits, so 2 decimals; 3
                    ' <= 5-2 and 2 <= 2 give True.
                    testValue = Math.Abs(Decimal.Parse(valueToTest, SalFormat.GetFormatProvider(Me.Country)))
                    ' Subtracting one assumes a single decimal separator; for a whole number such
                    ' as 123 the decimal length comes out as -1, which still passes the scale
                    ' test.
                    testValueLength = testValue.ToString().Length - 1
                    testValueTruncated = Convert.ToInt64(Decimal.Truncate(testValue))
                    intTestValueTruncatedNumOfDigits = testValueTruncated.ToString().Length
                    valueDecimalLength = testValueLength - intTestValueTruncatedNumOfDigits
                    ' it is assumed that intPrecision always contains fixed length value of the decimal type
                    ' see ColumnType.GetFormatInfo method : column info always contains a generated create label statement which always contains a constant number for a field precision
                    If intTestValueTruncatedNumOfDigits <= (intPrecision - intScale) Then
                        ' Decimal.Parse keeps trailing zeros, so "1.50" counts as two decimal
                        ' places.
                        If valueDecimalLength <= intScale Then
                            isValid = True
                        End If
                    End If
                Catch e As System.FormatException
                    SalTrace.WriteLine("SalColumn", "IsValidDecimal", "FormatException occurred.", TraceLevel.Error)
                Catch e As System.OverflowException
                    SalTrace.WriteLine("SalColumn", "IsValidDecimal", "OverflowException occurred.", TraceLevel.Error)
                End Try
            Else
                isValid = True
            End If
        End If
        Return isValid
    End Function
    Public Function IsValidField() As Boolean Implements ISalField.IsValidField
        Dim currentValue As String = Me.Text

        Try
            ' Empty text is valid here, and each parse result is discarded; only whether parsing
            ' throws matters, and any exception gives False.
            If Me.Text = String.Empty Then
                ' If text is empty, no need to test further. This value is valid.
                Return True
            End If

            Select Case Me.DataType
                Case SalWindows.DT_Number
                    If TypeOf Me Is SalColumnDecimal Then
                        ' Decimal columns strip their display formatting through UnformatDecimal
                        ' before parsing with NumberStyles.Any and the country's provider.
                        currentValue = Me.UnformatDecimal(currentValue).ToString()
                        Decimal.Parse(currentValue, NumberStyles.Any, SalFormat.GetFormatProvider(Me.Country))
                        Return True
                    ElseIf TypeOf Me Is SalColumnLong Then
                        Long.Parse(currentValue, NumberStyles.Any, SalFormat.GetFormatProvider(Me.Country))
                        Return True
                    Else
                        ' Hmm.  It is supposed to be numeric, but could not be cast to a SalField column subclass (SalColumnDecimal or Long).
                        ' Perhaps the base class was not converted to a subclass.  For example, this column may previously be a string
                        ' column but the developer changed it (through code or Define properties) to a number (long or decimal).
                        ' In that case, we will go ahead and leave it attached to the base class.
                        SalTrace.WriteLine("SalColumn", "IsValidField", "Unexpected type encountered (may have changed type from base class).", TraceLevel.Warning)
                        ' Number columns that are neither decimal nor long subclasses are still
                        ' checked as decimals after a warning is traced.
                        currentValue = Me.UnformatDecimal(currentValue).ToString()
                        Decimal.Parse(currentValue, NumberStyles.Any, SalFormat.GetFormatProvider(Me.Country))
                        Return True
                    End If
                Case SalWindows.DT_DateTime
                    ' Date-time text is parsed with the country's provider and any parse failure
                    ' lands in the Catch.
                    Date.Parse(currentValue, SalFormat.GetFormatProvider(Me.Country))
                    Return True
                Case SalWindows.DT_String
                    Return True
                Case Else
                    SalTrace.WriteLine("SalColumn", "IsValidField", "Unexpected type encountered", TraceLevel.[Error])
                    Return False
            End Select

        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function IsValidInteger() As Boolean Implements ISalField.IsValidInteger
        ' Parses as a 32-bit Integer with default integer styles, so "1,000" or any value above
        ' 2147483647 returns False.
        Dim valueToTest As String = Me.StrippedText
        If Me.StrippedText = String.Empty Then
            Return False
        End If
        Try
            Integer.Parse(valueToTest, SalFormat.GetFormatProvider(Me.Country))
            Return True
        Catch e As System.FormatException
            Return False
        Catch e As System.OverflowException
            Return False
        End Try
    End Function

    Public Function IsValidNumber() As Boolean Implements ISalField.IsValidNumber
        ' The default Decimal styles allow thousands separators and a decimal point, so "1,000.5"
        ' passes under a provider that uses those symbols.
        Dim valueToTest As String = Me.StrippedText
        If Me.StrippedText = String.Empty Then
            Return False
        End If
        Try
            Decimal.Parse(valueToTest, SalFormat.GetFormatProvider(Me.Country))
            Return True
        Catch e As System.FormatException
            Return False
        Catch e As System.OverflowException
            Return False
        End Try

    End Function

#End Region


#Region " Datetime-Specific Functionality "
    Public Overridable Property Picture() As String Implements ISalField.Picture
        Get
            ' The stored pattern is in .NET form and is turned back into the original picture
            ' syntax when read.
            If m_strPicture <> String.Empty Then
                Return SalFormat.ToTDDateTimeFormat(m_strPicture)
            End If
            Return String.Empty
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                ' Empty input is ignored, leaving the previous picture and format in place.
                m_strPicture = SalFormat.ToNetDateTimeFormat(value)
                If Me.DataType = SalWindows.DT_Number Then
                    ' if the picture is quoted, trim the quotes (could crash otherwise)
                    If m_strPicture.StartsWith("'") AndAlso m_strPicture.EndsWith("'") Then
                        m_strPicture = m_strPicture.Substring(1, m_strPicture.Length - 2)
                    End If
                ElseIf Me.DataType = SalWindows.DT_DateTime Then
                    ' For date-time pictures only a leading quote is removed.
                    If m_strPicture.StartsWith("'") Then
                        m_strPicture = m_strPicture.Substring(1)
                    End If
                End If
                ' The column format is set directly and m_intFormat is assigned without the Format
                ' setter, so SetColumnFormat does not run; the column is not checked for Nothing
                ' here.
                Me.m_MySalColumn.Format = "{0:" & m_strPicture & "}"
                m_intFormat = SalFormat.Format.FMT_Picture
                Return
            End If

        End Set
    End Property
#End Region

End Class
'SalColumn
End Namespace
