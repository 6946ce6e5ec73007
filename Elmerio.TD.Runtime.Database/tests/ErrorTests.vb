''' <summary>SQL errors, the SqlError handler and error.sql.</summary>
Public Class ErrorTests

    ''' <summary>
    ''' Leaves the handle with an INSERT of key 1 that has already run once against a fresh,
    ''' committed sal_keys table, so the next Execute on it fails on the primary key.
    ''' </summary>
    Private Shared Function PrepareDuplicateInsert(ByVal database As String) As SqlHandle
        Dim h As SqlHandle = Connect(database)
        Exec(h, "DROP TABLE IF EXISTS sal_keys")
        Exec(h, "CREATE TABLE sal_keys (id integer primary key)")
        Assert.True(Sql.Commit(h))
        Assert.True(Sql.Prepare(h, New SqlStatement(True, "INSERT INTO sal_keys (id) VALUES (1)")))
        Assert.True(Sql.Execute(h))
        Return h
    End Function

    <Fact>
    Public Sub NativeErrorNumberReachesHandlerAndException()
        Dim h As SqlHandle = PrepareDuplicateInsert(MARIA)
        ' With HandlerReturn False the test's error handler lets Execute report failure.
        HandlerReturn = False
        Assert.False(Sql.Execute(h))
        ' 1062 is MariaDB's duplicate-key number; it reaches the handler and SqlHandle.LastError
        ' unchanged.
        Assert.Equal(1062L, LastErrorNum)
        Assert.Equal(1062L, SqlHandle.LastError)

        ' With True as the second argument the same failure throws instead, and the exception
        ' carries the native number.
        Dim ex As SalSqlException = Assert.Throws(Of SalSqlException)(Sub() Sql.Execute(h, True))
        Assert.Equal(1062, ex.ErrorNum)
        Sql.Disconnect(h)

        ' A handle that has prepared nothing signals error 201.
        h = Connect(MARIA)
        Assert.False(Sql.Execute(h))
        Assert.Equal(201L, LastErrorNum)
        Sql.Disconnect(h)
    End Sub

    <Fact>
    Public Sub HandlerDecidesTheResult()
        Dim h As SqlHandle = PrepareDuplicateInsert(PG)
        Try
            ' A handler that returns True makes the failed Execute return True; the Finally resets
            ' it so later calls and tests see failures again.
            HandlerReturn = True
            Assert.True(Sql.Execute(h))
        Finally
            HandlerReturn = False
        End Try
        ' Once the handler returns False again, the same duplicate insert fails.
        Assert.False(Sql.Execute(h))
        Sql.Disconnect(h)
    End Sub

    <Fact>
    Public Sub ErrorTextComesFromErrorSql()
        Init()
        Dim text As String = Nothing
        Dim length As New SalLong
        ' GetErrorText gives the message line of an error number, while ErrorText picks the reason
        ' or remedy part.
        Assert.True(SqlHandle.GetErrorText(1062, text))
        Assert.Equal("Duplicate key value", text)
        Assert.True(SqlHandle.ErrorText(1062, SqlHandle.SQLERROR_Reason, text, 100, length))
        Assert.Equal("The row repeats the value of a unique key.", text)
        ' A maximum length of 10 cuts the remedy to its first 10 characters, and length reports
        ' those 10.
        Assert.True(SqlHandle.ErrorText(1062, SqlHandle.SQLERROR_Remedy, text, 10, length))
        Assert.Equal("Change the", text)
        Assert.Equal(10L, length.Value)
        Assert.True(SqlHandle.ErrorText(401, SqlHandle.SQLERROR_Remedy, text, 100, length))
        Assert.Equal("Check the remotedbname lines of sql.ini.", text)
    End Sub

    <Fact>
    Public Sub StoredCommandRetrieveFailsWhenItsPrepareFails()
        ' The session is ended from another one, so preparing the stored command fails.
        Init()
        Dim h As New SqlHandle
        ' Provider type SQLBase sends this direct connection through the SQLBase path.
        Assert.True(Sql.ConnectDotNet(h, "Driver={MariaDB Unicode};Server=127.0.0.1;Port=3306;Database=saltest;Uid=sal;Pwd=sal", "", New SalLong(CInt(ProviderType.SQLBase))))
        Dim vars As New SalVars
        ' The server's id for this session is read into nCount so that another connection can end
        ' it.
        Exec(h, "SELECT CONNECTION_ID() INTO :nCount", vars)
        Assert.True(Sql.FetchNext(h, New SalLong, vars.Context))
        Assert.True(Sql.Commit(h))
        Dim killer As SqlHandle = Connect(MARIA)
        Exec(killer, "KILL " & vars.nCount.Value.ToString())
        Sql.Disconnect(killer)

        ' SqlRetrieve of the stored command reports the failed prepare as False.
        Assert.False(Sql.SqlRetrieve(h, "q1", "", ":nCount"))
    End Sub
End Class
