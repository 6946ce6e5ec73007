Imports System.IO
Imports System.Reflection

''' <summary>
''' The variables of a SAL function as the compiled program holds them: fields that bind and
''' INTO references name.
''' </summary>
Public Class SalVars
    Implements IVariableLookup

    Public nId As SalDecimal
    Public sName As String
    Public sNames As StringArray
    Public nAmount As SalDecimal
    Public dtWhen As SalDate
    Public nCount As SalLong
    Public bData As Byte()

    Public Function LateGet(ByVal varName As String) As Object Implements IVariableLookup.LateGet
        Return LateGet(varName, True)
    End Function
    Public Function LateGet(ByVal varName As String, ByVal errorOnNotFound As Boolean) As Object Implements IVariableLookup.LateGet
        Return GetType(SalVars).GetField(varName).GetValue(Me)
    End Function
    Public Sub LateSet(ByVal varName As String, ByVal newValue As Object) Implements IVariableLookup.LateSet
        LateSet(varName, newValue, True)
    End Sub
    Public Sub LateSet(ByVal varName As String, ByVal newValue As Object, ByVal errorOnNotFound As Boolean) Implements IVariableLookup.LateSet
        GetType(SalVars).GetField(varName).SetValue(Me, newValue)
    End Sub

    Public ReadOnly Property Context As SalContext
        Get
            Return New SalContext(Me)
        End Get
    End Property
End Class

''' <summary>
''' What a SAL program sets up before it reaches the database: the sql.ini beside it, the user
''' and password, and a SAM_SqlError handler.
''' </summary>
Public Module TestDb
    Public Const PG As String = "PGTEST"
    Public Const MARIA As String = "MYTEST"
    Public LastErrorNum As Long
    Public ErrorCount As Integer
    Public HandlerReturn As Object = False
    Private initialized As Boolean

    Public Sub Init()
        If initialized Then Return
        initialized = True
        Directory.SetCurrentDirectory(Path.GetDirectoryName(GetType(TestDb).Assembly.Location))
        SqlHandle.SqlUser = "sal"
        SqlHandle.SqlPassword = "sal"
        AddHandler SqlHandle.SqlError, AddressOf OnSqlError
    End Sub

    ''' <summary>The program's SAM_SqlError handler: it reads the error from the message.</summary>
    Private Sub OnSqlError(ByVal args As SqlErrorMsgEventArgs)
        Dim hSql As SqlHandle = Nothing
        Dim nError, nPos As SalLong
        SqlHandle.ExtractArgs(args.wParam, args.lParam, hSql, nError, nPos)
        LastErrorNum = nError.Value
        ErrorCount += 1
        args.ReturnValue = HandlerReturn
    End Sub

    Public Function Connect(ByVal database As String) As SqlHandle
        Init()
        SqlHandle.SqlDatabase = database
        Dim h As New SqlHandle
        Assert.True(Sql.Connect(h), "connect " & database)
        Return h
    End Function

    Public Sub Exec(ByVal h As SqlHandle, ByVal text As String, Optional ByVal vars As SalVars = Nothing)
        Assert.True(Sql.PrepareAndExecute(h, New SqlStatement(True, text), If(vars Is Nothing, Nothing, vars.Context)), text)
    End Sub

    ''' <summary>A fresh table of items, committed.</summary>
    Public Sub MakeItems(ByVal h As SqlHandle)
        Exec(h, "DROP TABLE IF EXISTS sal_items")
        Exec(h, "CREATE TABLE sal_items (id integer, name varchar(40), amount decimal(10,2), created date)")
        Assert.True(Sql.Commit(h))
    End Sub

    Public Function NewItem(ByVal id As Integer, ByVal name As String) As SalVars
        Return New SalVars With {.nId = New SalDecimal(id), .sName = name, .nAmount = New SalDecimal(id * 1.5D), .dtWhen = New SalDate(New DateTime(2024, 1, id))}
    End Function

    Public Sub InsertItem(ByVal h As SqlHandle, ByVal id As Integer, ByVal name As String)
        Exec(h, "INSERT INTO sal_items (id, name, amount, created) VALUES (:nId, :sName, :nAmount, :dtWhen)", NewItem(id, name))
    End Sub

    Public Function CountItems(ByVal h As SqlHandle) As Long
        Dim vars As New SalVars
        Dim status As New SalLong
        Exec(h, "SELECT count(*) FROM sal_items INTO :nCount", vars)
        Sql.FetchNext(h, status, vars.Context)
        Return vars.nCount.Value
    End Function
End Module

''' <summary>
''' A job run as a freshly started program: in an application domain of its own with the given
''' configuration file, so nothing that other tests left in the runtime's shared state is seen.
''' </summary>
Public MustInherit Class ProgramJob
    Inherits MarshalByRefObject

    Public MustOverride Function Run() As String()

    Public Shared Function RunAsProgram(ByVal jobType As Type, ByVal config As String) As String()
        Dim domain As AppDomain = AppDomain.CreateDomain(jobType.Name, Nothing, New AppDomainSetup With {.ApplicationBase = Path.GetDirectoryName(jobType.Assembly.Location), .ConfigurationFile = config})
        Try
            Return CType(domain.CreateInstanceAndUnwrap(jobType.Assembly.FullName, jobType.FullName), ProgramJob).Run()
        Finally
            AppDomain.Unload(domain)
        End Try
    End Function
End Class
