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
    ''' Each event here is raised only from FireNativeEvent, for exactly one message number. Grid,
    ''' report, application and drag events are declared as well, so this control answers the same
    ''' message set through one dispatch.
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
    Public Event WMChar As WMCharEventHandler
    Public Event WMKeyDown As WMKeyDownEventHandler
    Public Event WMKeyUp As WMKeyUpEventHandler
    Public Event WMLButtonDown As WMLButtonDownEventHandler
    Public Event WMRButtonDown As WMRButtonDownEventHandler
    Public Event WMLButtonDblClk As WMLButtonDblClkEventHandler
    Public Event WMMouseMove As WMMouseMoveEventHandler
    Public Event WMLButtonUp As WMLButtonUpEventHandler
    Public Event WMKillFocus As WMKillFocusEventHandler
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
    ''' Turns an incoming message into the matching event, then hands it to the class-level handler
    ''' unless an event handler marked it processed. The arguments are passed ByRef and the same
    ''' object goes to every handler, so a change one handler makes is seen by the Processed check
    ''' below.
    ''' </summary>
    Friend Sub FireNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent

        ' DECODE AND FIRE THE NATIVE EVENT...
        Select Case MsgEventArgs.Message
            ' Each message number is matched exactly and maps to one event. Select Case takes only
            ' the first matching Case, so adding a number already listed would leave the later
            ' Case unreachable. Because every listed value is distinct, the order of these Case
            ' lines does not matter. A number not listed raises nothing and goes straight to the
            ' Processed check.
            Case 4097
                RaiseEvent Create(MsgEventArgs)
            Case 4098
                RaiseEvent Destroy(MsgEventArgs)
            Case 4103
                RaiseEvent SetFocus(MsgEventArgs)
            Case 4104
                RaiseEvent KillFocus(MsgEventArgs)
            Case 8204
                RaiseEvent Validate(MsgEventArgs)
            Case 8196
                RaiseEvent AnyEdit(MsgEventArgs)
            Case 8197
                RaiseEvent FieldEdit(MsgEventArgs)
            Case 275
                RaiseEvent Timer(MsgEventArgs)
            Case 8264
                RaiseEvent ContextMenuClick(MsgEventArgs)
            Case 258
                RaiseEvent WMChar(MsgEventArgs)
            Case 256
                RaiseEvent WMKeyDown(MsgEventArgs)
            Case 257
                RaiseEvent WMKeyUp(MsgEventArgs)
            Case 513
                RaiseEvent WMLButtonDown(MsgEventArgs)
            Case 516
                RaiseEvent WMRButtonDown(MsgEventArgs)
            Case 515
                RaiseEvent WMLButtonDblClk(MsgEventArgs)
            Case 512
                RaiseEvent WMMouseMove(MsgEventArgs)
            ' This is separate from the KillFocus case above, and each raises its own event. A
            ' handler that needs both must subscribe to both.
            Case 8
                RaiseEvent WMKillFocus(MsgEventArgs)
            Case 514
                RaiseEvent WMLButtonUp(MsgEventArgs)
            Case 8207
                RaiseEvent ReportStart(MsgEventArgs)
            Case 8205
                RaiseEvent ReportFetchInit(MsgEventArgs)
            Case 8206
                RaiseEvent ReportFetchNext(MsgEventArgs)
            Case 8208
                RaiseEvent ReportFinish(MsgEventArgs)
            Case 8225
                RaiseEvent ReportNotify(MsgEventArgs)
            Case 8194
                RaiseEvent AppExit(MsgEventArgs)
            Case 8193
                RaiseEvent AppStartup(MsgEventArgs)
            Case 8210
                RaiseEvent CaptionDoubleClick(MsgEventArgs)
            Case 8198
                RaiseEvent Clicked(MsgEventArgs)
            Case 16
                RaiseEvent CloseForm(MsgEventArgs)
            Case 8219
                RaiseEvent ColumnSelectClick(MsgEventArgs)
            Case 8214
                RaiseEvent CornerClick(MsgEventArgs)
            Case 8215
                RaiseEvent CornerDoubleClick(MsgEventArgs)
            Case 8209
                RaiseEvent CountRows(MsgEventArgs)
            Case 8201
                RaiseEvent DoubleClicked(MsgEventArgs)
            Case 8217
                RaiseEvent DropDown(MsgEventArgs)
            Case 563
                RaiseEvent DropFiles(MsgEventArgs)
            Case 8216
                RaiseEvent EndCellTab(MsgEventArgs)
            Case 8218
                RaiseEvent FetchDone(MsgEventArgs)
            Case 8199
                RaiseEvent FetchRow(MsgEventArgs)
            Case 8220
                RaiseEvent Help(MsgEventArgs)
            Case 8211
                RaiseEvent Print(MsgEventArgs)
            Case 8212
                RaiseEvent RowHeaderClick(MsgEventArgs)
            Case 8213
                RaiseEvent RowHeaderDoubleClick(MsgEventArgs)
            Case 8221
                RaiseEvent RowValidate(MsgEventArgs)
            Case 8202
                RaiseEvent ScrollBar(MsgEventArgs)
            Case 8195
                RaiseEvent SqlError(MsgEventArgs)
            Case 8257
                RaiseEvent ActivateForm(MsgEventArgs)
            Case 8248
                RaiseEvent CreateComplete(MsgEventArgs)
            Case 8237
                RaiseEvent FetchRowDone(MsgEventArgs)
            Case 8247
                RaiseEvent RowSetContext(MsgEventArgs)
            Case 8242
                RaiseEvent DragDropped(MsgEventArgs)
            Case 8243
                RaiseEvent DragCanAutoStart(MsgEventArgs)
            Case 8238
                RaiseEvent DragStart(MsgEventArgs)
            Case 8244
                RaiseEvent DragEnd(MsgEventArgs)
            Case 8239
                RaiseEvent DragEnter(MsgEventArgs)
            Case 8245
                RaiseEvent DragNotify(MsgEventArgs)
            Case 8241
                RaiseEvent DragExit(MsgEventArgs)
            Case 8240
                RaiseEvent DragMove(MsgEventArgs)
            Case 8281
                RaiseEvent RTFFileModified(MsgEventArgs)
            Case 8282
                RaiseEvent RTFFileExists(MsgEventArgs)
        End Select

        ' RaiseEvent with no subscribers does nothing, so a message whose event has no handler
        ' reaches FireClassEvent here. Setting Processed in any handler stops that fallback.
        ' Raising the events before this check lets control-level handlers take precedence over
        ' the class-level ones.
        If Not MsgEventArgs.Processed Then
            FireClassEvent(MsgEventArgs)
        End If

    End Sub

End Class
End Namespace
