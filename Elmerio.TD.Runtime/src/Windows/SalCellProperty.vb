Namespace Windows

''' <summary>
''' The cell properties of SetCellProperty and GetCellProperty.
''' </summary>
Public Enum SalCellProperty As Long
    P_Column_Color = 73
End Enum

End Namespace
