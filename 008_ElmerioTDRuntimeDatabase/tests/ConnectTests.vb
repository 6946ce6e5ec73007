''' <summary>Job 1: connecting through sql.ini's ODBC router.</summary>
Public Class ConnectTests

    <Theory>
    <InlineData(PG)>
    <InlineData(MARIA)>
    Public Sub HandlesOfOneDatabaseShareTheConnection(ByVal database As String)
        Dim h1 As SqlHandle = Connect(database)
        Dim h2 As SqlHandle = Connect(database)
        MakeItems(h1)
        InsertItem(h1, 1, "uncommitted")

        ' The second handle sees the first one's uncommitted row: they share one connection.
        Assert.Equal(1L, CountItems(h2))

        Assert.True(Sql.Disconnect(h1))
        Assert.False(h1.IsConnected)
        Assert.True(h2.IsConnected)
        Assert.True(Sql.Disconnect(h2))
        Assert.False(h2.IsConnected)
    End Sub

    <Fact>
    Public Sub UnknownDatabaseFails()
        Init()
        SqlHandle.SqlDatabase = "NOSUCHDB"
        Dim h As New SqlHandle
        Dim errorsBefore As Integer = ErrorCount

        Assert.False(Sql.Connect(h))
        Assert.Equal(errorsBefore + 1, ErrorCount)
        Assert.False(h.IsConnected)
        Assert.Throws(Of SalSqlException)(Sub() Sql.Connect(h, True))
    End Sub
End Class
