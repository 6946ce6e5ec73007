' Adapts a rich text box so that its mouse, keyboard, focus and drag-and-drop events are relayed
' as SAL-style messages through SalWindows.SendMsg. The drag handlers share state kept in
' SalWindows: the drag source, the drop site, the auto-drag timer and the drag-enabled and stopped
' flags. File drops are reported as SAM_DropFiles and skip the enter, move and exit messages.
' Focus handling uses SalManagedForm.LastControlWithFocus and NextControlToGetFocus, set in
' OnLostFocus and OnMouseEnter, to name the other window in SAM_SetFocus and SAM_KillFocus.
Imports System
Imports System.Runtime.InteropServices
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.Database
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Wpf.Common

Namespace Windows

  Partial Public Class SalRichTextBox
    Inherits RichTextBox
    Implements ISalField
    Implements IMessageable
    Implements ISalDragDrop

#Region "Event Support"

    ''' <summary>
    ''' Nothing below raises these events directly; every handler relays through SalWindows.SendMsg
    ''' instead.
    ''' </summary>
    Public Event ColumnSelectClick As ColumnSelectClickEventHandler
    Public Event CornerClick As CornerClickEventHandler
    Public Event CornerDoubleClick As CornerDoubleClickEventHandler
    Public Event CountRows As CountRowsEventHandler
    Public Event DoubleClicked As DoubleClickedEventHandler
    Public Event DropDown As DropDownEventHandler
    Public Event DropFiles As DropFilesEventHandler
    Public Event EndCellTab As EndCellTabEventHandler
    Public Event FetchDone As FetchDoneEventHandler
    Public Event FetchRow As FetchRowEventHandler
    Public Event Help As HelpEventHandler
    Public Event Print As PrintEventHandler
    Public Event RowHeaderClick As RowHeaderClickEventHandler
    Public Event RowHeaderDoubleClick As RowHeaderDoubleClickEventHandler
    Public Event RowValidate As RowValidateEventHandler
    Public Event ScrollBar As ScrollBarEventHandler
    Public Event SqlError As SqlErrorEventHandler
    Public Event ActivateForm As ActivateFormEventHandler
    Public Event CreateComplete As CreateCompleteEventHandler
    Public Event FetchRowDone As FetchRowDoneEventHandler
    Public Event RowSetContext As RowSetContextEventHandler
    Public Event DragDropped As DragDroppedEventHandler
    Public Event DragCanAutoStart As DragCanAutoStartEventHandler
    Public Event DragStart As DragStartEventHandler
    Public Event DragEnd As DragEndEventHandler
    Public Event DragEnter As DragEnterEventHandler
    Public Event DragNotify As DragNotifyEventHandler
    Public Event DragExit As DragExitEventHandler
    Public Event DragMove As DragMoveEventHandler
    Public Event RTFFileModified As RTFFileModifiedEventHandler
    Public Event RTFFileExists As RTFFileExistsEventHandler

#End Region

#Region "Overridden events"

    Public Overrides Sub OnDragDrop(ByVal arg As DragEventArgs)
      MyBase.OnDragDrop(arg)

      ' The source is read once up front, so every message in this drop refers to the same window.
      Dim src As ISalWindow = SalWindows.GetDragSource()

      ' cancel Auto-drag-start timer
      SalWindows.ClearAutoDragTimer()

      ' Reset the cursor to its origianl 
      Me.Cursor = m_NormalCursor

      ' The drop site is recorded before any message is sent, so it is already set when the
      ' receiving handlers run.
      SalWindows.SetDropSite(Me, arg.X, arg.Y)

      ' Dragged from source drag end event
      SalWindows.SendMsg(src, SalWindows.SAM_DragEnd, Nothing, Nothing)

      ' Drops carrying the FileDrop format go out as SAM_DropFiles; all other drops go out as
      ' SAM_DragDrop, with the source as wParam in both cases.
      If (arg.Data.GetDataPresent("FileDrop")) Then
        SalWindows.SendMsg(Me, SalWindows.SAM_DropFiles, src, Nothing)
      Else
        SalWindows.SendMsg(Me, SalWindows.SAM_DragDrop, src, Nothing)
      End If

      ' Unlike enter, move and exit, the source is notified even for file drops, just before
      ' DragDropDone ends the operation.
      SalWindows.SendMsg(src, SalWindows.SAM_DragNotify, Me, SalWindows.SAM_DragDrop)
      SalWindows.DragDropDone()

    End Sub

    Public Overrides Sub OnDragEnter(ByVal arg As DragEventArgs)
      MyBase.OnDragEnter(arg)

      Dim src As ISalWindow = SalWindows.GetDragSource()
      SalWindows.SetDropSite(Me, arg.X, arg.Y)

      ' Enter and move both call InitializeDragAction and SetDropSite, so the drop site follows
      ' the pointer on every move.
      SalWindows.InitializeDragAction(arg, True)

      ' File drags get no SAM_DragEnter and no notify to the source; OnDragOver and OnDragLeave
      ' apply the same rule.
      If (arg.Data.GetDataPresent("FileDrop") = False) Then

        SalWindows.SendMsg(Me, SalWindows.SAM_DragEnter, src, Nothing)

        SalWindows.SendMsg(src, SalWindows.SAM_DragNotify, Me, SalWindows.SAM_DragEnter)

      End If

      ' The check runs after the messages, so the target still hears about the drag, but when
      ' drag-drop is disabled the effect is forced to None.
      If SalWindows.GetDragDropEnabled() = False Then
        arg.Effect = Global.System.Windows.DragDropEffects.None
      End If

    End Sub

    Public Overrides Sub OnDragLeave(ByVal arg As DragEventArgs)
      MyBase.OnDragLeave(arg)

      Dim src As ISalWindow = SalWindows.GetDragSource()

      If arg.Data.GetDataPresent("FileDrop") = False Then

        SalWindows.SendMsg(Me, SalWindows.SAM_DragExit, src, Nothing)

        SalWindows.SendMsg(src, SalWindows.SAM_DragNotify, Me, SalWindows.SAM_DragExit)

      End If

      ' Reset the cursor to its origianl 
      Me.Cursor = m_NormalCursor

      If SalWindows.GetDragDropEnabled() = False Then
        arg.Effect = Global.System.Windows.DragDropEffects.None
      End If

    End Sub

    Public Overrides Sub OnDragOver(ByVal arg As DragEventArgs)
      MyBase.OnDragOver(arg)

      Dim src As ISalWindow = SalWindows.GetDragSource()

      SalWindows.InitializeDragAction(arg, True)

      SalWindows.SetDropSite(Me, arg.X, arg.Y)

      If arg.Data.GetDataPresent("FileDrop") = False Then

        SalWindows.SendMsg(Me, SalWindows.SAM_DragMove, src, Nothing)

        SalWindows.SendMsg(src, SalWindows.SAM_DragNotify, Me, SalWindows.SAM_DragMove)

      End If

      If SalWindows.GetDragDropEnabled() = False Then
        arg.Effect = Global.System.Windows.DragDropEffects.None
      End If

    End Sub

    Public Overrides Sub OnDragStart(ByVal arg As DragEventArgs)
      MyBase.OnDragStart(arg)

      ' Only the first start registers a source. Further starts are ignored until OnMouseUp clears
      ' dragSource.
      If SalWindows.dragSource Is Nothing Then
        SalWindows.SetDragSource(Me, arg.X, arg.Y)
        SalWindows.SendMsg(Me, SalWindows.SAM_DragStart, arg.X, arg.Y)
      End If

    End Sub

    Public Overrides Sub OnQueryContinueDrag(ByVal arg As QueryContinueDragEventArgs)
      MyBase.OnQueryContinueDrag(arg)
      ' A drag stopped through SalWindows cancels the ongoing operation at the next query.
      If SalWindows.GetDragDropStopped() Then
        arg.Action = Global.System.Windows.DragAction.Cancel
      End If
    End Sub

    Public Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
      MyBase.OnMouseUp(e)

      ' Mouse-up ends any pending drag: the source is cleared and the auto-drag timer is
      ' cancelled, so the next drag start registers afresh.
      SalWindows.dragSource = Nothing

      ' cancel Auto-drag-start timer
      SalWindows.ClearAutoDragTimer()

      If e.Button = MouseButtons.Right Then
        ' A single right click becomes SAM_ContextMenu, and no WM_RBUTTONUP is sent. X and Y are
        ' packed into one long by VisNumberMakeLong.
        If e.Clicks = 1 Then SalWindows.SendMsg(Me, SalWindows.SAM_ContextMenu, SalMsgParam.Zero, SalNumber.VisNumberMakeLong(e.X, e.Y))
      ElseIf e.Button = MouseButtons.Left Then
        SalWindows.SendMsg(Me, SalWindows.WM_LBUTTONUP, SalMsgParam.Zero, SalNumber.VisNumberMakeLong(e.X, e.Y))
      End If

    End Sub

    Public Overrides Sub OnDoubleClick(ByVal e As EventArgs)
      MyBase.OnDoubleClick(e)
      SalWindows.SendMsg(Me, SalWindows.WM_LBUTTONDBLCLK, SalMsgParam.Zero, SalMsgParam.Zero)
    End Sub
    

    Public Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
      MyBase.OnMouseDown(e)

      If e.Button = MouseButtons.Left Then
        If e.Clicks = 1 Then SalWindows.SendMsg(Me, SalWindows.WM_LBUTTONDOWN, SalMsgParam.Zero, SalNumber.VisNumberMakeLong(e.X, e.Y))
        ' The SAM_CanAutoStart query runs on every left press, including double clicks, while
        ' WM_LBUTTONDOWN is sent only when Clicks is 1. A true reply arms the auto-drag timer.
        If SalMsgUtils.ToBool(SalWindows.SendMsg(Me, SalWindows.SAM_CanAutoStart, e.X, e.Y)) Then
          SalWindows.StartAutoDragTimer(Me)
        End If
      ElseIf e.Button = MouseButtons.Right Then
        If e.Clicks = 1 Then SalWindows.SendMsg(Me, SalWindows.WM_RBUTTONDOWN, SalMsgParam.Zero, SalNumber.VisNumberMakeLong(e.X, e.Y))
      End If

    End Sub

    Public Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
      MyBase.OnMouseMove(e)
      SalWindows.SendMsg(Me, SalWindows.WM_MOUSEMOVE, SalMsgParam.Zero, SalNumber.VisNumberMakeLong(e.X, e.Y))
    End Sub

    Public Overrides Sub OnMouseEnter(ByVal e As EventArgs)
      ' Records this control as the likely next focus target, so the control losing focus can pass
      ' it in SAM_KillFocus.
      SalManagedForm.NextControlToGetFocus = Me
    End Sub

    Public Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
      MyBase.OnKeyUp(e)

      SalWindows.SendMsg(Me, SalWindows.WM_KEYUP, CLng(e.KeyCode), SalMsgParam.Zero)
      ' OnKeyDown stores the key code and key-up resets it to 0, so a nonzero value means a key is
      ' held.
      m_lastKeyCode = 0

    End Sub

    Public Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
      MyBase.OnKeyDown(e)

      SalWindows.SendMsg(Me, SalWindows.WM_KEYDOWN, CLng(e.KeyCode), SalMsgParam.Zero)
      m_lastKeyCode = e.KeyCode

    End Sub

    Public Overrides Sub OnKeyPress(ByVal e As KeyEventArgs)
      MyBase.OnKeyPress(e)

      ' The character code comes from Asc(KeyChar). Any Boolean or numeric reply marks the key
      ' handled: a reply of False or 0 still counts as numeric or Boolean. Nothing, or a
      ' non-numeric reply, leaves Handled unchanged.
      Dim result As Object = SalWindows.SendMsg(Me, SalWindows.WM_CHAR, CLng(Asc(e.KeyChar)), SalMsgParam.Zero)

      If result IsNot Nothing Then
        If TypeOf (result) Is Boolean Then
          ' message returns Bool data value:
          e.Handled = True
        ElseIf IsNumeric(result) Then
          e.Handled = True
        End If
      End If
    End Sub

    Public Overrides Sub OnGotFocus(ByVal e As EventArgs)
      MyBase.OnGotFocus(e)

      Try

        ' Status text is shown while the field has focus and cleared in OnLostFocus.
        If (m_strStatusText <> "") Then
          StatusSetText(m_strStatusText)
        End If

        ' wParam is the control that last lost focus (set at the end of OnLostFocus), or zero when
        ' there is none.
        If SalManagedForm.LastControlWithFocus Is Nothing Then
          SalWindows.SendMsg(Me, SalWindows.SAM_SetFocus, SalMsgParam.Zero, SalMsgParam.Zero)
        Else
          SalWindows.SendMsg(Me, SalWindows.SAM_SetFocus, SalManagedForm.LastControlWithFocus, SalMsgParam.Zero)
        End If

        ' A cancelled validation returns focus without reformatting or selecting text, and the
        ' flag is cleared once it has been used.
        If m_bValidationCancelled Then
          m_bValidationCancelled = False
        Else
          ' For numeric fields, the text is shown unformatted in general format for the field's
          ' country. m_bFormatting is true only during that assignment.
          If DataType = SalWindows.DT_Number And Not (Text = String.Empty) Then 's_kbNumber
            m_bFormatting = True
            Text = UnformatDecimal(Text).ToString("G", SalFormat.GetFormatProvider(Me.Country))
            m_bFormatting = False
          End If

          Me.SelectAll()
        End If
      Catch ex As Exception
        ' Any failure is traced and the cancelled flag is cleared, so the next focus is not
        ' skipped.
        SalTrace.WriteLine("SalTextBox", "OnGotFocus", ex.Message, TraceLevel.Error)
        m_bValidationCancelled = False
      End Try

    End Sub


    Public Overrides Sub OnLostFocus(ByVal e As EventArgs)
      MyBase.OnLostFocus(e)

      If (m_strStatusText <> "") Then
        StatusSetText("")
      End If

      SalWindows.SendMsg(Me, SalWindows.WM_KILLFOCUS, hwnd, SalMsgParam.Zero, False)

      ' When GetFocus still reports this control, the target comes from NextControlToGetFocus.
      ' Otherwise it is whatever GetFocus returns. Zero is used when either is Nothing.
      If SalWindows.GetFocus() Is Me Then
        If SalManagedForm.NextControlToGetFocus Is Nothing Then
          SalWindows.SendMsg(Me, SalWindows.SAM_KillFocus, SalMsgParam.Zero, SalMsgParam.Zero)
        Else
          SalWindows.SendMsg(Me, SalWindows.SAM_KillFocus, SalManagedForm.NextControlToGetFocus, SalMsgParam.Zero)
        End If
      Else
        If SalWindows.GetFocus() Is Nothing Then
          SalWindows.SendMsg(Me, SalWindows.SAM_KillFocus, SalMsgParam.Zero, SalMsgParam.Zero)
        Else
          SalWindows.SendMsg(Me, SalWindows.SAM_KillFocus, SalWindows.GetFocus(), SalMsgParam.Zero)
        End If
      End If

      ' Stored so that the next control's OnGotFocus can name this one in SAM_SetFocus.
      SalManagedForm.LastControlWithFocus = Me
    End Sub

    ' These are fired re-implemented in the subclass so that they can be properly fired as SAM.
    Public NotOverridable Overrides Sub OnFileExists(ByVal e As EventArgs)
      ' The file-exists notification becomes a SAM_RTFFileExists message, and NotOverridable keeps
      ' subclasses from replacing that route.
      SalWindows.SendMsg(Me, SalWindows.SAM_RTFFileExists)
    End Sub
    Public NotOverridable Overrides Sub OnFileOpened(ByVal e As EventArgs)
      ' Opening a file resets the modified flag, so the freshly loaded content counts as
      ' unchanged; no message is sent.
      m_modified = False
    End Sub

#End Region

  End Class

End Namespace
