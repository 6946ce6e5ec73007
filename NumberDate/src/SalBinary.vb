Option Explicit On
Option Infer On

''' <summary>
''' Comparison of SAL Binary values (byte arrays), as compiled programs call it.
''' </summary>
Public NotInheritable Class SalBinary

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Equal when both are Nothing or empty, or both hold the same bytes.
    ''' </summary>
    Public Overloads Shared Function Equals(ByVal a As Byte(), ByVal b As Byte()) As Boolean
        Dim lengthA As Integer = If(a Is Nothing, 0, a.Length)
        Dim lengthB As Integer = If(b Is Nothing, 0, b.Length)
        If lengthA <> lengthB Then
            Return False
        End If
        For i As Integer = 0 To lengthA - 1
            If a(i) <> b(i) Then
                Return False
            End If
        Next
        Return True
    End Function

    Public Shared Function NotEquals(ByVal a As Byte(), ByVal b As Byte()) As Boolean
        Return Not Equals(a, b)
    End Function

End Class
