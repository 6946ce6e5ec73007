''' <summary>Connecting through sql.ini's ODBC router.</summary>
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
        Assert.Equal(New String() {"False 1 False", "0 Unable to create a database connection", "SalSqlException"},
                     ProgramJob.RunAsProgram(GetType(UnknownDatabaseJob), AppDomain.CurrentDomain.SetupInformation.ConfigurationFile))
    End Sub
End Class

''' <summary>An alias that sql.ini does not name, in a fresh program whose first SQL error it is.</summary>
Public Class UnknownDatabaseJob
    Inherits ProgramJob

    Public Overrides Function Run() As String()
        Init()
        SqlHandle.SqlDatabase = "NOSUCHDB"
        Dim h As New SqlHandle
        Dim connected As Boolean = Sql.Connect(h)
        Dim errorNumber As New SalLong
        Dim text As String = Nothing
        SqlHandle.GetError(errorNumber, text)
        Dim thrown As String = "none"
        Try
            Sql.Connect(h, True)
        Catch e As SalSqlException
            thrown = e.GetType().Name
        End Try
        Return New String() {connected & " " & ErrorCount & " " & h.IsConnected, errorNumber.Value & " " & text.Split("."c)(0), thrown}
    End Function
End Class
