Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class VisListBox

    ''' <summary>
    ''' Routes window messages for the list box to its handler methods, and gives the runtime the
    ''' window lookups it needs. FireClassEvent maps each listed message number to one On handler.
    ''' FireUserEvent first raises the public UserEvent so outside code can act, then calls
    ''' OnUserEvent unless the message was marked Processed. The window handle and parent come from
    ''' SalControlWindow. Variables are read and written by name through SalReflection, and the
    ''' shorter overloads pass False for the not-found flag.
    ''' </summary>
    Public Event UserEvent As UserEventEventHandler

    ''' <summary>
    ''' Calls the class handler of the message; the program's own messages go to OnUserEvent.
    ''' </summary>
    Friend Sub FireClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireClassEvent
        ' Select Case runs only the first matching case, so each listed message reaches exactly
        ' one handler. A message that matches no case and lies below SAM_User is ignored.
        Select Case MsgEventArgs.Message
            Case SalWindows.SAM_Activate
                OnActivateForm(MsgEventArgs)
            Case SalWindows.SAM_AnyEdit
                OnAnyEdit(MsgEventArgs)
            Case SalWindows.SAM_AppExit
                OnAppExit(MsgEventArgs)
            Case SalWindows.SAM_AppStartup
                OnAppStartup(MsgEventArgs)
            Case SalWindows.SAM_CaptionDoubleClick
                OnCaptionDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_Click
                OnClicked(MsgEventArgs)
            Case SalWindows.SAM_Close
                OnCloseForm(MsgEventArgs)
            Case SalWindows.SAM_ColumnSelectClick
                OnColumnSelectClick(MsgEventArgs)
            Case SalWindows.SAM_ContextMenu
                OnContextMenuClick(MsgEventArgs)
            Case SalWindows.SAM_CornerClick
                OnCornerClick(MsgEventArgs)
            Case SalWindows.SAM_CornerDoubleClick
                OnCornerDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_CountRows
                OnCountRows(MsgEventArgs)
            Case SalWindows.SAM_Create
                OnCreate(MsgEventArgs)
            Case SalWindows.SAM_CreateComplete
                OnCreateComplete(MsgEventArgs)
            Case SalWindows.SAM_Destroy
                OnDestroy(MsgEventArgs)
            Case SalWindows.SAM_DoubleClick
                OnDoubleClicked(MsgEventArgs)
            Case SalWindows.SAM_DropFiles
                OnDropFiles(MsgEventArgs)
            Case SalWindows.SAM_DropDown
                OnDroppingDown(MsgEventArgs)
            Case SalWindows.SAM_EndCellTab
                OnEndCellTab(MsgEventArgs)
            Case SalWindows.SAM_FetchDone
                OnFetchDone(MsgEventArgs)
            Case SalWindows.SAM_FetchRow
                OnFetchRow(MsgEventArgs)
            Case SalWindows.SAM_FetchRowDone
                OnFetchRowDone(MsgEventArgs)
            Case SalWindows.SAM_FieldEdit
                OnFieldEdit(MsgEventArgs)
            Case SalWindows.SAM_Print
                OnFormPrint(MsgEventArgs)
            Case SalWindows.SAM_Help
                OnHelp(MsgEventArgs)
            Case SalWindows.SAM_KillFocus
                OnKillFocus(MsgEventArgs)
            Case SalWindows.SAM_ReportFetchInit
                OnReportFetchInit(MsgEventArgs)
            Case SalWindows.SAM_ReportFetchNext
                OnReportFetchNext(MsgEventArgs)
            Case SalWindows.SAM_ReportFinish
                OnReportFinish(MsgEventArgs)
            Case SalWindows.SAM_ReportNotify
                OnReportNotify(MsgEventArgs)
            Case SalWindows.SAM_ReportStart
                OnReportStart(MsgEventArgs)
            Case SalWindows.SAM_RowHeaderClick
                OnRowHeaderClick(MsgEventArgs)
            Case SalWindows.SAM_RowHeaderDoubleClick
                OnRowHeaderDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_RowSetContext
                OnRowSetContext(MsgEventArgs)
            Case SalWindows.SAM_RowValidate
                OnRowValidate(MsgEventArgs)
            Case SalWindows.SAM_ScrollBar
                OnScrollBar(MsgEventArgs)
            Case SalWindows.SAM_SetFocus
                OnSetFocus(MsgEventArgs)
            Case SalWindows.SAM_SqlError
                OnSqlError(MsgEventArgs)
            Case SalWindows.SAM_Timer
                OnTimer(MsgEventArgs)
            Case SalWindows.SAM_Validate
                OnValidate(MsgEventArgs)
            Case SalWindows.WM_KEYUP
                OnWMKeyUp(MsgEventArgs)
            Case SalWindows.WM_MOUSEMOVE
                OnWMMouseMove(MsgEventArgs)
            Case SalWindows.WM_RBUTTONDOWN
                OnWMRButtonDown(MsgEventArgs)
            ' This range test comes last, so a number that also equals one of the constants above
            ' goes to that handler, not to OnUserEvent. Unlike FireUserEvent, this path never
            ' raises UserEvent.
            Case Is >= SalWindows.SAM_User
                OnUserEvent(MsgEventArgs)
        End Select
    End Sub

    ''' <summary>
    ''' UserEvent is raised first; OnUserEvent runs unless a handler marked the message Processed.
    ''' </summary>
    Friend Sub FireUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireUserEvent
        ' Every handler receives the same args object, so a Processed flag set by any of them is
        ' seen by the check on the next line.
        RaiseEvent UserEvent(MsgEventArgs)
        If Not MsgEventArgs.Processed Then OnUserEvent(MsgEventArgs)
    End Sub

    Public Function GetParent() As IVarLookupParent Implements IVarLookupWindow.GetParent
        ' The lookup is delegated to SalControlWindow with this control as the argument, so the
        ' parent is whatever that helper reports for it.
        Return SalControlWindow.GetParent(Me)
    End Function

    Public Function LateGet(ByVal varName As String) As Object Implements IVariableLookup.LateGet
        ' Uses False as the not-found flag.
        Return LateGet(varName, False)
    End Function

    Public Function LateGet(ByVal varName As String, ByVal errorOnNotFound As Boolean) As Object Implements IVariableLookup.LateGet
        Dim returnValue As Object = Nothing
        ' The helper signals success through its Boolean result. Only on True is the filled-in
        ' value passed back, and otherwise the caller gets Nothing.
        If SalReflection.LateGetHelper(Me, varName, returnValue, errorOnNotFound) Then Return returnValue
        Return Nothing
    End Function

    Public Sub LateSet(ByVal varName As String, ByVal newValue As Object) Implements IVariableLookup.LateSet
        ' Uses False as the not-found flag, matching the one-argument LateGet.
        LateSet(varName, newValue, False)
    End Sub

    Public Sub LateSet(ByVal varName As String, ByVal newValue As Object, ByVal errorOnNotFound As Boolean) Implements IVariableLookup.LateSet
        ' The outcome of the write is not returned to the caller, so callers cannot tell here
        ' whether the name was found.
        SalReflection.LateSetHelper(Me, varName, newValue, errorOnNotFound)
    End Sub

    Public ReadOnly Property hwnd() As Integer Implements IMessageable.hwnd
        Get
            ' The handle is read from SalControlWindow on each access, and nothing is cached in
            ' this class.
            Return SalControlWindow.Hwnd(Me)
        End Get
    End Property

End Class
End Namespace
