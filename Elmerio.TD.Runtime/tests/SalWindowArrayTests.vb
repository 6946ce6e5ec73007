Imports Elmerio.TD.Runtime.Windows

Public Class SalWindowArrayTests
    <Fact>
    Public Sub SettingPastTheUpperBoundGrowsTheArrayButReadingDoesNot()
        Dim windows As New SalWindowArray()
        Dim upper As SalLong
        Assert.True(windows.GetUpperBound(1, upper))
        Assert.Equal(-1L, upper.Value)

        ' Writing index 20 grows the array to upper bound 20. Reading index 40 below returns
        ' Nothing and leaves the bound at 20.
        windows(20) = Nothing
        windows.GetUpperBound(1, upper)
        Assert.Equal(20L, upper.Value)

        Assert.Null(windows(40))
        windows.GetUpperBound(1, upper)
        Assert.Equal(20L, upper.Value)

        Dim grid As New SalWindowArray(2, 3)
        ' A write in two dimensions grows the first dimension's upper bound to 5.
        grid(5, 2) = Nothing
        Assert.Null(grid(5, 2))
        grid.GetUpperBound(1, upper)
        Assert.Equal(5L, upper.Value)
        grid.GetUpperBound(2, upper)
        Assert.Equal(2L, upper.Value)
    End Sub
End Class
