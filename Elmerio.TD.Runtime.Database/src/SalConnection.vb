Imports System.Data.OleDb
Imports Elmerio.TD.Runtime.SalSystem
Imports System.Configuration

''' <summary>
''' One database session. Instances from CreateSession are pooled by connection string and
''' reference counted through Uses.
''' </summary>
Public Class SalConnection

    ''' <summary>
    ''' Default session properties used by CreateSession when it is given an empty string. It
    ''' may be a UDL path or a connection string.
    ''' </summary>
    Private Shared mySqlUDL As String = String.Empty

    ''' <summary>
    ''' Pool of open session connections shared by the whole process. Entries leave when their
    ''' Uses count returns to 0.
    ''' </summary>
    Private Shared oledbConnections As New SalConnectionCollection

    Private Shared shared_sError As String = String.Empty
    Private Shared shared_sState As String = String.Empty
    Private Shared shared_nError As Long

    ''' <summary>
    ''' Shared across calls: holds the vendor detected from the last resolved connection string.
    ''' </summary>
    Private Shared udlProviderType As ProviderType

    Private Shared m_useRemoteConnections As Boolean
    Private Shared m_canUseRemoteConnections As Boolean

    Private myIsReserved As Boolean
    Private myTransaction As System.Data.IDbTransaction

    Private myDataReader As System.Data.IDataReader

    Private myHasDataReader As Boolean

    Private myProviderType As ProviderType

    Private mySubstituteList As Collection

    Private m_IsSessionHandle As Boolean

    Private m_nError As Long
    Private m_sError As String = String.Empty
    Private m_sState As String = String.Empty

    Friend Shared IsolationLevelSetByUser As System.Data.IsolationLevel = System.Data.IsolationLevel.Unspecified

    Friend Connection As IDbConnection
    Friend Database, User, Password As String
    Friend ResultSetMode As Boolean
    Friend Uses As Integer
    Friend IsolationLevel As System.Data.IsolationLevel
    Friend ProxyType As Wcf.Provider.DBPipe.ProviderType
    Friend currentSqlUDL As String = String.Empty
    Friend ConnectionKey As String = String.Empty
    Friend shouldPreserveRecordset As Boolean = False
    Friend shouldAutoCommit As Boolean = False
    ' True once a transaction is rolled back, until the next one begins.
    Friend RolledBack As Boolean
    Friend myTimeout As Integer = SqlHandle.DEFAULT_TIMEOUT
    Friend dbImplementation As ADOImplementation
    Friend _invariantName As String

    Public Shared Property UseRemoteConnections() As Boolean
        Get
            Return m_useRemoteConnections
        End Get
        Set(ByVal value As Boolean)
            m_useRemoteConnections = value
        End Set
    End Property

    Public Shared Property CanUseRemoteConnections() As Boolean
        Get
            Return m_canUseRemoteConnections
        End Get
        Set(ByVal value As Boolean)
            m_canUseRemoteConnections = value
        End Set
    End Property

    Private _HadDML As Boolean

    Public Shared Property SqlUDL() As String
        Get
            Return mySqlUDL
        End Get
        Set(ByVal vNewValue As String)
            mySqlUDL = vNewValue
        End Set
    End Property


    Public Shared Function IsConnectedConnection(ByVal conn As SalConnection) As Boolean
        If conn IsNot Nothing Then
            Return (conn.Connection IsNot Nothing)
        End If
        Return False
    End Function


    ''' Create a Session
    '''<summary>
    ''' Uses the supplied Connectstring to connect to the database.
    ''' </summary>
    ''' <param name="connection">Returns the instance of the SalConnection that represents the connection to the database.</param>
    ''' <param name="strSessionProperties">This value will be used as the connection string to connect to the database.</param>
    ''' <returns>True if successful.  False if it failed.</returns>
    ''' <remarks></remarks>
    Public Shared Function CreateSession(ByRef connection As SalConnection, ByVal strSessionProperties As String) As Boolean
        Return CreateSession(connection, strSessionProperties, False, False)
    End Function

    ''' <summary>
    ''' Uses the supplied Connectstring to connect to the database.
    ''' </summary>
    ''' <param name="connection">Returns the instance of the SalConnection that represents the connection to the database.</param>
    ''' <param name="strSessionProperties">This value will be used as the connection string to connect to the database.</param>
    ''' <param name="useErrException">If this is true exceptions will be thrown when there errors as opposed to showing a standard error message.</param>
    ''' <returns>True if successful.  False if it failed.</returns>
    ''' <remarks></remarks>
    Public Shared Function CreateSession(ByRef connection As SalConnection, ByVal strSessionProperties As String, ByVal useErrException As Boolean) As Boolean
        Return CreateSession(connection, strSessionProperties, useErrException, False)
    End Function

    Private Sub SetupDatabaseImpelementation(ByRef type As ProviderType, ByVal invariantName As String, connConfig As ConnectionDefinition)
        Dim creator As New ADOImplementationCreator
        Try
            ' Any exception from the lookup is discarded and replaced by the generic message
            ' below.
            dbImplementation = ADOImplementationCreator.GetImplementation(myProviderType, invariantName)
        Catch ex As Exception

        End Try
        If dbImplementation Is Nothing Then
            Throw New Exception(String.Format("Unable to create an ADO driver instance for ProviderType {0}.  Check to be sure that the .NET data provider you are trying to use is correctly installed.", type.ToString))
        Else
            dbImplementation.ConfigFileInfo = connConfig
        End If
    End Sub

    Friend Sub Open()
        Connection.Open()
        SetDefaultAutocommit()
    End Sub

    ''' <summary>
    ''' Only native SQLBase turns autocommit on when the connection opens. Other providers keep
    ''' whatever shouldAutoCommit already holds.
    ''' </summary>
    Private Sub SetDefaultAutocommit()
        If myProviderType = ProviderType.SQLBase Then
            shouldAutoCommit = True
        End If
    End Sub

    Friend Shared Function CreateNonOleDBSession(ByRef connection As SalConnection, ByVal useErrException As Boolean) As Boolean
        connection = New SalConnection
        Return True
    End Function

    ''' <summary>
    ''' Uses the supplied Connectstring to connect to the database.
    ''' </summary>
    ''' <param name="connection">Returns the instance of the SalConnection that represents the connection to the database.</param>
    ''' <param name="strSessionProperties">This value will be used as the connection string to connect to the database.</param>
    ''' <param name="useErrException">If this is true exceptions will be thrown when there errors as opposed to showing a standard error message.</param>
    ''' <returns>True if succesful.  Otherwise false.</returns>
    ''' <remarks></remarks>
    Friend Shared Function CreateSession(ByRef connection As SalConnection, ByVal strSessionProperties As String, ByVal useErrException As Boolean, ByVal getExclusiveForGrid As Boolean) As Boolean
        Dim success As Boolean = False
        Dim iLenRef As Integer = 0
        Dim sTemp As String = ""
        Dim len As Integer = 0
        Dim oleerr As OleDbException
        Dim sError As String
        Dim strCommand As IDbCommand
        Dim ex As Exception

        Try
            ' getExclusiveForGrid skips both UDL resolution and the pool lookup, so the string
            ' is used exactly as passed and a fresh connection is always opened.
            If Not getExclusiveForGrid Then
                If strSessionProperties = String.Empty Then
                    If mySqlUDL = String.Empty Then
                        ' With no properties and no SqlUDL, the session is a bare
                        ' SalConnection with no Connection, and IsConnectedConnection returns
                        ' False for it.
                        Return SalConnection.CreateNonOleDBSession(connection, useErrException)
                    Else
                        strSessionProperties = mySqlUDL
                    End If
                End If

                ' Try to get a connection string from the UDL if one is suppplied
                strSessionProperties = GetConnectionStringFromUDL(strSessionProperties, udlProviderType)

                If (String.Compare(strSessionProperties, String.Empty) = 0) Then
                    Dim udlError As String = "UDL file could not be opened.  Check path and persmissions."
                    Throw New SqlPromptAbortException(udlError)
                End If
                ' Look for a previously opened connection
                connection = oledbConnections.Item(strSessionProperties)


            Else
                ' Force a new connection when grid memory grants have been applied
                connection = Nothing
            End If

            ' If we find a match increment the use counter, 
            ' otherwise create a new connection
            If Not connection Is Nothing Then
                connection.Uses += 1
            Else


                ' This constructor will create a connection string
                connection = New SalConnection(strSessionProperties, udlProviderType, True, Nothing)
                ' Add the connection to the connection list 
                oledbConnections.Add(connection)

                Try
                    ' Create ADO connection object and attempt connect.
                    connection.Open()


                Catch ex1 As OleDbException
                    Dim errorMsg As String = "Unkown OLEDB Error"
                    If ex1.Errors IsNot Nothing Then
                        If ex1.Errors.Count > 0 Then
                            errorMsg = ex1.Errors.Item(0).Message
                        End If
                    End If
                    ' Error details are copied before ClearConnection sets the caller's
                    ' reference to Nothing. After that, only the shared copy remains, readable
                    ' through GetSessionErrorInfo(Nothing, ...).
                    connection.StoreErrorInfo(ex1.Errors)
                    ClearConnection(connection)
                    Throw New SqlPromptAbortException(errorMsg)

                Catch ex3 As Exception
                    ClearConnection(connection)
                    Throw

                End Try

                If udlProviderType = ProviderType.SQLServer_OLEDB Then
                    strCommand = connection.Connection.CreateCommand()
                    strCommand.Connection = connection.Connection
                    strCommand.CommandType = CommandType.Text
                    ' In SQL Server, a LOCK_TIMEOUT of 0 makes a statement fail at once on a
                    ' held lock instead of waiting.
                    strCommand.CommandText = "Set LOCK_TIMEOUT 0"
                    strCommand.ExecuteNonQuery()
                End If

                ' When SqlResultSet is unset, only SQLBase OLE DB defaults to result-set mode.
                ' Otherwise any nonzero SqlResultSet turns it on.
                If SqlHandle.SqlResultSet.IsNull Then
                    If udlProviderType = ProviderType.SQLBase_OLEDB Then
                        connection.ResultSetMode = True
                    Else
                        connection.ResultSetMode = False
                    End If
                Else
                    connection.ResultSetMode = (SqlHandle.SqlResultSet.Value <> 0)
                End If

            End If
            success = True
        Catch ex2 As Exception

            SqlHandle.HandleException(ex2, useErrException, "CreateSession", success, 0, False, Nothing)

        End Try
        Return success

    End Function

    ''' <summary>
    ''' Sets the caller's variable to Nothing even when Uses stays above zero.
    ''' </summary>
    Private Shared Sub ClearConnection(ByRef conn As SalConnection)
        If conn IsNot Nothing Then
            ' When connection fails clean up
            conn.Uses -= 1
            If conn.Uses = 0 Then oledbConnections.Remove(conn)
            conn = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Frees the session if it was created via CreateSession and if all other sql handles that were created from it are already disposed.
    ''' This function will disconnect from the database and set the session handle to null.
    ''' </summary>
    ''' <param name="salConn">The session to free.  Also returns the closed session.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FreeSession(ByRef salConn As SalConnection) As Boolean
        ' salConn must not be Nothing. On failure the reference is kept so the caller still
        ' holds the session.
        If salConn.Disconnect Then
            salConn = Nothing
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Only session handles are reference counted. Any other instance returns False, and
    ''' FreeSession then keeps the reference.
    ''' </summary>
    Private Function Disconnect() As Boolean
        Try
            If IsSessionHandle Then

                Uses -= 1
                ' The physical close happens only when the last user releases a shared pooled
                ' connection. Until then, the transaction and connection stay open for the
                ' others.
                If Uses = 0 Then

                    ' Pending work is committed only when DML was recorded. An open
                    ' transaction without HadDML is left to Connection.Close.
                    If InTransaction() AndAlso HadDML Then
                        Commit()
                    End If

                    Connection.Close()

                    oledbConnections.Remove(Me)
                End If
                Return True

            End If
        Catch ex As OleDbException

            StoreErrorInfo(ex.Errors)
            SalTrace.WriteLine("SalConnection", "Disconnect", ex.Message, TraceLevel.Error)

        Catch ex2 As Exception

            SalTrace.WriteLine("SalConnection", "Disconnect", ex2.Message, TraceLevel.Error)
        End Try

        Return False
    End Function


    ''' <summary>
    ''' Commits a session's transaction to the database.  
    ''' </summary>
    ''' <returns>True if successful. False otherwise.</returns>
    ''' <remarks>If CommitSession is called before ParseSession, SAL will automaticall call ParseSession and then CommitSession if successful.</remarks>
    Public Function CommitSession() As Boolean
        Try
            ' If Commit throws, myTransaction is not cleared, so InTransaction stays True.
            Commit()

            Return True
        Catch ex As OleDbException
            StoreErrorInfo(ex.Errors)
            SalTrace.WriteLine("SalConnection", "CommitSession", ex.Message, TraceLevel.Error)
        Catch ex As Exception

            SalTrace.WriteLine("SalConnection", "CommitSession", ex.Message, TraceLevel.Error)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Reads only the first error, so the collection must not be empty. The shared copy keeps
    ''' the most recent error from any connection.
    ''' </summary>
    Public Sub StoreErrorInfo(ByVal ErrorColl As OleDbErrorCollection)
        m_nError = ErrorColl.Item(0).NativeError
        m_sError = ErrorColl.Item(0).Message
        m_sState = ErrorColl.Item(0).SQLState
        shared_nError = m_nError
        shared_sError = m_sError
        shared_sState = m_sState

    End Sub

    ''' <summary>
    ''' With Nothing, the out values come from the last error stored on any connection.
    ''' Non-session handles leave them untouched.
    ''' </summary>
    Public Shared Function GetSessionErrorInfo(ByVal salConn As SalConnection, ByRef nError As Long, ByRef sError As String, ByRef sState As String) As Boolean

        If salConn Is Nothing Then
            nError = shared_nError
            sError = shared_sError
            sState = shared_sState
        Else

            If salConn.IsSessionHandle Then
                Return salConn.GetSessionErrorInfo(nError, sError, sState)
            End If

        End If
        Return False

    End Function

    Private Function GetSessionErrorInfo(ByRef nError As Long, ByRef sError As String, ByRef sState As String) As Boolean


        ' A zero native error number means nothing has been recorded.
        If m_nError <> 0 Then
            nError = m_nError
            sError = m_sError
            sState = m_sState
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Given a string like "Key=Value" this function will return the value txt after the "=".
    ''' </summary>
    ''' <param name="keyValue">A string like "Key=Value".</param>
    ''' <returns>The value text (text after the "=") if the string is an "Key=Value" pair.  Empty string otherwise</returns>
    ''' <remarks></remarks>
    Public Shared Function GetValue(ByVal keyValue As String) As String
        ' "a=" (length 2) returns empty. "Provider=SQLOLEDB" returns "SQLOLEDB".
        If String.IsNullOrEmpty(keyValue) OrElse Not keyValue.Contains("=") OrElse keyValue.Length < 3 Then
            Return String.Empty
        End If
        Dim value As String() = keyValue.Split("="c)
        Return value(1).Trim()
    End Function

    ''' <summary>
    ''' provider is ByRef and keeps whatever the caller passed in when no Provider key matches.
    ''' CreateSession passes the shared udlProviderType, so the vendor found on an earlier call
    ''' carries over to the next.
    ''' </summary>
    Friend Shared Function GetConnectionStringFromUDL(ByVal strUDL As String, ByRef provider As ProviderType) As String

        Dim connString As String = strUDL

        Try
            connString = connString.Trim()

            Dim loc As String = connString.ToLower()

            ' A .udl path is looked up as given first. If it has no backslash, it is then
            ' looked up under the application startup path. Finally \bin\Debug\ or \bin\ is
            ' cut out, so "C:\app\bin\Debug\my.udl" is also tried as "C:\app\my.udl".
            If loc.EndsWith(".udl") Then
                Dim FULLSTRING As String = connString
                Dim FileExists As Boolean = System.IO.File.Exists(FULLSTRING)
                If Not FileExists Then
                    ' Maybe there is not a full path passed in
                    If Not FULLSTRING.Contains("\") Then
                        FULLSTRING = System.Windows.Forms.Application.StartupPath & "\" & connString
                    End If
                    If (System.IO.File.Exists(FULLSTRING)) Then
                        FileExists = True
                    Else

                        ' Check in a [debug] bin directory
                        If FULLSTRING.Contains("\bin\") Then

                            Dim ALTFULLSTRING As String = FULLSTRING.Replace("\bin\Debug\", "\") ' Just in case the [debug] is there
                            ALTFULLSTRING = ALTFULLSTRING.Replace("\bin\", "\")
                            If (System.IO.File.Exists(ALTFULLSTRING)) Then
                                FileExists = True
                                FULLSTRING = ALTFULLSTRING
                            End If

                        End If

                    End If
                End If

                If FileExists Then
                    ' Line 1 should be '[oledb]' and line two should be a connection string

                    Dim file = New System.IO.StreamReader(FULLSTRING)
                    Dim inOleDBSection As Boolean = False
                    ' Takes the first line after the [oledb] header that does not start with
                    ' ';', because UDL files hold comment lines there. If no such line exists,
                    ' connString stays the file path.
                    Dim line As String = file.ReadLine()
                    While line IsNot Nothing
                        If inOleDBSection Then
                            If Not line.Trim().StartsWith(";") Then
                                connString = line
                                Exit While
                            End If
                        Else
                            If line.Trim().ToLower() = "[oledb]" Then
                                inOleDBSection = True
                            End If
                        End If
                        line = file.ReadLine()
                    End While
                Else
                    SalTrace.WriteLine("SqlConnection", "GetConnectionStringFromUDL", "Could not find .udl file: " & FULLSTRING, TraceLevel.Warning)
                    ' An empty return means the UDL file was not found. CreateSession turns
                    ' that into a SqlPromptAbortException.
                    Return String.Empty
                End If
            End If

            loc = connString.ToLower()


            Dim hadDatabase As Boolean
            Dim hadUser As Boolean
            Dim hadPassword As Boolean

            Dim i As Integer

            ' A bare provider name with no key/value pairs is treated as the Provider value:
            ' "SQLOLEDB" becomes "provider=SQLOLEDB".
            If Not connString.Contains("=") Then
                connString = "provider=" & connString
            End If
            Dim parameters As String() = connString.Split(";"c)
            hadDatabase = False
            hadUser = False
            hadPassword = False

            For i = 0 To parameters.GetUpperBound(0)
                If Not (parameters(i).Trim() = String.Empty) Then
                    If parameters(i).StartsWith("provider", StringComparison.InvariantCultureIgnoreCase) Then
                        ' Only the first seven characters of the provider value pick the
                        ' vendor, so "SQLOLEDB.1" and "SQLOLEDB" both give "sqloled". Values
                        ' with no matching prefix leave provider as it was and only trace a
                        ' warning.
                        Dim providerString As String = GetValue(parameters(i)).ToLower().Substring(0, 7)
                        Select Case providerString
                            Case "sqloled"
                                provider = ProviderType.SQLServer_OLEDB
                            Case "msdaora"
                                provider = ProviderType.MSDAORA
                            Case "oraoled"
                                provider = ProviderType.Oracle_OLEDB
                            Case "sqlbase"
                                provider = ProviderType.SQLBase_OLEDB
                            Case "db2oled"
                                provider = ProviderType.DB2_OLEDB
                            Case "ifxoled"
                                provider = ProviderType.INFORMIX
                            Case "advanta"
                                provider = ProviderType.SYBASE
                            Case Else
                                SalTrace.WriteLine("SqlConnection", "GetConnectionStringFromUDL", "Encountered unexpected ProviderType", TraceLevel.Warning)
                        End Select
                    End If

                    ' For SQL Server OLE DB, Data Source holds the server, not the database,
                    ' so only Initial Catalog is overridden. The check depends on provider
                    ' already being set, so it only takes effect when Provider comes before
                    ' Data Source in the string.
                    If parameters(i).StartsWith("data source", StringComparison.InvariantCultureIgnoreCase) AndAlso Not provider = ProviderType.SQLServer_OLEDB Then
                        hadDatabase = True
                        If SqlHandle.SqlDatabase <> String.Empty Then parameters(i) = "Data Source=" & SqlHandle.SqlDatabase
                    ElseIf parameters(i).StartsWith("initial catalog", StringComparison.InvariantCultureIgnoreCase) Then
                        hadDatabase = True
                        If SqlHandle.SqlDatabase <> String.Empty Then parameters(i) = "Initial Catalog=" & SqlHandle.SqlDatabase
                    End If

                    If parameters(i).StartsWith("user id", StringComparison.InvariantCultureIgnoreCase) Then
                        hadUser = True
                        If SqlHandle.SqlUser <> String.Empty Then parameters(i) = "User ID=" & SqlHandle.SqlUser
                    ElseIf parameters(i).StartsWith("integrated security", StringComparison.InvariantCultureIgnoreCase) OrElse parameters(i).StartsWith("osauthent") Then
                        hadUser = True
                        hadPassword = True
                    End If

                    If parameters(i).StartsWith("password", StringComparison.InvariantCultureIgnoreCase) Then
                        hadPassword = True
                        If SqlHandle.SqlPassword <> String.Empty Then parameters(i) = "Password=" & SqlHandle.SqlPassword
                    End If
                End If
            Next i

            ' Rebuilds the string without empty pieces and with a trailing ';' after each:
            ' "Provider=X;;Data Source=db" becomes "Provider=X;Data Source=db;".
            connString = String.Empty


            For i = 0 To parameters.GetUpperBound(0)
                If Not (parameters(i).Trim() = String.Empty) Then
                    connString += parameters(i) + ";"
                End If
            Next i

            ' Need to make sure we have the right stuff for OPENQUERY fucntionality in SQL Server
            ' Assume that if there is a database for a SQL Server connection we need it since this is how
            ' SAL works for SQL Server as far as I understand it.
            If (hadDatabase = False) Then
                ' Do we need to force the database into the connection string?
                If Not (SqlHandle.SqlDatabase = String.Empty) Then

                    If (provider = ProviderType.SQLServer_OLEDB OrElse provider = ProviderType.DB2_OLEDB) Then
                        connString = connString & "Initial Catalog=" + SqlHandle.SqlDatabase + ";"
                    Else
                        If provider = ProviderType.INFORMIX Then
                            connString = connString & "Database=" & SqlHandle.SqlDatabase & ";"
                        Else
                            If provider = ProviderType.SYBASE Then
                                connString = connString & "Database=" & SqlHandle.SqlDatabase & ";"
                            Else
                                connString = connString & "Data Source=" & SqlHandle.SqlDatabase & ";"
                            End If

                        End If
                    End If
                End If
            End If

            If (hadUser = False) Then
                If Not (SqlHandle.SqlUser = String.Empty) Then
                    connString = connString & "User ID=" + SqlHandle.SqlUser + ";"
                End If
            End If

            If hadPassword = False Then
                If Not (SqlHandle.SqlPassword = String.Empty) Then
                    connString = connString & "Password=" + SqlHandle.SqlPassword + ";"
                End If
            End If

        Catch ex As Exception
            SalTrace.WriteLine("SalConnection", "GetConnectionStringFromUDL", ex.Message, TraceLevel.Error)
        End Try

        Return connString

    End Function

    ''' <summary>
    ''' Set the value for parameters in a session.
    ''' </summary>
    ''' <param name="nPropertyID">The property to set.</param>
    ''' <param name="nValue"></param>
    ''' <param name="sValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetSessionParameter(ByVal nPropertyID As Long, ByVal nValue As Long, ByVal sValue As String) As Boolean

        Select Case nPropertyID
            Case 1 To 9
                ' When the preserve recordset option is set to TRUE, the driver stores the entire results
                ' set in memory instead of using a server-side cursor.  This option is included
                ' to maintain the same behavior as 4GL SAL tool(s).
                Select Case nPropertyID
                    Case SqlHandle.DBP_PRESERVE
                        ' Any nonzero nValue counts as True: both 1 and -1 switch the option
                        ' on.
                        If (0 = nValue) Then
                            shouldPreserveRecordset = False
                        Else
                            shouldPreserveRecordset = True
                        End If
                        Return True
                    Case SqlHandle.DBP_AUTOCOMMIT
                        If (0 = nValue) Then
                            shouldAutoCommit = False
                        Else
                            shouldAutoCommit = True
                        End If
                        Return True

                    Case SqlHandle.DBP_TIMEOUT
                        ' Accepts 0 through 31999. Out-of-range values return False without
                        ' the warning traced for unknown IDs.
                        If (nValue >= 0 AndAlso nValue < 32000) Then
                            myTimeout = CInt(nValue)
                            Return True
                        End If
                        Return False

                    Case Else
                End Select

        End Select
        ' Every ID not handled above reaches here, including 2 and 4, which can only be read.
        SalTrace.WriteLine("SalConnection", "SetSessionParameter", "Parameter not currently implemented", TraceLevel.Warning)
        Return False

    End Function

    ''' <summary>
    ''' Gets the value for paramters in a session
    ''' </summary>
    ''' <param name="nPropertyID"></param>
    ''' <param name="nValue"></param>
    ''' <param name="sValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSessionParameter(ByVal nPropertyID As Long, ByRef nValue As Long, ByRef sValue As String) As Boolean

        Select Case nPropertyID

            Case 1 To 9
                Select Case nPropertyID


                    Case SqlHandle.DBP_PRESERVE
                        If (shouldPreserveRecordset) Then
                            nValue = 1
                        Else
                            nValue = 0
                        End If
                        Return True

                    Case SqlHandle.DBP_AUTOCOMMIT
                        nValue = If(shouldAutoCommit, 1, 0)

                        Return True
                    Case SqlHandle.DBP_TIMEOUT
                        nValue = myTimeout

                        Return True

                    Case SqlHandle.DBP_BRAND
                        ' Instance contains information about the specific data provder implementation that the current handle is using.

                        Select Case DataProvider
                            Case ProviderType.SQLServer_OLEDB
                                nValue = 4
                            Case ProviderType.MSDAORA
                                nValue = 31
                            Case ProviderType.Oracle_OLEDB
                            Case ProviderType.SQLBase_OLEDB
                                nValue = 1
                            Case ProviderType.DB2_OLEDB
                                nValue = 1
                            Case ProviderType.INFORMIX
                                nValue = 2
                            Case ProviderType.SYBASE
                                nValue = 102

                        End Select
                        Return True

                    Case SqlHandle.DBP_VERSION
                        ' dbImplementation is only assigned on the local (non-remote) setup
                        ' path.
                        sValue = dbImplementation.GetServerVersion(Connection)
                        Return True
                    Case Else
                End Select

            Case Else

        End Select
        Return False

    End Function
    ''' <summary>
    ''' Determines if this is the session handle used to created an operating on the database.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property IsSessionHandle() As Boolean
        Get
            Return m_IsSessionHandle
        End Get
    End Property

    ''' <summary>
    ''' Set  to true if the connection is currently being used and false otherwise.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property Reserved() As Boolean
        Get
            Return myIsReserved
        End Get
        Set(ByVal Value As Boolean)
            myIsReserved = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets the transaction for this connection.  Optionally (param useTransactions) starts a transaction. 
    ''' </summary>
    ''' <param name="useTransactions">If false then don't start a transacton.  Otherwise start a transaction and return it for the current connection.</param>
    ''' <returns>An IDbTransaction represnting the current transaction (if any) or nothing.</returns>
    ''' <remarks></remarks>
    Friend Function GetTransaction(ByVal useTransactions As Boolean) As System.Data.IDbTransaction
        ' Passing False while a transaction is open rolls that transaction back, so callers
        ' must commit first if the work is to be kept.
        If myTransaction Is Nothing Then
            If useTransactions Then
                ' Uses this instance's IsolationLevel, resolved in the constructor.
                myTransaction = Connection.BeginTransaction(IsolationLevel)
                RolledBack = False
            End If
        Else
            If Not useTransactions Then
                myTransaction.Rollback()
                myTransaction = Nothing
                RolledBack = True
            End If
        End If

        Return myTransaction

    End Function

    ''' <summary>
    ''' Use this to determine if there is a transaction associated with this connection.  A 
    ''' transaction is started on the first DML issued against the database.  I.E. INSERT, UPDATE, DELETE.
    ''' </summary>
    ''' <returns>True if there is a transaction started, false otherwise.</returns>
    ''' <remarks></remarks>
    Friend Function InTransaction() As Boolean
        Return (Not myTransaction Is Nothing)
    End Function

    ''' <summary>
    ''' Used to commit the current Transction.  Also sets Transaction to nothing.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Commit()
        If Not myTransaction Is Nothing Then
            myTransaction.Commit()
            myTransaction = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Rollsback the current transaction(if any) and sets the Transaction to nothing.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Rollback()
        If Not myTransaction Is Nothing Then
            myTransaction.Rollback()
            myTransaction = Nothing
            RolledBack = True
        End If
    End Sub

    ''' <summary>
    ''' Set this property when there is DML issued against the current connection in a transaction.  
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property HadDML() As Boolean
        Get
            Return _HadDML
        End Get
        Set(ByVal Value As Boolean)
            _HadDML = Value
        End Set
    End Property

    ''' <summary>
    ''' Determines if the connection has a DataReader(i.e. should we be expecting rows?).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property HasDataReader() As Boolean

        Get
            Return myHasDataReader
        End Get
        Set(ByVal value As Boolean)
            myHasDataReader = value
        End Set

    End Property

    ''' <summary>
    ''' Connection's data reader. When set or reset it sets HasDataReader.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property DataReader() As System.Data.IDataReader

        Get
            Return myDataReader
        End Get
        Set(ByVal value As System.Data.IDataReader)
            ' Assigning the reader keeps HasDataReader in step. Setting HasDataReader directly
            ' does not touch the reader.
            myDataReader = value
            myHasDataReader = Not (myDataReader Is Nothing)
        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the type of database provider for the current connection.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property DataProvider() As ProviderType

        Get
            Return myProviderType
        End Get
        Set(ByVal value As ProviderType)
            myProviderType = value
        End Set

    End Property

    ''' <summary>
    ''' Keeps track of the substitution varables that have been set.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property SubstituteList() As Collection

        Get
            Return mySubstituteList
        End Get
        Set(ByVal value As Collection)
            mySubstituteList = value
        End Set

    End Property

    ''' <summary>
    ''' Used to determine if the string that determine which .NET data provider to use to connect to the 
    ''' database.  For example System.Data.OleDb or System.Data.SqlClient
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property InvariantName() As String
        Get
            Return _invariantName
        End Get
    End Property

    ' Public Constructors
    Public Sub New()

    End Sub

    ''' <summary>
    ''' This constructor is used to recreate a connecton given a connection string,
    ''' an invariant name (a string that represents a .NET data provider) and a 
    ''' ProviderType which maps to a type of database (SqlServer, Oracle, Informix,etc.).
    ''' </summary>
    ''' <param name="connectString">String based on which .NET data provider is chosen and which ProviderType is chosen.</param>
    ''' <param name="invariantName">Determines the .NET data provider which is used to connect to the database.</param>
    ''' <param name="provider">Represents the type of database to which this connection is pointing.</param>
    ''' <remarks></remarks>
    Public Sub New(connectString As String, invariantName As String, provider As ProviderType)

        ' Unlike the other constructors, this one does not read configuration. It uses the
        ' shared remote flags as they currently stand.
        If SalConnection.UseRemoteConnections Then
            SetupRemoteConnection(connectString)
        Else
            Try
                _invariantName = invariantName
                myProviderType = provider
                SetupDatabaseImpelementation(myProviderType, invariantName, Nothing)
                IsolationLevel = dbImplementation.GetIsolationLevel()
                Connection = dbImplementation.GetConnection()
            Catch ex As Exception
                If m_canUseRemoteConnections Then
                    Try
                        Connection = New Wcf.Provider.RemoteConnection(GetProxyType())
                        ' Switches the shared flag, so every connection created afterwards
                        ' also goes remote, not just this one.
                        UseRemoteConnections = True
                    Catch ex2 As Exception

                    End Try
                Else
                    Throw ex
                End If


            End Try
        End If
        If Not Connection Is Nothing Then Connection.ConnectionString = connectString
        ' Counted like the other connections, so the handle's Disconnect ends and closes it.
        Uses = 1
    End Sub

    Friend Sub New(ByVal newConnectString As String, ByVal provider As ProviderType, ByVal conn As ConnectionDefinition)
        Me.New(newConnectString, provider, False, conn)
    End Sub

    Private Sub New(ByVal newConnectString As String, ByVal provider As ProviderType, ByVal CalledFromCreateSession As Boolean, ByVal connectionConfig As ConnectionDefinition)

        ' Setup default database options.
        myProviderType = provider
        ' Runs on every construction, so app settings can reset the shared remote flags each
        ' time a connection is built.
        ReadConfiguration()
        If myProviderType = ProviderType.Oracle Then
            ' Runs even when remote is already on. A missing Oracle client then sets
            ' UseRemoteConnections to m_canUseRemoteConnections.
            CheckOracleInstallAndResetRemote(m_canUseRemoteConnections)
        End If

        If SalConnection.UseRemoteConnections Then
            SetupRemoteConnection(newConnectString)
        Else
            Try
                SetupDatabaseImpelementation(myProviderType, Nothing, connectionConfig)
                IsolationLevel = dbImplementation.GetIsolationLevel()
                Connection = dbImplementation.GetConnection()
            Catch ex As Exception
                If m_canUseRemoteConnections Then
                    Try
                        Connection = New Wcf.Provider.RemoteConnection(GetProxyType())
                        ' A failure to create the remote connection is swallowed, leaving
                        ' Connection as Nothing. The block after End If then skips setting
                        ' ConnectionString and Uses.
                        UseRemoteConnections = True
                    Catch ex2 As Exception

                    End Try
                Else
                    Throw ex
                End If
            End Try
        End If



        If Not Connection Is Nothing Then
            ' Isolation level precedence: IsolationLevelSetByUser, then
            ' SqlHandle.SqlIsolationLevel, then the implementation or remote default.
            If Not SalConnection.IsolationLevelSetByUser = IsolationLevel.Unspecified Then
                IsolationLevel = SalConnection.IsolationLevelSetByUser
            Else
                If Not GetSqlIsolationLevel() = IsolationLevel.Unspecified Then
                    IsolationLevel = GetSqlIsolationLevel()
                End If
            End If

            Connection.ConnectionString = newConnectString
            ' Only instances built from CreateSession become session handles that FreeSession
            ' can release.
            m_IsSessionHandle = CalledFromCreateSession
            If CalledFromCreateSession Then
                Me.ConnectionKey = newConnectString
            End If
            ' Records which SqlUDL was in effect when this connection was built.
            currentSqlUDL = mySqlUDL
            ' The count starts at 1 for the creating caller. CreateSession adds one for each
            ' pool hit.
            Uses = 1
        End If

    End Sub

    Private Sub SetupRemoteConnection(connectString As String)
        ' Remote connections get RepeatableRead for DB2 and ReadCommitted for everything else.
        ' The constructor may still override this afterwards.
        Select Case myProviderType
            Case ProviderType.SQLServer_OLEDB

                Me.IsolationLevel = IsolationLevel.ReadCommitted
            Case ProviderType.MSDAORA, ProviderType.Oracle

                Me.IsolationLevel = IsolationLevel.ReadCommitted
            Case ProviderType.SQLBase_OLEDB, ProviderType.SQLBase
                Me.IsolationLevel = IsolationLevel.ReadCommitted
                connectString = OmitIniEntry(connectString)
            Case ProviderType.DB2_OLEDB, ProviderType.DB2_STARSQL
                Me.IsolationLevel = IsolationLevel.RepeatableRead
                connectString = OmitIniEntry(connectString)
            Case ProviderType.INFORMIX
                Me.IsolationLevel = IsolationLevel.ReadCommitted

            Case ProviderType.ODBC
                Me.IsolationLevel = IsolationLevel.ReadCommitted
            Case Else
                Me.IsolationLevel = IsolationLevel.ReadCommitted
        End Select
        Connection = New Wcf.Provider.RemoteConnection(GetProxyType())
    End Sub

    Private Sub ReadConfiguration()

        ' "true" forces remote use. "false" disables both local-to-remote fallback and remote
        ' use. "auto" starts local and allows fallback. Matching ignores case, and any other
        ' value changes nothing.
        Dim useRemoteSetting As String = ConfigurationManager.AppSettings("UseRemoteConnections")
        If Not String.IsNullOrEmpty(useRemoteSetting) Then
            useRemoteSetting = useRemoteSetting.ToLower()
            Select Case useRemoteSetting
                Case "true"
                    UseRemoteConnections = True
                Case "false"
                    UseRemoteConnections = False
                    CanUseRemoteConnections = False
                Case "auto"
                    UseRemoteConnections = False
                    CanUseRemoteConnections = True
            End Select
        Else
            ' With no setting, the mere presence of a WCF client section enables automatic
            ' fallback.
            If Not (ConfigurationManager.GetSection("system.serviceModel/client") Is Nothing) Then
                UseRemoteConnections = False
                CanUseRemoteConnections = True
            End If
        End If

    End Sub

    Public Function GetProxyType() As Wcf.Provider.DBPipe.ProviderType

        Select Case myProviderType
            Case ProviderType.SQLServer_OLEDB
                Return Wcf.Provider.DBPipe.ProviderType.SQLServer
            Case ProviderType.MSDAORA, ProviderType.Oracle
                Return Wcf.Provider.DBPipe.ProviderType.Oracle
            ' DB2 is carried over the SQLBASE pipe type. Unmapped providers get None.
            Case ProviderType.SQLBase_OLEDB, ProviderType.SQLBase, ProviderType.DB2_OLEDB, ProviderType.DB2_STARSQL
                Return Wcf.Provider.DBPipe.ProviderType.SQLBASE
            Case ProviderType.INFORMIX
                Return Wcf.Provider.DBPipe.ProviderType.Informix
            Case ProviderType.ODBC
                Return Wcf.Provider.DBPipe.ProviderType.ODBC
            Case Else
                Return Wcf.Provider.DBPipe.ProviderType.None
        End Select

    End Function

    ''' <summary>
    ''' Drops ini= entries and empty pieces: "Database=x;ini=a.ini" becomes "Database=x;". Null
    ''' or empty input is returned unchanged.
    ''' </summary>
    Private Function OmitIniEntry(connStr As String) As String

        If Not String.IsNullOrEmpty(connStr) Then

            Dim connStrArr As String() = connStr.Split(New Char() {";"c})
            connStr = ""

            For Each conePart In connStrArr

                If Not String.IsNullOrEmpty(conePart) AndAlso Not conePart.StartsWith("ini=", StringComparison.OrdinalIgnoreCase) Then
                    connStr += conePart & ";"
                End If
            Next
        End If

        Return connStr
    End Function

    Private Sub CheckOracleInstallAndResetRemote(resetTo As Boolean)
        Try
            ' Creating any ODP.NET type forces Oracle.DataAccess to load. If the Oracle client
            ' is missing, the failure lands in the Catch.
            Dim param As New Oracle.DataAccess.Client.OracleParameter
        Catch ex As Exception
            UseRemoteConnections = resetTo
        End Try

    End Sub

    ''' <summary>
    ''' Used to setup the SqlConnection using Sq'L' style semantics.
    ''' </summary>
    ''' <param name="newConnectString">The connection string to which the ADO instance are going to connect.</param>
    ''' <param name="newDatabase">The database to connect to.</param>
    ''' <param name="newUser">The userd name to use when connecting to the database.</param>
    ''' <param name="newPassword">The password to use when connecting to a database.</param>
    ''' <param name="myProvider">The type of provider (SqlServer, Oracle, etc).  This determines which .NET data provider to use to create the connection</param>
    ''' <param name="conn">The definition given in the app.config</param>
    ''' <remarks>This is used by SQL.new() as well under the covers during CreateSession and ParseSession.</remarks>
    Public Sub New(ByVal newConnectString As String, ByVal newDatabase As String, ByVal newUser As String, ByVal newPassword As String, ByVal myProvider As ProviderType, ByVal conn As ConnectionDefinition)

        ' Setup default database options.
        myProviderType = myProvider
        Database = newDatabase
        User = newUser
        Password = newPassword
        ReadConfiguration()
        ' The Oracle probe only matters when going local. A missing client then switches to
        ' remote only if that is allowed.
        If Not UseRemoteConnections AndAlso myProviderType = ProviderType.Oracle Then
            CheckOracleInstallAndResetRemote(CanUseRemoteConnections)
        End If
        If SalConnection.UseRemoteConnections Then
            Select Case myProviderType
                Case ProviderType.SQLServer_OLEDB
                    Me.IsolationLevel = IsolationLevel.ReadCommitted
                Case ProviderType.MSDAORA, ProviderType.Oracle
                    Me.IsolationLevel = IsolationLevel.ReadCommitted
                Case ProviderType.SQLBase_OLEDB, ProviderType.SQLBase
                    Me.IsolationLevel = IsolationLevel.ReadCommitted
                    newConnectString = OmitIniEntry(newConnectString)
                Case ProviderType.DB2_OLEDB, ProviderType.DB2_STARSQL
                    Me.IsolationLevel = IsolationLevel.RepeatableRead
                    newConnectString = OmitIniEntry(newConnectString)
                Case ProviderType.INFORMIX
                    Me.IsolationLevel = IsolationLevel.ReadCommitted
                Case ProviderType.ODBC
                    Me.IsolationLevel = IsolationLevel.ReadCommitted
                Case Else
                    Me.IsolationLevel = IsolationLevel.ReadCommitted
            End Select
            Connection = New Wcf.Provider.RemoteConnection(GetProxyType())
        Else
            Try
                SetupDatabaseImpelementation(myProviderType, Nothing, conn)
                IsolationLevel = dbImplementation.GetIsolationLevel()
                Connection = dbImplementation.GetConnection()
            Catch ex As Exception
                Try
                    If CanUseRemoteConnections Then
                        Connection = New Wcf.Provider.RemoteConnection(GetProxyType())
                        SalConnection.UseRemoteConnections = True
                    Else
                        ' A failed remote fallback rethrows the original local error, not the
                        ' remote one.
                        Throw ex
                    End If
                Catch ex2 As Exception
                    Throw ex
                End Try
            End Try
        End If

        If Not Connection Is Nothing Then

            If Not SalConnection.IsolationLevelSetByUser = IsolationLevel.Unspecified Then
                IsolationLevel = SalConnection.IsolationLevelSetByUser
            Else
                If Not GetSqlIsolationLevel() = IsolationLevel.Unspecified Then
                    IsolationLevel = GetSqlIsolationLevel()
                End If
            End If

            ' newConnectString must be empty or end with ';', because keys are appended
            ' directly to it.
            If Not newUser = "" Then
                If myProvider = ProviderType.ODBC OrElse myProvider = ProviderType.DB2_STARSQL OrElse _
                   myProvider = ProviderType.INFORMIX OrElse myProvider = ProviderType.SYBASE Then
                    newConnectString = newConnectString & "uid=" + newUser + ";"
                Else
                    newConnectString = newConnectString & "User ID=" + newUser + ";"
                End If
            Else
                ' With no user name, SQL Server OLE DB falls back to Windows authentication.
                If (myProvider = ProviderType.SQLServer_OLEDB) Then
                    newConnectString = newConnectString & "Trusted_Connection=Yes;"
                End If
            End If
            ' newPassword must not be Nothing. Blank passwords are omitted except for Sybase,
            ' which always gets "pwd=;" even when empty.
            If Not (newPassword.Trim() = "" AndAlso myProvider <> ProviderType.SYBASE) Then
                If myProvider = ProviderType.ODBC OrElse myProvider = ProviderType.DB2_STARSQL OrElse _
                    myProvider = ProviderType.SYBASE Then
                    newConnectString = newConnectString & "pwd=" & newPassword.Trim() + ";"
                Else
                    newConnectString = newConnectString & "Password=" & newPassword.Trim() + ";"
                End If
            End If

            ' A value of -1 means unset. IMS and OMS are only appended for native SQLBase, and
            ' other providers just trace a warning.
            If (SqlHandle.SqlInMessage > -1) Then
                Select Case myProviderType
                    Case ProviderType.SQLBase
                        newConnectString = newConnectString & "IMS=" & SqlHandle.SqlInMessage.ToString() + ";"
                    Case Else
                        SalTrace.WriteLine("SalConnection", "New", "SqlInMessage not supported by current data provider.", TraceLevel.Warning)
                End Select
            End If

            If (SqlHandle.SqlOutMessage > -1) Then
                Select Case myProviderType
                    Case ProviderType.SQLBase
                        newConnectString = newConnectString & "OMS=" & SqlHandle.SqlOutMessage.ToString() + ";"
                    Case Else
                        SalTrace.WriteLine("SalConnection", "New", "SqlOutMessage not supported by current data provider.", TraceLevel.Warning)
                End Select
            End If

            Connection.ConnectionString = newConnectString

            ' This constructor never marks the instance as a session handle, so FreeSession
            ' returns False for it.
            Uses = 1
        End If

    End Sub

    ''' <summary>
    ''' Codes are matched case-sensitively. Any unknown code yields Unspecified, which leaves
    ''' the current level in place.
    ''' </summary>
    Private Function GetSqlIsolationLevel() As IsolationLevel

        If SqlHandle.SqlIsolationLevel = String.Empty Then
            Return IsolationLevel.Unspecified
        End If
        Select Case SqlHandle.SqlIsolationLevel
            Case "CS"
                Return IsolationLevel.ReadCommitted
            Case "RL"
                Return IsolationLevel.ReadUncommitted
            Case "RR"
                Return IsolationLevel.RepeatableRead
            Case Else
                Return IsolationLevel.Unspecified
        End Select

    End Function

    Public Delegate Sub SessionErrorEventHandler(ByVal WindowsMsgArgs As SqlErrorMsgEventArgs)
    Public Shared Event SessionError As SessionErrorEventHandler

    ''' <summary>
    ''' A SessionError handler that sets ReturnValue takes over from the message box and decides
    ''' returnStatus. Otherwise the error is shown and returnStatus is left unchanged.
    ''' </summary>
    Friend Shared Sub SignalError(ByVal errorNum As Integer, ByVal errorPos As Integer, ByVal errorText As String, ByRef returnStatus As Boolean)

        Dim dErr As New SqlErrorMsgEventArgs(8277, Nothing, errorNum, errorPos)

        RaiseEvent SessionError(dErr)

        If dErr.ReturnValue Is Nothing Then
            Flat.Sal.ShowError("Error #: " & errorNum.ToString() & vbNewLine & _
                               "Error Description: " & errorText & vbNewLine & _
                               "SQL: ", "SQL Error")
        Else
            returnStatus = CBool(dErr.ReturnValue)

        End If
    End Sub

    Public Shared Sub OleDbHandleUserError(ByVal useErrException As Boolean, ByVal bReturn As Boolean, ByRef Connection As SalConnection, ByRef ex As Exception)
        OleDBHandleError(useErrException, bReturn, Connection, ex.Message, 0, 0)
    End Sub

    ''' <summary>
    ''' ex.Errors must hold at least one entry, because the first one supplies the message and
    ''' native error number.
    ''' </summary>
    Public Shared Sub OleDbHandleOleDBError(ByVal useErrException As Boolean, ByRef bReturn As Boolean, ByRef Connection As SalConnection, ByRef ex As System.Data.OleDb.OleDbException)

        If Not Connection Is Nothing Then
            Connection.StoreErrorInfo(ex.Errors)
        End If

        OleDBHandleError(useErrException, bReturn, Connection, ex.Errors.Item(0).Message, 0, ex.Errors.Item(0).NativeError)

    End Sub

    Public Shared Sub OleDBHandleError(ByVal useErrException As Boolean, ByRef bReturn As Boolean, ByRef Connection As SalConnection, ByVal sMessage As String, ByVal nErrorPos As Integer, ByVal nError As Integer)

        ' useErrException decides between throwing SalSqlException and raising SessionError or
        ' showing a message.
        If useErrException Then
            Throw New SalSqlException(Nothing, nError, sMessage)
        Else
            SignalError(nError, nErrorPos, sMessage, bReturn)
        End If
    End Sub

End Class
