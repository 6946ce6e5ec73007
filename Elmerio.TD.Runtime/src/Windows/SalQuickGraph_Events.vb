Namespace Windows
Partial Public Class SalQuickGraph
    Inherits Elmerio.TD.Runtime.Wpf.Emulation.Panel

    ''' <summary>
    ''' Runs the control's default handler for a message. Codes below 16384 that are not listed here
    ''' fall through with no effect.
    ''' </summary>
    Public Sub FireClassEvent(ByRef MsgEventArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs) Implements IMessageable.FireClassEvent

        Select Case MsgEventArgs.Message
            Case 4097
                Call Me.OnCreate(MsgEventArgs)
            Case 4098
                Call Me.OnDestroy(MsgEventArgs)
            Case 4103
                Call Me.OnSetFocus(MsgEventArgs)
            Case 4104
                Call Me.OnKillFocus(MsgEventArgs)
            Case 8196
                Call Me.OnAnyEdit(MsgEventArgs)
            Case 8197
                Call Me.OnFieldEdit(MsgEventArgs)
            Case 8204
                Call Me.OnValidate(MsgEventArgs)
            Case 275
                Call Me.OnTimer(MsgEventArgs)
            Case 8264
                Call Me.OnContextMenuClick(MsgEventArgs)
            Case 258
                Call Me.OnWMChar(MsgEventArgs)
            Case 256
                Call Me.OnWMKeyDown(MsgEventArgs)
            Case 257
                Call Me.OnWMKeyUp(MsgEventArgs)
            Case 513
                Call Me.OnWMLButtonDown(MsgEventArgs)
            Case 516
                Call Me.OnWMRButtonDown(MsgEventArgs)
            Case 515
                Call Me.OnWMLButtonDblClk(MsgEventArgs)
            Case 512
                Call Me.OnWMMouseMove(MsgEventArgs)
            Case 8
                Call Me.OnWMKillFocus(MsgEventArgs)
            Case 514
                Call Me.OnWMLButtonUp(MsgEventArgs)
            Case 8207
                Call Me.OnReportStart(MsgEventArgs)
            Case 8205
                Call Me.OnReportFetchInit(MsgEventArgs)
            Case 8206
                Call Me.OnReportFetchNext(MsgEventArgs)
            Case 8208
                Call Me.OnReportFinish(MsgEventArgs)
            Case 8225
                Call Me.OnReportNotify(MsgEventArgs)
            Case 8194
                Call Me.OnAppExit(MsgEventArgs)
            Case 8193
                Call Me.OnAppStartup(MsgEventArgs)
            Case 8210
                Call Me.OnCaptionDoubleClick(MsgEventArgs)
            Case 8198
                Call Me.OnClicked(MsgEventArgs)
            Case 16
                Call Me.OnCloseForm(MsgEventArgs)
            Case 8219
                Call Me.OnColumnSelectClick(MsgEventArgs)
            Case 8214
                Call Me.OnCornerClick(MsgEventArgs)
            Case 8215
                Call Me.OnCornerDoubleClick(MsgEventArgs)
            Case 8209
                Call Me.OnCountRows(MsgEventArgs)
            Case 8201
                Call Me.OnDoubleClick(MsgEventArgs)
            Case 8217
                Call Me.OnDroppingDown(MsgEventArgs)
            Case 563
                Call Me.OnDropFiles(MsgEventArgs)
            Case 8216
                Call Me.OnEndCellTab(MsgEventArgs)
            Case 8218
                Call Me.OnFetchDone(MsgEventArgs)
            Case 8199
                Call Me.OnFetchRow(MsgEventArgs)
            Case 8220
                Call Me.OnHelp(MsgEventArgs)
            Case 8211
                Call Me.OnPrint(MsgEventArgs)
            Case 8212
                Call Me.OnRowHeaderClick(MsgEventArgs)
            Case 8213
                Call Me.OnRowHeaderDoubleClick(MsgEventArgs)
            Case 8221
                Call Me.OnRowValidate(MsgEventArgs)
            Case 8202
                Call Me.OnScrollBar(MsgEventArgs)
            Case 8195
                Call Me.OnSqlError(MsgEventArgs)
            Case 275
                Call Me.OnTimer(MsgEventArgs)
            Case 8257
                Call Me.OnActivateForm(MsgEventArgs)
            Case 8248
                Call Me.OnCreateComplete(MsgEventArgs)
            Case 8237
                Call Me.OnFetchRowDone(MsgEventArgs)
            Case 8247
                Call Me.OnRowSetContext(MsgEventArgs)
            Case 8290
                Call Me.OnWPFEvent(MsgEventArgs)
            Case 1026
                Call Me.OnHotNotify(MsgEventArgs)
            ' Every code at or above 16384 goes to OnUserEvent. All the specific codes above are
            ' below 16384, so none of them is captured by this range.
            Case Is >= 16384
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
            ' The event name differs from the default handler, which is OnDoubleClick. Search by
            ' code, not by name, when pairing the two methods.
            Case 8201
                RaiseEvent DoubleClicked(MsgEventArgs)
            ' The event name differs from the default handler, which is OnDroppingDown.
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
            Case 8290
                RaiseEvent WPFEvent(MsgEventArgs)
            ' This Select has no case for 16384 and above, so user messages raise no public event.
            ' They reach OnUserEvent only through the call below, and only when Processed is still
            ' False.
            Case 1026
                RaiseEvent HotNotify(MsgEventArgs)
        End Select

        ' Processed is read after all subscribers have run, so any one of them can suppress the
        ' default handler. Because the check comes after the events, the default handler never
        ' runs before the subscribers.
        If Not MsgEventArgs.Processed Then
            Call Me.FireClassEvent(MsgEventArgs)
        End If

    End Sub


End Class
End Namespace
