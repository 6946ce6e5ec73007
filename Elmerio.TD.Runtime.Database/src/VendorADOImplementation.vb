Imports System.Data
Imports System.Data.Common

''' <summary>
''' What the Oracle, SQLBase and Informix adapters share: the provider's own connection, command,
''' adapter and parameter classes, ":paramN" parameters typed from the original SAL type, and no
''' parameters derived from the server, since they come from the bind list.
''' </summary>
Public MustInherit Class VendorADOImplementation(Of TConnection As {IDbConnection, New}, TCommand As {IDbCommand, New}, TAdapter As {DbDataAdapter, New}, TParameter As {IDbDataParameter, New})
    Inherits ADOImplementation

    ''' <summary>
    ''' Sets the provider's own type code on a parameter.
    ''' </summary>
    Protected MustOverride Sub SetProviderType(ByVal param As TParameter, ByVal providerDatatype As Integer)

    ''' <summary>
    ''' The provider's list of errors in an exception of its own; Nothing for any other exception.
    ''' </summary>
    Protected Overridable Function ProviderErrors(ByVal exOriginal As Exception) As ICollection
        Return Nothing
    End Function

    Public Overrides Sub SignalError(ByVal useErrorException As Boolean, ByVal handle As SqlHandle, ByRef lastKnownError As Integer, ByRef description As String, ByVal exOriginal As Exception, ByVal errorEventOff As Boolean, ByVal context As String, ByRef returnStatus As Boolean, ByVal connection As SalConnection)
        SqlHandle.SignalError(handle, lastKnownError, description, ProviderErrors(exOriginal), lastKnownError, errorEventOff, context, returnStatus)
    End Sub

    Public Overrides Function GetConnection() As IDbConnection
        Return New TConnection
    End Function
    Public Overrides Function GetIsolationLevel() As IsolationLevel
        Return IsolationLevel.ReadCommitted
    End Function
    Public Overrides Function GetCommand() As IDbCommand
        Return New TCommand
    End Function
    Public Overrides Function GetDataAdapter() As DbDataAdapter
        Return New TAdapter
    End Function
    Public Overrides Function GetDataAdapterFromCommand(ByVal command As IDbCommand) As DbDataAdapter
        Dim adapter As New TAdapter
        adapter.SelectCommand = CType(command, DbCommand)
        Return adapter
    End Function

    Public Overrides Sub SetParamSize(ByRef param As IDataParameter, ByVal size As Integer)
        CType(param, TParameter).Size = size
    End Sub

    Public Overrides Sub DeriveParameters(ByVal command As IDbCommand, ByRef ParametersWereSet As Boolean, ByVal Type As SqlStatement.SQLType)
    End Sub

    ''' <summary>
    ''' The command's list is padded up to the 1-based paramIdx, the slot is named, and its DbType,
    ''' size, direction and provider type are set.
    ''' </summary>
    Public Overrides Function PrepareParameter(ByVal paramIdx As Integer, ByVal paramName As String, ByVal originalDatatype As OriginalParamType, ByVal paramSize As Integer, ByVal paramADOType As DbType, ByVal providerDatatype As Integer, ByRef myDbCommand As IDbCommand, ByVal mySqlType As SqlStatement.SQLType, ByVal myIsFunctionCall As Boolean) As IDataParameter
        While myDbCommand.Parameters.Count < paramIdx
            If SalConnection.UseRemoteConnections Then
                myDbCommand.Parameters.Add(New Wcf.Provider.RemoteDbParameter())
            Else
                myDbCommand.Parameters.Add(New TParameter)
            End If
        End While

        Dim param As IDbDataParameter = CType(myDbCommand.Parameters(paramIdx - 1), IDbDataParameter)
        param.ParameterName = If(paramName = "", ":param" & paramIdx.ToString, paramName)

        If paramADOType = DbType.AnsiString Then
            Select Case originalDatatype
                Case OriginalParamType.IntegerParam, OriginalParamType.RealParam
                    paramADOType = DbType.Int64
                Case OriginalParamType.FloatParam, OriginalParamType.NumberParam
                    paramADOType = DbType.Decimal
                Case OriginalParamType.BlobParam
                    paramADOType = DbType.Binary
                Case OriginalParamType.DateParam
                    paramADOType = DbType.DateTime
                Case OriginalParamType.StringParam
                    paramADOType = DbType.String
            End Select
        End If
        param.DbType = paramADOType

        If paramSize <> 0 Then
            param.Size = paramSize
        ElseIf originalDatatype = OriginalParamType.StringParam Then
            param.Size = 256
        End If

        ' In procedure calls the first parameter of a function call takes the return value and
        ' the others go in and out.
        If mySqlType = SqlStatement.SQLType.PLSQL OrElse mySqlType = SqlStatement.SQLType.Procedure Then
            If myIsFunctionCall AndAlso paramIdx = 1 Then
                param.Direction = ParameterDirection.ReturnValue
            Else
                param.Direction = ParameterDirection.InputOutput
            End If
        Else
            param.Direction = ParameterDirection.Input
        End If

        If Not SalConnection.UseRemoteConnections Then
            If providerDatatype = 0 Then providerDatatype = OriginalTypeToProviderType(originalDatatype, "")
            If providerDatatype <> 0 Then SetProviderType(CType(param, TParameter), providerDatatype)
        End If
        Return param
    End Function

End Class
