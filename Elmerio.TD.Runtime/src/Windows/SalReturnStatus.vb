Namespace Windows

''' <summary>
''' The scope argument of SetCellProperty: I_OK addresses the whole column.
''' </summary>
Public Enum SalReturnStatus As Long
    I_OK = 1
End Enum

End Namespace
