Namespace Windows

''' <summary>
''' The messages a column dispatches: WM_USER_ names for the SAL messages (SAM_), WM_ names for
''' the Windows mouse and key messages and the SAL messages that share their numbers.
''' </summary>
Public Enum WM_Types As Long
    ''' <summary>
    ''' Each member takes its value from a SalWindows constant. So it stays equal to the number that
    ''' VisListBox.FireNativeEvent matches in its Select Case. For example, WM_ACTIVATE is the
    ''' SAM_Activate message that is raised there as ActivateForm.
    ''' </summary>
    WM_ACTIVATE = SalWindows.SAM_Activate
    WM_APPEXIT = SalWindows.SAM_AppExit
    WM_APPSTARTUP = SalWindows.SAM_AppStartup
    WM_CLOSE = SalWindows.SAM_Close
    WM_DROPFILES = SalWindows.SAM_DropFiles
    WM_TIMER = SalWindows.SAM_Timer
    ''' <summary>
    ''' VisListBox.FireNativeEvent names no SAM_User case, so a message with this number goes only
    ''' to FireClassEvent there.
    ''' </summary>
    WM_USER = SalWindows.SAM_User
    ''' <summary>
    ''' Of the Windows messages here, VisListBox sends only WM_KEYUP, WM_MOUSEMOVE and
    ''' WM_RBUTTONDOWN. WM_CHAR, WM_KEYDOWN, WM_LBUTTONDOWN, WM_LBUTTONDBLCLK, WM_RBUTTONUP and
    ''' WM_RBUTTONDBLCLK have no FireNativeEvent case.
    ''' </summary>
    WM_CHAR = SalWindows.WM_CHAR
    WM_KEYDOWN = SalWindows.WM_KEYDOWN
    WM_KEYUP = SalWindows.WM_KEYUP
    WM_MOUSEMOVE = SalWindows.WM_MOUSEMOVE
    WM_LBUTTONDOWN = SalWindows.WM_LBUTTONDOWN
    WM_LBUTTONDBLCLK = SalWindows.WM_LBUTTONDBLCLK
    WM_RBUTTONDOWN = SalWindows.WM_RBUTTONDOWN
    WM_RBUTTONUP = SalWindows.WM_RBUTTONUP
    WM_RBUTTONDBLCLK = SalWindows.WM_RBUTTONDBLCLK
    WM_USER_CAPTION_DOUBLECLICK = SalWindows.SAM_CaptionDoubleClick
    WM_USER_CLICKED = SalWindows.SAM_Click
    WM_USER_COLUMN_SELECT_CLICK = SalWindows.SAM_ColumnSelectClick
    WM_USER_CONTEXTMENUCLICK = SalWindows.SAM_ContextMenu
    WM_USER_CORNER_CLICK = SalWindows.SAM_CornerClick
    WM_USER_CORNER_DOUBLECLICK = SalWindows.SAM_CornerDoubleClick
    WM_USER_COUNTROWS = SalWindows.SAM_CountRows
    WM_USER_CREATE = SalWindows.SAM_Create
    ''' <summary>
    ''' SAM_FetchRowDone and SAM_RowSetContext, which salWM carries, have no member here. Casting
    ''' those numbers to WM_Types gives a value with no name.
    ''' </summary>
    WM_USER_CREATE_COMPLETE = SalWindows.SAM_CreateComplete
    WM_USER_DESTROY = SalWindows.SAM_Destroy
    WM_USER_DOUBLECLICKED = SalWindows.SAM_DoubleClick
    ''' <summary>
    ''' None of the drag messages from here to WM_USER_DRAGSTART has a case in
    ''' VisListBox.FireNativeEvent.
    ''' </summary>
    WM_USER_DRAGCANAUTOSTART = SalWindows.SAM_CanAutoStart
    WM_USER_DRAGDROP = SalWindows.SAM_DragDrop
    WM_USER_DRAGEND = SalWindows.SAM_DragEnd
    WM_USER_DRAGENTER = SalWindows.SAM_DragEnter
    WM_USER_DRAGEXIT = SalWindows.SAM_DragExit
    WM_USER_DRAGMOVE = SalWindows.SAM_DragMove
    WM_USER_DRAGNOTIFY = SalWindows.SAM_DragNotify
    WM_USER_DRAGSTART = SalWindows.SAM_DragStart
    ''' <summary>
    ''' A member's name need not match the event it raises. SAM_DropDown is raised as DropDown, and
    ''' below SAM_AnyEdit is raised as AnyEdit and SAM_Print as Print.
    ''' </summary>
    WM_USER_DROPPING_DOWN = SalWindows.SAM_DropDown
    WM_USER_EDIT = SalWindows.SAM_AnyEdit
    WM_USER_ENDCELLTAB = SalWindows.SAM_EndCellTab
    WM_USER_FETCHDONE = SalWindows.SAM_FetchDone
    WM_USER_FETCHROW = SalWindows.SAM_FetchRow
    WM_USER_FIELDEDIT = SalWindows.SAM_FieldEdit
    WM_USER_HELP = SalWindows.SAM_Help
    WM_USER_KILLFOCUS = SalWindows.SAM_KillFocus
    WM_USER_PRINT = SalWindows.SAM_Print
    WM_USER_REPORT_FETCH_INIT = SalWindows.SAM_ReportFetchInit
    WM_USER_REPORT_FETCH_NEXT = SalWindows.SAM_ReportFetchNext
    WM_USER_REPORT_FINISH = SalWindows.SAM_ReportFinish
    WM_USER_REPORT_NOTIFY = SalWindows.SAM_ReportNotify
    WM_USER_REPORT_START = SalWindows.SAM_ReportStart
    WM_USER_ROWHEADERCLICK = SalWindows.SAM_RowHeaderClick
    WM_USER_ROWHEADERDOUBLECLICK = SalWindows.SAM_RowHeaderDoubleClick
    WM_USER_ROWVALIDATE = SalWindows.SAM_RowValidate
    WM_USER_SCROLLBAR = SalWindows.SAM_ScrollBar
    WM_USER_SETFOCUS = SalWindows.SAM_SetFocus
    WM_USER_SQL_ERROR = SalWindows.SAM_SqlError
    WM_USER_VALIDATE = SalWindows.SAM_Validate
End Enum

End Namespace
