Imports System
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.IO

#Region "Documentation"
	'******************************************************************************************************
	'	SqlIniConnectionBuilder.vb:
	'	Date of Origin:	October 14,2004
	'
	'	Purpose:	Connection strings created by this class are sufficient for all known SQLBase running
	'			configurations with the following assumptions:
	'			-->tcpip with no sql.ini Services OR
	'			-->If Sql.ini Services and using Win32Client.ws32 which is used without dbdefaults
	'			.`.versionfile setting and a Win32Client.dll keyword in the Services section and
	'			the Win32Client.ws32 section.
	'	(Note that 1.9x applications had a .versionfile setting in the [dbdefaults] win 16bit section of sql.ini.
	'			Runners will be configured on sqlbase 32-bit through win32client.ws32. The resultant connection string
	'			for the sqlbase ws32 communication layer uses "services" and 'versionfile' arguments from sql.ini and
	'			are applied to the connection string.
	'******************************************************************************************************
#End Region

''' <summary>
''' Builds connection definitions for one database alias from sql.ini. It parses the file into
''' sections, picks the gateway sections named by COMDLL entries, and hands each of those sections
''' to that gateway's builder.
''' </summary>
Friend Class SqlIniConnectionBuilder
	Implements IConnectionBuilder

	' The code for the sql.ini message queue is currently being used to generate OLEDB dotnet connection strings
	' for sqlbase, oracle, informix, sybase, ODBC
	#Region "Class Members"

		#Region "Member Types"
			' 0	'WIN32CLIENT
			' 1	'win32client.dll
			' 2	'win32client.ws32
			' 3	'DBDEFAULT
			' 4	'ODBCRTR
			' 5	'INFOGTWY
			' 6	'ODBCRTR
			' 7	'SYBGTWY
			' 8	'ORAGTWY

		#Region "Existing Sql.Ini Types"
		#End Region

		#End Region

		#Region "Member Variables"
			Private sectionNames() As String = New String() {"WIN32CLIENT", "WIN32CLIENT.DLL", "WIN32CLIENT.WS32", "DBDEFAULT", "ODBCRTR", "INFOGTWY", "ODBCRTR", "SYBGTWY", "ORAGTWY"}

			' 0	'WIN32CLIENT
			' 1	'win32client.dll
			' 2	'win32client.ws32
			' 3	'DBDEFAULT
			' 4	'ODBCRTR
			' 5	'INFOGTWY
			' 6	'ODBCRTR
			' 7	'SYBGTWY
			' 8	'ORAGTWY

			Private m_sqlDatabase As String
			Private m_sqlUser As String
			Private m_sqlPassword As String

			Dim m_tdReleaseDir As String
			Dim m_IniFilePath As String
		#End Region

	#End Region

	#Region "Accessors"
	#End Region

	#Region "Constructors"
		''' <summary>
		''' SqlDatabase must hold a non-blank name, or this throws. A non-empty release directory
		''' gets a trailing backslash, so "C:\td" becomes "C:\td\". An empty one stays empty.
		''' </summary>
		Public Sub New(ByVal SqlDatabase As String, ByVal SqlUser As String, ByVal SqlPassword As String, ByVal tdReleaseDir As String, ByVal tdIniFilePath As String)
			If SqlDatabase.Trim = String.Empty Then
				Throw New Exception("Cannot create a sql.ini based connection from a blank SqlDatabase setting.  A database name is required.")
			End If

			m_sqlDatabase = SqlDatabase
			m_sqlUser = SqlUser
			m_sqlPassword = SqlPassword

			m_tdReleaseDir = tdReleaseDir
			m_IniFilePath = tdIniFilePath

			If m_tdReleaseDir <> String.Empty And Not m_tdReleaseDir.EndsWith("\") Then
				m_tdReleaseDir = m_tdReleaseDir & "\"
			End If
		End Sub
	#End Region

	#Region "Methods"
		#Region "GetConnections Methods"
			''' <summary>
			''' Reads and parses sql.ini again on every call. This throws when the file cannot be
			''' found, when a section name repeats, or when the WIN32CLIENT.DLL section is missing.
			''' </summary>
			Public Function GetConnections(ByRef connections() As ConnectionDefinition) As Boolean Implements IConnectionBuilder.GetConnections
				Dim MapOfSections As HybridDictionary = GetIniFileAsMap()
				Return FindConnectionsInSections(MapOfSections, connections)
			End Function

			''' <summary>
			''' Sections are processed in the order their COMDLL entries appear, so connections are
			''' appended in that order. The caller must pass an existing array, possibly empty,
			''' because Count is read from it. The result counts any entries that were already in
			''' the array.
			''' </summary>
			Public Function FindConnectionsInSections(ByVal sections As HybridDictionary, ByRef connections() As ConnectionDefinition) As Boolean
				Dim activeSections As ArrayList = GetActiveSections(sections)
				Dim i As Integer
				For i = 0 To activeSections.Count - 1
					GetConnectionLineForDatabaseName(CType(activeSections(i), String), m_sqlDatabase, sections, connections)
					' Keep going.  Client will not necessarily use the first connection line that matches.
				Next

				' return true if a connection line match was found
				Return connections.Count > 0

			End Function

			''' <summary>
			''' A section with no matching builder returns False and leaves connections untouched.
			''' The map keys are upper case, and the names from GetActiveSections are already upper
			''' case, so the lookup below matches them directly.
			''' </summary>
			Public Function GetConnectionLineForDatabaseName(ByVal section As String, ByVal dbName As String, ByVal sectionList As HybridDictionary, ByRef connectionLines() As ConnectionDefinition) As Boolean
				Dim builder As IniDotNetBuilder = Nothing

				Select Case section.ToUpper
					Case "ORAGTWY"
						'Section name is Oragtwy
						builder = New IniDotNetBuilderOracle
					Case "INFOGTWY"
						'Section name is Infogtwy
						builder = New IniDotNetBuilderInformix
					Case "SYBGTWY"
						'Section name is Sybgtwy
						builder = New IniDotNetBuilderSybase

					Case "ODBCRTR"
						builder = New IniDotNetBuilderODBC
					Case "WIN32CLIENT.WS32"
						'Section name is [Win32Client.ws32]
						' Resulting SqlWindows NT defaults in sql.ini:
						' [WIN32CLIENT]
						' comdll=win32client.dll

						' [win32client.dll]
						' sqlws32

						' ; SQL.INI file for Windows 95 and NT clients
						' [win32client.ws32]
						' versionfile="C:\.....\Sqlbase.Sqb"
						builder = New IniDotNetBuilderSqlbase(m_tdReleaseDir, m_IniFilePath)
				End Select

				If builder Is Nothing Then
					Return False
				Else
					Return builder.GetDatabaseMatches(dbName, CType(sectionList(section), ArrayList), connectionLines)
				End If
			End Function
		#End Region

		#Region "Sql.ini Parsing Methods"

			''' <summary>
			''' Each COMDLL value in [WIN32CLIENT.DLL] is compared, ignoring case, against the whole
			''' names listed below. For example "comdll=sqlora32" activates ORAGTWY. If the same
			''' COMDLL value appears twice, its section is added twice and searched twice.
			''' </summary>
			Public Function GetActiveSections(ByVal sections As HybridDictionary) As ArrayList
				Dim active As ArrayList = New ArrayList
				Dim winclientdllSectionLine As String = String.Empty
				Dim commandValue As String = String.Empty
				' the runtime will support comdll's that are missing .dll or .com endings (not capitialized). When reading sql.ini we search for the comdll entry in upper-case.
				Dim interestingCommdLLs() As String = New String() {"SQLORA32", "SQLIFX32", "SQLSYB32", "SQLODB32", "SQLWS32"}
				' This array is parallel to interestingCommdLLs. Entry j here is the section for
				' DLL j, so both arrays must keep the same order and length.
				Dim correspondingSectionNames() As String = New String() {"ORAGTWY", "INFOGTWY", "SYBGTWY", "ODBCRTR", "WIN32CLIENT.WS32"}

				Dim winClientDllSection As ArrayList = CType(sections("WIN32CLIENT.DLL"), ArrayList)
				If winClientDllSection Is Nothing Then
					Throw New Exception("Connection error:  Sql.ini missing WIN32CLIENT.DLL section")
				End If

				Dim i As Integer
				For i = 0 To winClientDllSection.Count - 1
					winclientdllSectionLine = CStr(winClientDllSection(i))
					If GetIniValue(winclientdllSectionLine, "COMDLL", commandValue) Then
						Dim j As Integer
						For j = 0 To interestingCommdLLs.Length - 1
							If commandValue.ToUpper.CompareTo(interestingCommdLLs(j)) = 0 Then
								active.Add(correspondingSectionNames(j))
								Exit For
							End If
						Next
					End If
				Next

				Return active
			End Function

			''' <summary>
			''' The key test is a prefix match, so any line that starts with the key qualifies. For
			''' "COMDLL=SQLORA32" the value is "SQLORA32". Returns True only when the text after the
			''' first '=' is non-blank. If an exception is caught, the function falls through and
			''' returns the Boolean default, False.
			''' </summary>
			Public Function GetIniValue(ByVal iniLine As String, ByVal key As String, ByRef value As String) As Boolean
				Try
					If iniLine.ToUpper.StartsWith(key.ToUpper) Then
						' COMDLL=SQLORA80.DLL
						Dim indexOfEquals As Integer = iniLine.IndexOf("=")
						If indexOfEquals = -1 Or indexOfEquals > iniLine.Count - 1 Then
							value = String.Empty
							Return False
						Else
							value = iniLine.Substring(indexOfEquals + 1).Trim
							Return value <> String.Empty
						End If
					Else
						value = String.Empty
						Return False
					End If
				Catch ex As Exception
					Console.WriteLine("Exception:  {0}, line = {1}", ex.Message, iniLine)
				End Try
			End Function
		#End Region

		#Region "Ini file as HybridDictionary Methods"
			''' <summary>
			''' Parses sql.ini into a dictionary of content, keyed by section name.
			''' </summary>
			Public Function GetIniFileAsMap() As HybridDictionary
				' Keys are upper-cased section names. Each value is an ArrayList of the section's
				' trimmed lines in file order, with blank and comment lines dropped. Lines that
				' come before the first section header are discarded. A section with no lines maps
				' to an empty list.
				Dim FoundIniFile As String = String.Empty
				Dim iniFileHandle As StreamReader = Nothing

				Dim sqlCommon As SqlIniCommon = New SqlIniCommon()
				FoundIniFile = sqlCommon.GetExistingIniFilename(m_IniFilePath)
				If FoundIniFile = String.Empty Then
					Throw New Exception("Could not locate sql.ini file.  Sql.ini must be in the executable's directory or in a directory on the system path.")
				End If

				'FoundIniFile exists
				iniFileHandle = File.OpenText(FoundIniFile)

				Dim lineContent As String
				Dim currentSectionName As String = String.Empty
				Dim currentSectionTokens As String = String.Empty
				Dim mapOfSections As HybridDictionary = New HybridDictionary
				Dim currentListOfSectionLines As ArrayList = New ArrayList

				Try
				While iniFileHandle.Peek <> -1
					lineContent = iniFileHandle.ReadLine
					' Lines are trimmed before the blank, comment and section tests, so indented
					' headers and entries are still recognised.
					lineContent = lineContent.Trim()
					If lineContent = String.Empty Or sqlCommon.IsComment(lineContent) Then
						' we wanna toss such entries before we start comparing them to sections in mapOfSections
					ElseIf sqlCommon.IsSection(lineContent, currentSectionTokens) Then
						' do we already have an entry for this new section name?  If so we have a problem.
						If mapOfSections.Contains(currentSectionTokens.ToUpper) Then
							Throw New Exception(String.Format("Duplicate section name {0} found in sql.ini.  Please check your sql.ini file and ensure there are no duplicate sections.", currentSectionTokens))
						End If
						' The first header has no earlier section to save. Every later header
						' stores the finished list under the previous name before switching to the
						' new one.
						If currentSectionName <> String.Empty Then
							' A new section name has been encountered.  Save the list of lines that we
							' encountered for the previous section.  The previous section name is still
							' held in the currentSectionName variable, and the list of section lines is
							' in the arraylist currentListOfSectionLines.

							' note, we're storing the section under the uppercase name.  All reads from the
							' map should take this into account.
							mapOfSections.Add(currentSectionName, currentListOfSectionLines)

							' delete the old section lines and set up a new list for the next section name.
							currentListOfSectionLines = New ArrayList

							' don't forget to update the section name.
							currentSectionName = CType(currentSectionTokens.ToUpper, String)
						Else
							' this is our very first time through the loop, and currentSectionName is blank and we
							' just found the first section name. 
							currentSectionName = currentSectionTokens.ToUpper
						End If
					Else
						' current line was not a comment or section line.  
						If currentSectionName <> String.Empty Then
							' we are processing a section and this line belongs.  Put it in the 
							' arraylist of lines for the current section name
							currentListOfSectionLines.Add(lineContent)
						End If
					End If
				End While

				' The loop above only adds a finished section's lines to the map of sections when
				' a new section name is found.  That means that the last section name encountered
				' has not yet been added to the map.  The lines, however, are still in currentListOfSectionLines.
				If currentSectionName <> String.Empty Then
					' The last section is only stored here, because no following header triggers
					' the save inside the loop.
					mapOfSections.Add(currentSectionName, currentListOfSectionLines)
					currentListOfSectionLines = New ArrayList
				End If

				Finally
					iniFileHandle.Close()
				End Try

				Return mapOfSections
			End Function

		#End Region
	#End Region
End Class ' SqlIniConnectionBuilder
