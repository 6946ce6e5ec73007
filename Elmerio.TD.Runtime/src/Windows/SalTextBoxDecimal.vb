' Maps a numeric field's text to Decimal and SalDecimal values and back. Value reads through
' UnformatDecimal and writes through FormatData, passing True to both. NullableValue treats empty
' text as SalDecimal.Null and otherwise wraps Value, so on that path empty text never reaches
' UnformatDecimal. The object accessors wrap NullableValue in logging, while GetValue and SetValue
' pass straight through and let exceptions reach the caller.
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
''' <summary>
''' A user control for SAL decimal numbers.
''' </summary>
Public Class SalTextBoxDecimal
    Inherits SalTextBox
    Implements Elmerio.TD.Runtime.SalSystem.IVarLookupFieldDecimal

#Region "Properties"

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property Value() As Decimal
        Get
            Return UnformatDecimal(Text, True)
        End Get
        Set(ByVal value As Decimal)
            FormatData(value, True)
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property NullableValue() As SalSystem.SalDecimal
        Get
            If Text = String.Empty Then Return SalDecimal.Null
            Return New SalDecimal(Value)
        End Get
        Set(ByVal value As SalSystem.SalDecimal)
            ' Null empties the text, which the getter reads back as SalDecimal.Null. Any other
            ' value is formatted with the same flag the Value setter uses.
            If value.IsNull Then
                Text = String.Empty
            Else
                FormatData(value.Value, True)
            End If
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
            SalTrace.WriteLine("SalTextBoxDecimal", "GetObjectValue", ex.Message, TraceLevel.Warning)
            Return Nothing
        End Try
    End Function

    Public Sub SetObjectValue(ByVal oValue As Object) Implements IVarLookupFieldValue.SetObjectValue
        Try
            ' oValue is converted to SalDecimal before any assignment, so a failed conversion
            ' leaves the text untouched and is only logged.
            NullableValue = New SalSystem.SalDecimal(oValue)
        Catch ex As System.Exception
            SalTrace.WriteLine("SalTextBoxDecimal", "SetObjectValue", ex.Message, TraceLevel.Error)
        End Try
    End Sub


    Public Function GetValue() As SalDecimal Implements SalSystem.IVarLookupFieldDecimal.GetValue
        Return NullableValue
    End Function
    Public Sub SetValue(ByVal value As SalDecimal) Implements SalSystem.IVarLookupFieldDecimal.SetValue
        NullableValue = value
    End Sub

#End Region

End Class
End Namespace
