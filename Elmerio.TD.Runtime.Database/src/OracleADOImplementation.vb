Imports System.Data
Imports Oracle.DataAccess.Client

''' <summary>
''' Adapter for the Oracle data provider: Oracle error numbers and the fetch size for LONG columns.
''' </summary>
Public Class OracleADOImplementation
    Inherits VendorADOImplementation(Of OracleConnection, OracleCommand, OracleDataAdapter, OracleParameter)

    ''' <summary>
    ''' Only typeName is set; provider is left as passed.
    ''' </summary>
    Public Overrides Sub GetDatabaseType(ByRef typeName As String, ByVal connection As SalConnection, ByRef provider As ProviderType)
        typeName = "ORACLE"
    End Sub

    ''' <summary>
    ''' This always throws. A non-Oracle exOriginal makes CType raise InvalidCastException instead
    ''' of the SalSqlException.
    ''' </summary>
    Public Overrides Sub RaiseSqlException(ByVal handle As SqlHandle, ByVal exOriginal As Exception, ByVal useErrException As Boolean, ByVal context As String, ByRef returnStatus As Boolean, ByVal conn As SalConnection)
        Throw New SalSqlException(handle, CType(exOriginal, OracleException))
    End Sub

    ''' <summary>
    ''' Any exception that is not an OracleException gives Nothing.
    ''' </summary>
    Protected Overrides Function ProviderErrors(ByVal exOriginal As Exception) As ICollection
        If TypeOf exOriginal Is OracleException Then Return CType(exOriginal, OracleException).Errors
        Return Nothing
    End Function

    ''' <summary>
    ''' Each OracleError overwrites errorNum and errorText, so they keep the last one's values. Each
    ''' error is also added to errorDescriptions keyed by its Number as text: Number 5 gets key "5".
    ''' </summary>
    Public Overrides Sub BuildErrorInfo(ByRef curHandle As SqlHandle, ByVal colErrors As ICollection, ByRef errorDescriptions As Collection, ByRef errorNum As Integer, ByRef errorText As String)
        For Each err As OracleError In colErrors
            errorNum = err.Number
            errorText = err.Message
            errorDescriptions.Add(err.Message, err.Number.ToString, Nothing, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Enum aliases share values, so LongParam maps to Int64 through IntegerParam, SalDateParam to
    ''' Date through DateParam, and DecimalParam to Decimal through NumberParam.
    ''' </summary>
    Public Overrides Function OriginalTypeToProviderType(ByVal orig As OriginalParamType, ByVal serverVersion As String) As Integer
        Select Case orig
            Case OriginalParamType.BlobParam
                Return OracleDbType.Blob
            Case OriginalParamType.FloatParam, OriginalParamType.NumberParam
                Return OracleDbType.Decimal
            Case OriginalParamType.IntegerParam, OriginalParamType.RealParam
                Return OracleDbType.Int64
            Case OriginalParamType.DateParam
                Return OracleDbType.Date
            Case OriginalParamType.StringParam
                Return OracleDbType.Varchar2
        End Select
        ' Unlisted types such as BooleanParam return 0.
        Return 0
    End Function

    ''' <summary>
    ''' The Integer made by OriginalTypeToProviderType is cast back to OracleDbType here.
    ''' </summary>
    Protected Overrides Sub SetProviderType(ByVal param As OracleParameter, ByVal providerDatatype As Integer)
        param.OracleDbType = CType(providerDatatype, OracleDbType)
    End Sub

    ''' <summary>
    ''' TryCast lets commands from other providers pass untouched, so calling this on one does
    ''' nothing rather than throwing.
    ''' </summary>
    Public Overrides Sub SetLongFetchSize(ByVal command As IDbCommand, ByVal size As Integer)
        Dim oraCommand As OracleCommand = TryCast(command, OracleCommand)
        If oraCommand IsNot Nothing Then oraCommand.InitialLONGFetchSize = size
    End Sub

End Class
