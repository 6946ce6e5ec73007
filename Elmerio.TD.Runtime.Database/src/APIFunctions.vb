' Forwards SQLBase-specific calls to the extensions object of a SQLBaseCommand. The execution plan
' and stored-command calls use the statement's own command, while the database listing uses a new,
' unattached command. Each method returns a fixed success value, True or 0, whatever the extension
' call does, so failures show up only as exceptions.
Imports System.Data.Odbc
#If Not TD_LIGHT Then
Imports System.Data.OleDb
Imports Oracle.DataAccess.Client

Imports IBM.Data.Informix
#End If
Imports Gupta.SQLBase.Data
Imports Elmerio.TD.Runtime.NumberDate
Imports Elmerio.TD.Runtime.SalSystem
Public Class APIFunctions
    Public Function SqlExecutionPlan(stmt As SqlStatement, ByRef strPlan As String, nLength As Int32) As Boolean
        ' The statement must wrap a SQLBaseCommand; a command from any other provider makes CType
        ' throw InvalidCastException.
        Dim cmdSQLBase As SQLBaseCommand = CType(stmt.DbCommand, SQLBaseCommand)
        Dim sbExt As SQLBaseCommandExtensions = cmdSQLBase.GetCommandExtensions()
        sbExt.SQLGetExecutionPlan(strPlan, nLength)

        Return True
    End Function
    Public Function SqlStore(stmt As SqlStatement, cmdName As String, cmdText As String) As Int32
        Dim cmdSQLBase As SQLBaseCommand = CType(stmt.DbCommand, SQLBaseCommand)
        Dim sbExt As SQLBaseCommandExtensions = cmdSQLBase.GetCommandExtensions()
        sbExt.SqlStore(cmdName, cmdText)

        Return 0
    End Function

    Public Function DirectoryByName(strServerName As String, ByRef strDatabases As SalArray(Of String)) As Boolean

        Dim cmd As SQLBaseCommand = New SQLBaseCommand()
        Dim aList As List(Of String)

        Dim sbExt As SQLBaseCommandExtensions = cmd.GetCommandExtensions()
        aList = sbExt.SqlGetDatabasesForServer(strServerName)

        ' Names are copied in list order starting at index 0; an empty list leaves the array
        ' untouched.
        For i As Integer = 0 To aList.Count - 1
            strDatabases(i) = aList(i)
        Next
        Return True
    End Function

End Class
