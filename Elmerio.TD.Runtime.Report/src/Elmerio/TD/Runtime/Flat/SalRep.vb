' Static entry points that let callers holding only a generic ISalWindow drive a report window.
' Each method checks the window argument first. If it is Nothing or of the wrong type, the method
' writes a Warning trace under category SalRep, naming itself, and returns False. Otherwise it
' casts the window and returns whatever the matching report-window member returns. Nothing is
' stored between calls, so the methods impose no call order of their own; any order needed between
' setting variables, resetting and issuing commands is up to the report window itself.
Imports Elmerio.TD.Runtime.Report
Imports Elmerio.TD.Runtime
Imports MSS = Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.SalSystem

Namespace Global.Elmerio.TD.Runtime.Flat
''' <summary>
''' The private constructor means no instance can be created from outside the class, so the Shared
''' members are the usable surface.
''' </summary>
Public NotInheritable Class SalRep

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns False on every call without reading any argument and never assigns nError, so the
    ''' caller gets back whatever value it passed in.
    ''' </summary>
    Public Function ReportCreate(ByVal strTemplate As String, ByVal strVariables As String, _
                                 ByVal strInputs As String, ByVal bDefaultReport As Boolean, _
                                 ByRef nError As Long) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Forwards a numeric command code to the window. Unlike the other wrappers here, it accepts
    ''' any ISalReportWindow implementer rather than only SalReportWindow. A window that implements
    ''' just that interface therefore works here but is rejected by every other method.
    ''' </summary>
    Public Shared Function ReportCommand(ByVal obj As Windows.ISalWindow, _
                                         ByVal arg1 As Long) As Boolean
        If obj Is Nothing Then
            MSS.SalTrace.WriteLine("SalRep", "ReportCommand", "Object is null", Diagnostics.TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf obj Is ISalReportWindow Then
            MSS.SalTrace.WriteLine("SalRep", "ReportCommand", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, ISalReportWindow).Command(arg1)
    End Function

    ''' <summary>
    ''' Reads printer settings into the five ByRef arguments. When either check fails the method
    ''' returns before the call, so arg1 through arg5 keep the values the caller passed in; test the
    ''' Boolean before using them.
    ''' </summary>
    Public Shared Function ReportGetPrinterSettings(ByVal obj As Windows.ISalWindow, _
                                                    ByRef arg1 As String, _
                                                    ByRef arg2 As Long, _
                                                    ByRef arg3 As Long, _
                                                    ByRef arg4 As Long, _
                                           ByRef arg5 As Long) As Boolean
        If obj Is Nothing Then
            MSS.SalTrace.WriteLine("SalRep", "ReportGetPrinterSettings", "Object is null", Diagnostics.TraceLevel.Warning)
            Return False
        End If
        ' The check is against the concrete SalReportWindow class because GetPrinterSettings and
        ' the other members called below belong to that class, not to ISalReportWindow.
        If Not TypeOf obj Is SalReportWindow Then
            MSS.SalTrace.WriteLine("SalRep", "ReportGetPrinterSettings", "Object is wrong type", Diagnostics.TraceLevel.Warning)
            Return False
        End If
        Return DirectCast(obj, SalReportWindow).GetPrinterSettings(arg1, arg2, arg3, arg4, arg5)
    End Function

    ''' <summary>
    ''' Counterpart of ReportGetPrinterSettings: the same five values, in the same order, are passed
    ''' ByVal and forwarded unchanged.
    ''' </summary>
    Public Shared Function ReportSetPrinterSettings(ByVal obj As Windows.ISalWindow, _
                                                    ByVal arg1 As String, _
                                                    ByVal arg2 As Long, _
                                                    ByVal arg3 As Long, _
                                                    ByVal arg4 As Long, _
                                                    ByVal arg5 As Long) As Boolean
        If obj Is Nothing Then
            MSS.SalTrace.WriteLine("SalRep", "ReportSetPrinterSettings", "Object is null", Diagnostics.TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf obj Is SalReportWindow Then
            MSS.SalTrace.WriteLine("SalRep", "ReportSetPrinterSettings", "Object is wrong type", Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, SalReportWindow).SetPrinterSettings(arg1, arg2, arg3, arg4, arg5)
    End Function

    ''' <summary>
    ''' Passes the numeric and string tray arguments through in the order given; no range or
    ''' empty-string check is made here.
    ''' </summary>
    Public Shared Function ReportSetPrinterTray(ByVal obj As Windows.ISalWindow, _
                                                ByVal arg1 As Long, _
                                                ByVal arg2 As String) As Boolean
        If obj Is Nothing Then
            MSS.SalTrace.WriteLine("SalRep", "ReportSetPrinterTray", "Object is null", Diagnostics.TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf obj Is SalReportWindow Then
            MSS.SalTrace.WriteLine("SalRep", "ReportSetPrinterTray", "Object is wrong type", Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, SalReportWindow).SetPrinterTray(arg1, arg2)
    End Function

    ''' <summary>
    ''' Forwards the four strings untouched, so Nothing or empty strings reach DlgOptions as they
    ''' are.
    ''' </summary>
    Public Shared Function ReportDlgOptions(ByVal obj As Windows.ISalWindow, ByVal arg1 As String, _
                                            ByVal arg2 As String, _
                                            ByVal arg3 As String, _
                                            ByVal arg4 As String) As Boolean
        If obj Is Nothing Then
            MSS.SalTrace.WriteLine("SalRep", "ReportDlgOptions", "Object is null", Diagnostics.TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf obj Is SalReportWindow Then
            MSS.SalTrace.WriteLine("SalRep", "ReportDlgOptions", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, SalReportWindow).DlgOptions(arg1, arg2, arg3, arg4)
    End Function

    ''' <summary>
    ''' In this and the following variable setters and getters, arg1 is the variable name and arg2
    ''' the value, both passed straight through without validation.
    ''' </summary>
    Public Shared Function ReportSetDateTimeVar(ByVal obj As Windows.ISalWindow, ByVal arg1 As String, ByVal arg2 As SalDate) As Boolean
        If obj Is Nothing Then
            MSS.SalTrace.WriteLine("SalRep", "ReportSetDateTimeVar", "Object is null", Diagnostics.TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf obj Is SalReportWindow Then
            MSS.SalTrace.WriteLine("SalRep", "ReportSetDateTimeVar", "Object is wrong type", Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, SalReportWindow).SetDateTimeVar(arg1, arg2)
    End Function

    ''' <summary>
    ''' arg2 is only assigned if the call reaches GetDateTimeVar; when a check fails it keeps its
    ''' incoming value.
    ''' </summary>
    Public Shared Function ReportGetDateTimeVar(ByVal obj As Windows.ISalWindow, ByVal arg1 As String, ByRef arg2 As SalDate) As Boolean
        If obj Is Nothing Then
            MSS.SalTrace.WriteLine("SalRep", "ReportGetDateTimeVar", "Object is null", Diagnostics.TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf obj Is SalReportWindow Then
            MSS.SalTrace.WriteLine("SalRep", "ReportGetDateTimeVar", "Object is wrong type", Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, SalReportWindow).GetDateTimeVar(arg1, arg2)
    End Function

    ''' <summary>
    ''' Overloaded with the SalLong version below. The compiler picks the overload by the static
    ''' type of arg2, so a SalLong argument goes to that overload and reaches the SetNumberVar
    ''' overload on the window that takes a SalLong.
    ''' </summary>
    Public Shared Function ReportSetNumberVar(ByVal obj As Windows.ISalWindow, _
                                              ByVal arg1 As String, _
                                              ByVal arg2 As SalDecimal) As Boolean
        If obj Is Nothing Then
            MSS.SalTrace.WriteLine("SalRep", "ReportSetNumberVar", "Object is null", Diagnostics.TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf obj Is SalReportWindow Then
            MSS.SalTrace.WriteLine("SalRep", "ReportSetNumberVar", "Object is wrong type", Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, SalReportWindow).SetNumberVar(arg1, arg2)
    End Function

    ''' <summary>
    ''' There is no SalLong getter here; number variables are read back only as SalDecimal, and arg2
    ''' is untouched when a check fails.
    ''' </summary>
    Public Shared Function ReportGetNumberVar(ByVal obj As Windows.ISalWindow, ByVal arg1 As String, ByRef arg2 As SalDecimal) As Boolean
        If obj Is Nothing Then
            MSS.SalTrace.WriteLine("SalRep", "ReportGetNumberVar", "Object is null", Diagnostics.TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf obj Is SalReportWindow Then
            MSS.SalTrace.WriteLine("SalRep", "ReportGetNumberVar", "Object is wrong type", Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, SalReportWindow).GetNumberVar(arg1, arg2)
    End Function

    ''' <summary>
    ''' Same checks and trace text as the SalDecimal overload, including the method name
    ''' ReportSetNumberVar, so the traces do not show which overload was called.
    ''' </summary>
    Public Shared Function ReportSetNumberVar(ByVal obj As Windows.ISalWindow, _
                                 ByVal arg1 As String, _
                                 ByVal arg2 As SalLong) As Boolean
        If obj Is Nothing Then
            MSS.SalTrace.WriteLine("SalRep", "ReportSetNumberVar", "Object is null", Diagnostics.TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf obj Is SalReportWindow Then
            MSS.SalTrace.WriteLine("SalRep", "ReportSetNumberVar", "Object is wrong type", Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, SalReportWindow).SetNumberVar(arg1, arg2)
    End Function

    Public Shared Function ReportSetObjectVar(ByVal obj As Windows.ISalWindow, _
                                    ByVal arg1 As String, _
                                    ByVal arg2 As String) As Boolean
        If obj Is Nothing Then
            MSS.SalTrace.WriteLine("SalRep", "ReportSetObjectVar", "Object is null", Diagnostics.TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf obj Is SalReportWindow Then
            ' This trace labels the method ReportSetObjVar, while the null-check trace above uses
            ' ReportSetObjectVar, so searching traces for this method needs both names.
            MSS.SalTrace.WriteLine("SalRep", "ReportSetObjVar", "Object is wrong type", Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, SalReportWindow).SetObjectVar(arg1, arg2)
    End Function

    Public Shared Function ReportSetStringVar(ByVal obj As Windows.ISalWindow, ByVal arg1 As String, ByVal arg2 As String) As Boolean
        If obj Is Nothing Then
            MSS.SalTrace.WriteLine("SalRep", "ReportSetStringVar", "Object is null", Diagnostics.TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf obj Is SalReportWindow Then
            MSS.SalTrace.WriteLine("SalRep", "ReportSetStringVar", "Object is wrong type", Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, SalReportWindow).SetStringVar(arg1, arg2)
    End Function

    ''' <summary>
    ''' arg2 is left unchanged when either check fails.
    ''' </summary>
    Public Shared Function ReportGetStringVar(ByVal obj As Windows.ISalWindow, ByVal arg1 As String, ByRef arg2 As String) As Boolean
        If obj Is Nothing Then
            MSS.SalTrace.WriteLine("SalRep", "ReportGetStringVar", "Object is null", Diagnostics.TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf obj Is SalReportWindow Then
            MSS.SalTrace.WriteLine("SalRep", "ReportGetStringVar", "Object is wrong type", Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, SalReportWindow).GetStringVar(arg1, arg2)
    End Function

    ''' <summary>
    ''' Takes no arguments beyond the window; the result is whatever Reset on the window reports.
    ''' </summary>
    Public Shared Function ReportReset(ByVal obj As Windows.ISalWindow) As Boolean
        If obj Is Nothing Then
            MSS.SalTrace.WriteLine("SalRep", "ReportReset", "Object is null", Diagnostics.TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf obj Is SalReportWindow Then
            MSS.SalTrace.WriteLine("SalRep", "ReportReset", "Object is wrong type", Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, SalReportWindow).Reset()
    End Function
End Class
End Namespace
