Namespace Windows

''' <summary>
''' The messages, class style and window attributes the quick graph answers with.
''' </summary>
Public NotInheritable Class Api
    ''' <summary>
    ''' The private constructor keeps Api from being created. It only groups the nested enums, which
    ''' callers reach as Api.WindowsMessages, Api.WindowClassStyles and Api.Enums.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The SAL messages (SAM_) and the Windows mouse and key messages.
    ''' </summary>
    Public Enum WindowsMessages As Integer
        ''' <summary>
        ''' Each member takes its value from the SalWindows constant it is set to. A message number
        ''' therefore compares equal under either name, and changing a SalWindows constant moves the
        ''' member here with it.
        ''' </summary>
        WM_APPSTARTUP = SalWindows.SAM_AppStartup
        WM_APPEXIT = SalWindows.SAM_AppExit
        WM_SQLERROR = SalWindows.SAM_SqlError
        WM_ANYEDIT = SalWindows.SAM_AnyEdit
        WM_FIELDEDIT = SalWindows.SAM_FieldEdit
        WM_CLICKED = SalWindows.SAM_Click
        WM_FETCHROW = SalWindows.SAM_FetchRow
        WM_DOUBLECLICK = SalWindows.SAM_DoubleClick
        WM_SCROLLBAR = SalWindows.SAM_ScrollBar
        WM_VALIDATE = SalWindows.SAM_Validate
        WM_REPORTFETCHINIT = SalWindows.SAM_ReportFetchInit
        WM_REPORTFETCHNEXT = SalWindows.SAM_ReportFetchNext
        WM_REPORTSTART = SalWindows.SAM_ReportStart
        WM_REPORTFINISH = SalWindows.SAM_ReportFinish
        WM_COUNTROWS = SalWindows.SAM_CountRows
        WM_CAPTIONDOUBLECLICK = SalWindows.SAM_CaptionDoubleClick
        WM_PRINT = SalWindows.SAM_Print
        WM_ROWHEADERCLICK = SalWindows.SAM_RowHeaderClick
        WM_ROWHEADERDOUBLECLICK = SalWindows.SAM_RowHeaderDoubleClick
        WM_CORNERCLICK = SalWindows.SAM_CornerClick
        WM_CORNERDOUBLECLICK = SalWindows.SAM_CornerDoubleClick
        WM_ENDCELLTAB = SalWindows.SAM_EndCellTab
        WM_DROPPINGDOWN = SalWindows.SAM_DropDown
        WM_FETCHDONE = SalWindows.SAM_FetchDone
        WM_COLUMNSELECTCLICK = SalWindows.SAM_ColumnSelectClick
        WM_HELP = SalWindows.SAM_Help
        WM_ROWVALIDATE = SalWindows.SAM_RowValidate
        WM_REPORTNOTIFY = SalWindows.SAM_ReportNotify
        WM_FETCHROWDONE = SalWindows.SAM_FetchRowDone
        WM_ROWSETCONTEXT = SalWindows.SAM_RowSetContext
        WM_CREATECOMPLETE = SalWindows.SAM_CreateComplete
        WM_ACTIVATEFORM = SalWindows.SAM_Activate
        WM_CONTEXTMENUCLICK = SalWindows.SAM_ContextMenu
        WM_CREATE = SalWindows.SAM_Create
        WM_DESTROY = SalWindows.SAM_Destroy
        WM_SETFOCUS = SalWindows.SAM_SetFocus
        WM_KILLFOCUS = SalWindows.SAM_KillFocus
        WM_CLOSEFORM = SalWindows.SAM_Close
        WM_TIMER = SalWindows.SAM_Timer
        WM_DROPFILES = SalWindows.SAM_DropFiles
        ''' <summary>
        ''' WM_USER equals SAM_User, the base number of the program's own messages. FireUserEvent in
        ''' SalAxHost handles those messages.
        ''' </summary>
        WM_USER = SalWindows.SAM_User
        ''' <summary>
        ''' From here the members take SalWindows' WM_ constants instead of SAM_ ones: the raw key
        ''' and mouse messages rather than SAL notifications.
        ''' </summary>
        WM_KEYDOWN = SalWindows.WM_KEYDOWN
        WM_KEYUP = SalWindows.WM_KEYUP
        WM_CHAR = SalWindows.WM_CHAR
        WM_MOUSEMOVE = SalWindows.WM_MOUSEMOVE
        WM_LBUTTONDOWN = SalWindows.WM_LBUTTONDOWN
        WM_LBUTTONUP = SalWindows.WM_LBUTTONUP
        WM_LBUTTONDBLCLK = SalWindows.WM_LBUTTONDBLCLK
        WM_RBUTTONDOWN = SalWindows.WM_RBUTTONDOWN
    End Enum

    Public Enum WindowClassStyles As Long
        ''' <summary>
        ''' The quick graph's class style is the custom-control type. This is the same value that
        ''' SalAxHost.ControlType returns by default.
        ''' </summary>
        VIS_QUICKGRAPH = SalWindows.TYPE_CustControl
    End Enum

    Public NotInheritable Class Enums
        ''' <summary>
        ''' The private constructor makes Enums a container for the enums only.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The colour indexes of SalColorGet and SalColorSet. Palette and light have no SAL index
        ''' of their own.
        ''' </summary>
        Public Enum windowAttributes As Long
            COLOR_BACK = SalWindows.COLOR_IndexWindow
            COLOR_FORE = SalWindows.COLOR_IndexWindowText
            COLOR_PALETTE = -1
            COLOR_LIGHT = -2
        End Enum

        ''' <summary>
        ''' The window states GetState reports.
        ''' </summary>
        Public Enum WindowState As Long
            ''' <summary>
            ''' Only these two states have names here. A GetState result with any other value
            ''' matches neither member, so a Select Case over this enum needs a Case Else.
            ''' </summary>
            Closed = 2
            OpenedPainted = 5
        End Enum
    End Class
End Class

End Namespace
