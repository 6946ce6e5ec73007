''' <summary>A connection string handed straight to an ADO.NET provider.</summary>
Public Class DirectConnectTests

    <Theory>
    <InlineData("Driver={PostgreSQL Unicode};Server=127.0.0.1;Port=5432;Database=saltest;Uid=sal;Pwd=")>
    <InlineData("Driver={MariaDB Unicode};Server=127.0.0.1;Port=3306;Database=saltest;Uid=sal;Pwd=")>
    Public Sub ConnectDotNetThroughOdbcFactory(ByVal connectString As String)
        Init()
        Dim h As New SqlHandle
        ' The suffix completes the password in the connection string, and the factory name
        ' System.Data.Odbc with provider type Undefined makes ConnectDotNet open the connection
        ' through that ADO.NET factory.
        Assert.True(Sql.ConnectDotNet(h, connectString & "sal", "System.Data.Odbc", New SalLong(CInt(ProviderType.Undefined))))
        MakeItems(h)
        InsertItem(h, 3, "direct")
        Dim vars As New SalVars With {.nId = New SalDecimal(3D)}
        ' The id bound from nId selects the row inserted just above, and FetchNext fills sName and
        ' nAmount from its columns.
        Exec(h, "SELECT name, amount FROM sal_items WHERE id = :nId INTO :sName, :nAmount", vars)
        Assert.True(Sql.FetchNext(h, New SalLong, vars.Context))
        Assert.Equal("direct", vars.sName)
        Assert.Equal(4.5D, vars.nAmount.Value)
        Sql.Disconnect(h)

        ' A wrong password makes ConnectDotNet return False instead of throwing, even with
        ' provider type 0.
        Assert.False(Sql.ConnectDotNet(New SqlHandle, connectString & "wrong", "System.Data.Odbc", New SalLong(0)))
    End Sub

    <Fact>
    Public Sub SessionWhoseOpenFailsIsNotReused()
        ' The Informix client hands its work on to ODBC, so its failed open is no OLE DB error.
        Const properties As String = "Provider=IfxOLEDB;Driver={No Such Driver}"
        Dim session As SalConnection = Nothing
        Assert.Throws(Of SalSqlException)(Function() SalConnection.CreateSession(session, properties, True))
        ' The second call throws too, which shows that the session whose open failed was not kept
        ' and handed back as a usable one.
        Assert.Throws(Of SalSqlException)(Function() SalConnection.CreateSession(session, properties, True))
    End Sub
End Class
