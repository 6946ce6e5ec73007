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
        SalMessageDispatch.FireNativeEvent(Me, MsgEventArgs)
    End Sub

    ''' <summary>
    ''' Calls the class handler of the message; the program's own messages go to OnUserEvent.
    ''' </summary>
    Friend Sub FireClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireClassEvent
        SalMessageDispatch.FireClassEvent(Me, MsgEventArgs)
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
