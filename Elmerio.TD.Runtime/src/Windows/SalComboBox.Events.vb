Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalComboBox

    ''' <summary>
    ''' The message events this control raises from FireNativeEvent, one per message.
    ''' </summary>
    Public Event ActivateForm As ActivateFormEventHandler
    ''' <summary>
    ''' Each event uses a delegate declared in the other part of this class, and every one of those
    ''' delegates takes a single WindowsMsgEventArgs, so one handler method can be attached to any
    ''' of these events.
    ''' </summary>
    Public Event AnyEdit As AnyEditEventHandler
    Public Event Clicked As ClickedEventHandler
    Public Event CloseForm As CloseFormEventHandler
    Public Event ColumnSelectClick As ColumnSelectClickEventHandler
    Public Event ContextMenuClick As ContextMenuClickEventHandler
    Public Event Create As CreateEventHandler
    Public Event CreateComplete As CreateCompleteEventHandler
    Public Event Destroy As DestroyEventHandler
    Public Event DoubleClicked As DoubleClickedEventHandler
    Public Event DragCanAutoStart As DragCanAutoStartEventHandler
    Public Event DragDropped As DragDroppedEventHandler
    Public Event DragEnd As DragEndEventHandler
    Public Event DragExit As DragExitEventHandler
    Public Event DragMove As DragMoveEventHandler
    Public Event DragNotify As DragNotifyEventHandler
    Public Event DragStart As DragStartEventHandler
    Public Event DropFiles As DropFilesEventHandler
    Public Event DroppingDown As DroppingDownEventHandler
    Public Event FetchRowDone As FetchRowDoneEventHandler
    Public Event FieldEdit As FieldEditEventHandler
    Public Event KillFocus As KillFocusEventHandler
    Public Event ReportFetchInit As ReportFetchInitEventHandler
    Public Event ReportFetchNext As ReportFetchNextEventHandler
    Public Event ReportFinish As ReportFinishEventHandler
    Public Event ReportNotify As ReportNotifyEventHandler
    Public Event ReportStart As ReportStartEventHandler
    Public Event RowSetContext As RowSetContextEventHandler
    Public Event SetFocus As SetFocusEventHandler
    Public Event UserEvent As UserEventEventHandler
    Public Event Validate As ValidateEventHandler
    ''' <summary>
    ''' The WM-prefixed events carry the same WindowsMsgEventArgs as the rest; no separate key or
    ''' mouse argument type is used.
    ''' </summary>
    Public Event WMChar As WMCharEventHandler
    Public Event WMKeyDown As WMKeyDownEventHandler
    Public Event WMKeyUp As WMKeyUpEventHandler
    Public Event WMLButtonDblClk As WMLButtonDblClkEventHandler
    Public Event WMLButtonDown As WMLButtonDownEventHandler
    Public Event WMLButtonUp As WMLButtonUpEventHandler
    Public Event WMMouseMove As WMMouseMoveEventHandler
    Public Event WMRButtonDown As WMRButtonDownEventHandler
    ''' <summary>
    ''' Help and Timer sit outside the alphabetical run but are declared the same way; the order of
    ''' these declarations has no effect on how events are raised.
    ''' </summary>
    Public Event Help As HelpEventHandler
    Public Event Timer As TimerEventHandler
    ''' <summary>
    ''' Shadows hides the inherited member of the same name by name rather than overriding it.
    ''' Handlers attached through a SalComboBox reference bind to this event, while code holding the
    ''' control as its base type reaches the inherited member instead.
    ''' </summary>
    Public Shadows Event DragEnter As DragEnterEventHandler

End Class
End Namespace
