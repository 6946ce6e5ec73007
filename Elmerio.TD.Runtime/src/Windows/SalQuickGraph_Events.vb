Namespace Windows
Partial Public Class SalQuickGraph
    Inherits Elmerio.TD.Runtime.Wpf.Emulation.Panel

    ''' <summary>
    ''' Runs the control's default handler for a message. Codes below 16384 that are not listed here
    ''' fall through with no effect.
    ''' </summary>
    Public Sub FireClassEvent(ByRef MsgEventArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs) Implements IMessageable.FireClassEvent

        ' MsgEventArgs is passed ByRef and handed unchanged to the chosen handler, so whatever
        ' that handler sets on it is what the caller of FireClassEvent sees afterwards. Select
        ' Case compares Message against each Case from the top and runs only the first one that
        ' matches.
        Select Case MsgEventArgs.Message
            Case SalWindows.SAM_Create
                Call Me.OnCreate(MsgEventArgs)
            Case SalWindows.SAM_Destroy
                Call Me.OnDestroy(MsgEventArgs)
            Case SalWindows.SAM_SetFocus
                Call Me.OnSetFocus(MsgEventArgs)
            ' SAM_KillFocus here and WM_KILLFOCUS further down go to two different handlers,
            ' OnKillFocus and OnWMKillFocus. A single message code reaches only one of them, the
            ' one whose Case matches first.
            Case SalWindows.SAM_KillFocus
                Call Me.OnKillFocus(MsgEventArgs)
            Case SalWindows.SAM_AnyEdit
                Call Me.OnAnyEdit(MsgEventArgs)
            Case SalWindows.SAM_FieldEdit
                Call Me.OnFieldEdit(MsgEventArgs)
            Case SalWindows.SAM_Validate
                Call Me.OnValidate(MsgEventArgs)
            Case SalWindows.SAM_Timer
                Call Me.OnTimer(MsgEventArgs)
            ' Several default handlers are named differently from their message. SAM_ContextMenu
            ' runs OnContextMenuClick, SAM_Click runs OnClicked, SAM_Close runs OnCloseForm,
            ' SAM_DropDown runs OnDroppingDown and SAM_Activate runs OnActivateForm. Match on the
            ' constant, not the name, when adding or moving a case.
            Case SalWindows.SAM_ContextMenu
                Call Me.OnContextMenuClick(MsgEventArgs)
            ' From here the raw WM_ window codes are mixed with the SAM_ codes in the same Select.
            ' Both are read from the one Message field, so they are told apart only by their
            ' numeric value.
            Case SalWindows.WM_CHAR
                Call Me.OnWMChar(MsgEventArgs)
            Case SalWindows.WM_KEYDOWN
                Call Me.OnWMKeyDown(MsgEventArgs)
            Case SalWindows.WM_KEYUP
                Call Me.OnWMKeyUp(MsgEventArgs)
            Case SalWindows.WM_LBUTTONDOWN
                Call Me.OnWMLButtonDown(MsgEventArgs)
            Case SalWindows.WM_RBUTTONDOWN
                Call Me.OnWMRButtonDown(MsgEventArgs)
            Case SalWindows.WM_LBUTTONDBLCLK
                Call Me.OnWMLButtonDblClk(MsgEventArgs)
            Case SalWindows.WM_MOUSEMOVE
                Call Me.OnWMMouseMove(MsgEventArgs)
            Case SalWindows.WM_KILLFOCUS
                Call Me.OnWMKillFocus(MsgEventArgs)
            Case SalWindows.WM_LBUTTONUP
                Call Me.OnWMLButtonUp(MsgEventArgs)
            ' The five report messages each get their own handler. Nothing in this method enforces
            ' an order among them, so any sequencing depends on whatever sends the messages.
            Case SalWindows.SAM_ReportStart
                Call Me.OnReportStart(MsgEventArgs)
            Case SalWindows.SAM_ReportFetchInit
                Call Me.OnReportFetchInit(MsgEventArgs)
            Case SalWindows.SAM_ReportFetchNext
                Call Me.OnReportFetchNext(MsgEventArgs)
            Case SalWindows.SAM_ReportFinish
                Call Me.OnReportFinish(MsgEventArgs)
            Case SalWindows.SAM_ReportNotify
                Call Me.OnReportNotify(MsgEventArgs)
            Case SalWindows.SAM_AppExit
                Call Me.OnAppExit(MsgEventArgs)
            Case SalWindows.SAM_AppStartup
                Call Me.OnAppStartup(MsgEventArgs)
            Case SalWindows.SAM_CaptionDoubleClick
                Call Me.OnCaptionDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_Click
                Call Me.OnClicked(MsgEventArgs)
            Case SalWindows.SAM_Close
                Call Me.OnCloseForm(MsgEventArgs)
            Case SalWindows.SAM_ColumnSelectClick
                Call Me.OnColumnSelectClick(MsgEventArgs)
            Case SalWindows.SAM_CornerClick
                Call Me.OnCornerClick(MsgEventArgs)
            Case SalWindows.SAM_CornerDoubleClick
                Call Me.OnCornerDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_CountRows
                Call Me.OnCountRows(MsgEventArgs)
            Case SalWindows.SAM_DoubleClick
                Call Me.OnDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_DropDown
                Call Me.OnDroppingDown(MsgEventArgs)
            Case SalWindows.SAM_DropFiles
                Call Me.OnDropFiles(MsgEventArgs)
            Case SalWindows.SAM_EndCellTab
                Call Me.OnEndCellTab(MsgEventArgs)
            Case SalWindows.SAM_FetchDone
                Call Me.OnFetchDone(MsgEventArgs)
            Case SalWindows.SAM_FetchRow
                Call Me.OnFetchRow(MsgEventArgs)
            Case SalWindows.SAM_Help
                Call Me.OnHelp(MsgEventArgs)
            Case SalWindows.SAM_Print
                Call Me.OnPrint(MsgEventArgs)
            Case SalWindows.SAM_RowHeaderClick
                Call Me.OnRowHeaderClick(MsgEventArgs)
            Case SalWindows.SAM_RowHeaderDoubleClick
                Call Me.OnRowHeaderDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_RowValidate
                Call Me.OnRowValidate(MsgEventArgs)
            Case SalWindows.SAM_ScrollBar
                Call Me.OnScrollBar(MsgEventArgs)
            Case SalWindows.SAM_SqlError
                Call Me.OnSqlError(MsgEventArgs)
            Case SalWindows.SAM_Timer
                Call Me.OnTimer(MsgEventArgs)
            Case SalWindows.SAM_Activate
                Call Me.OnActivateForm(MsgEventArgs)
            ' SAM_CreateComplete is a separate code from SAM_Create and runs its own handler,
            ' OnCreateComplete. This method does not chain the two; each runs only when its own
            ' message arrives.
            Case SalWindows.SAM_CreateComplete
                Call Me.OnCreateComplete(MsgEventArgs)
            Case SalWindows.SAM_FetchRowDone
                Call Me.OnFetchRowDone(MsgEventArgs)
            Case SalWindows.SAM_RowSetContext
                Call Me.OnRowSetContext(MsgEventArgs)
            Case SalWindows.SAM_WPFEvent
                Call Me.OnWPFEvent(MsgEventArgs)
            ' The code 1026 is written as a literal rather than a SalWindows constant, so a search
            ' for constant names will not find it. It is routed to OnHotNotify here and raises
            ' HotNotify in FireNativeEvent, so search for the number when tracing it.
            Case 1026
                Call Me.OnHotNotify(MsgEventArgs)
            ' Every code at or above 16384 goes to OnUserEvent. All the specific codes above are
            ' below 16384, so none of them is captured by this range.
            Case Is >= SalWindows.SAM_User
                ' OnUserEvent gets the raw code and must read Message itself to tell user codes
                ' apart. For example, Message 16389 matches none of the earlier cases and
                ' satisfies 16389 >= 16384, so OnUserEvent runs. Because the test is >=, the
                ' boundary code 16384 also lands here.
                Call Me.OnUserEvent(MsgEventArgs)
        End Select
    End Sub

    ''' <summary>
    ''' Raises the public event matching the message, then runs the default handler unless a
    ''' subscriber set Processed. A new message code needs a Case here and in FireClassEvent.
    ''' Without both, it either raises an event with no default handler or gets a default handler
    ''' with no event.
    ''' </summary>
    Public Sub FireNativeEvent(ByRef MsgEventArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent

        ' Only the first matching Case runs, so each code raises at most one event.
        Select Case MsgEventArgs.Message
            ' With no subscribers attached, RaiseEvent does nothing. Processed then keeps whatever
            ' value it came in with, and the default handler decision below rests on that value
            ' alone.
            Case SalWindows.SAM_Create
                RaiseEvent Create(MsgEventArgs)
            Case SalWindows.SAM_Destroy
                RaiseEvent Destroy(MsgEventArgs)
            Case SalWindows.SAM_SetFocus
                RaiseEvent SetFocus(MsgEventArgs)
            Case SalWindows.SAM_KillFocus
                RaiseEvent KillFocus(MsgEventArgs)
            Case SalWindows.SAM_Validate
                RaiseEvent Validate(MsgEventArgs)
            Case SalWindows.SAM_AnyEdit
                RaiseEvent AnyEdit(MsgEventArgs)
            Case SalWindows.SAM_FieldEdit
                RaiseEvent FieldEdit(MsgEventArgs)
            Case SalWindows.SAM_Timer
                RaiseEvent Timer(MsgEventArgs)
            Case SalWindows.SAM_ContextMenu
                RaiseEvent ContextMenuClick(MsgEventArgs)
            ' The WM_ cases raise events named after the raw window message, separate from the
            ' SAM_ events. A subscriber to KillFocus is not called for WM_KILLFOCUS, which raises
            ' WMKillFocus instead.
            Case SalWindows.WM_CHAR
                RaiseEvent WMChar(MsgEventArgs)
            Case SalWindows.WM_KEYDOWN
                RaiseEvent WMKeyDown(MsgEventArgs)
            Case SalWindows.WM_KEYUP
                RaiseEvent WMKeyUp(MsgEventArgs)
            Case SalWindows.WM_LBUTTONDOWN
                RaiseEvent WMLButtonDown(MsgEventArgs)
            Case SalWindows.WM_RBUTTONDOWN
                RaiseEvent WMRButtonDown(MsgEventArgs)
            Case SalWindows.WM_LBUTTONDBLCLK
                RaiseEvent WMLButtonDblClk(MsgEventArgs)
            Case SalWindows.WM_MOUSEMOVE
                RaiseEvent WMMouseMove(MsgEventArgs)
            Case SalWindows.WM_KILLFOCUS
                RaiseEvent WMKillFocus(MsgEventArgs)
            Case SalWindows.WM_LBUTTONUP
                RaiseEvent WMLButtonUp(MsgEventArgs)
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
            Case SalWindows.SAM_AppExit
                RaiseEvent AppExit(MsgEventArgs)
            Case SalWindows.SAM_AppStartup
                RaiseEvent AppStartup(MsgEventArgs)
            Case SalWindows.SAM_CaptionDoubleClick
                RaiseEvent CaptionDoubleClick(MsgEventArgs)
            ' Unlike the DoubleClick and DropDown pairs below, these events share names with their
            ' default handlers. Clicked pairs with OnClicked, CloseForm with OnCloseForm and,
            ' further down, ActivateForm with OnActivateForm.
            Case SalWindows.SAM_Click
                RaiseEvent Clicked(MsgEventArgs)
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
            ' The event name differs from the default handler, which is OnDoubleClick. Search by
            ' code, not by name, when pairing the two methods.
            Case SalWindows.SAM_DoubleClick
                RaiseEvent DoubleClicked(MsgEventArgs)
            ' The event name differs from the default handler, which is OnDroppingDown.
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
            Case SalWindows.SAM_Activate
                RaiseEvent ActivateForm(MsgEventArgs)
            Case SalWindows.SAM_CreateComplete
                RaiseEvent CreateComplete(MsgEventArgs)
            Case SalWindows.SAM_FetchRowDone
                RaiseEvent FetchRowDone(MsgEventArgs)
            Case SalWindows.SAM_RowSetContext
                RaiseEvent RowSetContext(MsgEventArgs)
            Case SalWindows.SAM_WPFEvent
                RaiseEvent WPFEvent(MsgEventArgs)
            ' This Select has no case for 16384 and above, so user messages raise no public event.
            ' They reach OnUserEvent only through the call below, and only when Processed is still
            ' False.
            Case 1026
                ' The literal 1026 raises HotNotify. If no subscriber marks the message processed,
                ' OnHotNotify then runs through the matching literal case in FireClassEvent.
                RaiseEvent HotNotify(MsgEventArgs)
        End Select

        ' Processed is read after all subscribers have run, so any one of them can suppress the
        ' default handler. Because the check comes after the events, the default handler never
        ' runs before the subscribers.
        If Not MsgEventArgs.Processed Then
            ' This method never clears Processed, so a caller that passes it in already True skips
            ' the default handler even when no subscriber ran. FireClassEvent repeats the Select
            ' on Message, so only the codes it lists, plus codes of 16384 and above, do anything
            ' there. For example, a SAM_Help message left unprocessed raises Help above and then
            ' runs OnHelp.
            Call Me.FireClassEvent(MsgEventArgs)
        End If

    End Sub


End Class
End Namespace
