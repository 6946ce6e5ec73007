' Turns incoming window messages for this rich text box into .NET events that form code can
' handle. A message arrives through FireNativeEvent and is matched by its number against the SAM_
' and WM_ constants in SalWindows. The matching event is raised with the same argument object.
' After that, the argument's Processed flag decides whether the message also goes on to
' FireClassEvent. Supporting another message therefore means declaring its event in the class and
' adding a Case for it in FireNativeEvent.
Imports System
Imports System.Windows.Forms

Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Database
Imports Elmerio.TD.Runtime.Wpf
Imports Wpf = Elmerio.TD.Runtime.Wpf.Emulation
Imports ENUMS = Elmerio.TD.Runtime.SalEnumerations
Imports Elmerio.TD.Runtime.Utilities
Imports System.Threading

Namespace Windows
Partial Public Class SalRichTextBox
    Inherits Elmerio.TD.Runtime.Wpf.Emulation.RichTextBox
    Implements IMessageable

#Region "Events"

    ''' <summary>
    ''' Each event is raised with the message arguments as its single argument. Raising one with no
    ''' subscribers does nothing, so an unhandled message simply passes on to the Processed check in
    ''' FireNativeEvent.
    ''' </summary>
    Public Event SetFocus As SetFocusEventHandler
    Public Event KillFocus As KillFocusEventHandler
    Public Event AnyEdit As AnyEditEventHandler
    Public Event FieldEdit As FieldEditEventHandler
    Public Event Validate As ValidateEventHandler
    Public Event Create As CreateEventHandler
    Public Event Destroy As DestroyEventHandler
    Public Event Timer As TimerEventHandler
    Public Event ContextMenuClick As ContextMenuClickEventHandler
    ''' <summary>
    ''' The WM events carry raw Windows input and focus messages, and the SAM events carry
    ''' application-level messages. Both kinds flow through the same dispatch in FireNativeEvent.
    ''' </summary>
    Public Event WMChar As WMCharEventHandler
    Public Event WMKeyDown As WMKeyDownEventHandler
    Public Event WMKeyUp As WMKeyUpEventHandler
    Public Event WMLButtonDown As WMLButtonDownEventHandler
    Public Event WMRButtonDown As WMRButtonDownEventHandler
    Public Event WMLButtonDblClk As WMLButtonDblClkEventHandler
    Public Event WMMouseMove As WMMouseMoveEventHandler
    Public Event WMLButtonUp As WMLButtonUpEventHandler
    Public Event WMKillFocus As WMKillFocusEventHandler
    ''' <summary>
    ''' These report events are each raised from their own SAM_Report message. Their relative order
    ''' is set by whoever sends the messages, not by this class.
    ''' </summary>
    Public Event ReportStart As ReportStartEventHandler
    Public Event ReportFetchInit As ReportFetchInitEventHandler
    Public Event ReportFetchNext As ReportFetchNextEventHandler
    Public Event ReportFinish As ReportFinishEventHandler
    Public Event ReportNotify As ReportNotifyEventHandler
    Public Event AppExit As AppExitEventHandler
    Public Event AppStartup As AppStartupEventHandler
    Public Event CaptionDoubleClick As CaptionDoubleClickEventHandler
    Public Event Clicked As ClickedEventHandler
    Public Event CloseForm As CloseFormEventHandler

#End Region

    ''' <summary>
    ''' Implements IMessageable, so the message pipeline hands each message for this control to this
    ''' method. MsgEventArgs is passed ByRef, so the caller works with the same argument whose
    ''' Processed state is read at the end. At most one event is raised per call, because Select
    ''' Case stops at the first matching constant; if two constants shared a value, only the earlier
    ''' Case would fire.
    ''' </summary>
    Friend Sub FireNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent

        ' DECODE AND FIRE THE NATIVE EVENT...
        Select Case MsgEventArgs.Message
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
            ' From here the raw Windows messages map one to one onto WM events. WM_KILLFOCUS
            ' raises WMKillFocus separately from the SAM_KillFocus case above, so a handler that
            ' needs both must subscribe to both.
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
            Case SalWindows.SAM_Click
                RaiseEvent Clicked(MsgEventArgs)
            Case SalWindows.SAM_Close
                RaiseEvent CloseForm(MsgEventArgs)
            ' The grid, fetch and row messages below are also raised by this control. Handlers
            ' attached to it receive them whenever such a message is routed to this instance.
            Case SalWindows.SAM_ColumnSelectClick
                RaiseEvent ColumnSelectClick(MsgEventArgs)
            Case SalWindows.SAM_CornerClick
                RaiseEvent CornerClick(MsgEventArgs)
            Case SalWindows.SAM_CornerDoubleClick
                RaiseEvent CornerDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_CountRows
                RaiseEvent CountRows(MsgEventArgs)
            Case SalWindows.SAM_DoubleClick
                RaiseEvent DoubleClicked(MsgEventArgs)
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
            ' SAM_DragDrop raises DragDropped and SAM_CanAutoStart raises DragCanAutoStart. Here
            ' the event names differ from the message names, so search by the constant when
            ' tracing a handler.
            Case SalWindows.SAM_DragDrop
                RaiseEvent DragDropped(MsgEventArgs)
            Case SalWindows.SAM_CanAutoStart
                RaiseEvent DragCanAutoStart(MsgEventArgs)
            Case SalWindows.SAM_DragStart
                RaiseEvent DragStart(MsgEventArgs)
            Case SalWindows.SAM_DragEnd
                RaiseEvent DragEnd(MsgEventArgs)
            Case SalWindows.SAM_DragEnter
                RaiseEvent DragEnter(MsgEventArgs)
            Case SalWindows.SAM_DragNotify
                RaiseEvent DragNotify(MsgEventArgs)
            Case SalWindows.SAM_DragExit
                RaiseEvent DragExit(MsgEventArgs)
            Case SalWindows.SAM_DragMove
                RaiseEvent DragMove(MsgEventArgs)
            Case SalWindows.SAM_RTFFileModified
                RaiseEvent RTFFileModified(MsgEventArgs)
            Case SalWindows.SAM_RTFFileExists
                RaiseEvent RTFFileExists(MsgEventArgs)
        End Select

        ' This check runs after the event, and also when no Case matched at all. If Processed is
        ' still False, for example because nothing subscribed to Timer for a SAM_Timer message,
        ' the message continues to FireClassEvent. If the argument reports Processed after the
        ' event has been raised, FireClassEvent is skipped.
        If Not MsgEventArgs.Processed Then
            FireClassEvent(MsgEventArgs)
        End If

    End Sub

End Class
End Namespace
