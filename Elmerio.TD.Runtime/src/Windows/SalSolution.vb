Imports System.ComponentModel
Imports System.Reflection
Imports System.Environment
Imports System.Windows
Imports Elmerio.TD.Runtime.Flat
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows

Public Class SalSolution

    ' (Codes Related to Class Libraries)
    Friend Shared ourIsInitialized As Boolean

    ' (Used in Main())
    Friend Shared ourRootAssembly As Assembly
    Protected Shared ourArgCount As Long
    Protected Shared ourArgArray As StringArray

    ' (Used in Shared Property ArgArray)
    Private Shared paramArgArray As SalArray(Of String)

    ' (Codes Related to Menu Bars)
    Private Shared ourMenubarAsRibbonBar As Boolean

    Private Shared mDeferCreatingTabChildren As Boolean

    ' (Codes Related to string length)
    Private Shared mMaxDataLengthInBytes As Boolean

    ''' <summary>
    ''' Stays 0 unless the application sets ExitValue before it closes.
    ''' </summary>
    Private Shared mExitValue As Integer = 0

    Public Shared Property DeferCreatingTabChildren As Boolean
        Get
            Return mDeferCreatingTabChildren
        End Get
        Set(value As Boolean)
            mDeferCreatingTabChildren = value
        End Set
    End Property


#Region "   Properties  "

    Public Shared Property ExitValue() As Integer
        Set(ByVal value As Integer)
            mExitValue = value
        End Set
        Get
            Return mExitValue
        End Get
    End Property

    Public Shared Property nArgCount() As Long
        Get
            Return ourArgCount
        End Get
        Set(ByVal Value As Long)
            ourArgCount = Value
        End Set
    End Property

    Public Shared Property MaxDataLengthInBytes() As Boolean
        Get
            Return mMaxDataLengthInBytes
        End Get
        Set(ByVal Value As Boolean)
            mMaxDataLengthInBytes = Value
        End Set
    End Property

    Public Shared Property MenuBarAsRibbonBar() As Boolean
        Get
            ' The value is held by the emulation Application, so this property keeps no state of
            ' its own.
            Return Wpf.Emulation.Application.MenuBarAsRibbonBar
        End Get
        Set(ByVal value As Boolean)
            Wpf.Emulation.Application.MenuBarAsRibbonBar = value
        End Set
    End Property

    ''' <summary>
    ''' Default theme to be used when creating Windows.
    ''' </summary>
    Public Shared Property Theme() As String
        Get
            Return Wpf.Emulation.Application.Theme
        End Get
        Set(ByVal value As String)
            Wpf.Emulation.Application.Theme = value
        End Set
    End Property

    ''' <summary>
    ''' Read only. Contains the array of command line arguments passed in when the application is executed.
    ''' </summary>
    Public Shared ReadOnly Property strArgArray() As StringArray
        Get
            Return ourArgArray
        End Get
    End Property

    ''' <summary>
    ''' Read only. Contains the array of command line arguments passed in when the application is executed.
    ''' </summary>
    Public Shared ReadOnly Property ArgArray() As SalArray(Of String)
        Get
            If paramArgArray Is Nothing Then
                paramArgArray = New SalArray(Of String)()
            End If


            ' Initialize must have run first so that ourArgArray exists; elements 0 through the
            ' upper bound of dimension 1 are copied again on every read.
            Dim myName As SalLong
            ourArgArray.GetUpperBound(1L, myName)
            For i As Integer = 0 To CInt(myName.Value)
                paramArgArray(i) = ourArgArray(i)
            Next
            Return paramArgArray
        End Get
    End Property

#End Region

#Region "    Shared Methods  "

    ''' <summary>
    ''' Performs generic solution initialization.
    ''' </summary>
    Protected Shared Sub Initialize()
        ' Instantiate Command Line Arguments Array
        ourArgArray = New StringArray
        Dim args As String() = Environment.GetCommandLineArgs()
        For i As Integer = 0 To args.Length - 1
            ourArgArray(i) = args(i)
        Next
        ourArgCount = args.Length


        ' This is the assembly of the method that called Initialize, and Exited later searches it
        ' for the shutdown routine.
        ourRootAssembly = Assembly.GetCallingAssembly()

        ' Installing exit handler on Application
        AddHandler Global.System.Windows.Application.Current.[Exit], AddressOf Exited

        ' Order is important so that you can open dialogs from your main form's OnLoad event
        Try
            ' If the working directory may not be changed, it stays as the process started with
            ' it.
            Environment.CurrentDirectory = Global.System.IO.Path.GetDirectoryName(Global.System.Reflection.Assembly.GetEntryAssembly().Location)
        Catch e As Global.System.Security.SecurityException
        End Try
    End Sub

    Public Shared Sub Exited(ByVal sender As Object, ByVal evt As Global.System.Windows.ExitEventArgs)
        ' When Initialize never ran, or Shutdown has cleared the assembly, no routine runs and the
        ' exit code is left as WPF set it.
        If Not ourRootAssembly Is Nothing Then
            For Each rootType As Type In ourRootAssembly.GetTypes()
                If GetType(SalSolution).IsAssignableFrom(rootType) Then
                    ' Only a static, non-public method is found, and Invoke passes no arguments,
                    ' so the routine must take none.
                    Dim shutdownApplication As MethodInfo = rootType.GetMethod("ShutdownApplication", BindingFlags.Static Or BindingFlags.NonPublic)
                    If Not shutdownApplication Is Nothing Then
                        Try
                            shutdownApplication.Invoke(Nothing, Nothing)

                            ' The exit code is reported only when ShutdownApplication returns
                            ' normally, so an ExitValue set during that routine is the one the
                            ' process reports.
                            evt.ApplicationExitCode = SalSolution.mExitValue
                        Catch ex As MethodAccessException
                            ' Invalid access list unit: Do nothing
                        Catch ex As TargetInvocationException
                            If Not ex.InnerException Is Nothing Then
                                If TypeOf ex.InnerException Is SalAbortException Then
                                    ' SalAbortException carries its own exit code,
                                    ' SalQuitException means a normal exit with 0, and any other
                                    ' failure inside the routine propagates out of the Exit
                                    ' handler.
                                    evt.ApplicationExitCode = DirectCast(ex.InnerException, SalAbortException).exitCode
                                ElseIf TypeOf ex.InnerException Is SalQuitException Then
                                    evt.ApplicationExitCode = 0
                                Else
                                    Throw ex
                                End If
                            Else
                                Throw ex
                            End If
                        End Try
                        ' Only the first derived type that declares a ShutdownApplication method
                        ' is used, whether or not its call succeeded.
                        Return
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Cleans up after the application is finished.
    ''' </summary>
    Protected Shared Sub Shutdown()
        ' Dereferencing the root assembly will allow garbage collection
        ' in a multi-form situation (where the root is hidden and the
        ' other form(s) are visible (Since root won't be disposed). Releasing
        ' will prevent leakage until the process ends.
        ourRootAssembly = Nothing
    End Sub

#End Region


End Class

End Namespace
