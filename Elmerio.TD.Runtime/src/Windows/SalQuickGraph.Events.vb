Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalQuickGraph

    ''' <summary>
    ''' The message events this control raises from FireNativeEvent, one per message.
    ''' </summary>
    Public Event ActivateForm(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Each event is a Sub-style event with no return value, so a handler can pass anything back
    ''' only through the WindowsMsgEventArgs it receives.
    ''' </summary>
    Public Event UserEvent(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event AnyEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event AppExit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event AppStartup(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event CaptionDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Callers subscribe with AddHandler, or by holding the control WithEvents and writing Handles
    ''' on a Sub that takes one WindowsMsgEventArgs; RaiseEvent on an event with no subscribers does
    ''' nothing, so no event here needs a handler.
    ''' </summary>
    Public Event Clicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event CloseForm(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ColumnSelectClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ContextMenuClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event CornerClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event CornerDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event CountRows(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Create(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event CreateComplete(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Destroy(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DoubleClicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DropDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DropFiles(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event EndCellTab(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event FetchDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' FetchRow, FetchRowDone and FetchDone are separate events, so a handler attached to one is
    ''' not called for the others.
    ''' </summary>
    Public Event FetchRow(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event FetchRowDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event FieldEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Help(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event KillFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' The Report events are likewise separate, so subscribing to ReportStart alone does not
    ''' deliver ReportFetchInit, ReportFetchNext, ReportNotify or ReportFinish.
    ''' </summary>
    Public Event ReportFetchInit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ReportFetchNext(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ReportFinish(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ReportNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ReportStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event RowHeaderClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event RowHeaderDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event RowSetContext(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event RowValidate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ScrollBar(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' SetFocus and KillFocus are events, not calls that move focus; as with every event here, only
    ''' code inside SalQuickGraph can raise them.
    ''' </summary>
    Public Event SetFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event SqlError(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Validate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' When several handlers are attached to one event, RaiseEvent calls them one after another in
    ''' the order they were added, and each gets the same argument.
    ''' </summary>
    Public Event WMChar(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event WMKeyDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Timer(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Print(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

End Class
End Namespace
