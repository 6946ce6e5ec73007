''' <summary>
''' Calls on a handle: SqlOpen and SqlClose, the next result set of a procedure, the fetch status of
''' FetchRow, the flags GetParameter reads, the isolation level of the current connection and the
''' connection that Exists takes.
''' </summary>
Public Class HandleCallTests

    <Theory>
    <InlineData(PG, "CREATE OR REPLACE PROCEDURE rt_sets(INOUT n integer) LANGUAGE plpgsql AS 'BEGIN n := n * 2; END'",
                "SELECT current_setting('transaction_isolation') INTO :sName", "repeatable read", "SELECT pg_backend_pid() INTO :nCount")>
    <InlineData(MARIA, "CREATE OR REPLACE PROCEDURE rt_sets(IN n INT) SELECT n * 2",
                "SELECT variable_value FROM information_schema.session_variables WHERE variable_name = 'TX_ISOLATION' INTO :sName", "REPEATABLE-READ", "SELECT CONNECTION_ID() INTO :nCount")>
    Public Sub HandleCallsActOnTheHandle(ByVal database As String, ByVal createProc As String,
                                         ByVal isolationQuery As String, ByVal repeatableRead As String, ByVal connectionQuery As String)
        Dim h As SqlHandle = Connect(database)
        Dim vars As New SalVars
        Dim status As New SalLong
        Exec(h, "DROP TABLE IF EXISTS rt_handle_items")
        Exec(h, "CREATE TABLE rt_handle_items (id integer)")
        Exec(h, "INSERT INTO rt_handle_items (id) VALUES (1)")
        Exec(h, "INSERT INTO rt_handle_items (id) VALUES (2)")
        Exec(h, createProc)
        Assert.True(Sql.Commit(h))
        Assert.True(Sql.SetResultSet(h, True))

        ' SqlOpen runs the prepared query; SqlClose drops its rows.
        Assert.True(Sql.Prepare(h, New SqlStatement(True, "SELECT id FROM rt_handle_items ORDER BY id INTO :nCount")))
        Assert.True(Sql.SqlOpen(h, "CITEMS"))
        Assert.True(Sql.FetchNext(h, status, vars.Context))
        Assert.Equal(1L, vars.nCount.Value)
        Assert.True(Sql.SqlClose(h, "CITEMS"))
        Assert.False(Sql.FetchNext(h, status, vars.Context))
        Assert.Equal(1L, status.Value)

        ' After the end of the data, FetchRow positions again and reports status 0.
        Assert.True(Sql.SqlOpen(h, "CITEMS"))
        While Sql.FetchNext(h, status, vars.Context)
        End While
        Assert.Equal(1L, status.Value)
        Assert.True(Sql.FetchRow(h, 0, status, vars.Context))
        Assert.Equal(0L, status.Value)
        Assert.Equal(1L, vars.nCount.Value)

        ' The procedure's one result set is followed by the end of them.
        Dim endOfSets As Boolean
        vars.nId = New SalDecimal(5D)
        Assert.True(Odr.ExecuteProc(h, New SqlStatement(True, "call rt_sets(:nId)"), ":nCount", vars.Context))
        Assert.True(Sql.FetchNext(h, status, vars.Context))
        Assert.Equal(10L, vars.nCount.Value)
        Assert.False(Sql.GetNextSPResultSet(h, ":nCount", endOfSets))
        Assert.True(endOfSets)

        ' The flags read back as 1 when set.
        Dim value As New SalDecimal(0D)
        Assert.True(Sql.SetParameter(h, SqlHandle.DBP_PRESERVE, 1, ""))
        Assert.True(Sql.GetParameter(h, SqlHandle.DBP_PRESERVE, value, ""))
        Assert.Equal(1D, value.Value)
        Assert.True(Sql.SetParameter(h, SqlHandle.DBP_AUTOCOMMIT, 1, ""))
        Assert.True(Sql.GetParameter(h, SqlHandle.DBP_AUTOCOMMIT, value, ""))
        Assert.Equal(1D, value.Value)
        Assert.True(Sql.SetParameter(h, SqlHandle.DBP_AUTOCOMMIT, 0, ""))
        Assert.True(Sql.SetParameter(h, SqlHandle.DBP_PRESERVE, 0, ""))

        ' The connection already open takes the new isolation level from its next transaction on.
        Try
            Assert.True(Sql.Commit(h))
            Assert.True(Sql.SetIsolationLevel(h, "RR"))
            Exec(h, isolationQuery, vars)
            Assert.True(Sql.FetchNext(h, status, vars.Context))
            Assert.Equal(repeatableRead, vars.sName)
        Finally
            Sql.SetIsolationLevel(h, "CS")
        End Try

        ' A failing Exists releases the connection it shared, so the next Connect opens another.
        Exec(h, connectionQuery, vars)
        Assert.True(Sql.FetchNext(h, status, vars.Context))
        Dim firstConnection As Long = vars.nCount.Value
        Dim found As Boolean = True
        Assert.False(SqlHandle.Exists(New SqlStatement(True, "SELECT id FROM rt_no_such_table"), found, False))
        Assert.False(found)
        Sql.Disconnect(h)
        h = Connect(database)
        Exec(h, connectionQuery, vars)
        Assert.True(Sql.FetchNext(h, status, vars.Context))
        Assert.NotEqual(firstConnection, vars.nCount.Value)
        Sql.Disconnect(h)
    End Sub
End Class
