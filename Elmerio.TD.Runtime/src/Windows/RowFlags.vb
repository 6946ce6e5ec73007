Namespace Windows

''' <summary>
''' The row flags the child grid tests by name (ROW_Selected, ROW_Hidden).
''' </summary>
Public Enum RowFlags As Long
    SelectedRow = 2
    RowIsHidden = &H2000
End Enum

End Namespace
