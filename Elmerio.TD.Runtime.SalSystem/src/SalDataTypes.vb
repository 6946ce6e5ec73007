''' <summary>
''' The data type numbers of the SAL variable types, as a column's DataType returns them.
''' </summary>
Public Enum SalDataTypes As Long
    sal_date_var = 2
    sal_binary_var = 5
End Enum
