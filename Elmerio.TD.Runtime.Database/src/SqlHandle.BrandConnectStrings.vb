' Builds driver-specific connection strings for a named database by reading one section of a
' db.ini-style configuration file, which the caller has opened and passes in as a file handle.
' Each fetcher loads its section through GetINISection and reports problems through SignalError,
' which takes the shared lastKnownError. Except for the ODBC fetcher, each one also rebuilds the
' shared substituteList field from that section. All of them share the same result rule: True when
' a matching entry produced the string, and Not mustFindDB when the section or entry is missing.
' The SQLBase fetcher can also change myDatabase and myDataProvider, depending on the driver named
' in the matching serverpath line.
Option Strict On
Option Explicit On
Option Compare Binary

Imports Elmerio.TD.Runtime.SalSystem
Imports System.Diagnostics
Imports Elmerio.TD.Runtime.Flat
Imports System.Runtime.InteropServices
Imports System.Configuration
Imports System.Reflection
Imports System.ComponentModel.Design


Partial Public Class SqlHandle


#Region " Private Methods "
   ''' <summary>
   ''' Looks up strDatabaseName in the sqlgtwy section and, on a match, replaces strConnectString
   ''' with an SQLOLEDB string. A line whose remainder has no comma returns False whatever
   ''' mustFindDB says.
   ''' </summary>
   Private Function FetchSQLServerConnectString(ByVal intFileHandle As Integer, ByVal strDatabaseName As String, ByRef strConnectString As String, ByVal mustFindDB As Boolean) As Boolean
      Try
         Dim generalList As New Collection
         If GetINISection(intFileHandle, "sqlgtwy", generalList) = False Then
            SignalError(Me, 3703, "Missing sqlgtwy section from db.ini.", Nothing, lastKnownError, False, "CONNECT", False)
            ' When mustFindDB is False, a missing or empty section still reports success.
            ' strConnectString is then left exactly as the caller passed it in.
            Return (Not mustFindDB)
         End If
         If generalList.Count = 0 Then
            SignalError(Me, 3703, "Empty sqlgtwy section in db.ini.", Nothing, lastKnownError, False, "CONNECT", False)
            Return (Not mustFindDB)
         End If
         ' The field is cleared before scanning, so after this call it holds only this section's
         ' lines containing SUBSTITUTE in any case. If there are none, it stays Nothing.
         substituteList = Nothing
         For i As Integer = 1 To generalList.Count
            Dim slot As Integer = InStr(CStr(generalList.Item(i)).ToUpper, "SUBSTITUTE")
            If slot > 0 Then
               If substituteList Is Nothing Then
                  substituteList = New Collection
                  substituteList.Add(generalList.Item(i))
               Else
                  substituteList.Add(generalList.Item(i))
               End If
            End If
         Next i
         ' Lines are tried in file order and the first match returns. A wildcard line placed above
         ' a named line therefore wins over it.
         For Each strTemp As String In generalList

            'DataSource can be both Server name and Path to Data Files ex: inet(servername,portnum)/data/demo.db
            Dim dbPath As String
            Dim dbServer As String
            Dim remoteDbPrefix As String = ReturnRemoteDbName(strTemp)

            ' The database name is matched case-insensitively, and only a whole name followed by a
            ' comma counts. With name "demo", a line of prefix + "demos,..." does not match.
            If (strTemp.ToLower.StartsWith(remoteDbPrefix + strDatabaseName.ToLower + ",")) OrElse (strTemp.ToLower.StartsWith(remoteDbPrefix + "*,")) Then
               If strTemp.ToLower.StartsWith(remoteDbPrefix + "*,") Then
                  ' The skip length is the prefix plus the two characters "*,"; the named branch
                  ' skips the prefix, the name and its comma. With prefix P and name "demo", the
                  ' line P + "demo,srv1,sales" leaves "srv1,sales".
                  strTemp = strTemp.Substring(remoteDbPrefix.Length + 2)
               Else
                  strTemp = strTemp.Substring(remoteDbPrefix.Length + strDatabaseName.Length + 1)
               End If
               ' The remainder must hold a server and a catalog separated by a comma. Without that
               ' comma, the server and catalog cannot be split.
               If InStr(strTemp, ",") <= 0 Then
                  SignalError(Me, 3703, "Misformed remotedbname line in sqlgtwdy section of db.ini", Nothing, lastKnownError, False, "CONNECT", False)
                  Return False
               End If
               ' Only the first comma splits the remainder, so any later commas stay in the
               ' catalog. "srv1,sales" gives Data Source=srv1 and Initial Catalog=sales.
               dbServer = Left(strTemp, InStr(strTemp, ",") - 1)
               dbPath = Mid(strTemp, InStr(strTemp, ",") + 1)

               ' This assignment discards anything the caller already had in strConnectString. The
               ' Informix and Sybase fetchers append instead.
               strConnectString = "Provider=SQLOLEDB.1;"
               strConnectString = strConnectString + "Data Source=" + dbServer + ";"
               strConnectString = strConnectString + "Initial Catalog=" + dbPath + ";"
               Return True
            End If

         Next
         SignalError(Me, 3703, "Unable to find remotedbname " + strDatabaseName + " in sqlgtwy section of db.ini", Nothing, lastKnownError, False, "CONNECT", False)
         Return (Not mustFindDB)
      Catch e As Exception
         SalTrace.WriteLine("SqlHandle", "FetchSQLServerConnectString", e.Message, TraceLevel.Error)
         ' Any exception becomes a plain False after tracing, regardless of mustFindDB.
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Appends a "dsn=...;" clause, chosen from the odbcrtr section, to strConnectString. When the
   ''' alias has no explicit mapping, the alias name itself is used as the DSN.
   ''' </summary>
   Private Function FetchODBCConnectString(ByVal intFileHandle As Integer, ByVal strDatabaseName As String, ByRef strConnectString As String, ByVal mustFindDB As Boolean) As Boolean
      ' A Static local in an instance method belongs to each SqlHandle instance, so the dialog
      ' appears at most once per instance.
      Static showAlert As Boolean
      Try
         Dim generalList As New Collection
         If GetINISection(intFileHandle, "odbcrtr", generalList) = False Then
            ' The dialog is shown only the first time, but error 401 and the trace are raised on
            ' every call that misses the section.
            If showAlert = False Then
               Sal.ShowError("Cannot communicate with" + ControlChars.CrLf + "SQLRouter/ODBC", "sqlodb32")
               showAlert = True
            End If
            SignalError(Me, 401, "Cannot open database", Nothing, lastKnownError, False, "CONNECT", False)
            SalTrace.WriteLine("SqlHandle", "FetchODBCConnectString", "Missing odbcrtr section from DB.INI", TraceLevel.Info)
            Return (Not mustFindDB)
         End If
         ' An empty section still yields a DSN equal to the alias. It returns False when
         ' mustFindDB is True, even though the string was extended.
         If generalList.Count = 0 Then
            strConnectString = strConnectString + "dsn=" + strDatabaseName + ";"
            Return (Not mustFindDB)
         End If
         'Section should be DSN, UID, PW, DBQ, DBMS, DSNNAME.  Only DSN is required.
         'In fact, only the DSN parameter is used - to identify a section in the ODBC.INI file.
         ' the ODBC.INI file will contain all of the information necessary to successfully
         ' connect to the database on the server.
         Dim remoteDbPrefix As String
         ' This fetcher does not touch substituteList, so it keeps whatever an earlier fetcher
         ' left there.
         For Each strTemp As String In generalList
            ' The whole line is lowercased before the prefix is derived. Any DSN read from it is
            ' therefore lowercase too.
            strTemp = strTemp.ToLower
            remoteDbPrefix = ReturnRemoteDbName(strTemp)
            If (strTemp.ToLower.StartsWith(remoteDbPrefix + strDatabaseName.ToLower + ",")) OrElse (strTemp.ToLower.StartsWith(remoteDbPrefix + "*,")) Then
               If strTemp.ToLower.StartsWith(remoteDbPrefix + "*,") Then
                  ' Both branches keep the comma after the name. With P + "demo,dsn=salesdsn", the
                  ' named branch leaves ",dsn=salesdsn" and the wildcard P + "*,dsn=x" leaves
                  ' ",dsn=x".
                  strTemp = strTemp.Substring(remoteDbPrefix.Length + 1)
               Else
                  strTemp = strTemp.Substring(remoteDbPrefix.Length + strDatabaseName.Length)
               End If
               ' Only the exact text ",dsn=" right after the name selects an explicit DSN. Any
               ' other remainder, including a bare comma, falls back to the alias.
               If Not strTemp.StartsWith(",dsn=") Then
                  ' Produce a data source name based on the alias name
                  strConnectString = strConnectString + "dsn=" + strDatabaseName + ";"
               Else
                  ' Substring(5) drops ",dsn=" and keeps the rest of the line, so ",dsn=salesdsn"
                  ' gives "dsn=salesdsn;".
                  Dim name As String = strTemp.Substring(5)
                  strConnectString = strConnectString + "dsn=" + name + ";"
               End If
               Return True
            End If

         Next
         ' Produce a default Connection String 
         strConnectString = strConnectString + "dsn=" + strDatabaseName + ";"
         ' A default DSN was appended above, but the result still follows mustFindDB. The caller
         ' receives a usable string together with False when mustFindDB is True.
         Return (Not mustFindDB)
      Catch e As Exception
         SalTrace.WriteLine("SqlHandle", "FetchODBCConnectString", e.Message, TraceLevel.Error)
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Walks the serverpath lines of the win32client.ws32 section to find one that lists
   ''' strDatabaseName or "*". The optional third slash-separated field picks the provider.
   ''' </summary>
   Private Function FetchSQLBaseConnectString(ByVal intFileHandle As Integer, ByVal strDatabaseName As String, ByRef strConnectString As String, ByVal mustFindDB As Boolean) As Boolean
      Try
         Dim generalList As New Collection
         If GetINISection(intFileHandle, "win32client.ws32", generalList) = False Then
            SignalError(Me, 3703, "Missing configuration file entry", Nothing, lastKnownError, False, "CONNECT", False)
            SalTrace.WriteLine("SqlHandle", "FetchSQLBaseConnectString", "Missing win32client.ws32 section from db.ini.", TraceLevel.Info)
            Return (Not mustFindDB)
         End If
         ' An empty section shows a dialog and raises 9282, while a missing section only raises
         ' 3703 and traces.
         If generalList.Count = 0 Then
            Sal.ShowError("No SERVERPATH has been specified in the DB.INI file. At least one SERVERPATH is required.", "SQLWS32")
            SignalError(Me, 9282, "General error", Nothing, lastKnownError, False, "CONNECT", False)
            SalTrace.WriteLine("SqlHandle", "FetchSQLBaseConnectString", "Empty win32client.ws32 section in db.ini.", TraceLevel.Info)
            Return (Not mustFindDB)
         End If
         ' This rebuilds the shared substitute list from this section, the same way the gateway
         ' fetchers do.
         substituteList = Nothing
         For i As Integer = 1 To generalList.Count
            Dim slot As Integer = InStr(CStr(generalList.Item(i)).ToUpper, "SUBSTITUTE")
            If slot > 0 Then
               If substituteList Is Nothing Then
                  substituteList = New Collection
                  substituteList.Add(generalList.Item(i))
               Else
                  substituteList.Add(generalList.Item(i))
               End If
            End If
         Next i

         ' blnFoundConnection stops the outer scan after the first matching serverpath line.
         ' foundServerpath separates "no serverpath at all" from "no line lists this database".
         Dim blnFoundConnection As Boolean
         blnFoundConnection = False
         Dim foundServerpath As Boolean
         foundServerpath = False

         ' The inner Exit For statements leave only the name loop. This check at the top of the
         ' next outer pass is what ends the section scan.
         For Each strTemp As String In generalList
            If blnFoundConnection Then
               Exit For
            End If
                  strTemp = strTemp.ToLower
                  ' Lines starting with a semicolon are comments and are skipped, as is any line
                  ' that does not begin with serverpath=.
                  If Not strTemp.StartsWith(";") Then
                     If strTemp.ToLower.StartsWith("serverpath=") Then
                        foundServerpath = True
                        strTemp = strTemp.Substring("serverpath=".Length)
                        ' The value is split on "/" into server, name list and optional driver.
                        ' "srv1/demo,test/ole db provider for sqlbase" gives three parts, and a
                        ' line without a "/" is ignored.
                        Dim mainParts As String() = strTemp.Split("/"c)
                        If mainParts.GetUpperBound(0) > 0 Then
                           Dim listOfRemoteNames As String() = mainParts(1).Split(","c)
                           For Each s As String In listOfRemoteNames
                              ' Names are compared trimmed and case-insensitively, so " Test " in
                              ' the list matches the database "test". A "*" entry matches any
                              ' database.
                              If s.Trim.ToLower = strDatabaseName.Trim.ToLower OrElse s.Trim = "*" Then
                                 blnFoundConnection = True
                                 ' With no driver field, the code falls through to the SQLBase OLE
                                 ' DB default below.
                                 If mainParts.GetUpperBound(0) > 1 Then
                                    Dim driverName = mainParts(2).Trim.ToLower
                                    'get the type of Protocal to use
                                    If driverName = "ibm db2 ole db driver" Then
                                       ' Only the DB2 and .NET driver branches change myDatabase
                                       ' and myDataProvider; the other branches leave them as they
                                       ' were. Here Data Source is the server part, lowercased
                                       ' along with the line.
                                       myDatabase = "DB2"
                                       myDataProvider = ProviderType.DB2_OLEDB
                                       strConnectString = strConnectString + "Provider=IBMDADB2.1;"
                                       strConnectString = strConnectString + "Data Source=" + mainParts(0) + ";" 'server/dbname"
                                       Exit For
                                    ElseIf driverName = "sqlbase .net data provider" Then
                                       Me.myDatabase = "SQLBASE"
                                       Me.myDataProvider = ProviderType.SQLBase
                                       ' The .NET provider needs an ini file path in its
                                       ' connection string. If none is returned, the method gives
                                       ' up with Not mustFindDB and leaves strConnectString
                                       ' untouched.
                                       Dim tempFile = (New SqlIniCommon()).GetExistingIniFilename
                                       If String.IsNullOrEmpty(tempFile) Then
                                          SalTrace.WriteLine("SqlHandle", "FetchSQLBaseConnectString", "Could not create DOT.NET Data Provider Temporary File", TraceLevel.Info)
                                          Return (Not mustFindDB)
                                       End If
                                       ' Unlike the other branches, this one replaces
                                       ' strConnectString instead of appending to it. It uses the
                                       ' alias exactly as passed, not lowercased.
                                       strConnectString = "DataSource=" + strDatabaseName + ";" + "ini=" + tempFile + ";"
                                    ElseIf driverName = "ole db provider for sqlbase" Then
                                       strConnectString = strConnectString + "Provider=SQLBASEOLEDB.1;"
                                       strConnectString = strConnectString + "Data Source=" + strDatabaseName + ";"
                                       Exit For
                                    Else
                                       ' default our provider to SqlBaseOleDben v9.5.0
                                       SalTrace.WriteLine("SqlHandle", "FetchSqlBaseConnectString", "Unexpected third /arg in serverpath line of db.ini", TraceLevel.Warning)
                                       strConnectString = strConnectString + "Provider=SQLBASEOLEDB.1;"
                                       strConnectString = strConnectString + "Data Source=" + strDatabaseName + ";"
                                    End If
                                 Else
                                    ' default our provider to SqlBaseOleDb v9.5.0, 
                                    strConnectString = strConnectString + "Provider=SQLBASEOLEDB.1;"
                                    strConnectString = strConnectString + "Data Source=" + strDatabaseName + ";"
                                 End If
                                 ' This ends the name loop for the branches that did not exit on
                                 ' their own, including the .NET and unrecognised-driver cases.
                                 Exit For
                              End If
                           Next
                        End If
                     End If
                  End If
            Next
            ' Serverpath lines that exist but never list the database skip this block. They go on
            ' to the default and the mustFindDB result below.
            If Not foundServerpath Then
               Sal.ShowError("No SERVERPATH has been specified in the DB.INI file. At least one SERVERPATH is required.", "SQLWS32")
               SignalError(Me, 9282, "General error", Nothing, lastKnownError, False, "CONNECT", False)
               SalTrace.WriteLine("SqlHandle", "FetchSQLBaseConnectString", "Empty win32client.ws32 section in db.ini.", TraceLevel.Info)
               Return (Not mustFindDB)
            End If

            ' Because of this default, an unmatched database still leaves an SQLBase OLE DB string
            ' when the caller passed an empty one. A non-empty incoming string is left as it was.
            If strConnectString = String.Empty Then
               ' default our provider to SqlBaseOleDb v9.5.0
               strConnectString = strConnectString + "Provider=SQLBASEOLEDB.1;"
               strConnectString = strConnectString + "Data Source=" + strDatabaseName + ";"
            End If

            ' Only a matched serverpath line gives an unconditional True.
            If blnFoundConnection Then
               Return True
            End If

            Return (Not mustFindDB)
      Catch e As Exception
         SalTrace.WriteLine("SqlHandle", "FetchSQLBaseConnectString", e.Message, TraceLevel.Error)
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Works like the SQL Server fetcher on the ifxgtwy section, but appends Host and Database
   ''' clauses instead of replacing the string.
   ''' </summary>
   Private Function FetchInformixConnectString(ByVal intFileHandle As Integer, ByVal strDatabaseName As String, ByRef strConnectString As String, ByVal mustFindDB As Boolean) As Boolean
      Try
         Dim generalList As New Collection
         If GetINISection(intFileHandle, "ifxgtwy", generalList) = False Then
            SignalError(Me, 3703, "Missing ifxgtwy section from db.ini.", Nothing, lastKnownError, False, "CONNECT", False)
            Return (Not mustFindDB)
         End If
         If generalList.Count = 0 Then
            SignalError(Me, 3703, "Empty ifxgtwy section in db.ini.", Nothing, lastKnownError, False, "CONNECT", False)
            Return (Not mustFindDB)
         End If
         substituteList = Nothing
         For i As Integer = 1 To generalList.Count
            Dim slot As Integer = InStr(CStr(generalList.Item(i)).ToUpper, "SUBSTITUTE")
            If slot > 0 Then
               If substituteList Is Nothing Then
                  substituteList = New Collection
                  substituteList.Add(generalList.Item(i))
               Else
                  substituteList.Add(generalList.Item(i))
               End If
            End If
         Next i

         ' The first matching line wins, and a remainder without a comma returns False no matter
         ' what mustFindDB is.
         For Each strTemp As String In generalList

            'DataSource can be both Server name and Path to Data Files ex: inet(servername,portnum)/data/demo.db
            Dim dbPath As String
            Dim dbServer As String
            Dim remoteDbPrefix As String = ReturnRemoteDbName(strTemp)

            If (strTemp.ToLower.StartsWith(remoteDbPrefix + strDatabaseName.ToLower + ",")) OrElse (strTemp.ToLower.StartsWith(remoteDbPrefix + "*,")) Then
               If strTemp.ToLower.StartsWith(remoteDbPrefix + "*,") Then
                  strTemp = strTemp.Substring(remoteDbPrefix.Length + 2)
               Else
                  strTemp = strTemp.Substring(remoteDbPrefix.Length + strDatabaseName.Length + 1)
               End If
               If InStr(strTemp, ",") <= 0 Then
                  SignalError(Me, 3703, "Misformed remotedbname line in ifxgtwy section of db.ini", Nothing, lastKnownError, False, "CONNECT", False)
                  Return False
               End If
               dbServer = Left(strTemp, InStr(strTemp, ",") - 1)
               dbPath = Mid(strTemp, InStr(strTemp, ",") + 1)

               ' Given the remainder "ifxsrv,stores", this appends Host=ifxsrv;Database=stores; to
               ' whatever the caller passed in.
               strConnectString = strConnectString + "Host=" + dbServer + ";"
               strConnectString = strConnectString + "Database=" + dbPath + ";"
                  Return True
               End If

         Next

         SignalError(Me, 3703, "Unable to find remotedbname " + strDatabaseName + " in ifxgtwy section of db.ini", Nothing, lastKnownError, False, "CONNECT", False)
         Return (Not mustFindDB)
      Catch e As Exception
         SalTrace.WriteLine("SqlHandle", "FetchInformixConnectString", e.Message, TraceLevel.Error)
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Uses the same first-match lookup as the SQL Server and Informix fetchers, but on the sybgtwy
   ''' section. The server and database are appended as Data Source and Database clauses.
   ''' </summary>
   Private Function FetchSybaseConnectString(ByVal intFileHandle As Integer, ByVal strDatabaseName As String, ByRef strConnectString As String, ByVal mustFindDB As Boolean) As Boolean
      Try
         Dim generalList As New Collection
         If GetINISection(intFileHandle, "sybgtwy", generalList) = False Then
            SignalError(Me, 3703, "Missing sybgtwy section from db.ini.", Nothing, lastKnownError, False, "CONNECT", False)
            Return (Not mustFindDB)
         End If
         If generalList.Count = 0 Then
            SignalError(Me, 3703, "Empty sybgtwy section in db.ini.", Nothing, lastKnownError, False, "CONNECT", False)
            Return (Not mustFindDB)
         End If
         substituteList = Nothing
         For i As Integer = 1 To generalList.Count
            Dim slot As Integer = InStr(CStr(generalList.Item(i)).ToUpper, "SUBSTITUTE")
            If slot > 0 Then
               If substituteList Is Nothing Then
                  substituteList = New Collection
                  substituteList.Add(generalList.Item(i))
               Else
                  substituteList.Add(generalList.Item(i))
               End If
            End If
         Next i

         For Each strTemp As String In generalList

            'DataSource can be both Server name and Path to Data Files ex: inet(servername,portnum)/data/demo.db
            Dim dbPath As String
            Dim dbServer As String
            Dim remoteDbPrefix As String = ReturnRemoteDbName(strTemp)

            If (strTemp.ToLower.StartsWith(remoteDbPrefix + strDatabaseName.ToLower + ",")) OrElse (strTemp.ToLower.StartsWith(remoteDbPrefix + "*,")) Then
               If strTemp.ToLower.StartsWith(remoteDbPrefix + "*,") Then
                  strTemp = strTemp.Substring(remoteDbPrefix.Length + 2)
               Else
                  strTemp = strTemp.Substring(remoteDbPrefix.Length + strDatabaseName.Length + 1)
               End If
               If InStr(strTemp, ",") <= 0 Then
                  SignalError(Me, 3703, "Misformed remotedbname line in sqlgtwdy section of db.ini", Nothing, lastKnownError, False, "CONNECT", False)
                  Return False
               End If
               dbServer = Left(strTemp, InStr(strTemp, ",") - 1)
               dbPath = Mid(strTemp, InStr(strTemp, ",") + 1)

               ' Appending keeps any prefix the caller supplied. Given the remainder
               ' "sybsrv,pubs", this adds Data Source=sybsrv;Database=pubs;.
               strConnectString = strConnectString + "Data Source=" + dbServer + ";"
               strConnectString = strConnectString + "Database=" + dbPath + ";"
               Return True
            End If

         Next
         SignalError(Me, 3703, "Unable to find remotedbname " + strDatabaseName + " in sybgtwy section of db.ini", Nothing, lastKnownError, False, "CONNECT", False)
         Return (Not mustFindDB)
      Catch e As Exception
         SalTrace.WriteLine("SqlHandle", "FetchSybaseConnectString", e.Message, TraceLevel.Error)
         Return False
      End Try
   End Function
#End Region


End Class
