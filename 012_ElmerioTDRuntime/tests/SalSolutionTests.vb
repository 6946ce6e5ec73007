Imports Elmerio.TD.Runtime.Windows

Public Class SalSolutionTests
    ''' <summary>
    ''' The application class of a compiled program derives from SalSolution and hands it the
    ''' command line.
    ''' </summary>
    Private Class Application
        Inherits SalSolution

        Public Shared Sub Start(ByVal args As String())
            ourArgArray = New StringArray()
            For i As Integer = 0 To args.Length - 1
                ourArgArray(i) = args(i)
            Next
            ourArgCount = args.Length
        End Sub
    End Class

    <Fact>
    Public Sub TheProgramSeesItsCommandLineArguments()
        Application.Start(New String() {"app.exe", "-user", "sysadm"})
        Assert.Equal(3L, SalSolution.nArgCount)
        Assert.Equal("-user", SalSolution.strArgArray(1))
        Dim args As SalArray(Of String) = SalSolution.ArgArray
        Assert.Equal("app.exe", args(0))
        Assert.Equal("sysadm", args(2))

        Application.Start(New String() {"app.exe"})
        Assert.Equal(1L, SalSolution.nArgCount)
        Assert.Equal("app.exe", SalSolution.ArgArray(0))
    End Sub
End Class
