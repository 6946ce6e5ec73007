Imports System.Globalization

''' <summary>
''' Exercises SalFormat's shared conversions. PercentNormal is shared state, so the percent test
''' resets it in a Finally to keep other tests unaffected.
''' </summary>
Public Class SalFormatTests

    <Fact>
    Public Sub NumbersFollowTheFormatAndTheCountry()
        ' en-US maps to the USA country, but de-DE falls back to Default, so not every culture has
        ' a country of its own.
        Dim usa As SalFormat.Country = SalFormat.GetCountryFromCultureCode("en-US")
        Assert.Equal(SalFormat.Country.USA, usa)
        Assert.Equal(SalFormat.Country.Default, SalFormat.GetCountryFromCultureCode("de-DE"))
        ' For USA, FMT_Number groups thousands and pads to two decimals. The picture "0.0" gives
        ' one decimal with no grouping, and unformatted output drops the trailing zero.
        Assert.Equal("1,234.50", SalFormat.FormatNumber(1234.5D, SalFormat.Format.FMT_Number, Nothing, usa))
        Assert.Equal("1234.5", SalFormat.FormatNumber(1234.5D, SalFormat.Format.FMT_Picture, "0.0", usa))
        Assert.Equal("1234.5", SalFormat.FormatNumber(1234.5D, SalFormat.Format.FMT_Unformatted, Nothing, usa))
    End Sub

    <Fact>
    Public Sub APercentFieldHoldsTheFractionUnlessPercentNormalIsSet()
        ' The fraction 0.25 is formatted first, with the flag off. With PercentNormal set, 25 must
        ' give the same text, so the flag moves the expected input scale by a factor of 100.
        Dim fraction As String = SalFormat.FormatNumber(0.25D, SalFormat.Format.FMT_Percent, Nothing, SalFormat.Country.USA)
        SalFormat.PercentNormal = True
        Try
            Assert.Equal(fraction, SalFormat.FormatNumber(25D, SalFormat.Format.FMT_Percent, Nothing, SalFormat.Country.USA))
        Finally
            SalFormat.PercentNormal = False
        End Try
        Assert.Contains("25", fraction)
    End Sub

    <Fact>
    Public Sub DatesFollowTheFormatOrThePicture()
        Dim value As New Date(2024, 3, 5, 14, 30, 15)
        Assert.Equal("2024-03-05", SalFormat.FormatDateTime(value, SalFormat.Format.FMT_Picture, "yyyy-MM-dd", SalFormat.Country.USA))
        ' Unformatted output joins the date and the time with '-' and separates the time parts
        ' with '.'.
        Assert.Equal("2024-03-05-14.30.15", SalFormat.FormatDateTime(value, SalFormat.Format.FMT_Unformatted, Nothing, SalFormat.Country.USA))
        Assert.Equal(value.ToString("T", CultureInfo.GetCultureInfo("en-US")), SalFormat.FormatTime(value, SalFormat.Country.USA))
    End Sub

    <Fact>
    Public Sub FormatNamesAndPicturesConvertBothWays()
        Dim fmt As SalFormat.Format
        Dim picture As String = "unchanged"
        ' A known format name gives its enum value and sets picture to Nothing, overwriting
        ' "unchanged". Any other text counts as a picture and is passed back as it was given.
        SalFormat.ToFomratEnum("Money", fmt, picture)
        Assert.Equal(SalFormat.Format.FMT_Money, fmt)
        Assert.Null(picture)
        SalFormat.ToFomratEnum("dd-MM-yyyy", fmt, picture)
        Assert.Equal(SalFormat.Format.FMT_Picture, fmt)
        Assert.Equal("dd-MM-yyyy", picture)

        ' "AMPM" becomes .NET "tt" with 12-hour "hh". Without it, "hh" means 24-hour "HH".
        ' ToTDDateTimeFormat reverses both mappings.
        Assert.Equal("hh:mm tt", SalFormat.ToNetDateTimeFormat("hh:mm AMPM"))
        Assert.Equal("HH:mm", SalFormat.ToNetDateTimeFormat("hh:mm"))
        Assert.Equal("hh:mm AMPM", SalFormat.ToTDDateTimeFormat("hh:mm tt"))
        Assert.Equal("hh:mm", SalFormat.ToTDDateTimeFormat("HH:mm"))
    End Sub

    <Fact>
    Public Sub MasksAddAndStripTheirLiterals()
        Dim text As String = "1234"
        ' Each '9' slot takes a digit and the ':' literal is inserted between them. StripMask
        ' removes the literal again, in place through ByRef.
        Assert.True(SalFormat.ApplyMask(text, "99:99"))
        Assert.Equal("12:34", text)
        Assert.True(SalFormat.StripMask(text, "99:99"))
        Assert.Equal("1234", text)

        text = "ab12"
        ' Letters offered to digit slots are dropped, and the result ends after the last filled
        ' slot, so "ab12" gives just "12" with no colon.
        Assert.True(SalFormat.ApplyMask(text, "99:99"))
        Assert.Equal("12", text)
        text = "ab"
        Assert.True(SalFormat.ApplyMask(text, "AA"))
        Assert.Equal("AB", text)

        text = "x"
        ' An empty mask makes both calls return False and leaves the text as it was.
        Assert.False(SalFormat.ApplyMask(text, ""))
        Assert.False(SalFormat.StripMask(text, ""))
        Assert.Equal("x", text)
    End Sub
End Class
