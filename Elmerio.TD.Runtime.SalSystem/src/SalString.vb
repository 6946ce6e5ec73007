''' <summary>
''' String helpers called from the Flat functions and from compiled programs.
''' </summary>
Public Class SalString
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The rightmost length characters of str; the whole string when it is shorter, and an empty
    ''' string for a length of zero or less.
    ''' </summary>
    Public Shared Function RightX(ByVal str As String, ByVal length As Long) As String
        If str Is Nothing OrElse length <= 0 Then Return String.Empty
        If length >= str.Length Then Return str
        Return str.Substring(str.Length - CInt(length))
    End Function

    ''' <summary>
    ''' The string's characters as a binary value, two bytes a character; Nothing gives an empty
    ''' array.
    ''' </summary>
    Public Shared Function ToByteArray(ByVal str As String) As Byte()
        If str Is Nothing Then Return New Byte() {}
        Return System.Text.Encoding.Unicode.GetBytes(str)
    End Function
End Class
