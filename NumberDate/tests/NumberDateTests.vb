Option Explicit On
Option Infer On

Imports System.Globalization
Imports System.Threading
Imports Xunit

''' <summary>
''' SAL numbers and dates, their arithmetic, comparisons, NULL and
''' the conversions of SalNumber.
''' </summary>
Public Class NumberDateTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test runs with the invariant culture.
    ''' SalNumber tries the current culture first, and this keeps "12.5" and "1,234.5" from reading
    ''' differently on other machines.
    ''' </summary>
    Public Sub New()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    <Fact>
    Public Sub NumbersComputeAndCompareLikeSalNumbers()
        Dim price As SalDecimal = 2.5D
        Dim quantity As SalLong = 4
        Dim seven As SalLong = 7L

        ' The expected results are 2.5 * 4 = 10 and 2.5 + 4 = 6.5, each compared with a plain
        ' Decimal.
        Assert.Equal(10D, price * quantity)
        Assert.Equal(6.5D, price + quantity)
        Assert.Equal(5L, quantity + 1L)
        ' SalLong's division makes the left side Decimal, so 7 / 2 gives 3.5, not 3 or a Double.
        Assert.Equal(3.5D, seven / 2L)
        Assert.Equal(-2.5D, (-price).Value)
        Assert.True(price < quantity)
        Assert.True(price = 2.5D)
        ' CInt on a plain Decimal 7.9 would round to 8. The test expects 7, with the fraction cut
        ' off.
        Assert.Equal(7, CInt(New SalDecimal(7.9D)))
        Assert.Equal(7L, New SalDecimal(7.9D).ToSalLong().Value)
        Assert.Equal(1D, CType(True, SalDecimal).Value)
        Assert.Equal(1L, CType(True, SalLong).Value)
        ' And keeps only the low bit here: 1001 And 0001 gives 1.
        Assert.Equal(1L, New SalDecimal(9D) And 1)
        Assert.True(If(price, True, False))
        Assert.False(If(SalDecimal.Zero, True, False))
        Assert.Equal("4", quantity.ToString())
        Assert.Equal(1234.5D, SalDecimal.Parse("1,234.5").Value)

        ' Reseeding with 7 before each Rnd call must give the same first number both times.
        SalLong.RandInit(7)
        Dim first As Single = Rnd()
        SalLong.RandInit(7)
        Assert.Equal(first, Rnd())
    End Sub

    <Fact>
    Public Sub NullNumbersCountAsZeroAndStayNull()
        ' This variable is never assigned, so it holds the structure's default: zero, not NULL.
        Dim nothingYet As SalDecimal
        Dim empty As SalDecimal = SalDecimal.Null

        Assert.False(nothingYet.IsNull)
        Assert.True(empty.IsNull)
        ' NULL counts as zero, so NULL + 5 gives 5 and NULL = 0 is True.
        Assert.Equal(5D, empty + 5L)
        Assert.True(empty = 0D)
        Assert.False(If(empty, True, False))
        Assert.Equal(String.Empty, empty.ToString())
        ' Negation and conversion between SalLong and SalDecimal keep NULL, unlike arithmetic with
        ' another number.
        Assert.True((-empty).IsNull)
        Assert.True(CType(SalLong.Null, SalDecimal).IsNull)
        Assert.True(empty.ToSalLong().IsNull)
        Assert.True(SalDecimal.Parse("").IsNull)
        ' Parse gives NULL for unreadable text as well as for empty text.
        Assert.True(SalDecimal.Parse("x").IsNull)
        Assert.True(New SalDecimal(True).IsNull)
        Assert.True(New SalLong(True).IsNull)

        empty.Value = 3D
        Assert.False(empty.IsNull)

        ' SetNull changes the array element in place, because indexing an array of structures
        ' names the element itself rather than a copy.
        Dim cells(1) As SalDecimal
        cells(1) = 8D
        cells(1).SetNull()
        Assert.True(cells(1).IsNull)
        Assert.Equal(0D, cells(1).Value)
    End Sub

    <Fact>
    Public Sub DatesCountInDaysAndNullStaysNull()
        Dim noon As New SalDate(New DateTime(2024, 5, 17, 12, 0, 0))
        Dim unset As SalDate

        ' Days may be fractional. Noon plus 1.5 days is midnight of May 19, and noon on May 17
        ' minus midnight of May 15 is 2.5 days.
        Assert.Equal(New DateTime(2024, 5, 19), (noon + 1.5D).Value)
        Assert.Equal(New DateTime(2024, 5, 15, 12, 0, 0), (noon - 2L).Value)
        Assert.Equal(New DateTime(2024, 5, 18, 12, 0, 0), (noon + New SalDecimal(1D)).Value)
        Assert.Equal(2.5D, noon - New SalDate(New DateTime(2024, 5, 15)))
        ' May falls in the second quarter, which begins on April 1.
        Assert.Equal(New DateTime(2024, 4, 1), noon.QuarterBegin().Value)

        ' Unlike SalDecimal, an unassigned SalDate reads as NULL. Adding days to it keeps NULL,
        ' subtracting it gives 0, and it sorts below any date.
        Assert.True(unset.IsNull)
        Assert.True((unset + 1L).IsNull)
        Assert.Equal(0D, noon - unset)
        Assert.True(unset.QuarterBegin().IsNull)
        Assert.True(unset = SalDate.Null)
        Assert.True(unset < noon)
        Assert.False(noon = SalDate.Null)
        Assert.True(noon.Equals(New DateTime(2024, 5, 17, 12, 0, 0)))
        Assert.Equal(String.Empty, unset.ToString())
    End Sub

    <Fact>
    Public Sub TextAndObjectsReadAsDates()
        Dim expected As New DateTime(2024, 5, 17, 13, 45, 30)

        ' This format is the date, a hyphen, then the time with dots and six fraction digits. The
        ' date alone also reads, with midnight as its time.
        Assert.Equal(expected, SalDate.StringToDate("2024-05-17-13.45.30.000000").Value)
        Assert.Equal(expected.Date, SalDate.StringToDate("2024-05-17").Value)
        Assert.Equal(expected, SalDate.ToSalDate("2024-05-17 13:45:30").Value)
        Assert.True(SalDate.StringToDate("no date").IsNull)
        Assert.True(SalDate.StringToDate(String.Empty).IsNull)
        Assert.Equal(expected, New SalDate(CObj(expected)).Value)
        Assert.True(New SalDate(DBNull.Value).IsNull)
        ' The format has no seconds, so 01:45 PM reads as 13:45:00, thirty seconds before the
        ' expected time.
        Assert.Equal(expected.AddSeconds(-30), New SalDate("17.05.2024 01:45 PM", "dd.MM.yyyy hh:mm AMPM").Value)
    End Sub

    <Fact>
    Public Sub SalNumberConvertsAnyValue()
        Assert.True(SalNumber.ToSalDecimal(DBNull.Value).IsNull)
        Assert.True(SalNumber.ToSalLong(Nothing).IsNull)
        Assert.Equal(12.5D, SalNumber.ToDecimal("12.5"))
        ' Blank text reads as NULL, and 7.9 becomes 7 because ToLong passes through ToSalLong.
        Assert.True(SalNumber.ToSalDecimal("  ").IsNull)
        Assert.Equal(7L, SalNumber.ToLong(7.9D))
        Assert.Equal(3, SalNumber.ToInt(New SalLong(3L)))
        Assert.Equal(2.5D, SalNumber.ToDecimal(New SalDecimal(2.5D)))
        Assert.False(SalNumber.ToBool(0D))
        Assert.True(SalNumber.ToBool("2"))
        Assert.True(SalNumber.ToBool(True))
        Assert.True(SalNumber.Equals(New SalLong(3L), 3D))
        ' "x" fails to parse in both cultures, so Convert.ToDecimal throws a FormatException,
        ' which Equals turns into False.
        Assert.False(SalNumber.Equals("x", 1))
        Assert.True(New SalDecimal(CObj(New SalLong(4L))) = 4D)
        ' The low word 3 stays in bits 0 to 15, and the high word 2 shifts left 16 bits to
        ' &H20000, giving &H20003 together.
        Assert.Equal(&H20003L, SalNumber.VisNumberMakeLong(3, 2))
    End Sub

    <Fact>
    Public Sub BinariesCompareByteByByte()
        Assert.True(SalBinary.Equals(New Byte() {1, 2}, New Byte() {1, 2}))
        ' Nothing equals an empty array, while {1} and {1, 0} differ even though the extra byte is
        ' zero.
        Assert.True(SalBinary.Equals(Nothing, New Byte() {}))
        Assert.True(SalBinary.NotEquals(New Byte() {1, 2}, New Byte() {1, 3}))
        Assert.True(SalBinary.NotEquals(New Byte() {1}, New Byte() {1, 0}))
    End Sub

End Class
