Imports System.Data
Imports IBM.Data.Informix

''' <summary>
''' Adapter for the Informix client: Informix's native error numbers.
''' </summary>
Public Class InformixADOImplementation
    Inherits VendorADOImplementation(Of IfxConnection, IfxCommand, IfxDataAdapter, IfxParameter)

    ''' <summary>
    ''' Only typeName is written; provider keeps whatever value the caller passed in.
    ''' </summary>
    Public Overrides Sub GetDatabaseType(ByRef typeName As String, ByVal connection As SalConnection, ByRef provider As ProviderType)
        typeName = "INFORMIX"
    End Sub

    ''' <summary>
    ''' This never returns normally, so returnStatus is left untouched. exOriginal must be an
    ''' IfxException, because CType raises InvalidCastException for any other exception type.
    ''' </summary>
    Public Overrides Sub RaiseSqlException(ByVal handle As SqlHandle, ByVal exOriginal As Exception, ByVal useErrException As Boolean, ByVal context As String, ByRef returnStatus As Boolean, ByVal conn As SalConnection)
        Throw New SalSqlException(handle, CType(exOriginal, IfxException))
    End Sub

    ''' <summary>
    ''' Any exception that is not an IfxException gives Nothing, so callers must cope with a missing
    ''' error list.
    ''' </summary>
    Protected Overrides Function ProviderErrors(ByVal exOriginal As Exception) As ICollection
        If TypeOf exOriginal Is IfxException Then Return CType(exOriginal, IfxException).Errors
        Return Nothing
    End Function

    ''' <summary>
    ''' errorNum and errorText are overwritten on each pass and end up holding the last error in
    ''' colErrors. Every error is also added to errorDescriptions, keyed by its native number as
    ''' text, and Collection.Add raises ArgumentException if a key repeats.
    ''' </summary>
    Public Overrides Sub BuildErrorInfo(ByRef curHandle As SqlHandle, ByVal colErrors As ICollection, ByRef errorDescriptions As Collection, ByRef errorNum As Integer, ByRef errorText As String)
        For Each err As IfxError In colErrors
            errorNum = err.NativeError
            errorText = err.Message
            errorDescriptions.Add(err.Message, err.NativeError.ToString, Nothing, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Cases match on enum values, so aliases widen them. IntegerParam shares value 1 with
    ''' LongParam, so a LongParam also yields Int8, and BinaryParam (6) yields Blob.
    ''' </summary>
    Public Overrides Function OriginalTypeToProviderType(ByVal orig As OriginalParamType, ByVal serverVersion As String) As Integer
        Select Case orig
            Case OriginalParamType.BlobParam
                Return IfxType.Blob
            Case OriginalParamType.FloatParam, OriginalParamType.NumberParam
                Return IfxType.Decimal
            Case OriginalParamType.IntegerParam, OriginalParamType.RealParam
                Return IfxType.Int8
            Case OriginalParamType.DateParam
                Return IfxType.DateTime
            Case OriginalParamType.StringParam
                Return IfxType.VarChar
        End Select
        ' Any other value, such as BooleanParam or CurrencyParam, yields 0.
        Return 0
    End Function

    Protected Overrides Sub SetProviderType(ByVal param As IfxParameter, ByVal providerDatatype As Integer)
        param.IfxType = CType(providerDatatype, IfxType)
    End Sub

End Class
