' Extends the control contract for data-entry fields: validity checks for number, integer, decimal
' and date values, and conversion between field value and string with optional formatting. It also
' covers text selection, input masking, picture and format settings, and a limit on data length.
Namespace Windows

Public Interface ISalField
    Inherits ISalControl

    Function IsNull() As Boolean
    Function IsValidField() As Boolean
    Function IsValidDateTime() As Boolean
    Function IsValidNumber() As Boolean
    Function IsValidDecimal(intPrecision As Long, intScale As Long) As Boolean
    Function IsValidInteger() As Boolean
    Function FieldToStr(ByRef strValue As String, blnFormat As Boolean) As Boolean
    Function SetSelect(start As Long, endPos As Long) As Boolean
    Function UnmaskInput(ByRef strUnmaskedInput As String) As Boolean
    Function ValidateField(intValidate As Long) As Boolean
    Function StrToField(strValue As String, blnFormat As Boolean) As Boolean
    Function SetMaxDataLength(lngLength As Long) As Boolean
    Property MaxDataLength() As Long
    ReadOnly Property DataType() As Long
    Property Format() As SalFormat.Format
    Property InputMask() As String
    Property Picture() As String
End Interface

End Namespace
