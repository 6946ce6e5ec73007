Namespace Windows

''' <summary>
''' The messages a control dispatches to its events: the SAL messages (SAM_) under the names
''' this control family uses, and the Windows mouse and key messages.
''' </summary>
Public Enum salWM As Long
    WM_APPSTARTUP = SalWindows.SAM_AppStartup
    WM_APPEXIT = SalWindows.SAM_AppExit
    WM_SQL_ERROR = SalWindows.SAM_SqlError
    WM_ANY_EDIT = SalWindows.SAM_AnyEdit
    WM_FIELD_EDIT = SalWindows.SAM_FieldEdit
    ''' <summary>
    ''' Despite the name, this is SAM_Click. VisListBox sends it after a single left-button
    ''' mouse-up, and also from OnClick after that method updates nIndex and nValue.
    ''' </summary>
    WM_LBUTTON_CLICK = SalWindows.SAM_Click
    WM_FETCH_ROW = SalWindows.SAM_FetchRow
    ''' <summary>
    ''' OnDoubleClick sends SAM_DoubleClick after the base handler runs, with both parameters zero.
    ''' </summary>
    WM_LBUTTON_DOUBLECLICK = SalWindows.SAM_DoubleClick
    WM_SCROLLBAR = SalWindows.SAM_ScrollBar
    WM_VALIDATE = SalWindows.SAM_Validate
    WM_REPORTFETCHINIT = SalWindows.SAM_ReportFetchInit
    WM_REPORTFETCHNEXT = SalWindows.SAM_ReportFetchNext
    WM_REPORTSTART = SalWindows.SAM_ReportStart
    WM_REPORTFINISH = SalWindows.SAM_ReportFinish
    WM_COUNTROWS = SalWindows.SAM_CountRows
    WM_CAPTION_DBLCLICK = SalWindows.SAM_CaptionDoubleClick
    WM_PRINT = SalWindows.SAM_Print
    WM_ROWHEADER_CLICK = SalWindows.SAM_RowHeaderClick
    WM_ROWHEADER_DBLCLICK = SalWindows.SAM_RowHeaderDoubleClick
    WM_CORNER_CLICK = SalWindows.SAM_CornerClick
    WM_CORNER_DOUBLECLICK = SalWindows.SAM_CornerDoubleClick
    WM_ENDCELLTAB = SalWindows.SAM_EndCellTab
    WM_DROPDOWN = SalWindows.SAM_DropDown
    WM_FETCH_DONE = SalWindows.SAM_FetchDone
    WM_COLUMN_SELECT_CLICK = SalWindows.SAM_ColumnSelectClick
    WM_HELP = SalWindows.SAM_Help
    WM_ROW_VALIDATE = SalWindows.SAM_RowValidate
    WM_REPORTNOTIFY = SalWindows.SAM_ReportNotify
    WM_FETCH_ROW_DONE = SalWindows.SAM_FetchRowDone
    WM_ROW_SETCONTEXT = SalWindows.SAM_RowSetContext
    WM_CREATE_COMPLETE = SalWindows.SAM_CreateComplete
    ''' <summary>
    ''' FireNativeEvent raises this as ActivateForm. WM_CLOSEFORM below is SAM_Close, raised as
    ''' CloseForm.
    ''' </summary>
    WM_FORMACTIVATE = SalWindows.SAM_Activate
    ''' <summary>
    ''' VisListBox sends this on a single right-button mouse-up, with X as wParam and Y as lParam.
    ''' </summary>
    WM_CONTEXTMENUCLICK = SalWindows.SAM_ContextMenu
    WM_DRAGSTART = SalWindows.SAM_DragStart
    WM_DRAGENTER = SalWindows.SAM_DragEnter
    WM_DRAGMOVE = SalWindows.SAM_DragMove
    WM_DRAGEXIT = SalWindows.SAM_DragExit
    WM_DRAGDROPPED = SalWindows.SAM_DragDrop
    WM_DRAGCANAUTOSTART = SalWindows.SAM_CanAutoStart
    WM_DRAGEND = SalWindows.SAM_DragEnd
    WM_DRAGNOTIFY = SalWindows.SAM_DragNotify
    WM_CREATE = SalWindows.SAM_Create
    WM_DESTROY = SalWindows.SAM_Destroy
    ''' <summary>
    ''' When sent from OnGotFocus, wParam is SalManagedForm.LastControlWithFocus, or zero while that
    ''' is Nothing.
    ''' </summary>
    WM_SETFOCUS = SalWindows.SAM_SetFocus
    ''' <summary>
    ''' When sent from OnLostFocus, wParam is the new focus owner. If focus still reports the
    ''' sender, it is the control last entered by the mouse instead, and zero when neither is known.
    ''' </summary>
    WM_KILLFOCUS = SalWindows.SAM_KillFocus
    WM_CLOSEFORM = SalWindows.SAM_Close
    WM_TIMER = SalWindows.SAM_Timer
    WM_DROPFILES = SalWindows.SAM_DropFiles
    WM_USER = SalWindows.SAM_User
    WM_KEYDOWN = SalWindows.WM_KEYDOWN
    ''' <summary>
    ''' OnKeyUp sends this with the key code in wParam and zero in lParam.
    ''' </summary>
    WM_KEYUP = SalWindows.WM_KEYUP
    WM_CHAR = SalWindows.WM_CHAR
    ''' <summary>
    ''' WM_MOUSEMOVE and WM_RBUTTONDOWN carry zero wParam, with X and Y packed into lParam by
    ''' VisNumberMakeLong.
    ''' </summary>
    WM_MOUSEMOVE = SalWindows.WM_MOUSEMOVE
    WM_LBUTTONDOWN = SalWindows.WM_LBUTTONDOWN
    WM_RBUTTONDOWN = SalWindows.WM_RBUTTONDOWN
    WM_RBUTTONUP = SalWindows.WM_RBUTTONUP
End Enum

End Namespace
