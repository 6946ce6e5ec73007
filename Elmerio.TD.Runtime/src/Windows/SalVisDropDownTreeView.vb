' Makes a combo box and a tree view behave as one drop-down tree control inside a sizeable panel,
' driven by SAL window messages. Mouse movement, selection, double-click and focus callbacks
' become messages sent to the control itself through SalWindows.SendMsg. FireNativeEvent then maps
' each incoming message code to the matching event and passes anything left unprocessed on to
' FireClassEvent. The flags m_bOnCreate and m_bChangedByCode, shared by the create handling and
' OnAfterSelect, decide whether a selection counts as a click. The focus handlers share
' SalManagedForm.LastControlWithFocus and NextControlToGetFocus so each focus message can name the
' control on the other side of the change.
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports System.Windows.Interop
Imports Elmerio.TD.Runtime.Automation
Imports System.Windows.Input

Namespace Windows
Partial Public Class SalVisDropDownTreeView
    Inherits SizeablePanel
    Implements ISalTreeView, ISalList, IMessageable

    ''' <summary>
    ''' Combo box part of the control; DoSizeChanged keeps its width equal to the panel's.
    ''' </summary>
    Private WithEvents cmbControl As Elmerio.TD.Runtime.Wpf.Emulation.ComboBox
    ''' <summary>
    ''' Tree part of the control. Its selection feeds nIndex and nValue, and when it is a
    ''' SalDirTreeListBox it also takes part in double-click and create handling.
    ''' </summary>
    Private WithEvents VisDropDownTreeView As SalTreeView
    ''' <summary>
    ''' m_bChangedByCode stops OnAfterSelect from sending CM_CLICKED. m_bOnCreate makes
    ''' OnAfterSelect skip one selection and then clear itself; WM_CREATE handling also clears it.
    ''' </summary>
    Private m_bChangedByCode, m_bOnCreate As Boolean
    ''' <summary>
    ''' Index and value of the node picked by the last selection not made by code. They are stored
    ''' just before CM_CLICKED is sent, so Clicked handlers can read them.
    ''' </summary>
    Public nIndex, nValue As Long

    ''' <summary>
    ''' Raised by FireNativeEvent for the CM_ message of the matching name.
    ''' </summary>
    Public Event ScrollBar As ScrollBarEventHandler
    Public Event SqlError As SqlErrorEventHandler
    Public Event Validate As ValidateEventHandler
    Public Event ActivateForm As ActivateFormEventHandler
    Public Event CreateComplete As CreateCompleteEventHandler
    Public Event FetchRowDone As FetchRowDoneEventHandler
    Public Event RowSetContext As RowSetContextEventHandler

    ''' <summary>
    ''' With AutoSizeMode.No, both parts are stretched to the panel's actual width so the combo and
    ''' the tree line up. In any other mode the widths are left alone, and heights are never touched
    ''' here.
    ''' </summary>
    Protected Overrides Sub DoSizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs)
        MyBase.DoSizeChanged(sender, e)
        If AutoSizeMode = AutoSizeMode.No Then
            cmbControl.Width = ActualWidth
            VisDropDownTreeView.Width = ActualWidth
        End If
    End Sub

    ''' <summary>
    ''' X and Y are packed into a single lParam with VisNumberMakeLong, so WMMouseMove handlers
    ''' receive the position inside the message.
    ''' </summary>
    Public NotOverridable Overrides Sub OnMouseMove(e As Elmerio.TD.Runtime.Wpf.Emulation.MouseEventArgs)
        MyBase.OnMouseMove(e)
        SalWindows.SendMsg(Me, SalConstants.WM_MOUSEMOVE, SalMsgParam.Zero, SalNumber.VisNumberMakeLong(e.X, e.Y))
    End Sub

    ''' <summary>
    ''' Records this control as the next focus owner. OnLostFocus reads this value to name the new
    ''' owner in its WM_KILLFOCUS.
    ''' </summary>
    Public Overrides Sub OnMouseEnter(e As System.EventArgs)
        SalManagedForm.NextControlToGetFocus = Me
    End Sub

    ''' <summary>
    ''' Turns a tree selection into a CM_CLICKED message sent to this control.
    ''' </summary>
    Public Overridable Sub OnAfterSelect(ByVal e As Elmerio.TD.Runtime.Wpf.Emulation.TreeViewEventArgs)
        ' The first selection while m_bOnCreate is set is swallowed and the flag cleared, so the
        ' next selection is handled normally.
        If m_bOnCreate Then m_bOnCreate = False : Return
        ' Selections made with m_bChangedByCode set send no CM_CLICKED. Only other selections reach
        ' Clicked handlers.
        If Not m_bChangedByCode Then
            ' When no node is selected, nothing is sent and nIndex and nValue keep their previous
            ' values.
            If VisDropDownTreeView.SelectedNode IsNot Nothing Then
                ' The index is looked up first because VisListGetValue takes an index, not a node.
                ' Both values are stored before sending.
                nIndex = VisListGetItemIndex(VisDropDownTreeView.SelectedNode)
                nValue = VisListGetValue(nIndex)
                SalWindows.SendMsg(Me, SalConstants.CM_CLICKED)
            End If
        End If
    End Sub

    Public NotOverridable Overrides Sub OnDoubleClick(e As System.EventArgs)
        MyBase.OnDoubleClick(e)
        ' The directory tree variant handles the double-click itself before CM_DOUBLECLICKED is sent.
        ' Handlers of DoubleClicked therefore see its result.
        If TypeOf VisDropDownTreeView Is SalDirTreeListBox Then
            CType(VisDropDownTreeView, SalDirTreeListBox).SalDirTreeListBox_DoubleClicked()
        End If
        ' Sent on every double-click, whatever the type of the tree part.
        SalWindows.SendMsg(Me, SalConstants.CM_DOUBLECLICKED)
    End Sub

    ''' <summary>
    ''' wParam names the control that lost focus, as recorded by the previous OnLostFocus, or zero
    ''' when none has been recorded yet.
    ''' </summary>
    Public NotOverridable Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)
        If SalManagedForm.LastControlWithFocus Is Nothing Then
            SalWindows.SendMsg(Me, SalConstants.WM_SETFOCUS, SalMsgParam.Zero, SalMsgParam.Zero)
        Else
            SalWindows.SendMsg(Me, SalConstants.WM_SETFOCUS, SalManagedForm.LastControlWithFocus, SalMsgParam.Zero)
        End If
    End Sub

    ''' <summary>
    ''' wParam names the control gaining focus. While this control is still reported as focused, the
    ''' one announced by OnMouseEnter is used; otherwise whatever SalWindows.GetFocus returns, or
    ''' zero when nothing has focus.
    ''' </summary>
    Public NotOverridable Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        MyBase.OnLostFocus(e)
        If SalWindows.GetFocus Is Me Then
            If SalManagedForm.NextControlToGetFocus Is Nothing Then
                SalWindows.SendMsg(Me, SalConstants.WM_KILLFOCUS, SalMsgParam.Zero, SalMsgParam.Zero)
            Else
                SalWindows.SendMsg(Me, SalConstants.WM_KILLFOCUS, SalManagedForm.NextControlToGetFocus, SalMsgParam.Zero)
            End If
        Else
            If SalWindows.GetFocus Is Nothing Then
                SalWindows.SendMsg(Me, SalConstants.WM_KILLFOCUS, SalMsgParam.Zero, SalMsgParam.Zero)
            Else
                SalWindows.SendMsg(Me, SalConstants.WM_KILLFOCUS, SalWindows.GetFocus, SalMsgParam.Zero)
            End If
        End If
        ' Recorded after sending, so the next OnGotFocus can report this control as the previous
        ' focus owner.
        SalManagedForm.LastControlWithFocus = Me
    End Sub

    ''' <summary>
    ''' Overridable hooks, each taking the message arguments; here they do nothing, so a subclass
    ''' overrides only the ones it needs.
    ''' </summary>
    Protected Overridable Sub OnClicked(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnDoubleClicked(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnSetFocus(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnKillFocus(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnCreate(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnDestroy(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnTimer(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnWMMouseMove(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnWMCut(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnWMClear(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnWMPaste(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnReportStart(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnReportFetchInit(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnReportFetchNext(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnReportFinish(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnReportNotify(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnAnyEdit(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnAppExit(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnAppStartup(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnCaptionDoubleClick(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnCloseForm(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnColumnSelectClick(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnContextMenuClick(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnCornerClick(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnCornerDoubleClick(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnCountRows(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnDroppingDown(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnDropFiles(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnEndCellTab(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnFetchDone(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnFetchRow(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnFieldEdit(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnHelp(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnFormPrint(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnRowHeaderClick(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnRowHeaderDoubleClick(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnRowValidate(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnScrollBar(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnSqlError(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnValidate(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnActivateForm(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnCreateComplete(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnFetchRowDone(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    Protected Overridable Sub OnRowSetContext(WindowsMsgArgs As WindowsMsgEventArgs)

    End Sub

    ''' <summary>
    ''' Raises the event that matches the message code; codes not listed raise nothing here. The
    ''' Processed flag on the arguments, read after the event, decides the fallbacks below.
    ''' </summary>
    Friend Sub FireNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent
        Select Case MsgEventArgs.Message
            Case SalConstants.WM_CREATE
                RaiseEvent Create(MsgEventArgs)
                ' Cleared after the Create handlers have run, so OnAfterSelect treats later
                ' selections normally.
                m_bOnCreate = False

                If TypeOf VisDropDownTreeView Is SalDirTreeListBox Then
                    ' A directory tree fills itself from the process's current directory only when
                    ' no Create handler marked the message processed. A handler that sets
                    ' Processed takes over filling it.
                    If Not MsgEventArgs.Processed Then
                        CType(VisDropDownTreeView, SalDirTreeListBox).Populate2(System.Environment.CurrentDirectory)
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
            Case SalConstants.WM_CLOSE
                ' WM_CLOSE is the one case here where a WM_ code raises an event whose name does
                ' not follow the message name.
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
            Case SalConstants.CM_DROPPINGDOWN
                ' CM_DROPPINGDOWN raises DropDown, whose name differs from the hook
                ' OnDroppingDown.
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
            Case SalConstants.CM_FORMPRINT
                ' CM_FORMPRINT raises the Print event.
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

        ' Messages that no handler marked processed go to FireClassEvent as the final step. This
        ' includes codes matched by no case above.
        If Not MsgEventArgs.Processed Then FireClassEvent(MsgEventArgs)
    End Sub

End Class
End Namespace
