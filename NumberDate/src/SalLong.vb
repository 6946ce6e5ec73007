Option Explicit On
Option Infer On

''' <summary>
''' A SAL whole number: a Long that can be NULL. A NULL number counts as zero in arithmetic and
''' comparisons; IsNull tells it apart.
''' </summary>
<Serializable()>
Public Structure SalLong
    Implements IComparable

    ''' <summary>
    ''' The number itself. Every path that makes the value NULL (the Boolean constructor and
    ''' SetNull) also sets this to zero, and arithmetic and comparisons read only this field, so
    ''' NULL counts as 0.
    ''' </summary>
    Private m_Value As Long
    ''' <summary>
    ''' This is False in a default SalLong, so a declared but unassigned variable is zero, not NULL.
    ''' Only the Boolean constructor with True and SetNull turn it on, and the Value setter turns it
    ''' off.
    ''' </summary>
    Private m_IsNull As Boolean

    ''' <summary>
    ''' SalLong is a structure, so assigning Null to a variable copies it. Calling SetNull or
    ''' setting Value on that variable never changes these shared fields.
    ''' </summary>
    Public Shared ReadOnly Null As SalLong = CreateNull()
    Public Shared ReadOnly Zero As SalLong = New SalLong(0L)

    Public Sub New(ByVal newValue As Long)
        m_Value = newValue
        m_IsNull = False
    End Sub

    ''' <summary>
    ''' Takes the whole part of the number; the fraction is cut off.
    ''' </summary>
    Public Sub New(ByVal newValue As Decimal)
        ' Decimal.Truncate cuts toward zero, so 7.9 gives 7 and -7.9 gives -7. A value outside the
        ' Long range makes CLng throw an OverflowException.
        m_Value = CLng(Decimal.Truncate(newValue))
        m_IsNull = False
    End Sub

    ''' <summary>
    ''' NULL when isNull is True, else zero.
    ''' </summary>
    Public Sub New(ByVal isNull As Boolean)
        m_Value = 0L
        m_IsNull = isNull
    End Sub

    ''' <summary>
    ''' Any value that SalNumber.ToSalLong reads; Nothing and DBNull give NULL.
    ''' </summary>
    Public Sub New(ByVal newValue As Object)
        ' The value goes through SalNumber.ToSalDecimal and back. A SalLong argument keeps its
        ' NULL state, blank text gives NULL, and text that neither culture reads throws from
        ' Convert.ToDecimal.
        Dim number As SalLong = SalNumber.ToSalLong(newValue)
        m_Value = number.m_Value
        m_IsNull = number.m_IsNull
    End Sub

    Private Shared Function CreateNull() As SalLong
        Return New SalLong(True)
    End Function

    ''' <summary>
    ''' The number; zero when NULL. Setting it clears NULL.
    ''' </summary>
    Public Property Value() As Long
        Get
            Return m_Value
        End Get
        Set(ByVal newValue As Long)
            m_Value = newValue
            m_IsNull = False
        End Set
    End Property

    Public ReadOnly Property IsNull() As Boolean
        Get
            Return m_IsNull
        End Get
    End Property

    Public Sub SetNull()
        m_Value = 0L
        m_IsNull = True
    End Sub

    ''' <summary>
    ''' Seeds the runtime's random number generator (the one Rnd reads), so that the same seed
    ''' gives the same numbers again.
    ''' </summary>
    Public Shared Sub RandInit(ByVal seed As Integer)
        ' Rnd with a negative argument resets the generator. Without it, Randomize with the same
        ' seed does not bring back the same sequence.
        Rnd(-1)
        Randomize(seed)
    End Sub

    ''' <summary>
    ''' True when the number is not zero; NULL is False.
    ''' </summary>
    Public Function ToBool() As Boolean
        Return m_Value <> 0L
    End Function

    Public Function ToSalDecimal() As SalDecimal
        ' This relies on SalDecimal's conversion from SalLong. NullNumbersCountAsZeroAndStayNull
        ' checks that a NULL SalLong stays NULL through it.
        Return Me
    End Function

    Public Shared Function ToInt(ByVal number As SalLong) As Integer
        ' CInt throws an OverflowException when the number is outside the Integer range. NULL
        ' gives 0.
        Return CInt(number.m_Value)
    End Function

    Public Shared Function ToLong(ByVal number As SalLong) As Long
        Return number.m_Value
    End Function

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        ' The other value is read through SalNumber.ToDecimal, so Nothing, DBNull and NULL compare
        ' as zero, and text such as "3" compares as the number 3. Text that reads as no number
        ' lets the FormatException out, unlike Equals, which turns it into False.
        Return Decimal.Compare(m_Value, SalNumber.ToDecimal(obj))
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Equality is numeric, not structural: NULL equals Zero, a SalDecimal 3.0 equals a SalLong
        ' 3, and New SalLong(3L).Equals("3") is True.
        Return SalNumber.Equals(Me, obj)
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Only the number is hashed, so NULL and Zero, which Equals calls equal, hash alike.
        Return m_Value.GetHashCode()
    End Function

    ''' <summary>
    ''' The number in digits (also when NULL: then "0"), so that it can serve as a key.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' SalDecimal prints NULL as an empty string, so the two types differ here.
        Return m_Value.ToString()
    End Function

#Region "Conversions"
    ''' <summary>
    ''' Long, Integer and UInteger each fit in a Long without loss, so these widening conversions
    ''' never fail, and their result is never NULL.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal value As Long) As SalLong
        Return New SalLong(value)
    End Operator

    Public Shared Widening Operator CType(ByVal value As Integer) As SalLong
        Return New SalLong(CLng(value))
    End Operator

    Public Shared Widening Operator CType(ByVal value As UInteger) As SalLong
        Return New SalLong(CLng(value))
    End Operator

    Public Shared Widening Operator CType(ByVal value As Boolean) As SalLong
        ' True becomes 1 and False becomes 0, the same way SalNumber reads a Boolean.
        Return New SalLong(If(value, 1L, 0L))
    End Operator

    Public Shared Narrowing Operator CType(ByVal value As SalLong) As Long
        ' NULL gives 0. The conversion is Narrowing because the NULL state is lost.
        Return value.m_Value
    End Operator
#End Region

#Region "Arithmetic"
    ''' <summary>
    ''' Every arithmetic operator returns a plain Long or Decimal, never a SalLong, so NULL is
    ''' dropped: NULL + 5 gives 5, and NULL * 5 gives 0.
    ''' </summary>
    Public Shared Operator +(ByVal a As SalLong, ByVal b As SalLong) As Long
        Return a.m_Value + b.m_Value
    End Operator
    Public Shared Operator +(ByVal a As SalLong, ByVal b As Long) As Long
        Return a.m_Value + b
    End Operator
    Public Shared Operator +(ByVal a As Long, ByVal b As SalLong) As Long
        Return a + b.m_Value
    End Operator
    ''' <summary>
    ''' The Long is widened to Decimal, so 3 + 0.5 gives 3.5 rather than a whole number.
    ''' </summary>
    Public Shared Operator +(ByVal a As SalLong, ByVal b As Decimal) As Decimal
        Return a.m_Value + b
    End Operator
    Public Shared Operator +(ByVal a As Decimal, ByVal b As SalLong) As Decimal
        Return a + b.m_Value
    End Operator

    Public Shared Operator -(ByVal a As SalLong, ByVal b As SalLong) As Long
        Return a.m_Value - b.m_Value
    End Operator
    Public Shared Operator -(ByVal a As SalLong, ByVal b As Long) As Long
        Return a.m_Value - b
    End Operator
    Public Shared Operator -(ByVal a As Long, ByVal b As SalLong) As Long
        Return a - b.m_Value
    End Operator
    Public Shared Operator -(ByVal a As SalLong, ByVal b As Decimal) As Decimal
        Return a.m_Value - b
    End Operator
    Public Shared Operator -(ByVal a As Decimal, ByVal b As SalLong) As Decimal
        Return a - b.m_Value
    End Operator

    Public Shared Operator *(ByVal a As SalLong, ByVal b As SalLong) As Long
        Return a.m_Value * b.m_Value
    End Operator
    Public Shared Operator *(ByVal a As SalLong, ByVal b As Long) As Long
        Return a.m_Value * b
    End Operator
    Public Shared Operator *(ByVal a As Long, ByVal b As SalLong) As Long
        Return a * b.m_Value
    End Operator
    Public Shared Operator *(ByVal a As SalLong, ByVal b As Decimal) As Decimal
        Return a.m_Value * b
    End Operator
    Public Shared Operator *(ByVal a As Decimal, ByVal b As SalLong) As Decimal
        Return a * b.m_Value
    End Operator

    Public Shared Operator /(ByVal a As SalLong, ByVal b As SalLong) As Decimal
        ' CDec on the left side makes the whole division Decimal instead of the Double that /
        ' gives for two Longs, so 7 / 2 gives 3.5. A zero or NULL divisor throws a
        ' DivideByZeroException.
        Return CDec(a.m_Value) / b.m_Value
    End Operator
    Public Shared Operator /(ByVal a As SalLong, ByVal b As Long) As Decimal
        Return CDec(a.m_Value) / b
    End Operator
    Public Shared Operator /(ByVal a As Long, ByVal b As SalLong) As Decimal
        Return CDec(a) / b.m_Value
    End Operator
    Public Shared Operator /(ByVal a As SalLong, ByVal b As Decimal) As Decimal
        ' The Long is widened to Decimal before dividing, so the fraction of the quotient is kept.
        Return a.m_Value / b
    End Operator
    Public Shared Operator /(ByVal a As Decimal, ByVal b As SalLong) As Decimal
        Return a / b.m_Value
    End Operator
#End Region

#Region "Comparisons"
    ''' <summary>
    ''' All comparisons read only the numbers, so NULL = Zero is True and NULL &lt; 1 is True. Only
    ''' IsNull tells NULL apart.
    ''' </summary>
    Public Shared Operator =(ByVal a As SalLong, ByVal b As SalLong) As Boolean
        Return a.m_Value = b.m_Value
    End Operator
    Public Shared Operator <>(ByVal a As SalLong, ByVal b As SalLong) As Boolean
        Return a.m_Value <> b.m_Value
    End Operator
    Public Shared Operator <(ByVal a As SalLong, ByVal b As SalLong) As Boolean
        Return a.m_Value < b.m_Value
    End Operator
    Public Shared Operator >(ByVal a As SalLong, ByVal b As SalLong) As Boolean
        Return a.m_Value > b.m_Value
    End Operator
    Public Shared Operator <=(ByVal a As SalLong, ByVal b As SalLong) As Boolean
        Return a.m_Value <= b.m_Value
    End Operator
    Public Shared Operator >=(ByVal a As SalLong, ByVal b As SalLong) As Boolean
        Return a.m_Value >= b.m_Value
    End Operator

    Public Shared Operator =(ByVal a As SalLong, ByVal b As Long) As Boolean
        Return a.m_Value = b
    End Operator
    Public Shared Operator <>(ByVal a As SalLong, ByVal b As Long) As Boolean
        Return a.m_Value <> b
    End Operator
    Public Shared Operator <(ByVal a As SalLong, ByVal b As Long) As Boolean
        Return a.m_Value < b
    End Operator
    Public Shared Operator >(ByVal a As SalLong, ByVal b As Long) As Boolean
        Return a.m_Value > b
    End Operator
    Public Shared Operator <=(ByVal a As SalLong, ByVal b As Long) As Boolean
        Return a.m_Value <= b
    End Operator
    Public Shared Operator >=(ByVal a As SalLong, ByVal b As Long) As Boolean
        Return a.m_Value >= b
    End Operator

    Public Shared Operator =(ByVal a As Long, ByVal b As SalLong) As Boolean
        Return a = b.m_Value
    End Operator
    Public Shared Operator <>(ByVal a As Long, ByVal b As SalLong) As Boolean
        Return a <> b.m_Value
    End Operator
    Public Shared Operator <(ByVal a As Long, ByVal b As SalLong) As Boolean
        Return a < b.m_Value
    End Operator
    Public Shared Operator >(ByVal a As Long, ByVal b As SalLong) As Boolean
        Return a > b.m_Value
    End Operator
    Public Shared Operator <=(ByVal a As Long, ByVal b As SalLong) As Boolean
        Return a <= b.m_Value
    End Operator
    Public Shared Operator >=(ByVal a As Long, ByVal b As SalLong) As Boolean
        Return a >= b.m_Value
    End Operator

    ''' <summary>
    ''' The Long is widened to Decimal, so 7 &lt; 7.5 is True and 7 = 7.0 is True.
    ''' </summary>
    Public Shared Operator =(ByVal a As SalLong, ByVal b As Decimal) As Boolean
        Return a.m_Value = b
    End Operator
    Public Shared Operator <>(ByVal a As SalLong, ByVal b As Decimal) As Boolean
        Return a.m_Value <> b
    End Operator
    Public Shared Operator <(ByVal a As SalLong, ByVal b As Decimal) As Boolean
        Return a.m_Value < b
    End Operator
    Public Shared Operator >(ByVal a As SalLong, ByVal b As Decimal) As Boolean
        Return a.m_Value > b
    End Operator
    Public Shared Operator <=(ByVal a As SalLong, ByVal b As Decimal) As Boolean
        Return a.m_Value <= b
    End Operator
    Public Shared Operator >=(ByVal a As SalLong, ByVal b As Decimal) As Boolean
        Return a.m_Value >= b
    End Operator

    Public Shared Operator =(ByVal a As Decimal, ByVal b As SalLong) As Boolean
        Return a = b.m_Value
    End Operator
    Public Shared Operator <>(ByVal a As Decimal, ByVal b As SalLong) As Boolean
        Return a <> b.m_Value
    End Operator
    Public Shared Operator <(ByVal a As Decimal, ByVal b As SalLong) As Boolean
        Return a < b.m_Value
    End Operator
    Public Shared Operator >(ByVal a As Decimal, ByVal b As SalLong) As Boolean
        Return a > b.m_Value
    End Operator
    Public Shared Operator <=(ByVal a As Decimal, ByVal b As SalLong) As Boolean
        Return a <= b.m_Value
    End Operator
    Public Shared Operator >=(ByVal a As Decimal, ByVal b As SalLong) As Boolean
        Return a >= b.m_Value
    End Operator
#End Region

End Structure
