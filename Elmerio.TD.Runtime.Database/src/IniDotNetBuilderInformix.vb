Imports System
Imports System.Collections
Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' Builds Informix definitions from the INFOGTWY section.
''' </summary>
Public Class IniDotNetBuilderInformix
		Implements IniDotNetBuilder

	#Region "Class Members"
		#Region "Member Types"
		#End Region
	#End Region

	#Region "Accessors"
	#End Region

	#Region "Constructors"
	#End Region

	#Region "Methods"
		''' <summary>
		''' Every remote-database line is validated before its alias is compared. A malformed line
		''' for any alias throws, even when it is not the one requested. All lines matching the
		''' alias are appended.
		''' </summary>
		Public Function GetDatabaseMatches(ByVal databaseName As String, ByVal sectionLineList As ArrayList, ByRef connections() As ConnectionDefinition) As Boolean Implements IniDotNetBuilder.GetDatabaseMatches
			Dim AddedInformixConnection As Boolean = False
			For Each line As String In sectionLineList
				Dim lineContents As String = String.Empty
				If SqlHandle.HasRemoteDBName(line) Then
					line = SqlHandle.StripRemoteDBName(line)
					line.Trim()
					Dim splitString() As String = line.Split(CChar(","))
					If splitString.Count < 2 Then
						Throw New Exception("Error in sql.ini infogtwy section:  Not enough information in remotedbname specification.  See SqlWindows Connecting To Databases help for more details.")
					End If

					Dim remoteDbName As String = splitString(0).Trim
					Dim informixDefinition As String = splitString(1)

					Dim splitString2() As String = informixDefinition.Split(CChar(""""))
					'We should have
					' position 0 = "DATABASE"
					' position 1 = @MY_DB @my_server
					If splitString2.Count < 2 Or splitString2(0).Trim.CompareTo("DATABASE") <> 0 Then
						Throw New Exception("Error in sql.ini infogtwy section.  See SqlWindows Connecting To Databases help for more details.")
					End If

					Dim informixRemoteString As String = splitString2(1)
					Dim splitString3() As String = informixRemoteString.Split(CChar("@"))
					' delimiter is used to separate the database name (before the @ in splitString2(1) above) and the information server (after the @ following the space character
					'delimiter is used to separate the database name from the information server.
					' ie. informix definition in the conf file could look like this:
					' remotedbname=my_link,"DATABASE=@MY_DB @my_server"
					If splitString3.Count < 1 Or splitString3.Count > 2 Then
						Throw New Exception("Error in sql.ini infogtwy section.  See SqlWindows Connecting To Databases help for more details.")
					Else
						'We know that informixRemoteString should have at least 3 pieces = "databaseName @serverName -Hxxxx -Sxxxx".
						'Service, Host are optional and appear separated by a single space character.
						lineContents = "Database=" & splitString3(0).Trim() & ";"
						If splitString3.Count = 2 Then
							lineContents = lineContents & "Server=" & splitString3(1).Trim & "; "
						End If
						' Text after the closing quote is read only when there are exactly two
						' quotes. For " -Sturbo -Hhost1" this adds "Service=turbo;Host=host1;".
						' Segments shorter than two characters or starting with other letters are
						' ignored.
						If splitString2.Count = 3 Then
							'attempt to parse the Service and Host information that follows the server setting, if present.  
							'This information appears in the splitString2(2) index position
							Dim servicesAndHostStrings() As String = splitString2(2).Split(" "c, ","c, ControlChars.Tab)
							For Each serviceOrHost As String In servicesAndHostStrings
								Dim segment As String = serviceOrHost.Trim
								If segment.StartsWith("-") Then
									segment = segment.Substring(1)
								End If
								If segment.Length > 1 Then
									If segment.StartsWith("s", StringComparison.InvariantCultureIgnoreCase) Then
										' Specifies an Informix service, which maps the server name into the location of a service
										lineContents = lineContents & "Service=" & segment.Substring(1) & ";"
									ElseIf segment.StartsWith("h", StringComparison.InvariantCultureIgnoreCase) Then
										' Specifies the name of a host (system)
										lineContents = lineContents & "Host=" & segment.Substring(1) & ";"
									End If
								End If
							Next
						End If

						If Not String.IsNullOrEmpty(lineContents) Then
							If remoteDbName.Trim.ToLower = databaseName.Trim.ToLower Then
								Dim connectionLine As ConnectionDefinition = New ConnectionDefinition
								connectionLine.ProviderType = ProviderType.INFORMIX
								connectionLine.DatabaseType = "Informix"
								connectionLine.IniFileLine = line
								connectionLine.IniFileSectionLines = sectionLineList
								connectionLine.ConnectionString = lineContents

								ReDim Preserve connections(connections.Count)
								connections(connections.GetUpperBound(0)) = connectionLine

								AddedInformixConnection = True
							End If
						End If
					End If
				End If
			Next

			Return AddedInformixConnection
		End Function

		#End Region
End Class
