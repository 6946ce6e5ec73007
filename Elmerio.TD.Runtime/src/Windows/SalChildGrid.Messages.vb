Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalChildGrid

    ''' <summary>
    ''' Subclasses override this hook for the program's own messages (SAM_User and above).
    ''' </summary>
    Protected Overridable Sub OnUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' Calls the class handler of the message; the program's own messages go to OnUserEvent.
    ''' </summary>
    Friend Sub FireClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireClassEvent
        ' Each message number is tested against the cases in order, and only the first match runs.
        ' A number below SAM_User with no case of its own falls through, and nothing is called.
        ' MsgEventArgs is passed on ByRef, so a handler can change it and the caller sees the
        ' change.
        Select Case MsgEventArgs.Message
            Case SalWindows.SAM_Activate
                OnActivateForm(MsgEventArgs)
            Case SalWindows.SAM_AnyEdit
                OnAnyEdit(MsgEventArgs)
            Case SalWindows.SAM_AppExit
                OnAppExit(MsgEventArgs)
            Case SalWindows.SAM_AppStartup
                OnAppStartup(MsgEventArgs)
            Case SalWindows.SAM_Close
                OnCloseForm(MsgEventArgs)
            Case SalWindows.SAM_ContextMenu
                OnContextMenuClick(MsgEventArgs)
            Case SalWindows.SAM_CountRows
                OnCountRows(MsgEventArgs)
            Case SalWindows.SAM_Create
                OnCreate(MsgEventArgs)
            Case SalWindows.SAM_CreateComplete
                OnCreateComplete(MsgEventArgs)
            Case SalWindows.SAM_Destroy
                OnDestroy(MsgEventArgs)
            Case SalWindows.SAM_DoubleClick
                OnDoubleClicked(MsgEventArgs)
            ' Some handler names do not mirror their message. SAM_CanAutoStart goes to
            ' OnDragCanAutoStart, SAM_DropDown to OnDroppingDown, and SAM_FetchRow to
            ' OnFetchedRow, so trace by message constant rather than by handler name.
            Case SalWindows.SAM_CanAutoStart
                OnDragCanAutoStart(MsgEventArgs)
            Case SalWindows.SAM_DragDrop
                OnDragDropped(MsgEventArgs)
            Case SalWindows.SAM_DragEnd
                OnDragEnd(MsgEventArgs)
            Case SalWindows.SAM_DragEnter
                OnDragEnter(MsgEventArgs)
            Case SalWindows.SAM_DragExit
                OnDragExit(MsgEventArgs)
            Case SalWindows.SAM_DragMove
                OnDragMove(MsgEventArgs)
            Case SalWindows.SAM_DragNotify
                OnDragNotify(MsgEventArgs)
            Case SalWindows.SAM_DragStart
                OnDragStart(MsgEventArgs)
            Case SalWindows.SAM_DropFiles
                OnDropFiles(MsgEventArgs)
            Case SalWindows.SAM_DropDown
                OnDroppingDown(MsgEventArgs)
            Case SalWindows.SAM_EndCellTab
                OnEndCellTab(MsgEventArgs)
            Case SalWindows.SAM_FetchDone
                OnFetchDone(MsgEventArgs)
            Case SalWindows.SAM_FetchRowDone
                OnFetchRowDone(MsgEventArgs)
            Case SalWindows.SAM_FetchRow
                OnFetchedRow(MsgEventArgs)
            Case SalWindows.SAM_FieldEdit
                OnFieldEdit(MsgEventArgs)
            Case SalWindows.SAM_Help
                OnHelp(MsgEventArgs)
            Case SalWindows.SAM_KillFocus
                OnKillFocus(MsgEventArgs)
            Case SalWindows.SAM_Print
                OnPrint(MsgEventArgs)
            Case SalWindows.SAM_ReportFetchInit
                OnReportFetchInit(MsgEventArgs)
            Case SalWindows.SAM_ReportFetchNext
                OnReportFetchNext(MsgEventArgs)
            Case SalWindows.SAM_ReportFinish
                OnReportFinish(MsgEventArgs)
            Case SalWindows.SAM_ReportNotify
                OnReportNotify(MsgEventArgs)
            Case SalWindows.SAM_ReportStart
                OnReportStart(MsgEventArgs)
            Case SalWindows.SAM_RowHeaderClick
                OnRowHeaderClick(MsgEventArgs)
            Case SalWindows.SAM_RowHeaderDoubleClick
                OnRowHeaderDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_RowSetContext
                OnRowSetContext(MsgEventArgs)
            Case SalWindows.SAM_RowValidate
                OnRowValidate(MsgEventArgs)
            Case SalWindows.SAM_ScrollBar
                OnScrollBar(MsgEventArgs)
            Case SalWindows.SAM_SetFocus
                OnSetFocus(MsgEventArgs)
            Case SalWindows.SAM_SqlError
                OnSqlError(MsgEventArgs)
            Case SalWindows.SAM_TblDoDetails
                OnTblDoDetails(MsgEventArgs)
            Case SalWindows.SAM_Timer
                OnTimer(MsgEventArgs)
            Case SalWindows.SAM_Validate
                OnValidate(MsgEventArgs)
            ' Raw WM_ messages share this one switch with the SAM_ messages. If a WM_ constant
            ' ever equalled a SAM_ value, the earlier case would take it and the later handler
            ' would never run.
            Case SalWindows.WM_CHAR
                OnWMChar(MsgEventArgs)
            Case SalWindows.WM_CLEAR
                OnWMClear(MsgEventArgs)
            Case SalWindows.WM_CUT
                OnWMCut(MsgEventArgs)
            Case SalWindows.WM_KEYDOWN
                OnWMKeyDown(MsgEventArgs)
            Case SalWindows.WM_KEYUP
                OnWMKeyUp(MsgEventArgs)
            Case SalWindows.WM_LBUTTONDBLCLK
                OnWMLButtonDblClk(MsgEventArgs)
            Case SalWindows.WM_LBUTTONDOWN
                OnWMLButtonDown(MsgEventArgs)
            Case SalWindows.WM_LBUTTONUP
                OnWMLButtonUp(MsgEventArgs)
            Case SalWindows.WM_MOUSEMOVE
                OnWMMouseMove(MsgEventArgs)
            Case SalWindows.WM_PASTE
                OnWMPaste(MsgEventArgs)
            Case SalWindows.WM_RBUTTONDBLCLK
                OnWMRButtonDblClk(MsgEventArgs)
            Case SalWindows.WM_RBUTTONDOWN
                OnWMRButtonDown(MsgEventArgs)
            Case SalWindows.WM_RBUTTONUP
                OnWMRButtonUp(MsgEventArgs)
            Case SalWindows.WM_SIZE
                OnWMSize(MsgEventArgs)
            Case SalWindows.SAM_XMLRowDone
                OnXMLRowDone(MsgEventArgs)
            ' This catch-all comes last, so it only gets numbers at or above SAM_User that no case
            ' above already matched. Moving it higher would send such messages to OnUserEvent
            ' instead of their own handler.
            Case Is >= SalWindows.SAM_User
                OnUserEvent(MsgEventArgs)
        End Select
    End Sub

    ''' <summary>
    ''' UserEvent is raised first; OnUserEvent runs unless a handler marked the message Processed.
    ''' </summary>
    Friend Sub FireUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireUserEvent
        ' Listeners of UserEvent run before the overridable hook and receive the same ByRef
        ' arguments. Setting Processed in a listener therefore keeps OnUserEvent from running.
        RaiseEvent UserEvent(MsgEventArgs)
        ' Processed is read only after every listener has returned. With no listener attached,
        ' RaiseEvent does nothing and Processed stays as the caller set it, so OnUserEvent runs
        ' whenever it arrives False.
        If Not MsgEventArgs.Processed Then OnUserEvent(MsgEventArgs)
    End Sub

    Public ReadOnly Property hwnd() As Integer Implements IMessageable.hwnd
        Get
            ' The handle is not cached in the grid. Each read asks SalControlWindow for the handle
            ' of this instance.
            Return SalControlWindow.Hwnd(Me)
        End Get
    End Property

End Class
End Namespace
