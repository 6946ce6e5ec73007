Imports Elmerio.TD.Runtime.Database

''' <summary>
''' The variables of the program's query function; binds and INTO lists name them.
''' </summary>
Public Class OrderLine
    Inherits SalFunctionalClass
    Public nLine As SalDecimal
    Public sItem As String
    Public nQuantity As SalDecimal
End Class

''' <summary>
''' A query as the program runs it: connect through the sql.ini beside the program, insert rows
''' from variables, and fetch them back into variables.
''' </summary>
Module Query
    Sub Run()
        SqlHandle.SqlDatabase = "SALTEST"
        SqlHandle.SqlUser = "sal"
        SqlHandle.SqlPassword = "sal"
        Dim hSql As New SqlHandle
        If Not Sql.Connect(hSql) Then
            Console.WriteLine("Query: cannot connect to SALTEST (start the database with tools/start-db.sh)")
            Return
        End If

        Dim line As New OrderLine
        Dim ctx As New SalContext(line)
        Sql.PrepareAndExecute(hSql, New SqlStatement(True, "DROP TABLE IF EXISTS sal_example"))
        Sql.PrepareAndExecute(hSql, New SqlStatement(True, "CREATE TABLE sal_example (line integer, item varchar(30), quantity decimal(8,2))"))
        Sql.Prepare(hSql, New SqlStatement(True, "INSERT INTO sal_example (line, item, quantity) VALUES (:nLine, :sItem, :nQuantity)"))
        Dim items As String() = {"bolts", "nuts", "washers"}
        For i As Integer = 0 To items.Length - 1
            line.nLine = New SalDecimal(i + 1)
            line.sItem = items(i)
            line.nQuantity = New SalDecimal((i + 1) * 12.5D)
            Sql.Execute(hSql, ctx)
        Next
        Sql.Commit(hSql)

        Dim nStatus As New SalLong
        Sql.PrepareAndExecute(hSql, New SqlStatement(True, "SELECT line, item, quantity FROM sal_example ORDER BY line INTO :nLine, :sItem, :nQuantity"), ctx)
        While Sql.FetchNext(hSql, nStatus, ctx)
            Console.WriteLine("Query row: " & line.nLine.ToString() & " " & line.sItem & " " & line.nQuantity.ToString())
        End While
        Sql.Disconnect(hSql)
    End Sub
End Module
