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
    ''' The combo part and the tree part are kept at the same width as the panel in DoSizeChanged.
    ''' </summary>
    Private WithEvents cmbControl As Elmerio.TD.Runtime.Wpf.Emulation.ComboBox
    Private WithEvents VisDropDownTreeView As SalTreeView
    Private m_bChangedByCode, m_bOnCreate As Boolean
    ''' <summary>
    ''' nIndex and nValue hold the index and value of the last selection that OnAfterSelect
    ''' reported.
    ''' </summary>
    Public nIndex, nValue As Long

    Public Event ScrollBar As ScrollBarEventHandler
    Public Event SqlError As SqlErrorEventHandler
    Public Event Validate As ValidateEventHandler
    Public Event ActivateForm As ActivateFormEventHandler
    Public Event CreateComplete As CreateCompleteEventHandler
    Public Event FetchRowDone As FetchRowDoneEventHandler
    Public Event RowSetContext As RowSetContextEventHandler

    Protected Overrides Sub DoSizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs)
        MyBase.DoSizeChanged(sender, e)
        ' The child widths follow the panel only when AutoSizeMode is No. For example, an
        ' ActualWidth of 240 makes both the combo part and the tree part 240 wide.
        If AutoSizeMode = AutoSizeMode.No Then
            cmbControl.Width = ActualWidth
            VisDropDownTreeView.Width = ActualWidth
        End If
    End Sub

    Public NotOverridable Overrides Sub OnMouseMove(e As Elmerio.TD.Runtime.Wpf.Emulation.MouseEventArgs)
        MyBase.OnMouseMove(e)
        ' Packs the pointer position into one long with VisNumberMakeLong. FireNativeEvent raises
        ' the message as WMMouseMove.
        SalWindows.SendMsg(Me, &H200, SalMsgParam.Zero, SalNumber.VisNumberMakeLong(e.X, e.Y))
    End Sub

    Public Overrides Sub OnMouseEnter(e As System.EventArgs)
        ' Records this control as the likely next focus owner, which another control's OnLostFocus
        ' reads.
        SalManagedForm.NextControlToGetFocus = Me
    End Sub

    Public Overridable Sub OnAfterSelect(ByVal e As Elmerio.TD.Runtime.Wpf.Emulation.TreeViewEventArgs)
        ' While m_bOnCreate is set, one selection is swallowed and the flag is cleared, so that
        ' selection sends no click message.
        If m_bOnCreate Then m_bOnCreate = False : Return
        ' Selections made with m_bChangedByCode set send no &H2006. Only other selections reach
        ' Clicked handlers.
        If Not m_bChangedByCode Then
            ' With nothing selected, nIndex and nValue keep their previous values and no message
            ' is sent.
            If VisDropDownTreeView.SelectedNode IsNot Nothing Then
                ' nIndex and nValue are updated before the message, so Clicked handlers read the
                ' selection that caused it.
                nIndex = VisListGetItemIndex(VisDropDownTreeView.SelectedNode)
                nValue = VisListGetValue(nIndex)
                SalWindows.SendMsg(Me, &H2006)
            End If
        End If
    End Sub

    Public NotOverridable Overrides Sub OnDoubleClick(e As System.EventArgs)
        MyBase.OnDoubleClick(e)
        ' The directory tree variant handles the double-click itself before &H2009 is sent.
        ' Handlers of DoubleClicked therefore see its result.
        If TypeOf VisDropDownTreeView Is SalDirTreeListBox Then
            CType(VisDropDownTreeView, SalDirTreeListBox).SalDirTreeListBox_DoubleClicked()
        End If
        SalWindows.SendMsg(Me, &H2009)
    End Sub

    Public NotOverridable Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)
        ' Zero stands in for the previous control when none has been recorded yet.
        If SalManagedForm.LastControlWithFocus Is Nothing Then
            SalWindows.SendMsg(Me, &H1007, SalMsgParam.Zero, SalMsgParam.Zero)
        Else
            SalWindows.SendMsg(Me, &H1007, SalManagedForm.LastControlWithFocus, SalMsgParam.Zero)
        End If
    End Sub

    Public NotOverridable Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        MyBase.OnLostFocus(e)
        ' If focus still reports this control, the new owner is taken from NextControlToGetFocus,
        ' which OnMouseEnter records. Otherwise the control now holding focus is passed. Zero is
        ' passed when neither is known.
        If SalWindows.GetFocus Is Me Then
            If SalManagedForm.NextControlToGetFocus Is Nothing Then
                SalWindows.SendMsg(Me, &H1008, SalMsgParam.Zero, SalMsgParam.Zero)
            Else
                SalWindows.SendMsg(Me, &H1008, SalManagedForm.NextControlToGetFocus, SalMsgParam.Zero)
            End If
        Else
            If SalWindows.GetFocus Is Nothing Then
                SalWindows.SendMsg(Me, &H1008, SalMsgParam.Zero, SalMsgParam.Zero)
            Else
                SalWindows.SendMsg(Me, &H1008, SalWindows.GetFocus, SalMsgParam.Zero)
            End If
        End If
        ' This must run after the kill-focus message. The next control's OnGotFocus then passes
        ' this control as the one that lost focus.
        SalManagedForm.LastControlWithFocus = Me
    End Sub

    ''' <summary>
    ''' These overridable handlers are empty here, and FireNativeEvent raises events rather than
    ''' calling them.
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
    ''' Maps each incoming message code to its matching event. Codes not listed here raise nothing.
    ''' Any message still not marked Processed afterwards is passed on to FireClassEvent.
    ''' </summary>
    Friend Sub FireNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent
        Select Case MsgEventArgs.Message
            Case &H1001
                ' Create is raised before the directory tree is filled. A handler that marks the
                ' message Processed therefore stops the default fill from the current directory.
                RaiseEvent Create(MsgEventArgs)
                ' Clears the creation flag once Create has been raised, so the next selection in
                ' OnAfterSelect is no longer skipped.
                m_bOnCreate = False

                If TypeOf VisDropDownTreeView Is SalDirTreeListBox Then
                    If Not MsgEventArgs.Processed Then
                        CType(VisDropDownTreeView, SalDirTreeListBox).Populate2(System.Environment.CurrentDirectory)
                    End If
                End If
            Case &H1002
                RaiseEvent Destroy(MsgEventArgs)
            Case &H2006
                RaiseEvent Clicked(MsgEventArgs)
            Case &H2009
                RaiseEvent DoubleClicked(MsgEventArgs)
            Case &H1007
                RaiseEvent SetFocus(MsgEventArgs)
            Case &H1008
                RaiseEvent KillFocus(MsgEventArgs)
            Case &H113
                RaiseEvent Timer(MsgEventArgs)
            Case &H200
                RaiseEvent WMMouseMove(MsgEventArgs)
            Case &H200F
                RaiseEvent ReportStart(MsgEventArgs)
            Case &H200D
                RaiseEvent ReportFetchInit(MsgEventArgs)
            Case &H200E
                RaiseEvent ReportFetchNext(MsgEventArgs)
            Case &H2010
                RaiseEvent ReportFinish(MsgEventArgs)
            Case &H2021
                RaiseEvent ReportNotify(MsgEventArgs)
            Case &H2004
                RaiseEvent AnyEdit(MsgEventArgs)
            Case &H2002
                RaiseEvent AppExit(MsgEventArgs)
            Case &H2001
                RaiseEvent AppStartup(MsgEventArgs)
            Case &H2012
                RaiseEvent CaptionDoubleClick(MsgEventArgs)
            Case &H10
                RaiseEvent CloseForm(MsgEventArgs)
            Case &H201B
                RaiseEvent ColumnSelectClick(MsgEventArgs)
            Case &H2048
                RaiseEvent ContextMenuClick(MsgEventArgs)
            Case &H2016
                RaiseEvent CornerClick(MsgEventArgs)
            Case &H2017
                RaiseEvent CornerDoubleClick(MsgEventArgs)
            Case &H2011
                RaiseEvent CountRows(MsgEventArgs)
            Case &H2019
                RaiseEvent DropDown(MsgEventArgs)
            Case &H233
                RaiseEvent DropFiles(MsgEventArgs)
            Case &H2018
                RaiseEvent EndCellTab(MsgEventArgs)
            Case &H201A
                RaiseEvent FetchDone(MsgEventArgs)
            Case &H2007
                RaiseEvent FetchRow(MsgEventArgs)
            Case &H2005
                RaiseEvent FieldEdit(MsgEventArgs)
            Case &H201C
                RaiseEvent Help(MsgEventArgs)
            Case &H2013
                RaiseEvent Print(MsgEventArgs)
            Case &H2014
                RaiseEvent RowHeaderClick(MsgEventArgs)
            Case &H2015
                RaiseEvent RowHeaderDoubleClick(MsgEventArgs)
            Case &H201D
                RaiseEvent RowValidate(MsgEventArgs)
            Case &H200A
                RaiseEvent ScrollBar(MsgEventArgs)
            Case &H2003
                RaiseEvent SqlError(MsgEventArgs)
            Case &H200C
                RaiseEvent Validate(MsgEventArgs)
            Case &H2041
                RaiseEvent ActivateForm(MsgEventArgs)
            Case &H2038
                RaiseEvent CreateComplete(MsgEventArgs)
            Case &H202D
                RaiseEvent FetchRowDone(MsgEventArgs)
            Case &H2037
                RaiseEvent RowSetContext(MsgEventArgs)
        End Select

        ' This runs after every case, including unlisted codes. A message reaches FireClassEvent
        ' only when no event handler set Processed.
        If Not MsgEventArgs.Processed Then FireClassEvent(MsgEventArgs)
    End Sub

End Class
End Namespace
