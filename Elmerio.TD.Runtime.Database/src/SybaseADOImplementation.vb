' Implements database access over the Sybase ASE managed provider. It creates ASE connections,
' commands and adapters, keeps DDL out of transactions, turns AseException errors into error info,
' maps parameter kinds to AseDbType codes and prepares parameters. Its PrepareParameter differs
' from the OLE DB and ODBC versions in three ways. It names parameters ":paramN", gives empty-size
' strings a size of 256, and chooses each direction from the statement type, treating the first
' parameter of a function call as the return value.
Imports System.Data
Imports System.Data.Common

Public Class SybaseADOImplementation
    Inherits ADOImplementation

    Public Overrides Function GetConnection() As IDbConnection
        Return New Sybase.Data.AseClient.AseConnection
    End Function
    Public Overrides Function GetIsolationLevel() As IsolationLevel
        Return IsolationLevel.ReadCommitted
    End Function
    Public Overrides Function GetCommand() As IDbCommand
        Return New Sybase.Data.AseClient.AseCommand
    End Function
    ''' <summary>
    ''' Example: shouldUse True with a DDL statement gives False, True with any other type stays
    ''' True, and False always stays False.
    ''' </summary>
    Public Overrides Function ModifyShouldUseTransactions(ByVal shouldUse As Boolean, ByVal type As SqlStatement.SQLType) As Boolean
        ' We do not try to use two phase commit with Sybase.
        ' Sybase throws an exception stating DDL cannot be executed when connected to a
        ' Distributed Transaction Coordinator.
        Return (shouldUse And Not (type = SqlStatement.SQLType.DDL))
    End Function
    Public Overrides Function GetDataAdapter() As DbDataAdapter
        Return New Sybase.Data.AseClient.AseDataAdapter
    End Function

    Public Overrides Function GetDataAdapterFromCommand(ByVal command As IDbCommand) As DbDataAdapter
        Return New Sybase.Data.AseClient.AseDataAdapter(CType(command, Sybase.Data.AseClient.AseCommand))
    End Function

    ''' <summary>
    ''' Every connection is reported as "SYBASE", and provider is left unchanged.
    ''' </summary>
    Public Overrides Sub GetDatabaseType(ByRef typeName As String, ByVal connection As SalConnection, ByRef provider As ProviderType)
        typeName = "SYBASE"
    End Sub
    ''' <summary>
    ''' Throws in every case; the cast needs exOriginal to be an AseException or Nothing.
    ''' </summary>
    Public Overrides Sub RaiseSqlException(ByVal handle As SqlHandle, ByVal exOriginal As Exception, ByVal useErrException As Boolean, ByVal context As String, ByRef returnStatus As Boolean, ByVal conn As SalConnection)
        Throw New SalSqlException(handle, CType(exOriginal, Sybase.Data.AseClient.AseException))
    End Sub

    ''' <summary>
    ''' If exOriginal isn't an AseException, Nothing is passed on as the error collection.
    ''' </summary>
    Public Overrides Sub SignalError(ByVal useErrorException As Boolean, ByVal handle As SqlHandle, ByRef lastKnownError As Integer, ByRef description As String, ByVal exOriginal As Exception, ByVal errorEventOff As Boolean, ByVal context As String, ByRef returnStatus As Boolean, ByVal connection As SalConnection)
        Dim oscException As ICollection = Nothing
        If (TypeOf (exOriginal) Is Sybase.Data.AseClient.AseException) Then
            oscException = CType(exOriginal, Sybase.Data.AseClient.AseException).Errors
        End If

        SqlHandle.SignalError(handle, lastKnownError, description, oscException, lastKnownError, errorEventOff, context, returnStatus)
    End Sub

    ''' <summary>
    ''' Builds a single entry from the errorText and errorNum passed in, keyed by the number as
    ''' text, rather than from the items of colErrors.
    ''' </summary>
    Public Overrides Sub BuildErrorInfo(ByRef curHandle As SqlHandle, ByVal colErrors As ICollection, ByRef errorDescriptions As Collection, ByRef errorNum As Integer, ByRef errorText As String)
        errorDescriptions.Add(errorText, errorNum.ToString, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Real maps to Integer and Integer to BigInt, and Blob and Date map to VarBinary and Date. The
    ''' fallback in PrepareParameter uses BigInt for both, plus Binary and DateTime instead. Kinds
    ''' not listed return 0.
    ''' </summary>
    Public Overrides Function OriginalTypeToProviderType(ByVal orig As OriginalParamType, ByVal serverVersion As String) As Integer
        Select Case orig
            Case OriginalParamType.BlobParam
                Return Sybase.Data.AseClient.AseDbType.VarBinary
            Case OriginalParamType.FloatParam, OriginalParamType.NumberParam
                Return Sybase.Data.AseClient.AseDbType.Decimal
            Case OriginalParamType.RealParam
                Return Sybase.Data.AseClient.AseDbType.Integer
            Case OriginalParamType.IntegerParam
                Return Sybase.Data.AseClient.AseDbType.BigInt
            Case OriginalParamType.DateParam
                Return Sybase.Data.AseClient.AseDbType.Date
            Case OriginalParamType.StringParam
                Return Sybase.Data.AseClient.AseDbType.VarChar
        End Select
    End Function
    Public Overrides Sub SetParamSize(ByRef param As System.Data.IDataParameter, ByVal size As Integer)
        CType(param, Sybase.Data.AseClient.AseParameter).Size = size
    End Sub

    ''' <summary>
    ''' Returns the parameter at 1-based position paramIdx, adding missing ones first, then sets its
    ''' name, ADO type, size, provider type and direction.
    ''' </summary>
    Public Overrides Function PrepareParameter(ByVal paramIdx As Integer, ByVal paramName As String, ByVal originalDatatype As OriginalParamType, ByVal paramSize As Integer, ByVal paramADOType As DbType, ByVal providerDatatype As Integer, ByRef myDbCommand As IDbCommand, ByVal mySqlType As SqlStatement.SQLType, ByVal myIsFunctionCall As Boolean) As IDataParameter
        ' First, make sure a parameter exists.
        While myDbCommand.Parameters.Count < paramIdx
            Dim parameter As IDbDataParameter
            If (SalConnection.UseRemoteConnections) Then
                parameter = New Wcf.Provider.RemoteDbParameter()
            Else
                parameter = New Sybase.Data.AseClient.AseParameter
            End If
            ' Each parameter this loop adds is named for paramIdx, not for its own position. For
            ' example, starting from an empty collection with paramIdx 3, all three get ":param3",
            ' and only the target at index 2 is named again below.
            If paramName = "" Then
                parameter.ParameterName = ":param" + paramIdx.ToString
            Else
                parameter.ParameterName = paramName
            End If
            myDbCommand.Parameters.Add(parameter)
        End While

        ' Now get the parameter.
        Dim param As IDbDataParameter = CType(myDbCommand.Parameters.Item(paramIdx - 1), IDbDataParameter)
        ' A reused parameter is renamed here, since the loop names only the new ones.
        If paramName = "" Then
            param.ParameterName = ":param" + paramIdx.ToString
        Else
            param.ParameterName = paramName
        End If

        ' Because of a bug in ado that didn't allow us to properly create
        ' decimal parameters, we create string params and set the precision
        ' and scale on them based on ConvItem.  We now have to make something
        ' up for the scale and precision.  We'll convert them to String types
        If (paramADOType = DbType.AnsiString) Then
            ' AnsiString marks an unset type; Float and Number both become Decimal.
            Select Case originalDatatype
                Case OriginalParamType.IntegerParam, OriginalParamType.RealParam
                    paramADOType = DbType.Int64
                Case OriginalParamType.FloatParam
                    paramADOType = DbType.Decimal
                Case OriginalParamType.NumberParam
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

        ' Example: a size of 40 is kept. A size of 0 gives 256 for a string and leaves any other
        ' kind at the parameter's current size.
        If (paramSize <> 0) Then
            param.Size = paramSize
        ElseIf originalDatatype = OriginalParamType.StringParam Then
            param.Size = 256
        End If
        ' this needs to be set before we set the value, since setting this property will cause
        ' a Variant data type to be cast to the established type of the AseParameter.
        If (Not SalConnection.UseRemoteConnections) Then
            ' When the caller gives no provider type, one is chosen from the parameter kind.
            If (providerDatatype = 0) Then
                Select Case originalDatatype
                    Case OriginalParamType.BlobParam
                        providerDatatype = Sybase.Data.AseClient.AseDbType.Binary
                    Case OriginalParamType.FloatParam, OriginalParamType.NumberParam
                        providerDatatype = Sybase.Data.AseClient.AseDbType.Decimal
                    Case OriginalParamType.IntegerParam, OriginalParamType.RealParam
                        providerDatatype = Sybase.Data.AseClient.AseDbType.BigInt
                    Case OriginalParamType.DateParam
                        providerDatatype = Sybase.Data.AseClient.AseDbType.DateTime
                    Case OriginalParamType.StringParam
                        providerDatatype = Sybase.Data.AseClient.AseDbType.VarChar
                End Select
            End If

            ' A value still at 0 means no kind matched, so the AseDbType follows from the DbType
            ' set above.
            If providerDatatype <> 0 Then
                CType(param, Sybase.Data.AseClient.AseParameter).AseDbType = CType(providerDatatype, Sybase.Data.AseClient.AseDbType)
            End If
        End If
        ' Need to set the direction based on input value and type
        'only consider PL/SQL procedures	

        If (mySqlType = SqlStatement.SQLType.PLSQL Or mySqlType = SqlStatement.SQLType.Procedure) Then
            ' For a function call in a procedure or PL/SQL statement, position 1 receives the
            ' function's return value.
            If (myIsFunctionCall And paramIdx = 1) Then
                param.Direction = ParameterDirection.ReturnValue
                ' myIsFunctionCall is passed ByVal, so clearing it changes only this call's copy;
                ' the next call sees the caller's value again.
                myIsFunctionCall = False
            Else
                ' Every other parameter of a procedure or PL/SQL statement is sent both ways.
                param.Direction = ParameterDirection.InputOutput
            End If
        Else
            ' Any other statement type gets input-only parameters.
            param.Direction = ParameterDirection.Input
        End If

        Return param
    End Function

    ''' <summary>
    ''' Derives parameters only for StoredProcedure commands and drops a leading return-value
    ''' parameter. ParametersWereSet is set to True after the If whenever no
    ''' InvalidOperationException occurs, even when nothing was derived. That exception is
    ''' swallowed.
    ''' </summary>
    Public Overrides Sub DeriveParameters(ByVal command As System.Data.IDbCommand, ByRef ParametersWereSet As Boolean, ByVal Type As SqlStatement.SQLType)
        Try
            Dim cmd As Sybase.Data.AseClient.AseCommand = TryCast(command, Sybase.Data.AseClient.AseCommand)
            'we need to build only for procedures ... no need to build it for functions! (BL bug)
            If Not cmd Is Nothing AndAlso cmd.CommandType = System.Data.CommandType.StoredProcedure Then
                Sybase.Data.AseClient.AseCommandBuilder.DeriveParameters(cmd)
                If (cmd.Parameters.Count > 0) AndAlso (cmd.Parameters(0).Direction = ParameterDirection.ReturnValue) Then
                    cmd.Parameters.RemoveAt(0)
                End If
            End If
            ParametersWereSet = True
        Catch ex As InvalidOperationException
        End Try
    End Sub

End Class
