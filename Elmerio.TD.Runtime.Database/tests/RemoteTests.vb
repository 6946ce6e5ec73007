Imports System.IO
Imports System.Net.Sockets

''' <summary>
''' The same work through the remote database pipe and its stand-in server. It runs in an
''' application domain of its own whose configuration sets UseRemoteConnections and the server's
''' address, as a program's app.config does.
''' </summary>
Public Class RemoteTests

    <Fact>
    Public Sub ConnectQueryFetchAndCommitThroughThePipe()
        Dim folder As String = Path.GetDirectoryName(GetType(RemoteTests).Assembly.Location)
        Dim config As String = Path.GetTempFileName()
        File.WriteAllText(config,
            "<configuration><appSettings>" &
            "<add key=""TDSqlIniFile"" value=""" & Path.Combine(folder, "sql.ini") & """ />" &
            "<add key=""UseRemoteConnections"" value=""true"" />" &
            "<add key=""DBPipeServerAddress"" value=""net.tcp://127.0.0.1:" & FreePort() & "/DBPipeServer"" />" &
            "</appSettings></configuration>")
        Try
            Assert.Equal(New String() {"1 remote", "end: False", "server closed: False"}, ProgramJob.RunAsProgram(GetType(RemoteJob), config))
        Finally
            File.Delete(config)
        End Try
    End Sub

    Private Shared Function FreePort() As Integer
        Dim listener As New TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Return port
    End Function
End Class

Public Class RemoteJob
    Inherits ProgramJob

    Public Overrides Function Run() As String()
        Dim seen As New List(Of String)
        Init()
        Dim host As System.ServiceModel.ServiceHost = DBPipeServer.Program.Start(Configuration.ConfigurationManager.AppSettings("DBPipeServerAddress"))
        Try
            Dim h As SqlHandle = Connect(PG)
            MakeItems(h)
            InsertItem(h, 1, "remote")
            Exec(h, "COMMIT")
            InsertItem(h, 2, "rolled back")
            Exec(h, "ROLLBACK")

            Dim vars As New SalVars
            Dim status As New SalLong
            Exec(h, "SELECT id, name FROM sal_items ORDER BY id INTO :nId, :sName", vars)
            Sql.FetchNext(h, status, vars.Context)
            seen.Add(vars.nId.Value.ToString() & " " & vars.sName)
            seen.Add("end: " & Sql.FetchNext(h, status, vars.Context).ToString())
            Sql.Disconnect(h)
        Finally
            host.Close()
        End Try

        ' Without the server the database cannot be reached: the work went through the pipe.
        seen.Add("server closed: " & Sql.Connect(New SqlHandle).ToString())
        Return seen.ToArray()
    End Function
End Class
