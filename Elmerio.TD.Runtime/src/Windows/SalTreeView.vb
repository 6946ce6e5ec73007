' SalTreeView is a tree view that turns mouse, key, selection, check, double-click and focus input
' into SAL-style window messages through SalWindows.SendMsg. FireNativeEvent receives those
' messages by message ID and raises the matching event. Any message still unprocessed afterwards
' goes to FireClassEvent. Flags shape what OnAfterSelect reports: m_itemsInitialized silences
' selection messages entirely, m_bOnCreate swallows one selection, and m_bChangedByCode keeps
' code-driven selections from being reported as clicks. Type checks give SalTreeControl and
' SalDirTreeListBox their own paths through the selection, double-click and create handling.
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Controls
Imports Elmerio.TD.Runtime.Automation
Imports System.Windows.Threading

Namespace Windows
Partial Public Class SalTreeView
    Inherits TreeView
    Implements ISalTreeView, ISalList, IMessageable

    ''' <summary>
    ''' While True, OnAfterSelect leaves the cached selection alone and sends no CM_CLICKED or
    ''' VTM_Click, so a selection made by code is not reported as a user click.
    ''' </summary>
    Private m_bChangedByCode As Boolean
    ''' <summary>
    ''' While True, the next OnAfterSelect on a tree that is not a SalTreeControl only clears this
    ''' flag and sends no click messages. WM_CREATE handling also clears it.
    ''' </summary>
    Private m_bOnCreate As Boolean

    ''' <summary>
    ''' Index of the selected node from VisListGetItemIndex, refreshed on each reported user
    ''' selection in OnAfterSelect.
    ''' </summary>
    Public nIndex As Long
    ''' <summary>
    ''' Value looked up with VisListGetValue from nIndex during the same selection update, so it
    ''' always matches nIndex.
    ''' </summary>
    Public nValue As Long

    ''' <summary>
    ''' Last user-selected node, cached together with its depth in m_nLevel.
    ''' </summary>
    Private m_hItem As Elmerio.TD.Runtime.Wpf.Emulation.TreeNode
    Private m_nLevel As Long
    ''' <summary>
    ''' Until True, OnAfterSelect sends nothing at all, so selection changes made while the tree is
    ''' being filled stay silent.
    ''' </summary>
    Protected m_itemsInitialized As Boolean

#Region "Events"

    ''' <summary>
    ''' Raised by FireNativeEvent for CM_FETCHROWDONE; RowSetContext below is raised for
    ''' CM_ROWSETCONTEXT.
    ''' </summary>
    Public Event FetchRowDone As FetchRowDoneEventHandler
    Public Event RowSetContext As RowSetContextEventHandler

#End Region

#Region "Common Events"


    ''' <summary>
    ''' Packs the cursor X and Y into one long lParam with VisNumberMakeLong, with wParam zero, so
    ''' WM_MOUSEMOVE handlers can recover the position from a single value.
    ''' </summary>
    Public Overrides Sub OnMouseMove(e As Elmerio.TD.Runtime.Wpf.Emulation.MouseEventArgs)

        MyBase.OnMouseMove(e)

        SalWindows.SendMsg(Me, SalConstants.WM_MOUSEMOVE, SalMsgParam.Zero, SalNumber.VisNumberMakeLong(e.X, e.Y))


    End Sub

    ''' <summary>
    ''' Records this tree as the control expected to gain focus next. OnLostFocus passes that
    ''' control as the WM_KILLFOCUS wParam when this tree still reports focus.
    ''' </summary>
    Public Overrides Sub OnMouseEnter(e As System.EventArgs)

        MyBase.OnMouseEnter(e)

        SalManagedForm.NextControlToGetFocus = Me

    End Sub

    ''' <summary>
    ''' Any button release ends drag tracking before a right click is reported.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal e As Elmerio.TD.Runtime.Wpf.Emulation.MouseEventArgs)

        MyBase.OnMouseUp(e)

        'Clear all drag variables
        SalWindows.dragSource = Nothing
        ' Clearing the timer here stops a timer started in OnMouseDown from beginning a drag after
        ' the button is already up.
        SalWindows.ClearAutoDragTimer()

        ' Only a right release with exactly one click sends CM_CONTEXTMENUCLK, with the release X
        ' and Y as wParam and lParam. Double or other click counts send nothing.
        If (e.Button = MouseButtons.Right) Then


            ' Handle clicks only
            If e.Clicks <> 1 Then

            Else
                ' Handle single clicks only.

                SalWindows.SendMsg(Me, SalConstants.CM_CONTEXTMENUCLK, e.X, e.Y)

            End If

        End If
    End Sub

    ''' <summary>
    ''' A right press sends WM_RBUTTONDOWN with zero parameters. A left press first asks, through
    ''' SAM_CanAutoStart with the press coordinates, whether a drag may begin at that point.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal e As Elmerio.TD.Runtime.Wpf.Emulation.MouseEventArgs)

        MyBase.OnMouseDown(e)

        If e.Button = MouseButtons.Right Then

            SalWindows.SendMsg(Me, SalConstants.WM_RBUTTONDOWN, 0, 0)

        ElseIf e.Button = MouseButtons.Left Then

            ' If the position of the Left button down is on a dragable label, start
            ' an autodrag timer. This timer will monitor the state of the mouse
            ' and will invoke a drag if the user moves the mouse while holding down
            ' the left mouse button for longer than the system drag time.
            If SalMsgUtils.ToBool(SalWindows.SendMsg(Me, SalWindows.SAM_CanAutoStart, e.X, e.Y)) Then
                ' Runs only when the SAM_CanAutoStart reply converts to True; OnMouseUp clears
                ' this timer.
                SalWindows.StartAutoDragTimer(Me)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Forwards the key code as wParam, so WM_KEYDOWN handlers can tell keys apart.
    ''' </summary>
    Public Overrides Sub OnKeyDown(ByVal e As Elmerio.TD.Runtime.Wpf.Emulation.KeyEventArgs)

        MyBase.OnKeyDown(e)

        SalWindows.SendMsg(Me, SalConstants.WM_KEYDOWN, CLng(e.KeyValue), SalMsgParam.Zero)

    End Sub

    ''' <summary>
    ''' Reports the clicked node's NodeNumber as wParam. The CType cast throws if the clicked node
    ''' is not a SalTreeItem.
    ''' </summary>
    Public Overrides Sub OnNodeMouseClick(ByVal e As Elmerio.TD.Runtime.Wpf.Emulation.TreeViewEventArgs)

        MyBase.OnNodeMouseClick(e)

        ' For a SalTreeControl no CM_CLICKED is sent from here.
        If TypeOf Me Is SalTreeControl Then
            'Handled in SalTreeControl's override
        Else
            SalWindows.SendMsg(Me, SalConstants.CM_CLICKED, CType(e.Node, SalTreeItem).NodeNumber, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Every check-box change is reported as a parameterless CM_CLICKED, so the message itself does
    ''' not say which node changed.
    ''' </summary>
    Public Overrides Sub OnAfterCheck(ByVal e As Elmerio.TD.Runtime.Wpf.Emulation.TreeViewEventArgs)

        MyBase.OnAfterCheck(e)

        SalWindows.SendMsg(Me, SalConstants.CM_CLICKED)

    End Sub

    ''' <summary>
    ''' Once items are initialized, every selection sends SAM_ItemSelected. For plain trees it then
    ''' refreshes the cached selection and sends CM_CLICKED and VTM_Click, unless one of the two
    ''' flags suppresses them.
    ''' </summary>
    Public Overrides Sub OnAfterSelect(ByVal e As Elmerio.TD.Runtime.Wpf.Emulation.TreeViewEventArgs)

        MyBase.OnAfterSelect(e)

        If m_itemsInitialized = False Then

        Else

            Dim selectedValue As Long
            ' A cleared selection is sent as -1; otherwise the node's NodeNumber is sent, so
            ' selecting node 5 gives wParam 5.
            If e.Node Is Nothing Then
                selectedValue = -1
            Else
                selectedValue = CType(e.Node, SalTreeItem).NodeNumber
            End If
            SalWindows.SendMsg(Me, SalWindows.SAM_ItemSelected, selectedValue, Nothing)

            ' SalTreeControl still receives SAM_ItemSelected above but returns before the cache
            ' update and click messages.
            If TypeOf Me Is SalTreeControl Then
                'Handled in SalTreeControl's override
                Return
            End If
            If m_bOnCreate Then
                m_bOnCreate = False
            ElseIf Not m_bChangedByCode Then
                ' The cache is filled before the click messages go out, so their handlers read the
                ' new selection from nIndex, nValue and m_hItem.
                If Not (Me.SelectedNode Is Nothing) Then
                    m_hItem = Me.SelectedNode
                    m_nLevel = Me.SelectedNode.Level
                    ' nValue is derived from nIndex, so these two lines must stay in this order.
                    nIndex = VisListGetItemIndex(Me.SelectedNode)
                    nValue = VisListGetValue(nIndex)
                    SalWindows.SendMsg(Me, SalConstants.CM_CLICKED)
                    SalWindows.SendMsg(Me, SalWindows.VTM_Click)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The directory list's own double-click handling runs before CM_DOUBLECLICKED is sent, so
    ''' message handlers see its effects.
    ''' </summary>
    Public Overrides Sub OnDoubleClick(ByVal e As EventArgs)

        MyBase.OnDoubleClick(e)

        If TypeOf Me Is SalDirTreeListBox Then
            DirectCast(Me, SalDirTreeListBox).SalDirTreeListBox_DoubleClicked()
        End If

        SalWindows.SendMsg(Me, SalConstants.CM_DOUBLECLICKED)

    End Sub

    ''' <summary>
    ''' wParam carries the control that last lost focus, or zero when none has been recorded yet.
    ''' </summary>
    Public Overrides Sub OnGotFocus(ByVal e As System.EventArgs)

        MyBase.OnGotFocus(e)

        If SalManagedForm.LastControlWithFocus Is Nothing Then
            SalWindows.SendMsg(Me, SalConstants.WM_SETFOCUS, SalMsgParam.Zero, SalMsgParam.Zero)
        Else
            SalWindows.SendMsg(Me, SalConstants.WM_SETFOCUS, SalManagedForm.LastControlWithFocus, SalMsgParam.Zero)
        End If

    End Sub

    ''' <summary>
    ''' wParam names the control gaining focus. If this tree still reports focus, that is the
    ''' recorded NextControlToGetFocus; otherwise it is whatever GetFocus returns; it is zero when
    ''' either is Nothing.
    ''' </summary>
    Public Overrides Sub OnLostFocus(ByVal e As System.EventArgs)

        MyBase.OnLostFocus(e)

        If SalWindows.GetFocus() Is Me Then
            If SalManagedForm.NextControlToGetFocus Is Nothing Then
                SalWindows.SendMsg(Me, SalConstants.WM_KILLFOCUS, SalMsgParam.Zero, SalMsgParam.Zero)
            Else
                SalWindows.SendMsg(Me, SalConstants.WM_KILLFOCUS, SalManagedForm.NextControlToGetFocus, SalMsgParam.Zero)
            End If
        Else
            If SalWindows.GetFocus() Is Nothing Then
                SalWindows.SendMsg(Me, SalConstants.WM_KILLFOCUS, SalMsgParam.Zero, SalMsgParam.Zero)
            Else
                SalWindows.SendMsg(Me, SalConstants.WM_KILLFOCUS, SalWindows.GetFocus(), SalMsgParam.Zero)
            End If
        End If

        ' Recording this tree lets the next control's OnGotFocus report it as the previous focus
        ' owner.
        SalManagedForm.LastControlWithFocus = Me

    End Sub

#Region "Protected Event Callers"


    ''' <summary>
    ''' Empty overridable hooks, one per message kind, for subclasses to override; the base versions
    ''' do nothing.
    ''' </summary>
    Protected Overridable Sub OnClicked(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnDoubleClicked(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnSetFocus(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnKillFocus(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnCreate(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnDestroy(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnTimer(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnWMMouseMove(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnWMCut(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnWMClear(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnWMPaste(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnWMKeyDown(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnReportStart(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnReportFetchInit(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnReportFetchNext(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnReportFinish(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnReportNotify(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnReportCollapsed(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnAnyEdit(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnAppExit(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnAppStartup(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnCaptionDoubleClick(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnCloseForm(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnColumnSelectClick(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnContextMenuClick(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnCornerClick(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnCornerDoubleClick(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnCountRows(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnDroppingDown(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnDropFiles(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnEndCellTab(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnFetchDone(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnFetchRow(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnFieldEdit(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnHelp(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnFormPrint(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnRowHeaderClick(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnRowHeaderDoubleClick(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnRowValidate(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnScrollBar(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnSqlError(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    ''' <summary>
    ''' Unlike the other hooks, this one sets ReturnValue to 1 by default, so validation passes
    ''' unless an override changes it.
    ''' </summary>
    Protected Overridable Sub OnValidate(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)

        'Returns true by default- allow form to validate
        WindowsMsgArgs.ReturnValue = 1L

    End Sub

    Protected Overridable Sub OnActivateForm(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnCreateComplete(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnFetchRowDone(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

    Protected Overridable Sub OnRowSetContext(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)


    End Sub

#End Region

#End Region

#Region "FireNativeEvent"

    ''' <summary>
    ''' Dispatches by message ID to the event of the same meaning. Arguments are passed ByRef, so
    ''' handlers can set Processed and ReturnValue. Any message still unprocessed afterwards,
    ''' including IDs with no Case here, goes on to FireClassEvent.
    ''' </summary>
    Friend Sub FireNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent

        'This routine only deals with the Windows events
        '(i.e. those classes derived from ISalWin).
        'All other required events are dealt with in the base SAL object. 

        Select Case MsgEventArgs.Message

            Case SalConstants.WM_CREATE

                RaiseEvent Create(MsgEventArgs)
                ' The create flag is cleared only after the Create handlers have run.
                m_bOnCreate = False

                ' A directory tree fills itself from the process's current directory unless a
                ' Create handler marked the message Processed.
                If TypeOf Me Is SalDirTreeListBox Then
                    If Not MsgEventArgs.Processed Then
                        DirectCast(Me, SalDirTreeListBox).Populate2(System.Environment.CurrentDirectory)
                    End If
                End If

            Case SalConstants.WM_DESTROY

                RaiseEvent Destroy(MsgEventArgs)

            Case SalConstants.CM_CLICKED

                RaiseEvent Clicked(MsgEventArgs)

            Case SalConstants.CM_DOUBLECLICKED

                RaiseEvent DoubleClicked(MsgEventArgs)

            Case SalConstants.WM_SETFOCUS

                RaiseEvent SetFocus(MsgEventArgs)

            Case SalConstants.WM_KILLFOCUS

                RaiseEvent KillFocus(MsgEventArgs)

            Case SalConstants.WM_TIMER

                RaiseEvent Timer(MsgEventArgs)

            Case SalConstants.WM_MOUSEMOVE

                RaiseEvent WMMouseMove(MsgEventArgs)

            Case SalConstants.WM_KEYDOWN

                RaiseEvent WMKeyDown(MsgEventArgs)

            Case SalConstants.WM_RBUTTONDOWN

                RaiseEvent WMRButtonDown(MsgEventArgs)

            Case SalConstants.CM_REPORTSTART

                RaiseEvent ReportStart(MsgEventArgs)

            Case SalConstants.CM_RPTFETCHINIT

                RaiseEvent ReportFetchInit(MsgEventArgs)

            Case SalConstants.CM_RPTFETCHNEXT

                RaiseEvent ReportFetchNext(MsgEventArgs)

            Case SalConstants.CM_REPORTFINISH

                RaiseEvent ReportFinish(MsgEventArgs)

            Case SalConstants.CM_RPTNOTIFY

                RaiseEvent ReportNotify(MsgEventArgs)

            Case SalConstants.CM_ANYEDIT

                RaiseEvent AnyEdit(MsgEventArgs)

            Case SalConstants.CM_APPEXIT

                RaiseEvent AppExit(MsgEventArgs)

            Case SalConstants.CM_APPSTARTUP

                RaiseEvent AppStartup(MsgEventArgs)

            Case SalConstants.CM_CAPDBLCLK

                RaiseEvent CaptionDoubleClick(MsgEventArgs)

            ' WM_CLOSE is surfaced as CloseForm.
            Case SalConstants.WM_CLOSE

                RaiseEvent CloseForm(MsgEventArgs)

            Case SalConstants.CM_COLSELECTCLK

                RaiseEvent ColumnSelectClick(MsgEventArgs)

            Case SalConstants.CM_CONTEXTMENUCLK

                RaiseEvent ContextMenuClick(MsgEventArgs)

            Case SalConstants.CM_CORNERCLK

                RaiseEvent CornerClick(MsgEventArgs)

            Case SalConstants.CM_CORNERDBLCLK

                RaiseEvent CornerDoubleClick(MsgEventArgs)

            Case SalConstants.CM_COUNTROWS

                RaiseEvent CountRows(MsgEventArgs)

            ' CM_DROPPINGDOWN raises the DropDown event; the event name differs from the hook name
            ' OnDroppingDown.
            Case SalConstants.CM_DROPPINGDOWN

                RaiseEvent DropDown(MsgEventArgs)

            Case SalConstants.WM_DROPFILES

                RaiseEvent DropFiles(MsgEventArgs)

            Case SalConstants.CM_ENDCELLTAB

                RaiseEvent EndCellTab(MsgEventArgs)

            Case SalConstants.CM_FETCHDONE

                RaiseEvent FetchDone(MsgEventArgs)

            Case SalConstants.CM_FETCHROW

                RaiseEvent FetchRow(MsgEventArgs)

            Case SalConstants.CM_FIELDEDIT

                RaiseEvent FieldEdit(MsgEventArgs)

            Case SalConstants.CM_HELP

                RaiseEvent Help(MsgEventArgs)

            ' CM_FORMPRINT raises the Print event.
            Case SalConstants.CM_FORMPRINT

                RaiseEvent Print(MsgEventArgs)

            Case SalConstants.CM_ROWHEADERCLK

                RaiseEvent RowHeaderClick(MsgEventArgs)

            Case SalConstants.CM_ROWHEADERDBLCLK

                RaiseEvent RowHeaderDoubleClick(MsgEventArgs)

            Case SalConstants.CM_ROWVALIDATE

                RaiseEvent RowValidate(MsgEventArgs)

            Case SalConstants.CM_SCROLLBAR

                RaiseEvent ScrollBar(MsgEventArgs)

            Case SalConstants.CM_SQLERROR

                RaiseEvent SqlError(MsgEventArgs)

            Case SalConstants.CM_VALIDATE

                RaiseEvent Validate(MsgEventArgs)

            Case SalConstants.CM_ACTIVATEFORM

                RaiseEvent ActivateForm(MsgEventArgs)

            Case SalConstants.CM_CREATECOMPLETE

                RaiseEvent CreateComplete(MsgEventArgs)

            Case SalConstants.CM_FETCHROWDONE

                RaiseEvent FetchRowDone(MsgEventArgs)

            Case SalConstants.CM_ROWSETCONTEXT

                RaiseEvent RowSetContext(MsgEventArgs)

        End Select

        ' A handler that sets Processed stops the class-level fallback. Otherwise FireClassEvent
        ' also sees the message, including after an event was raised above.
        If Not MsgEventArgs.Processed Then
            Me.FireClassEvent(MsgEventArgs)
        End If

    End Sub

#End Region

End Class
End Namespace
