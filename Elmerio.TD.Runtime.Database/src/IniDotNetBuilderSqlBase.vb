' Builds SQLBase connection definitions from the SERVERPATH lines of one sql.ini section. The text
' after "=" is split on "/", and the part after the first slash is read as a comma list of
' database names. Each name that equals the requested database (trimmed, case-insensitive) or is
' "*" adds one definition to the caller's array. The connection string points at the ini file that
' SqlIniCommon locates.
Imports System
Imports System.Collections
Imports System.IO
Imports Microsoft.Win32

Public Class IniDotNetBuilderSqlbase
		Implements IniDotNetBuilder

	#Region "Class Members"
		#Region "Member Variables"
			Dim m_ReleaseDirectory As String = String.Empty
			Dim m_IniFilePath As String = String.Empty
		#End Region
	#End Region

	#Region "Accessors"
	#End Region

	#Region "Constructors"
		Public Sub New(ByRef releaseDir As String, ByRef IniFilePath As String)
			m_ReleaseDirectory = releaseDir
			m_IniFilePath = IniFilePath
		End Sub
	#End Region

	#Region "Methods"
		Public Function GetDatabaseMatches(ByVal databaseName As String, ByVal sectionLineList As ArrayList, ByRef connections() As ConnectionDefinition) As Boolean Implements IniDotNetBuilder.GetDatabaseMatches
			Dim AddedSqlBaseConnection As Boolean = False
			For Each SectionLine As String In sectionLineList
				' The prefix test ignores case, and all other lines in the section are skipped.
				If SectionLine.ToUpper.StartsWith("SERVERPATH") Then
					SectionLine = SectionLine.Substring(SectionLine.IndexOf("=") + 1)

					Dim splitString() As String = SectionLine.Split(CChar("/"))
					' For example, "SERVERPATH=srv,dir/db1,db2" gives ["srv,dir", "db1,db2"]. At
					' least one slash is required, and only the text after the first slash is
					' searched.
					If splitString.GetUpperBound(0) > 0 Then
						Dim arrayOfServers() As String = splitString(1).Split(CChar(","))
						For Each remoteDbName As String In arrayOfServers
							' A listed name that repeats, or "*" next to a matching name, adds
							' more than one definition.
							If (remoteDbName.Trim.ToLower = databaseName.Trim.ToLower) _
							OrElse (remoteDbName.Trim = "*") Then

								Dim connectionLine As ConnectionDefinition = New ConnectionDefinition
								connectionLine.ProviderType = ProviderType.SQLBase
								connectionLine.DatabaseType = "SQLBASE"
								connectionLine.IniFileLine = SectionLine
								connectionLine.IniFileSectionLines = sectionLineList

								Dim m_iniFileInstance As SqlIniCommon = New SqlIniCommon()

								Dim backupIniFile As String = m_iniFileInstance.GetExistingIniFilename()

								' The missing-file error is thrown only when no definition has
								' been added yet in this call.
								If (AddedSqlBaseConnection = False) And String.IsNullOrEmpty(backupIniFile) Then
									Throw New Exception("Connect error: unable to create temporary SQLBase ini file. Remove sqlws32 from your COMDLL section of Sql.ini if you do not need a Sqlbase connection, or contact Elmerio Technical Support.")
								End If

								' The requested name is used, not the list entry, so a "*" match
								' still targets the database the caller asked for.
								connectionLine.ConnectionString = String.Format("InitialCatalog={0};ini={1};Isolation=RL;", databaseName, backupIniFile)

								' Grows the caller's array by one slot, so connections must
								' already be an array, even if it is empty.
								ReDim Preserve connections(connections.Count)
								connections(connections.GetUpperBound(0)) = connectionLine
								AddedSqlBaseConnection = True
							End If
						Next
					End If
				End If
			Next

			Return AddedSqlBaseConnection
		End Function

#End Region

End Class ' IniDotNetBuilderSqlbase
