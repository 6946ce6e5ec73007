Imports Elmerio.TD.Runtime.Wpf.Core
Imports System.ComponentModel

Namespace Windows
    ''' <remarks>Use this to acccess text-fields of a table in the grid</remarks>
    '''
    <Browsable(False)> Public Class SalColumnString
        Inherits SalColumn
        Implements Elmerio.TD.Runtime.SalSystem.IVarLookupFieldString
        'private data
        Private m_StringType As Wpf.Emulation.StringType

#Region " Set up empty objectreference etc"
        ''' <summary>
        ''' static variable for an empty stringcolumn. Used to check the ObjectReference
        ''' </summary>
        Private Shared ourEmptyColumn As New SalColumnString
        '
        Public Shared ReadOnly Property EmptyColumn() As SalColumnString
            Get
                ' This shared instance comes from the private parameterless constructor and is not
                ' bound to a grid through the public one.
                Return ourEmptyColumn
            End Get
        End Property
        '
        Private Sub New()
            'not callable -> empty column
        End Sub
        '
        ''' <summary>
        ''' Creates a new SalColumnString for a grid using Framework 2.0
        ''' </summary>
        ''' <param name="Grid">the grid</param>
        ''' <param name="intColumnIndex">the index of the column</param>
        Public Sub New(ByVal Grid As ISalGrid, ByVal intColumnIndex As Integer)
            MyBase.New(Grid, intColumnIndex)
        End Sub
#End Region

#Region " String Properties "

        ''' <summary>
        ''' gets or set the string type of this column
        ''' </summary>
        Public Property StringType() As Wpf.Emulation.StringType
            Get
                Return m_StringType
            End Get
            Set(ByVal Value As Wpf.Emulation.StringType)
                m_StringType = Value
            End Set
        End Property
        '
        ''' <summary>
        ''' does nothing, because a SalColumnString has no picture
        ''' you have to use SetFormat to set a picture
        ''' </summary>
        Public Overrides Property Picture() As String
            Get
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                If DataType = SalWindows.DT_DateTime OrElse DataType = SalWindows.DT_Number Then
                    MyBase.Picture = Value
                End If
            End Set
        End Property
        '
        ''' <summary>
        ''' gets or sets the value of the cell in the current row
        ''' </summary>
        ''' <value>the new value</value>
        ''' <returns>the current value</returns>
        Public Property Value() As String
            Get
                ' With a mask that is not kept locally, the stripped text is returned at once and
                ' the checkbox mapping below is skipped.
                If (m_strMask <> String.Empty AndAlso Not KeepMaskLocal) Then
                    Return Me.StrippedText
                Else
                    Dim vntValue As Object = CurrentCellValue
                    If vntValue Is Nothing Then
                        Diagnostics.Debug.WriteLine("SalColumnString - Value - nothing")
                    Else
                        Diagnostics.Debug.WriteLine("SalColumnString - Value - " + vntValue.ToString)
                    End If
                    ' A checkbox or radio cell may hold text, a Boolean or DBNull. Text is
                    ' returned as stored; DBNull, False and Nothing (CType turns Nothing into
                    ' False) give UnCheckBoxValue.
                    If TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.CheckBoxColumn OrElse TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.RadioButtonColumn Then
                        If vntValue IsNot DBNull.Value Then
                            If TypeOf vntValue Is String Then
                                Return CType(vntValue, String)
                            ElseIf CType(vntValue, Boolean) = True Then
                                Return Me.CheckBoxValue
                            Else
                                Return Me.UnCheckBoxValue
                            End If
                        Else
                            Return Me.UnCheckBoxValue
                        End If
                    Else
                        If vntValue Is Nothing Then
                            Return String.Empty
                        Else
                            Return vntValue.ToString
                        End If
                    End If
                End If
            End Get
            Set(ByVal Value As String)
                ' SetValueByCode stays True for the whole write, including TextChange, and is
                ' cleared as the last step.
                m_MySalGrid.SetValueByCode = True
                ' Nothing is written as empty text.
                If Value Is Nothing Then Value = String.Empty
                If TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.CheckBoxColumn OrElse TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.RadioButtonColumn Then
                    ' Only CheckBoxValue maps to checked, and case is ignored only when IgnoreCase
                    ' is set. Example: CheckBoxValue "Y" with IgnoreCase gives "true" for "y"; "N"
                    ' or empty text gives "false".
                    If (Value = CheckBoxValue) OrElse (IgnoreCase AndAlso Value.ToLower = CheckBoxValue.ToLower) Then
                        Value = "true"
                    Else
                        Value = "false"
                    End If
                End If
                ' Checkbox columns pass "true" or "false" through FormatData here, whereas
                ' NullableValue writes them straight into CurrentCellValue.
                FormatData(Value)

                Me.TextChange()

                m_MySalGrid.SetValueByCode = False
            End Set
        End Property
        '
        ''' <summary>
        ''' gets the value of the cell in the specified row
        ''' </summary>
        ''' <param name="rowIdx">the index of the row to read from</param>
        ''' <remarks>
        ''' setting the value by this value accessor is not permitted
        ''' to ensure the correct value in the database
        ''' </remarks>
        Public ReadOnly Property Value(ByVal rowIdx As Long) As String
            Get
                ' Out-of-range rows give empty text, while NullableValue(rowIdx) gives
                ' UnCheckBoxValue.
                If rowIdx >= 0 AndAlso rowIdx < m_MySalGrid.RowCount Then
                    If TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.CheckBoxColumn OrElse TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.RadioButtonColumn Then
                        If (Me.CellText(CInt(rowIdx)) IsNot DBNull.Value) Then
                            ' Only cell text equal to "True" counts as checked; any other text
                            ' gives UnCheckBoxValue.
                            If CellText(CInt(rowIdx)) = "True" Then
                                Return Me.CheckBoxValue
                            Else
                                Return Me.UnCheckBoxValue
                            End If
                        Else
                            Return Me.UnCheckBoxValue
                        End If
                    Else
                        ' Same mask rule as the current-row Value: the mask is stripped unless
                        ' KeepMaskLocal is set.
                        If (m_strMask = String.Empty OrElse KeepMaskLocal) Then
                            Return Me.CellText(CInt(rowIdx))
                        Else
                            Return Me.StrippedText(CInt(rowIdx))
                        End If
                    End If
                Else
                    Return ""
                End If
            End Get
        End Property

        Public Property NullableValue() As String
            Get
                ' Unlike Value, no mask stripping is done: the raw cell content is returned.
                Dim vntValue As Object = CurrentCellValue
                If TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.CheckBoxColumn OrElse TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.RadioButtonColumn Then
                    If vntValue IsNot DBNull.Value Then
                        If TypeOf vntValue Is String Then
                            Return CType(vntValue, String)
                        ElseIf CType(vntValue, Boolean) = True Then
                            Return Me.CheckBoxValue
                        Else
                            Return Me.UnCheckBoxValue
                        End If
                    Else
                        Return Me.UnCheckBoxValue
                    End If
                Else
                    If vntValue Is Nothing Then
                        Return String.Empty
                    Else
                        Return Me.CurrentCellValue.ToString
                    End If
                End If
            End Get
            Set(ByVal Value As String)
                m_MySalGrid.SetValueByCode = True
                If Value Is Nothing Then Value = String.Empty
                If TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.CheckBoxColumn OrElse TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.RadioButtonColumn Then
                    If (Value = CheckBoxValue) OrElse (IgnoreCase AndAlso Value.ToLower = CheckBoxValue.ToLower) Then
                        Value = "true"
                    Else
                        Value = "false"
                    End If
                    ' The "true" or "false" text goes straight into the cell, bypassing FormatData
                    ' and InvalidateIfNeeded.
                    CurrentCellValue = Value
                Else
                    FormatData(Value)
                    InvalidateIfNeeded()
                End If

                Me.TextChange()

                m_MySalGrid.SetValueByCode = False
            End Set
        End Property
        '
        ''' <summary>
        ''' gets the value of the cell in the specified row
        ''' </summary>
        ''' <param name="rowIdx">the index of the row to read from</param>
        ''' <remarks>
        ''' setting the value by this value accessor is not permitted
        ''' to ensure the correct value in the database
        ''' </remarks>
        Public ReadOnly Property NullableValue(ByVal rowIdx As Long) As String
            Get
                If rowIdx >= 0 AndAlso rowIdx < m_MySalGrid.RowCount Then
                    If TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.CheckBoxColumn OrElse TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.RadioButtonColumn Then
                        If (Me.Value(CInt(rowIdx)) IsNot DBNull.Value) Then
                            If CellText(CInt(rowIdx)) = "True" Then
                                Return Me.CheckBoxValue
                            Else
                                Return Me.UnCheckBoxValue
                            End If
                        Else
                            Return Me.UnCheckBoxValue
                        End If
                    Else
                        ' Returns CellText with any mask in place, unlike Value(rowIdx).
                        Return Me.CellText(CInt(rowIdx))
                    End If
                Else
                    ' Out-of-range rows give UnCheckBoxValue for every column kind, not only
                    ' checkbox columns.
                    Return Me.UnCheckBoxValue
                End If
            End Get
        End Property
#End Region

#Region " DataType property "
        '
        ''' <summary>
        ''' gets the datatype
        ''' </summary>
        Public Overrides ReadOnly Property DataType() As Long
            Get
                ' Data type code 7 for LongStringType, 5 for any other string type.
                If Me.StringType = StringType.LongStringType Then
                    Return SalWindows.DT_LongString
                Else
                    Return SalWindows.DT_String
                End If
            End Get
        End Property
#End Region

#Region " GetObjectValue, SetObjectValue "
        '
        ''' <summary>
        ''' retrieves the value of the current cell
        ''' </summary>
        ''' <returns>the value as a String</returns>
        ''' <remarks>
        ''' gets a string independent from the datatype of the column.
        ''' Returns Nothing if the object can not be retrieved
        ''' </remarks>
        Public Function GetObjectValue() As Object Implements IVarLookupFieldValue.GetObjectValue
            Try
                ' Reads Value, so masked text comes back stripped, while SetObjectValue writes
                ' through NullableValue. Failures are traced as warnings and Nothing is returned.
                Return Me.Value
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalColumnString", "GetObjectValue", ex.Message,
                                                        Diagnostics.TraceLevel.Warning)
                Return Nothing
            End Try
        End Function
        '
        ''' <summary>
        ''' sets a new value for the current cell
        ''' </summary>
        ''' <param name="oValue">the new value, any data convertable to string will work</param>
        ''' <remarks>
        ''' errors are written to the trace
        ''' </remarks>
        Public Sub SetObjectValue(ByVal oValue As Object) Implements IVarLookupFieldValue.SetObjectValue
            Try
                ' A Nothing input stays Nothing and the setter turns it into empty text. A value
                ' CType cannot convert throws before the setter runs, so nothing is written and
                ' the failure is only traced.
                Me.NullableValue = CType(oValue, String)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalColumnString", "SetObjectValue", ex.Message,
                                                        Diagnostics.TraceLevel.Error)
            End Try
        End Sub
#End Region

#Region " Unity (SALStrings) Interface "
        '
        ''' <summary>
        ''' Gets the value of the current field
        ''' </summary>
        ''' <returns>the value of the current cell of this field</returns>
        Public Function GetValue() As String Implements IVarLookupFieldString.GetValue
            ' Goes through NullableValue, so masked text keeps its mask.
            Return NullableValue
        End Function
        '
        ''' <summary>
        ''' Sets the value of the current field
        ''' </summary>
        ''' <param name="value">the value the field will be set to</param>
        Public Sub SetValue(ByVal value As String) Implements IVarLookupFieldString.SetValue
            NullableValue = value
        End Sub
#End Region

    End Class


    ''' <remarks>Use this to acccess longnumber-fields of a table in the grid</remarks>
    '''
    <Browsable(False)> Public Class SalColumnLong
        Inherits SalColumn
        Implements Elmerio.TD.Runtime.SalSystem.IVarLookupFieldLong

#Region " Set up empty objectreference etc"
        Private Shared ourEmptyColumn As New SalColumnLong
        '
        Public Shared ReadOnly Property EmptyColumn() As SalColumnLong
            Get
                Return ourEmptyColumn
            End Get
        End Property
        '
        Private Sub New()
            'not callable -> empty column
        End Sub
        '
        ''' <summary>
        ''' Creates a new SalColumnLong for a grid using Framework 2.0
        ''' </summary>
        ''' <param name="Grid">the grid</param>
        ''' <param name="intColumnIndex">the index of the column</param>
        Public Sub New(ByVal Grid As ISalGrid, ByVal intColumnIndex As Integer)
            MyBase.New(Grid, intColumnIndex)
        End Sub
#End Region

#Region " Long Properties "
        ''' <summary>
        ''' Gets or set the value of the cell in the current row.
        ''' </summary>
        Public Property Value() As Long
            Get
                ' An empty current cell reads as 0, not Null. Emptiness is tested on CellText but
                ' StrippedText is parsed. NumberStyles.Any accepts group separators, a currency
                ' symbol and a decimal point with a zero fraction, so "1,234.00" gives 1234;
                ' "12.5" throws OverflowException and non-numeric text throws FormatException,
                ' neither caught here.
                If Me.CellText(m_MySalGrid.CurrentRowNum) = String.Empty Then
                    Return 0
                Else
                    Return Long.Parse(Me.StrippedText, System.Globalization.NumberStyles.Any, SalFormat.GetFormatProvider(Country))
                End If
            End Get
            Set(ByVal Value As Long)
                m_MySalGrid.SetValueByCode = True
                If TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.CheckBoxColumn OrElse TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.RadioButtonColumn Then
                    ' CheckBoxValue must convert to Long or CType throws. A match is stored as 1,
                    ' any other value as 0.
                    If Value = CType(CheckBoxValue, Long) Then
                        Me.CurrentCellValue = 1
                    Else
                        Me.CurrentCellValue = 0
                    End If
                Else
                    FormatData(Value)
                End If
                m_MySalGrid.SetValueByCode = False
            End Set
        End Property
        '
        ''' <summary>
        ''' gets the value of the cell in the specified row
        ''' </summary>
        ''' <param name="rowIdx">the index of the row to read from</param>
        ''' <remarks>
        ''' setting the value by this value accessor is not permitted
        ''' to ensure the correct value in the database
        ''' </remarks>
        Public ReadOnly Property Value(ByVal rowIdx As Long) As Long
            Get
                If rowIdx >= 0 AndAlso rowIdx < m_MySalGrid.RowCount Then
                    ' Empty and out-of-range rows both give 0, the same as a stored zero;
                    ' NullableValue(rowIdx) tells them apart.
                    If Me.CellText(CInt(rowIdx)) = String.Empty Then
                        Return 0
                    Else
                        Return Long.Parse(Me.StrippedText(rowIdx), System.Globalization.NumberStyles.Any,
                                          SalFormat.GetFormatProvider(Country))
                    End If
                Else
                    Return 0
                End If
            End Get
        End Property
        Public Property NullableValue() As Elmerio.TD.Runtime.SalSystem.SalLong
            Get
                ' Emptiness is tested on the stripped text, so a masked cell with nothing left
                ' after stripping reads as Null.
                Dim vntValue As String = StrippedText
                If vntValue = String.Empty Then
                    Return SalSystem.SalLong.Null
                Else
                    Dim result As Elmerio.TD.Runtime.SalSystem.SalLong = New SalSystem.SalLong(Long.Parse(vntValue,
                                                                            System.Globalization.NumberStyles.Any,
                                                                            SalFormat.GetFormatProvider(Country)))
                    Return result
                End If
            End Get
            Set(ByVal Value As Elmerio.TD.Runtime.SalSystem.SalLong)
                m_MySalGrid.SetValueByCode = True

                If TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.CheckBoxColumn OrElse TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.RadioButtonColumn Then
                    ' A Null value clears the checkbox cell to Nothing instead of choosing 0 or 1.
                    If Value.IsNull = False Then
                        If Value.Value = CLng(CheckBoxValue) Then
                            Me.CurrentCellValue = 1
                        Else
                            Me.CurrentCellValue = 0
                        End If
                    Else
                        Me.CurrentCellValue = Nothing
                    End If
                Else
                    If Value.IsNull <> True Then
                        FormatData(Value)
                    Else
                        ' A Null value on a plain column writes empty text, not Nothing.
                        CurrentCellValue = String.Empty
                    End If
                End If
                m_MySalGrid.SetValueByCode = False
            End Set
        End Property
        '
        ''' <summary>
        ''' gets the value of the cell in the specified row
        ''' </summary>
        ''' <param name="rowidx">the index of the row to read from</param>
        ''' <remarks>
        ''' setting the value by this value accessor is not permitted
        ''' to ensure the correct value in the database
        ''' </remarks>
        Public ReadOnly Property NullableValue(ByVal rowIdx As Long) As Elmerio.TD.Runtime.SalSystem.SalLong
            Get
                If rowIdx >= 0 AndAlso rowIdx < m_MySalGrid.RowCount Then
                    If Me.CellText(CInt(rowIdx)) = String.Empty Then
                        Return SalSystem.SalLong.Null
                    Else
                        Dim result As Elmerio.TD.Runtime.SalSystem.SalLong = New SalSystem.SalLong(Long.Parse(Me.StrippedText(rowIdx),
                                                                                    System.Globalization.NumberStyles.Any,
                                                                                    SalFormat.GetFormatProvider(Country)))
                        Return result
                    End If
                Else
                    Return SalSystem.SalLong.Null
                End If
            End Get
        End Property
#End Region

#Region " DataType property "
        '
        ''' <summary>
        ''' gets the datatype
        ''' </summary>
        Public Overrides ReadOnly Property DataType() As Long
            Get
                ' Code 3, the same code SalColumnDecimal reports.
                Return SalWindows.DT_Number
            End Get
        End Property
#End Region

#Region " GetObjectValue, SetObjectValue "
        Public Function GetObjectValue() As Object Implements IVarLookupFieldValue.GetObjectValue

            Try
                ' Returns a boxed SalLong, which is SalLong.Null for an empty cell; on a parse
                ' error the caller gets Nothing, not SalLong.Null.
                Return Me.NullableValue
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalColumnLong", "GetObjectValue", ex.Message,
                                                        Diagnostics.TraceLevel.Warning)
                Return Nothing
            End Try
        End Function

        Public Sub SetObjectValue(ByVal oValue As Object) Implements IVarLookupFieldValue.SetObjectValue
            Try
                ' Conversion is left to the SalLong constructor; if it throws, nothing is assigned
                ' and the failure is only traced as an error.
                Me.NullableValue = New Elmerio.TD.Runtime.SalSystem.SalLong((oValue))
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalColumnLong", "SetObjectValue", ex.Message,
                                                        Diagnostics.TraceLevel.Error)
            End Try
        End Sub
#End Region

#Region " Unity (SALStrings) Interface "
        Public Function GetValue() As Elmerio.TD.Runtime.SalSystem.SalLong Implements IVarLookupFieldLong.GetValue
            Return NullableValue
        End Function

        Public Sub SetValue(ByVal value As Elmerio.TD.Runtime.SalSystem.SalLong) Implements IVarLookupFieldLong.SetValue
            NullableValue = value
        End Sub

#End Region
    End Class


    ''' <remarks>Use this to acccess double/decimal fields of a table in the grid</remarks>
    '''
    <Browsable(False)> Public Class SalColumnDecimal
        Inherits SalColumn
        Implements Elmerio.TD.Runtime.SalSystem.IVarLookupFieldDecimal

#Region " Set up empty objectreference etc"
        Private Shared ourEmptyColumn As New SalColumnDecimal
        '
        Public Shared ReadOnly Property EmptyColumn() As SalColumnDecimal
            Get
                Return ourEmptyColumn
            End Get
        End Property
        '
        Private Sub New()
            'not callable -> empty column
        End Sub
        '
        ''' <summary>
        ''' Creates a new SalColumnDecimal for a grid using Framework 2.0
        ''' </summary>
        ''' <param name="Grid">the grid</param>
        ''' <param name="intColumnIndex">the index of the column</param>
        Public Sub New(ByVal Grid As ISalGrid, ByVal intColumnIndex As Integer)
            MyBase.New(Grid, intColumnIndex)
        End Sub
#End Region

#Region " Decimal Properties "
        '
        ''' <summary>
        ''' gets the value of the cell in the current row
        ''' </summary>
        ''' <value>the new value</value>
        ''' <returns>the current value</returns>
        ''' <remarks>
        ''' if the Format FMT_Percentage is used, the value must be between 0..1
        ''' </remarks>
        Public Property Value() As Decimal
            Get
                ' Forwards to NullableValue, so checkbox mapping and percentage scaling apply;
                ' what a Null cell yields depends on SalDecimal.Value.
                Return Me.NullableValue.Value
            End Get
            Set(ByVal Value As Decimal)
                m_MySalGrid.SetValueByCode = True
                If TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.CheckBoxColumn OrElse TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.RadioButtonColumn Then
                    ' CheckBoxValue must convert to Decimal or CType throws. A match is stored as
                    ' 1, any other value as 0.
                    If Value = CType(CheckBoxValue, Decimal) Then
                        Me.CurrentCellValue = 1
                    Else
                        Me.CurrentCellValue = 0
                    End If
                Else
                    FormatData(Value)
                End If

                m_MySalGrid.SetValueByCode = False
            End Set
        End Property
        '
        ''' <summary>
        ''' gets the value of the cell in the specified row
        ''' </summary>
        ''' <param name="rowIdx">the index of the row to read from</param>
        ''' <remarks>
        ''' setting the value by this value accessor is not permitted
        ''' </remarks>
        Public ReadOnly Property Value(ByVal rowIdx As Long) As Decimal
            Get
                Dim v As Decimal
                If rowIdx >= 0 AndAlso rowIdx < m_MySalGrid.RowCount Then
                    ' An empty cell text, or one holding only a sign and/or a decimal point, is
                    ' incomplete input and reads as 0 without parsing.
                    If CellText(CInt(rowIdx)) <> String.Empty AndAlso CellText(CInt(rowIdx)) <> "." AndAlso CellText(CInt(rowIdx)) <> "-" AndAlso CellText(CInt(rowIdx)) <> "-." Then
                        Try
                            ' Here any % in the picture, quoted or not, scales the value. CellText
                            ' is parsed with the % removed, so "12.5%" gives 0.125; other formats
                            ' parse the mask-stripped text.
                            If (m_intFormat = SalFormat.Format.FMT_Percentage) OrElse (m_intFormat = SalFormat.Format.FMT_Picture AndAlso InStr(m_strPicture, "%") <> 0) Then
                                v = Decimal.Parse(Replace(CellText(CInt(rowIdx)), "%", String.Empty), System.Globalization.NumberStyles.Any, SalFormat.GetFormatProvider(Country)) / 100
                            Else
                                v = Decimal.Parse(Me.StrippedText(CInt(rowIdx)), System.Globalization.NumberStyles.Any, SalFormat.GetFormatProvider(Country))
                            End If
                        Catch ex As Exception
                            v = 0
                        End Try
                    Else
                        v = 0
                    End If
                Else
                    v = 0
                End If
                Return v
            End Get
        End Property
        '
        ''' <summary>
        ''' a special accessor
        ''' </summary>
        Public Property NullableValue() As Elmerio.TD.Runtime.SalSystem.SalDecimal
            Get
                Dim vntValue As Object = CurrentCellValue
                Dim sRet As String
                Dim sValue As String
                If vntValue Is Nothing Then
                    Return SalSystem.SalDecimal.Null
                ElseIf TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.CheckBoxColumn OrElse TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.RadioButtonColumn Then
                    ' DBNull and False both read as UnCheckBoxValue. The chosen text is then
                    ' parsed as a number, so a non-numeric CheckBoxValue or UnCheckBoxValue reads
                    ' as Null.
                    If (TypeOf vntValue Is DBNull = False) AndAlso (CBool(vntValue) = True) Then
                        sRet = CheckBoxValue
                    Else
                        sRet = UnCheckBoxValue
                    End If
                    Dim result As Decimal
                    If (Decimal.TryParse(sRet, System.Globalization.NumberStyles.Any, SalFormat.GetFormatProvider(Country), result) = True) Then
                        Return New SalSystem.SalDecimal(result)
                    Else
                        Return SalSystem.SalDecimal.Null
                    End If
                Else
                    If (TypeOf vntValue Is String = True) Then
                        sValue = CType(vntValue, String)
                        ' Null is decided by the length of Text, not by the stored string, so a
                        ' non-empty stored string still reads Null when Text is empty.
                        If Me.Text.Length = 0 Then
                            Return SalSystem.SalDecimal.Null
                        End If
                        sValue = sValue.Replace("%", String.Empty)
                        Dim result As Decimal
                        If (Decimal.TryParse(sValue, System.Globalization.NumberStyles.Any, SalFormat.GetFormatProvider(Country), result) = True) Then
                            ' AndAlso binds tighter than OrElse, so this reads FMT_Percentage
                            ' OrElse (FMT_Picture AndAlso the picture has % AndAlso no quoted
                            ' '%'). A quoted '%' is literal text and does not scale. Example: cell
                            ' "45%" under FMT_Percentage parses as 45 and returns 0.45.
                            If (m_intFormat = SalFormat.Format.FMT_Percentage) OrElse m_intFormat = SalFormat.Format.FMT_Picture AndAlso m_strPicture.Contains("%") AndAlso Not m_strPicture.Contains("'%'") Then
                                result = result / 100
                            End If
                            Return New SalSystem.SalDecimal(result)
                        Else
                            Return SalSystem.SalDecimal.Null
                        End If
                    Else
                        ' Non-string cell contents go to the SalDecimal constructor; anything it
                        ' rejects reads as Null instead of throwing.
                        Try
                            Return New SalSystem.SalDecimal(vntValue)
                        Catch
                            Return SalSystem.SalDecimal.Null
                        End Try

                    End If
                End If
            End Get
            Set(ByVal Value As Elmerio.TD.Runtime.SalSystem.SalDecimal)
                m_MySalGrid.SetValueByCode = True
                If TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.CheckBoxColumn OrElse TypeOf m_MySalColumn Is Wpf.Emulation.DataGrid.RadioButtonColumn Then
                    Try
                        If Value.IsNull = False Then
                            If (Value.Value = CType(CheckBoxValue, Decimal)) Then
                                Me.CurrentCellValue = 1
                            Else
                                Me.CurrentCellValue = 0
                            End If
                        Else
                            Me.CurrentCellValue = Nothing
                        End If
                    Catch ex As Exception
                        Me.CurrentCellValue = Nothing
                    End Try
                Else
                    ' Null clears the cell to Nothing; SalColumnLong writes String.Empty in the
                    ' same case.
                    If Value.IsNull = True Then
                        Me.CurrentCellValue = Nothing
                    Else
                        FormatData(Value.Value)
                    End If

                    InvalidateIfNeeded()
                End If
                m_MySalGrid.SetValueByCode = False

                ' The summary bar is refreshed after every write, including checkbox columns and
                ' Null, and only after SetValueByCode is cleared.
                m_MySalGrid.SummaryBarRefresh()
            End Set
        End Property
        '
        ''' <summary>
        ''' gets the value of the cell in the specified row
        ''' </summary>
        ''' <param name="rowIdx">the index of the row to read from</param>
        ''' <remarks>
        ''' setting the value by this value accessor is not permitted
        ''' </remarks>
        Public ReadOnly Property NullableValue(ByVal rowIdx As Long) As Elmerio.TD.Runtime.SalSystem.SalDecimal
            Get
                If rowIdx >= 0 AndAlso rowIdx < m_MySalGrid.RowCount Then
                    If Me.CellText(CInt(rowIdx)) = String.Empty Then
                        Return SalSystem.SalDecimal.Null
                    Else
                        ' Built from Value(rowIdx), so a non-empty cell that fails to parse gives
                        ' 0 rather than Null; only an empty CellText gives Null.
                        Return New SalSystem.SalDecimal(Me.Value(rowIdx))
                    End If
                Else
                    Return SalSystem.SalDecimal.Null
                End If
            End Get
        End Property
#End Region

#Region " DataType property "
        '
        ''' <summary>
        ''' the datatype
        ''' </summary>
        Public Overrides ReadOnly Property DataType() As Long
            Get
                ' Same data type code as SalColumnLong.
                Return SalWindows.DT_Number
            End Get
        End Property
#End Region

#Region " StringValue (elmerio SALStrings interface support) "

        ''' <summary>
        ''' the string value of this decimal
        ''' </summary>
        ''' <remarks>for Elmerio SALStrings interface support</remarks>
        Public ReadOnly Property StringValue() As String
            Get
                ' How a Null value is rendered is decided by SalDecimal.ToString.
                Return Me.NullableValue.ToString
            End Get
        End Property
#End Region

#Region " GetObjectValue, SetObjectValue "
        '
        ''' <summary>
        ''' Returns the value of the currently selected cell in the current format.
        ''' </summary>
        ''' <returns>the value as a SalDecimal, Nothing on error</returns>
        Public Function GetObjectValue() As Object Implements IVarLookupFieldValue.GetObjectValue
            Try
                Return Me.NullableValue
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalColumnDecimal", "GetObjectValue", ex.Message,
                                                        Diagnostics.TraceLevel.Warning)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Sets The value of the currently selected cell. The value is expected in the current format.
        ''' </summary>
        ''' <param name="oValue">the new value</param>
        Public Sub SetObjectValue(ByVal oValue As Object) Implements IVarLookupFieldValue.SetObjectValue
            Try
                Me.NullableValue = New Elmerio.TD.Runtime.SalSystem.SalDecimal((oValue))
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalColumnDecimal", "SetObjectValue", ex.Message, Diagnostics.TraceLevel.Error)
            End Try
        End Sub
#End Region

#Region " Unity (SALStrings) Interface "

        Public Function GetValue() As Elmerio.TD.Runtime.SalSystem.SalDecimal Implements IVarLookupFieldDecimal.GetValue
            Return NullableValue
        End Function

        Public Sub SetValue(ByVal value As Elmerio.TD.Runtime.SalSystem.SalDecimal) Implements IVarLookupFieldDecimal.SetValue
            NullableValue = value
        End Sub
#End Region
    End Class
End Namespace
