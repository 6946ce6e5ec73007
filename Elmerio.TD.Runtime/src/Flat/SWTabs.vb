' Static facade that lets callers holding an untyped object reference drive a tab control. Every
' public function follows one pattern: it checks that obj is not Nothing, then that it is a
' Windows.SalTabControl, and otherwise logs a warning through SalTrace and returns a fallback
' instead of throwing. The warning carries the class name, an operation name and the reason. The
' fallback is 0 for Long results and False for Boolean results. When both checks pass, the
' function casts obj once and returns the control's own result, forwarding the remaining arguments
' unchanged; no state is kept, so calls may come in any order.
Imports Elmerio.TD.Runtime.SalSystem

Namespace Flat
''' <summary>
''' NotInheritable, and with its private constructor it serves only as a container for the Shared
''' wrappers below.
''' </summary>
Public NotInheritable Class SWTabs

    ''' <summary>
    ''' Private and empty so that no instance can be created; all members are Shared.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Returns the result of AddTab for arg1, or 0 when obj is missing or of another type, so a
    ''' caller cannot tell that fallback from a 0 produced by the control itself.
    ''' </summary>
    Public Shared Function Add(obj As Object, arg1 As Boolean) As Long
        ' The null test comes first so the trace distinguishes a missing object from a wrong one;
        ' TypeOf on Nothing would also be False but would log the less specific type message.
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "Add", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        ' TypeOf also succeeds for classes derived from SalTabControl, so subclasses are forwarded
        ' as well.
        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "Add", "Object is not the correct type", TraceLevel.Warning)
            Return 0
        End If

        ' This DirectCast cannot throw, because the type test above already proved obj is a
        ' SalTabControl; it is a reference cast with no conversion.
        Return DirectCast(obj, Windows.SalTabControl).AddTab(arg1)
    End Function

    ''' <summary>
    ''' Passes arg1 and arg2 straight to the control's BringToTop; False comes either from the
    ''' control or from a failed check.
    ''' </summary>
    Public Shared Function BringToTop(obj As Object, arg1 As Long, arg2 As Boolean) As Boolean
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "BringToTop", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "BringToTop", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, Windows.SalTabControl).BringToTop(arg1, arg2)
    End Function

    ''' <summary>
    ''' Takes nothing but obj, so the only failure it can report by itself is a missing or
    ''' wrong-typed object.
    ''' </summary>
    Public Shared Function CancelMode(obj As Object) As Boolean
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "CancelMode", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "CancelMode", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, Windows.SalTabControl).CancelMode()
    End Function

    ''' <summary>
    ''' Forwards to ClearTabs rather than to a member named Clear, so searches for the target must
    ''' use that name.
    ''' </summary>
    Public Shared Function Clear(obj As Object, arg1 As Boolean) As Boolean
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "Clear", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "Clear", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, Windows.SalTabControl).ClearTabs(arg1)
    End Function

    ''' <summary>
    ''' Maps to DeleteTab, passing arg1 and arg2 in the same order they arrive.
    ''' </summary>
    Public Shared Function Delete(obj As Object, arg1 As Long, arg2 As Boolean) As Boolean
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "Delete", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "Delete", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, Windows.SalTabControl).DeleteTab(arg1, arg2)
    End Function

    ''' <summary>
    ''' Maps to EnableTab; arg1 and arg2 are forwarded without range or value checks here.
    ''' </summary>
    Public Shared Function Enable(obj As Object, arg1 As Long, arg2 As Boolean) As Boolean
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "Enable", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "Enable", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, Windows.SalTabControl).EnableTab(arg1, arg2)
    End Function

    ''' <summary>
    ''' A 0 result is ambiguous: it is both the fallback for an invalid obj and whatever 0 means to
    ''' FindLabel, so callers needing the difference must consult the trace.
    ''' </summary>
    Public Shared Function FindLabel(obj As Object, arg1 As String) As Long
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "FindLabel", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "FindLabel", "Object is not the correct type", TraceLevel.Warning)
            Return 0
        End If

        Return DirectCast(obj, Windows.SalTabControl).FindLabel(arg1)
    End Function

    ''' <summary>
    ''' Same shape as FindLabel but calls the control's FindName; arg1 is passed on even when it is
    ''' Nothing, since only obj is validated.
    ''' </summary>
    Public Shared Function FindName(obj As Object, arg1 As String) As Long
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "FindName", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "FindName", "Object is not the correct type", TraceLevel.Warning)
            Return 0
        End If

        Return DirectCast(obj, Windows.SalTabControl).FindName(arg1)
    End Function

    ''' <summary>
    ''' Returns 0 for an invalid obj, which looks exactly like a control that reports zero tabs.
    ''' </summary>
    Public Shared Function GetCount(obj As Object) As Long
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "GetCount", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "GetCount", "Object is not the correct type", TraceLevel.Warning)
            Return 0
        End If

        Return DirectCast(obj, Windows.SalTabControl).GetCount()
    End Function

    ''' <summary>
    ''' arg2 is ByRef; on both failure paths it is left exactly as the caller passed it, so its
    ''' contents are only meaningful when True is returned.
    ''' </summary>
    Public Shared Function GetLabel(obj As Object, arg1 As Long, ByRef arg2 As String, arg3 As Long) As Boolean
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "GetLabel", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "GetLabel", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, Windows.SalTabControl).GetLabel(arg1, arg2, arg3)
    End Function

    ''' <summary>
    ''' Mirrors GetLabel against the control's GetName, with the same rule that arg2 keeps its
    ''' incoming value when a check fails.
    ''' </summary>
    Public Shared Function GetName(obj As Object, arg1 As Long, ByRef arg2 As String, arg3 As Long) As Boolean
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "GetName", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "GetName", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, Windows.SalTabControl).GetName(arg1, arg2, arg3)
    End Function

    ''' <summary>
    ''' The fallback 0 is indistinguishable from a 0 returned by the control's GetTop.
    ''' </summary>
    Public Shared Function GetTop(obj As Object) As Long
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "GetTop", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "GetTop", "Object is not the correct type", TraceLevel.Warning)
            Return 0
        End If

        Return DirectCast(obj, Windows.SalTabControl).GetTop()
    End Function

    ''' <summary>
    ''' Only obj is validated; arg1 reaches HideWindow even if it is Nothing.
    ''' </summary>
    Public Shared Function HideWindow(obj As Object, arg1 As Windows.ISalWindow) As Boolean
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "HideWindow", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "HideWindow", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, Windows.SalTabControl).HideWindow(arg1)
    End Function

    ''' <summary>
    ''' Same checks as HideWindow, but forwards to HideWindowAndLabel.
    ''' </summary>
    Public Shared Function HideWindowAndLabel(obj As Object, arg1 As Windows.ISalWindow) As Boolean
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "HideWindowAndLabel", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "HideWindowAndLabel", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, Windows.SalTabControl).HideWindowAndLabel(arg1)
    End Function

    ''' <summary>
    ''' False means either that the control reported no association for arg1 and arg2 or that obj
    ''' was missing or of the wrong type.
    ''' </summary>
    Public Shared Function IsAssociatedWithTab(obj As Object, arg1 As Long, arg2 As Windows.ISalWindow) As Boolean
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "IsAssociatedWithTab", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "IsAssociatedWithTab", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, Windows.SalTabControl).IsAssociatedWithTab(arg1, arg2)
    End Function

    ''' <summary>
    ''' As with IsAssociatedWithTab, False also covers an invalid obj, not only a disabled tab.
    ''' </summary>
    Public Shared Function IsEnabled(obj As Object, arg1 As Long) As Boolean
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "IsEnabled", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "IsEnabled", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, Windows.SalTabControl).IsEnabled(arg1)
    End Function

    ''' <summary>
    ''' Forwards to TabsNext; the public name and the target name differ.
    ''' </summary>
    Public Shared Function NextTab(obj As Object) As Long
        If (obj Is Nothing) Then
            ' The trace logs this operation as "Next", not "NextTab", so log searches must use
            ' that shorter name.
            SalTrace.WriteLine("SWTabs", "Next", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "Next", "Object is not the correct type", TraceLevel.Warning)
            Return 0
        End If

        Return DirectCast(obj, Windows.SalTabControl).TabsNext()
    End Function

    ''' <summary>
    ''' Forwards to TabsPrev.
    ''' </summary>
    Public Shared Function PrevTab(obj As Object) As Long
        If (obj Is Nothing) Then
            ' Logged as "Prev" rather than "PrevTab", matching the convention used for NextTab.
            SalTrace.WriteLine("SWTabs", "Prev", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "Prev", "Object is not the correct type", TraceLevel.Warning)
            Return 0
        End If

        Return DirectCast(obj, Windows.SalTabControl).TabsPrev()
    End Function

    ''' <summary>
    ''' Calls Repaint on the control; the public name Redraw does not match the target member.
    ''' </summary>
    Public Shared Function Redraw(obj As Object) As Boolean
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "Redraw", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "Redraw", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, Windows.SalTabControl).Repaint()
    End Function

    ''' <summary>
    ''' The four Long arguments go to the control's SendMsgToAssociated in the order received, with
    ''' no interpretation here.
    ''' </summary>
    Public Shared Function SendMsgToAssociated(obj As Object, arg1 As Long, arg2 As Long, arg3 As Long, arg4 As Long) As Boolean
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "SendMsgToAssociated", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "SendMsgToAssociated", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, Windows.SalTabControl).SendMsgToAssociated(arg1, arg2, arg3, arg4)
    End Function

    ''' <summary>
    ''' arg2 is passed ByVal here, unlike the ByRef string in GetLabel, so the caller's string is
    ''' never written back.
    ''' </summary>
    Public Shared Function SetLabel(obj As Object, arg1 As Long, arg2 As String, arg3 As Boolean) As Boolean
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "SetLabel", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "SetLabel", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, Windows.SalTabControl).SetLabel(arg1, arg2, arg3)
    End Function

    ''' <summary>
    ''' Forwards arg1 and arg2 unchanged to SetName; only obj is checked.
    ''' </summary>
    Public Shared Function SetName(obj As Object, arg1 As Long, arg2 As String) As Boolean
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "SetName", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "SetName", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, Windows.SalTabControl).SetName(arg1, arg2)
    End Function

    ''' <summary>
    ''' Calls SetRowCount although the public name speaks of pages, so a change to one side must be
    ''' matched on the other.
    ''' </summary>
    Public Shared Function SetPageCount(obj As Object, arg1 As Long, arg2 As Boolean) As Boolean
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "SetPageCount", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "SetPageCount", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, Windows.SalTabControl).SetRowCount(arg1, arg2)
    End Function

    ''' <summary>
    ''' arg1 is forwarded without a null check; the result is the control's own ShowWindow result or
    ''' False on a failed check.
    ''' </summary>
    Public Shared Function ShowWindow(obj As Object, arg1 As Windows.ISalWindow) As Boolean
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "ShowWindow", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "ShowWindow", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, Windows.SalTabControl).ShowWindow(arg1)
    End Function

    ''' <summary>
    ''' Same as ShowWindow but targets ShowWindowAndLabel, the counterpart of HideWindowAndLabel.
    ''' </summary>
    Public Shared Function ShowWindowAndLabel(obj As Object, arg1 As Windows.ISalWindow) As Boolean
        If (obj Is Nothing) Then
            SalTrace.WriteLine("SWTabs", "ShowWindowAndLabel", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If (Not TypeOf obj Is Windows.SalTabControl) Then
            SalTrace.WriteLine("SWTabs", "ShowWindowAndLabel", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, Windows.SalTabControl).ShowWindowAndLabel(arg1)
    End Function
End Class
End Namespace
