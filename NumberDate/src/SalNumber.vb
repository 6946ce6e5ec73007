Option Explicit On
Option Infer On

Imports System.Globalization

''' <summary>
''' Conversions of any value to the SAL number types, as late-bound code and the runtime's
''' arrays need them. Nothing and DBNull read as NULL (zero for the plain .NET types), a Boolean
''' as 1 or 0, and text as a number in the current or the invariant culture.
''' </summary>
Public NotInheritable Class SalNumber

    Private Sub New()
    End Sub

    Public Shared Function ToSalDecimal(ByVal value As Object) As SalDecimal
        If value Is Nothing OrElse TypeOf value Is DBNull Then
            Return SalDecimal.Null
        ElseIf TypeOf value Is SalDecimal Then
            Return DirectCast(value, SalDecimal)
        ElseIf TypeOf value Is SalLong Then
            Return DirectCast(value, SalLong)
        ElseIf TypeOf value Is Boolean Then
            Return CType(DirectCast(value, Boolean), SalDecimal)
        ElseIf TypeOf value Is String Then
            Dim text As String = DirectCast(value, String)
            Dim result As Decimal
            If text.Trim().Length = 0 Then
                Return SalDecimal.Null
            ElseIf Decimal.TryParse(text, NumberStyles.Any, CultureInfo.CurrentCulture, result) OrElse Decimal.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, result) Then
                Return result
            End If
        End If
        Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
    End Function

    Public Shared Function ToSalLong(ByVal value As Object) As SalLong
        Return ToSalDecimal(value).ToSalLong()
    End Function

    Public Shared Function ToDecimal(ByVal value As Object) As Decimal
        Return ToSalDecimal(value).Value
    End Function

    Public Shared Function ToLong(ByVal value As Object) As Long
        Return ToSalLong(value).Value
    End Function

    Public Shared Function ToInt(ByVal value As Object) As Integer
        Return CInt(ToLong(value))
    End Function

    ''' <summary>
    ''' A Boolean as it is; any other value is True when it is a nonzero number.
    ''' </summary>
    Public Shared Function ToBool(ByVal value As Object) As Boolean
        If TypeOf value Is Boolean Then
            Return DirectCast(value, Boolean)
        End If
        Return ToDecimal(value) <> Decimal.Zero
    End Function

    ''' <summary>
    ''' Equal when both read as the same number (NULL as zero); False when either is no number.
    ''' </summary>
    Public Shared Shadows Function Equals(ByVal a As Object, ByVal b As Object) As Boolean
        Try
            Return ToDecimal(a) = ToDecimal(b)
        Catch ex As FormatException
            Return False
        Catch ex As InvalidCastException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The low word and the high word joined into one number, as a Windows message parameter
    ''' packs two values.
    ''' </summary>
    Public Shared Function VisNumberMakeLong(ByVal lowWord As Long, ByVal highWord As Long) As Long
        Return (lowWord And &HFFFFL) Or ((highWord And &HFFFFL) << 16)
    End Function

End Class
