Namespace Windows

''' <summary>
''' The Windows mouse and key messages the quick graph sends for its own input.
''' </summary>
Public NotInheritable Class WindowApi
    Private Sub New()
    End Sub

    Public Enum WMs As Long
        WM_KEYDOWN = SalWindows.WM_KEYDOWN
        WM_KEYUP = SalWindows.WM_KEYUP
        WM_CHAR = SalWindows.WM_CHAR
        WM_MOUSEMOVE = SalWindows.WM_MOUSEMOVE
        WM_LBUTTONDOWN = SalWindows.WM_LBUTTONDOWN
        WM_LBUTTONUP = SalWindows.WM_LBUTTONUP
        WM_LBUTTONDBLCLK = SalWindows.WM_LBUTTONDBLCLK
        WM_RBUTTONDOWN = SalWindows.WM_RBUTTONDOWN
    End Enum
End Class

End Namespace
