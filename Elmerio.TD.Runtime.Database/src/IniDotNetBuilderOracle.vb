Imports System
Imports System.Collections
Imports Microsoft.Win32

''' <summary>
''' Builds Oracle definitions from the ORAGTWY section.
''' </summary>
Public Class IniDotNetBuilderOracle
		Implements IniDotNetBuilder

	#Region "Methods"
		''' <summary>
		''' Finds the first ORAGTWY remote-database line whose alias matches databaseName, ignoring
		''' case and surrounding spaces, and appends one Oracle definition naming its TNS alias.
		''' Each line's format is checked before its alias is compared, so an unknown format throws
		''' even for another alias. Returns False, leaving connections unchanged, when nothing
		''' matches.
		''' </summary>
		Public Function GetDatabaseMatches(ByVal databaseName As String, ByVal sectionLineList As ArrayList, ByRef connections() As ConnectionDefinition) As Boolean Implements IniDotNetBuilder.GetDatabaseMatches
			For Each line As String In sectionLineList
				If SqlHandle.HasRemoteDBName(line) Then
					line = SqlHandle.StripRemoteDBName(line)
                    Dim splitString() As String = line.Split(CChar(","))
					If splitString.GetUpperBound(0) > 0 Then
                        Dim remoteDbName() As String = splitString(0).Split(CChar(","))
						Dim remoteSid As String = splitString(0).Trim
						Dim oracleTnsName As String = splitString(1).Trim

						remoteSid.Trim()
						oracleTnsName.Trim()

						' The prefix test ignores case, so "@tns:sales" and "@TNS:sales" both give
						' "Data Source=sales;".
						If oracleTnsName.ToUpper.StartsWith("@TNS:") Then
							oracleTnsName = oracleTnsName.Substring("@TNS:".Length)
						ElseIf oracleTnsName.StartsWith("@") Then
							oracleTnsName = oracleTnsName.Substring(1)
						Else
							Throw New Exception("Error in sql.ini ORAGTWY section, unknown format specified for remotedbname setting.   Known formats are 'remotedbname=<alias>,@tns:<tnsname>' and 'remotedbname=<alias>,@<tnsname>'.")
						End If

						oracleTnsName = oracleTnsName.Trim()

						For Each remoteName As String In remoteDbName
							If remoteName.Trim.ToLower = databaseName.Trim.ToLower Then
								Dim connectionLine As ConnectionDefinition = New ConnectionDefinition
								connectionLine.ProviderType = ProviderType.Oracle
								connectionLine.DatabaseType = "ORACLE"
								connectionLine.IniFileLine = line
								connectionLine.IniFileSectionLines = sectionLineList
								connectionLine.ConnectionString = "Data Source=" & oracleTnsName & ";"

								' Grows the array by one and fills the new last slot; connections
								' must already exist because Count is read from it.
								ReDim Preserve connections(connections.Count)
								connections(connections.GetUpperBound(0)) = connectionLine

								' Returning here adds at most one definition per call, from the
								' first matching line.
								Return True
							End If
						Next
					End If
				End If
			Next

			Return False
		End Function

		#End Region
End Class
