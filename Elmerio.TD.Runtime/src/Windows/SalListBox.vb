' Turns the list box's framework callbacks for mouse, keyboard, focus, selection and drag-and-drop
' into SAL-style messages sent through SalWindows.SendMsg. Drag state is kept in SalWindows and
' shared with other controls: the drag source, the drop site, the auto-drag timer and the enabled
' and stopped flags. Each drag callback records the drop site and then sends a pair of messages:
' one to this list box, and a SAM_DragNotify to the source whose lParam names the message that
' fired. Focus messages take their wParam from SalManagedForm.NextControlToGetFocus, which is set
' on mouse enter, and LastControlWithFocus, which is set on lost focus. The Protected Overridable
' handlers at the end have empty bodies, so a derived class gets behaviour only from the ones it
' overrides.
Imports System.Windows
Imports System.Windows.Input
Imports Elmerio.TD.Runtime.SalSystem


Namespace Windows
    Partial Public Class SalListBox
        Inherits Wpf.Emulation.ListBox
        Implements ISalDragDrop, ISalList, IMessageable

#Region "Constructor"
        Public Sub New()

            ' Each instance gets its own property collection when it is constructed.
            m_SalProperties = New SalPropertyCollection

            ' The arrow cursor is kept so that OnDragDrop and OnDragLeave can put it back after a
            ' drag has changed the cursor.
            m_NormalCursor = Cursors.Arrow

        End Sub

#End Region

#Region "Member Variables"
        ''' <summary>
        ''' Starts at -1, the usual value for "no selection"; the two fields below start at -999
        ''' instead.
        ''' </summary>
        Private m_selectedIndex As Integer = -1
        Private m_LastSelectedIndex As Integer = -999
        Private m_intFocusIndex As Integer = -999
        ''' <summary>
        ''' While this is True, OnSelectedIndexChanged sends no SAM_Click, so a selection change
        ''' made by code is not reported as a user click.
        ''' </summary>
        Private m_bIndexChangedByCode As Boolean
        ''' <summary>
        ''' Text shown in the status bar while this control has focus; the empty string means the
        ''' status bar is left alone in both OnGotFocus and OnLostFocus.
        ''' </summary>
        Private m_strStatusText As String = ""
        Private m_SalProperties As SalPropertyCollection
        Private m_NormalCursor As Cursor


#End Region

#Region "Methods"
#Region "Overrides"

        Public Overrides Sub OnDragDrop(ByVal arg As Wpf.Emulation.DragEventArgs)
            MyBase.OnDragDrop(arg)

            ' The source is read before any message is sent and is passed as the wParam or target
            ' of every message below.
            Dim sourceObject As ISalWindow = SalWindows.GetDragSource
            SalWindows.ClearAutoDragTimer()
            ' The cast is needed to reach the framework Cursor property, which restores the arrow
            ' cursor once the drag has ended over this control.
            CType(Me, FrameworkElement).Cursor = m_NormalCursor

            ' The drop site and its X/Y are recorded before any message is sent, so they are
            ' already set when the SAM_DragEnd and drop handlers run.
            SalWindows.SetDropSite(Me, arg.X, arg.Y)
            ' The source receives SAM_DragEnd before this control receives the drop message.
            SalWindows.SendMsg(sourceObject, SalWindows.SAM_DragEnd, Nothing, Nothing)

            ' Files dragged in from outside carry "FileDrop" data; they get WM_DROPFILES, with the
            ' source as wParam, instead of SAM_DragDrop.
            If arg.Data.GetDataPresent("FileDrop") Then
                'OT 24681: Send standard Windows message for file drop
                SalWindows.SendMsg(Me, SalConstants.WM_DROPFILES, sourceObject, Nothing)
            Else
                SalWindows.SendMsg(Me, SalWindows.SAM_DragDrop, sourceObject, Nothing)
            End If

            ' The source is notified with SAM_DragDrop as lParam in both branches, including file
            ' drops.
            SalWindows.SendMsg(sourceObject, SalWindows.SAM_DragNotify, Me, SalWindows.SAM_DragDrop)

            ' DragDropDone is called last, after every message of the drop has been sent.
            SalWindows.DragDropDone()
        End Sub

        Public Overrides Sub OnDragEnter(ByVal arg As Wpf.Emulation.DragEventArgs)
            MyBase.OnDragEnter(arg)

            Dim sourceObject As ISalWindow = SalWindows.GetDragSource

            SalWindows.SetDropSite(Me, arg.X, arg.Y)
            ' Here the drag action is initialised after the drop site is set; OnDragOver does the
            ' same two calls in the opposite order.
            SalWindows.InitializeDragAction(arg, True)

            ' File drops raise no SAM_DragEnter or SAM_DragNotify; only the final drop reports
            ' them.
            If Not arg.Data.GetDataPresent("FileDrop") Then
                SalWindows.SendMsg(Me, SalWindows.SAM_DragEnter, sourceObject, Nothing)
                SalWindows.SendMsg(sourceObject, SalWindows.SAM_DragNotify, Me, SalWindows.SAM_DragEnter)
            End If

            ' This check comes after InitializeDragAction, so when drag-drop is disabled the
            ' effect ends as None whatever was set before it.
            If SalWindows.GetDragDropEnabled = False Then
                arg.Effect = DragDropEffects.None
            End If
        End Sub

        Public Overrides Sub OnDragLeave(ByVal arg As Wpf.Emulation.DragEventArgs)
            MyBase.OnDragLeave(arg)

            Dim sourceObject As ISalWindow = SalWindows.GetDragSource

            If Not arg.Data.GetDataPresent("FileDrop") Then
                ' The mirror of OnDragEnter: this control gets SAM_DragExit and the source is told
                ' with SAM_DragExit as lParam, again skipped for file drops.
                SalWindows.SendMsg(Me, SalWindows.SAM_DragExit, sourceObject, Nothing)
                SalWindows.SendMsg(sourceObject, SalWindows.SAM_DragNotify, Me, SalWindows.SAM_DragExit)
            End If

            ' The cursor is restored here as well, because a drag that leaves without dropping
            ' never reaches OnDragDrop.
            CType(Me, FrameworkElement).Cursor = m_NormalCursor

            If SalWindows.GetDragDropEnabled = False Then
                arg.Effect = DragDropEffects.None
            End If
        End Sub

        Public Overrides Sub OnDragOver(ByVal arg As Wpf.Emulation.DragEventArgs)
            MyBase.OnDragOver(arg)

            Dim sourceObject As ISalWindow = SalWindows.GetDragSource
            SalWindows.InitializeDragAction(arg, True)

            SalWindows.SetDropSite(Me, arg.X, arg.Y)

            ' SAM_DragMove goes out on every drag-over callback, so its handlers run repeatedly
            ' while the pointer moves over the list.
            If Not arg.Data.GetDataPresent("FileDrop") Then
                SalWindows.SendMsg(Me, SalWindows.SAM_DragMove, sourceObject, Nothing)
                SalWindows.SendMsg(sourceObject, SalWindows.SAM_DragNotify, Me, SalWindows.SAM_DragMove)
            End If

            If SalWindows.GetDragDropEnabled = False Then
                arg.Effect = DragDropEffects.None
            End If
        End Sub

        Public Overrides Sub OnDragStart(ByVal arg As Wpf.Emulation.DragEventArgs)
            MyBase.OnDragStart(arg)

            ' Only the first start registers a source; while dragSource is set, later starts are
            ' ignored. OnMouseUp clears it.
            If SalWindows.dragSource Is Nothing Then
                SalWindows.SetDragSource(Me, arg.X, arg.Y)
                SalWindows.SendMsg(Me, SalWindows.SAM_DragStart, arg.X, arg.Y)
            End If

        End Sub

        Public Overrides Sub OnQueryContinueDrag(ByVal arg As Wpf.Emulation.QueryContinueDragEventArgs)
            MyBase.OnQueryContinueDrag(arg)

            ' When the shared stopped flag is set, the drag is cancelled at the next query,
            ' whichever control started it.
            If SalWindows.GetDragDropStopped = True Then
                arg.Action = DragAction.Cancel
            End If
        End Sub

        Public Overrides Sub OnMouseMove(ByVal e As Wpf.Emulation.MouseEventArgs)
            MyBase.OnMouseMove(e)
            ' wParam is zero and lParam packs the pointer position with VisNumberMakeLong(e.X,
            ' e.Y).
            SalWindows.SendMsg(Me, SalConstants.WM_MOUSEMOVE, SalMsgParam.Zero, SalNumber.VisNumberMakeLong(e.X, e.Y))


        End Sub

        Public Overrides Sub OnMouseUp(ByVal e As Wpf.Emulation.MouseEventArgs)
            MyBase.OnMouseUp(e)

            'This code intentionally placed before the sending of the mouse click event since it is part
            'of dealing with OT 18826 - see comments in SalMsgUtils.AutoDrag().
            SalWindows.dragSource = Nothing
            ' Clearing the source and the auto-drag timer happens for every button, and before any
            ' click message below, so a release never leaves a pending auto-drag.
            SalWindows.ClearAutoDragTimer()

            ' A context menu is requested only for a single right-button release; a double click
            ' (Clicks = 2) sends nothing here.
            If e.Button = Forms.MouseButtons.Right Then
                If e.Clicks = 1 Then
                    SalWindows.SendMsg(Me, SalWindows.SAM_ContextMenu, e.X, e.Y)
                End If
            End If
        End Sub

        Public Overrides Sub OnMouseDown(ByVal e As Wpf.Emulation.MouseEventArgs)

            MyBase.OnMouseDown(e)

            If e.Button = Forms.MouseButtons.Right Then
                If e.Clicks = 1 Then
                    ' wParam comes from GetMouseButtonDownMessageWParam(e), and lParam packs X and
                    ' Y as in OnMouseMove.
                    SalWindows.SendMsg(Me, SalConstants.WM_RBUTTONDOWN, SalWindows.GetMouseButtonDownMessageWParam(e), SalNumber.VisNumberMakeLong(e.X, e.Y))
                End If
            ElseIf e.Button = Forms.MouseButtons.Left Then
                If e.Clicks = 1 Then
                    SalWindows.SendMsg(Me, SalConstants.WM_LBUTTONDOWN, SalWindows.GetMouseButtonDownMessageWParam(e), SalNumber.VisNumberMakeLong(e.X, e.Y))

                    ' SAM_CanAutoStart is sent with the press position; if the reply converts to
                    ' True, the auto-drag timer starts. OnMouseUp and OnDragDrop clear it again.
                    If SalMsgUtils.ToBool(SalWindows.SendMsg(Me, SalWindows.SAM_CanAutoStart, e.X, e.Y)) = True Then
                        SalWindows.StartAutoDragTimer(Me)
                    End If
                End If

            End If

        End Sub

        Public Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
            MyBase.OnMouseEnter(e)
            ' Recording this control on mouse enter gives OnLostFocus a likely next control to
            ' pass as the SAM_KillFocus wParam.
            SalManagedForm.NextControlToGetFocus = Me
        End Sub

        Public Overrides Sub OnKeyUp(ByVal e As Wpf.Emulation.KeyEventArgs)
            MyBase.OnKeyUp(e)

            ' The key code is widened to Long for wParam, with lParam zero; OnKeyDown below
            ' follows the same pattern with WM_KEYDOWN.
            SalWindows.SendMsg(Me, SalConstants.WM_KEYUP, CLng(e.KeyValue), SalMsgParam.Zero)
        End Sub

        Public Overrides Sub OnKeyDown(ByVal e As Wpf.Emulation.KeyEventArgs)
            MyBase.OnKeyDown(e)

            SalWindows.SendMsg(Me, SalConstants.WM_KEYDOWN, CLng(e.KeyValue), SalMsgParam.Zero)
        End Sub

        Public Overrides Sub OnKeyPress(ByVal e As Wpf.Emulation.KeyEventArgs)
            MyBase.OnKeyPress(e)

            ' The character code from Asc is sent as wParam of WM_CHAR.
            SalWindows.SendMsg(Me, SalConstants.WM_CHAR, CLng(Asc(e.KeyChar)), SalMsgParam.Zero)
        End Sub

        Public Overrides Sub OnDoubleClick(ByVal e As System.EventArgs)
            MyBase.OnDoubleClick(e)

            SalWindows.SendMsg(Me, SalWindows.SAM_DoubleClick)
        End Sub

        Public Overrides Sub OnClick(ByVal e As System.EventArgs)
            MyBase.OnClick(e)
            ' SAM_Click is also sent from OnSelectedIndexChanged when the selection was not
            ' changed by code.
            SalWindows.SendMsg(Me, SalWindows.SAM_Click)
        End Sub

        Public Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
            MyBase.OnGotFocus(e)
            If m_strStatusText <> "" Then
                Me.StatusSetText(m_strStatusText)
            End If

            ' wParam is the control that last lost focus, or zero when none has been recorded.
            If SalManagedForm.LastControlWithFocus Is Nothing Then
                SalWindows.SendMsg(Me, SalWindows.SAM_SetFocus, SalMsgParam.Zero, SalMsgParam.Zero)
            Else
                SalWindows.SendMsg(Me, SalWindows.SAM_SetFocus, SalManagedForm.LastControlWithFocus, SalMsgParam.Zero)
            End If
        End Sub

        Public Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
            MyBase.OnLostFocus(e)

            If m_strStatusText <> "" Then
                Me.StatusSetText("")
            End If
            ' If SalWindows still reports this control as focused, the new owner is not known yet,
            ' so the control under the mouse from OnMouseEnter is used. Otherwise the reported
            ' focus owner is used, and zero is sent when neither exists.
            If SalWindows.GetFocus Is Me Then
                If SalManagedForm.NextControlToGetFocus Is Nothing Then
                    SalWindows.SendMsg(Me, SalWindows.SAM_KillFocus, SalMsgParam.Zero, SalMsgParam.Zero)
                Else
                    SalWindows.SendMsg(Me, SalWindows.SAM_KillFocus, SalManagedForm.NextControlToGetFocus, SalMsgParam.Zero)
                End If
            Else
                If SalWindows.GetFocus Is Nothing Then
                    SalWindows.SendMsg(Me, SalWindows.SAM_KillFocus, SalMsgParam.Zero, SalMsgParam.Zero)
                Else
                    SalWindows.SendMsg(Me, SalWindows.SAM_KillFocus, SalWindows.GetFocus, SalMsgParam.Zero)
                End If

            End If

            ' This is set after SAM_KillFocus is sent, so the next control's SAM_SetFocus receives
            ' this list box as its wParam.
            SalManagedForm.LastControlWithFocus = Me

        End Sub

        ''' <summary>
        ''' NotOverridable keeps derived classes from bypassing the m_bIndexChangedByCode check.
        ''' </summary>
        Public NotOverridable Overrides Sub OnSelectedIndexChanged(ByVal e As System.EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            If Not m_bIndexChangedByCode Then
                SalWindows.SendMsg(Me, SalWindows.SAM_Click)
            End If

        End Sub

#End Region
#End Region


#Region "Virtuals"
        ''' <summary>
        ''' Events for fetch and drag notifications that callers can subscribe to.
        ''' </summary>
        Public Event FetchRowDone As FetchRowDoneEventHandler
        Public Event DragDropped As DragDroppedEventHandler
        Public Event DragCanAutoStart As DragCanAutoStartEventHandler
        Public Event DragStart As DragStartEventHandler
        Public Event DragEnd As DragEndEventHandler
        Public Event DragEnter As DragEnterEventHandler
        Public Event DragNotify As DragNotifyEventHandler
        Public Event DragExit As DragExitEventHandler
        Public Event DragMove As DragMoveEventHandler

        ''' <summary>
        ''' Each of these hooks has an empty body, so calling one does nothing unless a derived
        ''' class overrides it.
        ''' </summary>
        Protected Overridable Sub OnClicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

        End Sub

        Protected Overridable Sub OnDoubleClicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

        End Sub


        Protected Overridable Sub OnSetFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

        End Sub

        Protected Overridable Sub OnKillFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

        End Sub

        Protected Overridable Sub OnCreate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

        End Sub

        Protected Overridable Sub OnDestroy(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

        End Sub

        Protected Overridable Sub OnTimer(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

        End Sub

        Protected Overridable Sub OnContextMenuClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

        End Sub

        Protected Overridable Sub OnWMLButtonDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

        End Sub

        Protected Overridable Sub OnWMRButtonDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

        End Sub

        Protected Overridable Sub OnWMRButtonUp(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

        End Sub
        Protected Overridable Sub OnWMKeyUp(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

        End Sub

        Protected Overridable Sub OnWMKeyDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

        End Sub
        Protected Overridable Sub OnWMMouseMove(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

        End Sub


        Protected Overridable Sub OnWMCut(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

        End Sub

        Protected Overridable Sub OnWMClear(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

        End Sub

        Protected Overridable Sub OnWMPaste(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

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

        Protected Overridable Sub OnRowSetContext(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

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

        Protected Overridable Sub OnDragDropped(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

        End Sub
        ''' <summary>
        ''' Overloads keeps this message-argument hook apart from the OnDragEnter(DragEventArgs)
        ''' override above, which has the same name.
        ''' </summary>
        Protected Overridable Overloads Sub OnDragEnter(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

        End Sub

#End Region

    End Class
End Namespace
