Option Strict Off
Option Explicit On

Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Database
Imports Elmerio.TD.Runtime.Windows
Imports Elmerio.TD.Wpf.Controls.Telerik

Imports System.Windows


Namespace Windows
Partial Public Class SalChildGrid
	Inherits Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.ExtendedDataGrid
	Implements IMessageable, ISalParentWindow, ISalGrid, SalSystem.IVarLookupTopLevel, ISalDragDrop





    ''' <summary>
    ''' The hooks below are empty by default, apart from OnContextMenuClick. Derived grids override
    ''' only the messages they handle, and an override that skips MyBase loses nothing except on
    ''' OnContextMenuClick.
    ''' </summary>
    Protected Overridable Sub OnCreate(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCreateComplete(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDroppingDown(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDestroy(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDoubleClicked(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnEndCellTab(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFetchDone(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFetchedRow(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFetchRowDone(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnSetFocus(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnTimer(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnKillFocus(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowHeaderClick(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowHeaderDoubleClick(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowSetContext(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowValidate(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnValidate(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnTblDoDetails(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportStart(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportFetchInit(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportFetchNext(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportFinish(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportNotify(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' The default sets ReturnValue to 1. An override that does not call MyBase must set
    ''' ReturnValue itself, or that 1 is lost.
    ''' </summary>
    Protected Overridable Sub OnContextMenuClick(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        WindowsMsgArgs.ReturnValue = 1
    End Sub

    Protected Overridable Sub OnWMRButtonDown(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMRButtonUp(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMKeyUp(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMMouseMove(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMChar(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMLButtonDown(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMKeyDown(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMLButtonDblClk(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMRButtonDblClk(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMCut(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMClear(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMPaste(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnActivateForm(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMSize(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMLButtonUp(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnAnyEdit(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnAppExit(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnAppStartup(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCloseForm(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCountRows(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDropFiles(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFieldEdit(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnHelp(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnPrint(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnScrollBar(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnSqlError(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragDropped(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragCanAutoStart(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragStart(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragEnd(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragNotify(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnDragEnter(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragExit(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragMove(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnXMLRowDone(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' Routes a native message to its named event, then to the class handler, then forwards the
    ''' first create message to the columns. Messages with no matching Case raise no event but still
    ''' reach FireClassEvent unless already marked processed.
    ''' </summary>
    Friend Sub FireNativeEvent(ByRef MsgEventArgs As SalSystem.WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent

        ' Each message value appears in exactly one Case and Select Case takes only the first
        ' match. A new message needs its own Case with a value not used above.
        Select Case MsgEventArgs.Message

            Case 8257
                RaiseEvent Activate(MsgEventArgs)
            Case 8210
                RaiseEvent CaptionDoubleClick(MsgEventArgs)
            Case 4097
                ' Column handlers are set up before Create is raised, so Create listeners run
                ' after that setup. Moving this below the RaiseEvent would reverse that order.
                InitializeColumnHandlers()
                RaiseEvent Create(MsgEventArgs)
            Case 8248
                RaiseEvent CreateComplete(MsgEventArgs)
            Case 8219
                RaiseEvent ColumnSelectClick(MsgEventArgs)
            Case 8198
                RaiseEvent Clicked(MsgEventArgs)
            Case 8214
                RaiseEvent CornerClick(MsgEventArgs)
            Case 8215
                RaiseEvent CornerDoubleClick(MsgEventArgs)
            Case 4098
                ' A populate handle may never have been assigned, so the exclusive connection is
                ' only closed when one exists.
                If m_PopulateHandle IsNot Nothing Then
                    ' The connection is closed before Destroy listeners run, so they see it
                    ' already closed.
                    m_PopulateHandle.KillExclusiveConnection()
                End If
                RaiseEvent Destroy(MsgEventArgs)
            Case 8217
                RaiseEvent DroppingDown(MsgEventArgs)
            Case 8201
                RaiseEvent DoubleClicked(MsgEventArgs)
            Case 8216
                RaiseEvent EndCellTab(MsgEventArgs)
            Case 8199
                RaiseEvent FetchedRow(MsgEventArgs)
            Case 8237
                RaiseEvent FetchRowDone(MsgEventArgs)
            Case 8218
                RaiseEvent FetchDone(MsgEventArgs)
            Case 4104
                RaiseEvent KillFocus(MsgEventArgs)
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
            Case 8212
                RaiseEvent RowHeaderClick(MsgEventArgs)
            Case 8213
                RaiseEvent RowHeaderDoubleClick(MsgEventArgs)
            Case 8247
                RaiseEvent RowSetContext(MsgEventArgs)
            Case 4103
                RaiseEvent SetFocus(MsgEventArgs)
            Case 8221
                RaiseEvent RowValidate(MsgEventArgs)
            Case 8264
                RaiseEvent ContextMenuClick(MsgEventArgs)
            Case 8204
                RaiseEvent Validate(MsgEventArgs)
            Case 275
                RaiseEvent Timer(MsgEventArgs)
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
            Case 517
                RaiseEvent WMRButtonUp(MsgEventArgs)
            Case 515
                RaiseEvent WMLButtonDblClk(MsgEventArgs)
            Case 518
                RaiseEvent WMRButtonDblClk(MsgEventArgs)
            Case 512
                RaiseEvent WMMouseMove(MsgEventArgs)
            Case 8196
                RaiseEvent AnyEdit(MsgEventArgs)
            Case 8194
                RaiseEvent AppExit(MsgEventArgs)
            Case 8193
                RaiseEvent AppStartup(MsgEventArgs)
            Case 16
                RaiseEvent CloseForm(MsgEventArgs)
            Case 8209
                RaiseEvent CountRows(MsgEventArgs)
            Case 563
                RaiseEvent DropFiles(MsgEventArgs)
            Case 8197
                RaiseEvent FieldEdit(MsgEventArgs)
            Case 8220
                RaiseEvent Help(MsgEventArgs)
            Case 8211
                RaiseEvent Print(MsgEventArgs)
            Case 8202
                RaiseEvent ScrollBar(MsgEventArgs)
            Case 8195
                RaiseEvent SqlError(MsgEventArgs)
            Case 8243
                RaiseEvent DragCanAutoStart(MsgEventArgs)
            Case 8238
                RaiseEvent DragStart(MsgEventArgs)
            Case 8244
                RaiseEvent DragEnd(MsgEventArgs)
            Case 8245
                RaiseEvent DragNotify(MsgEventArgs)
            Case 8241
                RaiseEvent DragExit(MsgEventArgs)
            Case 8240
                RaiseEvent DragMove(MsgEventArgs)
            Case 8239
                RaiseEvent DragEnter(MsgEventArgs)
            Case 8278
                RaiseEvent XMLRowDone(MsgEventArgs)
        End Select

        ' Processed is checked after the event for every message, matched or not. A listener that
        ' sets it stops the class-level handler for that message only.
        If Not MsgEventArgs.Processed Then
            FireClassEvent(MsgEventArgs)
        End If

        ' The columns receive the create message once per grid. Later create messages still raise
        ' Create and reach FireClassEvent but are not forwarded again.
        If (Not m_blnColsCreateMsgDone) Then

            ' This is the same message value as the Create case above, so column creation always
            ' runs after both InitializeColumnHandlers and the Create event.
            If MsgEventArgs.Message = 4097L Then
                ' The flag is set only after this call returns. If it throws, the flag stays False
                ' and the next create message tries again.
                CreateMsgToColumns()
                m_blnColsCreateMsgDone = True
            End If

        End If


    End Sub

End Class
End Namespace
