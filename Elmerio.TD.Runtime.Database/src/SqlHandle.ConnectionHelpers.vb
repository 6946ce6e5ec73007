Imports System
Imports System.Data
Imports System.Data.OleDb
Imports Elmerio.TD.Runtime.NumberDate
Imports Elmerio.TD.Runtime.SalSystem
Imports System.Runtime.InteropServices
Imports System.Windows.Forms


Imports Microsoft.VisualBasic
Imports System.Collections.Generic

Imports Gupta.SQLBase.Data
Imports Oracle.DataAccess.Client


Partial Public Class SqlHandle

	Public Delegate Sub SqlErrorEventHandler(ByVal WindowsMsgArgs As SqlErrorMsgEventArgs)

	''' <summary>
	''' Reads the [oragtwy] section and builds an Oracle connect string into strConnectString.
	''' Returns True when a remotedbname line matches. When no line matches, it still builds a
	''' fallback string but returns Not mustFindDB. It also refills the shared substitution list on
	''' every call.
	''' </summary>
	Private Function FetchOracleConnectString(ByVal intFileHandle As Integer, ByVal strDatabaseName As String, _
											ByRef strConnectString As String, ByVal mustFindDB As Boolean) As Boolean
		Static inSqlora32AtUsercontrolDetach As Boolean
		Dim line As String
		Try
			Dim aOraGtwy As New Collection
			Dim bResult As Boolean
			Dim errorCode As Integer
			Dim bLongError As Boolean
			bResult = GetINISection(intFileHandle, "oragtwy", aOraGtwy)
			If (Not bResult) Then
				If (Not inSqlora32AtUsercontrolDetach) Then
					Flat.Sal.ShowError("Cannot communicate with" & vbCrLf & "SQLRouter/Oracle", "sqlora32")
				End If
				' Error 401 is signalled and recorded through lastKnownError whenever the section
				' cannot be read.
				errorCode = 401
				SignalError(Me, errorCode, "Cannot connect to database", Nothing, lastKnownError, False, "CONNECT", bLongError)
				SalTrace.WriteLine("SqlHandle", "FetchOracleConnectString", "Missing oragtwy section from db.ini.", System.Diagnostics.TraceLevel.Info)

				Return False
			End If

			'section not present, use correct provider
			'Added support to use remote db with oracle/ old method.
			'Changed code to use .net oracle provider (unless legacy section is present).
			'**************************************************************************************************
			If aOraGtwy.Count = 0 Then
				' For an empty section only the Oracle OLE DB provider gets a Provider prefix. For
				' other providers the incoming strConnectString is kept and the Data Source is
				' appended to it.
				If Me.myDataProvider = ProviderType.Oracle_OLEDB Then
					strConnectString = "Provider=OraOLEDB.Oracle;"
				End If
				strConnectString &= "Data Source=" & strDatabaseName & ";"
				' With mustFindDB set this returns False, because no remotedbname line could have
				' matched.
				Return Not mustFindDB
			End If

			Dim i As Integer
			'**************************************************************************************************
			'Collect substitutions from list below. They will be processed later and injected into sql strings
			' before the statement gets executed.
			substituteList = Nothing
			' Any line containing SUBSTITUTE in any case, anywhere in the line, is collected. The
			' list is Shared, so the last section read applies to every handle. If no such line
			' exists it stays Nothing.
			For i = 1 To aOraGtwy.Count
				Dim substituteExists As Integer = InStr(CStr(aOraGtwy.Item(i)).ToUpper(), "SUBSTITUTE")
				If (substituteExists > 0) Then
					If (substituteList Is Nothing) Then
						substituteList = New Collection
						substituteList.Add(aOraGtwy.Item(i))
					Else
						substituteList.Add(aOraGtwy.Item(i))
					End If
				End If
			Next	'end FOR loop for locating substitute keyword.
			'**************************************************************************************************

			For Each line In aOraGtwy
				' Lowercasing makes the match case-insensitive. It also means the Data Source
				' taken from the line reaches the connect string in lowercase.
				line = line.ToLower()
				' A line matches when the requested database name, or "*" for any name, follows
				' directly after the prefix returned here and is followed by a comma. For a line
				' without the remotedbname key the prefix is the whole line, so that line can
				' never match.
				Dim remoteDbName = ReturnRemoteDbName(line)

				'starting with remote db name?

				If (line.ToLower().StartsWith(remoteDbName & strDatabaseName.ToLower() & ",") _
					 OrElse line.ToLower().StartsWith(remoteDbName & "*,")) Then
					'chop the db name off
					line = line.Substring(remoteDbName.Length)

					' After the prefix is removed, field 0 is the database name, field 1 the data
					' source and field 2 an optional provider name.
					Dim chars() As Char = {","c}

					'break the line into args.
					Dim lineArray() As String = line.Split(chars)

					' Only a line with exactly three fields can switch the provider. An
					' unrecognised third field is traced, and strConnectString is left as it was
					' passed in.
					If (lineArray.GetUpperBound(0) = 2) Then
						Dim provider As String = lineArray(2).Trim.ToLower()
						If provider = "oracle data provider for .net" Then
							Me.myDatabase = "ORACLE"
							Me.myDataProvider = ProviderType.Oracle
							strConnectString = String.Empty
						ElseIf provider = "ole db provider for oracle" Then
							Me.myDatabase = "MSDAORA"
							Me.myDataProvider = ProviderType.MSDAORA
							strConnectString = "Provider=MSDAORA.1;"
						ElseIf provider = "oracle provider for ole db" Then
							Me.myDatabase = "ORAOLEDB"
							Me.myDataProvider = ProviderType.Oracle_OLEDB
							strConnectString = "Provider=OraOLEDB.Oracle;"
						Else
							SalTrace.WriteLine("SqlHandle", "FetchOracleConnectString", "Unexpected value read from third arg of [oragtwy] remotedbname line", System.Diagnostics.TraceLevel.Warning)
						End If
					Else
						If Me.myDataProvider = ProviderType.Oracle_OLEDB Then
							strConnectString = "Provider=OraOLEDB.Oracle;"
						End If
					End If

					' A line with no data source field falls back to the requested database name.
					' The error dialog shows once per handle.
					If (lineArray.GetUpperBound(0) < 1) Then
						If (Not inSqlora32AtUsercontrolDetach) Then
							Flat.Sal.ShowError("sqlora32: error found in db.ini" & vbCrLf & "sqlora32: section [oragtwy]" & vbCrLf & "sqlora32: remotedbname=" & line & vbCrLf & "sqlora32: missing parameter value", "Error")
							inSqlora32AtUsercontrolDetach = True	'avoid repetitions of the same error message
						End If
						strConnectString &= "Data Source=" & strDatabaseName & ";"
					Else
						' Removing "@" makes "@srvdb" and "srvdb" give the same Data Source.
						strConnectString &= "Data Source=" & lineArray(1).Replace("@", "").Trim() & ";"
					End If
					' The first matching line wins. A "*" line placed before a specific line
					' therefore shadows it.
					Return True
				End If
			Next line

			'line starting with "remotedbname" not found in oragtwy section
			If Me.myDataProvider = ProviderType.Oracle_OLEDB Then
				' No line matched, so this takes the same fallback as an empty section.
				strConnectString = "Provider=OraOLEDB.Oracle;"
			End If
			strConnectString &= "Data Source=" & strDatabaseName & ";"
			Return Not mustFindDB
		Catch e As Exception
			' Exceptions are only traced here; no SQL error is signalled, unlike the
			' missing-section case.
			SalTrace.WriteLine("SqlHandle", "FetchOracleConnectString", e.Message, System.Diagnostics.TraceLevel.Error)
			Return False
		End Try
	End Function

	'Example: the connection string formerly used was:
	' 	RemoteDBName=ORCL01,SRVDB,:Oracle:
	'now it is as follows:
	' 	RemoteDBName=ORCL01,SRVDB,Oracle Data Provider for .net
	'Therefore given "remotedbname=ORCL01,SRVDB,Oracle Data Provider for .net"
	' This method returns: ORCL01,SRVDB,Oracle Data Provider for .net.
	' Only the first parameter is expected as remotedbname can accept together
	'  a database name as well as a variable. Example: remotedbname=ORCL01,SRVDB* or remotedbname=ORCL01,
	Public Shared Function StripRemoteDBName(ByRef line As String) As String
		' A line that does not start with the remotedbname key is returned unchanged. The ByRef
		' argument itself is not modified.
		Dim Ln As String = line
		If Not SqlHandle.HasRemoteDBName(Ln) Then
			Return Ln
		End If

		Ln.Trim()

		'Strip RemoteDBName= or squelch
		Ln = Ln.Substring(Ln.IndexOf("=") + 1)

		' Everything after the first "=" is returned, for example "remotedbname=ORCL01,SRVDB"
		' gives "ORCL01,SRVDB". With no "=" present, IndexOf gives -1, so the whole line comes
		' back trimmed.
		Return Ln.Trim()
	End Function

	''' <summary>
	''' Returns the key text up to and including the first "=", for example "RemoteDBName=ORCL01"
	''' gives "RemoteDBName=". A line that starts with the key but has no "=" gives an empty string.
	''' </summary>
	Public Shared Function ReturnRemoteDbName(ByRef Line As String) As String
		Dim Ln As String = Line

		If Not SqlHandle.HasRemoteDBName(Ln) Then
			Return Ln
		End If

		Ln.Trim()

		'Return RemoteDBName=
		Ln = Ln.Substring(0, Ln.IndexOf("=") + 1)

		Return Ln
	End Function
	Public Shared Function HasRemoteDBName(ByRef line As String) As Boolean
		line.Trim()

		' The prefix test is ordinal and case-insensitive, and the line must begin with the key
		' itself.
		Return line.StartsWith("remotedbname", StringComparison.OrdinalIgnoreCase)
	End Function

	''' <summary>
	''' hSql must hold a SQLBase command, otherwise the cast throws InvalidCastException.
	''' </summary>
	Public Function SqlExecutionPlan(hSql As SqlHandle, ByRef strPlan As String, nLength As SalDecimal) As Boolean
		Dim api As APIFunctions = New APIFunctions()

		Dim nLen As Int32

		Dim cmdSQLBase As SQLBaseCommand = CType(hSql.myCurStatement.DbCommand, SQLBaseCommand)
		cmdSQLBase.Prepare()

		nLen = nLength

		Return api.SqlExecutionPlan(Me.CurrentStatement, strPlan, nLen)
	End Function
	Private Function FetchDB2ConnectString(ByVal intFileHandle As Integer, ByVal strDatabaseName As String, _
											ByRef strConnectString As String) As Boolean

		Try
			' No INI lookup is done for DB2. The string always uses the IBMDADB2 OLE DB provider
			' with the given name as the Data Source.
			strConnectString = "Provider=IBMDADB2.1;Data Source=" & strDatabaseName & ";"
			Return True
		Catch error1 As Exception
			SalTrace.WriteLine("SqlHandle", "FetchDB2ConnectString", error1.Message, System.Diagnostics.TraceLevel.Error)
			Return False
		End Try
	End Function


	Private Function CanUseSameConnectionString(ByRef reuseConnection As PreviousConnection) As Boolean
		Try
			Dim prevConn As PreviousConnection
			Dim database, user As String
			' This is the state GetExclusiveConnection leaves before calling Connect. The
			' exclusive connection therefore looks for the same database and user as the shared
			' connection it replaces.
			If (Me.myConnection Is Nothing AndAlso Not Me.myOriginalConnection Is Nothing) Then
				database = Me.myOriginalConnection.Database
				user = Me.myOriginalConnection.User
			Else
				database = SqlHandle.curDatabase
				user = SqlHandle.curUser
			End If

			For Each prevConn In SqlHandle.ourPreviousConnections
				' Stored entries must hold upper-case, trimmed values, because only the current
				' side is normalised before comparing. The first match is returned.
				If (prevConn.myDatabase = database.ToUpper().Trim() AndAlso prevConn.myUser = user.ToUpper().Trim()) Then
					reuseConnection = prevConn
					Return True
				End If
			Next

			Return False
		Catch e As Exception
			' A Nothing database, user or connection list ends up here and is reported as no
			' reusable connection.
			SalTrace.WriteLine("SqlHandle", "CanUseSameConnectionString", e.Message, System.Diagnostics.TraceLevel.Error)
			Return False
		End Try
	End Function
	''' <summary>
	''' Each entry has the form "key=find,replacement". For example "substitute=ABC,XYZ" replaces
	''' every "ABC" in the statement with "XYZ". Entries run in list order, so later entries see
	''' earlier results.
	''' </summary>
	Private Sub ApplySubstitutions(ByRef sqlStmt As String)
		Try
			Dim equalPos As Integer
			Dim i As Integer
			Dim strArr() As String	'strings which hold the data between each comma delimiter
			Dim replaceStr As String
			Dim withStr As String

			'Example: 0,0,AD*ddd,100.
			For i = 1 To substituteList.Count
				'Split string where the commas occur.
				strArr = Split(substituteList.Item(i), ",")

				'first element is substitute keyword. Look for the equal sign.
				equalPos = InStr(strArr(0), "=")

				'0,XXXX=ddd,YYY,1
				'Get the literal string which follows the equal sign.
				replaceStr = Right(strArr(0), Len(strArr(0)) - equalPos)
				' Only the search text is trimmed; the replacement in the second field is inserted
				' exactly as written.
				replaceStr = replaceStr.Trim()
				withStr = strArr(1)

				' Replace compares case-sensitively by default. An entry without a comma throws at
				' strArr(1); replacements already made are kept and the rest are skipped.
				sqlStmt = Replace(sqlStmt, replaceStr, withStr)	'replace previous identifier with new one.
			Next
		Catch e As Exception
			' When no substitute lines were read the list is Nothing. The loop then throws, the
			' error is traced, and sqlStmt is left unchanged.
			SalTrace.WriteLine("SqlHandle", "ApplySubstitutions", e.Message, System.Diagnostics.TraceLevel.Error)
		End Try
	End Sub

	Friend Sub SetLastKnownError(newLastError As Integer)
		' Both fields are Shared, so the handle that reports an error last overwrites the record
		' for all handles.
		lastKnownError = newLastError
		handleWithError = Me
	End Sub
	''' <summary>
	''' The exclusive connection is used in Sql select statements which are not actions.
	''' </summary>
	Private Sub GetExclusiveConnection()
		' The shared connection must be saved before myConnection is cleared.
		' CanUseSameConnectionString reads myOriginalConnection only while myConnection is
		' Nothing.
		Me.myOriginalConnection = Me.myConnection
		Me.myConnection = Nothing
		Dim connected As Boolean

		If (Me.myOriginalConnection.IsSessionHandle) Then
			' A session handle gets a second session from the same key instead of a new login.
			connected = SalConnection.CreateSession(Me.myConnection, Me.myOriginalConnection.ConnectionKey, False, True)
			'to avoid collision with existing cursor.
			If (connected) Then
				Me.myConnection.Reserved = True
				Me.bHaveExclusiveConnection = True
			End If
		Else
			' If connecting fails, the flag stays False and the shared connection is put back in
			' myConnection.
			connected = Connect(False, True)
			'to avoid collision with existing cursor.
			If (connected) Then
				Me.myConnection.Reserved = True
				Me.bHaveExclusiveConnection = True
			End If
		End If
		If (Not connected) Then
			Me.myConnection = Me.myOriginalConnection
		End If
	End Sub
	''' <summary>
	''' When calling a function which was previously a statement call, this function asserts that the original connection gets closed.
	''' </summary>
	Public Sub KillExclusiveConnection()
		If (Me.bHaveExclusiveConnection) Then
			' The flag is cleared before Disconnect or FreeSession run, so any call back into this
			' method returns without doing anything.
			Me.bHaveExclusiveConnection = False	'preset to avoid recursion.

			If (Not Me.myConnection.DataReader Is Nothing) Then
				' The open reader is closed before its connection is released.
				Me.myConnection.DataReader.Close()
			End If
			' The current statement is saved here and put back after the release, so the shared
			' connection resumes with the same statement.
			Dim stmt As SqlStatement = Me.CurrentStatement
			If Me.myConnection.IsSessionHandle Then
				SalConnection.FreeSession(Me.myConnection)
			Else
				Me.Disconnect()
			End If
			Me.myConnection = Me.myOriginalConnection
			Me.myCurStatement = stmt
		End If
	End Sub

	Private Function CheckConnection() As Boolean
		If (Me.myConnection Is Nothing) Then
			DisplayException("No connection currently established")
			Return False
		End If

		If (Me.myConnection.Connection Is Nothing) Then
			DisplayException("No connection currently established")
			Return False
		End If
		' Only the Closed state is rejected; every other ConnectionState passes.
		If (Me.myConnection.Connection.State = ConnectionState.Closed) Then
			DisplayException("The database connection is currently closed")
			Return False
		End If

		Return True
	End Function


	Private Shared Sub HandleSystemException(ByVal e As SystemException)
		DisplayException(e.Message)
	End Sub

	Private Shared Sub DisplayException(ByVal msg As String)
		Dim appType As Int64
		Flat.Sal.SalIsDotNet(appType)

		' When SalIsDotNet reports TARGET_Web_Service, no dialog is shown and the message is discarded.
		If (appType <> Flat.Sal.TARGET_Web_Service) Then
			MessageBox.Show(msg, "Error", MessageBoxButtons.OK)
		End If
	End Sub

End Class
