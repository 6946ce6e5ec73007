''' <summary>Binds from SAL variables, INTO variables and the fetch directions.</summary>
Public Class QueryTests

    <Theory>
    <InlineData(PG)>
    <InlineData(MARIA)>
    Public Sub InsertFromVariablesAndFetchBackIntoVariables(ByVal database As String)
        Dim h As SqlHandle = Connect(database)
        MakeItems(h)
        ' Result-set mode is switched on before the queries whose rows are later counted and
        ' fetched backward and by number.
        Assert.True(Sql.SetResultSet(h, True))

        ' One prepared INSERT executed three times with new variable values.
        Dim insert As New SqlStatement(True, "INSERT INTO sal_items (id, name, amount, created) VALUES (:nId, :sName, :nAmount, :dtWhen)")
        ' The INSERT is prepared once; each Execute binds the values of a fresh variable set, and
        ' GetModifiedRows reports the one row it added.
        Assert.True(Sql.Prepare(h, insert))
        Dim rows As New SalLong
        For id As Integer = 1 To 3
            Assert.True(Sql.Execute(h, NewItem(id, "item " & id).Context))
            Assert.True(Sql.GetModifiedRows(h, rows))
            Assert.Equal(1L, rows.Value)
        Next

        Dim vars As New SalVars
        ' nCount is bound as 1, so the query matches all three rows and GetResultSetCount gives 3.
        Exec(h, "SELECT id, name, amount, created FROM sal_items WHERE id >= :nCount ORDER BY id INTO :nId, :sName, :nAmount, :dtWhen",
             New SalVars With {.nCount = New SalLong(1)})
        Assert.True(Sql.GetResultSetCount(h, rows))
        Assert.Equal(3L, rows.Value)

        Dim status As New SalLong
        For id As Integer = 1 To 3
            Assert.True(Sql.FetchNext(h, status, vars.Context))
            Assert.Equal(0L, status.Value)
            Assert.Equal(CDec(id), vars.nId.Value)
            Assert.Equal("item " & id, vars.sName)
            ' Each row carries the values NewItem gave its id: for id 2, name "item 2", amount 3.0
            ' and 2 January 2024.
            Assert.Equal(id * 1.5D, vars.nAmount.Value)
            Assert.Equal(New DateTime(2024, 1, id), vars.dtWhen.Value)
        Next
        ' After the third row FetchNext returns False and status 1 marks the end of the data.
        Assert.False(Sql.FetchNext(h, status, vars.Context))
        Assert.Equal(1L, status.Value)

        ' A backward fetch from the last row gives row 2, and FetchRow counts from 0, so row 0 is
        ' item 1.
        Assert.True(Sql.FetchPrevious(h, status, vars.Context))
        Assert.Equal("item 2", vars.sName)
        Assert.True(Sql.FetchRow(h, 0, status, vars.Context))
        Assert.Equal("item 1", vars.sName)
        ' Row 5 lies beyond the three rows, so FetchRow fails with status 1.
        Assert.False(Sql.FetchRow(h, 5, status, vars.Context))
        Assert.Equal(1L, status.Value)

        ' A literal with a trailing decimal point and an exponent keeps its value: 3.0.
        Exec(h, "SELECT id FROM sal_items WHERE amount > 30.E-1 INTO :nId", vars)
        ' 30.E-1 is 3.0, so of the amounts 1.5, 3.0 and 4.5 only 4.5 matches and the count is 1.
        Assert.True(Sql.GetResultSetCount(h, rows))
        Assert.Equal(1L, rows.Value)

        ' A Binary variable is bound whole.
        Exec(h, "CREATE TEMPORARY TABLE sal_data (data " & If(database = PG, "bytea", "blob") & ")")
        ' New Byte(19) has upper bound 19, so 20 bytes are bound and octet_length reads 20.
        vars.bData = New Byte(19) {}
        Exec(h, "INSERT INTO sal_data (data) VALUES (:bData)", vars)
        Exec(h, "SELECT octet_length(data) FROM sal_data INTO :nCount", vars)
        Assert.True(Sql.FetchNext(h, status, vars.Context))
        Assert.Equal(20L, vars.nCount.Value)
        Sql.Disconnect(h)
    End Sub

    <Fact>
    Public Sub NullColumnsGiveNullVariables()
        Dim h As SqlHandle = Connect(PG)
        MakeItems(h)
        Exec(h, "INSERT INTO sal_items (id) VALUES (7)")
        ' NewItem fills the variables first, so the asserts show that the NULL columns of row 7
        ' overwrite them: the string becomes empty and the number and date become null.
        Dim vars As SalVars = NewItem(1, "set")
        Exec(h, "SELECT name, amount, created FROM sal_items INTO :sName, :nAmount, :dtWhen", vars)
        Assert.True(Sql.FetchNext(h, New SalLong, vars.Context))
        Assert.Equal("", vars.sName)
        Assert.True(vars.nAmount.IsNull)
        Assert.True(vars.dtWhen.IsNull)
        Sql.Disconnect(h)
    End Sub

End Class
