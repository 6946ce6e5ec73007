Namespace Windows

''' <summary>
''' Window types the navigation controls report.
''' </summary>
Public Enum SalWinTypeFlags As Long
    NavPane = SalWindows.TYPE_NavPane
End Enum

End Namespace
