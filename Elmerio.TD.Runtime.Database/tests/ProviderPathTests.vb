''' <summary>
''' The Sybase path of stored procedures: a direct connection of provider type SYBASE goes through the ASE
''' client stand-in, which hands the work on to ODBC.
''' </summary>
Public Class SybaseTests

    <Fact>
    Public Sub SybaseProcedureReportsItsRows()
        Init()
        Dim h As New SqlHandle
        Assert.True(Sql.ConnectDotNet(h, "Driver={MariaDB Unicode};Server=127.0.0.1;Port=3306;Database=saltest;Uid=sal;Pwd=sal", "", New SalLong(CInt(ProviderType.SYBASE))))
        Exec(h, "CREATE OR REPLACE PROCEDURE sal_rows(IN n INT) SELECT 4 FROM DUAL WHERE n > 0")

        Dim hasRows As Boolean
        Assert.True(Syb.ExecuteProcEx(h, New SqlStatement(True, "call sal_rows(1)"), hasRows))
        Assert.True(hasRows)
        Assert.True(Syb.ExecuteProcEx(h, New SqlStatement(True, "call sal_rows(0)"), hasRows))
        Assert.False(hasRows)
        Sql.Disconnect(h)
    End Sub
End Class

''' <summary>
''' The PL/SQL path of stored procedures: it runs only on an Oracle connection, here the Oracle client stand-in
''' over ODBC to MariaDB, whose compound statements stand for PL/SQL blocks.
''' </summary>
Public Class PlsqlTests

    <Fact>
    Public Sub PlsqlBlockRunsOnOracleConnectionsOnly()
        Init()
        Dim h As New SqlHandle
        Assert.True(Sql.ConnectDotNet(h, "Driver={MariaDB Unicode};Server=127.0.0.1;Port=3306;Database=saltest;Uid=sal;Pwd=sal", "", New SalLong(CInt(ProviderType.Oracle))))
        MakeItems(h)
        Assert.True(Sql.OraPLSQLPrepare(h, New SqlStatement(True, "BEGIN NOT ATOMIC INSERT INTO sal_items (id) VALUES (8); INSERT INTO sal_items (id) VALUES (9); END")))
        Assert.True(Sql.OraPLSQLExecute(h))
        Assert.Equal(2L, CountItems(h))

        ' A procedure argument of several tokens, such as an array element, is bound whole.
        Dim vars As New SalVars With {.sNames = New StringArray()}
        vars.sNames(1) = "second"
        Dim bound As Boolean
        Assert.True(Sql.Prepare(h, New SqlStatement(True, "call sal_name(:sNames[1])")))
        h.CurrentStatement.SetupBindDelegate(vars.Context, bound)
        h.CurrentStatement.SetMyBinds()
        Assert.Equal("second", h.CurrentStatement.DbCommand.Parameters(0).Value)
        Sql.Disconnect(h)

        h = Connect(MARIA)
        Assert.False(Sql.OraPLSQLPrepare(h, New SqlStatement(True, "BEGIN NOT ATOMIC INSERT INTO sal_items (id) VALUES (10); END")))
        Assert.False(Sql.OraPLSQLExecute(h))
        Sql.Disconnect(h)
    End Sub
End Class
