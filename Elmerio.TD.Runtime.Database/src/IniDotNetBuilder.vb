Imports System.Collections

''' <summary>Interface to builder classes that will instantiate connections from data in INI-files
''' </summary>
Public Interface IniDotNetBuilder
    ''' <summary>
    ''' connections is ByRef, so an implementer may replace the array. The Boolean reports the
    ''' outcome.
    ''' </summary>
    Function GetDatabaseMatches( _
        ByVal databaseName As String, ByVal sectionLineList As ArrayList, _
        ByRef connections() As ConnectionDefinition _
    ) As Boolean
End Interface
