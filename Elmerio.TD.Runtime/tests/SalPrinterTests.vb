Imports Elmerio.TD.Runtime.Windows

Public Class SalPrinterTests
    <Fact>
    Public Sub PrinterParametersAreKeptForTheNextQuery()
        ' GetParmNum fills value as an output argument, so each check reads value after the call.
        Dim value As SalLong
        Assert.True(SalPrinter.SetParmNum(SalPrinter.PRT_nCopyCount, 3))
        Assert.True(SalPrinter.GetParmNum(SalPrinter.PRT_nCopyCount, value))
        Assert.Equal(3L, value.Value)
        ' A copy count beyond the printer's 16-bit field is refused and the old count stays.
        Assert.False(SalPrinter.SetParmNum(SalPrinter.PRT_nCopyCount, 40000))
        SalPrinter.GetParmNum(SalPrinter.PRT_nCopyCount, value)
        Assert.Equal(3L, value.Value)

        Assert.True(SalPrinter.SetParmNum(SalPrinter.PRT_nFromPage, 2))
        Assert.True(SalPrinter.SetParmNum(SalPrinter.PRT_nToPage, 4))
        SalPrinter.GetParmNum(SalPrinter.PRT_nFromPage, value)
        Assert.Equal(2L, value.Value)
        SalPrinter.GetParmNum(SalPrinter.PRT_nToPage, value)
        Assert.Equal(4L, value.Value)
        ' PRT_nPrintAll reads back 1 even though 0 was just set, so the value read is not always
        ' the last one written.
        Assert.True(SalPrinter.SetParmNum(SalPrinter.PRT_nPrintAll, 0))
        SalPrinter.GetParmNum(SalPrinter.PRT_nPrintAll, value)
        Assert.Equal(1L, value.Value)
    End Sub

    <Fact>
    Public Sub AnUnknownPrinterHasNoTrays()
        ' Both arrays start with one element holding data. An upper bound of -1 afterwards shows
        ' that GetPrinterTrays emptied the names array for a printer it cannot find, besides
        ' returning 0.
        Dim trays As New SalNumericArray(Of SalDecimal)(1)
        Dim names As New SalArray(Of String)(1)
        trays(0) = 7D
        names(0) = "Tray 1"
        Assert.Equal(0D, SalPrinter.GetPrinterTrays("No such printer", "", "", trays, names).Value)
        Dim upper As SalLong
        names.GetUpperBound(1, upper)
        Assert.Equal(-1L, upper.Value)
    End Sub
End Class
