''' <summary>Stored procedures whose result sets are fetched into variables.</summary>
Public Class ProcedureTests

    <Theory>
    <InlineData(PG, "CREATE OR REPLACE PROCEDURE sal_multiples(INOUT n integer, INOUT m integer) LANGUAGE plpgsql AS 'BEGIN m := n * 3; n := n * 2; END'")>
    <InlineData(MARIA, "CREATE OR REPLACE PROCEDURE sal_multiples(IN n INT, IN m INT) SELECT n * 2, n * 3")>
    Public Sub ProcedureRowsFetchIntoVariables(ByVal database As String, ByVal create As String)
        ' Both procedure definitions give one row of n times 2 and n times 3.
        Dim h As SqlHandle = Connect(database)
        Exec(h, create)
        Assert.True(Sql.Commit(h))

        Dim vars As New SalVars With {.nId = New SalDecimal(5D)}
        Dim proc As New SqlStatement(True, "call sal_multiples(:nId, :nCount)")
        ' PrepareProc takes the INTO list separately from the statement, and ExecuteProc then runs
        ' the statement it left as the handle's current one.
        Assert.True(Odr.PrepareProc(h, proc, ":nCount, :nAmount"))
        Assert.True(Odr.ExecuteProc(h, h.CurrentStatement, ":nCount, :nAmount", vars.Context))

        Dim status As New SalLong
        Assert.True(Sql.FetchNext(h, status, vars.Context))
        ' With nId 5 the row gives 10 into nCount and 15 into nAmount, and a second FetchNext
        ' finds no further row.
        Assert.Equal(10L, vars.nCount.Value)
        Assert.Equal(15D, vars.nAmount.Value)
        Assert.False(Sql.FetchNext(h, status, vars.Context))

        ' Run again, the rows not fetched are dropped.
        Assert.True(Odr.ExecuteProc(h, h.CurrentStatement, ":nCount, :nAmount", vars.Context))
        ' CloseAllSPResultSets drops the row left unfetched by the second run, so the next
        ' FetchNext fails.
        Assert.True(Sql.CloseAllSPResultSets(h))
        Assert.False(Sql.FetchNext(h, status, vars.Context))

        Dim endOfResults As Boolean
        ' With no result set left, GetNextResults returns False and sets endOfResults.
        Assert.False(Odr.GetNextResults(h, ":nCount, :nAmount", endOfResults))
        Assert.True(endOfResults)
        Sql.Disconnect(h)
    End Sub
End Class
