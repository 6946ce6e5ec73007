Namespace Windows

''' <summary>
''' A window whose check state SalWin can read (a check-box column).
''' </summary>
Public Interface ISalCheckable
    Function IsButtonChecked() As Boolean
End Interface

End Namespace
