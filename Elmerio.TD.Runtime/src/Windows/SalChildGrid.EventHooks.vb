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

    ''' <summary>
    ''' The matching CreateComplete event is raised by its own Case in FireNativeEvent, separate
    ''' from SAM_Create, so nothing in that Case runs the column setup that SAM_Create triggers.
    ''' </summary>
    Protected Overridable Sub OnCreateComplete(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' Shares its name with the DroppingDown event, which FireNativeEvent raises for SAM_DropDown,
    ''' so a search for the message constant will not find this hook by name.
    ''' </summary>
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

    ''' <summary>
    ''' The matching FetchedRow event is raised for SAM_FetchRow, not for a message called
    ''' FetchedRow, while SAM_FetchRowDone raises the separate FetchRowDone event.
    ''' </summary>
    Protected Overridable Sub OnFetchedRow(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' PopulateFromXML sends SAM_FetchRowDone for each loaded row only while m_bFetchRowDoneMode is
    ''' True, and sends it before that row's SAM_XMLRowDone.
    ''' </summary>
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

    ''' <summary>
    ''' Shares its name with the CloseForm event, which FireNativeEvent raises for SAM_Close.
    ''' </summary>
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

    ''' <summary>
    ''' Shares its name with the DragCanAutoStart event, which FireNativeEvent raises for
    ''' SAM_CanAutoStart. The message name has no Drag prefix.
    ''' </summary>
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

    ''' <summary>
    ''' PopulateFromXML sends SAM_XMLRowDone once per loaded row, in ascending rowNumber order. Its
    ''' last argument is a counter that starts at 0, so the third row loaded sends 2.
    ''' </summary>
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

            ' Create and Destroy are the only Cases that do more than raise one event; every other
            ' Case is a single RaiseEvent with the same MsgEventArgs.
            Case SalWindows.SAM_Activate
                RaiseEvent Activate(MsgEventArgs)
            Case SalWindows.SAM_CaptionDoubleClick
                RaiseEvent CaptionDoubleClick(MsgEventArgs)
            ' For one SAM_Create message the full order is InitializeColumnHandlers, the Create
            ' event, FireClassEvent unless Processed was set, and then CreateMsgToColumns, but
            ' only on the first such message for this grid.
            Case SalWindows.SAM_Create
                ' Column handlers are set up before Create is raised, so Create listeners run
                ' after that setup. Moving this below the RaiseEvent would reverse that order.
                InitializeColumnHandlers()
                RaiseEvent Create(MsgEventArgs)
            Case SalWindows.SAM_CreateComplete
                RaiseEvent CreateComplete(MsgEventArgs)
            Case SalWindows.SAM_ColumnSelectClick
                RaiseEvent ColumnSelectClick(MsgEventArgs)
            ' SAM_Click raises Clicked and SAM_DoubleClick raises DoubleClicked; these past-tense
            ' event names differ from the message names.
            Case SalWindows.SAM_Click
                RaiseEvent Clicked(MsgEventArgs)
            Case SalWindows.SAM_CornerClick
                RaiseEvent CornerClick(MsgEventArgs)
            Case SalWindows.SAM_CornerDoubleClick
                RaiseEvent CornerDoubleClick(MsgEventArgs)
            ' m_PopulateHandle is not set to Nothing here, so a second SAM_Destroy finds the same
            ' handle and calls KillExclusiveConnection on it again.
            Case SalWindows.SAM_Destroy
                ' A populate handle may never have been assigned, so the exclusive connection is
                ' only closed when one exists.
                If m_PopulateHandle IsNot Nothing Then
                    ' The connection is closed before Destroy listeners run, so they see it
                    ' already closed.
                    m_PopulateHandle.KillExclusiveConnection()
                End If
                RaiseEvent Destroy(MsgEventArgs)
            Case SalWindows.SAM_DropDown
                RaiseEvent DroppingDown(MsgEventArgs)
            Case SalWindows.SAM_DoubleClick
                RaiseEvent DoubleClicked(MsgEventArgs)
            Case SalWindows.SAM_EndCellTab
                RaiseEvent EndCellTab(MsgEventArgs)
            ' SAM_FetchRow raises FetchedRow, while SAM_FetchRowDone and SAM_FetchDone below raise
            ' events that keep their message names.
            Case SalWindows.SAM_FetchRow
                RaiseEvent FetchedRow(MsgEventArgs)
            Case SalWindows.SAM_FetchRowDone
                RaiseEvent FetchRowDone(MsgEventArgs)
            Case SalWindows.SAM_FetchDone
                RaiseEvent FetchDone(MsgEventArgs)
            Case SalWindows.SAM_KillFocus
                RaiseEvent KillFocus(MsgEventArgs)
            ' The five report messages each raise an event with the same suffix. This method keeps
            ' no state between them, so their order is whatever order the messages arrive in.
            Case SalWindows.SAM_ReportStart
                RaiseEvent ReportStart(MsgEventArgs)
            Case SalWindows.SAM_ReportFetchInit
                RaiseEvent ReportFetchInit(MsgEventArgs)
            Case SalWindows.SAM_ReportFetchNext
                RaiseEvent ReportFetchNext(MsgEventArgs)
            Case SalWindows.SAM_ReportFinish
                RaiseEvent ReportFinish(MsgEventArgs)
            Case SalWindows.SAM_ReportNotify
                RaiseEvent ReportNotify(MsgEventArgs)
            Case SalWindows.SAM_RowHeaderClick
                RaiseEvent RowHeaderClick(MsgEventArgs)
            Case SalWindows.SAM_RowHeaderDoubleClick
                RaiseEvent RowHeaderDoubleClick(MsgEventArgs)
            ' RowSetContext is raised whenever this message arrives. This method does not read
            ' m_blnRowSetContextNoMsg, which InsertRow holds True while it adds a row.
            Case SalWindows.SAM_RowSetContext
                RaiseEvent RowSetContext(MsgEventArgs)
            Case SalWindows.SAM_SetFocus
                RaiseEvent SetFocus(MsgEventArgs)
            Case SalWindows.SAM_RowValidate
                RaiseEvent RowValidate(MsgEventArgs)
            ' SAM_ContextMenu raises ContextMenuClick, which shares its name with the
            ' OnContextMenuClick hook whose default sets ReturnValue to 1.
            Case SalWindows.SAM_ContextMenu
                RaiseEvent ContextMenuClick(MsgEventArgs)
            Case SalWindows.SAM_Validate
                RaiseEvent Validate(MsgEventArgs)
            Case SalWindows.SAM_Timer
                RaiseEvent Timer(MsgEventArgs)
            ' Only the nine WM_ messages below have Cases, each raising an event with a WM prefix.
            ' Any other Windows message raises no event here and goes straight to the Processed
            ' check.
            Case SalWindows.WM_CHAR
                RaiseEvent WMChar(MsgEventArgs)
            Case SalWindows.WM_KEYDOWN
                RaiseEvent WMKeyDown(MsgEventArgs)
            Case SalWindows.WM_KEYUP
                RaiseEvent WMKeyUp(MsgEventArgs)
            Case SalWindows.WM_LBUTTONDOWN
                RaiseEvent WMLButtonDown(MsgEventArgs)
            Case SalWindows.WM_RBUTTONDOWN
                RaiseEvent WMRButtonDown(MsgEventArgs)
            Case SalWindows.WM_RBUTTONUP
                RaiseEvent WMRButtonUp(MsgEventArgs)
            Case SalWindows.WM_LBUTTONDBLCLK
                RaiseEvent WMLButtonDblClk(MsgEventArgs)
            Case SalWindows.WM_RBUTTONDBLCLK
                RaiseEvent WMRButtonDblClk(MsgEventArgs)
            Case SalWindows.WM_MOUSEMOVE
                RaiseEvent WMMouseMove(MsgEventArgs)
            ' SAM_AnyEdit and SAM_FieldEdit raise two separate events, AnyEdit and FieldEdit, so a
            ' listener on one does not see the other.
            Case SalWindows.SAM_AnyEdit
                RaiseEvent AnyEdit(MsgEventArgs)
            Case SalWindows.SAM_AppExit
                RaiseEvent AppExit(MsgEventArgs)
            Case SalWindows.SAM_AppStartup
                RaiseEvent AppStartup(MsgEventArgs)
            ' SAM_Close raises CloseForm rather than an event named Close.
            Case SalWindows.SAM_Close
                RaiseEvent CloseForm(MsgEventArgs)
            Case SalWindows.SAM_CountRows
                RaiseEvent CountRows(MsgEventArgs)
            Case SalWindows.SAM_DropFiles
                RaiseEvent DropFiles(MsgEventArgs)
            Case SalWindows.SAM_FieldEdit
                RaiseEvent FieldEdit(MsgEventArgs)
            Case SalWindows.SAM_Help
                RaiseEvent Help(MsgEventArgs)
            Case SalWindows.SAM_Print
                RaiseEvent Print(MsgEventArgs)
            Case SalWindows.SAM_ScrollBar
                RaiseEvent ScrollBar(MsgEventArgs)
            Case SalWindows.SAM_SqlError
                RaiseEvent SqlError(MsgEventArgs)
            ' SAM_CanAutoStart raises DragCanAutoStart. The drag Cases are not in the same order
            ' as the drag hooks, which has no effect because each value can match only once.
            Case SalWindows.SAM_CanAutoStart
                RaiseEvent DragCanAutoStart(MsgEventArgs)
            Case SalWindows.SAM_DragStart
                RaiseEvent DragStart(MsgEventArgs)
            Case SalWindows.SAM_DragEnd
                RaiseEvent DragEnd(MsgEventArgs)
            Case SalWindows.SAM_DragNotify
                RaiseEvent DragNotify(MsgEventArgs)
            Case SalWindows.SAM_DragExit
                RaiseEvent DragExit(MsgEventArgs)
            Case SalWindows.SAM_DragMove
                RaiseEvent DragMove(MsgEventArgs)
            Case SalWindows.SAM_DragEnter
                RaiseEvent DragEnter(MsgEventArgs)
            ' PopulateFromXML sends this message after it calls LoadDataRow and SetRowFlags for a
            ' row, once per row.
            Case SalWindows.SAM_XMLRowDone
                RaiseEvent XMLRowDone(MsgEventArgs)
        End Select

        ' Processed is checked after the event for every message, matched or not. A listener that
        ' sets it stops the class-level handler for that message only.
        If Not MsgEventArgs.Processed Then
            ' The class-level handler runs after the named event for every message. For SAM_Create
            ' that puts it after InitializeColumnHandlers and the Create listeners but before
            ' CreateMsgToColumns.
            FireClassEvent(MsgEventArgs)
        End If

        ' The columns receive the create message once per grid. Later create messages still raise
        ' Create and reach FireClassEvent but are not forwarded again.
        If (Not m_blnColsCreateMsgDone) Then

            ' This is the same message value as the Create case above, so column creation always
            ' runs after both InitializeColumnHandlers and the Create event.
            If MsgEventArgs.Message = SalWindows.SAM_Create Then
                ' The flag is set only after this call returns. If it throws, the flag stays False
                ' and the next create message tries again.
                CreateMsgToColumns()
                ' Once this flag is True, the outer If skips the SAM_Create comparison for every
                ' later message, whatever its value.
                m_blnColsCreateMsgDone = True
            End If

        End If


    End Sub

End Class
End Namespace
