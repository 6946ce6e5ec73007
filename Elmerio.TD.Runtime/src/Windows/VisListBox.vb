Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.SalSystem.SalNative
Imports Elmerio.TD.Runtime.SalSystem.SalMsgDefs

Namespace Windows

    Partial Public Class VisListBox
        Inherits Elmerio.TD.Runtime.Wpf.Emulation.ListBox
        Implements ISalList
        Implements IMessageable

#Region "Field and Constant Declarations"

        'Our internal fields and constants    


        'Fields that serve as placeholders for certain VPP Emulation methods.
        Public nValue As Long
        Public nIndex As Long

        'Styles

        ''' <summary>
        ''' Raised from FireNativeEvent for messages 8257, 8248, 8237 and 8247.
        ''' </summary>
        Public Event ActivateForm As ActivateFormEventHandler
        Public Event CreateComplete As CreateCompleteEventHandler
        Public Event FetchRowDone As FetchRowDoneEventHandler
        Public Event RowSetContext As RowSetContextEventHandler

#End Region

#Region "Object Events and Methods"

#Region "Properties: Property Procedures and Methods"


#End Region

#Region "Methods: Set and Get"


#End Region

#Region ".Net Events"

        ''' <summary>
        ''' The base handler runs first, then &amp;H2009 (8201) is sent, which FireNativeEvent
        ''' raises as DoubleClicked.
        ''' </summary>
        Public NotOverridable Overrides Sub OnDoubleClick(ByVal e As System.EventArgs)
            MyBase.OnDoubleClick(e)
            SalWindows.SendMsg(Me, &H2009&, 0, 0) ' WM_AccelDoubleClick 

        End Sub    ' OnDoubleClick

        Public NotOverridable Overrides Sub OnMouseMove(ByVal e As Wpf.Emulation.MouseEventArgs)
            MyBase.OnMouseMove(e)
            ' The constant equals 512, the number FireNativeEvent raises as WMMouseMove. lParam
            ' carries the pointer coordinates through VisNumberMakeLong, and wParam is zero.
            SalWindows.SendMsg(Me, VisListBox.LBS_KillFocusNoSelect, SalMsgParam.Zero, SalNumber.VisNumberMakeLong(e.X, e.Y))
        End Sub 'OnMouseMove


        Public NotOverridable Overrides Sub OnMouseUp(ByVal e As Wpf.Emulation.MouseEventArgs)
            ' Any exception from the base handler or from a message handler is traced as a warning
            ' and not rethrown, so a failing handler does not escape the mouse-up event.
            Try
                MyBase.OnMouseUp(e)

                If e.Button = Forms.MouseButtons.Left Then
                    ' Send the OnClick 
                    If e.Clicks = 1 Then
                        ' &H2006 is 8198 and raises Clicked. No FireNativeEvent case matches
                        ' &H6001, so it only reaches FireClassEvent, unless a handler sets
                        ' Processed.
                        SalWindows.SendMsg(Me, &H2006&)
                        SalWindows.SendMsg(Me, &H6001&)
                    End If
                ElseIf e.Button = Forms.MouseButtons.Right Then
                    If e.Clicks = 1 Then
                        ' &H2048 is 8264 and raises ContextMenuClick. Here X and Y go as separate
                        ' wParam and lParam, unlike the packed lParam on mouse down.
                        SalWindows.SendMsg(Me, &H2048&, e.X, e.Y)
                    End If
                End If
            Catch ex As Exception
                SalTrace.WriteLine("VisListBox", "Protected NotOverridable Overrides Sub OnMouseUp()", "Exception occurred:  " & ex.Message, TraceLevel.Warning)
            End Try

        End Sub   'OnMouseUp


        Public NotOverridable Overrides Sub OnMouseDown(ByVal e As Wpf.Emulation.MouseEventArgs)
            MyBase.OnMouseDown(e)
            If mBehaviorType = VisListBox.VisListType.Color Then
            End If
            If e.Button = Forms.MouseButtons.Right Then
                If e.Clicks = 1 Then
                    ' &H204 is 516 and raises WMRButtonDown, with the packed coordinates in
                    ' lParam.
                    SalWindows.SendMsg(Me, &H204, SalMsgParam.Zero, SalNumber.VisNumberMakeLong(e.X, e.Y))
                End If
            End If
        End Sub 'OnMouseDown

        Public Overrides Sub OnMouseEnter(ByVal e As EventArgs)
            MyBase.OnMouseEnter(e)
            ' Records this list as the expected next focus owner. OnLostFocus on another control
            ' reads it when focus has not moved yet.
            SalManagedForm.NextControlToGetFocus = Me
        End Sub

        Public NotOverridable Overrides Sub OnKeyUp(ByVal e As Wpf.Emulation.KeyEventArgs)
            MyBase.OnKeyUp(e)

            ' The key code goes in wParam. &H101 is 257, which raises WMKeyUp.
            SalWindows.SendMsg(Me, &H101&, CLng(e.KeyValue), SalMsgParam.Zero) ' WM_KeyUp


        End Sub  'OnKeyUp


        Public NotOverridable Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            ' wParam names the control that lost focus, or zero on the first focus change.
            If SalManagedForm.LastControlWithFocus Is Nothing Then
                SalWindows.SendMsg(Me, &H1007&, SalMsgParam.Zero, SalMsgParam.Zero)
            Else
                SalWindows.SendMsg(Me, &H1007&, SalManagedForm.LastControlWithFocus, SalMsgParam.Zero)
            End If
        End Sub 'GotFocus

        Public NotOverridable Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)
            ' If focus still reports this control, the new owner is not known yet, so the control
            ' last entered by the mouse is passed instead. A Nothing value becomes zero in either
            ' branch.
            If SalWindows.GetFocus() Is Me Then
                If SalManagedForm.NextControlToGetFocus Is Nothing Then
                    SalWindows.SendMsg(Me, &H1008&, SalMsgParam.Zero, SalMsgParam.Zero)
                Else
                    SalWindows.SendMsg(Me, &H1008&, SalManagedForm.NextControlToGetFocus, SalMsgParam.Zero)
                End If
            Else
                If SalWindows.GetFocus() Is Nothing Then
                    SalWindows.SendMsg(Me, &H1008&, SalMsgParam.Zero, SalMsgParam.Zero)
                Else
                    SalWindows.SendMsg(Me, &H1008&, SalWindows.GetFocus, SalMsgParam.Zero)
                End If
            End If
            ' This is set only after the KillFocus message, so handlers still see the previous
            ' value. The next control's OnGotFocus passes it as wParam.
            SalManagedForm.LastControlWithFocus = Me
        End Sub 'LostFocus

        Public NotOverridable Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            ' Images are refreshed on a selection change only in Picture mode.
            If mBehaviorType = VisListType.Picture Then
                UpdateImages()
            End If
        End Sub 'SelectedIndexChanged

#End Region

#Region "Native SAM Events"
        Public NotOverridable Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            ' nIndex and nValue are updated before Clicked is sent, so handlers read the item that
            ' now has focus.
            nIndex = VisListGetFocusIndex()
            nValue = VisListGetValue(nIndex)
            SalWindows.SendMsg(Me, &H2006&) ' Clicked
        End Sub

        Protected Overridable Sub OnClicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnCreate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnDestroy(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnSetFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnKillFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnTimer(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnContextMenuClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnWMRButtonDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnWMMouseMove(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnWMKeyUp(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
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

        Protected Overridable Sub OnUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnAnyEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnAppExit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnAppStartup(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnCaptionDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnCloseForm(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnColumnSelectClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnCornerClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnCornerDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnCountRows(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnDoubleClicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnDroppingDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnDropFiles(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnEndCellTab(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnFetchDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnFetchRow(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnFieldEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnHelp(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnFormPrint(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnRowHeaderClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnRowHeaderDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnRowValidate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnScrollBar(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnSqlError(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnValidate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnActivateForm(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnCreateComplete(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnFetchRowDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnRowSetContext(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        ''' <summary>
        ''' Maps a message number to its event. The hex values used elsewhere are &amp;H2006=8198,
        ''' &amp;H2009=8201, &amp;H1007=4103, &amp;H1008=4104, &amp;H2048=8264, &amp;H204=516 and
        ''' &amp;H101=257. A number with no case raises nothing.
        ''' </summary>
        Friend Sub FireNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent
            Select Case MsgEventArgs.Message
                Case 8198
                    RaiseEvent Clicked(MsgEventArgs)
                Case 8201
                    RaiseEvent DoubleClicked(MsgEventArgs)
                Case 4097
                    RaiseEvent Create(MsgEventArgs)
                Case 4098
                    RaiseEvent Destroy(MsgEventArgs)
                Case 4103
                    RaiseEvent SetFocus(MsgEventArgs)
                Case 4104
                    RaiseEvent KillFocus(MsgEventArgs)
                Case 275
                    RaiseEvent Timer(MsgEventArgs)
                Case 8264
                    RaiseEvent ContextMenuClick(MsgEventArgs)
                Case 516
                    RaiseEvent WMRButtonDown(MsgEventArgs)
                Case 512
                    RaiseEvent WMMouseMove(MsgEventArgs)
                Case 257
                    RaiseEvent WMKeyUp(MsgEventArgs)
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
                Case 8196
                    RaiseEvent AnyEdit(MsgEventArgs)
                Case 8194
                    RaiseEvent AppExit(MsgEventArgs)
                Case 8193
                    RaiseEvent AppStartup(MsgEventArgs)
                Case 8210
                    RaiseEvent CaptionDoubleClick(MsgEventArgs)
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
                Case 8197
                    RaiseEvent FieldEdit(MsgEventArgs)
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
                Case 8204
                    RaiseEvent Validate(MsgEventArgs)
                Case 8257
                    RaiseEvent ActivateForm(MsgEventArgs)
                Case 8248
                    RaiseEvent CreateComplete(MsgEventArgs)
                Case 8237
                    RaiseEvent FetchRowDone(MsgEventArgs)
                Case 8247
                    RaiseEvent RowSetContext(MsgEventArgs)
            End Select
            ' Runs after any matching event, or when none matched. A handler stops it by setting
            ' Processed, which stays visible here because the argument is passed ByRef.
            If Not MsgEventArgs.Processed Then
                FireClassEvent(MsgEventArgs)
            End If
        End Sub

#End Region

#End Region

    End Class
End Namespace
