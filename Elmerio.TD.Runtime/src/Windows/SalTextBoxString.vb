' Backs a plain text field with the string lookup interfaces. Value and NullableValue both read
' Text and write through FormatData, and GetValue, SetValue, GetObjectValue and SetObjectValue all
' route through Value. The Picture override returns no picture to readers and forwards a new one
' to the base class only for string data types.
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
''' <summary>
''' A user control for SAL strings.
''' </summary>
Public Class SalTextBoxString
    Inherits SalTextBox
    Implements Elmerio.TD.Runtime.SalSystem.IVarLookupFieldString

#Region "Properties"

    Public Overrides Property Picture() As String
        Get
            ' Reads always give an empty picture, whatever the base class holds.
            Return String.Empty
        End Get
        Set(ByVal value As String)
            ' A picture is stored only when DataType matches SAL_STRING or SAL_LONGSTRING. Any
            ' other assignment is dropped without notice.
            If DataType = SalDataType.SAL_STRING OrElse DataType = SalDataType.SAL_LONGSTRING Then
                MyBase.Picture = value
            End If
        End Set
    End Property

    Public Function GetObjectValue() As Object Implements IVarLookupFieldValue.GetObjectValue
        Try
            Return Value
        Catch ex As Exception
            SalTrace.WriteLine("SalTextBoxString", "GetObjectValue", ex.Message, TraceLevel.Warning)
            Return Nothing
        End Try
    End Function

    Public Sub SetObjectValue(ByVal oValue As Object) Implements IVarLookupFieldValue.SetObjectValue
        Try
            ' CType converts numbers and other convertible values to their string form and leaves
            ' Nothing as Nothing. Other types throw, and the error is logged at Error level.
            Value = CType(oValue, String)
        Catch ex As Exception
            SalTrace.WriteLine("SalTextBoxString", "SetObjectValue", ex.Message, TraceLevel.Error)
        End Try
    End Sub


    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property Value() As String
        Get
            Try
                Return Text
            Catch ex As Exception
                ' If reading Text fails, the getter returns an empty string rather than throwing.
                Return String.Empty
            End Try
        End Get
        Set(ByVal value As String)
            FormatData(value)
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property NullableValue() As String
        Get
            Return Text
        End Get
        Set(ByVal value As String)
            FormatData(value)
        End Set
    End Property

    Public Overrides ReadOnly Property DataType() As Long
        Get
            If StringType = Wpf.Emulation.StringType.LongStringType Then Return SalWindows.DT_LongString
            Return SalWindows.DT_String
        End Get
    End Property

#End Region

#Region "Operations"


    Public Function GetValue() As String Implements SalSystem.IVarLookupFieldString.GetValue
        Return Value
    End Function
    Public Sub SetValue(ByVal value As String) Implements SalSystem.IVarLookupFieldString.SetValue
        Me.Value = value
    End Sub

#End Region

End Class
End Namespace
