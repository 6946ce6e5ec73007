Imports System.Data
Imports Gupta.SQLBase.Data

''' <summary>
''' Adapter for the SQLBase .NET client: SQLBase error codes.
''' </summary>
Public Class SQLBaseADOImplementation
    Inherits VendorADOImplementation(Of SQLBaseConnection, SQLBaseCommand, SQLBaseDataAdapter, SQLBaseParameter)

    ''' <summary>
    ''' Only typeName is set; provider keeps the caller's value.
    ''' </summary>
    Public Overrides Sub GetDatabaseType(ByRef typeName As String, ByVal connection As SalConnection, ByRef provider As ProviderType)
        typeName = "SQLBASE"
    End Sub

    ''' <summary>
    ''' This always throws. exOriginal must be a SQLBaseException, or CType raises
    ''' InvalidCastException.
    ''' </summary>
    Public Overrides Sub RaiseSqlException(ByVal handle As SqlHandle, ByVal exOriginal As Exception, ByVal useErrException As Boolean, ByVal context As String, ByRef returnStatus As Boolean, ByVal conn As SalConnection)
        Throw New SalSqlException(handle, CType(exOriginal, SQLBaseException))
    End Sub

    ''' <summary>
    ''' A SQLBase exception carries a single error code, so no provider error list is passed on.
    ''' </summary>
    Public Overrides Sub SignalError(ByVal useErrorException As Boolean, ByVal handle As SqlHandle, ByRef lastKnownError As Integer, ByRef description As String, ByVal exOriginal As Exception, ByVal errorEventOff As Boolean, ByVal context As String, ByRef returnStatus As Boolean, ByVal connection As SalConnection)
        ' Only a SQLBaseException replaces the caller's lastKnownError and description. Any other
        ' exception leaves both ByRef values as they came in.
        If TypeOf exOriginal Is SQLBaseException Then
            lastKnownError = CType(exOriginal, SQLBaseException).ErrorCode
            description = exOriginal.Message
        End If
        ' lastKnownError goes in twice: once as the error number to report and once as the ByRef
        ' last-error slot. useErrorException and connection are not passed on.
        SqlHandle.SignalError(handle, lastKnownError, description, Nothing, lastKnownError, errorEventOff, context, returnStatus)
    End Sub

    ''' <summary>
    ''' colErrors is ignored. The caller's single errorNum and errorText pair is added, keyed by the
    ''' number as text, so errorNum 5 gives key "5". errorNum and errorText come back unchanged.
    ''' </summary>
    Public Overrides Sub BuildErrorInfo(ByRef curHandle As SqlHandle, ByVal colErrors As ICollection, ByRef errorDescriptions As Collection, ByRef errorNum As Integer, ByRef errorText As String)
        errorDescriptions.Add(errorText, errorNum.ToString, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Value aliases apply: LongParam shares 1 with IntegerParam and maps to Int64, and BinaryParam
    ''' shares 6 with BlobParam and maps to Binary.
    ''' </summary>
    Public Overrides Function OriginalTypeToProviderType(ByVal orig As OriginalParamType, ByVal serverVersion As String) As Integer
        Select Case orig
            Case OriginalParamType.BlobParam
                Return SQLBaseDbType.Binary
            Case OriginalParamType.FloatParam, OriginalParamType.NumberParam
                Return SQLBaseDbType.Decimal
            Case OriginalParamType.IntegerParam, OriginalParamType.RealParam
                Return SQLBaseDbType.Int64
            Case OriginalParamType.DateParam
                Return SQLBaseDbType.DateTime
            Case OriginalParamType.StringParam
                Return SQLBaseDbType.VarChar
        End Select
        ' Other types, such as BooleanParam, return 0.
        Return 0
    End Function

    Protected Overrides Sub SetProviderType(ByVal param As SQLBaseParameter, ByVal providerDatatype As Integer)
        param.SQLBaseDbType = CType(providerDatatype, SQLBaseDbType)
    End Sub

End Class
