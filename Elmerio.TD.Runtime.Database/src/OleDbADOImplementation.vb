' Supplies the OLE DB objects and rules for the database layer. It creates connections, commands
' and adapters, names the backend from the provider string, and turns OleDbException errors into
' error info. It also maps parameter kinds to OleDbType codes and builds parameters on a command.
' When PrepareParameter gets no ADO or provider type, it asks the overridable hooks
' GetAdoDecimalType, GetOleDbDecimalType, GetOleDBLongType and GetOleDbDateType, which subclasses
' such as the DB2 one replace. In remote-connection mode the parameters are RemoteDbParameter
' objects, so the OleDbParameter-specific steps are skipped.
Imports System.Data
Imports System.Data.Common

Public Class OleDbADOImplementation
    Inherits ADOImplementation

    Public Overrides Function GetConnection() As IDbConnection
        Return New OleDb.OleDbConnection
    End Function
    Public Overrides Function GetIsolationLevel() As IsolationLevel
        Return IsolationLevel.ReadCommitted
    End Function
    Public Overrides Function GetCommand() As IDbCommand
        Return New OleDb.OleDbCommand
    End Function
    Public Overrides Function GetDataAdapter() As DbDataAdapter
        Return New OleDb.OleDbDataAdapter
    End Function
    ''' <summary>
    ''' The command must be an OleDbCommand; CType throws InvalidCastException for a command from
    ''' any other provider.
    ''' </summary>
    Public Overrides Function GetDataAdapterFromCommand(ByVal command As IDbCommand) As DbDataAdapter
        Return New OleDb.OleDbDataAdapter(CType(command, OleDb.OleDbCommand))
    End Function

    ''' <summary>
    ''' Matches the provider name by its upper-cased prefix, so "sqloledb.1" yields "SQLSERVER". The
    ''' first match wins, and an unknown provider leaves typeName as it came in. Unlike the ODBC
    ''' version, this never changes provider.
    ''' </summary>
    Public Overrides Sub GetDatabaseType(ByRef typeName As String, ByVal connection As SalConnection, ByRef provider As ProviderType)
        Dim oConn As OleDb.OleDbConnection = CType(connection.Connection, OleDb.OleDbConnection)
        ' Manage Output Parameters for multiple types of dbs
        If (oConn.Provider.ToUpper().StartsWith("ORAOLEDB")) Then
            typeName = "ORAOLEDB"
        ElseIf (oConn.Provider.ToUpper().StartsWith("SQLOLEDB")) Then
            typeName = "SQLSERVER"
        ElseIf (oConn.Provider.ToUpper().StartsWith("SQLBASEOLEDB")) Then
            typeName = "SQLBASE_OLEDB"
        ElseIf (oConn.Provider.ToUpper().StartsWith("IFXOLEDB")) Then
            typeName = "INFORMIX"
        ElseIf (oConn.Provider.ToUpper().StartsWith("MSDAORA")) Then
            typeName = "MSDAORA"
        ElseIf (oConn.Provider.ToUpper().StartsWith("IBMDADB2")) Then
            typeName = "DB2"
        End If
    End Sub
    ''' <summary>
    ''' OleDbHandleOleDBError runs first, and the SalSqlException is thrown afterwards whatever that
    ''' call did.
    ''' </summary>
    Public Overrides Sub RaiseSqlException(ByVal handle As SqlHandle, ByVal exOriginal As Exception, ByVal useErrException As Boolean, ByVal context As String, ByRef returnStatus As Boolean, ByVal conn As SalConnection)
        SalConnection.OleDbHandleOleDBError(useErrException, returnStatus, conn, CType(exOriginal, OleDb.OleDbException))
        Throw New SalSqlException(handle, CType(exOriginal, OleDb.OleDbException))
    End Sub

    Public Overrides Sub SignalError(ByVal useErrorException As Boolean, ByVal handle As SqlHandle, ByRef lastKnownError As Integer, _
                                     ByRef description As String, ByVal exOriginal As Exception, ByVal errorEventOff As Boolean, _
                                     ByVal context As String, ByRef returnStatus As Boolean, ByVal connection As SalConnection)
        ' Unlike RaiseSqlException, this only reports through OleDbHandleOleDBError and does not
        ' throw itself.
        SalConnection.OleDbHandleOleDBError(useErrorException, returnStatus, connection, CType(exOriginal, OleDb.OleDbException))
    End Sub

    ''' <summary>
    ''' Each error overwrites errorNum and errorText, so after the loop they hold the last error's
    ''' values. Every error is also added to the collection keyed by its native number as text, and
    ''' Collection.Add throws if two errors share a number.
    ''' </summary>
    Public Overrides Sub BuildErrorInfo(ByRef curHandle As SqlHandle, ByVal colErrors As ICollection, ByRef errorDescriptions As Collection, ByRef errorNum As Integer, ByRef errorText As String)
        For Each err As OleDb.OleDbError In colErrors
            errorNum = err.NativeError
            errorText = err.Message
            ' For native error 1222 on a SQL Server OLE DB handle, only errorText is reworded; the
            ' collection entry below still stores the raw message.
            If ((curHandle.SqlProvider = ProviderType.SQLServer_OLEDB) AndAlso (errorNum = 1222)) Then
                errorText = "Another user is updating this record.  Please try again later.  (SqlServer error message: " + errorText + ")"
            End If
            errorDescriptions.Add(err.Message, err.NativeError.ToString, Nothing, Nothing)
        Next
    End Sub


    ''' <summary>
    ''' OleDbConnection.ServerVersion needs an open connection; on a closed one it throws
    ''' InvalidOperationException.
    ''' </summary>
    Public Overrides Function GetServerVersion(ByVal conn As IDbConnection) As String
        Return CType(conn, OleDb.OleDbConnection).ServerVersion
    End Function

    ''' <summary>
    ''' Kinds not listed here, such as CharParam, fall out of the Select, so the function returns 0,
    ''' which PrepareParameter treats as no provider type chosen.
    ''' </summary>
    Public Function OriginalTypeToProviderTypeCommon(ByVal orig As OriginalParamType) As Integer

        Select Case orig
            Case OriginalParamType.BlobParam
                Return OleDb.OleDbType.VarBinary
            Case OriginalParamType.FloatParam, OriginalParamType.NumberParam
                Return OleDb.OleDbType.Decimal
            Case OriginalParamType.RealParam, OriginalParamType.IntegerParam
                Return OleDb.OleDbType.Numeric
            Case OriginalParamType.DateParam
                Return OleDb.OleDbType.Date
            Case OriginalParamType.StringParam
                Return OleDb.OleDbType.VarChar
        End Select
    End Function

    Public Overrides Function OriginalTypeToProviderType(ByVal orig As OriginalParamType, ByVal serverVersion As String) As Integer
        Return OriginalTypeToProviderTypeCommon(orig)
    End Function

    Public Overrides Sub SetParamSize(ByRef param As System.Data.IDataParameter, ByVal size As Integer)
        CType(param, OleDb.OleDbParameter).Size = size
    End Sub

    Public Overridable Function GetAdoDecimalType() As DbType
        Return DbType.Decimal
    End Function
    Public Overridable Function GetOleDbDecimalType() As OleDb.OleDbType
        Return OleDb.OleDbType.Decimal
    End Function
    ''' <summary>
    ''' The OleDbType.Numeric code travels as a DbType value. PrepareParameter stores it as an
    ''' integer and casts it back to OleDbType, so the number is read as an OLE DB type, not as a
    ''' DbType member.
    ''' </summary>
    Public Overridable Function GetOleDBLongType() As DbType
        ' We'll treat all these types as Long ints.
        Return CType(OleDb.OleDbType.Numeric, DbType)
    End Function
    Public Overridable Function GetOleDbDateType() As OleDb.OleDbType
        Return OleDb.OleDbType.Date
    End Function

    ''' <summary>
    ''' Returns the parameter at 1-based position paramIdx, creating any missing ones first. It sets
    ''' the name, size, ADO type, provider type and direction, and leaves the value to the caller. A
    ''' parameter already on the command is reused, so settings from an earlier call stay unless
    ''' they are overwritten here.
    ''' </summary>
    Public Overrides Function PrepareParameter(ByVal paramIdx As Integer, ByVal paramName As String, ByVal originalDatatype As OriginalParamType, ByVal paramSize As Integer, ByVal paramADOType As DbType, ByVal providerDatatype As Integer, ByRef myDbCommand As IDbCommand, ByVal mySqlType As SqlStatement.SQLType, ByVal myIsFunctionCall As Boolean) As IDataParameter
        ' First, make sure a parameter exists.
        While myDbCommand.Parameters.Count < paramIdx
            Dim parameter As IDbDataParameter
            If (SalConnection.UseRemoteConnections) Then
                parameter = New Wcf.Provider.RemoteDbParameter()
            Else
                parameter = New OleDb.OleDbParameter
            End If
            ' Example: with no parameters and paramIdx 3, the loop adds three, and index 2 below
            ' is the one configured.
            myDbCommand.Parameters.Add(parameter)
        End While

        ' Now get the parameter.
        Dim param As IDbDataParameter = CType(myDbCommand.Parameters.Item(paramIdx - 1), IDbDataParameter)

        ' SqlBase won't recognize a parameter w/o this in the name
        If paramName = "" Then
            param.ParameterName = "@param" + paramIdx.ToString
        Else
            param.ParameterName = paramName
        End If
        ' Size is assigned as given, including 0.
        param.Size = paramSize

        ' Because of a bug in ado that didn't allow us to properly create
        ' decimal parameters, we create string params and set the precision
        ' and scale on them based on ConvItem.  We now have to make something
        ' up for the scale and precision.  We'll convert them to String types
        If (paramADOType = DbType.AnsiString) Then
            ' AnsiString acts as the "not set" marker. Kinds not listed here, such as CharParam,
            ' keep AnsiString.
            Select Case originalDatatype
                Case OriginalParamType.IntegerParam, OriginalParamType.RealParam
                    paramADOType = DbType.Int64
                Case OriginalParamType.FloatParam, OriginalParamType.NumberParam
                    paramADOType = GetAdoDecimalType()
                Case OriginalParamType.BlobParam
                    paramADOType = DbType.Binary
                Case OriginalParamType.DateParam
                    paramADOType = DbType.Date
                Case OriginalParamType.StringParam
                    paramADOType = DbType.String
            End Select
        End If
        ' On an OleDbParameter, setting DbType also sets a matching OleDbType. The explicit
        ' OleDbType assigned below then replaces it, because the later assignment wins.
        param.DbType = paramADOType
        If (Not SalConnection.UseRemoteConnections) Then

            ' this needs to be set before we set the value, since setting this property will cause
            ' a Variant data type to be cast to the established type of the OleDbParameter.
            If providerDatatype = 0 Then
                ' A providerDatatype of 0 means the caller supplied none, so one is chosen from
                ' the parameter kind through the subclass hooks.
                Select Case originalDatatype
                    Case OriginalParamType.BlobParam
                        providerDatatype = OleDb.OleDbType.VarBinary
                    Case OriginalParamType.FloatParam, OriginalParamType.NumberParam
                        providerDatatype = GetOleDbDecimalType()
                    Case OriginalParamType.IntegerParam, OriginalParamType.RealParam
                        ' Set as a Decimal param because that is how it's passed from Sal.
                        providerDatatype = GetOleDBLongType()
                    Case OriginalParamType.DateParam
                        providerDatatype = CInt(GetOleDbDateType())
                    Case OriginalParamType.StringParam
                        providerDatatype = OleDb.OleDbType.VarWChar
                    Case OriginalParamType.CharParam
                        ' CharParam is mapped only on this path; OriginalTypeToProviderTypeCommon
                        ' returns 0 for it.
                        providerDatatype = OleDb.OleDbType.Boolean
                End Select
            End If

            ' If no kind matched, the OleDbType stays whatever the DbType assignment produced.
            If (providerDatatype <> 0) Then
                CType(param, OleDb.OleDbParameter).OleDbType = CType(providerDatatype, System.Data.OleDb.OleDbType)
            End If
        End If

        ' A freshly added parameter has no Value yet, so it becomes Output. Only a reused
        ' parameter that already holds a value, DBNull included, becomes InputOutput.
        If (SqlHandle.UseInputOutputParams) Then
            ' Need to determine if the parameter is an input/output or just an output
            If param.Value Is Nothing Then
                ' It's an output param
                param.Direction = ParameterDirection.Output
            Else
                ' InputOutput
                param.Direction = ParameterDirection.InputOutput
            End If
        Else
            param.Direction = ParameterDirection.Input
        End If

        Return param
    End Function

    ''' <summary>
    ''' Only a null date whose parameter is typed as a date is replaced by DBNull; other values are
    ''' left alone. The If operator evaluates just one branch, so a remote parameter is checked
    ''' through DbType and the OleDbParameter cast is never attempted on it.
    ''' </summary>
    Public Overrides Sub TweakDateParam(ByRef param As System.Data.IDataParameter, ByRef inValue As SalSystem.SalDate, ByVal ProviderDbType As Integer, ByVal nullData As Boolean, ByVal remoteConnection As Boolean)
        If inValue.IsNull AndAlso If(remoteConnection, param.DbType = DbType.Date, CType(param, OleDb.OleDbParameter).OleDbType = OleDb.OleDbType.Date) Then
            param.Value = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Derives parameters only for StoredProcedure commands, and
    ''' OleDbCommandBuilder.DeriveParameters replaces the command's existing parameters. An
    ''' InvalidOperationException is swallowed and leaves ParametersWereSet unchanged.
    ''' </summary>
    Public Overrides Sub DeriveParameters(ByVal command As System.Data.IDbCommand, ByRef ParametersWereSet As Boolean, ByVal Type As SqlStatement.SQLType)
        Try
            Dim cmd As OleDb.OleDbCommand = TryCast(command, OleDb.OleDbCommand)
            'we need to build only for procedures ... no need to build it for functions! (BL bug)
            If Not cmd Is Nothing AndAlso cmd.CommandType = System.Data.CommandType.StoredProcedure Then
                ' Remove the Return Value parameter if it exists. (ODP.NET)
                OleDb.OleDbCommandBuilder.DeriveParameters(cmd)
                ' Dropping a leading return-value parameter keeps position 1 on the first
                ' procedure argument, which matches the 1-based indexes PrepareParameter uses.
                If (cmd.Parameters.Count > 0) AndAlso (cmd.Parameters(0).Direction = ParameterDirection.ReturnValue) Then
                    cmd.Parameters.RemoveAt(0)
                End If
                ParametersWereSet = True
            End If
        Catch ex As InvalidOperationException
        End Try

    End Sub

End Class
