Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalListBox

    ''' <summary>
    ''' The message events this control raises from FireNativeEvent, one per message.
    ''' </summary>
    Public Event ActivateForm As ActivateFormEventHandler
    ''' <summary>
    ''' Each event takes its own handler delegate type, so a handler must match that delegate's
    ''' signature. Only code inside this class, in any of its partial files, can raise these events
    ''' with RaiseEvent, and other classes can only attach and remove handlers. Raising an event
    ''' with no attached handlers does nothing.
    ''' </summary>
    Public Event AnyEdit As AnyEditEventHandler
    Public Event AppExit As AppExitEventHandler
    Public Event AppStartup As AppStartupEventHandler
    Public Event CaptionDoubleClick As CaptionDoubleClickEventHandler
    Public Event Clicked As ClickedEventHandler
    Public Event CloseForm As CloseFormEventHandler
    Public Event ColumnSelectClick As ColumnSelectClickEventHandler
    Public Event ContextMenuClick As ContextMenuClickEventHandler
    Public Event CornerClick As CornerClickEventHandler
    Public Event CornerDoubleClick As CornerDoubleClickEventHandler
    Public Event CountRows As CountRowsEventHandler
    Public Event Create As CreateEventHandler
    Public Event CreateComplete As CreateCompleteEventHandler
    Public Event Destroy As DestroyEventHandler
    Public Event DoubleClicked As DoubleClickedEventHandler
    Public Event DropDown As DropDownEventHandler
    Public Event DropFiles As DropFilesEventHandler
    Public Event EndCellTab As EndCellTabEventHandler
    Public Event FetchDone As FetchDoneEventHandler
    Public Event FetchRow As FetchRowEventHandler
    Public Event FieldEdit As FieldEditEventHandler
    Public Event Help As HelpEventHandler
    Public Event KillFocus As KillFocusEventHandler
    Public Event ReportFetchInit As ReportFetchInitEventHandler
    Public Event ReportFetchNext As ReportFetchNextEventHandler
    Public Event ReportFinish As ReportFinishEventHandler
    Public Event ReportNotify As ReportNotifyEventHandler
    Public Event ReportStart As ReportStartEventHandler
    Public Event RowHeaderClick As RowHeaderClickEventHandler
    Public Event RowHeaderDoubleClick As RowHeaderDoubleClickEventHandler
    Public Event RowSetContext As RowSetContextEventHandler
    Public Event RowValidate As RowValidateEventHandler
    Public Event ScrollBar As ScrollBarEventHandler
    Public Event SetFocus As SetFocusEventHandler
    Public Event SqlError As SqlErrorEventHandler
    Public Event UserEvent As UserEventEventHandler
    Public Event Validate As ValidateEventHandler
    Public Event WMChar As WMCharEventHandler
    Public Event WMKeyDown As WMKeyDownEventHandler
    Public Event WMKeyUp As WMKeyUpEventHandler
    Public Event WMLButtonDown As WMLButtonDownEventHandler
    Public Event WMMouseMove As WMMouseMoveEventHandler
    Public Event WMRButtonDown As WMRButtonDownEventHandler
    Public Event WMRButtonUp As WMRButtonUpEventHandler
    Public Event Timer As TimerEventHandler
    Public Event Print As PrintEventHandler

End Class
End Namespace
