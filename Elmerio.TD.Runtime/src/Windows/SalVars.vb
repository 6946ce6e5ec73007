Imports System.Drawing
Imports Elmerio.TD.Runtime.Wpf

Namespace Windows


#Region "Data type specific columns"


''' <summary>
''' Specialized column for SAL date
''' </summary>
<System.ComponentModel.Browsable(False)> _
Public Class SalColumnDate
    Inherits SalColumn
    Implements SalSystem.IVarLookupFieldDate


    ''' <summary>
    ''' One shared instance per class, built through the private constructor with no grid or column
    ''' index; every caller gets the same object.
    ''' </summary>
    Public Shared ReadOnly Property EmptyColumn() As SalColumnDate
        Get
            Return ourEmptyColumn
        End Get
    End Property
    Private Sub New()
    End Sub
    Private Shared ourEmptyColumn As New SalColumnDate

    Public Sub New(ByVal Grid As ISalGrid, ByVal intColumnIndex As Integer)
        MyBase.New(Grid, intColumnIndex)
    End Sub

    ''' <summary>
    ''' Empty or Nothing text returns False at once, leaving dt at its default date.
    ''' </summary>
    Private Function TryParseDate(ByVal strDate As String, ByRef dt As Date) As Boolean

        If String.IsNullOrEmpty(strDate) Then
            Return False
        End If

        ' Only trailing "_" characters are removed, and only when the column has an input mask, so
        ' "12.03.20__" is parsed as "12.03.20". Placeholders anywhere else stay in the string and
        ' make both parses fail.
        If InputMask <> String.Empty Then
            'trim spaces and placeholders from masked datetime string so that it can be converted to a DateTime value:
            While strDate.EndsWith("_")
                strDate = strDate.Remove(strDate.Length - 1, 1)
            End While
        End If

        ' The first pass uses the format provider of the column's country. NoCurrentDateDefault
        ' makes a time-only string land on 1 January of year 1 instead of today's date.
        If Not DateTime.TryParse(strDate, SalFormat.GetFormatProvider(Me.Country), Globalization.DateTimeStyles.NoCurrentDateDefault, dt) Then
            ' When the culture parse fails, the fallback reads the DataFormatString of the current
            ' row's cell, not of the row the text came from, so GetCell must return a cell here.
            ' The format is expected to be wrapped as in "d2(dd/MM/yyyy)": the first three
            ' characters and the last one are cut, leaving "dd/MM/yyyy". A format shorter than
            ' four characters makes Substring throw. The Value getter catches and traces that, but
            ' the edit-mode branch of NullableValue lets it propagate.
            Dim dataFormat As String = CType(m_MySalGrid.GetCell(m_MySalGrid.CurrentRowNum, m_intColumnIndex), Telerik.Windows.Controls.GridView.GridViewCellBase).DataColumn.DataFormatString
            'strip the outer database function ("d2([format])")
            dataFormat = dataFormat.Substring(3)
            dataFormat = dataFormat.Substring(0, dataFormat.Length - 1)
            ' A Nothing provider makes the exact parse use the current culture.
            ' DateTimeStyles.None rejects leading or trailing white space.
            If DateTime.TryParseExact(strDate, dataFormat, Nothing, Globalization.DateTimeStyles.None, dt) = False Then
                Return False
            End If
        End If
        Return True
    End Function



    ''' <summary>
    ''' Set the value for the current row.
    ''' Raises an exception for null date
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Property Value() As Date
        Get
            ' This getter never throws to the caller. Empty text, an unparseable string or an
            ' exception while reading the cell all yield Date.MinValue with a trace warning,
            ' because both ReturnValue and dt start at the default date. Callers that must tell an
            ' empty cell from a real date use NullableValue.
            Dim ReturnValue As Date
            Try
                Dim strDate As String = CurrentCellValue.ToString()
                Dim dt As Date
                If TryParseDate(strDate, dt) = False Then
                    SalSystem.SalTrace.WriteLine("SalColumnDate", "Value,Get", "Invalid date format used", TraceLevel.Warning)
                End If
                ReturnValue = dt
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalColumnDate", "Value,Get", ex.Message, TraceLevel.Warning)
            End Try
            Return ReturnValue
        End Get
        Set(ByVal Value As Date)
            'If we set some other value, the virtual table will be updated with the correct DateTime value
            m_MySalGrid.SetValueByCode = True
            ' SetValueByCode is raised only around the write and lowered right after it, so
            ' FormatData must stay between the two assignments. Any new write path should use the
            ' same bracket.
            FormatData(Value)
            m_MySalGrid.SetValueByCode = False
        End Set
    End Property

    ''' <summary>
    ''' Gets the value at a specific row - no current row context nav effects
    ''' </summary>
    ''' <param name="rowIdx">The zero-based index of the row to retrieve.</param>
    ''' <returns>The value at row Idx or SalDate.Null</returns>
    ''' <remarks>Value for the row is returned as (local culture) date string, so formatting is supposed to have been applied</remarks>
    Public Overloads ReadOnly Property Value(ByVal rowIdx As Long) As Date
        Get
            ' Reads the cell text of rowIdx directly, so the current row is not moved.
            ' Out-of-range indexes, empty text and parse errors all end as Date.MinValue. The
            ' "Date is NULL" exception is thrown only to reach the Catch, where it is logged.
            Try
                If rowIdx >= 0 AndAlso rowIdx < Me.m_MySalGrid.RowCount Then
                    Dim tmpStr As String = Me.CellText(CInt(rowIdx))
                    If tmpStr = String.Empty Then
                        Throw New ApplicationException("Date is NULL")
                    Else
                        If Me.InputMask <> String.Empty Then
                            'trim spaces and placeholders from masked datetime string so that it can be converted to a DateTime value:
                            While tmpStr.EndsWith("_")
                                tmpStr = tmpStr.Remove(tmpStr.Length - 1, 1)
                            End While
                        End If
                        ' Unlike TryParseDate, this parse has no fallback to the column's
                        ' DataFormatString. Text that only the data format can read returns
                        ' Date.MinValue here.
                        Return DateTime.Parse(tmpStr, SalFormat.GetFormatProvider(Me.Country), Globalization.DateTimeStyles.NoCurrentDateDefault)
                    End If
                Else
                    Return Date.MinValue
                End If
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalColumnDate", "Value(Long)", ex.Message, TraceLevel.Warning)
                Return Date.MinValue
            End Try
        End Get
    End Property


    Public Property NullableValue() As SalSystem.SalDate
        Get
            ' While the cell is being edited, the uncommitted editor text is parsed. A half-typed
            ' or unparseable entry therefore reads as SalDate.Null rather than as the previous
            ' committed value.
            Dim cell As Telerik.Windows.Controls.GridView.GridViewCell = m_MySalGrid.GetCell(m_MySalGrid.CurrentRowNum, m_intColumnIndex)
            If cell IsNot Nothing AndAlso cell.IsInEditMode Then
                Dim editText As String = CStr(Emulation.DataGrid.GridCellExtensions.EditorValue(cell))
                If String.IsNullOrEmpty(editText) Then
                    Return SalSystem.SalDate.Null
                Else
                    Dim dt As Date
                    If TryParseDate(editText, dt) Then
                        Return New SalSystem.SalDate(dt)
                    Else
                        Return SalSystem.SalDate.Null
                    End If
                End If
            Else
                ' Outside edit mode the committed value is read from DataTable.DefaultView.
                ' CurrentRowNum therefore indexes the sorted and filtered view, not the rows of
                ' the underlying table.
                Return New SalSystem.SalDate(m_MySalGrid.DataTable.DefaultView(m_MySalGrid.CurrentRowNum).Item(m_intColumnIndex))
            End If
        End Get
        Set(ByVal Value As SalSystem.SalDate)
            'If we set some other value, the virtual table will be updated with the correct DateTime value
            m_MySalGrid.SetValueByCode = True
            ' A null SalDate clears the cell to Nothing; anything else is formatted through
            ' FormatData. InvalidateIfNeeded runs while SetValueByCode is still True.
            If Value.IsNull Then
                CurrentCellValue = Nothing
            Else
                FormatData(Value.Value)
            End If
            InvalidateIfNeeded()
            m_MySalGrid.SetValueByCode = False
        End Set
    End Property

    Public ReadOnly Property NullableValue(ByVal rowIdx As Long) As SalSystem.SalDate

        Get
            ' Out-of-range indexes and empty cell text both give SalDate.Null rather than an
            ' exception.
            If rowIdx >= 0 AndAlso rowIdx < Me.m_MySalGrid.RowCount Then
                If CellText(CInt(rowIdx)) = String.Empty Then
                    Return SalSystem.SalDate.Null
                Else
                    Dim rowValue As Date = CDate(Replace(Me.Value(rowIdx).ToString, "#", "0"))
                    Return New SalSystem.SalDate(rowValue)
                End If
            Else
                Return SalSystem.SalDate.Null
            End If
        End Get
    End Property

    ''' <summary>
    ''' Return the SAL datatype constant for the datatype of the column
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property DataType() As Long
        Get
            Return SalSystem.SalDataTypes.sal_date_var
        End Get
    End Property


    'SalColumn class hides ToString and must be replaced by StringValue (ConvertAtServer, XCVR).
    Public ReadOnly Property StringValue() As String
        Get
            ' Goes through NullableValue, so an empty cell renders as the string form of
            ' SalDate.Null, and a cell in edit mode shows the date parsed from the editor text.
            Return Me.NullableValue.ToString
        End Get
    End Property

#Region "IVarLookupField"
    ''' <summary>
    ''' Failures are traced and Nothing is returned, so callers receive Nothing rather than an
    ''' exception.
    ''' </summary>
    Public Function GetObjectValue() As Object Implements IVarLookupFieldValue.GetObjectValue
        Try
            Return Me.NullableValue
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalColumnDate", "GetObjectValue", ex.Message, TraceLevel.Warning)
            Return Nothing
        End Try
    End Function
    Public Sub SetObjectValue(ByVal oValue As Object) Implements IVarLookupFieldValue.SetObjectValue
        Try
            ' Errors from the SalDate constructor or the setter are logged at Error level and not
            ' rethrown. If the constructor fails, the cell keeps its old value.
            Me.NullableValue = New SalSystem.SalDate(oValue)
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalColumnDate", "SetObjectValue", ex.Message, TraceLevel.[Error])
        End Try
    End Sub
    Public Function GetValue() As SalSystem.SalDate Implements SalSystem.IVarLookupFieldDate.GetValue
        Return Me.NullableValue
    End Function
    Public Sub SetValue(ByVal value As SalSystem.SalDate) Implements SalSystem.IVarLookupFieldDate.SetValue
        Me.NullableValue = value
    End Sub
#End Region

End Class


''' <summary>
''' Specialized column for SAL binary data
''' </summary>
''' <remarks></remarks>
<System.ComponentModel.Browsable(False)> _
Public Class SalColumnBinary
    Inherits SalColumn
    Implements SalSystem.IVarLookupFieldBinary

    Public Shared ReadOnly Property EmptyColumn() As SalColumnBinary
        Get
            Return ourEmptyColumn
        End Get
    End Property
    Private Sub New()
    End Sub
    Private Shared ourEmptyColumn As New SalColumnBinary

    Public Sub New(ByVal Grid As ISalGrid, ByVal intColumnIndex As Integer)
        MyBase.New(Grid, intColumnIndex)
    End Sub

    ''' <summary>
    ''' Value and NullableValue are the same pass-through to CurrentCellValue. There is no type
    ''' check, so any object can be stored.
    ''' </summary>
    Public Property Value() As Object
        Get
            Return CurrentCellValue
        End Get
        Set(ByVal Value As Object)
            m_MySalGrid.SetValueByCode = True
            CurrentCellValue = Value
            m_MySalGrid.SetValueByCode = False
        End Set
    End Property


    Public Property NullableValue() As Object
        Get
            Return CurrentCellValue
        End Get
        Set(ByVal Value As Object)
            m_MySalGrid.SetValueByCode = True
            CurrentCellValue = Value
            m_MySalGrid.SetValueByCode = False
        End Set
    End Property
    ''' <summary>
    ''' Return the SAL datatype constant for the datatype of the column
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property DataType() As Long
        Get
            Return SalSystem.SalDataTypes.sal_binary_var
        End Get
    End Property

#Region "IVarLookupField"

    Public Function GetObjectValue() As Object Implements IVarLookupFieldValue.GetObjectValue
        Try
            Return Me.NullableValue
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalColumnBinary", "GetObjectValue", ex.Message, TraceLevel.Warning)
            Return Nothing
        End Try
    End Function

    Public Sub SetObjectValue(ByVal oValue As Object) Implements IVarLookupFieldValue.SetObjectValue
        Try
            ' Goes through Value, which raises SetValueByCode exactly as NullableValue does.
            Me.Value = oValue
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalColumnBinary", "SetObjectValue", ex.Message, TraceLevel.[Error])
        End Try
    End Sub

    Public Function GetValue() As Byte() Implements SalSystem.IVarLookupFieldBinary.GetValue
        Try
            ' An empty cell casts to Nothing. A cell holding anything other than a byte array
            ' makes the cast fail; the error is traced and Nothing is returned, so both cases look
            ' the same to the caller.
            Return CType(Me.Value, Byte())
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalColumnBinary", "Value,Get", ex.Message, TraceLevel.Warning)
        End Try
        Return Nothing
    End Function
    Public Sub SetValue(ByVal value As Byte()) Implements SalSystem.IVarLookupFieldBinary.SetValue
        Try
            Me.Value = value
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalColumnBinary", "Value,Set", ex.Message, TraceLevel.Warning)
        End Try
    End Sub
#End Region


End Class

#End Region


''' <summary>
''' Typed wrapper over DictionaryBase, whose store is a Hashtable. String keys compare
''' case-sensitively and a missing key reads as Nothing. Add throws on a duplicate key, while the
''' Item setter replaces the entry, and a Nothing key throws. This class never disposes the bitmaps,
''' including on Remove.
''' </summary>
Public Class HeaderPicDictionary
    Inherits DictionaryBase

    Default Public Property Item(ByVal key As String) As Bitmap
        Get
            Return CType(Dictionary(key), Bitmap)
        End Get
        Set(ByVal Value As Bitmap)
            Dictionary(key) = Value
        End Set
    End Property
    Public ReadOnly Property Keys() As ICollection
        Get
            Return Dictionary.Keys
        End Get
    End Property
    Public ReadOnly Property Values() As ICollection
        Get
            Return Dictionary.Values
        End Get
    End Property

    Public Sub Add(ByVal key As String, ByVal value As Bitmap)
        Dictionary.Add(key, value)
    End Sub
    Public Function Contains(ByVal key As String) As Boolean
        Return Dictionary.Contains(key)
    End Function
    Public Sub Remove(ByVal key As String)
        ' Removing a key that is not present does nothing.
        Dictionary.Remove(key)
    End Sub

End Class


''' <summary>
''' Line control
''' </summary>
''' <remarks></remarks>
Public Class SalLine
    Inherits Emulation.Line
    Implements ISalWindow, IMessageable, IVariableLookup


    Private mDirection As LineDirection = LineDirection.Horizontal
    Private mLength As Integer = 100
    Private mThickness As LineThickness = LineThickness.Thickness1
    ''' <summary>
    ''' When set, ParentForm and WindowClassName answer from this root instead of from the line's
    ''' own hierarchy.
    ''' </summary>
    Private m_AltRoot As ISalWindow

    Public Enum LineDirection
        Horizontal
        Vertical
    End Enum

    Public Enum LineThickness
        Thickness1 = 1
        Thickness2 = 2
        Thickness3 = 3
        Thickness4 = 4
        Thickness5 = 5
        Thickness6 = 6
        Thickness7 = 7
        Thickness8 = 8
    End Enum

    ''' <summary>
    ''' The cast reaches FrameworkElement.Height directly, bypassing any Height member declared
    ''' lower in the hierarchy. The line starts one unit high and black.
    ''' </summary>
    Sub New()
        MyBase.New()
        CType(Me, System.Windows.FrameworkElement).Height = 1
        Me.BackColor = Drawing.Color.Black
    End Sub

#Region "Properties"

    ' The background (fill) color.
    ' This property applies to: Control, Dialog, Edit, Graphical, Line, Rect, Static, VisWin.
    <System.ComponentModel.Browsable(False)> _
 <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            MyBase.BackColor = value
        End Set
    End Property
    ' Sets or returns the borderstyle of the windows form, control, or system colors beveled borders
    ' appear colored as though shades of gray
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property BorderStyle() As Emulation.BorderStyle
        Get
            ' Always FixedSingle; assigned values are ignored.
            Return Emulation.BorderStyle.FixedSingle
        End Get
        Set(ByVal value As Emulation.BorderStyle)

        End Set
    End Property

    ''' <summary>
    ''' This is the designer-visible alias of BackColor; both read and write MyBase.BackColor.
    ''' </summary>
    <System.ComponentModel.Browsable(True)> _
 <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Shadows Property Color() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            MyBase.BackColor = value
        End Set
    End Property

    ' The foreground color.
    ' This property applies to: Control, Dialog, Edit, Graphical, Line, Rect, Static, VisWin.
    <System.ComponentModel.Browsable(False)> _
 <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property ForeColor() As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal value As Color)
            MyBase.ForeColor = value
        End Set
    End Property

    ' The dimensions of the object (in twips)
    ' This property applies to: Control, Dialog, Edit, Form, Graphical, Line, Rect, Static, VisWin.
    <System.ComponentModel.Browsable(False)> _
<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property Size() As Drawing.Size
        Get
            ' CShort limits each dimension to the Short range and rounds half to even, so 100.5
            ' becomes 100 and 101.5 becomes 102. A NaN or out-of-range value throws
            ' OverflowException.
            Dim CurrentSize As System.Windows.Size = MyBase.Size
            Return New Drawing.Size(CShort(CurrentSize.Width), CShort(CurrentSize.Height))
        End Get
        Set(ByVal value As Drawing.Size)
            Dim CurrentSize As New System.Windows.Size(value.Width, value.Height)
            MyBase.Size = CurrentSize
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Sets the alternative root form to use (for those controls contained in a dialog
    ''' </summary>
    ''' <param name="newRoot"></param>
    ''' <remarks></remarks>
    Protected Sub SetAltRoot(ByVal newRoot As ISalWindow)
        m_AltRoot = newRoot
    End Sub

    ''' <summary>
    ''' Gets a value from the control
    ''' </summary>
    ''' <param name="varName">The name of the control to get the property value from</param>
    ''' <returns>The value of the specified control</returns>
    ''' <remarks></remarks>
    Function LateGet(ByVal varName As String) As Object Implements IVariableLookup.LateGet
        Return Nothing
    End Function

    ''' <summary>
    ''' Gets a value from the control
    ''' </summary>
    ''' <param name="varName">The name of the control to get the property value from</param>
    ''' <param name="errorOnNotFound">Indicator to throw an exception if the value was not found</param>
    ''' <returns>The value of the specified control</returns>
    ''' <remarks></remarks>
    Function LateGet(ByVal varName As String, ByVal errorOnNotFound As Boolean) As Object Implements IVariableLookup.LateGet
        Return Nothing
    End Function


    ''' <summary>
    ''' Sets a value on the control
    ''' </summary>
    ''' <param name="varName">The name of the control to set the property on</param>
    ''' <param name="newValue">The new value the property should take</param>
    ''' <remarks></remarks>
    Sub LateSet(ByVal varName As String, ByVal newValue As Object) Implements IVariableLookup.LateSet

    End Sub


    ''' <summary>
    ''' Sets a value on the control
    ''' </summary>
    ''' <param name="varName">The name of the control to set the property on</param>
    ''' <param name="newValue">The new value the property should take</param>
    ''' <param name="errorOnNotFound">Indicator to throw an exception if the value was not found</param>
    ''' <remarks></remarks>
    Sub LateSet(ByVal varName As String, ByVal newValue As Object, ByVal errorOnNotFound As Boolean) Implements IVariableLookup.LateSet

    End Sub

    ''' <summary>
    ''' Triggers the class notification listeners for the control
    ''' </summary>
    ''' <param name="MsgEventArgs">The original message that triggered the notification</param>
    ''' <remarks></remarks>
    Friend Sub FireClassEvent(ByRef MsgEventArgs As SalSystem.WindowsMsgEventArgs) Implements IMessageable.FireClassEvent
    End Sub

    ''' <summary>
    ''' Triggers the native (Windows) handlers for the control
    ''' </summary>
    ''' <param name="MsgEventArgs">The original message that triggered the notification</param>
    ''' <remarks></remarks>
    Friend Sub FireNativeEvent(ByRef MsgEventArgs As SalSystem.WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent
    End Sub


    ''' <summary>
    ''' Fires the event(s) registered for user generated events
    ''' </summary>
    ''' <param name="MsgEventArgs">The message data for the user event</param>
    ''' <remarks></remarks>
    Friend Sub FireUserEvent(ByRef MsgEventArgs As SalSystem.WindowsMsgEventArgs) Implements IMessageable.FireUserEvent

    End Sub

    Friend ReadOnly Property hwnd() As Integer Implements IMessageable.hwnd
        Get
            ' IntPtr.ToInt32 throws OverflowException when the handle does not fit in 32 bits.
            Return Handle.ToInt32
        End Get
    End Property

    ''' <summary>
    ''' Brings the window to the front
    ''' </summary>
    ''' <remarks></remarks>
    Public Function BringWindowToTop() As Boolean Implements ISalWindow.BringWindowToTop

        Me.BringToFront()
        Return True
    End Function

    ''' <summary>
    ''' Centers the window in it's parent
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Center() As Boolean Implements ISalWindow.Center
        ' Centers against the form's InitialWidth and InitialHeight, not its current size. With
        ' InitialWidth 401 and a width of 100, (401 - 100) / 2 = 150.5, which CInt rounds to 150.
        ' FindForm must not return Nothing.
        Me.Left = CInt((Me.FindForm().InitialWidth - CType(Me, System.Windows.FrameworkElement).Width) / 2)
        Me.Top = CInt((Me.FindForm().InitialHeight - CType(Me, System.Windows.FrameworkElement).Height) / 2)
        Return True
    End Function

    ''' <summary>
    ''' Displays the specified context menu at the mouse’s current location with the specified menu option set as a pop-up (“submenu”).
    ''' </summary>
    ''' <param name="menuName">The context menu that is to be displayed with the specified option as a submenu.</param>
    ''' <param name="flags">Specifies the popup options.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ContextMenuSetPopup(ByVal menuName As SalContextMenu, ByVal flags As Long) As Boolean Implements ISalWindow.ContextMenuSetPopup

    End Function

    ''' <summary>
    ''' The class number of the control.
    ''' </summary>
    ''' <remarks>This property applies to: All classes.</remarks>
    Public ReadOnly Property ControlType() As Long Implements ISalWindow.ControlType
        Get
            ' Always OI_VIS, whether or not an alternative root is set.
            Return SalWindows.TYPE_Line
        End Get
    End Property

    ''' <summary>
    ''' Sets the cursor in the client area of the form to the default cursor provided by Windows 
    ''' </summary>
    ''' <param name="lngType">Specifies the type of cursor to create. </param>
    ''' <returns>Boolean</returns>
    ''' <remarks>This property applies to: VisWin, MDI subclasses, MDIChild subclasses, but does not apply to Forms.</remarks>
    Public Function CursorClear(ByVal lngType As Long) As Boolean Implements ISalWindow.CursorClear

    End Function

    ''' <summary>
    ''' Sets the cursor in the client area of the form.
    ''' </summary>
    ''' <param name="curResource">Byte() containing the .cur cursor file</param>
    ''' <param name="lngType">Specifies the type of cursor to set:</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CursorSet(ByVal curResource As Object,
                              ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSet

    End Function
    Public Function CursorSetFile(ByVal sFile As String, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSetFile
    End Function

    Public Function CursorSet(ByVal curResource() As Byte,
                          ByVal lngType As Long) As Boolean
        ' Only writes a trace warning; True is returned although the cursor is left unchanged.
        SalSystem.SalTrace.WriteLine("SalMDI", "CursorSet", "Function not implemented.", TraceLevel.Warning)
        Return True
    End Function

    ''' <summary>
    ''' Enable or disable a window or control
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Enabled() As Boolean Implements ISalWindow.Enabled
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the font information for the object. 
    ''' This function sets the font name, size and enhancement flags 
    ''' based on the specified parameters. The parameters return values based on FontName, Size and EnhancementFlags specified.
    ''' </summary>
    ''' <param name="FontName">The name of the desired font.</param>
    ''' <param name="Size">Specifies the size of the font, in points</param>
    ''' <param name="EnhancementFlags">Specifies the font attributes. 
    ''' These flags can be combined by adding them together, or by using a bitwise-OR operation</param>
    ''' <returns> returns Boolean indicating if the font information was successfully retired.<CODE>TRUE</CODE> Font information successfully retrieved <CODE>FALSE</CODE> Failed to retrieve font information</returns>
    ''' <remarks></remarks>
    Public Function FontGet(ByRef FontName As String, ByRef Size As SalSystem.SalLong, ByRef EnhancementFlags As SalSystem.SalLong) As Boolean Implements ISalWindow.FontGet
        ' Size is the font size rounded to a whole number by CLng, half to even: 10.5 gives 10 and
        ' 9.75 gives 10. This overload always returns True.
        FontName = Font.Name
        Size.Value = CLng(MyBase.Font.Size)
        EnhancementFlags.Value = SalWindows.FontGet(Font.Bold, Font.Italic, Font.Strikeout, Font.Underline)
        Return True
    End Function

    ''' <summary>
    ''' Gets the font information for the object. 
    ''' This function sets the font name, size and enhancement flags 
    ''' based on the specified parameters. The parameters return values based on FontName, Size and EnhancementFlags specified.
    ''' </summary>
    ''' <param name="FontName">The name of the desired font.</param>
    ''' <param name="Size">Specifies the size of the font, in points</param>
    ''' <param name="EnhancementFlags">Specifies the font attributes. 
    ''' These flags can be combined by adding them together, or by using a bitwise-OR operation</param>
    ''' <returns> returns Boolean indicating if the font information was successfully retired.<CODE>TRUE</CODE> Font information successfully retrieved <CODE>FALSE</CODE> Failed to retrieve font information</returns>
    ''' <remarks></remarks>
    Public Function FontGet(ByRef FontName As String, ByRef Size As SalSystem.SalDecimal, ByRef EnhancementFlags As SalSystem.SalLong) As Boolean Implements ISalWindow.FontGet
        ' The SalDecimal overloads convert their arguments, delegate to the SalLong overload and
        ' then replace the caller's argument with a newly converted value. The size therefore
        ' keeps the whole-number rounding.
        Dim tmpSize As SalSystem.SalLong = Size.ToSalLong
        Dim ReturnValue As Boolean = FontGet(FontName, tmpSize, EnhancementFlags)
        Size = tmpSize.ToSalDecimal
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Gets the font information for the object. 
    ''' This function sets the font name, size and enhancement flags 
    ''' based on the specified parameters. The parameters return values based on FontName, Size and EnhancementFlags specified.
    ''' </summary>
    ''' <param name="FontName">The name of the desired font.</param>
    ''' <param name="Size">Specifies the size of the font, in points</param>
    ''' <param name="EnhancementFlags">Specifies the font attributes. 
    ''' These flags can be combined by adding them together, or by using a bitwise-OR operation</param>
    ''' <returns> returns Boolean indicating if the font information was successfully retired.<CODE>TRUE</CODE> Font information successfully retrieved <CODE>FALSE</CODE> Failed to retrieve font information</returns>
    ''' <remarks></remarks>
    Public Function FontGet(ByRef FontName As String, ByRef Size As SalSystem.SalLong, ByRef EnhancementFlags As SalSystem.SalDecimal) As Boolean Implements ISalWindow.FontGet
        Dim tmpEnhancementFlags As SalSystem.SalLong = EnhancementFlags.ToSalLong
        Dim ReturnValue As Boolean = FontGet(FontName, Size, tmpEnhancementFlags)
        EnhancementFlags = tmpEnhancementFlags.ToSalDecimal
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Gets the font information for the object. 
    ''' This function sets the font name, size and enhancement flags 
    ''' based on the specified parameters. The parameters return values based on FontName, Size and EnhancementFlags specified.
    ''' </summary>
    ''' <param name="FontName">The name of the desired font.</param>
    ''' <param name="Size">Specifies the size of the font, in points</param>
    ''' <param name="EnhancementFlags">Specifies the font attributes. 
    ''' These flags can be combined by adding them together, or by using a bitwise-OR operation</param>
    ''' <returns> returns Boolean indicating if the font information was successfully retired.<CODE>TRUE</CODE> Font information successfully retrieved <CODE>FALSE</CODE> Failed to retrieve font information</returns>
    ''' <remarks></remarks>
    Public Function FontGet(ByRef FontName As String, ByRef Size As SalSystem.SalDecimal, ByRef EnhancementFlags As SalSystem.SalDecimal) As Boolean Implements ISalWindow.FontGet
        Dim tmpSize As SalSystem.SalLong = Size.ToSalLong
        Dim tmpEnhancementFlags As SalSystem.SalLong = EnhancementFlags.ToSalLong
        Dim ReturnValue As Boolean = FontGet(FontName, tmpSize, tmpEnhancementFlags)
        Size = tmpSize.ToSalDecimal
        EnhancementFlags = tmpEnhancementFlags.ToSalDecimal
        Return ReturnValue
    End Function

    Public Function FontSet(ByVal FontName As String, ByVal Size As Long, ByVal EnhancementFlags As Long) As Boolean Implements ISalWindow.FontSet
        ' Success is judged by reading Font back after the assignment. A Nothing result from
        ' SalWindows.FontSet is therefore both stored on the line and reported as False.
        Font = SalWindows.FontSet(FontName, Size, EnhancementFlags)
        Return Not (Font Is Nothing)
    End Function

    ''' <summary>
    ''' Converts the given number of form units to a pixel value
    ''' </summary>
    ''' <param name="FormUnits">The number of form units to convert</param>
    ''' <param name="bVertical">The axis to use in the conversion</param>
    ''' <returns>The corresponding pixel width/height (based on the axis) of the given form units</returns>
    ''' <remarks></remarks>
    Public Function FormUnitsToPixels(ByVal FormUnits As Decimal, ByVal bVertical As Boolean) As Long Implements ISalWindow.FormUnitsToPixels
        Return SalWindows.FormUnitsToPixels(FormUnits, bVertical, Me.FindForm)
    End Function


    ''' <summary>
    ''' Returns the name, or the unique identifier, of a window or control
    ''' </summary>
    ''' <param name="strItemName">A reference to a string data type that will store the control name..
    ''' </param>
    ''' <returns>This function returns a Boolean value indicating whether or not the name, or unique identifier, was retrieved.. </returns>
    ''' <remarks>The name is used with function GetItem() to retieve the window or control handle.
    ''' </remarks>
    Public Function GetItemName(ByRef strItemName As String) As Boolean Implements ISalWindow.GetItemName
        ' Returns the WPF element Name, which is an empty string for an unnamed line; the function
        ' returns True either way.
        strItemName = CType(Me, System.Windows.FrameworkElement).Name
        Return True
    End Function

    ''' <summary>
    ''' Reads the X and Y coordinates of the window’s current lefttop corner in the parent window. 
    ''' </summary>
    ''' <param name="X">The vertical displacement, in Form units, of the current window from the top edge of the parent form.
    ''' </param>
    ''' <param name="Y">The horizontal displacement, in Form units, of the current window from the top edge of the parent form.
    ''' </param>
    ''' <returns>This function returns a Boolean value indicating whether or not the characteristics of the window or control were retrieved.
    ''' </returns>
    ''' <remarks>The GetLocation function retrieves the position of a window or control on the parent form in Form units.
    ''' This function is the opposite of the SetLocation() function. </remarks>
    Public Function GetLocation(ByRef X As SalSystem.SalDecimal, ByRef Y As SalSystem.SalDecimal) As Boolean Implements ISalWindow.GetLocation
        X.Value = SalWindows.PixelsToFormUnits(CLng(Me.Left), False, Me.FindForm)
        Y.Value = SalWindows.PixelsToFormUnits(CLng(Me.Top), True, Me.FindForm)
        Return True
    End Function

    ''' <summary>
    ''' Gets a reference to the next child window in the parent window that matches lngTypeMask.
    ''' </summary>
    ''' <param name="lngTypeMask">The class ID to enumerate; only that class will be counted when successive calls to GetNextChild are made. 
    ''' See the information below for a list of values..</param>
    ''' <returns>This function returns the handle to the next child window of type lngTypeMask.</returns>
    ''' <remarks>The first time GetNextChild is called on a given MDI form, it returns the handle of the first sibling window if there is one. 
    ''' Successive calls to GetNextChild will return references to the MDI form’s next sibling window, if there is one; otherwise, a reference is returned to the next child window of the MDI form 
    ''' that matches lngTypeMask. GetNextChild fails when there are no more sibling or child windows to enumerate.</remarks>
    Public Function GetNextChild(ByVal lngTypeMask As Long) As ISalWindow Implements ISalWindow.GetNextChild
        ' Requires an ISalParentWindow ancestor. Without one, the CType yields Nothing and the
        ' call throws NullReferenceException.
        Return CType(Emulation.Form.GetAncestorOfType(Me, GetType(ISalParentWindow)), ISalParentWindow).GetNextChildHelper(CType(Me, ISalWindow), lngTypeMask)
    End Function

    ''' <summary>
    ''' Gets the current size of the window or control in terms of the parent window’s horizontal and vertical measurement ratios.
    ''' </summary>
    ''' <param name="Width">This parameter is the horizontal size of the window or control, measured in Form units.</param>
    ''' <param name="Height">This parameter is the vertical size of the window or control, measured in Form units.</param>
    ''' <returns>This function returns a Boolean value indicating whether or not the size was retrieved.</returns>
    ''' <remarks>For windowless controls, GetSize requires data of type SalDecimal to maintain micro-twip accuracy (within about +/- .00007 measurement units, depending on the resolution of the screen).</remarks>
    Public Function GetSize(ByRef Width As SalSystem.SalDecimal, ByRef Height As SalSystem.SalDecimal) As Boolean Implements ISalWindow.GetSize
        ' Pixel sizes are rounded to whole pixels by CLng before conversion, so the form-unit
        ' result carries that rounding.
        Dim currentSize As System.Windows.Size = MyBase.Size
        Width.Value = SalWindows.PixelsToFormUnits(CLng(currentSize.Width), False, Me.FindForm)
        Height.Value = SalWindows.PixelsToFormUnits(CLng(currentSize.Height), True, Me.FindForm)
        Return True
    End Function
    ''' <summary>
    ''' Returns a value corresponding to the state of the window..
    ''' </summary>
    ''' <returns>The SAL_STATE returned by GetState depends on the type of window. Generally, GetState will return: 
    ''' SAL_STATE_INACTIVE (disabled) windows 
    ''' SAL_STATE_NONE (enabled) windows 
    ''' SAL_STATE_HIDDEN (hidden) windows</returns>
    ''' <remarks>This property is only supported for windows created with the new class creation syntax.</remarks>
    Function GetState() As Long Implements ISalWindow.GetState
        ' Only Visible decides the state; Enabled is not consulted. A hidden line reports 2 and a
        ' visible one 5, whether enabled or not.
        Return If(Me.Visible, 5L, 2L)
    End Function

    ''' <summary>
    ''' Gets the text associated with a window control. 
    ''' </summary>
    ''' <param name="strText">Pointer to a buffer to receive the text.</param>
    ''' <param name="Length">The number of characters to return in strText. This parameter can be -1 to return all characters. 
    ''' If Length is greater than the length of the text, Length is adjusted to the value of the text length. If Length is less than the zero, a run-time error is generated.</param>
    ''' <returns>The number of characters returned in strText.</returns>
    ''' <remarks></remarks>
    Public Function GetText(ByRef strText As String, ByVal Length As Long) As Long Implements ISalWindow.GetText
        ' Reads MyBase.Text because the overridden Text always returns Nothing. A Length beyond
        ' the text returns the whole text, and the result is the count actually copied: "Hello"
        ' with 3 gives "Hel" and returns 3.
        strText = Strings.Left(MyBase.Text, If(Length = -1, Len(MyBase.Text), CInt(Length)))
        Return strText.Length
    End Function

    ''' <summary>
    ''' Requests a window update. 
    ''' </summary>
    ''' <returns>The function always returns TRUE.</returns>
    ''' <remarks>Invalidate specifies the regions of a window to be looked at, to be selected as invalid, and therefore the areas that will need repainting. 
    ''' It merely invalidates the region. In other words, it marks the region as invalid. 
    ''' The Update and Paint methods process any changes that have occurred to the specified window and redraws any WM_PAINT messages pending for the window.</remarks>
    Private Shadows Function Invalidate() As Boolean Implements ISalWindow.Invalidate
        ' This is Private Shadows, so ISalWindow.Invalidate reaches this version and gets True.
        ' Code outside the class that calls Invalidate on a SalLine reaches the base method
        ' instead.
        MyBase.Invalidate()
        Return True
    End Function
    ''' <summary>
    ''' Moves a control to a specified X, Y coordinate position relative to the parent window
    ''' </summary>
    ''' <param name="X">The point (in Form Units) along the horizontal axis to which the control is moved.</param>
    ''' <param name="Y">The point (in Form Units) along the vertical axis to which the control is moved.</param>
    ''' <returns>This function returns a Boolean value indicating whether or not the window or control was moved.</returns>
    ''' <remarks>This function moves a control relative to its current position.
    ''' The MoveObject () function is similar to the SetLocation() function, however SetLocation() moves a control relative to the parent from where the control sits in the form designer</remarks>
    Public Function MoveObject(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.MoveObject
        Dim PointX, PointY As Integer

        ' Each axis is converted separately and added to the current position, so repeated calls
        ' accumulate.
        PointX = CType(SalWindows.FormUnitsToPixels(X, False, Me.FindForm), Integer)
        PointY = CType(SalWindows.FormUnitsToPixels(Y, True, Me.FindForm), Integer)

        Me.Left += PointX
        Me.Top += PointY
        Return True
    End Function

    ''' <summary>
    ''' Fires the timer event handlers
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">An EventArgs object that contains the event data.</param>
    ''' <remarks></remarks>
    Friend Shadows Sub OnTick(ByVal sender As Object, ByVal e As System.EventArgs) Implements ISalWindow.OnTick
    End Sub

    Public Overridable ReadOnly Property ParentForm() As ISalParentWindow Implements ISalWindow.ParentForm
        Get
            ' With no alternative root, the parent form is searched from the line itself.
            If (m_AltRoot Is Nothing) Then
                Return SalWindows.FindParentForm(Me)
            Else
                Return m_AltRoot.ParentForm
            End If
        End Get
    End Property

    ''' <summary>
    ''' Converts the given number of pixels to form units
    ''' </summary>
    ''' <param name="NumPixels">The number of pixels to convert</param>
    ''' <param name="bVertical">The axis to use in the conversion</param>
    ''' <returns>The corresponding form units (based on the axis) for the given number of pixels</returns>
    ''' <remarks></remarks>
    Public Function PixelsToFormUnits(ByVal NumPixels As Long, ByVal bVertical As Boolean) As Decimal Implements ISalWindow.PixelsToFormUnits
        Return SalWindows.PixelsToFormUnits(NumPixels, bVertical, Me.FindForm)
    End Function

    ''' <summary>
    ''' Sets the focus to the specified window or control.
    ''' </summary>
    ''' <returns>This function returns Boolean value indicating the success or failure of the operation.</returns>
    ''' <remarks>In Windows, only the currently selected window can receive keyboard input. 
    ''' The GetFocus function allows the entry field to receive keyboard messages, but does not select the window. 
    ''' PutFocus() sets the focus to the specified window, irrespective of the thread that created the window.
    ''' </remarks>
    Public Function PutFocus() As Boolean Implements ISalWindow.PutFocus
    End Function

    ''' <summary>
    ''' Returns the color for one of the window object's parts
    ''' </summary>
    ''' <param name="salColorIndex">The item being modified: SAL_SET_BCOLOR (used to SAL_COLOR_BACKGROUND) 
    '''     SAL_SET_FCOLOR (used to SAL_COLOR_FONT)
    '''     SAL_SET_LCBCOLOR (used to SAL_COLOR_LIST_BACKGROUND)
    '''     SAL_SET_LCFCOLOR (used to SAL_COLOR_LIST_TEXT)</param>
    ''' <returns>The color passed in, or 0L if the color has not changed to a windows color</returns>
    ''' <remarks></remarks>
    Public Function SalColorGet(ByVal salColorIndex As Long) As Long Implements ISalWindow.SalColorGet
        ' Only index 5 (BackColor) and index 8 (ForeColor) are mapped; 100, 101 and every other
        ' index return 0.
        Select Case salColorIndex
            Case SalWindows.COLOR_IndexWindow
                Return SalWindows.DotNetColorToSalColor(Me.BackColor, salColorIndex)
            Case SalWindows.COLOR_IndexWindowText
                Return SalWindows.DotNetColorToSalColor(Me.ForeColor, salColorIndex)
            Case SalWindows.COLOR_IndexTransparent
                Return 0
            Case SalWindows.COLOR_IndexCellText
                Return 0
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Set the color for a specific item of this Line
    ''' </summary>
    ''' <param name="salColorIndex">The item being modified: SAL_SET_BCOLOR (used to SAL_COLOR_BACKGROUND) 
    '''     SAL_SET_FCOLOR (used to SAL_COLOR_FONT)
    '''     SAL_SET_LCBCOLOR (used to SAL_COLOR_LIST_BACKGROUND)
    '''     SAL_SET_LCFCOLOR (used to SAL_COLOR_LIST_TEXT)</param>
    ''' <param name="salColor">The color to set indicated by salColorIndex</param>
    ''' <returns>True if the specific item is set, false otherwise</returns>
    ''' <remarks></remarks>
    Public Function SalColorSet(ByVal salColorIndex As Long, ByVal salColor As Long) As Boolean Implements ISalWindow.SalColorSet
        ' Setting index 5 also changes Color, since both use MyBase.BackColor. Unmapped indexes
        ' return False and change nothing.
        Select Case salColorIndex
            Case SalWindows.COLOR_IndexWindow
                Me.BackColor = SalWindows.SalColorToDotNetColor(salColor, salColorIndex)
                Return True
            Case SalWindows.COLOR_IndexWindowText
                Me.ForeColor = SalWindows.SalColorToDotNetColor(salColor, salColorIndex)
                Return True
            Case SalWindows.COLOR_IndexTransparent
                Return False
            Case SalWindows.COLOR_IndexCellText
                Return False
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Moves a window or control to the specified X, Y coordinates relative to the parent window’s lefttop corner. 
    ''' </summary>
    ''' <param name="X">This parameter is the horizontal position, in Form units, to move to.
    ''' </param>
    ''' <param name="Y">This parameter is the vertical position, in Form units, to move to.
    ''' </param>
    ''' <returns>This function returns a Boolean value indicating whether or not the characteristics of the window or control were changed.
    ''' </returns>
    ''' <remarks>The SetLocation() function is a general move function that, when used with a named window argument, moves a control to a specified position. 
    ''' SetLocation() is different from the MoveObject() function in that it moves a control in relation to the position it was placed in the form designer</remarks>
    Public Function SetLocation(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.SetLocation
        Try
            ' The position is first set absolutely within the parent, then shifted past every
            ' sibling SalToolbar: by its height when docked at the top, by its width when docked
            ' at the left. Several toolbars add up. Example: Y converting to 50 px with one 30 px
            ' top toolbar gives Top 80.
            Me.Left = CInt(SalWindows.FormUnitsToPixels(X, False, Me.FindForm))
            Me.Top = CInt(SalWindows.FormUnitsToPixels(Y, True, Me.FindForm))
            'get offset for any toolbars with top or left docking
            If Me.ParentControl IsNot Nothing Then
                For Each obj As Emulation.IControl In Me.ParentControl.Controls
                    If TypeOf obj Is SalToolbar Then
                        If DirectCast(obj, SalToolbar).Dock = Emulation.DockStyle.Top Then
                            Me.Top += obj.Height
                        ElseIf DirectCast(obj, SalToolbar).Dock = Emulation.DockStyle.Left Then
                            Me.Left += obj.Width
                        End If
                    End If
                Next
            End If
            Return True
        Catch ex As Exception
            ' On an exception the line may already have moved, because Left and Top are assigned
            ' before the toolbar loop runs. The error is traced and False is returned.
            SalSystem.SalTrace.WriteLine("SalLine", "SetLocation", ex.Message, TraceLevel.[Error])
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets the size of the window. The height and width are specified in Form units. 
    ''' </summary>
    ''' <param name="Width">Specifies the width of the window in Form units. </param>
    ''' <param name="Height">Specifies the height of the window in Form units.</param>
    ''' <returns> This function returns a Boolean value indicating whether or not the window height and width were set.</returns>
    ''' <remarks></remarks>
    Public Function SetSize(ByVal Width As Decimal, ByVal Height As Decimal) As Boolean Implements ISalWindow.SetSize
        Dim winWidth, winHeight As Integer
        winWidth = CType(SalWindows.FormUnitsToPixels(Width, False, Me.FindForm), Integer)
        winHeight = CType(SalWindows.FormUnitsToPixels(Height, True, Me.FindForm), Integer)
        ' Goes through the shadowed Size setter into a WPF Size. A negative width or height makes
        ' that constructor throw ArgumentException, which is not caught here.
        Me.Size = New System.Drawing.Size(winWidth, winHeight)
        Return True
    End Function

    ''' <summary>
    ''' Gets the current status line text of the specified form in the project
    ''' </summary>
    ''' <param name="Text">A reference to a string data type where the text will be stored.</param>
    ''' <param name="MaxLen">The maximum length (number of characters) of the text to be read.</param>
    ''' <returns> A Boolean value. If TRUE, the text was retrieved; if FALSE, an error occurred. </returns>
    ''' <remarks>This property applies only to: VisWin, MDI. </remarks>
    Public Function StatusGetText(ByRef Text As String, ByVal MaxLen As Long) As Long Implements ISalWindow.StatusGetText

    End Function

    ''' <summary>
    ''' Sets the current status line text of the specified form in the project
    ''' </summary>
    ''' <param name="Text">Specifies the text to be displayed in the form’s status line.</param>
    ''' <returns> A Boolean value. If TRUE, the text was set; if FALSE, an error occurred. </returns>
    ''' <remarks>This property applies to: VisWin, MDI.</remarks>
    Public Function StatusSetText(ByVal Text As String) As Boolean Implements ISalWindow.StatusSetText

    End Function

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property Text() As String Implements ISalWindow.Text
        Get
            ' Always returns Nothing and ignores assignments; GetText reads MyBase.Text instead.
            Return Nothing
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    ''' <summary>
    ''' Pops up the specified floating context menu at the give
    ''' </summary>
    ''' <param name="menuName">Specifies the context menu resource.</param>
    ''' <param name="flags">Specifies the popup options.</param>
    ''' <param name="xPos">Specifies the horizontal position of where the context menu should appear.</param>
    ''' <param name="yPos">Specifies the vertical position of where the context menu should appear.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TrackPopupMenu(ByVal menuName As SalContextMenu, ByVal flags As Long, ByVal xPos As Long, ByVal yPos As Long) As Boolean Implements ISalWindow.TrackPopupMenu

    End Function

    ''' <summary>
    ''' Updates the window. 
    ''' </summary>
    ''' <returns>The function returns TRUE.</returns>
    ''' <remarks>This function sends a WM_PAINT message to retreive the update region for the window. 
    ''' If the update region is not empty, the window is redrawn. Note that if the update region is empty, no message is sent.</remarks>
    Private Shadows Function Update() As Boolean Implements ISalWindow.Update
        ' As with Invalidate, only callers going through ISalWindow reach this wrapper; direct
        ' callers outside the class get the base Update.
        MyBase.Update()
        Return True
    End Function

    ''' <summary>
    ''' Specifies if the specified window or control is visible, hidden or iconic.
    ''' </summary>
    ''' <value>This function must be called before the system sends any WM_PAINT messages after a 
    ''' WM_SETREDRAW message is received. As long as WM_SETREDRAW has been received in False mode, no WM_PAINT messages will be sent. </value>
    ''' <remarks>Use SetRedraw to turn drawing on and off for a window, or FALSE to indicate that the window will receive no WM_PAINT messages until the call to SetRedraw. </remarks>
    Property Visible() As Boolean Implements ISalWindow.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Retrieves the current style attributes for an object.
    ''' </summary>
    ''' <returns>This function returns the current window-style flags. Otherwise, it returns 0. 
    ''' VisWinGetFlags fails for 32-bit Basic Dialogs because most of the .dlg fields do not map directly to the window-style flags associated with other window classes. </returns>
    ''' <remarks>This property gets the values of the EnhancementFlags and Flags properties of the .cls file. </remarks>
    Public Function VisWinGetFlags() As Long Implements ISalWindow.VisWinGetFlags

    End Function

    ''' <summary>
    ''' Returns the complete text, or title, of the window or control.
    ''' </summary>
    ''' <returns>This function returns a pointer to the buffer that contains the window or control text. </returns>
    ''' <remarks>When used with VisWin, VisWinGetText should be used instead of the GetText function for returning the text of windows.</remarks>
    Public Function VisWinGetText() As String Implements ISalWindow.VisWinGetText

    End Function

    ''' <summary>
    ''' Sets or clears an object’s style flags.
    ''' </summary>
    ''' <param name="WinFlags">Specifies the flags to set or remove. When bState is TRUE, these flags specify what to set. When bState is FALSE, these flags specify what to clear. This parameter can be one or more of the values below. </param>
    ''' <param name="bState">Specifies whether the flags should be set or cleared. If bState is TRUE, the flags specified by WinFlags are set. If bState is FALSE, the flags specified by WinFlags are cleared.</param>
    ''' <returns> This function returns TRUE if any update to the style flags was successful, otherwise it returns FALSE. </returns>
    ''' <remarks></remarks>
    Public Function VisWinSetFlags(ByVal WinFlags As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetFlags

    End Function

    ''' <summary>
    ''' Sets or clears object’s style flags.
    ''' </summary>
    ''' <returns>This function returns TRUE if any update to the style flags for the specified object was successful. The function returns FALSE if unsuccessful, and in these cases GetLastError sets a SAL error identifier that indicates the type of error. </returns>
    ''' <remarks>This function sets or clears style flags for an object. Specify the object, the window style to set/clear, and a value that indicates if the style should be set or cleared. Style flags for windows are set during the creation of the window, and window style flags are typically left unchanged thereafter. This SAL function is provided to allow temporary modifications to specific style flags that are attributes of transient UI states for the window. An example is the ES_READONLY style flag for Edit, which might be attibuted to a state where updates are allowed only to certain fields in a database record and not others. ES_READONLY is set or cleared to indicate if updates are allowed.</remarks>
    Public Function VisWinSetStyle(ByVal Style As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetStyle

        ' Every style falls into Case Else, so nothing is changed, only a trace is written, and
        ' the result is the default False. The trace names the style when
        ' SalWindows.GetVisWinSetStyle returns a name for it.
        Try
            Select Case Style
                Case Else
                    'maybe an unsupported win style constant?
                    Dim winStyleConst As String = SalWindows.GetVisWinSetStyle(Style)
                    If winStyleConst <> String.Empty Then
                        SalSystem.SalTrace.WriteLine("SalLine", "VisWinSetStyle", winStyleConst & " window style is not currently implemented.", TraceLevel.Warning)
                    Else
                        SalSystem.SalTrace.WriteLine("SalLine", "VisWinSetStyle", "This ES_*/WS_* window style is not currently implemented.", TraceLevel.Warning)
                    End If
            End Select

        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalLine", "VisWinSetStyle", "Exception occurred: " & ex.Message, TraceLevel.[Error])
        End Try

    End Function

    ''' <summary>
    ''' Retrieves the window class name of a window or object.
    ''' </summary>
    ''' <returns>If the specified window is a native object, the return value is the actual window class name. If the specified window is a user-defined object, the return value is the lowest superclass name. The lowest superclass name is the name of the OI_VIS class from which the object is inherited. 0 is returned if the specified window or user-defined object does not exist, or if an unknown native window class is specified.</returns>
    ''' <remarks>This property applies to: VisWin, BaseForm, EnhancedBaseForm, MDIChildBaseForm, associated classes, and any classes inheriting from one of the aforementioned.</remarks>
    Public Function WindowClassName() As String Implements ISalWindow.WindowClassName
        ' With an alternative root set, the name of the root's type is returned rather than the
        ' line's own type name.
        If (m_AltRoot Is Nothing) Then
            Return Me.GetType.Name
        Else
            Return m_AltRoot.GetType.Name
        End If
    End Function

    ''' <summary>
    ''' Retrieves a user-defined parameter for an object.
    ''' </summary>
    ''' <param name="Name">Pointer to a string containing the name of the parameter to retrieve.
    ''' </param>
    ''' <param name="Value">Pointer to a buffer that receives the value of the parameter that matches the string specified by lpszName. This parameter must be created by the program using the returned value.</param>
    ''' <returns>This function returns TRUE if the parameter specified by </returns>
    ''' <remarks></remarks>
    Public Function WindowGetProperty(ByVal Name As String, ByRef Value As String) As Boolean Implements ISalWindow.WindowGetProperty

    End Function


End Class
End Namespace
