Option Explicit On
Option Infer On

''' <summary>
''' A SAL Number: a Decimal that can be NULL. A NULL number counts as zero in arithmetic and
''' comparisons; IsNull tells it apart.
''' </summary>
<Serializable()>
Public Structure SalDecimal
    Implements IComparable

    ''' <summary>
    ''' Holds the number. New(Boolean) and SetNull keep it at zero while NULL, which is why
    ''' arithmetic and comparisons that read it directly treat NULL as zero.
    ''' </summary>
    Private m_Value As Decimal
    ''' <summary>
    ''' Defaults to False, so an unassigned SalDecimal (Dim x As SalDecimal) is zero, not NULL. NULL
    ''' comes from New(True), SetNull or a converted value.
    ''' </summary>
    Private m_IsNull As Boolean

    ''' <summary>
    ''' Created through the Boolean constructor, so it holds zero with the NULL flag set.
    ''' </summary>
    Public Shared ReadOnly Null As SalDecimal = CreateNull()
    Public Shared ReadOnly Zero As SalDecimal = New SalDecimal(Decimal.Zero)

    ''' <summary>
    ''' Never NULL, even for zero.
    ''' </summary>
    Public Sub New(ByVal newValue As Decimal)
        m_Value = newValue
        m_IsNull = False
    End Sub

    ''' <summary>
    ''' NULL when isNull is True, else zero.
    ''' </summary>
    Public Sub New(ByVal isNull As Boolean)
        m_Value = Decimal.Zero
        m_IsNull = isNull
    End Sub

    ''' <summary>
    ''' Any value that SalNumber.ToSalDecimal reads; Nothing and DBNull give NULL.
    ''' </summary>
    Public Sub New(ByVal newValue As Object)
        ' Both fields are copied from the converted value, so the NULL flag and the number come
        ' from SalNumber.ToSalDecimal.
        Dim number As SalDecimal = SalNumber.ToSalDecimal(newValue)
        m_Value = number.m_Value
        m_IsNull = number.m_IsNull
    End Sub

    Private Shared Function CreateNull() As SalDecimal
        Return New SalDecimal(True)
    End Function

    ''' <summary>
    ''' The number; zero when NULL. Setting it clears NULL.
    ''' </summary>
    Public Property Value() As Decimal
        Get
            Return m_Value
        End Get
        Set(ByVal newValue As Decimal)
            ' Any assignment clears NULL, so Value = 0 turns NULL into a real zero that ToString
            ' shows as 0.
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
        ' Zero is restored together with the flag, so NULL keeps reading as zero.
        m_Value = Decimal.Zero
        m_IsNull = True
    End Sub

    ''' <summary>
    ''' Compares this number with whatever SalNumber.ToDecimal makes of obj. The NULL flag on this
    ''' side plays no part, so NULL sorts as zero.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Return m_Value.CompareTo(SalNumber.ToDecimal(obj))
    End Function

    ''' <summary>
    ''' Ignores both NULL flags, so comparing NULL with zero gives 0.
    ''' </summary>
    Public Function CompareTo(ByVal other As SalDecimal) As Integer
        Return m_Value.CompareTo(other.m_Value)
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Goes through SalNumber.Equals rather than the = operator below, so the two are decided
        ' by separate code.
        Return SalNumber.Equals(Me, obj)
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Only m_Value is hashed, so NULL and zero hash the same.
        Return m_Value.GetHashCode()
    End Function

    ''' <summary>
    ''' The number truncated to a SalLong; NULL stays NULL.
    ''' </summary>
    Public Function ToSalLong() As SalLong
        Return ToSalLong(Me)
    End Function

    Public Shared Function ToSalLong(ByVal number As SalDecimal) As SalLong
        ' Unlike arithmetic, this keeps NULL by mapping it to SalLong.Null. Any other number goes
        ' to SalLong's Decimal constructor.
        If number.m_IsNull Then
            Return SalLong.Null
        End If
        Return New SalLong(number.m_Value)
    End Function

    ''' <summary>
    ''' True when the number is not zero; NULL is False.
    ''' </summary>
    Public Function ToBool() As Boolean
        ' NULL reads as False because m_Value is zero while NULL.
        Return m_Value <> Decimal.Zero
    End Function

    ''' <summary>
    ''' The number as text; an empty string when NULL.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' The flag, not the value, separates NULL (empty text) from zero ("0").
        If m_IsNull Then
            Return String.Empty
        End If
        ' Decimal.ToString uses the current culture, so 2.5 becomes "2,5" where the comma is the
        ' decimal mark.
        Return m_Value.ToString()
    End Function

    Public Overloads Shared Function ToString(ByVal number As SalDecimal) As String
        ' Shared form for callers holding a value; it gives the same empty text for NULL.
        Return number.ToString()
    End Function

    ''' <summary>
    ''' Text read as a number in the current, then the invariant culture; empty or unreadable
    ''' text gives NULL.
    ''' </summary>
    Public Shared Function Parse(ByVal text As String) As SalDecimal
        Dim result As Decimal
        ' Float accepts surrounding white space, a leading sign, a decimal point and an exponent.
        ' AllowThousands also accepts group separators, so "1,234.5" reads as 1234.5 in the
        ' invariant culture.
        Dim style = Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands
        ' The invariant culture is tried only when the current culture fails. Text that is only
        ' white space never reaches either parse.
        If Not String.IsNullOrWhiteSpace(text) AndAlso (Decimal.TryParse(text, style, Globalization.CultureInfo.CurrentCulture, result) OrElse Decimal.TryParse(text, style, Globalization.CultureInfo.InvariantCulture, result)) Then
            Return New SalDecimal(result)
        End If
        Return Null
    End Function

#Region "Conversions"
    ''' <summary>
    ''' Widening, so Decimal values assign to a SalDecimal without a cast, and the result is never
    ''' NULL.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal value As Decimal) As SalDecimal
        Return New SalDecimal(value)
    End Operator

    Public Shared Widening Operator CType(ByVal value As SalLong) As SalDecimal
        ' A NULL SalLong stays NULL instead of becoming zero.
        If value.IsNull Then
            Return Null
        End If
        Return New SalDecimal(value.Value)
    End Operator

    Public Shared Narrowing Operator CType(ByVal value As SalDecimal) As Decimal
        Return value.m_Value
    End Operator

    Public Shared Narrowing Operator CType(ByVal value As SalDecimal) As SalLong
        ' Goes through ToSalLong, so NULL stays NULL here too.
        Return value.ToSalLong()
    End Operator

    Public Shared Narrowing Operator CType(ByVal value As SalDecimal) As Integer
        ' Truncate drops the fraction toward zero before CInt, so 2.9 gives 2 and -2.9 gives -2
        ' instead of CInt's round-half-to-even. Values outside the Integer range throw
        ' OverflowException.
        Return CInt(Decimal.Truncate(value.m_Value))
    End Operator

    Public Shared Narrowing Operator CType(ByVal value As Boolean) As SalDecimal
        ' True becomes 1 and False becomes 0. This conversion is narrowing, so it must be written
        ' out.
        Return New SalDecimal(If(value, Decimal.One, Decimal.Zero))
    End Operator

    ''' <summary>
    ''' IsTrue and IsFalse let a SalDecimal stand alone in If or While conditions, and NULL tests as
    ''' false.
    ''' </summary>
    Public Shared Operator IsTrue(ByVal value As SalDecimal) As Boolean
        Return value.m_Value <> Decimal.Zero
    End Operator

    Public Shared Operator IsFalse(ByVal value As SalDecimal) As Boolean
        Return value.m_Value = Decimal.Zero
    End Operator
#End Region

#Region "Arithmetic"
    Public Shared Operator -(ByVal value As SalDecimal) As SalDecimal
        ' Negation returns a NULL operand unchanged, unlike the binary operators.
        If value.m_IsNull Then
            Return value
        End If
        Return New SalDecimal(-value.m_Value)
    End Operator

    ''' <summary>
    ''' Binary arithmetic returns a plain Decimal, so NULL operands count as zero and the NULL flag
    ''' is lost. NULL + 5 gives 5, and assigning that back to a SalDecimal gives a non-NULL 5.
    ''' </summary>
    Public Shared Operator +(ByVal a As SalDecimal, ByVal b As SalDecimal) As Decimal
        Return a.m_Value + b.m_Value
    End Operator
    Public Shared Operator +(ByVal a As SalDecimal, ByVal b As Decimal) As Decimal
        Return a.m_Value + b
    End Operator
    Public Shared Operator +(ByVal a As Decimal, ByVal b As SalDecimal) As Decimal
        Return a + b.m_Value
    End Operator
    Public Shared Operator +(ByVal a As SalDecimal, ByVal b As SalLong) As Decimal
        ' The SalLong side contributes b.Value, whatever SalLong holds there for NULL.
        Return a.m_Value + b.Value
    End Operator
    Public Shared Operator +(ByVal a As SalLong, ByVal b As SalDecimal) As Decimal
        Return a.Value + b.m_Value
    End Operator
    Public Shared Operator +(ByVal a As SalDecimal, ByVal b As Long) As Decimal
        Return a.m_Value + b
    End Operator
    Public Shared Operator +(ByVal a As Long, ByVal b As SalDecimal) As Decimal
        Return a + b.m_Value
    End Operator

    ''' <summary>
    ''' Subtraction follows the same rule: 5 - NULL gives 5.
    ''' </summary>
    Public Shared Operator -(ByVal a As SalDecimal, ByVal b As SalDecimal) As Decimal
        Return a.m_Value - b.m_Value
    End Operator
    Public Shared Operator -(ByVal a As SalDecimal, ByVal b As Decimal) As Decimal
        Return a.m_Value - b
    End Operator
    Public Shared Operator -(ByVal a As Decimal, ByVal b As SalDecimal) As Decimal
        Return a - b.m_Value
    End Operator
    Public Shared Operator -(ByVal a As SalDecimal, ByVal b As SalLong) As Decimal
        Return a.m_Value - b.Value
    End Operator
    Public Shared Operator -(ByVal a As SalLong, ByVal b As SalDecimal) As Decimal
        Return a.Value - b.m_Value
    End Operator
    Public Shared Operator -(ByVal a As SalDecimal, ByVal b As Long) As Decimal
        Return a.m_Value - b
    End Operator
    Public Shared Operator -(ByVal a As Long, ByVal b As SalDecimal) As Decimal
        Return a - b.m_Value
    End Operator

    ''' <summary>
    ''' Multiplying by a NULL operand gives 0, since NULL counts as zero.
    ''' </summary>
    Public Shared Operator *(ByVal a As SalDecimal, ByVal b As SalDecimal) As Decimal
        Return a.m_Value * b.m_Value
    End Operator
    Public Shared Operator *(ByVal a As SalDecimal, ByVal b As Decimal) As Decimal
        Return a.m_Value * b
    End Operator
    Public Shared Operator *(ByVal a As Decimal, ByVal b As SalDecimal) As Decimal
        Return a * b.m_Value
    End Operator
    Public Shared Operator *(ByVal a As SalDecimal, ByVal b As SalLong) As Decimal
        Return a.m_Value * b.Value
    End Operator
    Public Shared Operator *(ByVal a As SalLong, ByVal b As SalDecimal) As Decimal
        Return a.Value * b.m_Value
    End Operator
    Public Shared Operator *(ByVal a As SalDecimal, ByVal b As Long) As Decimal
        Return a.m_Value * b
    End Operator
    Public Shared Operator *(ByVal a As Long, ByVal b As SalDecimal) As Decimal
        Return a * b.m_Value
    End Operator

    Public Shared Operator /(ByVal a As SalDecimal, ByVal b As SalDecimal) As Decimal
        ' Decimal division by zero throws DivideByZeroException, and a NULL divisor counts as
        ' zero, so 5 / NULL throws as well.
        Return a.m_Value / b.m_Value
    End Operator
    Public Shared Operator /(ByVal a As SalDecimal, ByVal b As Decimal) As Decimal
        Return a.m_Value / b
    End Operator
    Public Shared Operator /(ByVal a As Decimal, ByVal b As SalDecimal) As Decimal
        Return a / b.m_Value
    End Operator
    Public Shared Operator /(ByVal a As SalDecimal, ByVal b As SalLong) As Decimal
        Return a.m_Value / b.Value
    End Operator
    Public Shared Operator /(ByVal a As SalLong, ByVal b As SalDecimal) As Decimal
        Return a.Value / b.m_Value
    End Operator
    Public Shared Operator /(ByVal a As SalDecimal, ByVal b As Long) As Decimal
        ' The Long divisor is widened to Decimal, so 7 / 2 gives 3.5, not an integer quotient.
        Return a.m_Value / b
    End Operator
    Public Shared Operator /(ByVal a As Long, ByVal b As SalDecimal) As Decimal
        Return a / b.m_Value
    End Operator

    ''' <summary>
    ''' The bits that both whole parts have set, as SAL flag tests use it.
    ''' </summary>
    Public Shared Operator And(ByVal a As SalDecimal, ByVal b As SalDecimal) As Long
        ' Each side is truncated toward zero before the bitwise And, so 6.7 And 3 is 6 And 3 = 2.
        ' CLng throws OverflowException when a whole part lies outside the Long range.
        Return CLng(Decimal.Truncate(a.m_Value)) And CLng(Decimal.Truncate(b.m_Value))
    End Operator
#End Region

#Region "Comparisons"
    Public Shared Operator =(ByVal a As SalDecimal, ByVal b As SalDecimal) As Boolean
        ' Compares only m_Value, so NULL = 0 and NULL = NULL are both True. Use IsNull to tell
        ' NULL from zero.
        Return a.m_Value = b.m_Value
    End Operator
    Public Shared Operator <>(ByVal a As SalDecimal, ByVal b As SalDecimal) As Boolean
        Return a.m_Value <> b.m_Value
    End Operator
    Public Shared Operator <(ByVal a As SalDecimal, ByVal b As SalDecimal) As Boolean
        ' Ordering also reads m_Value alone, so NULL < 1 is True and NULL < -1 is False.
        Return a.m_Value < b.m_Value
    End Operator
    Public Shared Operator >(ByVal a As SalDecimal, ByVal b As SalDecimal) As Boolean
        Return a.m_Value > b.m_Value
    End Operator
    Public Shared Operator <=(ByVal a As SalDecimal, ByVal b As SalDecimal) As Boolean
        Return a.m_Value <= b.m_Value
    End Operator
    Public Shared Operator >=(ByVal a As SalDecimal, ByVal b As SalDecimal) As Boolean
        Return a.m_Value >= b.m_Value
    End Operator

    Public Shared Operator =(ByVal a As SalDecimal, ByVal b As Decimal) As Boolean
        ' The same rule holds against a plain Decimal: NULL = 0D is True.
        Return a.m_Value = b
    End Operator
    Public Shared Operator <>(ByVal a As SalDecimal, ByVal b As Decimal) As Boolean
        Return a.m_Value <> b
    End Operator
    Public Shared Operator <(ByVal a As SalDecimal, ByVal b As Decimal) As Boolean
        Return a.m_Value < b
    End Operator
    Public Shared Operator >(ByVal a As SalDecimal, ByVal b As Decimal) As Boolean
        Return a.m_Value > b
    End Operator
    Public Shared Operator <=(ByVal a As SalDecimal, ByVal b As Decimal) As Boolean
        Return a.m_Value <= b
    End Operator
    Public Shared Operator >=(ByVal a As SalDecimal, ByVal b As Decimal) As Boolean
        Return a.m_Value >= b
    End Operator

    Public Shared Operator =(ByVal a As Decimal, ByVal b As SalDecimal) As Boolean
        ' With the Decimal on the left it behaves the same way: 0D = NULL is True.
        Return a = b.m_Value
    End Operator
    Public Shared Operator <>(ByVal a As Decimal, ByVal b As SalDecimal) As Boolean
        Return a <> b.m_Value
    End Operator
    Public Shared Operator <(ByVal a As Decimal, ByVal b As SalDecimal) As Boolean
        Return a < b.m_Value
    End Operator
    Public Shared Operator >(ByVal a As Decimal, ByVal b As SalDecimal) As Boolean
        Return a > b.m_Value
    End Operator
    Public Shared Operator <=(ByVal a As Decimal, ByVal b As SalDecimal) As Boolean
        Return a <= b.m_Value
    End Operator
    Public Shared Operator >=(ByVal a As Decimal, ByVal b As SalDecimal) As Boolean
        Return a >= b.m_Value
    End Operator

    Public Shared Operator =(ByVal a As SalDecimal, ByVal b As Long) As Boolean
        ' The Long is widened to Decimal, so the comparison is exact for every Long value.
        Return a.m_Value = b
    End Operator
    Public Shared Operator <>(ByVal a As SalDecimal, ByVal b As Long) As Boolean
        Return a.m_Value <> b
    End Operator
    Public Shared Operator <(ByVal a As SalDecimal, ByVal b As Long) As Boolean
        Return a.m_Value < b
    End Operator
    Public Shared Operator >(ByVal a As SalDecimal, ByVal b As Long) As Boolean
        Return a.m_Value > b
    End Operator
    Public Shared Operator <=(ByVal a As SalDecimal, ByVal b As Long) As Boolean
        Return a.m_Value <= b
    End Operator
    Public Shared Operator >=(ByVal a As SalDecimal, ByVal b As Long) As Boolean
        Return a.m_Value >= b
    End Operator

    Public Shared Operator =(ByVal a As Long, ByVal b As SalDecimal) As Boolean
        Return a = b.m_Value
    End Operator
    Public Shared Operator <>(ByVal a As Long, ByVal b As SalDecimal) As Boolean
        Return a <> b.m_Value
    End Operator
    Public Shared Operator <(ByVal a As Long, ByVal b As SalDecimal) As Boolean
        Return a < b.m_Value
    End Operator
    Public Shared Operator >(ByVal a As Long, ByVal b As SalDecimal) As Boolean
        Return a > b.m_Value
    End Operator
    Public Shared Operator <=(ByVal a As Long, ByVal b As SalDecimal) As Boolean
        Return a <= b.m_Value
    End Operator
    Public Shared Operator >=(ByVal a As Long, ByVal b As SalDecimal) As Boolean
        Return a >= b.m_Value
    End Operator

    Public Shared Operator =(ByVal a As SalDecimal, ByVal b As SalLong) As Boolean
        ' Compares with b.Value from the SalLong side, so a NULL SalDecimal equals a SalLong whose
        ' Value is zero.
        Return a.m_Value = b.Value
    End Operator
    Public Shared Operator <>(ByVal a As SalDecimal, ByVal b As SalLong) As Boolean
        Return a.m_Value <> b.Value
    End Operator
    Public Shared Operator <(ByVal a As SalDecimal, ByVal b As SalLong) As Boolean
        Return a.m_Value < b.Value
    End Operator
    Public Shared Operator >(ByVal a As SalDecimal, ByVal b As SalLong) As Boolean
        Return a.m_Value > b.Value
    End Operator
    Public Shared Operator <=(ByVal a As SalDecimal, ByVal b As SalLong) As Boolean
        Return a.m_Value <= b.Value
    End Operator
    Public Shared Operator >=(ByVal a As SalDecimal, ByVal b As SalLong) As Boolean
        Return a.m_Value >= b.Value
    End Operator

    Public Shared Operator =(ByVal a As SalLong, ByVal b As SalDecimal) As Boolean
        ' Mirror of the operators above, with the SalLong on the left and the same zero-for-NULL
        ' rule.
        Return a.Value = b.m_Value
    End Operator
    Public Shared Operator <>(ByVal a As SalLong, ByVal b As SalDecimal) As Boolean
        Return a.Value <> b.m_Value
    End Operator
    Public Shared Operator <(ByVal a As SalLong, ByVal b As SalDecimal) As Boolean
        Return a.Value < b.m_Value
    End Operator
    Public Shared Operator >(ByVal a As SalLong, ByVal b As SalDecimal) As Boolean
        Return a.Value > b.m_Value
    End Operator
    Public Shared Operator <=(ByVal a As SalLong, ByVal b As SalDecimal) As Boolean
        Return a.Value <= b.m_Value
    End Operator
    Public Shared Operator >=(ByVal a As SalLong, ByVal b As SalDecimal) As Boolean
        Return a.Value >= b.m_Value
    End Operator
#End Region

End Structure
