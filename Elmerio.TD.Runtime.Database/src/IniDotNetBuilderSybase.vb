' Builds Sybase connection definitions from the remotedbname lines of the sybgtwy section. After
' SqlHandle strips the prefix, each line is read as comma fields: SqlWindows name, server, and
' then optional database, packet size and port. Only lines whose first field matches the requested
' name (case-insensitive) produce a definition. Every matching line is appended, so repeated names
' give several definitions.
Imports System
Imports System.Collections
Imports Microsoft.Win32

Public Class IniDotNetBuilderSybase
		Implements IniDotNetBuilder

	#Region "Class Members"
		#Region "Member Types"
		#End Region
	#End Region

	#Region "Methods"
		Public Function GetDatabaseMatches(ByVal databaseName As String, ByVal sectionLineList As ArrayList, ByRef connections() As ConnectionDefinition) As Boolean Implements IniDotNetBuilder.GetDatabaseMatches
			Dim AddedSybaseConnection As Boolean = False
			For Each line As String In sectionLineList
				If SqlHandle.HasRemoteDBName(line) Then
					line = SqlHandle.StripRemoteDBName(line)
					line.Trim()
					Dim splitString() As String = line.Split(CChar(","))
					' Lines with no comma are skipped without an error.
					If splitString.GetUpperBound(0) > 0 Then
						If splitString.Count < 2 Then
							Throw New Exception("Error in sql.ini sybgtwy section:  Not enough information in remotedbname specification.  Minimum requirements are remotedbname=<SqlWindowsDbName>,<SybaseServerName>.")
						End If

						Dim SqlWindowsDbName As String = splitString(0).Trim
						If SqlWindowsDbName.ToLower <> databaseName.ToLower Then
							Continue For
						End If

						Dim SybaseServerName As String = splitString(1).Trim
						Dim SybaseDatabase As String = String.Empty
                        Dim SybasePacketSize As String = String.Empty
                        ' Port 5000 is used unless a fifth field is given.
                        Dim SybasePort As String = "5000"

                        If splitString.Count > 2 Then
                            SybaseDatabase = splitString(2).Trim
                        End If

                        If splitString.Count > 3 Then
                            SybasePacketSize = splitString(3).Trim
                        End If

						If splitString.Count > 4 Then
							SybasePort = splitString(4).Trim
						End If

						' An empty or missing database field falls back to the SqlWindows name.
						' For example, "mydb,SRV,,512" uses database mydb.
						If SybaseDatabase.Length = 0 Then
							SybaseDatabase = SqlWindowsDbName
						End If

						Dim connectionLine As ConnectionDefinition = New ConnectionDefinition
						connectionLine.ProviderType = ProviderType.SYBASE
						connectionLine.DatabaseType = "Sybase"
						connectionLine.IniFileLine = line
						connectionLine.IniFileSectionLines = sectionLineList
						' For example, "mydb,SRV1,sales,512,6000" gives "Data
						' Source='SRV1';Database=sales;Port=6000;PacketSize=512;". A line of just
						' "mydb,SRV1" gives "Data Source='SRV1';Database=mydb;Port=5000;".
						connectionLine.ConnectionString = "Data Source='" & SybaseServerName & "';Database=" & SybaseDatabase & ";Port=" & SybasePort & ";"

						If SybasePacketSize.Length > 0 Then
							connectionLine.ConnectionString = connectionLine.ConnectionString & "PacketSize=" & SybasePacketSize & ";"
						End If

                        ' Grows the caller's array by one and stores the new definition in the
                        ' last slot.
                        ReDim Preserve connections(connections.Count)
                        connections(connections.GetUpperBound(0)) = connectionLine
						AddedSybaseConnection = True
					End If
				End If
			Next

			Return AddedSybaseConnection
		End Function

		#End Region
End Class
