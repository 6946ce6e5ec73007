' Holds an arbitrary binary payload for a text-box field and exposes it through the runtime's
' generic and byte-array lookup interfaces. Value and NullableValue both read and write the same
' m_TextBoxBinary field and never touch Text, so the payload is neither shown nor parsed.
' GetObjectValue and SetObjectValue go through Value, while GetValue casts the stored object to a
' Byte array. Each accessor logs exceptions through SalTrace instead of rethrowing them.
Imports System.Runtime.InteropServices
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation

Namespace Windows
''' <summary>
''' A user control for SAL binary values.
''' </summary>
Public Class SalTextBoxBinary
    Inherits SalTextBox
    Implements Elmerio.TD.Runtime.SalSystem.IVarLookupFieldBinary

#Region "Properties"

    ''' <summary>
    ''' Stores any object without a type check. NullableValue shares this storage, so writing either
    ''' property changes what both return.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property Value() As Object
        Get
            Return m_TextBoxBinary
        End Get
        Set(ByVal value As Object)
            m_TextBoxBinary = value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property NullableValue() As Object
        Get
            Return m_TextBoxBinary
        End Get
        Set(ByVal value As Object)
            m_TextBoxBinary = value
        End Set
    End Property


    Public Overrides ReadOnly Property DataType() As Long
        Get
            Return SalWindows.DT_String
        End Get
    End Property

#End Region

#Region "Operations"

    Public Function GetObjectValue() As Object Implements IVarLookupFieldValue.GetObjectValue
        Try
            Return Value
        Catch ex As Exception
            SalTrace.WriteLine("SalTextBoxBinary", "GetObjectValue", ex.Message, TraceLevel.Warning)
            Return Nothing
        End Try
    End Function

    Public Sub SetObjectValue(ByVal oValue As Object) Implements IVarLookupFieldValue.SetObjectValue
        Try
            Value = oValue
        Catch ex As Exception
            SalTrace.WriteLine("SalTextBoxBinary", "SetObjectValue", ex.Message, TraceLevel.[Error])
        End Try
    End Sub

    ''' <summary>
    ''' If the stored object is not a Byte array, the cast throws; this is logged as a warning and
    ''' the method returns Nothing. A stored Nothing casts to Nothing without error.
    ''' </summary>
    Public Function GetValue() As [Byte]() Implements Elmerio.TD.Runtime.SalSystem.IVarLookupFieldBinary.GetValue
        Try
            Return CType(Value, [Byte]())
        Catch ex As Exception
            SalTrace.WriteLine("SalTextBoxBinary", "Value,Get", ex.Message, TraceLevel.Warning)
        End Try
        Return Nothing
    End Function
    Public Sub SetValue(ByVal value As [Byte]()) Implements Elmerio.TD.Runtime.SalSystem.IVarLookupFieldBinary.SetValue
        Try
            Me.Value = value
        Catch ex As Exception
            SalTrace.WriteLine("SalTextBoxBinary", "Value,Set", ex.Message, TraceLevel.Warning)
        End Try
    End Sub

#End Region

End Class
End Namespace
