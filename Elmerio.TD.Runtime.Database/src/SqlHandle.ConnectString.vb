' Resolves how a SqlHandle connects and reports row counts. FetchDBConnectString finds a
' db.ini-style file: first the DBINI value, then the DbIniFullPath app setting, then files beside
' the executable. GetINISection then collects the [win32client.dll] section, and the first usable
' comdll entry after m_comdllsToSkip picks the provider and hands off to a provider-specific fetch
' routine. BuildConnectString instead derives a string from myDatabase, curDatabase and
' curCatalog, and both paths add the OLE DB pooling setting when m_bEnablePooling is off.
' Connections are shared through dbConnections with a use count that ClearConnection lowers.
Option Explicit On
Option Strict On
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.IO
Imports System.Configuration
Imports System.Diagnostics

Imports Elmerio.TD.Runtime.SalSystem

Imports Gupta.SQLBase.Data
Imports Sybase.Data.AseClient
Imports IBM.Data.Informix

Imports Elmerio.TD.Runtime.Wcf.Provider

Partial Public Class SqlHandle

#Region " SqlHandle routines"
#End Region


#Region "Modified Rows Routine"

#Region " ResultSet Routine"
    ''' <summary>
    ''' Returns the number of rows in the Resultset for the previously executed query.
    ''' </summary>
    ''' <param name="rowCount">Contains the row count after execute.</param>
    ''' <param name="useErrException">Determines whether Sal_Err(); or Try/Catch block will be used for error handling of current call.</param>
    ''' <returns>False if the result set is null or the row count is not valid</returns>
    ''' <remarks></remarks>
    Public Function GetResultSetCount(ByRef rowCount As Elmerio.TD.Runtime.SalSystem.SalLong, ByVal useErrException As Boolean) As Boolean
        ' blnSuccess stays False unless a branch below assigns the count, so a handle outside
        ' result-set mode, or one with no DataTable, returns False and leaves rowCount untouched.
        Dim blnSuccess As Boolean = False

        Try
            'set the result to the current number of rows
            If (myConnection.ResultSetMode) Then

                ' the actual number of rows can not be returned with a cursor
                If myCurStatement.Type = SqlStatement.SQLType.GridQuery OrElse _
                    myCurStatement.Type = SqlStatement.SQLType.GridQueryMixed Then

                    ' For grid queries the stored myRowCount is handed back as is, rather than
                    ' being counted from myDataTable.
                    rowCount = myRowCount
                    blnSuccess = True
                Else
                    If Not myDataTable Is Nothing Then
                        ' Otherwise the count is the number of rows currently loaded in
                        ' myDataTable.
                        rowCount.Value = myDataTable.Rows.Count()
                        blnSuccess = True
                    End If
                End If

            End If
        Catch ex As SystemException
            ' SystemException is caught first, so only exceptions outside that hierarchy reach the
            ' branch below.
            HandleSystemException(ex)
        Catch ex As Exception
            ' With useErrException the error is raised as a SalSqlException built from Err();
            ' without it, SignalError reports it and the method returns False.
            If useErrException Then
                Throw New SalSqlException(Me, Err().Number, Err().Description)
            End If
            SignalError(Me, Err().Number, Err().Description, Nothing, lastKnownError, errorEventOff, _
                myCurStatement.SQLStatement, blnSuccess)
            SalTrace.WriteLine("SqlHandle", "GetParameter", ex.Message, TraceLevel.Error)
        End Try
        Return blnSuccess
    End Function

    ''' <summary>
    ''' This method is deprecated because it does not provide the correct
    ''' number of rows. Using a cursor is kind of signaling that you expect
    ''' a lot of data. This means that the DBMS will wait for the first item
    ''' to be available. Therefore it is kind of against the idea of a cursor.
    ''' </summary>
    ''' <param name="rowCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetResultSetCount(ByRef rowCount As Elmerio.TD.Runtime.SalSystem.SalDecimal) As Boolean
        ' Defaults useErrException to False, so failures are signalled rather than thrown.
        Return GetResultSetCount(rowCount, False)
    End Function

    Public Function GetResultSetCount(ByRef rowCount As Elmerio.TD.Runtime.SalSystem.SalDecimal, _
                                      ByVal useErrException As Boolean) As Boolean
        ' The SalLong starts at 0 and its value is copied back whatever the outcome, so a failed
        ' lookup leaves the caller's decimal at 0; for example, outside result-set mode rowCount
        ' becomes 0 and the result is False.
        Dim lngRowCount As SalLong = New SalLong(0)
        Dim flag As Boolean = Me.GetResultSetCount(lngRowCount, useErrException)
        rowCount.Value = lngRowCount.Value
        Return flag
    End Function
#End Region

    ''' <summary>
    ''' get the number of modified rows after a update, insert or delete
    ''' </summary>
    ''' <param name="numRows">modified rows</param>
    ''' <returns>True if the value could be resolved</returns>
    ''' <remarks></remarks>
    Public Function GetModifiedRows(ByRef numRows As Elmerio.TD.Runtime.SalSystem.SalLong) As Boolean
        ' All modified-row overloads ignore useErrException: they copy numModifiedRows and return
        ' True, so the value is only as current as the last statement that set that field.
        Return GetModifiedRows(numRows, False)
    End Function

    Public Function GetModifiedRows(ByRef numRows As Elmerio.TD.Runtime.SalSystem.SalLong, _
                                    ByVal useErrException As Boolean) As Boolean
        numRows.Value = numModifiedRows
        Return True
    End Function

    Public Function GetModifiedRows(ByRef numRows As Elmerio.TD.Runtime.SalSystem.SalDecimal) As Boolean
        Return GetModifiedRows(numRows, False)
    End Function

    Public Function GetModifiedRows(ByRef numRows As Elmerio.TD.Runtime.SalSystem.SalDecimal, _
                                    ByVal useErrException As Boolean) As Boolean
        numRows.Value = numModifiedRows
        Return True
    End Function

#End Region

#Region " Object Handle Statics "

    ''' <summary>
    ''' Specify if input and output parameters should be passed instead of return and out parameters
    ''' </summary>
    ''' <value>
    ''' True indicates the update and query will use the input and output version of parameters
    ''' instead of return and out values. Updates can be executed with the standard or the i/o version
    ''' of parameters, while queries must use the i/o version. To ensure backwards compatibility,
    ''' the default state is false.
    ''' </value>
    ''' <remarks></remarks>
    Friend Shared Property UseInputOutputParams() As Boolean
        Get
            ' Shared property, so setting it changes behaviour for every SqlHandle in the process,
            ' not just one instance.
            Return m_bUseInputOutputParams
        End Get
        Set(ByVal Value As Boolean)
            m_bUseInputOutputParams = Value
        End Set
    End Property

#End Region

#Region " Connection Handling"
    ''' <summary>
    ''' Obtains the database version for the current connection.
    ''' </summary>
    ''' <param name="provider">Provider of the connections to check.</param>
    ''' <returns>String containing the server version</returns>
    ''' <remarks></remarks>
    Friend Overloads Shared Function GetServerVersion(ByVal provider As ProviderType) As String
        ' Scans the shared dbConnections list and asks the first connection with a matching
        ' provider for its version. The result is an empty string when no connection uses that
        ' provider, and also when anything throws, after an error trace.
        Try
            Dim strServerVersion As String = String.Empty
            For Each connection As SalConnection In dbConnections
                If (provider = connection.DataProvider) Then
                    ' Exit For means later connections of the same provider are never queried.
                    strServerVersion = connection.dbImplementation.GetServerVersion(connection.Connection)
                    Exit For
                End If
            Next
            Return strServerVersion
        Catch ex As Exception
            SalTrace.WriteLine("SqlHandle", "GetServerVersion", ex.Message, TraceLevel.Error)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Constructs the connection string. Builds connect string appropriate for
    ''' the target database server.
    ''' </summary>
    ''' <param name="newConnectString">Empty on input, output for connect string.</param>
    ''' <remarks></remarks>
    Private Sub BuildConnectString(ByRef newConnectString As String)
        Dim dblib As String
        ' The empty name is replaced in the field itself, so later calls and RetrieveDatabaseType
        ' also see "SQLSERVER".
        If myDatabase = "" Then
            myDatabase = "SQLSERVER"
        End If
        ' Matching uses the upper-cased name, so "Informix" or "oraoledb" select the same branches
        ' as their upper-case forms. A name matching no branch leaves both provider fields as they
        ' were.
        dblib = myDatabase.ToUpper()
        If dblib = "SQLBASE_OLEDB" Then
            newConnectString = "Provider=SQLBASEOLEDB.1;"
            myDataProvider = ProviderType.SQLBase_OLEDB
            myConnection.DataProvider = ProviderType.SQLBase_OLEDB
        ElseIf dblib = "SQLBASE" Then
            ' SQLBASE, ODBC, ORACLE, DB2_STARSQL, INFORMIX and SYBASE add no Provider= prefix;
            ' only the OLE DB choices write one.
            myDataProvider = ProviderType.SQLBase
            myConnection.DataProvider = ProviderType.SQLBase
        ElseIf dblib = "ORAOLEDB" Then
            newConnectString = "Provider=OraOLEDB.Oracle;"
            myDataProvider = ProviderType.Oracle_OLEDB
            myConnection.DataProvider = ProviderType.Oracle_OLEDB
        ElseIf dblib = "SQLSERVER" Then
            newConnectString = "Provider=SQLOLEDB.1;"
            myDataProvider = ProviderType.SQLServer_OLEDB
            myConnection.DataProvider = ProviderType.SQLServer_OLEDB
        ElseIf dblib = "ODBC" Then
            myDataProvider = ProviderType.ODBC
            myConnection.DataProvider = ProviderType.ODBC
        ElseIf dblib = "ORACLE" Then
            'Post-130 provider for Oracle
            myDataProvider = ProviderType.Oracle
            myConnection.DataProvider = ProviderType.Oracle
        ElseIf dblib = "MSDAORA" Then
            newConnectString = "Provider=MSDAORA.1;"
            myDataProvider = ProviderType.MSDAORA
            myConnection.DataProvider = ProviderType.MSDAORA
        ElseIf dblib = "DB2" Then
            newConnectString = "Provider=IBMDADB2.1;"
            myDataProvider = ProviderType.DB2_OLEDB
            myConnection.DataProvider = ProviderType.DB2_OLEDB
        ElseIf dblib = "DB2_STARSQL" Then
            myDataProvider = ProviderType.DB2_STARSQL
            myConnection.DataProvider = ProviderType.DB2_STARSQL
        ElseIf dblib = "INFORMIX" Then
            myDataProvider = ProviderType.INFORMIX
            myConnection.DataProvider = ProviderType.INFORMIX
        ElseIf dblib = "SYBASE" Then
            myDataProvider = ProviderType.SYBASE
            myConnection.DataProvider = ProviderType.SYBASE
        End If

        ' Data Source is appended for every branch. For example, myDatabase "sqlserver",
        ' curDatabase "SRV1" and curCatalog "Sales" give "Provider=SQLOLEDB.1;Data
        ' Source=SRV1;Initial Catalog=Sales;". Because += is used, any text already in
        ' newConnectString stays in front.
        newConnectString += "Data Source=" & curDatabase & ";"
        ' Initial Catalog is added only for SQLSERVER, so curCatalog has no effect for any other
        ' provider.
        If myDatabase.ToUpper = "SQLSERVER" Then
            newConnectString += "Initial Catalog=" & curCatalog & ";"
        End If

        ' With pooling disabled, only the three OLE DB providers listed get the OLE DB Services
        ' setting; for any other provider the string is left alone and only a warning is traced.
        If Not m_bEnablePooling Then
            Select Case myConnection.DataProvider
                Case ProviderType.SQLServer_OLEDB, ProviderType.MSDAORA, ProviderType.Oracle_OLEDB
                    newConnectString = newConnectString & "OLE DB Services = -4;"
                Case Else
                    SalTrace.WriteLine("SqlHandle", "BuildConnectString", "DisablePooling not implemented for current DataProvider", TraceLevel.Warning)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Cleans up the connection object.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ClearConnection()
        ' Connections in dbConnections are shared between handles and counted by Uses. This handle
        ' gives up its share, and the entry leaves the list only when the count reaches zero.
        If Not myConnection Is Nothing Then
            myConnection.Uses = myConnection.Uses - 1
            If myConnection.Uses = 0 Then
                dbConnections.Remove(myConnection)
            End If

            ' The field is cleared even when other handles still use the connection, so this
            ' handle must connect again before further use.
            myConnection = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Retrieves the database type from the connection.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function RetrieveDatabaseType() As Boolean
        Try
            ' A missing connection returns False without writing a trace.
            If myConnection Is Nothing Then Return False ' We couldn't make a connection.
            ' For remote connections the provider is mapped back to the myDatabase name that
            ' BuildConnectString recognises; for example, SQLServer_OLEDB becomes "SQLSERVER".
            ' Providers without a case leave myDatabase unchanged.
            If SalConnection.UseRemoteConnections Then
                Select Case myConnection.DataProvider
                    Case ProviderType.Oracle_OLEDB
                        myDatabase = "ORAOLEDB"
                    Case ProviderType.SQLServer_OLEDB
                        myDatabase = "SQLSERVER"
                    Case ProviderType.SQLBase_OLEDB
                        myDatabase = "SQLBASE_OLEDB"
                    Case ProviderType.MSDAORA
                        myDatabase = "MSDAORA"
                    Case ProviderType.DB2_OLEDB
                        myDatabase = "DB2"
                    Case Else
                End Select
            Else
                ' For local connections, the connection's dbImplementation fills in myDatabase and
                ' myDataProvider.
                myConnection.dbImplementation.GetDatabaseType(myDatabase, myConnection, myDataProvider)
            End If
            Return True
        Catch ex As Exception
            SalTrace.WriteLine("SqlHandle", "RetrieveDatabaseType", ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only FileNotFoundException is turned into False; any other exception from FileOpen reaches
    ''' the caller.
    ''' </summary>
    Private Function OpenConnectionFile(ByVal intFileHandle As Integer, ByVal path As String) As Boolean
        Try
            FileOpen(intFileHandle, path, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
            Return True
        Catch ex As FileNotFoundException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Retrieve the connection string from the correct connection file.
    ''' </summary>
    ''' <param name="strConnectString">connection string</param>
    ''' <returns>True if successfully fetched connection string, false otherwise</returns>
    ''' <remarks>When true fetched, connection string
    ''' will be set appropriately.</remarks>
    Private Function FetchDBConnectString(ByRef strConnectString As String, ByRef retry As Boolean) _
                                                                        As Boolean
        ' A Static local in an instance method is kept per SqlHandle across calls, so the
        ' missing-file and missing-section messages appear at most once per handle. The Retry
        ' answer is the exception, since it returns before the flag is set.
        Static blnErrorShown As Boolean
        Dim blnResult As Boolean
        Dim iniFile As Integer = 0
        Try
            ' retry is reset first, so callers see True only when the user chose Retry in one of
            ' the dialogs below.
            retry = False
            ' FreeFile supplies an unused file number. All open attempts below share it, and every
            ' exit taken after a successful open closes it.
            iniFile = FreeFile()
            Dim connectionFilePath As String = DBINI

            ' The executable's folder is searched only when both the DBINI value and the
            ' DbIniFullPath setting are missing or blank.
            If connectionFilePath = String.Empty Then connectionFilePath = System.Configuration.ConfigurationManager.AppSettings("DbIniFullPath")
            If connectionFilePath Is Nothing OrElse connectionFilePath.Trim() = "" Then
                'check the bin folder for the db.ini
                ' use db.ini from application path
                Dim strApplicationPath As String = String.Empty
                Try
                    strApplicationPath = System.Windows.Forms.Application.ExecutablePath
                    ' InStrRev gives the 1-based position of the last backslash, and using it as a
                    ' length keeps that backslash: "C:\App\Prog.exe" gives 7 and so "C:\App\".
                    strApplicationPath = strApplicationPath.Substring(0, InStrRev(strApplicationPath, "\"))

                    ' OrElse stops at the first file that opens, so db.ini wins over db.txt, and
                    ' the StuffFinder path is tried only when both are absent.
                    If Not (OpenConnectionFile(iniFile, strApplicationPath & "db.ini") OrElse _
                            OpenConnectionFile(iniFile, strApplicationPath & "db.txt") OrElse _
                            OpenConnectionFile(iniFile, New Elmerio.TD.Runtime.Database.StuffFinder().GetIniFilePath())) Then
                        ' Throwing here sends the case where all three candidates are missing into
                        ' the catch below.
                        Throw New FileNotFoundException()
                    End If
                Catch ex As FileNotFoundException
                    If Not blnErrorShown Then
                        Dim result As MsgBoxResult = MsgBox("Db.ini file not found; expected in the following directory: " & vbCrLf & strApplicationPath, MsgBoxStyle.AbortRetryIgnore, "SalDatabase")
                        ' Retry returns before blnErrorShown is set, so the next attempt can show
                        ' the dialog again.
                        If result = MsgBoxResult.Retry Then
                            retry = True
                            Return False
                        ElseIf result = MsgBoxResult.Abort Then
                            ' Application.Exit only asks the message loops to end; execution
                            ' continues here, marks the error as shown and returns False.
                            System.Windows.Forms.Application.Exit()
                            retry = False
                        Else
                            retry = False
                        End If

                        blnErrorShown = True
                    End If

                    SalTrace.WriteLine("SqlHandle", "FetchDBConnectString", "Unable to open db.ini file to retrieve database settings.", TraceLevel.Info)
                    Return False
                End Try
            Else
                'check the path from the config file
                Try
                    FileOpen(iniFile, connectionFilePath, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
                Catch ex As Exception
                    ' An empty m_DBINI selects the app.config dialog, whose Retry answer sets
                    ' retry; otherwise only an error trace naming m_DBINI is written and retry
                    ' stays False. Neither branch checks blnErrorShown.
                    If m_DBINI = String.Empty Then
                        If MsgBox("Db.ini file not found at '" & connectionFilePath & "'." & vbCrLf & vbCrLf & "Please correct your app.config file. The value for the appSetting key 'DbIniFullPath' should be the full path of the file if you are using a shared db.ini file, or an empty string if you are using a local file that is located in your bin folder.", MsgBoxStyle.AbortRetryIgnore, "Invalid App.config Setting") = MsgBoxResult.Retry Then
                            retry = True
                        Else
                            retry = False
                        End If
                    Else
                        SalTrace.WriteLine("SqlHandle", "FetchDBConnectString", "Db.ini file not found at path specified via the SqlHandle.DBINI property: " & m_DBINI & ".  Please correct and try again.", TraceLevel.Error)
                    End If

                    Return False
                End Try
            End If

            Dim colLines As New Collection

            ' GetINISection rewinds the file and collects the non-comment lines of
            ' [win32client.dll]; a missing section signals error 3703 and closes the file before
            ' returning.
            If Not GetINISection(iniFile, "win32client.dll", colLines) Then
                If Not blnErrorShown Then
                    Elmerio.TD.Runtime.Flat.Sal.ShowError("WIN32CLIENT:" & vbCrLf & "WIN32CLIENT: Missing configuration file entry", "DB.INI File Error")
                    blnErrorShown = True
                End If
                SignalError(Me, 3703, "Missing configuration file entry", Nothing, lastKnownError, False, "CONNECT", blnResult)
                SalTrace.WriteLine("SqlHandle", "FetchDBConnectString", "Missing win32client.dll section from db.ini.", TraceLevel.Info)
                FileClose(iniFile)

                Return False
            End If
            'Check for no COMDLL parameters specified.
            If colLines.Count = 0 Then
                ' A header followed directly by a blank line or another header leaves the
                ' collection empty, which is signalled as error 9275.
                SignalError(Me, 9275, "No COMDLL configuration parameter specified", Nothing, lastKnownError, False, "CONNECT", blnResult)
                SalTrace.WriteLine("SqlHandle", "FetchDBConnectString", "Missing win32client.dll section from db.ini.", TraceLevel.Info)
                FileClose(iniFile)
                Return False
            End If

            ' Non-comment entries are passed over until m_comdllsToSkip is used up. For example,
            ' with a value of 1 and entries sqlws32 then sqlora32, the Oracle entry is tried
            ' first.
            Dim startDB As Integer = m_comdllsToSkip
            Dim dbCount As Integer = 0
            For Each objLine As String In colLines
                objLine = objLine.ToLower
                If Not objLine.StartsWith(";") Then
                    ' dbCount counts entries reached so far, so "dbCount < colLines.Count", which
                    ' is passed to each fetch routine, is True for every entry but the last.
                    dbCount = dbCount + 1
                    If startDB = 0 Then
                        'Here we retrieve the COMDLL variable that we need
                        'to determine exactly which connection function to call.
                        If InStr(objLine, "comdll=") <= 0 Then
                            ' The error is signalled without leaving the loop, and the line is
                            ' still parsed below.
                            SignalError(Me, 3703, "Misformed line in win32client.dll section of db.ini", Nothing, lastKnownError, False, "CONNECT", blnResult)
                        End If
                        ' InStr is 1-based, so position + 6 is the 0-based start of the value:
                        ' "comdll=sqlora32" gives 1 + 6 = 7 and therefore "sqlora32".
                        Dim dll As String = objLine.Substring(InStr(objLine, "comdll=") + 6).ToLower()
                        ' Each recognised DLL name sets myDatabase and myDataProvider before
                        ' calling its fetch routine; sqlodb32 sets only the provider and leaves
                        ' myDatabase as it was.
                        If (dll = "sqlws32") Then
                            myDatabase = "SQLBASE_OLEDB"
                            myDataProvider = ProviderType.SQLBase_OLEDB
                            ' A successful fetch ends the scan. A failed one clears the partial
                            ' string and the loop moves on, so a later comdll line acts as a
                            ' fallback.
                            If FetchSQLBaseConnectString(iniFile, curDatabase, strConnectString, dbCount < colLines.Count) Then
                                Exit For
                            Else
                                strConnectString = String.Empty
                            End If
                        ElseIf (dll = "sqlodb32") Then
                            myDataProvider = ProviderType.ODBC
                            If FetchODBCConnectString(iniFile, curDatabase, strConnectString, dbCount < colLines.Count) Then
                                Exit For
                            Else
                                strConnectString = String.Empty
                            End If
                        ElseIf (dll = "sqlsqlsvr") Then
                            myDatabase = "SQLSERVER"
                            myDataProvider = ProviderType.SQLServer_OLEDB
                            If FetchSQLServerConnectString(iniFile, curDatabase, strConnectString, dbCount < colLines.Count) Then
                                Exit For
                            Else
                                strConnectString = String.Empty
                            End If
                        ElseIf (dll = "sqlora32") Then
                            myDatabase = "ORAOLEDB"
                            myDataProvider = ProviderType.Oracle_OLEDB
                            If FetchOracleConnectString(iniFile, curDatabase, strConnectString, dbCount < colLines.Count) Then
                                Exit For
                            Else
                                strConnectString = String.Empty
                            End If
                        ElseIf dll = "oracle.dataaccess" Then
                            ' sqlora32 and oracle.dataaccess share FetchOracleConnectString and
                            ' differ only in the provider and name they record.
                            myDatabase = "ORACLE"
                            myDataProvider = ProviderType.Oracle
                            If FetchOracleConnectString(iniFile, curDatabase, strConnectString, dbCount < colLines.Count) Then
                                Exit For
                            Else
                                strConnectString = String.Empty
                            End If
                        ElseIf (dll = "informix") Then
                            ' The mixed-case names still match in BuildConnectString, which
                            ' compares upper-cased values.
                            myDatabase = "Informix"
                            myDataProvider = ProviderType.INFORMIX
                            If FetchInformixConnectString(iniFile, curDatabase, strConnectString, dbCount < colLines.Count) Then
                                Exit For
                            Else
                                strConnectString = String.Empty
                            End If
                        ElseIf (dll = "sybase") Then
                            myDatabase = "Sybase"
                            myDataProvider = ProviderType.SYBASE
                            If FetchSybaseConnectString(iniFile, curDatabase, strConnectString, dbCount < colLines.Count) Then
                                Exit For
                            Else
                                strConnectString = String.Empty
                            End If
                        Else
                            ' Unknown DLL names are only traced, and the loop continues with the
                            ' next entry.
                            SalTrace.WriteLine("SqlHandle", "FetchDBConnectString", "Unexpected comdll value read from db.ini file", TraceLevel.Warning)
                        End If
                    Else
                        ' Entries within the skip count are used up without being parsed.
                        startDB = startDB - 1
                    End If
                End If
            Next
            colLines = Nothing
            ' Every return taken after a successful open, here and in the section checks above,
            ' closes the file before leaving.
            FileClose(iniFile)

            ' Same pooling rule as BuildConnectString, but keyed on the provider chosen by the
            ' loop; if no entry matched, myDataProvider keeps its earlier value.
            If Not m_bEnablePooling Then
                Select Case myDataProvider
                    Case ProviderType.SQLServer_OLEDB, ProviderType.MSDAORA, ProviderType.Oracle_OLEDB
                        strConnectString = strConnectString & "OLE DB Services = -4;"
                    Case Else
                        SalTrace.WriteLine("SqlHandle", "FetchDBConnectString", "DisablePooling not implemented for current DataProvider", TraceLevel.Warning)
                End Select
            End If

            Return True
        Catch ex As Exception
            SalTrace.WriteLine("SqlHandle", "FetchDBConnectString", ex.Message, TraceLevel.Error)
            ' FreeFile hands out numbers from 1 upward, so a zero iniFile means no number was
            ' obtained and there is nothing to close.
            If iniFile <> 0 Then FileClose(iniFile)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' retrieve the connection parameter from the INI-file
    ''' </summary>
    ''' <param name="intInputFile">filepointer</param>
    ''' <param name="strSectionName">[win32client.dll] </param>
    ''' <param name="colLines">collection for all found lines in the ini file</param>
    ''' <returns>True if the section lies in the given file, False otherwise</returns>
    ''' <remarks></remarks>
    Private Shared Function GetINISection(ByVal intInputFile As Integer, ByVal strSectionName As String, ByRef colLines As Collection) As Boolean
        Try
            Dim SectionFound As Boolean = False

            Dim line As String
            ' File positions are 1-based, so seeking to 1 rewinds; the section can then be read
            ' whatever the handle's current position.
            FileSystem.Seek(intInputFile, 1)            '' Start at very beginning of file.
            ' Only the file line is lower-cased before comparing, so callers must pass the section
            ' name in lower case, and spaces around a header line prevent a match.
            strSectionName = "[" & strSectionName & "]"
            SectionFound = False

            'This is the first thing we must do.  Find the particular section in file
            line = LineInput(intInputFile)      '' Read line of text.
            Do Until SectionFound
                '' Process line of data here.
                If EOF(intInputFile) Then
                    ' EOF is tested before the current line is compared, so a header on the very
                    ' last line of the file counts as not found.
                    Return False
                End If
                If line.ToLower() = strSectionName Then
                    SectionFound = True
                Else
                    line = LineInput(intInputFile)      '' Read line of text.
                End If
            Loop

            ' The first line after the header is read without an EOF check.
            line = LineInput(intInputFile)	' read the first line after the section header
            SectionFound = False
            Do Until SectionFound
                ' At end of file the last line read is still kept, unless it is a comment.
                If EOF(intInputFile) Then
                    If Not line.StartsWith(";") Then
                        colLines.Add(line)
                    End If
                    SectionFound = True
                ElseIf line.StartsWith("[") OrElse line = "" Then	'ran into end of section or empty line.
                    SectionFound = True
                Else
                    If Not line.StartsWith(";") Then
                        colLines.Add(line)
                    End If
                    ' m_comdllCount grows on each read of this section and is not reset here. For
                    ' example, entries "comdll=sqlws32", ";comdll=x" and "comdll=sqlora32" collect
                    ' two lines and add 2.
                    If strSectionName = "[win32client.dll]" Then
                        If line.ToLower.StartsWith("comdll=") Then m_comdllCount += 1
                    End If
                    line = LineInput(intInputFile)
                End If
            Loop
            Return True
        Catch ex As Exception
            ' Any read error, including reading past the end, returns False, the same result as a
            ' missing section.
            SalTrace.WriteLine("SqlHandle", "GetINISection", ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    Public Shared Function SqlDbPipeSetRequestHeader(ByVal strHeaderKey As String, _
                                                     ByVal strHeaderValue As String, _
                                                     ByVal numSendSchedule As Long) As String
        ' Both DbPipe functions pass their arguments unchanged to DbPipeHeaderContainer.HeaderInfo
        ' and return its result.
        Return DbPipeHeaderContainer.HeaderInfo.SetRequestHeader(strHeaderKey, strHeaderValue, numSendSchedule)
    End Function

    Public Shared Function SqlDbPipeFetchResponseHeader(ByRef strHeader As String, _
                                                        ByRef strActor As String, _
                                                        ByRef bIsReferenceParameter As Boolean, _
                                                        ByRef bMustUnderstand As Boolean, _
                                                        ByRef strName As String, _
                                                        ByRef strNamespace As String, _
                                                        ByRef bIsRelay As Boolean) As Boolean
        Return DbPipeHeaderContainer.HeaderInfo.DbPipeFetchResponseHeader(strHeader, _
                                                                          strActor, _
                                                                          bIsReferenceParameter, _
                                                                          bMustUnderstand, _
                                                                          strName, _
                                                                          strNamespace, _
                                                                          bIsRelay)
    End Function

    ''' <summary>
    ''' GetDatabasesPerServer
    ''' </summary>
    ''' <param name="strServerName">IP-Address/DNS-adress of the server</param>
    ''' <param name="colLines">all section of the INI-file</param>
    ''' <returns>Array of available database names at the given server</returns>
    ''' <remarks></remarks>
    Private Shared Function GetDatabasesPerServer(ByVal strServerName As String, ByVal colLines As Collection) As StringArray
        Dim i As Integer
        Dim idx As Integer = -1
        ' arrRet starts empty and is extended with SetUpperBound whenever idx reaches its length,
        ' so matches land in file order from index 0.
        Dim arrRet As New StringArray()
        Try
            For i = 1 To colLines.Count
                Dim line As String = CStr(colLines.Item(i)).Trim()
                If line <> String.Empty Then
                    If SqlHandle.HasRemoteDBName(line) Then
                        'Strip it off
                        line = SqlHandle.StripRemoteDBName(line)
                        ' After the remote-name prefix is stripped, field 0 is the database and
                        ' field 1 the server. For example, "SALES, Srv1" matches strServerName
                        ' "srv1 " because both sides are trimmed and lower-cased, giving arrRet(0)
                        ' = "SALES".
                        Dim arrParts() As String = line.Split(New Char() {","c})
                        'if there is no "," the index is out of range
                        If (arrParts.Length > 1) Then
                            If (arrParts(1).ToLower().Trim() = strServerName.ToLower().Trim()) Then
                                idx += 1
                                If (idx >= arrRet.Length) Then
                                    arrRet.SetUpperBound(1, idx)
                                End If
                                arrRet(idx) = arrParts(0)
                            End If
                        End If
                    End If
                End If
            Next i
        Catch ex As Exception
            ' An exception stops the scan, but the matches found so far are still returned.
            SalTrace.WriteLine("SqlHandle", "GetDatabasesPerServer", ex.Message, TraceLevel.Error)
        End Try
        Return arrRet
    End Function

    ''' <summary>
    ''' GetDatabasesPerServerIni
    ''' </summary>
    ''' <param name="strServerName">IP-Address/DNS-adress of the server</param>
    ''' <param name="colLines">all section of the INI-file</param>
    ''' <returns>Array of available database names at the given server</returns>
    ''' <remarks></remarks>
    Private Shared Function GetDatabasesPerServerIni(ByVal strServerName As String, ByVal colLines As Collection) As SalArray(Of String)
        ' Same scan and matching as GetDatabasesPerServer, but the names are collected into a
        ' SalArray(Of String) instead of a StringArray.
        Dim i As Integer
        Dim idx As Integer = -1
        Dim arrRet As New SalArray(Of String)
        Try
            For i = 1 To colLines.Count
                Dim line As String = CStr(colLines.Item(i)).Trim()
                If line <> String.Empty Then
                    If SqlHandle.HasRemoteDBName(line) Then
                        'Strip it off
                        line = SqlHandle.StripRemoteDBName(line)
                        Dim arrParts() As String = line.Split(New Char() {","c})
                        'if there is no "," the index is out of range
                        If (arrParts.Length > 1) Then
                            If (arrParts(1).ToLower().Trim() = strServerName.ToLower().Trim()) Then
                                idx += 1
                                If (idx >= arrRet.Length) Then
                                    arrRet.SetUpperBound(1, idx)
                                End If
                                arrRet(idx) = arrParts(0)
                            End If
                        End If
                    End If
                End If
            Next i
        Catch ex As Exception
            SalTrace.WriteLine("SqlHandle", "GetDatabasesPerServerIni", ex.Message, TraceLevel.Error)
        End Try
        Return arrRet
    End Function
#End Region

End Class
