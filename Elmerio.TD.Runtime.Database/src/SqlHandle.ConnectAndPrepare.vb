' Opens, reuses, releases and prepares database connections and statements for a SqlHandle.
' Connect looks for a pooled SalConnection under a key built from database, user, password and UDL
' text. If none is found, it opens a UDL-derived or builder-supplied connection string, with
' fallbacks. Disconnect reference-counts that pool and ends any pending transaction. The Prepare
' family binds a SqlStatement to the current connection, its transaction and provider-specific
' rewrites, and every path reports failures through HandleException, which either throws
' SalSqlException or signals the error and sets the ByRef status.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports Elmerio.TD.Runtime.Wcf.Provider
Imports Elmerio.TD.Runtime.NumberDate
Imports System.Text.RegularExpressions
Imports Elmerio.TD.Runtime.Exceptions
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.SalSystem.Diagnostics
Imports Elmerio.TD.Runtime.Configuration
Imports System.Linq

Imports System.Data.Odbc

Partial Public Class SqlHandle


#Region "Public Members"
    ''' <summary>
    ''' Returns True on success. On failure the result is whatever HandleException leaves in the
    ''' ByRef Connect value, unless it throws because useErrException is set.
    ''' forceReservedConnection asks for a connection flagged Reserved, taking the stored original
    ''' credentials when no connection is current.
    ''' </summary>
    Public Overloads Function Connect(ByVal useErrException As Boolean, ByVal forceReservedConnection As Boolean) As Boolean
        Dim strOldConnectStr As String = String.Empty

        ' Filled by CanUseSameConnectionString when an earlier successful connect can be repeated,
        ' so its string and provider are used instead of the k-th definition.
        Dim prevConn As PreviousConnection = Nothing
        Dim needToSetupConnectionString As Boolean = False

        ' Guards the single switch to remote connections inside the retry loop, so a second
        ' failure after switching is rethrown instead of looping forever.
        Dim bTakeDifferentMeansToConnect As Boolean = False


        Dim j As String
        Dim instanceString As String
        Dim retVal As Boolean

        Dim found As Boolean

        Dim existingConnection As SalConnection

        Try

            Try
                m_AuthenticationException = Nothing


                ' The stored original connection supplies the credentials only when no connection
                ' is current, an original exists and a reserved connection is forced; otherwise
                ' the current database, user and password are used.
                If myConnection IsNot Nothing OrElse myOriginalConnection Is Nothing OrElse Not forceReservedConnection Then
                    myDatabase = curDatabase

                    j = curUser
                    instanceString = curPassword
                Else
                    myDatabase = myOriginalConnection.Database
                    j = myOriginalConnection.User
                    instanceString = myOriginalConnection.Password
                End If


                ' The pool key is plain concatenation, so database "DB", j "A", instanceString "B"
                ' and an empty UDL give "DBAB"; any change in one part means a different pooled
                ' entry.
                existingConnection = dbConnections(myDatabase & j & instanceString & SalConnection.SqlUDL)
                found = existingConnection IsNot Nothing

                If found Then

                    ' A pooled connection is shared by bumping Uses, which Disconnect later
                    ' decrements; only when Uses falls to zero is the entry closed out and removed
                    ' from the pool.
                    If Not forceReservedConnection Then
                        myConnection = existingConnection
                        myDataProvider = myConnection.DataProvider
                        substituteList = myConnection.SubstituteList
                        existingConnection.Uses = existingConnection.Uses + 1
                        RetrieveDatabaseType()
                    Else
                        ' With forceReservedConnection set, a pooled entry is reused only if it is
                        ' itself reserved; otherwise found becomes False and a new connection is
                        ' built below.
                        If existingConnection.Reserved = forceReservedConnection Then
                            myConnection = existingConnection
                            myDataProvider = myConnection.DataProvider
                            substituteList = myConnection.SubstituteList
                            existingConnection.Uses = existingConnection.Uses + 1
                            RetrieveDatabaseType()
                        Else
                            found = False
                        End If
                    End If
                ElseIf myOriginalConnection IsNot Nothing AndAlso forceReservedConnection Then

                    ' The password is appended to the original's connection string, with a ";"
                    ' added only when the string doesn't already end in one, so "X=1" becomes
                    ' "X=1;" followed by the password.
                    Dim strReservedConnectStr As String = myOriginalConnection.Connection.ConnectionString
                    If Not String.IsNullOrEmpty(myOriginalConnection.Password) Then
                        If strReservedConnectStr.EndsWith(";") Then
                            strReservedConnectStr = strReservedConnectStr & myOriginalConnection.Password
                        Else
                            strReservedConnectStr = strReservedConnectStr & ";" & myOriginalConnection.Password
                        End If
                    End If

                    found = ConnectDotNet(strReservedConnectStr, myOriginalConnection._invariantName, New SalLong(CInt(myOriginalConnection.DataProvider)), useErrException)

                End If

                If Not found Then

                    ' Starts as a zero-length array, so on the UDL path the retry loop below runs
                    ' no iterations and only the connection opened here is used.
                    Dim connections() As ConnectionDefinition = New ConnectionDefinition(-1) {}
                    Dim connection As ConnectionDefinition = Nothing

                    If SalConnection.SqlUDL <> String.Empty Then
                        ' The UDL result is kept in m_strConnectStringOverride, which also makes
                        ' the later loop build its connection from this override instead of from
                        ' connection definitions.
                        m_strConnectStringOverride = SalConnection.GetConnectionStringFromUDL(SalConnection.SqlUDL, myDataProvider)
                        strOldConnectStr = m_strConnectStringOverride
                        myConnection = New SalConnection(strOldConnectStr, myDataProvider, connection)
                        Try
                            myConnection.Open()
                        Catch e As Exception
                            ' A failed open is retried once with remote connections switched on,
                            ' and only when they are allowed and not already in use; any other
                            ' failure propagates.
                            If Not SalConnection.UseRemoteConnections AndAlso SalConnection.CanUseRemoteConnections Then
                                SalConnection.UseRemoteConnections = True
                                myConnection = New SalConnection(strOldConnectStr, myDataProvider, connection)
                                myConnection.Open()
                            Else
                                Throw
                            End If
                        End Try
                    Else
                        'get list of connection strings from Comdll files under connections subdirectory

                        Dim finder As StuffFinder = New StuffFinder()
                        ' The builder is fed the resolved database, j, instanceString and UDL plus
                        ' the release directory and ini path, and fills connections with candidate
                        ' definitions tried in order below.
                        Dim builder As ConnectionBuilder = New ConnectionBuilder(myDatabase, j, instanceString, SalConnection.SqlUDL, finder.GetReleaseTDDirectory(), finder.GetIniFilePath())
                        builder.GetConnections(connections)
                        If connections.Count = 0 Then
                            Throw New Exception("Unable to create a database connection.  (connections.Count = 0).  Check your connection string and / or your sql.ini settings")
                        End If
                    End If

' Re-entry point for the whole candidate loop; retVal here is only a retry flag and is set True
' when the loop should restart after switching to remote connections.
l2:                 retVal = False
                    For k As Integer = 0 To connections.Count - 1
                        ' Without an override, each candidate either repeats a previous successful
                        ' string and provider or takes connection k; with an override, the same
                        ' override string is used on every pass.
                        If m_strConnectStringOverride = String.Empty Then

                            needToSetupConnectionString = CanUseSameConnectionString(prevConn)

                            If needToSetupConnectionString Then
                                strOldConnectStr = prevConn.myConnectString
                                m_strConnectString = strOldConnectStr
                                myDataProvider = prevConn.myProvider
                            Else
                                connection = connections(k)

                                m_strConnectString = connection.ConnectionString
                                myDataProvider = connection.ProviderType
                                strOldConnectStr = m_strConnectString    'needed for making prevConn in case we have to log on

                            End If

                            myConnection = New SalConnection(m_strConnectString, myDatabase, j, instanceString, myDataProvider, connection)

                        Else

                            strOldConnectStr = m_strConnectStringOverride

                            myConnection = New SalConnection(strOldConnectStr, myDataProvider, connection)
                        End If
                        ' The connection is tagged and registered in dbConnections before Open, so
                        ' a later Connect with the same key can find it once this call succeeds.
                        myConnection.Reserved = forceReservedConnection
                        myConnection.SubstituteList = substituteList
                        dbConnections.Add(myConnection)

                        Try

                            ' A SalConnection whose underlying Connection could not be created is
                            ' treated like an open failure and goes through the same fallback
                            ' handling.
                            If myConnection.Connection Is Nothing Then
                                Throw New Exception("Unable to create a database connection.  Check your connection string and / or your sql.ini settings")
                            End If

                            myConnection.Open()
                            ' Clearing retVal before leaving the loop stops the GoTo below from
                            ' restarting it after a successful open.
                            retVal = False
                            Exit For
                        Catch e As Exception
                            Try
                                ClearConnection()
                            Catch
                            End Try

                            ' do this if there is a failure in a connection
                            m_comdllsToSkip = m_comdllsToSkip + 1
                            ' While more connection definitions remain (m_comdllCount above
                            ' m_comdllsToSkip), the failure is traced and the next candidate is
                            ' tried. Login-type failures are kept so they can be reported in
                            ' preference to a later unrelated error.
                            If m_comdllCount > m_comdllsToSkip Then
                                strOldConnectStr = String.Empty
                                SalTrace.WriteLine("SqlHandle", "Connect", "Connection failure with error:  " & e.Message & vbCrLf & "Will attempt to connect with next comdll from db.ini file.", TraceLevel.Info)

                                If e.Message.StartsWith("ORA-01017") OrElse e.Message.StartsWith("Login failed for user") OrElse e.Message.Trim.StartsWith("SQL30082N") Then
                                    m_AuthenticationException = e
                                End If
                            ElseIf Not SalConnection.UseRemoteConnections AndAlso SalConnection.CanUseRemoteConnections Then

                                ' When no candidates remain, remote connections are switched on
                                ' once and retVal forces the loop to restart from the first
                                ' candidate.
                                If Not bTakeDifferentMeansToConnect Then
                                    bTakeDifferentMeansToConnect = True
                                    SalConnection.UseRemoteConnections = True
                                    retVal = True
                                Else
                                    Throw e
                                End If
                            ElseIf m_AuthenticationException Is Nothing Then
                                Throw e
                            Else
                                Throw m_AuthenticationException
                            End If
                        End Try
                    Next

                    If retVal Then
                        GoTo l2
                    End If


                    ' A reused previous connection is not recorded again; a new string and
                    ' provider pair is stored so CanUseSameConnectionString can offer it next
                    ' time.
                    If Not needToSetupConnectionString Then
                        ourPreviousConnections.Add(New PreviousConnection(myDatabase, j, strOldConnectStr, myDataProvider))
                    End If

                    RetrieveDatabaseType()

                    ' SQL Server connections get their lock timeout set to 0 right after
                    ' connecting.
                    If myDatabase = "SQLSERVER" Then
                        SetLockTimeout(0)
                    End If

                    ' When SqlResultSet is null, result-set mode is on only for database names
                    ' starting with "SQLBASE"; otherwise any nonzero SqlResultSet value turns it
                    ' on.
                    If SqlResultSet.IsNull Then
                        If myDatabase.StartsWith("SQLBASE") Then
                            myConnection.ResultSetMode = True
                        Else
                            myConnection.ResultSetMode = False
                        End If
                    Else
                        myConnection.ResultSetMode = SqlResultSet.Value <> 0
                    End If
                End If
                ' A successful connect clears the last error and the handle that raised it.
                lastKnownError = 0
                handleWithError = Nothing
                Connect = True

            Catch e As Exception
                Try
                    ClearConnection()
                    Exit Try
                Catch
                    Exit Try
                Finally
                    ' The context passed to error handling carries the connection string being
                    ' tried, which is empty when the failure came before one was chosen or after a
                    ' candidate failure reset it.
                    Dim lastStatementContext As String = "Connect: " & strOldConnectStr
                    If (CObj(j) IsNot Nothing) AndAlso (CObj(myDatabase) IsNot Nothing) Then
                        If m_lastStatement = String.Empty Then m_lastStatement = "CONNECT"

                        m_lastStatement = myDatabase & "/" & j
                    End If
                    HandleException(e, useErrException, lastStatementContext, Connect, _
                                    lastKnownError, errorEventOff,
                                    Me)
                End Try
            End Try
        Finally
            ' errorEventOff is reset on every exit, success or failure, so an error-event
            ' suppression set before the call lasts for this call only.
            errorEventOff = False
        End Try
    End Function

    ''' <summary>
    ''' Convenience overload that reports failures through signalled errors rather than exceptions.
    ''' </summary>
    Public Function Disconnect() As Boolean
        Return Disconnect(False)
    End Function

    ''' <summary>
    ''' Returns True when there was no connection or it was released; on failure the result is what
    ''' HandleException leaves in Disconnect.
    ''' </summary>
    Public Function Disconnect(ByVal useErrException As Boolean) As Boolean
        Disconnect = False
        Try
            Try
                myCurStatement = Nothing
                If myConnection Is Nothing Then

                    errorEventOff = False
                    lastKnownError = 0
                    handleWithError = Nothing

                    Return True
                End If

                ' Pooled connections are reference-counted; only the last user actually ends the
                ' transaction and removes the connection from dbConnections.
                myConnection.Uses = myConnection.Uses - 1

                If myConnection.Uses = 0 Then

                    ' Pending DML in an open transaction without auto-commit is committed for the
                    ' named databases and rolled back for any other database name.
                    If myConnection.InTransaction() AndAlso Not shouldAutoCommit AndAlso myConnection.HadDML Then

                        Select Case (myDatabase.ToUpper())
                            Case "SQLBASE"
                                myConnection.Commit()

                            Case "ORACLE"
                                myConnection.Commit()

                            Case "ORAOLEDB"
                                myConnection.Commit()

                            Case "MSDAORA"
                                myConnection.Commit()

                            Case "INGRES"
                                myConnection.Commit()

                            Case "DB2", "DB2_STARSQL"
                                myConnection.Commit()

                            Case "INFORMIX"
                                myConnection.Commit()

                            Case "SYBASE"
                                myConnection.Commit()

                            Case Else
                                myConnection.Rollback()
                        End Select

                        myConnection.HadDML = False
                    End If

                    dbConnections.Remove(myConnection)
                Else

                    ' When other users still share the connection, SQLBase in/out message settings
                    ' changed by this handle are swapped back to their previous values in the
                    ' shared connection string.
                    Select Case (myDataProvider)
                        Case ProviderType.SQLBase
                            If m_bInMessageSet Then
                                m_bInMessageSet = False
                                Dim setting As String = GetInMessageFromConnectionString()

                                If setting <> String.Empty Then
                                    myConnection.Connection.ConnectionString = myConnection.Connection.ConnectionString.Replace(setting, m_prevInMessageString)

                                End If

                            End If

                            If m_bOutMessageSet Then
                                m_bOutMessageSet = False
                                Dim setting As String = GetOutMessageFromConnectionString()

                                If setting <> String.Empty Then
                                    myConnection.Connection.ConnectionString = myConnection.Connection.ConnectionString.Replace(setting, m_prevOutMessageString)

                                End If

                            End If

                    End Select
                End If

                ' The handle drops its reference in every case, whether the connection was closed
                ' out or is still shared.
                myConnection = Nothing

                lastKnownError = 0
                handleWithError = Nothing

                Disconnect = True

                ' An exclusive connection taken for grid queries is released by pointing
                ' myConnection back at the original connection and disconnecting it in turn
                ' through the parameterless overload.
                If bHaveExclusiveConnection Then

                    bHaveExclusiveConnection = False

                    myConnection = myOriginalConnection
                    Disconnect()
                End If

            Catch e As Exception

                HandleException(e, useErrException, "Disconnect", Disconnect, lastKnownError, errorEventOff, Me)
            Finally

                ' ClearConnection runs after every disconnect attempt, and its own errors are
                ' swallowed so they cannot hide the result.
                Try
                    ClearConnection()
                Catch
                End Try

                errorEventOff = False
            End Try
        Finally

        End Try

    End Function

    ''' <summary>
    ''' With useErrException, every exception is turned into a thrown SalSqlException. DbExceptions
    ''' go through the connection's database implementation when one exists. Without it, the error
    ''' is signalled: abort prompts first, then the implementation's SignalError, then a generic
    ''' signal with code 0. returnStatus, lastKnownError and errorEventOff are ByRef so the caller's
    ''' state is updated in place.
    ''' </summary>
    Public Shared Sub HandleException(ByVal e As Exception, ByVal useErrException As Boolean,
                                      ByVal context As String,
                                      ByRef returnStatus As Boolean,
                                      ByRef lastKnownError As Integer,
                                      ByRef errorEventOff As Boolean,
                                      ByRef handle As SqlHandle)

        Dim salConn As SalConnection = Nothing

        If handle IsNot Nothing Then
            salConn = handle.myConnection
        End If

        If useErrException Then
            ' RemoteDBException is wrapped directly, before the DbException check.
            If TypeOf e Is RemoteDBException Then
                Throw New SalSqlException(handle, DirectCast(e, RemoteDBException))
            End If

            If TypeOf e Is DbException Then
                If salConn IsNot Nothing Then
                    salConn.dbImplementation.RaiseSqlException(handle, e, useErrException, context, returnStatus, salConn)
                Else
                    Throw New SalSqlException(handle, Err.Number, e.Message)
                End If
            ElseIf TypeOf e Is Exception Then
                Throw New SalSqlException(handle, Err.Number, Err.Description)
            End If
        ElseIf TypeOf e Is SqlPromptAbortException Then

            ' The abort prompt is shown before the error is signalled with Err.Description.
            DirectCast(e, SqlPromptAbortException).PromptForAbort()

            SignalError(handle, lastKnownError, Err.Description, Nothing, lastKnownError, errorEventOff, context, returnStatus)
        ElseIf salConn IsNot Nothing AndAlso salConn.dbImplementation IsNot Nothing Then
            salConn.dbImplementation.SignalError(useErrException, handle,
                                                 lastKnownError, Err.Description, e, errorEventOff, context, returnStatus, salConn)

        Else
            SignalError(handle, 0, e.Message, Nothing, lastKnownError, errorEventOff,
                        "", returnStatus)
        End If
    End Sub

    ''' <summary>
    ''' Instance shortcut that passes this handle's own error fields by reference.
    ''' </summary>
    Private Sub HandleException(ByVal e As Exception, ByVal useErrException As Boolean, ByVal context As String, ByRef returnStatus As Boolean)
        HandleException(e, useErrException, context, returnStatus, lastKnownError, errorEventOff, Me)
    End Sub

    ''' <summary>
    ''' Without a session-handle connection, a new SalConnection is assigned and Connect is run.
    ''' Otherwise the given connection is adopted together with its provider, timeout, auto-commit
    ''' and recordset settings. It returns True in both cases.
    ''' </summary>
    Public Function CreateStatement(ByVal SalConn As SalConnection) As Boolean
        If SalConn Is Nothing OrElse Not SalConn.IsSessionHandle Then
            SalConn = New SalConnection()
            myConnection = SalConn
            Connect()
        Else
            myConnection = SalConn
            myDataProvider = SalConn.DataProvider
            RetrieveDatabaseType()
            myTimeout = SalConn.myTimeout
            shouldAutoCommit = SalConn.shouldAutoCommit
            shouldPreserveRecordset = SalConn.shouldPreserveRecordset
        End If

        Return True

    End Function


    '   direclty setup a connection string
    Public Function SetConnectionString(ByVal ConnectString As String, ByVal provider As ProviderType) As Boolean
        ' Setting the override makes the next Connect that finds no pooled entry use this string
        ' and provider instead of building connection definitions.
        m_strConnectStringOverride = ConnectString
        myDataProvider = provider
        Return True
    End Function

    ''' <summary>
    ''' Shared across all handles, so it returns the statement or connect text last recorded by any
    ''' handle.
    ''' </summary>
    Public Shared Function GetLastStatement() As String
        Return m_lastStatement
    End Function


    Public Function Prepare(ByVal newStatement As SqlStatement) As Boolean
        Return Prepare(newStatement, False)
    End Function

    ''' <summary>
    ''' Resets per-statement state, releases the previous statement's command, then binds the new
    ''' statement to the current connection, timeout and transaction and prepares its DbCommand.
    ''' Returns False without error when there is no connection; an empty SQL text signals error
    ''' 917.
    ''' </summary>
    Public Function Prepare(ByVal newStatement As SqlStatement, ByVal useErrException As Boolean) As Boolean
        ' Long-bind data and input/output parameter mode are reset here, so callers that need
        ' input/output parameters must set them after this call returns.
        myLongBindInfo = New LongBindData()
        m_PreparingResults = False

        Prepare = False
        sqlIsPrepared = False
        m_bUseInputOutputParams = False

        If myCurStatement IsNot Nothing Then myCurStatement.ClearCommand()

        myCurStatement = newStatement

        If myConnection Is Nothing Then
            Return False
        End If

        myCurStatement.InvariantName = myConnection.InvariantName

        ' The text is recorded before CheckConnection so it is available even when the connection
        ' check fails.
        m_lastStatement = myCurStatement.SQLStatement
        If Not CheckConnection() Then Return False

        myCurStatement.ProviderType = myConnection.DataProvider

        If myCurStatement.SQLStatement = "" Then
            Dim e As Integer = 917

            SignalError(Me, e, GetErrorTextX(e), Nothing, e, useErrException,
                        myCurStatement.SQLStatement, Prepare)
            Return Prepare
        End If

        ' The statement is parsed against the connection's database implementation before the
        ' fixed SQL context, if any, is applied to its variables.
        myCurStatement.Prepare(myConnection.dbImplementation)
        If Not m_FixedSqlContext Is Nothing Then myCurStatement.VarSetup(m_FixedSqlContext)

        If myCurStatement.Type = SqlStatement.SQLType.Procedure Then
            If myDataProvider = ProviderType.DB2_OLEDB Then
                ' The server version is compared as a string, so "07.01" sorts before "08" and
                ' turns on input/output parameters, while "08.02" or "10.01" do not.
                If GetServerVersion(ProviderType.DB2_OLEDB) < "08" Then
                    UseInputOutputParams = True
                End If

            End If
        End If


        Try

            ' Grid queries need a connection of their own. When none can be opened the query
            ' fails and the shared connection stays in place.
            If (myCurStatement.Type = SqlStatement.SQLType.GridQuery) OrElse (myCurStatement.Type = SqlStatement.SQLType.GridQueryMixed) Then
                If Not bHaveExclusiveConnection Then
                    GetExclusiveConnection()
                    If Not bHaveExclusiveConnection Then Return False
                End If

            End If

            ' Checked again because getting an exclusive connection can replace myConnection.
            If myConnection Is Nothing Then
                Return False
            End If

            myDataTable.Reset()
            myDataSet.Reset()

            numModifiedRows = 0

            myCurStatement.TimeOut = myTimeout
            myCurStatement.Connection = myConnection.Connection

            ' With remote connections the transaction choice is left as it is; otherwise the
            ' database implementation may change it for this statement type.
            If Not SalConnection.UseRemoteConnections Then
                myUseTransactions = myConnection.dbImplementation.ModifyShouldUseTransactions(myUseTransactions, myCurStatement.Type)
            End If

            ' The command is given the connection's transaction, with the flag telling
            ' GetTransaction whether transactions are in use.
            If Not myUseTransactions Then
                myCurStatement.DbCommand.Transaction = myConnection.GetTransaction(False)
            Else
                myCurStatement.DbCommand.Transaction = myConnection.GetTransaction(True)
            End If

            If myDatabase = "SQLSERVER" Then
                myCurStatement.PrepForSqlServer()
            End If

            ' SQL Server procedures through OLE DB or ODBC are left unprepared; every other
            ' statement is prepared on the provider.
            If Not IsSqlServerProc() Then
                myCurStatement.DbCommand.Prepare()
            End If

            CheckODBCBrackets()

            ' The row cursor starts before the first row, so the first fetch lands on row 0.
            myCurrentRow = -1
            sqlIsPrepared = True

            lastKnownError = 0
            handleWithError = Nothing

            Prepare = True

        Catch e As Exception
            ' Any failure leaves sqlIsPrepared False and Prepare False unless HandleException
            ' throws.
            HandleException(e, useErrException, "Error preparing:  " & myCurStatement.SQLStatement, Prepare, lastKnownError, errorEventOff, Me)
        Finally
            errorEventOff = False
        End Try

    End Function

    ''' <summary>
    ''' True only for procedure statements on the SQL Server OLE DB provider or on a database named
    ''' "SQLSERVER_ODBC" in any letter case.
    ''' </summary>
    Private Function IsSqlServerProc() As Boolean
        IsSqlServerProc = False

        If myCurStatement.Type = SqlStatement.SQLType.Procedure Then

            If myDataProvider = ProviderType.SQLServer_OLEDB OrElse myDatabase.ToUpper().CompareTo("SQLSERVER_ODBC") = 0 Then

                IsSqlServerProc = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Wraps ODBC procedure calls in ODBC call braces, adding only the missing side, so "call p(?)"
    ''' becomes "{ call p(?) } ". The return value is always False and is not used by Prepare.
    ''' </summary>
    Private Function CheckODBCBrackets() As Boolean

        If (myCurStatement.Type = SqlStatement.SQLType.Procedure) AndAlso (myDataProvider = ProviderType.ODBC) Then
            Dim sqlStr As String = myCurStatement.SQLStatement.Trim()
            If Not sqlStr.StartsWith("{") Then sqlStr = "{ " & sqlStr
            If Not sqlStr.EndsWith("}") Then
                sqlStr &= " } "
            End If
            myCurStatement.SQLStatement = sqlStr
        End If

        Return False
    End Function

    ''' <summary>
    ''' Assumes myConnection is set; the reader is closed before the reference is dropped.
    ''' </summary>
    Private Sub ClearReader()
        If myConnection.DataReader IsNot Nothing Then
            myConnection.DataReader.Close()
            myConnection.DataReader = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The PrepareSP overloads all forward to PrepareProc with an empty INTO list and
    ''' useErrException False where these are not given.
    ''' </summary>
    Public Function PrepareSP(ByVal newStatement As SqlStatement) As Boolean
        Return PrepareSP(newStatement, String.Empty, False)
    End Function
    Public Function PrepareSP(ByVal newStatement As SqlStatement, ByVal useErrException As Boolean) As Boolean
        Return PrepareSP(newStatement, String.Empty, useErrException)
    End Function

    Public Function PrepareSP(ByVal newStatement As SqlStatement, ByVal strIntoList As String) As Boolean
        Return PrepareSP(newStatement, strIntoList, False)
    End Function

    Public Function PrepareSP(ByVal newStatement As SqlStatement, ByVal strIntoList As String, ByVal useErrException As Boolean) As Boolean
        Return PrepareProc(newStatement, strIntoList, useErrException)
    End Function

    Public Function PrepareProc(ByVal newStatement As SqlStatement) As Boolean
        Return PrepareProc(newStatement, String.Empty, False)
    End Function

    Public Function PrepareProc(ByVal newStatement As SqlStatement, ByVal strIntoList As String) As Boolean
        Return PrepareProc(newStatement, strIntoList, False)
    End Function


    Public Function PrepareProc(ByVal newStatement As SqlStatement, ByVal useErrException As Boolean) As Boolean
        Return PrepareProc(newStatement, String.Empty, useErrException)
    End Function

    ''' <summary>
    ''' Strips ODBC braces, optionally appends an INTO list, marks the statement for
    ''' stored-procedure argument parsing and delegates to Prepare. Returns False for a null
    ''' statement or no connection.
    ''' </summary>
    Public Function PrepareProc(ByVal newStatement As SqlStatement, ByVal strIntoList As String, ByVal useErrException As Boolean) As Boolean
        Dim retVal As Boolean = False

        Try

            If newStatement Is Nothing Then
                Return False
            End If

            If myConnection Is Nothing Then
                Return False
            End If

            Dim strSQL As String
            strSQL = newStatement.SQLStatement
            strSQL = strSQL.Trim()

            ' Only one leading "{" and one trailing "}" are removed and the inner spaces are kept,
            ' so "{ call p(?) }" becomes " call p(?) ".
            If strSQL.StartsWith("{") Then
                strSQL = strSQL.Substring(1)
                If strSQL.EndsWith("}") Then
                    strSQL = strSQL.Substring(0, strSQL.Length - 1)
                End If
                newStatement.ResetSQLStatement(strSQL)
            End If


            ' The INTO list is appended only for statements using dynamic binding.
            If (strIntoList <> String.Empty) AndAlso newStatement.UseDynamicBinding Then
                AddIntosToSqlStatement(newStatement, strIntoList)
            End If


            newStatement.ParseSPArgs = True

            retVal = Prepare(newStatement, useErrException)

            ' Set after Prepare because Prepare clears m_bUseInputOutputParams; DB2 OLE DB
            ' procedures always use input/output parameters.
            If myConnection.DataProvider = ProviderType.DB2_OLEDB Then
                m_bUseInputOutputParams = True
            End If


        Catch e As Exception
            ' The error context uses myCurStatement, which still names the earlier statement if
            ' the failure came before Prepare assigned the new one.
            HandleException(e, useErrException, "Error preparing:  " & myCurStatement.SQLStatement, retVal, lastKnownError, errorEventOff, Me)

        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Appends the list after the trimmed text, so "select a from t " with ":x" becomes "select a
    ''' from t INTO :x".
    ''' </summary>
    Private Sub AddIntosToSqlStatement(ByRef newStatement As SqlStatement, ByVal strIntoList As String)
        Dim myStatement As String = newStatement.SQLStatement
        myStatement = myStatement.Trim()
        myStatement = myStatement & " INTO " & strIntoList
        newStatement.ResetSQLStatement(myStatement)


    End Sub

    ''' <summary>
    ''' Removes a leading bind-variable return target and keeps an opening brace. For example "{ :rc
    ''' = call p }" becomes "{ call p }" and ":rc = p(1)" becomes "p(1)".
    ''' </summary>
    Public Sub StripReturnValueIfAny(ByRef proc As String)

        'THis is where it strips return value if it exists in string
        ' note this isn't error checked and will do bad things with tokens in VALUES clauses
        proc = Regex.Replace(proc, "\A\s*(?<bracket>{?)\s*(?<returnvalue>:[A-Za-z0-9_]+\s*=?\s*)", "${bracket} ")

        proc = proc.Trim()
    End Sub

    ''' <summary>
    ''' Resets the current statement to proc, marks it for argument parsing, prepares it with
    ''' useErrException False and then rewrites its INTO targets. Any exception becomes a False
    ''' result.
    ''' </summary>
    Private Function _ODRSetupProcCall(ByVal proc As String, ByVal intoList As String) As Boolean
        Dim retVal As Boolean = False


        Dim _intoList As String
        If intoList Is Nothing Then
            _intoList = String.Empty
        Else
            _intoList = intoList
        End If


        Try

            myCurStatement.ResetSQLStatement(proc)
            myCurStatement.ParseSPArgs = True
            retVal = Me.Prepare(myCurStatement, False)      'set useErrException to false, by default
            myCurStatement.ReplaceIntos(intoList)

        Catch e As Exception
            Return False
        End Try

        Return retVal

    End Function


    ''' <summary>
    ''' Requires a live connection and a non-empty proc, then replaces the current statement with a
    ''' fresh SqlStatement carrying the stripped text, provider and invariant name before preparing
    ''' it.
    ''' </summary>
    Public Function OdrPrepareProc(ByVal proc As String, ByVal intoList As String, ByVal useErrException As Boolean) As Boolean

        If Not CheckConnection() Then
            Return False
        End If

        If proc Is Nothing Then
            Return False
        End If

        If proc = String.Empty Then
            Return False
        End If

        StripReturnValueIfAny(proc)

        If myCurStatement IsNot Nothing Then
            myCurStatement.ClearCommand()
        End If
        ' The previous command is cleared before replacement so its provider resources are
        ' released.
        myCurStatement = New SqlStatement(True)

        myCurStatement.SQLStatement = proc
        myCurStatement.ProviderType = myConnection.DataProvider
        myCurStatement.InvariantName = myConnection.InvariantName

        If Not _ODRSetupProcCall(proc, intoList) Then

            Return False
        End If

        Return True

    End Function

    'PL/SQL commands in Oracle are blocks that can contain SQL and PL/SQL

    'This is used for multi-select statement + return value calling functions
    Public Function OraPLSQLPrepare(ByVal curPLSQL As SqlStatement) As Boolean
        Return OraPLSQLPrepare(curPLSQL, False)
    End Function

    ''' <summary>
    ''' Works only for database names "ORACLE" and "ORAOLEDB" and returns False for others; a null
    ''' statement also gives False. Procedures go through PrepareProc and everything else through
    ''' Prepare.
    ''' </summary>
    Public Function OraPLSQLPrepare(ByVal curPLSQL As SqlStatement, ByVal useErrException As Boolean) As Boolean
        Dim retVal As Boolean
        If curPLSQL IsNot Nothing Then
            If myConnection Is Nothing Then
                Return False
            End If
            Dim strPLSQL As String
            curPLSQL.ProviderType = myConnection.DataProvider
            If (myDatabase = "ORACLE") OrElse (myDatabase = "ORAOLEDB") Then
                ' Text starting with ":" is treated as a function call with a return target and
                ' rewritten by PrepareOraFunction before preparing.
                If curPLSQL.SQLStatement.StartsWith(":") Then

                    strPLSQL = PrepareOraFunction(curPLSQL.SQLStatement)
                    curPLSQL.ResetSQLStatement(strPLSQL)

                    curPLSQL.FunctionCall = True

                End If

                If curPLSQL.Type = SqlStatement.SQLType.Procedure Then
                    retVal = PrepareProc(curPLSQL, useErrException)
                Else
                    retVal = Prepare(curPLSQL, useErrException)
                End If

                ' Set after preparing because Prepare clears this flag; Oracle PL/SQL blocks
                ' always use input/output parameters.
                m_bUseInputOutputParams = True

                Return retVal
            Else
                Return False

            End If

        End If

    End Function


    ''' <summary>
    ''' Reads parameter 0 of the current command and succeeds only when it is a return-value
    ''' parameter, converting its value with CInt; otherwise status is untouched and the result is
    ''' False.
    ''' </summary>
    Public Function OdrGetReturnStatus(ByRef status As SalDecimal) As Boolean
        If myCurStatement IsNot Nothing AndAlso _
           myCurStatement.DbCommand IsNot Nothing AndAlso _
           myCurStatement.DbCommand.Parameters IsNot Nothing Then

            If myCurStatement.DbCommand.Parameters.Count > 0 Then
                'params are stored in index 0
                Dim dbParam As DbParameter = DirectCast(myCurStatement.DbCommand.Parameters(0), DbParameter)

                If dbParam.Direction = ParameterDirection.ReturnValue Then
                    Dim retVal As Integer

                    retVal = CInt(dbParam.Value)
                    status.Value = retVal
                    OdrGetReturnStatus = True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Same as OdrGetNextResults, but on success it also marks the handle as preparing results, a
    ''' flag Prepare clears again.
    ''' </summary>
    Public Function OdrPrepareNextResults(ByVal intos As String, ByRef endOfResults As Boolean, _
                                          ByVal newContext As SalContext) As Boolean

        OdrPrepareNextResults = OdrGetNextResults(intos, endOfResults, newContext)
        If OdrPrepareNextResults Then m_PreparingResults = True

    End Function

    ''' <summary>
    ''' Delegates to the four-argument overload with useErrException False.
    ''' </summary>
    Public Function OdrGetNextResults(ByVal intos As String, ByRef endOfResults As Boolean,
                                      ByVal newContext As SalContext) As Boolean

        Return OdrGetNextResults(intos, endOfResults, Nothing, False)
    End Function

    ''' <summary>
    ''' Delegates to the four-argument overload with the given useErrException.
    ''' </summary>
    Public Function OdrGetNextResults(ByVal intos As String, ByRef endOfResults As Boolean,
                                      ByVal useErrException As Boolean) As Boolean

        Return OdrGetNextResults(intos, endOfResults, Nothing, useErrException)
    End Function
#End Region

End Class
