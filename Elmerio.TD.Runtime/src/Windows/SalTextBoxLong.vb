' Maps a numeric field's text to Long and SalLong values and back. Both getters test Text for
' emptiness but parse StrippedText, using NumberStyles.Any and the format provider for the field's
' Country. For empty text, Value gives 0 and NullableValue gives SalLong.Null. Both setters hand
' the value to FormatData. Unparsable or out-of-range text throws from the getters, and
' GetObjectValue turns that into a logged warning and Nothing.
Imports System.Runtime.CompilerServices
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
''' <summary>
''' A user control for SAL long numbers.
''' </summary>
Public Class SalTextBoxLong
    Inherits SalTextBox
    Implements Elmerio.TD.Runtime.SalSystem.IVarLookupFieldLong

#Region "Properties"

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property Value() As Long
        Get
            If Text = String.Empty Then Return 0
            ' NumberStyles.Any accepts group separators, a currency symbol, a leading or trailing
            ' sign and surrounding whitespace. For example "1,234" gives 1234 where ',' is the
            ' group separator.
            Return Long.Parse(StrippedText, Globalization.NumberStyles.Any, SalFormat.GetFormatProvider(Country))
        End Get
        Set(ByVal value As Long)
            FormatData(value)
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property NullableValue() As SalSystem.SalLong
        Get
            If Text = String.Empty Then Return SalLong.Null
            Return New SalLong(Long.Parse(StrippedText, Globalization.NumberStyles.Any, SalFormat.GetFormatProvider(Country)))
        End Get
        Set(ByVal value As SalSystem.SalLong)
            ' The SalLong, null included, goes to FormatData as it is. Unlike the decimal field,
            ' there is no separate branch here that clears Text.
            FormatData(value)
        End Set
    End Property

    Public Overrides ReadOnly Property DataType() As Long
        Get
            Return SalWindows.DT_Number
        End Get
    End Property

#End Region

#Region "Operations"

    Public Function GetObjectValue() As Object Implements IVarLookupFieldValue.GetObjectValue
        Try
            Return NullableValue
        Catch ex As Exception
            SalTrace.WriteLine("SalTextBoxLong", "GetObjectValue", ex.Message, TraceLevel.Warning)
            Return Nothing
        End Try
    End Function

    Public Sub SetObjectValue(ByVal oValue As Object) Implements IVarLookupFieldValue.SetObjectValue
        Try
            NullableValue = New SalSystem.SalLong(oValue)
        Catch ex As System.Exception
            SalTrace.WriteLine("SalTextBoxLong", "SetObjectValue", ex.Message, TraceLevel.Error)
        End Try
    End Sub


    Public Function GetValue() As SalLong Implements SalSystem.IVarLookupFieldLong.GetValue
        Return NullableValue
    End Function
    Public Sub SetValue(ByVal value As SalLong) Implements SalSystem.IVarLookupFieldLong.SetValue
        NullableValue = value
    End Sub

#End Region

End Class
End Namespace
