' Adapts the emulated list box to the SAL message model. Overrides of the .NET input and focus
' handlers turn mouse, key, click and focus activity into SAL or Windows messages through
' SalWindows.SendMsg. FireNativeEvent, the IMessageable entry point, maps an incoming message to a
' matching event and then hands it to FireClassEvent unless a handler marked it Processed. Focus
' messages rely on two shared SalManagedForm fields to fill wParam with the other control in the
' hand-off: NextControlToGetFocus, set on mouse enter, and LastControlWithFocus, set on focus
' loss. Empty overridable hooks, one per message name, give derived classes a place to add
' behavior.
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.SalSystem.SalNative
Imports Elmerio.TD.Runtime.SalSystem.SalMsgDefs

Namespace Windows

    Partial Public Class VisListBox
        Inherits Elmerio.TD.Runtime.Wpf.Emulation.ListBox
        Implements ISalList
        Implements IMessageable

#Region "Field and Constant Declarations"

        'Our internal fields and constants    


        'Fields that serve as placeholders for certain VPP Emulation methods.
        Public nValue As Long
        ''' <summary>
        ''' Set together with nValue by OnClick just before SAM_Click is sent. nIndex holds the
        ''' index from VisListGetFocusIndex and nValue holds the value at that index, so Clicked
        ''' handlers can read both. No other handler here changes either field.
        ''' </summary>
        Public nIndex As Long

        'Styles

        Public Event ActivateForm As ActivateFormEventHandler
        ''' <summary>
        ''' Together with ActivateForm above, these events are raised only from FireNativeEvent, for
        ''' SAM_CreateComplete, SAM_FetchRowDone and SAM_RowSetContext.
        ''' </summary>
        Public Event CreateComplete As CreateCompleteEventHandler
        Public Event FetchRowDone As FetchRowDoneEventHandler
        Public Event RowSetContext As RowSetContextEventHandler

#End Region

#Region "Object Events and Methods"

#Region "Properties: Property Procedures and Methods"


#End Region

#Region "Methods: Set and Get"


#End Region

#Region ".Net Events"

        ''' <summary>
        ''' The base handler runs first, then SAM_DoubleClick is sent, which FireNativeEvent
        ''' raises as DoubleClicked.
        ''' </summary>
        Public NotOverridable Overrides Sub OnDoubleClick(ByVal e As System.EventArgs)
            MyBase.OnDoubleClick(e)
            ' Both parameters are zero, so a DoubleClicked handler receives no pointer position.
            SalWindows.SendMsg(Me, SalWindows.SAM_DoubleClick, 0, 0) ' WM_AccelDoubleClick 

        End Sub    ' OnDoubleClick

        ''' <summary>
        ''' One WM_MOUSEMOVE is sent per base mouse-move, after the base handler has run, so
        ''' WMMouseMove handlers fire as often as the pointer moves.
        ''' </summary>
        Public NotOverridable Overrides Sub OnMouseMove(ByVal e As Wpf.Emulation.MouseEventArgs)
            MyBase.OnMouseMove(e)
            ' FireNativeEvent raises WM_MOUSEMOVE as WMMouseMove. lParam
            ' carries the pointer coordinates through VisNumberMakeLong, and wParam is zero.
            SalWindows.SendMsg(Me, SalWindows.WM_MOUSEMOVE, SalMsgParam.Zero, SalNumber.VisNumberMakeLong(e.X, e.Y))
        End Sub 'OnMouseMove


        ''' <summary>
        ''' Unlike the other overrides, the whole body sits in a Try block. An exception from the
        ''' base handler, or from any handler reached through SendMsg, is logged as a warning and
        ''' dropped, so it never leaves OnMouseUp.
        ''' </summary>
        Public NotOverridable Overrides Sub OnMouseUp(ByVal e As Wpf.Emulation.MouseEventArgs)
            Try
                MyBase.OnMouseUp(e)

                ' Only a single left or right click sends anything; double clicks (Clicks greater
                ' than 1) and other buttons fall through with no message.
                If e.Button = Forms.MouseButtons.Left Then
                    ' Send the OnClick 
                    If e.Clicks = 1 Then
                        ' SAM_Click raises Clicked. No FireNativeEvent case matches
                        ' VTM_Click, so it only reaches FireClassEvent, unless a handler sets
                        ' Processed.
                        SalWindows.SendMsg(Me, SalWindows.SAM_Click)
                        ' Sent after SAM_Click, so Clicked handlers run before any VTM_Click class
                        ' handling. OnClick also sends SAM_Click, so one left click can produce it
                        ' from both paths if the base raises both events.
                        SalWindows.SendMsg(Me, SalWindows.VTM_Click)
                    End If
                ElseIf e.Button = Forms.MouseButtons.Right Then
                    If e.Clicks = 1 Then
                        ' SAM_ContextMenu raises ContextMenuClick. Here X and Y go as separate
                        ' wParam and lParam, unlike the packed lParam on mouse down.
                        SalWindows.SendMsg(Me, SalWindows.SAM_ContextMenu, e.X, e.Y)
                    End If
                End If
            Catch ex As Exception
                ' Only the exception message is written to the trace; the exception itself goes no
                ' further.
                SalTrace.WriteLine("VisListBox", "Protected NotOverridable Overrides Sub OnMouseUp()", "Exception occurred:  " & ex.Message, TraceLevel.Warning)
            End Try

        End Sub   'OnMouseUp


        Public NotOverridable Overrides Sub OnMouseDown(ByVal e As Wpf.Emulation.MouseEventArgs)
            MyBase.OnMouseDown(e)
            If mBehaviorType = VisListBox.VisListType.Color Then
            End If
            ' Only a right single press sends a message on mouse down; left presses are reported
            ' on mouse up instead.
            If e.Button = Forms.MouseButtons.Right Then
                If e.Clicks = 1 Then
                    ' WM_RBUTTONDOWN raises WMRButtonDown, with the packed coordinates in
                    ' lParam.
                    SalWindows.SendMsg(Me, SalWindows.WM_RBUTTONDOWN, SalMsgParam.Zero, SalNumber.VisNumberMakeLong(e.X, e.Y))
                End If
            End If
        End Sub 'OnMouseDown

        Public Overrides Sub OnMouseEnter(ByVal e As EventArgs)
            MyBase.OnMouseEnter(e)
            ' Records the hovered control as the predicted focus target in shared SalManagedForm
            ' state. OnLostFocus on the control still holding focus passes it as wParam of
            ' SAM_KillFocus. The value stays set after the pointer leaves, because no handler here
            ' clears it.
            SalManagedForm.NextControlToGetFocus = Me
        End Sub

        Public NotOverridable Overrides Sub OnKeyUp(ByVal e As Wpf.Emulation.KeyEventArgs)
            MyBase.OnKeyUp(e)

            ' The key code goes in wParam. WM_KEYUP raises WMKeyUp.
            SalWindows.SendMsg(Me, SalWindows.WM_KEYUP, CLng(e.KeyValue), SalMsgParam.Zero) ' WM_KeyUp


        End Sub  'OnKeyUp


        Public NotOverridable Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            ' wParam names the control that last lost focus, as recorded by OnLostFocus, or is
            ' zero before any control has lost focus. Example: if list A's OnLostFocus runs before
            ' list B's OnGotFocus, A stores itself in LastControlWithFocus and B's SAM_SetFocus
            ' carries A.
            If SalManagedForm.LastControlWithFocus Is Nothing Then
                SalWindows.SendMsg(Me, SalWindows.SAM_SetFocus, SalMsgParam.Zero, SalMsgParam.Zero)
            Else
                SalWindows.SendMsg(Me, SalWindows.SAM_SetFocus, SalManagedForm.LastControlWithFocus, SalMsgParam.Zero)
            End If
        End Sub 'GotFocus

        Public NotOverridable Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)
            ' wParam names the control taking focus. If GetFocus still reports this control, focus
            ' has not moved yet, so the guess left by OnMouseEnter is used; otherwise the window
            ' GetFocus returns is passed. Each branch falls back to zero when it has no control to
            ' report.
            If SalWindows.GetFocus() Is Me Then
                If SalManagedForm.NextControlToGetFocus Is Nothing Then
                    SalWindows.SendMsg(Me, SalWindows.SAM_KillFocus, SalMsgParam.Zero, SalMsgParam.Zero)
                Else
                    SalWindows.SendMsg(Me, SalWindows.SAM_KillFocus, SalManagedForm.NextControlToGetFocus, SalMsgParam.Zero)
                End If
            Else
                If SalWindows.GetFocus() Is Nothing Then
                    SalWindows.SendMsg(Me, SalWindows.SAM_KillFocus, SalMsgParam.Zero, SalMsgParam.Zero)
                Else
                    SalWindows.SendMsg(Me, SalWindows.SAM_KillFocus, SalWindows.GetFocus, SalMsgParam.Zero)
                End If
            End If
            ' Set only after SAM_KillFocus is sent, so KillFocus handlers still see the previous
            ' value. The next OnGotFocus on any control reads this one.
            SalManagedForm.LastControlWithFocus = Me
        End Sub 'LostFocus

        Public NotOverridable Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            ' Only the Picture behavior reacts to selection changes, calling UpdateImages after
            ' the base handler has applied the new index; other list types do nothing more.
            If mBehaviorType = VisListType.Picture Then
                UpdateImages()
            End If
        End Sub 'SelectedIndexChanged

#End Region

#Region "Native SAM Events"
        Public NotOverridable Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            ' The focus index is read first because VisListGetValue takes it as its argument.
            ' Storing both before SAM_Click lets Clicked handlers read nIndex and nValue.
            nIndex = VisListGetFocusIndex()
            nValue = VisListGetValue(nIndex)
            SalWindows.SendMsg(Me, SalWindows.SAM_Click) ' Clicked
        End Sub

        ''' <summary>
        ''' Empty overridable hooks follow, one per native message name. Their bodies do nothing, so
        ''' a derived class can override any of them. FireNativeEvent below raises events and does
        ''' not call these hooks.
        ''' </summary>
        Protected Overridable Sub OnClicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnCreate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnDestroy(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnSetFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnKillFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnTimer(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnContextMenuClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnWMRButtonDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnWMMouseMove(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnWMKeyUp(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnReportStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnReportFetchInit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnReportFetchNext(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnReportFinish(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnReportNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        ''' <summary>
        ''' Unlike the other hooks, this one takes its argument ByRef, matching FireNativeEvent, so
        ''' an override can replace the args object the caller holds.
        ''' </summary>
        Protected Overridable Sub OnUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnAnyEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnAppExit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnAppStartup(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnCaptionDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnCloseForm(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnColumnSelectClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnCornerClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnCornerDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnCountRows(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnDoubleClicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnDroppingDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnDropFiles(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnEndCellTab(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnFetchDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnFetchRow(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnFieldEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnHelp(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnFormPrint(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnRowHeaderClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnRowHeaderDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnRowValidate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnScrollBar(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnSqlError(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnValidate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnActivateForm(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnCreateComplete(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnFetchRowDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnRowSetContext(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        ''' <summary>
        ''' Dispatches by the value of Message: each listed message raises exactly one event with
        ''' the same args object, and a message with no case raises nothing. Every handler sees the
        ''' same MsgEventArgs, so any one of them can set Processed and stop the class-level step
        ''' below. The argument is ByRef, so the caller sees a replaced reference.
        ''' </summary>
        Friend Sub FireNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent
            Select Case MsgEventArgs.Message
                Case SalWindows.SAM_Click
                    RaiseEvent Clicked(MsgEventArgs)
                Case SalWindows.SAM_DoubleClick
                    RaiseEvent DoubleClicked(MsgEventArgs)
                Case SalWindows.SAM_Create
                    RaiseEvent Create(MsgEventArgs)
                Case SalWindows.SAM_Destroy
                    RaiseEvent Destroy(MsgEventArgs)
                Case SalWindows.SAM_SetFocus
                    RaiseEvent SetFocus(MsgEventArgs)
                Case SalWindows.SAM_KillFocus
                    RaiseEvent KillFocus(MsgEventArgs)
                Case SalWindows.SAM_Timer
                    RaiseEvent Timer(MsgEventArgs)
                Case SalWindows.SAM_ContextMenu
                    RaiseEvent ContextMenuClick(MsgEventArgs)
                Case SalWindows.WM_RBUTTONDOWN
                    RaiseEvent WMRButtonDown(MsgEventArgs)
                Case SalWindows.WM_MOUSEMOVE
                    RaiseEvent WMMouseMove(MsgEventArgs)
                Case SalWindows.WM_KEYUP
                    RaiseEvent WMKeyUp(MsgEventArgs)
                Case SalWindows.SAM_ReportStart
                    RaiseEvent ReportStart(MsgEventArgs)
                Case SalWindows.SAM_ReportFetchInit
                    RaiseEvent ReportFetchInit(MsgEventArgs)
                Case SalWindows.SAM_ReportFetchNext
                    RaiseEvent ReportFetchNext(MsgEventArgs)
                Case SalWindows.SAM_ReportFinish
                    RaiseEvent ReportFinish(MsgEventArgs)
                Case SalWindows.SAM_ReportNotify
                    RaiseEvent ReportNotify(MsgEventArgs)
                Case SalWindows.SAM_AnyEdit
                    RaiseEvent AnyEdit(MsgEventArgs)
                Case SalWindows.SAM_AppExit
                    RaiseEvent AppExit(MsgEventArgs)
                Case SalWindows.SAM_AppStartup
                    RaiseEvent AppStartup(MsgEventArgs)
                Case SalWindows.SAM_CaptionDoubleClick
                    RaiseEvent CaptionDoubleClick(MsgEventArgs)
                ' Event names differ from message names here and further down: SAM_Close raises
                ' CloseForm, SAM_DropDown raises DropDown, SAM_Print raises Print and SAM_Activate
                ' raises ActivateForm.
                Case SalWindows.SAM_Close
                    RaiseEvent CloseForm(MsgEventArgs)
                Case SalWindows.SAM_ColumnSelectClick
                    RaiseEvent ColumnSelectClick(MsgEventArgs)
                Case SalWindows.SAM_CornerClick
                    RaiseEvent CornerClick(MsgEventArgs)
                Case SalWindows.SAM_CornerDoubleClick
                    RaiseEvent CornerDoubleClick(MsgEventArgs)
                Case SalWindows.SAM_CountRows
                    RaiseEvent CountRows(MsgEventArgs)
                Case SalWindows.SAM_DropDown
                    RaiseEvent DropDown(MsgEventArgs)
                Case SalWindows.SAM_DropFiles
                    RaiseEvent DropFiles(MsgEventArgs)
                Case SalWindows.SAM_EndCellTab
                    RaiseEvent EndCellTab(MsgEventArgs)
                Case SalWindows.SAM_FetchDone
                    RaiseEvent FetchDone(MsgEventArgs)
                Case SalWindows.SAM_FetchRow
                    RaiseEvent FetchRow(MsgEventArgs)
                Case SalWindows.SAM_FieldEdit
                    RaiseEvent FieldEdit(MsgEventArgs)
                Case SalWindows.SAM_Help
                    RaiseEvent Help(MsgEventArgs)
                Case SalWindows.SAM_Print
                    RaiseEvent Print(MsgEventArgs)
                Case SalWindows.SAM_RowHeaderClick
                    RaiseEvent RowHeaderClick(MsgEventArgs)
                Case SalWindows.SAM_RowHeaderDoubleClick
                    RaiseEvent RowHeaderDoubleClick(MsgEventArgs)
                Case SalWindows.SAM_RowValidate
                    RaiseEvent RowValidate(MsgEventArgs)
                Case SalWindows.SAM_ScrollBar
                    RaiseEvent ScrollBar(MsgEventArgs)
                Case SalWindows.SAM_SqlError
                    RaiseEvent SqlError(MsgEventArgs)
                Case SalWindows.SAM_Validate
                    RaiseEvent Validate(MsgEventArgs)
                Case SalWindows.SAM_Activate
                    RaiseEvent ActivateForm(MsgEventArgs)
                Case SalWindows.SAM_CreateComplete
                    RaiseEvent CreateComplete(MsgEventArgs)
                Case SalWindows.SAM_FetchRowDone
                    RaiseEvent FetchRowDone(MsgEventArgs)
                Case SalWindows.SAM_RowSetContext
                    RaiseEvent RowSetContext(MsgEventArgs)
            End Select
            ' Also runs for messages that matched no case, since nothing here sets Processed.
            ' Example: a Clicked handler that sets Processed to True skips FireClassEvent for that
            ' SAM_Click, while one that leaves it False lets the class handler run next.
            If Not MsgEventArgs.Processed Then
                FireClassEvent(MsgEventArgs)
            End If
        End Sub

#End Region

#End Region

    End Class
End Namespace
