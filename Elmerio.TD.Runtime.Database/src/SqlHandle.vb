' SqlHandle keeps the state of one database handle (its connection, current statement, result
' table and flags) and also holds process-wide connection settings in shared fields that every
' handle reads. The shared properties store the database, user, password, message sizes, timeouts
' and result-set mode, and assigning a non-empty database or user clears the shared connect-string
' override. The constructor copies the shared default timeout into the new handle and registers
' the SqlUser, SqlDatabase and SqlPassword members with SalEvaluator. ConnectDotNet builds and
' opens a SalConnection, and the column and connection-state properties read from it afterwards.
' The context and VarSetup overloads pass work to the current statement when one exists.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports Elmerio.TD.Runtime.SalSystem
Imports System.Reflection
Imports Elmerio.TD.Runtime.Wcf.Provider

Partial Public Class SqlHandle

#Region "Constants"
    ''' <summary>
    ''' Public Long codes grouped by prefix (FETCH_, DBP_, DBV_BRAND_, SQLERROR_); their numbers are
    ''' public values, so changing one changes what any comparison against it means.
    ''' </summary>
    Public Const FETCH_Delete As Long = 3
    Public Const FETCH_EOF As Long = 1
    Public Const FETCH_Ok As Long = 0
    Public Const FETCH_Update As Long = 2
    Public Const DBP_AUTOCOMMIT As Long = 1
    Public Const DBP_BRAND As Long = 2
    Public Const DBP_FETCHTHROUGH As Long = 7
    Public Const DBP_LOCKWAITTIMEOUT As Long = 5
    Public Const DBP_NOPREBUILD As Long = 8
    Public Const DBP_PRESERVE As Long = 3
    Public Const DBP_ROLLBACKONTIMEOUT As Long = 6
    Public Const DBP_TIMEOUT As Long = 9
    Public Const DBP_VERSION As Long = 4
    Public Const DBP_YIELDONSERVERCALL As Long = 2222
    Public Const DBV_BRAND_ALLBASE As Long = 10
    Public Const DBV_BRAND_APPLEDAL As Long = 22
    Public Const DBV_BRAND_AS400 As Long = 7
    Public Const DBV_BRAND_CCAMODEL20 As Long = 21
    Public Const DBV_BRAND_CINCOMSUPRA As Long = 20
    Public Const DBV_BRAND_DB2 As Long = 2
    Public Const DBV_BRAND_DBASE As Long = 17
    Public Const DBV_BRAND_EDASQL As Long = 25
    Public Const DBV_BRAND_IMBSQLDS As Long = 13
    Public Const DBV_BRAND_INFORMIX As Long = 5
    Public Const DBV_BRAND_INFORMIXONLINE As Long = 24
    Public Const DBV_BRAND_INGRES As Long = 15
    Public Const DBV_BRAND_INGRESSOPENSQL As Long = 29
    Public Const DBV_BRAND_INGRESSOPENSQLD As Long = 30
    Public Const DBV_BRAND_MSSQL As Long = 102
    Public Const DBV_BRAND_NETWARE As Long = 6
    Public Const DBV_BRAND_NOCOMMIMER As Long = 27
    Public Const DBV_BRAND_NONSTOPSQL As Long = 12
    Public Const DBV_BRAND_ODBC As Long = 31
    Public Const DBV_BRAND_ORACLE As Long = 4
    Public Const DBV_BRAND_ORACLE7 As Long = 28
    Public Const DBV_BRAND_ORACLE8 As Long = 101
    Public Const DBV_BRAND_OS2EE As Long = 3
    Public Const DBV_BRAND_RDB As Long = 11
    Public Const DBV_BRAND_RDBII As Long = 19
    Public Const DBV_BRAND_SHAREBASE As Long = 23
    Public Const DBV_BRAND_SNIDDB4 As Long = 18
    Public Const DBV_BRAND_SNISESAM As Long = 14
    Public Const DBV_BRAND_SNIUDS As Long = 26
    Public Const DBV_BRAND_SQL As Long = 1
    Public Const DBV_BRAND_SQLACCESS As Long = 16
    Public Const DBV_BRAND_SQLHOSTAPP As Long = 99
    Public Const DBV_BRAND_SYBASE As Long = 8
    Public Const DBV_BRAND_SYSTEM10 As Long = 32
    Public Const DBV_BRAND_TERADATA As Long = 9
    Public Const SQLERROR_Remedy As Long = 2
    Public Const SQLERROR_Reason As Long = 1

    ''' <summary>
    ''' Seeds ourDefaultTimeout, which the constructor copies into myTimeout, so a new handle gets
    ''' 30 unless DefaultTimeout was assigned before it was created.
    ''' </summary>
    Friend Const DEFAULT_TIMEOUT As Integer = 30
    ''' <summary>
    ''' Seeds ourDefaultOracleLongFetchSize; the OracleLongFetchSize property can replace it for the
    ''' whole process.
    ''' </summary>
    Private Const DEFAULT_ORACLE_LONGFETCHSIZE As Integer = 65000
#End Region

#Region "Private Members"
    ''' <summary>
    ''' Passed to HandleException together with lastKnownError when ConnectDotNet fails.
    ''' </summary>
    Private errorEventOff As Boolean
    ''' <summary>
    ''' Set in ConnectDotNet from the caller's SalLong type and copied onto the SalConnection.
    ''' </summary>
    Private myDataProvider As ProviderType
    Private shouldAutoCommit As Boolean
    Private shouldPreserveRecordset As Boolean
    Private sqlIsPrepared As Boolean
    Private myCurrentResultSet As Integer
    Private myTimeout As Integer
    Private myCurrentRow As Long
    Private numModifiedRows As Long
    ''' <summary>
    ''' Stays Nothing until ConnectDotNet runs; IsConnected, ColumnNames, ColumnTypes and
    ''' ConnectionString all test it first.
    ''' </summary>
    Private myConnection As SalConnection
    Private myRowCount As Integer
    ''' <summary>
    ''' Back-end name read by SqlProvider and BackEnd; the SqlProvider getter upper-cases it, so it
    ''' must hold a string before that getter is read.
    ''' </summary>
    Private myDatabase As String
    ''' <summary>
    ''' Target that VarSetup, ContextSet and ContextClear forward to; Nothing means Prepare has not
    ''' run for this handle.
    ''' </summary>
    Private myCurStatement As SqlStatement
    Private myDataTable As System.Data.DataTable
    Private myDataSet As System.Data.DataSet
    Private bHaveExclusiveConnection As Boolean
    Private myOriginalConnection As SalConnection
    Private myUseTransactions As Boolean
    Private m_comdllsToSkip As Integer
    Private m_AuthenticationException As Exception
    Private m_prevInMessageString As String
    Private m_bInMessageSet As Boolean
    Private m_prevOutMessageString As String
    Private m_bOutMessageSet As Boolean
    ''' <summary>
    ''' Written by ContextSet, reset to Nothing by ContextClear, and also exposed through
    ''' SqlContext.
    ''' </summary>
    Private m_FixedSqlContext As SalContext
    Private myReExecutingFlag As Boolean
    ''' <summary>
    ''' An instance field, so it is False in every new object and each construction runs the
    ''' registration block in New.
    ''' </summary>
    Private m_DataDictInitialized As Boolean
    Private m_PreparingResults As Boolean

#End Region

#Region "Private Properties"
    ''' <summary>
    ''' The shared fields below belong to the class, so a change made through one handle is seen by
    ''' all handles.
    ''' </summary>
    Private Shared shouldEmulate16bit As Boolean
    Private Shared immediateHandle As SqlHandle
    Private Shared m_strConnectString As String
    Private Shared substituteList As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Cleared whenever SqlDatabase or SqlUser is assigned a non-empty value.
    ''' </summary>
    Private Shared m_strConnectStringOverride As String
    Private Shared m_bUseInputOutputParams As Boolean
    Private Shared m_comdllCount As Integer
    ''' <summary>
    ''' Returned by LastError and handed to HandleException when a connect attempt fails.
    ''' </summary>
    Private Shared lastKnownError As Integer
    Private Shared handleWithError As SqlHandle
    Private Shared myLongBindInfo As LongBindData = Nothing
    Private Shared shouldUseDB_INI As Boolean = True
    Private Shared curDatabase As String = String.Empty
    Private Shared curUser As String = String.Empty
    Private Shared curPassword As String = String.Empty
    Private Shared curIsolationLevel As String = String.Empty
    ''' <summary>
    ''' Both message sizes start at -1 and change only through SqlInMessage and SqlOutMessage.
    ''' </summary>
    Private Shared curInMessageSize As Long = -1
    Private Shared curOutMessageSize As Long = -1
    Private Shared curCatalog As String = String.Empty
    Private Shared dbConnections As New SalConnectionCollection
    Friend Shared errorDescriptions As New Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Starts Null; Emulate16bit switches it between -1 and Null, and the SqlResultSet properties
    ''' read or write it directly.
    ''' </summary>
    Private Shared globalResultSetMode As SalLong = SalLong.Null
    Private Shared ourDefaultTimeout As Integer = DEFAULT_TIMEOUT
    Private Shared ourDefaultOracleLongFetchSize As Integer = DEFAULT_ORACLE_LONGFETCHSIZE
    Private Shared m_bEnablePooling As Boolean = True
    Private Shared ourPreviousConnections As New Microsoft.VisualBasic.Collection
    Private Shared m_DBINI As String = String.Empty
    Private Shared m_lastStatement As String = String.Empty

#End Region

#Region "Events"
    ''' <summary>
    ''' A shared event, so handlers attach to the class and not to a single handle.
    ''' </summary>
    Public Shared Event SqlError As SqlErrorEventHandler
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Sets per-handle defaults, then uses reflection to look up the SqlUser, SqlDatabase and
    ''' SqlPassword members and register each one found with SalEvaluator under the same name.
    ''' </summary>
    Public Sub New()
        Dim members() As MemberInfo
        Dim thisType As Type
        Dim ex As Exception

        myDataTable = New System.Data.DataTable
        myDataSet = New System.Data.DataSet
        shouldAutoCommit = False
        sqlIsPrepared = False
        ' The timeout is copied at construction, so later assignments to DefaultTimeout do not
        ' reach handles that already exist.
        myTimeout = ourDefaultTimeout
        shouldPreserveRecordset = False
        myUseTransactions = True

        If Not m_DataDictInitialized Then
            m_DataDictInitialized = True
            Try
                thisType = Me.GetType()
                ' GetMember returns an empty array for a missing name, so each registration is
                ' guarded by the length check and a missing member is skipped.
                members = thisType.GetMember("SqlUser")
                If members IsNot Nothing AndAlso members.Length > 0 Then SalEvaluator.AddGlobal("SqlUser", members(0))
                members = thisType.GetMember("SqlDatabase")
                If members IsNot Nothing AndAlso members.Length > 0 Then SalEvaluator.AddGlobal("SqlDatabase", members(0))
                members = thisType.GetMember("SqlPassword")
                If members IsNot Nothing AndAlso members.Length > 0 Then SalEvaluator.AddGlobal("SqlPassword", members(0))
            Catch e As Exception
                ex = e
                SalTrace.WriteLine("SqlHandle", "New", "Unable to initialize data dictionary for SqlUser, SqlDatabase, SqlPassword - Inner Error: " & ex.Message, TraceLevel.Error)
            End Try
        End If
    End Sub
#End Region

#Region "Public Properties"
    Public ReadOnly Property CurrentStatement() As SqlStatement
        Get
            Return myCurStatement
        End Get
    End Property

    Public Shared ReadOnly Property LongBindData() As LongBindData
        Get
            Return myLongBindInfo
        End Get
    End Property

    Public ReadOnly Property ResultSet() As System.Data.DataTable
        Get
            Return myDataTable
        End Get
    End Property

    ''' <summary>
    ''' True for any state other than Broken or Closed (for example Open, Connecting, Executing or
    ''' Fetching), and False when either the wrapper or its inner connection is Nothing.
    ''' </summary>
    Public ReadOnly Property IsConnected() As Boolean
        Get
            If myConnection Is Nothing Then
                Return False
            ElseIf myConnection.Connection Is Nothing Then
                Return False
            ElseIf myConnection.Connection.State = ConnectionState.Broken OrElse myConnection.Connection.State = ConnectionState.Closed Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Builds one name per row of the open reader's schema table, in schema order. With no reader
    ''' it returns New String(0) {}, which is a one-element array holding Nothing, so Length is 1,
    ''' not 0.
    ''' </summary>
    Public ReadOnly Property ColumnNames() As String()
        Get
            Dim result() As String
            If myConnection Is Nothing OrElse myConnection.DataReader Is Nothing Then
                result = New String(0) {}
            Else
                Dim schema As System.Data.DataTable = myConnection.DataReader.GetSchemaTable()
                Dim names As New List(Of String)
                For Each row As System.Data.DataRow In schema.Rows
                    names.Add(CStr(row("columnName")))
                Next
                result = names.ToArray()
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Same shape as ColumnNames but returns each column's .NET type full name, such as
    ''' "System.Int32", taken from the schema's DataType column; with no reader it also returns a
    ''' one-element array.
    ''' </summary>
    Public ReadOnly Property ColumnTypes() As String()
        Get
            Dim result() As String
            If myConnection Is Nothing OrElse myConnection.DataReader Is Nothing Then
                result = New String(0) {}
            Else
                Dim schema As System.Data.DataTable = myConnection.DataReader.GetSchemaTable()
                Dim types As New List(Of String)
                Dim colType As Type
                For Each row As System.Data.DataRow In schema.Rows
                    colType = CType(row("DataType"), Type)
                    types.Add(colType.FullName)
                Next
                result = types.ToArray()
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Maps the back-end name without regard to case. "SQLSERVER" reads as SQLServer_OLEDB, both
    ''' "ODBC" and "SQLSERVER_ODBC" read as ODBC, and any other text reads as Undefined.
    ''' </summary>
    Public Property SqlProvider() As ProviderType
        Get
            Select Case myDatabase.ToUpper()
                Case "SQLBASE_OLEDB"
                    Return ProviderType.SQLBase_OLEDB
                Case "SQLBASE"
                    Return ProviderType.SQLBase
                Case "SQLSERVER"
                    Return ProviderType.SQLServer_OLEDB
                Case "ORAOLEDB"
                    Return ProviderType.Oracle_OLEDB
                Case "DB2_STARSQL"
                    Return ProviderType.DB2_STARSQL
                Case "ORACLE"
                    Return ProviderType.Oracle
                Case "MSDAORA"
                    Return ProviderType.MSDAORA
                Case "DB2"
                    Return ProviderType.DB2_OLEDB
                Case "INFORMIX"
                    Return ProviderType.INFORMIX
                Case "SYBASE"
                    Return ProviderType.SYBASE
                Case "ODBC"
                    Return ProviderType.ODBC
                Case "SQLSERVER_ODBC"
                    Return ProviderType.ODBC
                Case Else
                    Return ProviderType.Undefined
            End Select
        End Get
        Set(ByVal value As ProviderType)
            Select Case value
                ' ODBC leaves myDatabase unchanged, so a handle holding "SQLSERVER_ODBC" keeps
                ' that name and still reads back as ODBC.
                Case ProviderType.ODBC
                Case ProviderType.Oracle_OLEDB
                    myDatabase = "ORAOLEDB"
                Case ProviderType.SQLBase_OLEDB
                    myDatabase = "SQLBASE_OLEDB"
                Case ProviderType.SQLBase
                    myDatabase = "SQLBASE"
                Case ProviderType.SQLServer_OLEDB
                    myDatabase = "SQLSERVER"
                Case ProviderType.Oracle
                    myDatabase = "ORACLE"
                Case ProviderType.MSDAORA
                    myDatabase = "MSDAORA"
                Case ProviderType.DB2_OLEDB
                    myDatabase = "DB2"
                Case ProviderType.DB2_STARSQL
                    myDatabase = "DB2_STARSQL"
                Case ProviderType.INFORMIX
                    myDatabase = "INFORMIX"
                Case ProviderType.SYBASE
                    myDatabase = "SYBASE"
                ' "Undefined" matches no case in the getter and so reads back as
                ' ProviderType.Undefined through Case Else.
                Case ProviderType.Undefined
                    myDatabase = "Undefined"
            End Select
        End Set
    End Property

    Friend Property UseTransactions() As Boolean
        Get
            Return myUseTransactions
        End Get
        Set(ByVal value As Boolean)
            myUseTransactions = value
        End Set
    End Property

    Friend ReadOnly Property BackEnd() As String
        Get
            Return myDatabase
        End Get
    End Property

    ''' <summary>
    ''' Returns the live connection's string, or String.Empty with a warning trace when no
    ''' connection exists. Any exception, such as a wrapper whose Connection is Nothing, is traced
    ''' at Error level and also gives String.Empty.
    ''' </summary>
    Public ReadOnly Property ConnectionString() As String
        Get
            Try
                If myConnection IsNot Nothing Then
                    Return myConnection.Connection.ConnectionString
                End If
                SalTrace.WriteLine("SqlHandle", "ConnectionString", "This SqlHandle is not currently connected to a database.", TraceLevel.Warning)
                Return String.Empty
            Catch ex As Exception
                SalTrace.WriteLine("SqlHandle", "ConnectionString", ex.Message, TraceLevel.Error)
                Return String.Empty
            End Try
        End Get
    End Property

    Public Property SqlContext() As SalContext
        Get
            Return m_FixedSqlContext
        End Get
        Set(ByVal value As SalContext)
            m_FixedSqlContext = value
        End Set
    End Property

    Public Shared Property DBINI() As String
        Get
            Return m_DBINI
        End Get
        Set(ByVal value As String)
            m_DBINI = value
        End Set
    End Property

    ''' <summary>
    ''' Null-tolerant form of IsConnected, so callers can pass a handle that may be Nothing.
    ''' </summary>
    Public Shared ReadOnly Property IsConnectedHandle(ByVal hSql As SqlHandle) As Boolean
        Get
            If hSql IsNot Nothing Then
                Return hSql.IsConnected
            Else
                Return False
            End If
        End Get
    End Property

    Public Shared ReadOnly Property LastError() As Long
        Get
            Return lastKnownError
        End Get
    End Property

    Public Shared Property SqlResultSet() As SalLong
        Get
            Return globalResultSetMode
        End Get
        Set(ByVal value As SalLong)
            globalResultSetMode = value
        End Set
    End Property

    Public Shared Property SqlResultSet_Value() As Long
        Get
            Return globalResultSetMode.Value
        End Get
        Set(ByVal value As Long)
            globalResultSetMode.Value = value
        End Set
    End Property

    Public Shared ReadOnly Property SqlResultSet_IsNull() As Boolean
        Get
            Return globalResultSetMode.IsNull
        End Get
    End Property

    ''' <summary>
    ''' Write-only. True sets the shared result-set mode to -1 and False sets it to Null, so this
    ''' setter also changes what SqlResultSet returns.
    ''' </summary>
    Public Overloads Shared WriteOnly Property Emulate16bit() As Boolean
        Set(ByVal value As Boolean)
            shouldEmulate16bit = value
            If shouldEmulate16bit Then
                globalResultSetMode.Value = -1
            Else
                globalResultSetMode.SetNull()
            End If
        End Set
    End Property

    ''' <summary>
    ''' An empty assignment leaves the connect-string override as it was; only non-empty text clears
    ''' it.
    ''' </summary>
    Public Overloads Shared Property SqlDatabase() As String
        Get
            Return curDatabase
        End Get
        Set(ByVal value As String)
            curDatabase = value
            If value <> String.Empty Then
                m_strConnectStringOverride = String.Empty
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter always returns an empty string and the setter discards its value.
    ''' </summary>
    Public Shared Property SqlConnectOptions() As String
        Get
            Return ""
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    ''' <summary>
    ''' Like SqlDatabase, only a non-empty user clears the override; SqlPassword never touches it.
    ''' </summary>
    Public Shared Property SqlUser() As String
        Get
            Return curUser
        End Get
        Set(ByVal value As String)
            curUser = value
            If value <> String.Empty Then
                m_strConnectStringOverride = String.Empty
            End If
        End Set
    End Property

    Public Shared Property SqlPassword() As String
        Get
            Return curPassword
        End Get
        Set(ByVal value As String)
            curPassword = value
        End Set
    End Property

    Public Overloads Shared Property SqlIsolationLevel() As String
        Get
            Return curIsolationLevel
        End Get
        Set(ByVal value As String)
            curIsolationLevel = value
        End Set
    End Property

    Public Shared Property SqlInMessage() As Long
        Get
            Return curInMessageSize
        End Get
        Set(ByVal value As Long)
            curInMessageSize = value
        End Set
    End Property

    Public Shared Property SqlOutMessage() As Long
        Get
            Return curOutMessageSize
        End Get
        Set(ByVal value As Long)
            curOutMessageSize = value
        End Set
    End Property

    Public Shared Property Pooling() As Boolean
        Get
            Return m_bEnablePooling
        End Get
        Set(ByVal value As Boolean)
            m_bEnablePooling = value
        End Set
    End Property

    Public Shared Property SqlCatalog() As String
        Get
            Return curCatalog
        End Get
        Set(ByVal value As String)
            curCatalog = value
        End Set
    End Property

    Public Shared Property UseDB_INI() As Boolean
        Get
            Return shouldUseDB_INI
        End Get
        Set(ByVal value As Boolean)
            shouldUseDB_INI = value
        End Set
    End Property

    Public Shared Property DefaultTimeout() As Integer
        Get
            Return ourDefaultTimeout
        End Get
        Set(ByVal value As Integer)
            ourDefaultTimeout = value
        End Set
    End Property

    Public Shared Property OracleLongFetchSize() As Integer
        Get
            Return ourDefaultOracleLongFetchSize
        End Get
        Set(ByVal value As Integer)
            ourDefaultOracleLongFetchSize = value
        End Set
    End Property

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' The overloads without a context only trace a warning and return True; the context overloads
    ''' pass useErrException as False and reach the two-argument form.
    ''' </summary>
    Public Overloads Function VarSetup() As Boolean
        SalTrace.WriteLine("SqlHandle", "VarSetup", "This overload of VarSetup does not actual change SQL Context.", TraceLevel.Warning)
        Return True
    End Function

    Public Overloads Function VarSetup(ByVal hContext As SalContext) As Boolean
        Return VarSetup(hContext, False)
    End Function

    Public Overloads Function VarSetup(ByVal useErrException As Boolean) As Boolean
        SalTrace.WriteLine("SqlHandle", "VarSetup", "This overload of VarSetup does not actual change SQL Context.", TraceLevel.Warning)
        Return True
    End Function

    ''' <summary>
    ''' Returns the statement's own VarSetup result, or False with a warning when no statement is
    ''' prepared.
    ''' </summary>
    Public Overloads Function VarSetup(ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean
        If myCurStatement IsNot Nothing Then
            Return myCurStatement.VarSetup(hContext)
        Else
            SalTrace.WriteLine("SqlHandle", "VarSetup", "Unable to perform VarSetup because Prepare has not been performed for this SqlHandle.", TraceLevel.Warning)
            Return False
        End If
    End Function

    Public Overloads Function ContextSet() As Boolean
        SalTrace.WriteLine("SqlHandle", "ContextSet", "This overload of ContextSet does not actual change SQL Context.", TraceLevel.Warning)
        Return True
    End Function

    Public Overloads Function ContextSet(ByVal hContext As SalContext) As Boolean
        Return ContextSet(hContext, False)
    End Function

    Public Overloads Function ContextSet(ByVal useErrException As Boolean) As Boolean
        SalTrace.WriteLine("SqlHandle", "ContextSet", "This overload of ContextSet does not actual change SQL Context.", TraceLevel.Warning)
        Return True
    End Function

    ''' <summary>
    ''' Stores the context on the handle even when no statement exists and returns True in that
    ''' case, unlike VarSetup, which returns False.
    ''' </summary>
    Public Overloads Function ContextSet(ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean
        Me.m_FixedSqlContext = hContext
        If myCurStatement IsNot Nothing Then
            Return myCurStatement.VarSetup(hContext)
        Else
            Return True
        End If
    End Function

    Public Overloads Function ContextClear() As Boolean
        SalTrace.WriteLine("SqlHandle", "ContextClear", "This overload of ContextClear does not actual change SQL Context.", TraceLevel.Warning)
        Return True
    End Function

    Public Overloads Function ContextClear(ByVal hContext As SalContext) As Boolean
        Return ContextClear(hContext, False)
    End Function

    Public Overloads Function ContextClear(ByVal useErrException As Boolean) As Boolean
        SalTrace.WriteLine("SqlHandle", "ContextClear", "This overload of ContextClear does not actual change SQL Context.", TraceLevel.Warning)
        Return True
    End Function

    ''' <summary>
    ''' Resets the stored context first, then forwards hContext to the statement's ContextClear when
    ''' one exists; with no statement it returns True.
    ''' </summary>
    Public Overloads Function ContextClear(ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean
        Me.m_FixedSqlContext = Nothing
        If myCurStatement IsNot Nothing Then
            Return myCurStatement.ContextClear(hContext)
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' The provider type is cast from the SalLong to ProviderType, then the SalConnection is built
    ''' outside the Try, so an exception from its constructor reaches the caller directly instead of
    ''' going through HandleException.
    ''' </summary>
    Public Function ConnectDotNet(ByVal connectionString As String, ByVal providerInvariant As String, ByVal type As SalLong, ByVal useErrException As Boolean) As Boolean

        Me.myDataProvider = CType(SalLong.ToInt(type), ProviderType)
        myConnection = New SalConnection(connectionString, providerInvariant, Me.myDataProvider)
        ' Runs after myConnection exists and before DataProvider is copied onto it, so the
        ' connection ends up with the value myDataProvider holds after this call.
        RetrieveDatabaseType()
        myConnection.DataProvider = Me.myDataProvider
        ' The connection string is assigned again on the inner connection after construction,
        ' before Open.
        myConnection.Connection.ConnectionString = connectionString

        Try
            myConnection.Open()

            ' Splits the string on ';' and keeps the first segment whose trimmed text starts with
            ' "password=" in any case. The whole untrimmed segment is stored, so " Password=x" is
            ' kept with its leading space and its key, and a "pwd=" key is not matched.
            Dim connectionArgs() As String = connectionString.Split(";"c)
            For Each arg As String In connectionArgs
                If arg.Trim().StartsWith("password=", StringComparison.OrdinalIgnoreCase) Then
                    myConnection.Password = arg
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' Any failure in Open or in the password scan goes through HandleException, and the
            ' method returns False.
            HandleException(ex, useErrException, "Connect", False, lastKnownError, errorEventOff, Me)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Both Connect overloads default the missing Boolean arguments to False and pass them on to
    ''' the two-argument overload.
    ''' </summary>
    Public Overloads Function Connect() As Boolean
        Return Connect(False, False)
    End Function

    Public Overloads Function Connect(ByVal useErrException As Boolean) As Boolean
        Return Connect(useErrException, False)
    End Function

#End Region

End Class
