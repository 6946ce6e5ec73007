Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalManagedForm
    Implements IMessageable

    ''' <summary>
    ''' The message events of a form, one per SAL message (the compiled form's handlers attach to
    ''' them), and UserEvent for the program's own messages.
    ''' </summary>
    Public Event Activate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event AnyEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event AppExit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event AppStartup(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event CaptionDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Clicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event CloseForm(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Create(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event CreateComplete(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ColumnSelectClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ContextMenu(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event CornerClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event CornerDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event CountRows(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Destroy(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Dock(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DockChange(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DockResize(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DockResizeNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DoubleClicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DragDropped(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DragEnter(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DroppingDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DropFiles(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event EndCellTab(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event FieldEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event FetchDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event FetchRow(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event FetchRowDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Help(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event KillFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Print(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ReportStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ReportFetchInit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ReportFetchNext(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ReportFinish(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ReportNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event RowHeaderClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event RowHeaderDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event RowValidate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event RowSetContext(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ScrollBar(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event SetFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event SqlError(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Timer(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Validate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event CustControlCmd(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DragCanAutoStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DragStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DragEnd(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DragNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DragExit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DragMove(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event TabChange(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event RTFFileModified(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event RTFFileExists(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event NavResize(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ItemExpanded(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ItemCollapsed(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event NavGroupExpanded(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event NavGroupCollapsed(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event NavChange(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event XMLRowDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event WPFEvent(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event NetException(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event UserEvent(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    ''' <summary>
    ''' Raises the message's event; unless a handler marked it Processed, the class handler runs.
    ''' </summary>
    Friend Sub FireNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent
        Select Case MsgEventArgs.Message
            Case SalWindows.SAM_Activate
                RaiseEvent Activate(MsgEventArgs)
            Case SalWindows.SAM_AnyEdit
                RaiseEvent AnyEdit(MsgEventArgs)
            Case SalWindows.SAM_AppExit
                RaiseEvent AppExit(MsgEventArgs)
            Case SalWindows.SAM_AppStartup
                RaiseEvent AppStartup(MsgEventArgs)
            Case SalWindows.SAM_CaptionDoubleClick
                RaiseEvent CaptionDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_Click
                RaiseEvent Clicked(MsgEventArgs)
            Case SalWindows.SAM_Close
                RaiseEvent CloseForm(MsgEventArgs)
            Case SalWindows.SAM_Create
                RaiseEvent Create(MsgEventArgs)
            Case SalWindows.SAM_CreateComplete
                RaiseEvent CreateComplete(MsgEventArgs)
            Case SalWindows.SAM_ColumnSelectClick
                RaiseEvent ColumnSelectClick(MsgEventArgs)
            Case SalWindows.SAM_ContextMenu
                RaiseEvent ContextMenu(MsgEventArgs)
            Case SalWindows.SAM_CornerClick
                RaiseEvent CornerClick(MsgEventArgs)
            Case SalWindows.SAM_CornerDoubleClick
                RaiseEvent CornerDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_CountRows
                RaiseEvent CountRows(MsgEventArgs)
            Case SalWindows.SAM_Destroy
                RaiseEvent Destroy(MsgEventArgs)
            Case SalWindows.SAM_Dock
                RaiseEvent Dock(MsgEventArgs)
            Case SalWindows.SAM_DockChange
                RaiseEvent DockChange(MsgEventArgs)
            Case SalWindows.SAM_DockResize
                RaiseEvent DockResize(MsgEventArgs)
            Case SalWindows.SAM_DockResizeNotify
                RaiseEvent DockResizeNotify(MsgEventArgs)
            Case SalWindows.SAM_DoubleClick
                RaiseEvent DoubleClicked(MsgEventArgs)
            Case SalWindows.SAM_DragDrop
                RaiseEvent DragDropped(MsgEventArgs)
            Case SalWindows.SAM_DragEnter
                RaiseEvent DragEnter(MsgEventArgs)
            Case SalWindows.SAM_DropDown
                RaiseEvent DroppingDown(MsgEventArgs)
            Case SalWindows.SAM_DropFiles
                RaiseEvent DropFiles(MsgEventArgs)
            Case SalWindows.SAM_EndCellTab
                RaiseEvent EndCellTab(MsgEventArgs)
            Case SalWindows.SAM_FieldEdit
                RaiseEvent FieldEdit(MsgEventArgs)
            Case SalWindows.SAM_FetchDone
                RaiseEvent FetchDone(MsgEventArgs)
            Case SalWindows.SAM_FetchRow
                RaiseEvent FetchRow(MsgEventArgs)
            Case SalWindows.SAM_FetchRowDone
                RaiseEvent FetchRowDone(MsgEventArgs)
            Case SalWindows.SAM_Help
                RaiseEvent Help(MsgEventArgs)
            Case SalWindows.SAM_KillFocus
                RaiseEvent KillFocus(MsgEventArgs)
            Case SalWindows.SAM_Print
                RaiseEvent Print(MsgEventArgs)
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
            Case SalWindows.SAM_RowHeaderClick
                RaiseEvent RowHeaderClick(MsgEventArgs)
            Case SalWindows.SAM_RowHeaderDoubleClick
                RaiseEvent RowHeaderDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_RowValidate
                RaiseEvent RowValidate(MsgEventArgs)
            Case SalWindows.SAM_RowSetContext
                RaiseEvent RowSetContext(MsgEventArgs)
            Case SalWindows.SAM_ScrollBar
                RaiseEvent ScrollBar(MsgEventArgs)
            Case SalWindows.SAM_SetFocus
                RaiseEvent SetFocus(MsgEventArgs)
            Case SalWindows.SAM_SqlError
                RaiseEvent SqlError(MsgEventArgs)
            Case SalWindows.SAM_Timer
                RaiseEvent Timer(MsgEventArgs)
            Case SalWindows.SAM_Validate
                RaiseEvent Validate(MsgEventArgs)
            Case SalWindows.SAM_CustControlCmd
                RaiseEvent CustControlCmd(MsgEventArgs)
            Case SalWindows.SAM_CanAutoStart
                RaiseEvent DragCanAutoStart(MsgEventArgs)
            Case SalWindows.SAM_DragStart
                RaiseEvent DragStart(MsgEventArgs)
            Case SalWindows.SAM_DragEnd
                RaiseEvent DragEnd(MsgEventArgs)
            Case SalWindows.SAM_DragNotify
                RaiseEvent DragNotify(MsgEventArgs)
            Case SalWindows.SAM_DragExit
                RaiseEvent DragExit(MsgEventArgs)
            Case SalWindows.SAM_DragMove
                RaiseEvent DragMove(MsgEventArgs)
            Case SalWindows.SAM_TabChange
                RaiseEvent TabChange(MsgEventArgs)
            Case SalWindows.SAM_RTFFileModified
                RaiseEvent RTFFileModified(MsgEventArgs)
            Case SalWindows.SAM_RTFFileExists
                RaiseEvent RTFFileExists(MsgEventArgs)
            Case SalWindows.SAM_NavResize
                RaiseEvent NavResize(MsgEventArgs)
            Case SalWindows.SAM_ItemExpanded
                RaiseEvent ItemExpanded(MsgEventArgs)
            Case SalWindows.SAM_ItemCollapsed
                RaiseEvent ItemCollapsed(MsgEventArgs)
            Case SalWindows.SAM_NavGroupExpanded
                RaiseEvent NavGroupExpanded(MsgEventArgs)
            Case SalWindows.SAM_NavGroupCollapsed
                RaiseEvent NavGroupCollapsed(MsgEventArgs)
            Case SalWindows.SAM_NavChange
                RaiseEvent NavChange(MsgEventArgs)
            Case SalWindows.SAM_XMLRowDone
                RaiseEvent XMLRowDone(MsgEventArgs)
            Case SalWindows.SAM_WPFEvent
                RaiseEvent WPFEvent(MsgEventArgs)
            Case SalWindows.SAM_NetException
                RaiseEvent NetException(MsgEventArgs)
        End Select
        If Not MsgEventArgs.Processed Then FireClassEvent(MsgEventArgs)
    End Sub

    ''' <summary>
    ''' Calls the class handler of the message; the program's own messages go to OnUserEvent.
    ''' </summary>
    Friend Sub FireClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireClassEvent
        Select Case MsgEventArgs.Message
            Case SalWindows.SAM_Activate
                OnActivate(MsgEventArgs)
            Case SalWindows.SAM_AnyEdit
                OnAnyEdit(MsgEventArgs)
            Case SalWindows.SAM_AppExit
                OnAppExit(MsgEventArgs)
            Case SalWindows.SAM_AppStartup
                OnAppStartup(MsgEventArgs)
            Case SalWindows.SAM_CaptionDoubleClick
                OnCaptionDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_Click
                OnClicked(MsgEventArgs)
            Case SalWindows.SAM_Close
                OnCloseForm(MsgEventArgs)
            Case SalWindows.SAM_Create
                OnCreate(MsgEventArgs)
            Case SalWindows.SAM_CreateComplete
                OnCreateComplete(MsgEventArgs)
            Case SalWindows.SAM_ColumnSelectClick
                OnColumnSelectClick(MsgEventArgs)
            Case SalWindows.SAM_ContextMenu
                OnContextMenu(MsgEventArgs)
            Case SalWindows.SAM_CornerClick
                OnCornerClick(MsgEventArgs)
            Case SalWindows.SAM_CornerDoubleClick
                OnCornerDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_CountRows
                OnCountRows(MsgEventArgs)
            Case SalWindows.SAM_Destroy
                OnDestroy(MsgEventArgs)
            Case SalWindows.SAM_Dock
                OnDock(MsgEventArgs)
            Case SalWindows.SAM_DockChange
                OnDockChange(MsgEventArgs)
            Case SalWindows.SAM_DockResize
                OnDockResize(MsgEventArgs)
            Case SalWindows.SAM_DockResizeNotify
                OnDockResizeNotify(MsgEventArgs)
            Case SalWindows.SAM_DoubleClick
                OnDoubleClicked(MsgEventArgs)
            Case SalWindows.SAM_DragDrop
                OnDragDropped(MsgEventArgs)
            Case SalWindows.SAM_DragEnter
                OnDragEnter(MsgEventArgs)
            Case SalWindows.SAM_DropDown
                OnDroppingDown(MsgEventArgs)
            Case SalWindows.SAM_DropFiles
                OnDropFiles(MsgEventArgs)
            Case SalWindows.SAM_EndCellTab
                OnEndCellTab(MsgEventArgs)
            Case SalWindows.SAM_FieldEdit
                OnFieldEdit(MsgEventArgs)
            Case SalWindows.SAM_FetchDone
                OnFetchDone(MsgEventArgs)
            Case SalWindows.SAM_FetchRow
                OnFetchRow(MsgEventArgs)
            Case SalWindows.SAM_FetchRowDone
                OnFetchRowDone(MsgEventArgs)
            Case SalWindows.SAM_Help
                OnHelp(MsgEventArgs)
            Case SalWindows.SAM_KillFocus
                OnKillFocus(MsgEventArgs)
            Case SalWindows.SAM_Print
                OnPrint(MsgEventArgs)
            Case SalWindows.SAM_ReportStart
                OnReportStart(MsgEventArgs)
            Case SalWindows.SAM_ReportFetchInit
                OnReportFetchInit(MsgEventArgs)
            Case SalWindows.SAM_ReportFetchNext
                OnReportFetchNext(MsgEventArgs)
            Case SalWindows.SAM_ReportFinish
                OnReportFinish(MsgEventArgs)
            Case SalWindows.SAM_ReportNotify
                OnReportNotify(MsgEventArgs)
            Case SalWindows.SAM_RowHeaderClick
                OnRowHeaderClick(MsgEventArgs)
            Case SalWindows.SAM_RowHeaderDoubleClick
                OnRowHeaderDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_RowValidate
                OnRowValidate(MsgEventArgs)
            Case SalWindows.SAM_RowSetContext
                OnRowSetContext(MsgEventArgs)
            Case SalWindows.SAM_ScrollBar
                OnScrollBar(MsgEventArgs)
            Case SalWindows.SAM_SetFocus
                OnSetFocus(MsgEventArgs)
            Case SalWindows.SAM_SqlError
                OnSqlError(MsgEventArgs)
            Case SalWindows.SAM_Timer
                OnTimer(MsgEventArgs)
            Case SalWindows.SAM_Validate
                OnValidate(MsgEventArgs)
            Case SalWindows.SAM_CustControlCmd
                OnCustControlCmd(MsgEventArgs)
            Case SalWindows.SAM_CanAutoStart
                OnDragCanAutoStart(MsgEventArgs)
            Case SalWindows.SAM_DragStart
                OnDragStart(MsgEventArgs)
            Case SalWindows.SAM_DragEnd
                OnDragEnd(MsgEventArgs)
            Case SalWindows.SAM_DragNotify
                OnDragNotify(MsgEventArgs)
            Case SalWindows.SAM_DragExit
                OnDragExit(MsgEventArgs)
            Case SalWindows.SAM_DragMove
                OnDragMove(MsgEventArgs)
            Case SalWindows.SAM_TabChange
                OnTabChange(MsgEventArgs)
            Case SalWindows.SAM_RTFFileModified
                OnRTFFileModified(MsgEventArgs)
            Case SalWindows.SAM_RTFFileExists
                OnRTFFileExists(MsgEventArgs)
            Case SalWindows.SAM_NavResize
                OnNavResize(MsgEventArgs)
            Case SalWindows.SAM_ItemExpanded
                OnItemExpanded(MsgEventArgs)
            Case SalWindows.SAM_ItemCollapsed
                OnItemCollapsed(MsgEventArgs)
            Case SalWindows.SAM_NavGroupExpanded
                OnNavGroupExpanded(MsgEventArgs)
            Case SalWindows.SAM_NavGroupCollapsed
                OnNavGroupCollapsed(MsgEventArgs)
            Case SalWindows.SAM_NavChange
                OnNavChange(MsgEventArgs)
            Case SalWindows.SAM_XMLRowDone
                OnXMLRowDone(MsgEventArgs)
            Case SalWindows.SAM_WPFEvent
                OnWPFEvent(MsgEventArgs)
            Case SalWindows.SAM_NetException
                OnNetException(MsgEventArgs)
            Case Is >= SalWindows.SAM_User
                OnUserEvent(MsgEventArgs)
        End Select
    End Sub

    ''' <summary>
    ''' UserEvent is raised first; OnUserEvent runs unless a handler marked the message Processed.
    ''' </summary>
    Friend Sub FireUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireUserEvent
        RaiseEvent UserEvent(MsgEventArgs)
        If Not MsgEventArgs.Processed Then OnUserEvent(MsgEventArgs)
    End Sub

    ''' <summary>
    ''' The class handlers of the form's messages. A form class of the program overrides those it
    ''' handles; the rest do nothing.
    ''' </summary>
    Protected Overridable Sub OnActivate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnAnyEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnAppExit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnAppStartup(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCaptionDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnClicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCloseForm(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCreate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCreateComplete(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnColumnSelectClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnContextMenu(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCornerClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCornerDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCountRows(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDestroy(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDock(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDockChange(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDockResize(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDockResizeNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDoubleClicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragDropped(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragEnter(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDroppingDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDropFiles(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnEndCellTab(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFieldEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFetchDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFetchRow(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFetchRowDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnHelp(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnKillFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnPrint(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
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

    Protected Overridable Sub OnRowHeaderClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowHeaderDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowValidate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowSetContext(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnScrollBar(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnSetFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnSqlError(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnTimer(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnValidate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCustControlCmd(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragCanAutoStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragEnd(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragExit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragMove(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnTabChange(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRTFFileModified(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRTFFileExists(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnNavResize(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnItemExpanded(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnItemCollapsed(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnNavGroupExpanded(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnNavGroupCollapsed(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnNavChange(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnXMLRowDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWPFEvent(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnNetException(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnUserEvent(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Public ReadOnly Property hwnd() As Integer Implements IMessageable.hwnd
        Get
            Return SalControlWindow.Hwnd(Me)
        End Get
    End Property

End Class
End Namespace
