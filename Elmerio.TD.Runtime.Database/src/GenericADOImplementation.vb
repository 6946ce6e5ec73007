' Wraps a DbProviderFactory found by invariant name and hands out connections, commands, adapters,
' command builders and parameters from it, so any registered ADO.NET provider can be used without
' its own class. The constructor either stores a factory or throws, and every later member calls
' through that stored factory. Parameter preparation turns the runtime's original parameter kinds
' into DbType values, fills in sizes and sets a direction based on the statement type. Error
' signalling is passed on to SqlHandle.
Imports System.Data
Imports System.Data.Common


Public Class GenericADOImplementation
    Inherits ADOImplementation

    Private _invariantName As String = Nothing
    ''' <summary>
    ''' Set only in the constructor and never Nothing once construction returns, because a failed
    ''' lookup throws instead.
    ''' </summary>
    Private _providerFactory As DbProviderFactory = Nothing

    Public Sub New(ByVal invariantName As String)
        MyBase.New()

        ' The message is built before the lookup so that both failure paths throw the same text
        ' naming the invariant name; for invariantName "X" it begins "Could not find an ADO.NET
        ' provider factory for invariantName X."
        Dim errMsg As String = String.Format("Could not find an ADO.NET provider factory for invariantName {0}.  " & _
        "Check the invariantName against the invariant attribute of the factory entry in the <DBProviderFactories> section of your machine.config.  " & _
        "(The location will be something like %windir%\Microsoft.NET\Framework\v2.0.50727\CONFIG\machine.config, though the version number might be different.)", invariantName)

        _invariantName = invariantName

        ' The caught exception is not attached as an inner exception, so callers see only errMsg.
        Try
            _providerFactory = DbProviderFactories.GetFactory(invariantName)
        Catch ex As Exception
            Throw New Exception(errMsg)
        End Try

        ' Checked as well as the catch, so a lookup that returns Nothing without throwing fails
        ' the same way.
        If _providerFactory Is Nothing Then
            Throw New Exception(errMsg)
        End If
    End Sub

    Overrides Function GetConnection() As IDbConnection
        Return _providerFactory.CreateConnection()
    End Function

    Overrides Function GetIsolationLevel() As System.Data.IsolationLevel
        Return IsolationLevel.ReadCommitted
    End Function

    Overrides Function GetCommand() As IDbCommand
        Return _providerFactory.CreateCommand()
    End Function

    Overrides Function GetDataAdapter() As DbDataAdapter
        Return _providerFactory.CreateDataAdapter()
    End Function

    ''' <summary>
    ''' Looks up a constructor on the factory's adapter type that takes exactly the command's
    ''' runtime type and calls it, which gives an adapter with that command as its select command.
    ''' The first adapter is created only to learn its type. If no such constructor exists,
    ''' GetConstructor returns Nothing and ctor.Invoke throws, so the catch falls back to a bare
    ''' adapter without the command.
    ''' </summary>
    Overrides Function GetDataAdapterFromCommand(ByVal command As IDbCommand) As DbDataAdapter
        Dim adapter As DbDataAdapter
        Try
            Dim accessor As DbDataAdapter = _providerFactory.CreateDataAdapter
            Dim accessorType As Type = accessor.GetType
            Dim paramTypes() As Type = {command.GetType}
            Dim paramValues() As Object = {command}
            Dim ctor As System.Reflection.ConstructorInfo = accessorType.GetConstructor(paramTypes)
            adapter = CType(ctor.Invoke(paramValues), DbDataAdapter)
        Catch ex As Exception
            adapter = _providerFactory.CreateDataAdapter()
        End Try

        Return adapter
    End Function

    Overrides Sub GetDatabaseType(ByRef typeName As String, ByVal connection As SalConnection, ByRef provider As Database.ProviderType)
        ' Always reports "Unspecified" and leaves provider as the caller passed it.
        typeName = "Unspecified"
    End Sub

    Overrides Sub RaiseSqlException(ByVal handle As SqlHandle, ByVal exOriginal As Exception, ByVal useErrException As Boolean, ByVal context As String, ByRef returnStatus As Boolean, ByVal conn As SalConnection)
    End Sub

    Overrides Sub SignalError(ByVal useErrorException As Boolean, ByVal handle As SqlHandle, ByRef lastKnownError As Integer, ByRef description As String, ByVal exOriginal As Exception, ByVal errorEventOff As Boolean, ByVal context As String, ByRef returnStatus As Boolean, ByVal connection As SalConnection)
        Dim colErrors As System.Collections.ICollection = Nothing
        ' colErrors is Nothing here, so SqlHandle.SignalError receives no provider error
        ' collection, only the number and description.
        SqlHandle.SignalError(handle, lastKnownError, description, colErrors, lastKnownError, errorEventOff, context, returnStatus)
    End Sub

    Overrides Sub BuildErrorInfo(ByRef curHandle As SqlHandle, ByVal colErrors As System.Collections.ICollection, ByRef errorDescriptions As Microsoft.VisualBasic.Collection, ByRef errorNum As Integer, ByRef errorText As String)
        ' Stores errorText under the error number as its key; curHandle and colErrors are not
        ' used. For errorNum 42, the key is "42".
        errorDescriptions.Add(errorText, errorNum.ToString, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Returns a DbType value as Integer; serverVersion is not used. FloatParam and any other
    ''' unlisted kind map to AnsiString, and CurrencyParam maps to Int64.
    ''' </summary>
    Overrides Function OriginalTypeToProviderType(ByVal orig As Database.OriginalParamType, ByVal serverVersion As String) As Integer
        Select Case orig
            Case OriginalParamType.IntParam : Return DbType.Int32
            Case OriginalParamType.CurrencyParam : Return DbType.Int64
            Case OriginalParamType.DecimalParam : Return DbType.Decimal
            Case OriginalParamType.StringParam : Return DbType.String
            Case OriginalParamType.BinaryParam : Return DbType.Binary
            Case OriginalParamType.DateParam : Return DbType.Date
            Case Else : Return DbType.AnsiString
        End Select
    End Function

    Overrides Sub SetParamSize(ByRef param As System.Data.IDataParameter, ByVal size As Integer)
    End Sub

    ''' <summary>
    ''' paramIdx is 1-based and must be at least 1, because the parameter is read at paramIdx - 1.
    ''' The loop grows the command's collection until that index exists. On an empty command,
    ''' paramIdx 3 adds three parameters, and the one at index 2 is then configured.
    ''' </summary>
    Overrides Function PrepareParameter(ByVal paramIdx As Integer, ByVal paramName As String, ByVal originalDatatype As OriginalParamType, ByVal paramSize As Integer, ByVal paramADOType As System.Data.DbType, ByVal providerDatatype As Integer, ByRef myDbCommand As System.Data.IDbCommand, ByVal mySqlType As SqlStatement.SQLType, ByVal myIsFunctionCall As Boolean) As IDataParameter
        Dim param As IDbDataParameter
        While paramIdx > myDbCommand.Parameters.Count

            ' Remote connections need the remote parameter type, and local ones take theirs from
            ' the provider factory.
            If SalConnection.UseRemoteConnections Then
                param = New Wcf.Provider.RemoteDbParameter
            Else
                param = _providerFactory.CreateParameter()
            End If

            If paramName = "" Then
                param.ParameterName = ":param" & paramIdx.ToString
            Else
                param.ParameterName = paramName
            End If
            myDbCommand.Parameters.Add(param)
        End While

        param = CType(myDbCommand.Parameters(paramIdx - 1), IDbDataParameter)
        If paramName = "" Then
            param.ParameterName = ":param" & paramIdx.ToString
        Else
            param.ParameterName = paramName
        End If


        ' AnsiString is treated as "not yet chosen" and replaced based on the original kind; for
        ' example, IntParam becomes Int64. Kinds not listed keep AnsiString.
        If paramADOType = DbType.AnsiString Then
            Select Case originalDatatype
                Case OriginalParamType.IntParam, OriginalParamType.CurrencyParam
                    paramADOType = DbType.Int64
                Case OriginalParamType.DecimalParam, OriginalParamType.FloatParam
                    paramADOType = DbType.Decimal
                Case OriginalParamType.BinaryParam
                    paramADOType = DbType.Binary
                Case OriginalParamType.DateParam
                    paramADOType = DbType.Date
                Case OriginalParamType.StringParam
                    paramADOType = DbType.String
            End Select
        End If
        param.DbType = paramADOType

        ' A non-zero size always wins. A string with no size gets 256, and other kinds keep the
        ' provider's default size.
        If paramSize <> 0 Then
            param.Size = paramSize
        Else
            If originalDatatype = Database.OriginalParamType.StringParam Then
                param.Size = 256
            End If
        End If

        ' A non-zero providerDatatype is read as an OriginalParamType value and mapped through
        ' OriginalTypeToProviderType, so a number that matches none of the mapped kinds yields
        ' AnsiString.
        If SalConnection.UseRemoteConnections = False Then
            If providerDatatype = 0 Then
                Select Case originalDatatype
                    Case OriginalParamType.BinaryParam : providerDatatype = -2 'SQL_BINARY
                    Case OriginalParamType.DecimalParam, OriginalParamType.FloatParam : providerDatatype = 3 'SQL_DECIMAL
                    Case OriginalParamType.IntParam, OriginalParamType.CurrencyParam : providerDatatype = -5 'SQL_BIGINT
                    Case OriginalParamType.DateParam : providerDatatype = 93 'SQL_TYPE_TIMESTAMP
                    Case OriginalParamType.StringParam : providerDatatype = 12 'SQL_VARCHAR
                End Select
            Else
                ' When a provider type is given, the DbType set above is replaced.
                param.DbType = CType(OriginalTypeToProviderType(CType(providerDatatype, OriginalParamType), ""), DbType)
            End If
        End If

        ' For PL/SQL and procedure statements, parameter 1 of a function call receives the return
        ' value and all other parameters are InputOutput. Every other statement type uses Input
        ' only.
        If mySqlType = SqlStatement.SQLType.PLSQL Or mySqlType = SqlStatement.SQLType.Procedure Then
            If myIsFunctionCall And paramIdx = 1 Then
                param.Direction = ParameterDirection.ReturnValue
                myIsFunctionCall = False
            Else
                param.Direction = ParameterDirection.InputOutput
            End If
        Else
            param.Direction = ParameterDirection.Input
        End If

        PrepareParameter = param
    End Function

    ''' <summary>
    ''' Acts only on stored-procedure commands. Reflection finds each public method named
    ''' DeriveParameters on the factory's command builder and calls it with the command as its sole
    ''' argument. Every exception is swallowed, so the command can end up without derived parameters
    ''' and no error is reported.
    ''' </summary>
    Overrides Sub DeriveParameters(ByVal command As IDbCommand, ByRef ParametersWereSet As Boolean, ByVal Type As SqlStatement.SQLType)
        Try
            If command.CommandType = CommandType.StoredProcedure Then
                Dim builder As DbCommandBuilder = _providerFactory.CreateCommandBuilder
                If builder IsNot Nothing Then
                    Dim buildType As System.Type = builder.GetType
                    Dim methods() As Reflection.MethodInfo = buildType.GetMethods
                    For Each method As Reflection.MethodInfo In methods
                        ' CompareTo returning 0 means the method name matches exactly; all
                        ' overloads with that name are tried.
                        If method.Name.CompareTo("DeriveParameters") = 0 Then
                            Dim methParams() As Object = {command}
                            Try
                                ' The target is Nothing, which fits a Shared method taking the
                                ' command. An exception from one overload is swallowed and the
                                ' loop moves on to the next method.
                                method.Invoke(Nothing, Reflection.BindingFlags.Public, Nothing, methParams, Nothing)
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
