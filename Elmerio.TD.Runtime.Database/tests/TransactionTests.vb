''' <summary>COMMIT, ROLLBACK, autocommit and the isolation level.</summary>
Public Class TransactionTests

    <Theory>
    <InlineData(PG)>
    <InlineData(MARIA)>
    Public Sub CommitRollbackAndAutocommit(ByVal database As String)
        Dim h As SqlHandle = Connect(database)
        MakeItems(h)

        Dim rolledBack As Boolean
        InsertItem(h, 1, "rolled back")
        Exec(h, "ROLLBACK")
        Assert.True(Sql.GetRollbackFlag(h, rolledBack))
        Assert.True(rolledBack)
        Assert.Equal(0L, CountItems(h))

        InsertItem(h, 2, "committed")
        Exec(h, "COMMIT")
        Assert.True(Sql.GetRollbackFlag(h, rolledBack))
        Assert.False(rolledBack)
        InsertItem(h, 3, "rolled back")
        Exec(h, "ROLLBACK")
        Assert.Equal(1L, CountItems(h))
        InsertItem(h, 3, "rolled back by a longer verb")
        Exec(h, "ROLLBACK WORK")
        Assert.Equal(1L, CountItems(h))

        Assert.True(Sql.SetParameter(h, SqlHandle.DBP_AUTOCOMMIT, 1, ""))
        InsertItem(h, 4, "autocommitted")
        Exec(h, "ROLLBACK")
        Assert.Equal(2L, CountItems(h))
        Assert.True(Sql.SetParameter(h, SqlHandle.DBP_AUTOCOMMIT, 0, ""))
        Sql.Disconnect(h)
    End Sub

    <Fact>
    Public Sub IsolationLevelAppliesToNewConnections()
        Dim h As SqlHandle = Connect(PG)
        Assert.True(Sql.SetIsolationLevel(h, "RR"))
        Sql.Disconnect(h)
        Try
            h = Connect(PG)
            Dim vars As New SalVars
            Exec(h, "SELECT current_setting('transaction_isolation') INTO :sName", vars)
            Assert.True(Sql.FetchNext(h, New SalLong, vars.Context))
            Assert.Equal("repeatable read", vars.sName)
        Finally
            Sql.SetIsolationLevel(h, "CS")
            Sql.Disconnect(h)
        End Try
    End Sub
End Class
