''' <summary>COMMIT, ROLLBACK, autocommit and the isolation level.</summary>
Public Class TransactionTests

    <Theory>
    <InlineData(PG)>
    <InlineData(MARIA)>
    Public Sub CommitRollbackAndAutocommit(ByVal database As String)
        ' The theory runs once against each database named in sql.ini; Connect also runs
        ' TestDb.Init on first use, so user, password and the error handler are set before the
        ' first connection.
        Dim h As SqlHandle = Connect(database)
        MakeItems(h)

        ' rolledBack is reused: GetRollbackFlag reports whether the last transaction end on the
        ' handle was a rollback, so it must read True after ROLLBACK and False after COMMIT.
        Dim rolledBack As Boolean
        InsertItem(h, 1, "rolled back")
        Exec(h, "ROLLBACK")
        Assert.True(Sql.GetRollbackFlag(h, rolledBack))
        Assert.True(rolledBack)
        ' MakeItems committed the empty table, so the rollback only undoes row 1 and leaves the
        ' table in place.
        Assert.Equal(0L, CountItems(h))

        InsertItem(h, 2, "committed")
        Exec(h, "COMMIT")
        Assert.True(Sql.GetRollbackFlag(h, rolledBack))
        Assert.False(rolledBack)
        InsertItem(h, 3, "rolled back")
        Exec(h, "ROLLBACK")
        Assert.Equal(1L, CountItems(h))
        ' Same check with the two-word verb; the count stays at 1, only row 2.
        InsertItem(h, 3, "rolled back by a longer verb")
        Exec(h, "ROLLBACK WORK")
        Assert.Equal(1L, CountItems(h))

        ' With autocommit on, row 4 is committed as it executes, so the following ROLLBACK has
        ' nothing to undo and the count rises to 2.
        Assert.True(Sql.SetParameter(h, SqlHandle.DBP_AUTOCOMMIT, 1, ""))
        InsertItem(h, 4, "autocommitted")
        Exec(h, "ROLLBACK")
        Assert.Equal(2L, CountItems(h))
        Assert.True(Sql.SetParameter(h, SqlHandle.DBP_AUTOCOMMIT, 0, ""))
        Sql.Disconnect(h)
    End Sub

    <Fact>
    Public Sub CommitThatFailsOnAHandleWithNoStatementReturnsFalse()
        ' The deferred key is checked at commit, on a second handle that shares the connection.
        Dim h As SqlHandle = Connect(PG)
        ' Children go first because rt_children references rt_parents and the parent table cannot
        ' be dropped while that reference exists.
        Exec(h, "DROP TABLE IF EXISTS rt_children")
        Exec(h, "DROP TABLE IF EXISTS rt_parents")
        Exec(h, "CREATE TABLE rt_parents (id integer primary key)")
        ' The deferred key lets the orphan insert below succeed; the missing parent is only
        ' reported when the transaction commits.
        Exec(h, "CREATE TABLE rt_children (parent integer REFERENCES rt_parents DEFERRABLE INITIALLY DEFERRED)")
        Assert.True(Sql.Commit(h))
        Exec(h, "INSERT INTO rt_children (parent) VALUES (1)")
        Dim other As SqlHandle = Connect(PG)
        Assert.False(Sql.Commit(other))
        Sql.Disconnect(other)
        Sql.Disconnect(h)
    End Sub

    <Fact>
    Public Sub IsolationLevelAppliesToNewConnections()
        Dim h As SqlHandle = Connect(PG)
        ' The level is expected to take effect on the next connection, which is opened after this
        ' handle is disconnected.
        Assert.True(Sql.SetIsolationLevel(h, "RR"))
        Sql.Disconnect(h)
        Try
            h = Connect(PG)
            Dim vars As New SalVars
            Exec(h, "SELECT current_setting('transaction_isolation') INTO :sName", vars)
            ' A fresh SalLong takes the fetch status; True means a row was fetched into sName.
            Assert.True(Sql.FetchNext(h, New SalLong, vars.Context))
            Assert.Equal("repeatable read", vars.sName)
        Finally
            ' Puts the level back to CS so later PG tests do not connect with repeatable read.
            Sql.SetIsolationLevel(h, "CS")
            Sql.Disconnect(h)
        End Try
    End Sub
End Class
