Option Explicit On
Option Infer On

Imports System.Globalization

''' <summary>
''' A SAL Date/Time: a DateTime that can be NULL. A new SalDate is NULL until it gets a value.
''' Date arithmetic counts in days; a NULL date stays NULL.
''' </summary>
<Serializable()>
Public Structure SalDate
    Implements IComparable

    ''' <summary>
    ''' The text layout that SalDateToStr writes and the parser reads back.
    ''' </summary>
    Private Const SalDateFormat As String = "yyyy-MM-dd-HH.mm.ss.ffffff"

    Private m_Value As DateTime
    Private m_HasValue As Boolean

    Public Shared ReadOnly Null As SalDate = New SalDate()

    Public Sub New(ByVal newValue As DateTime)
        m_Value = newValue
        m_HasValue = True
    End Sub

    ''' <summary>
    ''' A date, a SalDate or a text that StringToDate reads; anything else gives NULL.
    ''' </summary>
    Public Sub New(ByVal newValue As Object)
        Dim result As SalDate
        If TypeOf newValue Is DateTime Then
            result = New SalDate(DirectCast(newValue, DateTime))
        ElseIf TypeOf newValue Is SalDate Then
            result = DirectCast(newValue, SalDate)
        ElseIf TypeOf newValue Is String Then
            result = StringToDate(DirectCast(newValue, String))
        End If
        m_Value = result.m_Value
        m_HasValue = result.m_HasValue
    End Sub

    ''' <summary>
    ''' Reads the text in a SAL date picture (dd, MM, MMM, yy, yyyy, hh, mm, ss; AMPM makes hh a
    ''' 12-hour clock); text that does not fit is read as StringToDate reads it.
    ''' </summary>
    Public Sub New(ByVal text As String, ByVal picture As String)
        Dim result As DateTime
        Dim format As String = If(picture, String.Empty)
        format = If(format.Contains("AMPM"), format.Replace("AMPM", "tt"), format.Replace("hh", "HH"))
        If format.Length > 0 AndAlso DateTime.TryParseExact(text, format, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, result) Then
            m_Value = result
            m_HasValue = True
        Else
            Dim parsed As SalDate = StringToDate(text)
            m_Value = parsed.m_Value
            m_HasValue = parsed.m_HasValue
        End If
    End Sub

    ''' <summary>
    ''' The date; DateTime.MinValue when NULL. Setting it clears NULL.
    ''' </summary>
    Public Property Value() As DateTime
        Get
            Return m_Value
        End Get
        Set(ByVal newValue As DateTime)
            m_Value = newValue
            m_HasValue = True
        End Set
    End Property

    Public ReadOnly Property IsNull() As Boolean
        Get
            Return Not m_HasValue
        End Get
    End Property

    Public Sub SetNull()
        m_Value = DateTime.MinValue
        m_HasValue = False
    End Sub

    ''' <summary>
    ''' Midnight of the first day of the date's quarter.
    ''' </summary>
    Public Function QuarterBegin() As SalDate
        If Not m_HasValue Then
            Return Null
        End If
        Return New SalDate(New DateTime(m_Value.Year, ((m_Value.Month - 1) \ 3) * 3 + 1, 1))
    End Function

    ''' <summary>
    ''' Equal when both are NULL, or both hold the same date and time.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If TypeOf obj Is SalDate Then
            Return Me = DirectCast(obj, SalDate)
        ElseIf TypeOf obj Is DateTime Then
            Return Me = New SalDate(DirectCast(obj, DateTime))
        End If
        Return False
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return m_Value.GetHashCode()
    End Function

    ''' <summary>
    ''' NULL sorts before every date.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim other As New SalDate(obj)
        If IsNull OrElse other.IsNull Then
            Return other.IsNull.CompareTo(IsNull)
        End If
        Return m_Value.CompareTo(other.m_Value)
    End Function

    ''' <summary>
    ''' The date in the current culture's general format; an empty string when NULL.
    ''' </summary>
    Public Overrides Function ToString() As String
        If Not m_HasValue Then
            Return String.Empty
        End If
        Return m_Value.ToString()
    End Function

    Public Overloads Shared Function ToString(ByVal value As SalDate) As String
        Return value.ToString()
    End Function

    Public Shared Function ToSalDate(ByVal text As String) As SalDate
        Return StringToDate(text)
    End Function

    ''' <summary>
    ''' Reads SAL's own layout (yyyy-MM-dd-HH.mm.ss.ffffff, or a leading part of it) and any
    ''' text that DateTime reads in the current or the invariant culture. Empty or unreadable
    ''' text gives NULL.
    ''' </summary>
    Public Shared Function StringToDate(ByVal text As String) As SalDate
        Dim result As DateTime
        If String.IsNullOrEmpty(text) Then
            Return Null
        End If
        text = text.Trim()
        If text.Length <= SalDateFormat.Length AndAlso DateTime.TryParseExact(text, SalDateFormat.Substring(0, text.Length), CultureInfo.InvariantCulture, DateTimeStyles.None, result) Then
            Return New SalDate(result)
        End If
        If DateTime.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, result) OrElse DateTime.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, result) Then
            Return New SalDate(result)
        End If
        Return Null
    End Function

#Region "Conversions"
    Public Shared Widening Operator CType(ByVal value As DateTime) As SalDate
        Return New SalDate(value)
    End Operator
#End Region

#Region "Arithmetic"
    ''' <summary>
    ''' The sum of both dates counted as days since 30 December 1899 (NULL as zero).
    ''' </summary>
    Public Shared Operator +(ByVal a As SalDate, ByVal b As SalDate) As Decimal
        Return CDec(a.m_Value.ToOADate()) + CDec(b.m_Value.ToOADate())
    End Operator

    Public Shared Operator +(ByVal a As SalDate, ByVal days As Decimal) As SalDate
        If a.IsNull Then
            Return Null
        End If
        Return New SalDate(a.m_Value.AddDays(CDbl(days)))
    End Operator
    Public Shared Operator +(ByVal days As Decimal, ByVal a As SalDate) As SalDate
        Return a + days
    End Operator
    Public Shared Operator +(ByVal a As SalDate, ByVal days As SalDecimal) As SalDate
        Return a + days.Value
    End Operator
    Public Shared Operator +(ByVal days As SalDecimal, ByVal a As SalDate) As SalDate
        Return a + days.Value
    End Operator
    Public Shared Operator +(ByVal a As SalDate, ByVal days As Long) As SalDate
        Return a + CDec(days)
    End Operator
    Public Shared Operator +(ByVal days As Long, ByVal a As SalDate) As SalDate
        Return a + CDec(days)
    End Operator

    ''' <summary>
    ''' The days from b to a, with the time as a fraction; zero when either is NULL.
    ''' </summary>
    Public Shared Operator -(ByVal a As SalDate, ByVal b As SalDate) As Decimal
        If a.IsNull OrElse b.IsNull Then
            Return Decimal.Zero
        End If
        Return CDec((a.m_Value - b.m_Value).TotalDays)
    End Operator

    Public Shared Operator -(ByVal a As SalDate, ByVal b As DateTime) As Decimal
        Return a - New SalDate(b)
    End Operator
    Public Shared Operator -(ByVal a As DateTime, ByVal b As SalDate) As Decimal
        Return New SalDate(a) - b
    End Operator

    Public Shared Operator -(ByVal a As SalDate, ByVal days As Decimal) As SalDate
        Return a + (-days)
    End Operator
    Public Shared Operator -(ByVal a As SalDate, ByVal days As SalDecimal) As SalDate
        Return a + (-days.Value)
    End Operator
    Public Shared Operator -(ByVal a As SalDate, ByVal days As Long) As SalDate
        Return a + CDec(-days)
    End Operator
#End Region

#Region "Comparisons"
    ''' <summary>
    ''' Equal when both are NULL, or both hold the same date and time.
    ''' </summary>
    Public Shared Operator =(ByVal a As SalDate, ByVal b As SalDate) As Boolean
        Return a.m_HasValue = b.m_HasValue AndAlso a.m_Value = b.m_Value
    End Operator
    Public Shared Operator <>(ByVal a As SalDate, ByVal b As SalDate) As Boolean
        Return Not a = b
    End Operator
    Public Shared Operator <(ByVal a As SalDate, ByVal b As SalDate) As Boolean
        Return a.CompareTo(b) < 0
    End Operator
    Public Shared Operator >(ByVal a As SalDate, ByVal b As SalDate) As Boolean
        Return a.CompareTo(b) > 0
    End Operator
    Public Shared Operator <=(ByVal a As SalDate, ByVal b As SalDate) As Boolean
        Return a.CompareTo(b) <= 0
    End Operator
    Public Shared Operator >=(ByVal a As SalDate, ByVal b As SalDate) As Boolean
        Return a.CompareTo(b) >= 0
    End Operator

    Public Shared Operator =(ByVal a As SalDate, ByVal b As DateTime) As Boolean
        Return a = New SalDate(b)
    End Operator
    Public Shared Operator <>(ByVal a As SalDate, ByVal b As DateTime) As Boolean
        Return a <> New SalDate(b)
    End Operator
    Public Shared Operator <(ByVal a As SalDate, ByVal b As DateTime) As Boolean
        Return a < New SalDate(b)
    End Operator
    Public Shared Operator >(ByVal a As SalDate, ByVal b As DateTime) As Boolean
        Return a > New SalDate(b)
    End Operator
    Public Shared Operator <=(ByVal a As SalDate, ByVal b As DateTime) As Boolean
        Return a <= New SalDate(b)
    End Operator
    Public Shared Operator >=(ByVal a As SalDate, ByVal b As DateTime) As Boolean
        Return a >= New SalDate(b)
    End Operator

    Public Shared Operator =(ByVal a As DateTime, ByVal b As SalDate) As Boolean
        Return New SalDate(a) = b
    End Operator
    Public Shared Operator <>(ByVal a As DateTime, ByVal b As SalDate) As Boolean
        Return New SalDate(a) <> b
    End Operator
    Public Shared Operator <(ByVal a As DateTime, ByVal b As SalDate) As Boolean
        Return New SalDate(a) < b
    End Operator
    Public Shared Operator >(ByVal a As DateTime, ByVal b As SalDate) As Boolean
        Return New SalDate(a) > b
    End Operator
    Public Shared Operator <=(ByVal a As DateTime, ByVal b As SalDate) As Boolean
        Return New SalDate(a) <= b
    End Operator
    Public Shared Operator >=(ByVal a As DateTime, ByVal b As SalDate) As Boolean
        Return New SalDate(a) >= b
    End Operator
#End Region

End Structure
