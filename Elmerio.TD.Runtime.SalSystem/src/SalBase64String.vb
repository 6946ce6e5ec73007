' Holds a text value that Decode turns into bytes by base-64 decoding and Encode replaces with the
' base-64 text of the given bytes; Value reads or replaces the text directly.
Option Explicit On
Option Infer On

Imports System.Convert
Public Class SalBase64String

    Private m_Value As String

    Public Sub New(newValue As String)
        m_Value = newValue
    End Sub

    Public Property Value As String
        Get
            Return m_Value
        End Get
        Set(newValue As String)
            m_Value = newValue
        End Set
    End Property

    Public Function Decode() As Byte()
        Return FromBase64String(m_Value)
    End Function

    Public Sub Encode(newValue As Byte())
        m_Value = ToBase64String(newValue)
    End Sub

End Class
