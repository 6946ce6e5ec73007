Namespace Windows

''' <summary>
''' The DataType numbers of the fields and columns (SalTextBox*, SalColumn*): a date 2, a number 3,
''' a string 5, a long string 7.
''' </summary>
Public Enum SalDataType As Long
    SAL_DATE_TIME = 2
    SAL_DECIMAL = 3
    SAL_NUMERIC = 3
    SAL_MONEY = 3
    SAL_STRING = 5
    SAL_LONGSTRING = 7
End Enum

End Namespace
