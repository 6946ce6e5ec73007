Imports Elmerio.TD.Runtime.Flat
Imports Elmerio.TD.Runtime.Windows

' ISalWindow's ContextMenuSetPopup and TrackPopupMenu take a SalContextMenu (a WPF ContextMenu), so
' Mono cannot call through the interface even on SalGeneralWindow; the flat functions are reached
' here through their invalid-handle path, and only those whose body names no WPF type.
Public Class FlatWindowTests
    <Fact>
    Public Sub SalWinFunctionsRefuseAMissingWindowAndKeepTheCallersOutputs()
        Dim text As String = "kept"
        Assert.Equal(0L, SalWin.GetWindowText(Nothing, text, 10))
        Assert.Equal("kept", text)
        Assert.False(SalWin.GetItemName(Nothing, text))
        Assert.Equal("kept", text)
        Dim x As New SalDecimal(5D)
        Dim y As New SalDecimal(6D)
        Assert.False(SalWin.GetWindowLoc(Nothing, x, y))
        Assert.Equal(5D, x.Value)
        Assert.Equal(6D, y.Value)

        ' A missing window reports the Restored state (1), not an error value.
        Assert.Equal(1L, SalWin.GetWindowState(Nothing))
        Assert.False(SalWin.EnableWindow(Nothing))
        Assert.False(SalWin.IsWindowEnabled(Nothing))
        Assert.Null(SalWin.GetNextChild(Nothing, 0))
        Assert.Null(SalWin.FindWindow(Nothing, "frmMain"))
        Assert.Equal(0L, SalWin.GetDataType(Nothing))
        Assert.Equal(0L, SalWin.FmtGetFormat(Nothing))
        Assert.Equal(0L, SalWin.ListAdd(Nothing, "item"))
        Assert.Equal(0L, SalWin.ListQueryCount(Nothing))
    End Sub

    <Fact>
    Public Sub FieldAndListFunctionsRefuseAWindowOfAnotherKind()
        ' A general window is a window but neither a field nor a list.
        Dim window As New SalGeneralWindow()
        Assert.Equal(0L, SalWin.FmtGetFormat(window))
        Assert.Equal(0L, SalWin.GetDataType(window))
        Assert.Equal(0L, SalWin.ListQueryCount(window))
        Assert.Equal(0L, SalWin.ListAdd(window, "item"))
    End Sub

    <Fact>
    Public Sub VisWinFunctionsRefuseAMissingWindowAndKeepTheCallersOutputs()
        Assert.False(VisWin.WinSetFlags(Nothing, 1, True))
        Assert.Equal(String.Empty, VisWin.WinGetText(Nothing))
        Assert.Equal(0L, VisWin.WinGetFlags(Nothing))
        Assert.Null(VisWin.WinGetHandle(Nothing, "dfName", 0))
        Assert.Null(VisWin.WinIsRequiredFieldNull(Nothing))
        Assert.Equal(String.Empty, VisWin.ListGetText(Nothing, 0))
        Assert.Equal(0L, VisWin.ListFindString(Nothing, -1, "item"))
        Dim color As Long = 7
        Dim textColor As Long = 8
        Assert.False(VisWin.TblGetRowColor(Nothing, 1, color, textColor))
        Assert.Equal(7L, color)
        Assert.Equal(8L, textColor)
    End Sub

    <Fact>
    Public Sub DragDropSwitchesReportSuccess()
        Assert.True(SalWin.SalDragDropDisableDrop())
        Assert.False(SalWindows.GetDragDropEnabled())
        Assert.True(SalWin.SalDragDropEnableDrop())
        Assert.True(SalWindows.GetDragDropEnabled())
    End Sub
End Class
