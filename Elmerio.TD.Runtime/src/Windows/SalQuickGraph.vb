' Adapts a WPF-emulated panel so that its mouse, keyboard, focus and drag-and-drop events become
' messages sent through SalWindows.SendMsg, either to the control itself or to the other window in
' a drag. Drag state is shared through SalWindows: the drag source, the drop site, the auto-drag
' timer and the enabled and stopped flags. Focus state is shared through SalManagedForm's
' LastControlWithFocus and NextControlToGetFocus. A drag usually runs from OnMouseDown, which may
' arm the auto-drag timer, to OnDragStart, which records the source. OnDragEnter, OnDragOver and
' OnDragLeave then report movement, and OnDragDrop delivers the drop and closes the drag.
' OnLostFocus records this control so that the next control's OnGotFocus can report where focus
' came from.
Imports System
Imports System.Security.Permissions
Imports System.Runtime.Remoting
Imports System.Resources
Imports System.EventArgs
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Diagnostics
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel.Design.Serialization
Imports EMUL = Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.Windows
Imports Elmerio.TD.Runtime.SalNumberDate
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.SalTypeDeclarations
Imports Elmerio.TD.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Input

Namespace Windows
Partial Public Class SalQuickGraph
    Inherits Wpf.Emulation.Panel
    Implements ISalControl, ISalDragDrop, IMessageable
    Implements IDockingControl

    '*****************************************************************************************
    '***** Privates
    '*****************************************************************************************

    Private m_NormalCursor As System.Windows.Input.Cursor
    ''' <summary>
    ''' The cursors used while a drag is in progress: OnGiveFeedback picks one of them, and the drag
    ''' handlers put the normal one back when the drag leaves or drops.
    ''' </summary>
    Private m_DragCursor As System.Windows.Input.Cursor
    Private m_NoDragCursor As System.Windows.Input.Cursor

    '*****************************************************************************************
    '***** Events
    '*****************************************************************************************

    Public Event WMKeyUp As WMKeyUpEventHandler
    Public Event WMKillFocus As WMKillFocusEventHandler
    Public Event WMLButtonDblClk As WMLButtonDblClkEventHandler
    Public Event WMLButtonDown As WMLButtonDownEventHandler
    Public Event WMLButtonUp As WMLButtonUpEventHandler
    Public Event WMMouseMove As WMMouseMoveEventHandler
    Public Event WMRButtonDown As WMRButtonDownEventHandler
    Public Event WPFEvent As WPFEventEventHandler
    Public Event HotNotify As HotNotifyEventHandler

    '*****************************************************************************************
    '***** Protected
    '*****************************************************************************************

    Protected Overridable Sub OnWMChar (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' Each of these Overridable hooks has an empty body, so an override adds behaviour and does
    ''' not need to call the base version.
    ''' </summary>
    Protected Overridable Sub OnWMKeyDown (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMKeyUp (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMLButtonDown (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMRButtonDown (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMLButtonDblClk (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMKillFocus (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMLButtonUp (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnPrint (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnClicked (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDoubleClicked (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnSetFocus (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnKillFocus (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCreate (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDestroy (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnTimer (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMMouseMove (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMCut (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMClear (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMPaste (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportStart (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportFetchInit (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportFetchNext (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportFinish (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportNotify (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnAnyEdit (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnAppExit (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnAppStartup (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCaptionDoubleClick (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCloseForm (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnColumnSelectClick (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnContextMenuClick (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCornerClick (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCornerDoubleClick (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCountRows (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDroppingDown (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDropFiles (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnEndCellTab (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFetchDone (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFetchRow (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFieldEdit (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnHelp (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFormPrint (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowHeaderClick (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowHeaderDoubleClick (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowValidate (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnScrollBar (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnSqlError (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnValidate (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnActivateForm (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCreateComplete (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFetchRowDone (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowSetContext (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnUserEvent (ByRef MsgEventArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWPFEvent (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnHotNotify (ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    '*****************************************************************************************
    '***** Public
    '*****************************************************************************************

    Public Overrides Sub OnDragDrop (ByVal arg As Wpf.Emulation.DragEventArgs)
        MyBase.OnDragDrop (arg)

        ' The source is read before any messages are sent, so it can be passed both as a parameter
        ' to this control and as the target of the notifications that follow.
        Dim dragSource As ISalWindow = SalWindows.GetDragSource()
        SalWindows.ClearAutoDragTimer()

        CType(Me, System.Windows.FrameworkElement).Cursor = m_NormalCursor

        ' The drop coordinates are recorded before the drop messages are sent, so handlers of
        ' those messages can query where the drop happened.
        SalWindows.SetDropSite(Me, arg.X, arg.Y)

        ' Data that carries a "FileDrop" format is reported as a file drop; any other payload is
        ' reported as a window-to-window drag drop.
        If arg.Data.GetDataPresent("FileDrop") = True Then
            SalWindows.SendMsg(Me, SalWindows.SAM_DropFiles, dragSource, Nothing)
        Else
            'This catches all other Wnd Drag Drops
            SalWindows.SendMsg(Me, SalWindows.SAM_DragDrop, dragSource, Nothing)
        End If

        ' After the target handles the drop, the source is told which event happened: the
        ' drag-notify message carries SAM_DragDrop as its extra value. It is then sent
        ' SAM_DragEnd, and the shared drag state is closed last with DragDropDone.
        SalWindows.SendMsg(dragSource, SalWindows.SAM_DragNotify, Me, SalWindows.SAM_DragDrop)

        SalWindows.SendMsg(dragSource, SalWindows.SAM_DragEnd, Nothing, Nothing)

        SalWindows.DragDropDone()

    End Sub

    Public Overrides Sub OnDragEnter (ByVal arg As Wpf.Emulation.DragEventArgs)
        MyBase.OnDragEnter (arg)

        Dim dragSource As ISalWindow = SalWindows.GetDragSource()

        SalWindows.SetDropSite(Me, arg.X, arg.Y)

        ' The drag action is initialized on every enter, before the enabled check below, so the
        ' check can still override the effect with None.
        SalWindows.InitializeDragAction(arg, True)

        ' It is assumed this method gets called in response to DoDragDrop

        If Not arg.Data.GetDataPresent("FileDrop") Then
            ' File drags skip both the enter message to this control and the notify to the source;
            ' only window drags take part in the enter, move and exit messages.
            SalWindows.SendMsg(Me, SalWindows.SAM_DragEnter, dragSource, Nothing)
            SalWindows.SendMsg(dragSource, SalWindows.SAM_DragNotify, Me, SalWindows.SAM_DragEnter)
        End If

        ' When drag-drop is disabled the effect is forced to None, whatever InitializeDragAction
        ' set, so the drop-forbidden cursor is shown.
        If Not SalWindows.GetDragDropEnabled() Then
            ' Display the cursor to indicated drop forbidden here
            arg.Effect = System.Windows.DragDropEffects.None
        End If

    End Sub

    Public Overrides Sub OnDragLeave (ByVal arg As Wpf.Emulation.DragEventArgs)
        MyBase.OnDragLeave (arg)

        Dim dragSource As ISalWindow = SalWindows.GetDragSource()

        ' The exit messages mirror the enter messages: they are sent only for non-file drags,
        ' first to this control and then as a notify to the source.
        If Not arg.Data.GetDataPresent("FileDrop") Then
            SalWindows.SendMsg(Me, SalWindows.SAM_DragExit, dragSource, Nothing)
            SalWindows.SendMsg(dragSource, SalWindows.SAM_DragNotify, Me, SalWindows.SAM_DragExit)
        End If

        ' The normal cursor comes back as soon as the drag leaves, because OnGiveFeedback may have
        ' replaced it with a drag cursor.
        CType(Me, System.Windows.FrameworkElement).Cursor = m_NormalCursor

        If Not SalWindows.GetDragDropEnabled() Then
            ' set  mouse cursor to no-drag icon
            arg.Effect = System.Windows.DragDropEffects.None
        End If


    End Sub

    Public Overrides Sub OnDragOver (ByVal arg As EMUL.DragEventArgs)
        MyBase.OnDragOver (arg)

        Dim dragSource As ISalWindow = SalWindows.GetDragSource()

        ' The drop site is refreshed on every drag-over, so the stored coordinates follow the
        ' pointer until the drop.
        SalWindows.SetDropSite(Me, arg.X, arg.Y)

        SalWindows.InitializeDragAction(arg, True)

        If Not arg.Data.GetDataPresent("FileDrop") Then
            SalWindows.SendMsg(Me, SalWindows.SAM_DragMove, dragSource, Nothing)
            SalWindows.SendMsg(dragSource, SalWindows.SAM_DragNotify, Me, SalWindows.SAM_DragMove)
        End If

        If Not SalWindows.GetDragDropEnabled() Then
            arg.Effect = System.Windows.DragDropEffects.None
        End If
    End Sub

    Public Overrides Sub OnDragStart (ByVal arg As Wpf.Emulation.DragEventArgs)
        MyBase.OnDragStart (arg)

        ' The source is recorded only when no drag is already active, so a repeated start during
        ' one drag does not replace the source or send SAM_DragStart again.
        If SalWindows.dragSource Is Nothing Then
            SalWindows.SetDragSource(Me, arg.X, arg.Y)
            SalWindows.SendMsg(Me, SalWindows.SAM_DragStart, arg.X, arg.Y)
        End If

    End Sub

    ''' <summary>
    ''' The cursor is chosen from the drag-enabled flag and the effect bits, and the base handler is
    ''' not called.
    ''' </summary>
    Public Overrides Sub OnGiveFeedback (ByVal arg As EMUL.GiveFeedbackEventArgs)

        Dim dragCursor As System.Windows.Input.Cursor = Nothing

        If SalWindows.GetDragDropEnabled() Then
            ' The no-drag cursor is used only when neither bit 1 nor bit 2 of the effect is set.
            ' For example, an effect of 4 gives m_NoDragCursor, while 1, 2 or 3 give m_DragCursor.
            If (CInt(arg.Effect) And 2) = 0 AndAlso (CInt(arg.Effect) And 1) = 0 Then
                dragCursor = m_NoDragCursor
            Else
                dragCursor = m_DragCursor
            End If

        Else
            ' set  mouse cursor to no-drag icon
            dragCursor = m_NoDragCursor
        End If

        ' If the chosen cursor field is Nothing, the default cursors are used; otherwise the
        ' control's own cursor is set and default cursors are turned off.
        If dragCursor Is Nothing Then
            arg.UseDefaultCursors = True
        Else
            arg.UseDefaultCursors = False
            CType(Me, System.Windows.FrameworkElement).Cursor = dragCursor
        End If
    End Sub

    Public Overrides Sub OnQueryContinueDrag (ByVal arg As EMUL.QueryContinueDragEventArgs)
        MyBase.OnQueryContinueDrag (arg)

        ' A stop requested through SalWindows cancels the drag on the next continue query, even
        ' while the mouse button is still held.
        If SalWindows.GetDragDropStopped() Then
            arg.Action = System.Windows.DragAction.Cancel
        End If
    End Sub

    Public Overrides Sub OnMouseUp (ByVal e As EMUL.MouseEventArgs)
        MyBase.OnMouseUp (e)
        ' Releasing a button clears the drag source and the pending auto-drag timer, so a press
        ' followed by a release without a drag never starts one.
        SalWindows.dragSource = Nothing
        SalWindows.ClearAutoDragTimer()

        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            If e.Clicks = 1 Then
                ' A single right-click release sends message 8264 with the raw X and Y as its two
                ' parameters, rather than a packed coordinate value.
                SalWindows.SendMsg (Me, 8264, e.X, e.Y)
            End If
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Left Then
            ' For the left button, X and Y are combined into one value by VisNumberMakeLong and
            ' passed as the second parameter, with zero as the first.
            SalWindows.SendMsg (Me, CInt (WindowApi.WMs.WM_LBUTTONUP), SalMsgParam.Zero, SalSystem.SalNumber.VisNumberMakeLong (e.X, e.Y))
        End If
    End Sub

    Public Overrides Sub OnDoubleClick (ByVal e As System.EventArgs)
        MyBase.OnDoubleClick (e)
        ' A double click carries no coordinates: both parameters are zero.
        SalWindows.SendMsg (Me, CInt (WindowApi.WMs.WM_LBUTTONDBLCLK), SalMsgParam.Zero, SalMsgParam.Zero)
    End Sub

    Public Overrides Sub OnMouseDown (ByVal e As EMUL.MouseEventArgs)
        MyBase.OnMouseDown (e)

        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            ' Only the first click of a sequence is forwarded, so a double click does not send a
            ' second button-down message.
            If e.Clicks = 1 Then
                SalWindows.SendMsg (Me, CInt (WindowApi.WMs.WM_LBUTTONDOWN), SalMsgParam.Zero, SalSystem.SalNumber.VisNumberMakeLong (e.X, e.Y))
                ' The auto-drag check is sent after the button-down message, so the control's
                ' button-down handling runs first. The timer is started only when the
                ' SAM_CanAutoStart reply converts to True.
                If SalMsgUtils.ToBool(SalWindows.SendMsg(Me, SalWindows.SAM_CanAutoStart, e.X, e.Y)) = True Then
                    'As in the Sal/Win32 world, we'll start the drag only after we detect the mouse moved
                    SalWindows.StartAutoDragTimer (Me)
                End If

            End If

        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
            If e.Clicks = 1 Then
                SalWindows.SendMsg (Me, CInt (WindowApi.WMs.WM_RBUTTONDOWN), SalMsgParam.Zero, SalSystem.SalNumber.VisNumberMakeLong (e.X, e.Y))
            End If
        End If
    End Sub

    Public Overrides Sub OnMouseMove (ByVal e As EMUL.MouseEventArgs)
        MyBase.OnMouseMove (e)
        ' Every mouse move is forwarded with its coordinates packed the same way as in the button
        ' handlers.
        SalWindows.SendMsg (Me, CInt (WindowApi.WMs.WM_MOUSEMOVE), SalMsgParam.Zero, SalSystem.SalNumber.VisNumberMakeLong (e.X, e.Y))
    End Sub

    ''' <summary>
    ''' The base handler is not called; this only records the control as the next one to receive
    ''' focus, a value OnLostFocus later passes along.
    ''' </summary>
    Public Overrides Sub OnMouseEnter (ByVal e As System.EventArgs)
        ' This is done in order to make the mouse position inside SalQuickGraph getting focus when typing
        SalManagedForm.NextControlToGetFocus = Me
    End Sub

    Public Overrides Sub OnKeyUp (ByVal e As Wpf.Emulation.KeyEventArgs)
        MyBase.OnKeyUp (e)
        ' The key value is passed as the first parameter, widened to Long, with zero as the
        ' second.
        SalWindows.SendMsg (Me, CInt (WindowApi.WMs.WM_KEYUP), CLng (e.KeyValue), SalMsgParam.Zero)
    End Sub

    Public Overrides Sub OnKeyDown (ByVal e As EMUL.KeyEventArgs)
        MyBase.OnKeyDown (e)
        SalWindows.SendMsg (Me, CInt (WindowApi.WMs.WM_KEYDOWN), CLng (e.KeyValue), SalMsgParam.Zero)
    End Sub

    Public Overrides Sub OnKeyPress (ByVal e As Wpf.Emulation.KeyEventArgs)
        MyBase.OnKeyPress (e)
        ' The character is converted to its code with Asc and sent as an Int64 first parameter.
        Dim retVal As Object = SalWindows.SendMsg (Me, CInt (WindowApi.WMs.WM_CHAR), CType (Asc (e.KeyChar), System.Int64), SalMsgParam.Zero)
        ' The key press counts as handled whenever the reply is a Boolean or numeric, whatever its
        ' value. A reply of False or "12" marks it handled; Nothing or "abc" leaves it unhandled.
        If Not retVal Is Nothing Then
            If TypeOf retVal Is System.Boolean Then
                e.Handled = True
            ElseIf IsNumeric (retVal) Then
                e.Handled = True
            End If
        End If

    End Sub

    Public Overrides Sub OnClick (ByVal e As System.EventArgs)
        MyBase.OnClick (e)
        ' Message 8198 is sent without any parameters.
        SalWindows.SendMsg (Me, 8198)
    End Sub

    Public Overrides Sub OnGotFocus (ByVal e As System.EventArgs)
        MyBase.OnGotFocus (e)

        Try
            ' Message 4103 carries the control that last lost focus, or zero when none has been
            ' recorded yet. That value is set by OnLostFocus on whichever control had focus
            ' before.
            If (SalManagedForm.LastControlWithFocus Is Nothing) Then
                SalWindows.SendMsg (Me, 4103, SalMsgParam.Zero, SalMsgParam.Zero)
            Else
                SalWindows.SendMsg (Me, 4103, SalManagedForm.LastControlWithFocus, SalMsgParam.Zero)
            End If

        Catch exp As Exception
            ' An exception from the focus message is logged and swallowed, so a failing handler
            ' cannot break the focus change itself.
            SalTrace.WriteLine ("SalTextBox", "OnGotFocus", exp.Message, TraceLevel.Error)
        End Try
    End Sub

    Public Overrides Sub OnLostFocus (ByVal e As System.EventArgs)
        MyBase.OnLostFocus (e)
        ' The final False argument is passed to this SendMsg overload along with hwnd as the first
        ' parameter.
        SalWindows.SendMsg (Me, 8, hwnd, SalMsgParam.Zero, False)
        ' Message 4104 reports which control is taking focus. If focus still appears to be on this
        ' control, the control recorded by OnMouseEnter is used, or zero if none was recorded.
        ' Otherwise the currently focused window is used, or zero when nothing has focus.
        If SalWindows.GetFocus() Is Me Then
            If SalManagedForm.NextControlToGetFocus Is Nothing Then
                SalWindows.SendMsg (Me, 4104, SalMsgParam.Zero, SalMsgParam.Zero)
            Else
                SalWindows.SendMsg (Me, 4104, SalManagedForm.NextControlToGetFocus, SalMsgParam.Zero)
            End If
        ElseIf SalWindows.GetFocus() Is Nothing Then
            SalWindows.SendMsg (Me, 4104, SalMsgParam.Zero, SalMsgParam.Zero)
        Else
            SalWindows.SendMsg (Me, 4104, SalWindows.GetFocus(), SalMsgParam.Zero)
        End If
        ' This is set only after the lost-focus messages are sent, so it names this control for
        ' the next OnGotFocus without affecting the messages above.
        SalManagedForm.LastControlWithFocus = Me
    End Sub
End Class

End Namespace
