Imports System
Imports System.Collections
Imports Microsoft.Win32
Imports System.Text.RegularExpressions

''' <summary>
''' Builds ODBC definitions from the ODBCRTR section, falling back to the system's registered DSNs.
''' </summary>
Public Class IniDotNetBuilderODBC
		Implements IniDotNetBuilder

	#Region "Class Members"
		#Region "Member Types"
		#End Region
	#End Region

	''' <summary>
	''' Each remote-database line is split on commas. The first piece is the alias, and the second
	''' is the ODBC entry, cut at any further comma. If several lines match, each overwrites
	''' tempConnectionDefinition, so only the last match is appended. At most one definition is
	''' added per call.
	''' </summary>
	Public Function GetDatabaseMatches(ByVal databaseName As String, ByVal sectionLineList As ArrayList, ByRef connections() As ConnectionDefinition) As Boolean Implements IniDotNetBuilder.GetDatabaseMatches
		Dim retval As Boolean = False
		Dim tempConnectionDefinition As ConnectionDefinition = Nothing
		For Each line As String In sectionLineList
			If SqlHandle.HasRemoteDBName(line) Then
				line = SqlHandle.StripRemoteDBName(line)
				line.Trim()
				Dim splitString() As String = line.Split(CChar(","))
				If splitString.GetUpperBound(0) > 0 Then
					Dim splitString2() As String = splitString(0).Split(CChar(","))

					Dim remoteDbName As String = splitString(0).Trim
					Dim odbcEntry As String = splitString(1).Trim()

					remoteDbName.Trim()

					'find the rest of the odbc complicated entry after removing "dsn="
					Dim theRest As String = odbcEntry.Substring(odbcEntry.IndexOf("=") + 1).Trim()

					Dim bdsnEntry As Boolean = False

					If theRest.ToUpper.StartsWith("DSN") Then
						bdsnEntry = True
						theRest = theRest.Substring(theRest.IndexOf("=") + 1).Trim()
					Else
						' do nothing for now.  This is where we would determine whether the odbcEntry is a database, server, 
						' password string like 'DATABASE="SQLODB32\ODBCLeakCheck\my_link.mdb";UID="Admin";PWD=""'
					End If

					For Each remoteName As String In splitString2
						If remoteName.Trim.ToLower = databaseName.Trim.ToLower Then
							' found it
							If bdsnEntry Then
								tempConnectionDefinition = GetConnectionDefinitionDSN(theRest, sectionLineList)
							Else
								tempConnectionDefinition = GetConnectionDefinitionNoDSN(odbcEntry, sectionLineList)
							End If

							' Update the ini line in the connection definition object to the main odbcrtr section line.
							' The inner sections (DSN section lines) will retain their line just containing DSN, so even when
							' sql.ini is populated with multiple databases having the same dsns, the correct setting is in the root object. 
							' I'm not sure about the claims made by the above comment - I'm just making 
							'sure the temp object's iniFileLine setting is set to the remote database line from the odbcrtr section.
							tempConnectionDefinition.IniFileLine = line
							retval = True
						End If
					Next
				End If
			End If
		Next

		' The registered DSNs are searched only when no sql.ini line matched the alias.
		If Not retval Then
			'Look for the alias in the windows registry
			tempConnectionDefinition = FindDefinitionInRegistry(databaseName, sectionLineList)
			If Not tempConnectionDefinition Is Nothing Then
				retval = True
			End If
		End If

		If retval Then
			ReDim Preserve connections(connections.Count)
			connections(connections.GetUpperBound(0)) = tempConnectionDefinition
		End If

		' Return from here always.  There is nothing we can do if the calling code gives us a database name that does not
		'match the dsn written on the dsn list line of sql.ini.  In other words, we're dead in the water if there is no dsn 
		'line in the odbcrtr section that matches the sql connection's .database setting.
		Return retval
	End Function

	''' <summary>
	''' Compares databaseName case-insensitively with every DSN that DSNIterator returns, stopping
	''' at the first hit. Returns Nothing when none matches. The requested spelling of the name goes
	''' into the string, so "payroll" gives "Dsn=payroll;".
	''' </summary>
	Private Function FindDefinitionInRegistry(ByVal databaseName As String, ByVal sectionLineList As ArrayList) As ConnectionDefinition
		Dim registryDefinition As ConnectionDefinition = Nothing
		Dim allDSNs As List(Of String) = DSNIterator.GetAllDSNs()
		For Each dsn As String In allDSNs
			If String.Compare(dsn, databaseName, True) = 0 Then
				'found it return it
				registryDefinition = GetConnectionDefinitionDSN(databaseName, sectionLineList)
				Exit For
			End If
		Next
		Return registryDefinition
	End Function

	Private Function GetConnectionDefinitionDSN(ByVal strDSN As String, ByVal sectionLineList As ArrayList) As ConnectionDefinition
		Dim connectDef As ConnectionDefinition = New ConnectionDefinition
		connectDef.ProviderType = ProviderType.ODBC
		connectDef.DatabaseType = "ODBC"
		connectDef.IniFileSectionLines = sectionLineList
		connectDef.ConnectionString = String.Format("Dsn={0};", strDSN)
		Return connectDef
	End Function

	''' <summary>
	''' The definition text is used verbatim, with a ';' appended.
	''' </summary>
	Private Function GetConnectionDefinitionNoDSN(ByVal strDefinition As String, ByVal sectionLineList As ArrayList) As ConnectionDefinition
		Dim retval As ConnectionDefinition = New ConnectionDefinition
		retval.ProviderType = ProviderType.ODBC
		retval.DatabaseType = "ODBC"
		retval.IniFileSectionLines = sectionLineList
		retval.ConnectionString = String.Format("{0};", strDefinition)
		Return retval
	End Function


End Class
