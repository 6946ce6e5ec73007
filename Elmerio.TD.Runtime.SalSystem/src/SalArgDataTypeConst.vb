''' <summary>
''' The data type numbers a field's DataType returns (DT_DateTime, DT_Number).
''' </summary>
Public Enum SalArgDataTypeConst As Long
    sqlDateTime = 2
    sqlDecimal = 3
End Enum
