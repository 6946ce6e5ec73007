Public Enum OriginalParamType
    ''' <summary>
    ''' Explicit values mean adding a member cannot renumber the existing ones.
    ''' </summary>
    StringParam = 0
    LongParam = 1
    SalLongParam = 2
    DecimalParam = 3
    SalDecimalParam = 4
    SalDateParam = 5
    BinaryParam = 6
    BooleanParam = 7
    SalArrayOfStringParam = 8
    SalArrayOfDecimal = 9
    SalArrayOfDate = 10
    SalArrayOfBoolean = 11
    ' The names the provider adapters switch on. Where a SalParameter type means the same
    ' data they share its value.
    BlobParam = BinaryParam
    CharParam = StringParam
    DateParam = SalDateParam
    IntParam = LongParam
    IntegerParam = LongParam
    NumberParam = DecimalParam
    CurrencyParam = 12
    FloatParam = 13
    RealParam = 14
End Enum
