Imports System.Data
Imports System.Data.Common


''' <summary>
''' Adapter for ODBC connections; ODBCStarSQLImplementation overrides the integer type, the long
''' types and date sizing.
''' </summary>
Public Class OdbcADOImplementation
    Inherits ADOImplementation

    'Odbc
    Public Overrides Function GetConnection() As IDbConnection
        Return New Odbc.OdbcConnection
    End Function
    Public Overrides Function GetIsolationLevel() As IsolationLevel
        Return IsolationLevel.ReadCommitted
    End Function
    Public Overrides Function GetCommand() As IDbCommand
        Return New Odbc.OdbcCommand
    End Function
    Public Overrides Function GetDataAdapter() As DbDataAdapter
        Return New Odbc.OdbcDataAdapter
    End Function

    Public Overrides Function GetDataAdapterFromCommand(ByVal command As IDbCommand) As DbDataAdapter
        Return New Odbc.OdbcDataAdapter(CType(command, Odbc.OdbcCommand))
    End Function

    ''' <summary>
    ''' Matches the driver name by prefix, ignoring case. Only the SWODBC match also switches
    ''' provider and the connection's DataProvider to DB2_STARSQL; any other driver leaves all
    ''' of them unchanged.
    ''' </summary>
    Public Overrides Sub GetDatabaseType(ByRef typeName As String, ByVal connection As SalConnection, ByRef provider As ProviderType)
        Dim oConn As Odbc.OdbcConnection = CType(connection.Connection, Odbc.OdbcConnection)
        'Manage Output Parameters for multiple types of dbs
        If (oConn.Driver.ToUpper().StartsWith("SQLSRV")) Then
            typeName = "SQLSERVER_ODBC"
        ElseIf (oConn.Driver.ToUpper().StartsWith("SWODBC")) Then
            typeName = "DB2_STARSQL"
            provider = ProviderType.DB2_STARSQL
            connection.DataProvider = ProviderType.DB2_STARSQL

        End If
    End Sub
    ''' <summary>
    ''' Always throws; exOriginal must be an OdbcException or the cast throws
    ''' InvalidCastException.
    ''' </summary>
    Public Overrides Sub RaiseSqlException(ByVal handle As SqlHandle, ByVal exOriginal As Exception, ByVal useErrException As Boolean, ByVal context As String, ByRef returnStatus As Boolean, ByVal conn As SalConnection)
        'throw odbcexception
        Throw New SalSqlException(handle, CType(exOriginal, Odbc.OdbcException))
    End Sub

    Public Overrides Sub SignalError(ByVal useErrorException As Boolean, ByVal handle As SqlHandle, ByRef lastKnownError As Integer, _
                                     ByRef description As String, ByVal exOriginal As Exception, ByVal errorEventOff As Boolean, _
                                     ByVal context As String, ByRef returnStatus As Boolean, ByVal connection As SalConnection)
        ' For any non-ODBC exception the error collection stays Nothing and
        ' SqlHandle.SignalError receives no provider errors.
        Dim oscException As ICollection = Nothing
        ' this is an odbc specific implementation ... 
        If (TypeOf (exOriginal) Is Odbc.OdbcException) Then
            oscException = CType(exOriginal, Odbc.OdbcException).Errors              'the errors collection
        End If

        SqlHandle.SignalError(handle, lastKnownError, description, oscException, lastKnownError, errorEventOff, context, returnStatus)
    End Sub

    ''' <summary>
    ''' errorNum and errorText end as the last error's values; each error adds one entry to
    ''' errorDescriptions. An empty collection changes nothing.
    ''' </summary>
    Public Overrides Sub BuildErrorInfo(ByRef curHandle As SqlHandle, ByVal colErrors As ICollection, ByRef errorDescriptions As Collection, ByRef errorNum As Integer, ByRef errorText As String)
        For Each err As Odbc.OdbcError In colErrors
            errorNum = err.NativeError
            errorText = err.Message
            errorDescriptions.Add(err.Message, err.NativeError.ToString, Nothing, Nothing)
        Next
    End Sub


    Public Overrides Function GetServerVersion(ByVal conn As IDbConnection) As String
        Return CType(conn, Odbc.OdbcConnection).ServerVersion
    End Function

    ''' <summary>
    ''' serverVersion is not used here. Types not listed return 0.
    ''' </summary>
    Public Function OriginalTypeToProviderTypeCommon(ByVal orig As OriginalParamType, ByVal serverVersion As String) As Integer

        Select Case orig
            Case OriginalParamType.BlobParam
                Return Odbc.OdbcType.VarBinary
            Case OriginalParamType.FloatParam, OriginalParamType.NumberParam
                Return Odbc.OdbcType.Decimal
            Case OriginalParamType.RealParam, OriginalParamType.IntegerParam
                Return Odbc.OdbcType.Numeric
            Case OriginalParamType.DateParam
                Return Odbc.OdbcType.DateTime
            Case OriginalParamType.StringParam
                Return Odbc.OdbcType.VarChar
        End Select
    End Function

    Public Overrides Function OriginalTypeToProviderType(ByVal orig As OriginalParamType, ByVal serverVersion As String) As Integer
        Return OriginalTypeToProviderTypeCommon(orig, serverVersion)
    End Function

    Public Overrides Sub SetParamSize(ByRef param As System.Data.IDataParameter, ByVal size As Integer)
        CType(param, Odbc.OdbcParameter).Size = size
    End Sub

    Public Overridable Function GetLongDataType() As DbType
        Return DbType.Int64
    End Function

    Public Overridable Function GetLongODBCType() As Odbc.OdbcType
        Return Odbc.OdbcType.Numeric
    End Function

    ''' <summary>
    ''' Hook for drivers that need a fixed date parameter size; the base keeps the size as
    ''' given.
    ''' </summary>
    Public Overridable Sub ResetDateSizeAsNeeded(ByVal providerDatatype As Integer, ByRef size As Integer)
        ' Do Nothing
    End Sub

    ''' <summary>
    ''' paramIdx is 1-based and must be at least 1; the parameter list is padded up to it, so
    ''' parameters may be prepared in any order.
    ''' </summary>
    Public Overrides Function PrepareParameter(ByVal paramIdx As Integer, ByVal paramName As String, ByVal originalDatatype As OriginalParamType, ByVal paramSize As Integer, ByVal paramADOType As DbType, ByVal providerDatatype As Integer, ByRef myDbCommand As IDbCommand, ByVal mySqlType As SqlStatement.SQLType, ByVal myIsFunctionCall As Boolean) As IDataParameter
        ' First, make sure a parameter exists.
        While myDbCommand.Parameters.Count < paramIdx
            Dim parameter As IDbDataParameter
            If (SalConnection.UseRemoteConnections) Then
                parameter = New Wcf.Provider.RemoteDbParameter()
            Else
                parameter = New Odbc.OdbcParameter
            End If
            myDbCommand.Parameters.Add(parameter)
        End While

        ' Now get the parameter.
        Dim param As IDbDataParameter = CType(myDbCommand.Parameters.Item(paramIdx - 1), IDbDataParameter)

        If paramName = "" Then
            param.ParameterName = "@param" + paramIdx.ToString
        Else
            param.ParameterName = paramName
        End If

        'The ODBC Driver for Informix will create a .bad file if a date parameter
        'contains additional digits in the seconds, even if those digits are just .000.
        'This resets the parameter size to create legal date values for Informix.
        ResetDateSizeAsNeeded(providerDatatype, paramSize)

        ' The date size reset above receives providerDatatype as passed in, before the
        ' defaults below, so a caller passing 0 gets no reset.
        param.Size = paramSize

        ' Because of a bug in ado that didn't allow us to properly create
        ' decimal parameters, we create string params and set the precision
        ' and scale on them based on ConvItem.  We now have to make something
        ' up for the scale and precision.  We'll convert them to String types
        If (paramADOType = DbType.AnsiString) Then
            Select Case originalDatatype
                Case OriginalParamType.IntegerParam, OriginalParamType.RealParam
                    paramADOType = GetLongDataType()

                Case OriginalParamType.FloatParam, OriginalParamType.NumberParam
                    paramADOType = DbType.Decimal
                Case OriginalParamType.BlobParam
                    paramADOType = DbType.Binary
                Case OriginalParamType.DateParam
                    paramADOType = DbType.Date
                Case OriginalParamType.StringParam
                    paramADOType = DbType.String
            End Select
        End If
        param.DbType = paramADOType

        ' this needs to be set before we set the value, since setting this property will cause
        ' a Variant data type to be cast to the established type of the OdbcParameter.
        If (Not SalConnection.UseRemoteConnections) Then
            ' 0 means no provider type was given; strings default to NVarChar here, not the
            ' VarChar of OriginalTypeToProviderTypeCommon.
            If providerDatatype = 0 Then
                Select Case originalDatatype
                    Case OriginalParamType.BlobParam
                        providerDatatype = Odbc.OdbcType.VarBinary
                    Case OriginalParamType.FloatParam, OriginalParamType.NumberParam
                        providerDatatype = CInt(Odbc.OdbcType.Decimal)
                    Case OriginalParamType.IntegerParam, OriginalParamType.RealParam
                        ' To preserve leading zeros and things for string, we pass longs for others (numbers and ints)
                        providerDatatype = GetLongODBCType()
                    Case OriginalParamType.DateParam
                        providerDatatype = CInt(Odbc.OdbcType.DateTime)
                    Case OriginalParamType.StringParam
                        providerDatatype = CInt(Odbc.OdbcType.NVarChar)
                End Select
            End If
            ' Set after DbType, so a nonzero provider type decides the final type.
            If providerDatatype <> 0 Then
                CType(param, Odbc.OdbcParameter).OdbcType = CType(providerDatatype, Odbc.OdbcType)
            End If
        End If
        ' Unlike the OLE DB adapter, the current value is not checked: every parameter becomes
        ' InputOutput when the flag is on.
        If SqlHandle.UseInputOutputParams Then
            param.Direction = ParameterDirection.InputOutput
        Else
            param.Direction = ParameterDirection.Input
        End If

        Return param
    End Function

    ''' <summary>
    ''' Checks the statement type, not CommandType. An InvalidOperationException is swallowed
    ''' and ParametersWereSet keeps its incoming value.
    ''' </summary>
    Public Overrides Sub DeriveParameters(ByVal command As System.Data.IDbCommand, ByRef ParametersWereSet As Boolean, ByVal Type As SqlStatement.SQLType)
        Try
            Dim cmd As Odbc.OdbcCommand = TryCast(command, Odbc.OdbcCommand)
            'we need to build only for procedures ... no need to build it for functions! (BL bug)
            If Not cmd Is Nothing And Type = SqlStatement.SQLType.Procedure Then
                Odbc.OdbcCommandBuilder.DeriveParameters(cmd)
                ParametersWereSet = True
            End If
        Catch ex As InvalidOperationException
        End Try
    End Sub

    ''' <summary>
    ''' Output parameters are never resized and InputOutput parameters only grow: an InputOutput
    ''' of size 100 stays 100 for a request of 50 and becomes 200 for a request of 200. Any
    ''' other direction takes the new size.
    ''' </summary>
    Public Overrides Sub SafeChangeParamSize(ByRef param As IDataParameter, ByRef size As Integer)
        Dim odbcParam As Odbc.OdbcParameter = CType(param, Odbc.OdbcParameter)
        'IMPORTANT: Input\Output parameters cannot be changed in size after they have been created.
        If (odbcParam.Direction <> ParameterDirection.Output) And Not ((odbcParam.Direction = ParameterDirection.InputOutput) And (odbcParam.Size > size)) Then
            odbcParam.Size = size
        End If
        'ELSE if parameter remains the same size ... it is passed as is

    End Sub

End Class
