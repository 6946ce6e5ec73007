Imports Elmerio.TD.Runtime.Windows

Public Class SalMsgUtilsTests
    <Fact>
    Public Sub MessageParametersConvertToBooleansNumbersAndLongs()
        Assert.True(SalMsgUtils.ToBool(5))
        Assert.False(SalMsgUtils.ToBool(0L))
        ' 4294967296 is 2^32, whose low 32 bits are zero. A true result shows that the whole Long
        ' is tested.
        Assert.True(SalMsgUtils.ToBool(4294967296L))
        Assert.True(SalMsgUtils.ToBool(0.4D))
        Assert.True(SalMsgUtils.ToBool(New SalDecimal(2D)))
        Assert.True(SalMsgUtils.ToBool("text"))
        Assert.False(SalMsgUtils.ToBool(Nothing))
        ' A nonzero Double still gives False, unlike the nonzero Decimal 0.4 above.
        Assert.False(SalMsgUtils.ToBool(1.5R))

        ' True is 1 (not Visual Basic's -1); decimals round half to even.
        Assert.Equal(1L, SalMsgUtils.ToLong(True))
        Assert.Equal(2L, SalMsgUtils.ToLong(2.5D))
        Assert.Equal(4L, SalMsgUtils.ToLong(3.5D))
        ' SalDecimal 7.9 rounds up to 8, while ToInt below truncates -3.9 to -3.
        Assert.Equal(8L, SalMsgUtils.ToLong(New SalDecimal(7.9D)))
        Assert.Equal(0L, SalMsgUtils.ToLong(SalDecimal.Null))
        ' A numeric string is not parsed: ToLong and ToDecimal both give zero for "12".
        Assert.Equal(0L, SalMsgUtils.ToLong("12"))

        Assert.Equal(12D, SalMsgUtils.ToDecimal(12L).Value)
        Assert.Equal(7D, SalMsgUtils.ToDecimal(7).Value)
        Assert.Equal(0D, SalMsgUtils.ToDecimal("12").Value)
    End Sub

    <Fact>
    Public Sub ToIntWrapsIntoThe32BitRangeAndTruncates()
        ' Only the low 32 bits are kept: 2^32-1 becomes -1, 2^31 becomes MinValue, and -2^31-1
        ' becomes MaxValue.
        Assert.Equal(-1, SalMsgUtils.ToInt(4294967295L))
        Assert.Equal(Integer.MinValue, SalMsgUtils.ToInt(2147483648L))
        Assert.Equal(Integer.MaxValue, SalMsgUtils.ToInt(-2147483649L))
        Assert.Equal(-3, SalMsgUtils.ToInt(New SalDecimal(-3.9D)))
        Assert.Equal(0, SalMsgUtils.ToInt(SalDecimal.Null))
        Assert.Equal(1, SalMsgUtils.ToInt(True))
    End Sub

    <Fact>
    Public Sub TheSalLiteralZeroStandsForAMissingWindowOrString()
        ' Nothing and zero compare equal in either order, but Nothing does not equal 1.
        Assert.True(SalMsgUtils.Equals(Nothing, 0))
        Assert.True(SalMsgUtils.Equals(0, Nothing))
        Assert.True(SalMsgUtils.Equals(3, 3))
        Assert.False(SalMsgUtils.Equals(Nothing, 1))
        ' Neither the literal zero nor a form name yields a window, and ToHString maps zero to an
        ' empty string.
        Assert.Null(SalMsgUtils.ToWindow(0))
        Assert.Null(SalMsgUtils.ToWindow("frmMain"))
        Assert.Equal("abc", SalMsgUtils.ToHString("abc"))
        Assert.Equal(String.Empty, SalMsgUtils.ToHString(0))
    End Sub
End Class
