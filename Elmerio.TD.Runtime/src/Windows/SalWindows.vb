' Keeps a Win32-style message model on top of WPF controls. SendMsg raises an event on the target
' window synchronously, PostMsg queues that same SendMsg call on the target's dispatcher, and
' SendClassMessage raises only the class event. While SendMsg runs it records its target in
' lastMsgWindow, and WindowItem, GetWindowItem and GetWindowForm read that field to decide which
' control the current handler is about. Drag and drop is tracked in shared source, drop-site and
' flag fields that SetDragSource, DragDropStart and DragDropDone set and reset, and a dispatcher
' timer starts a drag after five seconds. The other members convert between the numeric color,
' font, unit and key values and their .NET equivalents, wrap the file, color and font dialogs and
' process launching, and run focus and clipboard operations on whatever GetFocus reports.
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports System.Windows.Threading

Namespace Windows
''' <summary>
''' Every field and method here is Shared. The message-window, last-message, drag-and-drop and
''' worker-thread fields are therefore one set for the whole process, read and written by whichever
''' thread calls in.
''' </summary>
Public Class SalWindows
#Region "Private definitions"
    ''' <summary>
    ''' Has the same shape as the four-argument SendMsg overload so PostMsg can pass it to
    ''' Dispatcher.BeginInvoke. The argument array built in PostMsg must follow this parameter
    ''' order: window, message number, wParam, lParam.
    ''' </summary>
    Private Delegate Function SendMsgDelegate(ByVal Window As IMessageable, ByVal MessageNum As Long, ByVal wParam As Object, ByVal lParam As Object) As Object
    Friend Structure AcceleratorInfo
        Dim Window As ISalWindow
        Dim Message As Long
        Dim Value As Long
        Dim AcceleratorID As Integer
    End Structure
#End Region

#Region "Constants"
    '-----------------------------------------------------------------------
    'String Constants: Font APIs
    Public Const FONT_EnhBold As Long = &H8
    Public Const FONT_EnhDefault As Long = &H1
    Public Const FONT_EnhItalic As Long = &H2
    ''' <summary>
    ''' Mirrors the FONT_Enh constants as a Flags enum. The members refer to constants declared
    ''' further down, which Visual Basic allows for constants within one class as long as no
    ''' definition is circular.
    ''' </summary>
    <Flags()>
    Public Enum FontFlags
        EnhBold = FONT_EnhBold
        EnhDefault = FONT_EnhDefault
        EnhItalic = FONT_EnhItalic
        EnhNormal = FONT_EnhNormal
        EnhStrikeOut = FONT_EnhStrikeOut
        EnhUnderline = FONT_EnhUnderline
    End Enum
    ''' <summary>
    ''' This value is zero, so it is the absence of the other style bits rather than a bit of its
    ''' own. FontGet returns it when no style is requested, and FontSet's bit tests never pick it
    ''' out.
    ''' </summary>
    Public Const FONT_EnhNormal As Long = &H0
    Public Const FONT_EnhStrikeOut As Long = &H10
    Public Const FONT_EnhUnderline As Long = &H4

    'String Constants: Format of Clipboard
    Public Const Format_XML As Long = 0
    Public Const Format_EXCEL As Long = 1
    Public Const Format_CSV As Long = 2
    Public Const Format_TEXT As Long = 3

    'String Constants: Dropping object
    Public Const DROP_AsChild As Long = 1  ' --- not supported with Windows API
    Public Const DROP_AsSibling As Long = 2  ' --- default action with Windows API

    ' String Constants:Form display options
    Public Const RIBBON_Maximized As Long = 2
    Public Const RIBBON_Minimized As Long = 1

    ' String Constants: popup menu styles
    Public Const TPM_ContextMenu As Long = &H4000
    Public Const TPM_CursorX As Long = &H1000
    Public Const TPM_CursorY As Long = &H2000
    ''' <summary>
    ''' TPM_LeftAlign and TPM_LeftButton are both zero, so no bit test can detect them.
    ''' GetPopupMenuStyle recognises left align only when the whole flags value equals zero, and
    ''' left button only when the TPM_RightButton bit is clear.
    ''' </summary>
    Public Const TPM_LeftAlign As Long = &H0
    Public Const TPM_CenterAlign As Long = &H4
    Public Const TPM_RightAlign As Long = &H8
    Public Const TPM_LeftButton As Long = &H0
    Public Const TPM_RightButton As Long = &H2

    'String Constants: Post Message Codes
    Public Const TTM_DisplayToolTip As Long = 18484

    ' String Constants: Query Flags
    Public Const CM_TableCell As Long = &H1

    ' Windows Messages (unique within visual toolchest)
    Public Const WM_CREATE As Long = &H1
    Public Const WM_CHAR As Long = &H102
    Public Const WM_RBUTTONDOWN As Long = &H204
    Public Const WM_KEYUP As Long = &H101
    ''' <summary>
    ''' WM_MOUSEMOVE through WM_RBUTTONDBLCLK (&amp;H200 to &amp;H206) form the mouse range that
    ''' SendMsg never forwards to the native window, even when no handler set a return value.
    ''' </summary>
    Public Const WM_MOUSEMOVE As Long = &H200
    Public Const WM_LBUTTONDOWN As Long = &H201
    ''' <summary>
    ''' WM_KEYDOWN through WM_CHAR (&amp;H100 to &amp;H102) form the key range that SendMsg never
    ''' forwards to the native window. WM_KEYUP (&amp;H101) lies inside this range.
    ''' </summary>
    Public Const WM_KEYDOWN As Long = &H100
    Public Const WM_LBUTTONDBLCLK As Long = &H203
    Public Const WM_RBUTTONDBLCLK As Long = &H206
    Public Const WM_SETFOCUS As Long = &H7
    Public Const WM_KILLFOCUS As Long = &H8
    Public Const WM_SIZE As Long = &H5
    Public Const WM_LBUTTONUP As Long = &H202
    Public Const WM_RBUTTONUP As Long = &H205
    ''' <summary>
    ''' SendMsg forwards a message to DLLPrep.SendMessage only when its number is below this value.
    ''' Anything at or above WM_USER gets its result from event handlers alone.
    ''' </summary>
    Public Const WM_USER As Long = &H400
    Public Const WM_VSCROLL As Long = &H115
    Public Const WM_CLEAR As Long = &H303
    Public Const WM_CUT As Long = &H300
    Public Const WM_PASTE As Long = &H302
    Public Const WM_SETREDRAW As Integer = &HB


    ' Windows Meter Messages
    Public Const METER_SETLIMIT As Long = 4040
    Public Const METER_GETLIMIT As Long = 4041
    Public Const METER_SETVALUE As Long = 4042
    Public Const METER_GETVALUE As Long = 4043

    'Windows Style Constants

    Public Const WS_BORDER As Long = &H800000
    Public Const WS_CAPTION As Long = &HC00000 '  /* WS_BORDER Or WS_DLGFRAME  */ 
    Public Const WS_DISABLED As Long = &H8000000
    Public Const WS_DLGFRAME As Long = &H400000
    Public Const WS_MAXIMIZE As Long = &H1000000 ' /* initial state determined by the program itself */ 
    Public Const WS_MAXIMIZEBOX As Long = &H10000 ' /* the window has a maximize button */ 
    Public Const WS_MINIMIZEBOX As Long = &H20000 '    /* the window has a minimize button */ 
    Public Const WS_SYSMENU As Long = &H80000  '  /* the window will have a window menu on its title bar */ 
    Public Const WS_VISIBLE As Long = &H10000000 ' /* initially visible */ 
    Public Const WS_CHILD As Long = &H40000000        ' /* child window */ 
    ''' <summary>
    ''' Has the same value as WS_CHILD. Because GetVisWinSetStyle tests WS_CHILD first, a style with
    ''' this bit is reported as " *WS_CHILD".
    ''' </summary>
    Public Const WS_CHILDWINDOW As Long = (WS_CHILD) '  /* Same as the WS_CHILD style */ 
    Public Const WS_CLIPCHILDREN As Long = &H2000000 '  /* excludes the area occupied by child windows when drawing occurs within the parent window */ 
    Public Const WS_CLIPSIBLINGS As Long = &H4000000 '  /* clips child windows relative to each other; that is, when a particular child window receives a WM_PAINT message, the WS_CLIPSIBLINGS style clips all other overlapping child windows out of the region of the child window to be updated. */ 
    Public Const WS_EX_ACCEPTFILES As Long = &H10       '/* only if WS_EX_APPWINDOW is not specified in a call to the CreateWindow function */ 
    Public Const WS_EX_DLGMODALFRAME As Long = &H1   '/* Has a double border; the window can optionally be created with a title bar by specifying the WS_CAPTION style in the dwStyle parameter */ 
    Public Const WS_EX_NOPARENTNOTIFY As Long = &H4 '/* child window does not send the WM_PARENTNOTIFY message to its parent when it is created or destroyed */ 
    Public Const WS_EX_TOPMOST As Long = &H8  '      /* should be above all other windows that have not been specified to have this style */ 
    Public Const WS_EX_TRANSPARENT As Long = &H20 '/* window should not be painted until siblings beneath it have been painted */ 
    ''' <summary>
    ''' Shares &amp;H20000 with WS_MINIMIZEBOX, just as WS_TABSTOP shares &amp;H10000 with
    ''' WS_MAXIMIZEBOX. In GetVisWinSetStyle the earlier test wins, so the first bit reports as
    ''' WS_GROUP and the second as WS_MAXIMIZEBOX.
    ''' </summary>
    Public Const WS_GROUP As Long = &H20000
    Public Const WS_HSCROLL As Long = &H100000 '/* horizontal scroll bar */ 
    Public Const WS_ICONIC As Long = &H20000000       '/* initially iconic */ 
    ''' <summary>
    ''' Equal to WS_ICONIC. GetVisWinSetStyle tests WS_ICONIC first, so this bit is reported as "
    ''' *WS_ICONIC".
    ''' </summary>
    Public Const WS_MINIMIZE As Long = &H20000000  ' /* initial state determined by the program itself */ 
    Public Const WS_OVERLAPPED As Long = &H0&
    Public Const WS_OVERLAPPEDWINDOW As Long = &HCF0000
    ''' <summary>
    ''' A hex literal without the L suffix that fits in 32 bits is an Integer. This Long therefore
    ''' holds -2147483648, sign-extended. A positive Long such as &amp;H80000000L shares its low 32
    ''' bits but not the upper ones, so a mask test against this constant fails for it.
    ''' </summary>
    Public Const WS_POPUP As Long = &H80000000
    ''' <summary>
    ''' Same sign extension as WS_POPUP: the Integer literal makes this Long negative. Only a
    ''' negative style value can carry all of its bits.
    ''' </summary>
    Public Const WS_POPUPWINDOW As Long = &H80880000 '/* WS_BORDER Or WS_POPUP Or WS_SYSMENU */ 
    Public Const WS_SIZEBOX As Long = &H40000
    Public Const WS_TABSTOP As Long = &H10000
    Public Const WS_THICKFRAME As Long = &H40000 ' /* sizing-border */ 
    Public Const WS_TILED As Long = &H0&
    Public Const WS_TILEDWINDOW As Long = &HCF0000 '/* WS_OVERLAPPEDWINDOW */ 
    Public Const WS_VSCROLL As Long = &H200000 ' /* a vertical scroll bar is created for the window */


    ' Windows Edit Box Style Constants
    Public Const ES_AUTOHSCROLL As Long = &H80
    Public Const ES_AUTOVSCROLL As Long = &H40
    Public Const ES_CENTER As Long = &H1
    Public Const ES_LEFT As Long = &H0
    Public Const ES_LOWERCASE As Long = &H10
    Public Const ES_MULTILINE As Long = &H4
    Public Const ES_NOHIDESEL As Long = &H100
    Public Const ES_OEMCONVERT As Long = &H400
    Public Const ES_PASSWORD As Long = &H20
    Public Const ES_READONLY As Long = &H800
    Public Const ES_RIGHT As Long = &H2
    Public Const ES_UPPERCASE As Long = &H8
    Public Const ES_WANTRETURN As Long = &H1000

    Public Const EVAL_Date As Long = 3
    Public Const EVAL_Handle As Long = 4
    Public Const EVAL_If As Long = 100
    Public Const EVAL_Number As Long = 1
    Public Const EVAL_Set As Long = 99
    Public Const EVAL_String As Long = 2
    Public Const EVAL_Template As Long = 5

    Public Const CAGG_INVALID As Long = -1
    Public Const CAGG_NONE As Long = 0
    Public Const CAGG_MIN As Long = 1
    Public Const CAGG_MAX As Long = 2
    Public Const CAGG_SUM As Long = 3
    Public Const CAGG_AVERAGE As Long = 4
    Public Const CAGG_COUNT As Long = 5
    Public Const CAGG_USER As Long = 6

    '-----------------------------------------------------------------------
    'String Constants: Help Command Enumeration
    Public Const HELP_Context As Long = &H1&
    Public Const HELP_Finder As Long = &HB&
    Public Const HELP_HelpOnHelp As Long = &H4&
    Public Const HELP_Index As Long = &H3&
    Public Const HELP_Key As Long = &H101&
    Public Const HELP_Quit As Long = &H2&
    Public Const HELP_SetIndex As Long = &H5&

    'String Constants: Keystate
    Public Const KS_LockOn As Long = &H1
    Public Const KS_Down As Long = &H80

    '-----------------------------------------------------------------------
    'String Constants: ODBC Message
    Public Const ACTION_Retry As Long = &H1
    Public Const ACTION_Abort As Long = &H2

    '-----------------------------------------------------------------------
    'String Constants: Window Types
    Public Const TYPE_AccFrame As Long = &H10000000
    ''' <summary>
    ''' &amp;H7FFFFFFF sets every bit except the sign bit. Any combination of the single-bit TYPE_
    ''' values below is contained in it.
    ''' </summary>
    Public Const TYPE_Any As Long = &H7FFFFFFF
    Public Const TYPE_BkgdText As Long = &H800
    Public Const TYPE_CheckBox As Long = &H80 ' // Forms and work windows
    Public Const TYPE_ChildTable As Long = &H80000 '// tables
    Public Const TYPE_ComboBox As Long = &H4000
    Public Const TYPE_CustControl As Long = &H4000000
    Public Const TYPE_DataField As Long = &H8
    Public Const TYPE_DialogBox As Long = &H4
    Public Const TYPE_FormToolBar As Long = &H200000
    Public Const TYPE_FormWindow As Long = &H1
    Public Const TYPE_Frame As Long = &H10000
    Public Const TYPE_GroupBox As Long = &H100
    Public Const TYPE_HorizScrollBar As Long = &H200
    Public Const TYPE_Line As Long = &H8000
    Public Const TYPE_ListBox As Long = &H2000
    Public Const TYPE_MDIWindow As Long = &H100000
    Public Const TYPE_MultilineText As Long = &H10
    ''' <summary>
    ''' This value and TYPE_NavPane, TYPE_RichTextControl, TYPE_TabPage and TYPE_TreeControl are
    ''' plain numbers rather than single bits. For example TYPE_TabPage, 576, is &amp;H240, which is
    ''' the TYPE_HorizScrollBar bit (&amp;H200) plus the TYPE_RadioButton bit (&amp;H40).
    ''' </summary>
    Public Const TYPE_NavBar As Long = 629
    Public Const TYPE_NavPane As Long = 631
    Public Const TYPE_OptButton As Long = &H2000000
    Public Const TYPE_Picture As Long = &H20000
    Public Const TYPE_PushButton As Long = &H20 ' // Forms and work windows
    Public Const TYPE_RadioButton As Long = &H40
    Public Const TYPE_RichTextControl As Long = 581
    Public Const TYPE_TableColumn As Long = &H1000
    Public Const TYPE_TableWindow As Long = &H2
    Public Const TYPE_TabBar As Long = &H40000
    Public Const TYPE_TabPage As Long = 576
    Public Const TYPE_TreeControl As Long = 619
    Public Const TYPE_VertScrollBar As Long = &H400
    Public Const TYPE_QuestTableWindow As Long = &H400000
    Public Const TYPE_QuestChildTableWindow As Long = &H800000

    '-----------------------------------------------------------------------
    'String Constants: VisWin Constants
    Public Const MAX_DefaultDataField As Long = 100
    Public Const MAX_DefaultMultiline As Long = 1000
    Public Const Window_Invalid As Long = 1
    Public Const Window_Maximized As Long = 3
    Public Const Window_Minimized As Long = 4
    ''' <summary>
    ''' LoadAppAndWait maps Window_NotVisible, Window_Maximized, Window_Minimized and Window_Normal
    ''' to the matching ProcessWindowStyle. Window_Invalid and any other number leave the start
    ''' info's default style.
    ''' </summary>
    Public Const Window_Normal As Long = 5
    Public Const Window_NotVisible As Long = 2
    Public Const SHOW_Hidden As Long = 0
    Public Const SHOW_Normal As Long = 1 '// Activate and display a window (restore)
    Public Const SHOW_Minimized As Long = 2 '// Activate and display a window icon
    Public Const SHOW_Maximized As Long = 3 '// Activate and display a maximized window
    Public Const SHOW_AllLevels As Long = 32767
    ''' <summary>
    ''' CREATE_Hidden, CREATE_Border and CREATE_AsChild are separate bits (1, 2 and 4) and can be
    ''' combined. For example, 5 asks for a hidden child.
    ''' </summary>
    Public Const CREATE_AsChild As Long = &H4
    Public Const CREATE_Border As Long = &H2
    Public Const CREATE_Hidden As Long = &H1

    '-----------------------------------------------------------------------
    'String Constants: VisWin Messages
    Public Const SAM_Activate As Long = &H2041
    Public Const SAM_AnyEdit As Long = &H2004
    Public Const SAM_AppExit As Long = &H2002
    Public Const SAM_AppStartup As Long = &H2001
    Public Const SAM_CaptionDoubleClick As Long = &H2012
    Public Const SAM_Click As Long = &H2006
    ''' <summary>
    ''' Below WM_USER, like SAM_Timer (&amp;H113) and SAM_DropFiles (&amp;H233). SendMsg can
    ''' therefore pass these three on to the native window when no handler sets a return value.
    ''' Every other SAM_ value here is at least &amp;H1001 and never reaches the native window.
    ''' </summary>
    Public Const SAM_Close As Long = &H10 'WM_Close
    Public Const SAM_Create As Long = &H1001
    Public Const SAM_CreateComplete As Long = &H2038
    Public Const SAM_ColumnSelectClick As Long = &H201B
    Public Const SAM_ContextMenu As Long = &H2048
    Public Const SAM_CornerClick As Long = &H2016
    Public Const SAM_CornerDoubleClick As Long = &H2017
    Public Const SAM_CountRows As Long = &H2011
    Public Const SAM_Destroy As Long = &H1002
    Public Const SAM_Dock As Long = &H204E
    Public Const SAM_DockChange As Long = &H204D
    Public Const SAM_DockResize As Long = &H2052
    Public Const SAM_DockResizeNotify As Long = &H2053
    Public Const SAM_DoubleClick As Long = &H2009
    Public Const SAM_DragDrop As Long = &H2032
    Public Const SAM_DragEnter As Long = &H202F
    Public Const SAM_DropDown As Long = &H2019
    Public Const SAM_DropFiles As Long = &H233
    Public Const SAM_EndCellTab As Long = &H2018
    Public Const SAM_FieldEdit As Long = &H2005
    Public Const SAM_FetchDone As Long = &H201A
    Public Const SAM_FetchRow As Long = &H2007
    Public Const SAM_FetchRowDone As Long = &H202D
    Public Const SAM_Help As Long = &H201C
    Public Const SAM_KillFocus As Long = &H1008
    Public Const SAM_Print As Long = &H2013
    Public Const SAM_ReportStart As Long = &H200F
    Public Const SAM_ReportFetchInit As Long = &H200D
    Public Const SAM_ReportFetchNext As Long = &H200E
    Public Const SAM_ReportFinish As Long = &H2010
    Public Const SAM_ReportNotify As Long = &H2021
    Public Const SAM_RowHeaderClick As Long = &H2014
    Public Const SAM_RowHeaderDoubleClick As Long = &H2015
    Public Const SAM_RowValidate As Long = &H201D
    Public Const SAM_RowSetContext As Long = &H2037
    Public Const SAM_ScrollBar As Long = &H200A
    Public Const SAM_SetFocus As Long = &H1007
    Public Const SAM_SqlError As Long = &H2003
    ''' <summary>
    ''' Shares &amp;H2037 with SAM_RowSetContext. Handlers get one number for both, and
    ''' GetMessageName reports it as "SAM_RowSetContext".
    ''' </summary>
    Public Const SAM_TblDoDetails As Long = &H2037
    Public Const SAM_Timer As Long = &H113
    ''' <summary>
    ''' NativeVBEvent sends every number below this value to FireNativeEvent, so all SAM_ values
    ''' above it in this list are native events. SAM_User itself and everything higher, such as the
    ''' TABSM_ and VTM_ &amp;H6000 codes, go to FireUserEvent.
    ''' </summary>
    Public Const SAM_User As Long = &H4000
    Public Const SAM_Validate As Long = &H200C
    Public Const SAM_CustControlCmd As Long = &H2039
    Public Const SAM_CanAutoStart As Long = &H2033
    Public Const SAM_DragStart As Long = &H202E
    Public Const SAM_DragEnd As Long = &H2034
    Public Const SAM_DragNotify As Long = &H2035
    Public Const SAM_DragExit As Long = &H2031
    Public Const SAM_DragMove As Long = &H2030

    Public Const SAM_TabChange As Long = &H2057

    Public Const SAM_RTFFileModified As Long = &H2059
    Public Const SAM_RTFFileExists As Long = &H205A
    Public Const SAM_NavResize As Long = &H205B

    ''' <summary>
    ''' Shares &amp;H205B with SAM_NavResize, so a handler receiving &amp;H205B gets the same number
    ''' for both.
    ''' </summary>
    Public Const SAM_ItemSelected As Long = &H205B
    Public Const SAM_ItemExpanded As Long = &H205C
    Public Const SAM_ItemCollapsed As Long = &H205D
    Public Const SAM_NavGroupExpanded As Long = &H205E
    Public Const SAM_NavGroupCollapsed As Long = &H205F
    Public Const SAM_NavChange As Long = &H2060

    Public Const SAM_XMLRowDone As Long = &H2056
    Public Const SAM_WPFEvent As Long = &H2062
    Public Const SAM_NetException As Long = &H2063

#Region "Tabbook and spin messages"
    '-----------------------------------------------------------------------
    'String Constants: Tabbook Managed Control SAMs
    Public Const TABSM_Create As Long = &H4064
    ''' <summary>
    ''' These tab-book codes are above SAM_User (&amp;H4000), so SendMsg raises them through
    ''' FireUserEvent and never forwards them to the native window.
    ''' </summary>
    Public Const TABSM_TabActivateStart As Long = &H4066
    Public Const TABSM_TabActivateFinish As Long = &H4067
    Public Const TABSM_UserRequest As Long = &H4065

    '-----------------------------------------------------------------------
    'String Constants: VisTools Toolbar Messages
    Public Const VTM_SpinScrollDown As Long = &H406
    ''' <summary>
    ''' The spin codes &amp;H401 to &amp;H407 are at or above WM_USER, so they are never forwarded
    ''' to the native window. They are also below SAM_User, so SendMsg raises them as native events.
    ''' </summary>
    Public Const VTM_SpinScrollUp As Long = &H405
    Public Const VTM_SpinSetMin As Long = &H401
    Public Const VTM_SpinSetMax As Long = &H402
    Public Const VTM_SpinSetIncrement As Long = &H403
    Public Const VTM_SpinSetValue As Long = &H404
    Public Const VTM_SpinGetValue As Long = &H407
#End Region

    ''' <summary>
    ''' &amp;HCF is below WM_USER and outside the key and mouse ranges. If no handler sets a return
    ''' value, SendMsg forwards it to DLLPrep.SendMessage.
    ''' </summary>
    Public Const EM_SetReadOnly As Long = &HCF

    Private Const FontHeightToWidthInchesSlope As Double = 0.1708
    Private Const FontHeightToHeightInchesSlope As Double = 0.1563
    Private Const FontHeightToWidthInches_b As Double = 0.38
    Private Const FontHeightToHeightInches_b As Double = -0.1819
    Private Const PixelsPerInch As Double = 60.0
    '-----------------------------------------------------------------------
    'Enumerated String Constants: Font Size Methods
    Public Const FONT_GetPrinter As Long = &H2
    Public Const FONT_GetScreen As Long = &H1

    Public Const DT_String As Long = 5
    Public Const DT_Number As Long = 3
    Public Const DT_DateTime As Long = 2
    Public Const DT_LongString As Long = 7
    Public Const DT_Boolean As Long = 1
    '-----------------------------------------------------------------------

    Public Const COLOR_3DFace As Long = &H70000000
    ''' <summary>
    ''' Plain colors keep red in the low byte, green in the next byte and blue in the third, as
    ''' ColorFromRGB packs them. The system and special values use bits above &amp;HFFFFFF, so they
    ''' never equal a packed RGB value. This one and COLOR_3DShadow carry the L suffix, so they stay
    ''' positive as Longs.
    ''' </summary>
    Public Const COLOR_3DHighlight As Long = &H90000000L
    Public Const COLOR_3DShadow As Long = &H80000000L
    Public Const COLOR_Black As Long = 0
    Public Const COLOR_Blue As Long = &HFF0000
    Public Const COLOR_Burgundy As Long = &H50
    Public Const COLOR_Charcoal As Long = &H404040
    Public Const COLOR_Chartreuse As Long = &H8080
    Public Const COLOR_Cyan As Long = &HFFFF00
    Public Const COLOR_DarkAqua As Long = &HBFBF25
    Public Const COLOR_DarkBlue As Long = &H800000
    Public Const COLOR_DarkGray As Long = &H808080
    Public Const COLOR_DarkGreen As Long = &H8000
    Public Const COLOR_DarkRed As Long = &H80
    Public Const COLOR_Default As Long = &H30000000
    Public Const COLOR_Gray As Long = &HC0C0C0
    Public Const COLOR_Green As Long = &HFF00
    ''' <summary>
    ''' These are slot indexes, not colors. SalColorToDotNetColor and DotNetColorToSalColor read
    ''' COLOR_IndexWindowText and COLOR_IndexWindow to decide how COLOR_Default and the system text
    ''' and window colors are translated.
    ''' </summary>
    Public Const COLOR_IndexCellText As Long = 100
    Public Const COLOR_IndexTransparent As Long = 101
    Public Const COLOR_IndexWindow As Long = 5
    Public Const COLOR_IndexWindowText As Long = 8
    Public Const COLOR_Jade As Long = &H404000
    Public Const COLOR_LightAqua As Long = &HFFFF7F
    Public Const COLOR_LightGray As Long = &HE2E2E2
    Public Const COLOR_LightGreen As Long = &HBFFFBF
    Public Const COLOR_LightPeriwinkle As Long = &HFFBFBF
    Public Const COLOR_Magenta As Long = &HFF00FF
    Public Const COLOR_Maize As Long = &H80FFFF
    Public Const COLOR_Marigold As Long = &H7F00FF
    ''' <summary>
    ''' Same value as COLOR_DarkBlue. In SalColorToDotNetColor the earlier COLOR_DarkBlue case
    ''' matches first, so this value becomes Color.DarkBlue.
    ''' </summary>
    Public Const COLOR_MidnightBlue As Long = &H800000
    Public Const COLOR_None As Long = &H60000000
    Public Const COLOR_Orchid As Long = &HFF7FFF
    Public Const COLOR_Periwinkle As Long = &HFF7F7F
    Public Const COLOR_Purple As Long = &H800080
    Public Const COLOR_Red As Long = &HFF
    Public Const COLOR_RoyalBlue As Long = &H5D0000
    Public Const COLOR_Salmon As Long = &H7F7FFF
    Public Const COLOR_Sky As Long = &HFFFFBF
    Public Const COLOR_SysWindow As Long = &H10000000
    Public Const COLOR_SysWindowFrame As Long = &H50000000
    Public Const COLOR_SysWindowText As Long = &H20000000
    Public Const COLOR_Teal As Long = &H808000
    Public Const COLOR_White As Long = &HFFFFFF
    Public Const COLOR_Yellow As Long = &HFFFF
    ' Virtual Key constants
    Public Const VK_0 As Long = &H30
    Public Const VK_1 As Long = &H31
    Public Const VK_2 As Long = &H32
    Public Const VK_3 As Long = &H33
    Public Const VK_4 As Long = &H34
    Public Const VK_5 As Long = &H35
    Public Const VK_6 As Long = &H36
    Public Const VK_7 As Long = &H37
    Public Const VK_8 As Long = &H38
    Public Const VK_9 As Long = &H39
    Public Const VK_A As Long = &H41
    Public Const VK_Add As Long = &H6B
    Public Const VK_Alt As Long = &H12
    Public Const VK_B As Long = &H42
    Public Const VK_Back As Long = &H8
    Public Const VK_Backspace As Long = &H8
    Public Const VK_C As Long = &H43
    Public Const VK_Cancel As Long = &H3
    Public Const VK_Capital As Long = &H14
    Public Const VK_CapsLock As Long = &H14
    Public Const VK_Clear As Long = &HC
    Public Const VK_Control As Long = &H11
    Public Const VK_D As Long = &H44
    Public Const VK_Decimal As Long = &H6E
    Public Const VK_Delete As Long = &H2E
    Public Const VK_Divide As Long = &H6F
    Public Const VK_Down As Long = &H28
    Public Const VK_E As Long = &H45
    Public Const VK_End As Long = &H23
    Public Const VK_Enter As Long = &HD
    Public Const VK_Escape As Long = &H1B
    Public Const VK_Execute As Long = &H2B
    Public Const VK_F As Long = &H46
    Public Const VK_F1 As Long = &H70
    Public Const VK_F10 As Long = &H79
    Public Const VK_F11 As Long = &H7A
    Public Const VK_F12 As Long = &H7B
    Public Const VK_F13 As Long = &H7C
    Public Const VK_F14 As Long = &H7D
    Public Const VK_F15 As Long = &H7E
    Public Const VK_F16 As Long = &H7F
    Public Const VK_F2 As Long = &H71
    Public Const VK_F3 As Long = &H72
    Public Const VK_F4 As Long = &H73
    Public Const VK_F5 As Long = &H74
    Public Const VK_F6 As Long = &H75
    Public Const VK_F7 As Long = &H76
    Public Const VK_F8 As Long = &H77
    Public Const VK_F9 As Long = &H78
    Public Const VK_G As Long = &H47
    Public Const VK_H As Long = &H48
    Public Const VK_Help As Long = &H2F
    Public Const VK_Home As Long = &H24
    Public Const VK_I As Long = &H49
    Public Const VK_Insert As Long = &H2D
    Public Const VK_J As Long = &H4A
    Public Const VK_K As Long = &H4B
    Public Const VK_L As Long = &H4C
    Public Const VK_Lbutton As Long = &H0
    Public Const VK_Left As Long = &H25
    Public Const VK_LeftButton As Long = &H1
    Public Const VK_M As Long = &H4D
    Public Const VK_Mbutton As Long = &H0
    Public Const VK_Menu As Long = &H12
    Public Const VK_MiddleButton As Long = &H4
    Public Const VK_Multiply As Long = &H6A
    Public Const VK_N As Long = &H4E
    Public Const VK_Next As Long = &H22
    Public Const VK_Numlock As Long = &H90
    Public Const VK_NumPad0 As Long = &H60
    Public Const VK_NumPad1 As Long = &H61
    Public Const VK_NumPad2 As Long = &H62
    Public Const VK_NumPad3 As Long = &H63
    Public Const VK_NumPad4 As Long = &H64
    Public Const VK_NumPad5 As Long = &H65
    Public Const VK_NumPad6 As Long = &H66
    Public Const VK_NumPad7 As Long = &H67
    Public Const VK_NumPad8 As Long = &H68
    Public Const VK_NumPad9 As Long = &H69
    Public Const VK_O As Long = &H4F
    Public Const VK_P As Long = &H50
    Public Const VK_PageDown As Long = &H22
    Public Const VK_PageUp As Long = &H21
    Public Const VK_Pause As Long = &H13
    Public Const VK_Print As Long = &H2A
    Public Const VK_PrintScreen As Long = &H2C
    Public Const VK_Prior As Long = &H21
    Public Const VK_Q As Long = &H51
    Public Const VK_R As Long = &H52
    Public Const VK_Rbutton As Long = &H2
    Public Const VK_Return As Long = &HD
    Public Const VK_Right As Long = &H27
    Public Const VK_RightButton As Long = &H2
    Public Const VK_S As Long = &H53
    Public Const VK_Scroll As Long = &H0
    Public Const VK_ScrollLock As Long = &H91
    Public Const VK_Select As Long = &H29
    Public Const VK_Separator As Long = &H6C
    Public Const VK_Shift As Long = &H10
    Public Const VK_Snapshot As Long = &H2C
    Public Const VK_Space As Long = &H20
    Public Const VK_Subtract As Long = &H6D
    Public Const VK_T As Long = &H54
    Public Const VK_Tab As Long = &H9
    Public Const VK_U As Long = &H55
    Public Const VK_Up As Long = &H26
    Public Const VK_V As Long = &H56
    Public Const VK_W As Long = &H57
    Public Const VK_X As Long = &H58
    Public Const VK_Y As Long = &H59
    Public Const VK_Z As Long = &H5A

    ' Keydown state constants
    Public Const KDS_None As Long = &H0
    Public Const KDS_Shift As Long = &H1
    Public Const KDS_Ctrl As Long = &H2
    Public Const KDS_ShiftCtrl As Long = &H3
    Public Const KDS_Alt As Long = &H4
    Public Const KDS_AltShift As Long = &H5
    Public Const KDS_AltCtrl As Long = &H6
    Public Const KDS_ShiftAltCtrl As Long = &H7


    '-----------------------------------------------------------------------
    Public Const VT_SWP_NoZOrder As Long = &H4
    Public Const VTM_Accelerator As Long = &H6004
    ''' <summary>
    ''' Codes from &amp;H6000 up are above SAM_User, so SendMsg raises them as user events.
    ''' VTM_Create, VTM_Enable, VTM_KeyDown/KeyUp and the click codes reuse low numbers and are
    ''' native events. The key codes and the clicks from &amp;H202 to &amp;H206 are never forwarded,
    ''' but VTM_MiddleDoubleClick (&amp;H207) lies just past the mouse range.
    ''' </summary>
    Public Const VTM_Base As Long = &H6000
    Public Const VTM_Click As Long = &H6001
    Public Const VTM_ControlCreate As Long = &H6006
    Public Const VTM_Create As Long = &H81
    Public Const VTM_CreateComplete As Long = &H6008
    Public Const VTM_Destroy As Long = &H6002
    Public Const VTM_Enable As Long = &HA
    Public Const VTM_KeyDown As Long = &H100
    Public Const VTM_KeyUp As Long = &H101
    Public Const VTM_LeftClick As Long = &H202
    Public Const VTM_LeftDoubleClick As Long = &H203
    Public Const VTM_MenuSelect As Long = &H6007 ' ' // Post Message code
    Public Const VTM_MiddleClick As Long = &H206
    Public Const VTM_MiddleDoubleClick As Long = &H207
    ''' <summary>
    ''' Shares &amp;H6007 with VTM_MenuSelect, so a handler sees the same number for both.
    ''' </summary>
    Public Const VTM_OutlineCornerClick As Long = &H6007
    Public Const VTM_Populate As Long = &H6003
    Public Const VTM_RightClick As Long = &H204
    Public Const VTM_RightDoubleClick As Long = &H205

    '-----------------------------------------------------------------------
    Public Const WAIT_SysModalOff As Long = 5
    Public Const WAIT_SysModalOn As Long = 4
    Public Const WAIT_TempOff As Long = 3
    Public Const WAIT_TempOn As Long = 2

    ' Window flags (visible window flags)
    Public Const WF_80x87 As Long = &H400
    Public Const WF_CPU286 As Long = &H2
    Public Const WF_CPU386 As Long = &H4
    Public Const WF_CPU486 As Long = &H8
    Public Const WF_DisplayOnly As Long = &H10
    Public Const WF_EnableWhenNotNull As Long = &H10000
    Public Const WF_Enhanced As Long = &H20
    Public Const WF_FitPath As Long = &H8
    Public Const WF_NoClear As Long = &H2
    Public Const WF_NoClearEditFlag As Long = &H4
    Public Const WF_Paging As Long = &H800
    Public Const WF_Pmode As Long = &H1
    Public Const WF_Required As Long = &H1
    Public Const WF_Standard As Long = &H10
    Public Const WF_WLO As Long = &H8000

    ' Menu flags (visible window flags)
    Public Const MF_BYPOSITION As Long = &H400
    Public Const MF_BYCOMMAND As Long = &H0
    Public Const MF_Separator As Long = &H800          ' 0x0800 /* Separator */ 
    Public Const MF_POPUP As Long = &H10               ' 0x00000010 /* popup */ 
    Public Const MF_STRING As Long = &H0               ' 0x00000000 
    Public Const MF_GRAYED As Long = &H1               ' 0x00000001 
    Public Const MF_Disable As Long = &H2              ' 0x00000002 
    Public Const MF_BITMAP As Long = &H4               ' 0x00000004 
    Public Const MF_Check As Long = &H8                ' 0x00000008 
    Public Const MF_MENUBARBREAK As Long = &H20        ' 0x00000020 
    Public Const MF_MENUBREAK As Long = &H40           ' 0x00000040 
    Public Const MF_HILITE As Long = &H80              ' 0x00000080 
    Public Const MF_RIGHTJUSTIFY As Long = &H4000      ' 0x00004000 
    Public Const MF_DEFAULT As Long = &H1000           ' 0x00001000 

    'Standard caption constants
    Public Const CAPTION_ErrorHandler As String = "Visual Toolchest"

    'Cursor shape constant
    Public Const CURSOR_Window As Long = &H1
    Public Const CURSOR_DragDrop As Long = &H2
    Public Const CURSOR_DisableDrop As Long = &H3
    Public Const CURSOR_Arrow As Long = &H1
    Public Const CURSOR_Cross As Long = &H2
    Public Const CURSOR_IBeam As Long = &H3
    Public Const CURSOR_Icon As Long = &H4
    Public Const CURSOR_Size As Long = &H5
    Public Const CURSOR_SizeNESW As Long = &H6
    Public Const CURSOR_SizeNS As Long = &H7
    Public Const CURSOR_SizeNWSE As Long = &H8
    Public Const CURSOR_SizeWE As Long = &H9
    Public Const CURSOR_UpArrow As Long = &HA
    Public Const CURSOR_Wait As Long = &HB

    '-----------------------------------------------------------------------
    ' VT DLL name constant
    Public Const VT_DLLName As String = "SalWindows3.dll"


    'Enumerated String Constants: Get System Metrics
    Public Const SM_XScreen As Long = 0
    Public Const SM_YScreen As Long = 1
    Public Const SM_XVScroll As Long = 2
    Public Const SM_YHScroll As Long = 3
    Public Const SM_YCaption As Long = 4
    Public Const SM_XBorder As Long = 5
    Public Const SM_YBorder As Long = 6
    Public Const SM_XDlgFrame As Long = 7
    Public Const SM_YDlgFrame As Long = 8
    Public Const SM_YVThumb As Long = 9
    Public Const SM_XHThumb As Long = 10
    Public Const SM_XIcon As Long = 11
    Public Const SM_YIcon As Long = 12
    Public Const SM_XCursor As Long = 13
    Public Const SM_YCursor As Long = 14
    Public Const SM_YMenu As Long = 15
    Public Const SM_XFullScreen As Long = 16
    Public Const SM_YFullScreen As Long = 17
    Public Const SM_YKanjiWindow As Long = 18
    Public Const SM_MousePresent As Long = 19
    Public Const SM_YVScroll As Long = 20
    Public Const SM_XHScroll As Long = 21
    Public Const SM_Debug As Long = 22
    Public Const SM_SwapButton As Long = 23
    Public Const SM_XMin As Long = 28
    Public Const SM_YMin As Long = 29
    Public Const SM_XSize As Long = 30
    Public Const SM_YSize As Long = 31
    Public Const SM_XFrame As Long = 32
    Public Const SM_YFrame As Long = 33
    Public Const SM_XMinTrack As Long = 34
    Public Const SM_YMinTrack As Long = 35
    Public Const SM_XDoubleClick As Long = 36
    Public Const SM_YDoubleClick As Long = 37
    Public Const SM_XIconSpacing As Long = 38
    Public Const SM_YIconSpacing As Long = 39
    Public Const SM_MenuDropAlignment As Long = 40
    Public Const SM_PenWindows As Long = 41
    Public Const SM_DBCSEnabled As Long = 42

    ' ListView Extra messages
    Public Const LVIS_Focused As Long = &H1
    Public Const LVIS_Selected As Long = &H2
    Public Const LVIS_Cut As Long = &H4                ' 4 
    Public Const LVIS_DropHilited As Long = &H8        ' 8 
    Public Const LVIS_StateImageMask As Long = &HF000  ' 0xF000 

    'Enumerated String Constants: Comctl32 List View SortitemsEx
    Public Const LVSORT_Ascending As Long = 0
    Public Const LVSORT_Descending As Long = 1

    'MouseEvent constants that are recognized by the SendMsg utility
    Public Const MK_LBUTTON As Long = &H1
    Public Const MK_RBUTTON As Long = &H2
    Public Const MK_SHIFT As Long = &H4
    Public Const MK_CONTROL As Long = &H8
    Public Const MK_MBUTTON As Long = &H10
    Public Const MK_XBUTTON1 As Long = &H20
    Public Const MK_XBUTTON2 As Long = &H40
#End Region

    ''' <summary>
    ''' The window that started the current drag. SetDragSource sets it, GetDragSource reads it, and
    ''' in this class only DragDropDone clears it.
    ''' </summary>
    Friend Shared dragSource As ISalWindow
    ''' <summary>
    ''' The coordinates given to SetDragSource. DragDropStart sends the same X and Y as wParam and
    ''' lParam of SAM_DragStart.
    ''' </summary>
    Private Shared dragSourceX As Long
    Private Shared dragSourceY As Long
    ''' <summary>
    ''' Set by SetDropSite and read by GetDropSite. DragDropDone leaves it and its coordinates as
    ''' they are, so they keep describing the last drop site after a drag ends.
    ''' </summary>
    Private Shared dropSite As ISalWindow
    Private Shared dropSiteX As Long
    Private Shared dropSiteY As Long
    ''' <summary>
    ''' Starts True. SetDragDropEnabled can turn it off, but SetDragSource and DragDropDone both set
    ''' it back to True, so a disable lasts only until the next drag starts or finishes.
    ''' </summary>
    Private Shared dragAndDropEnabled As Boolean = True
    ''' <summary>
    ''' Starts False. SetDragSource and DragDropDone both reset it to False, so a stop request
    ''' applies only to the drag in progress.
    ''' </summary>
    Private Shared dragAndDropStopped As Boolean = False

    ' Auto drag and drop support
    Friend Shared autoDragSource As ISalWindow
    ''' <summary>
    ''' The paths from the last FileDrop data that InitializeDragAction saw. It is overwritten only
    ''' when a drag carries FileDrop data, so between such drags it keeps the earlier paths.
    ''' </summary>
    Friend Shared dragFiles() As String

    ''' <summary>
    ''' A DispatcherTimer created this way ticks on the dispatcher of the thread that created it.
    ''' For this shared field that is the thread that first touched the class, so HandleTimer runs
    ''' there.
    ''' </summary>
    Friend Shared autoDragTimer As New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Runs once, before the class is first used. Stop leaves the timer idle until
    ''' StartAutoDragTimer. The five-second interval is how long a control waits before HandleTimer
    ''' starts its drag. Attaching the handler only here means repeated Start calls never add a
    ''' second handler.
    ''' </summary>
    Shared Sub New()

        autoDragTimer.Stop()
        autoDragTimer.Interval = New TimeSpan(0, 0, 5)
        AddHandler autoDragTimer.Tick, AddressOf HandleTimer

    End Sub


#Region "Public shared methods"
    ''' <summary>
    ''' Backing field of LastWinMsg. SendMsg and SendClassMessage overwrite it before raising each
    ''' event. After a handler sends a nested message, it holds the inner message's arguments, not
    ''' the outer one's.
    ''' </summary>
    Private Shared _LastWinMsgEventArgs As WindowsMsgEventArgs
    ''' <summary>
    ''' Created once and reused by every PostMsg call. The delegate's signature picks the
    ''' four-argument SendMsg overload from among the overloads.
    ''' </summary>
    Private Shared _SendMsgDelegate As SendMsgDelegate = New SendMsgDelegate(AddressOf SendMsg)
    ' Summary: Holds the last Windows Message event args that has occured.  It is set/get on the 
    ' Application Thread.
    Public Shared Property LastWinMsg() As WindowsMsgEventArgs
        Get
            ' While no message has been recorded, a new args object with message number 0 is
            ' returned, so callers never get Nothing. That object is not stored, so each such read
            ' returns a different instance.
            If _LastWinMsgEventArgs Is Nothing Then
                Return New WindowsMsgEventArgs(0)
            Else
                Return _LastWinMsgEventArgs
            End If

        End Get
        Set(ByVal value As WindowsMsgEventArgs)
            ' Also copies the value into the shared WindowsMsgEventArgs.LastMsg, keeping that
            ' field in step with this property.
            _LastWinMsgEventArgs = value
            WindowsMsgEventArgs.LastMsg = value
        End Set
    End Property

    ' Summary: Primary entry point for a PostMsg call.
    ' Parameters:
    '  Window:  The window to send the message to
    '  MessageNum: The Message to Send.  See the Windows Message Constants
    '  wParam:  First parameter pass to the message (unique to each message)
    '  lParam:  Second parameter passed to the message (unique to each mesage)
    Public Shared Function PostMsg(ByVal Window As ISalWindow, ByVal MessageNum As Long, ByVal wParam As Object, ByVal lParam As Object) As Boolean
        ' PostMsg only queues the message. It returns True once SendMsg is scheduled on the
        ' element's dispatcher, before any handler runs, and the message's own return value is
        ' lost. The message is handled later on that dispatcher's thread, after the work item now
        ' running there finishes.
        If Window Is Nothing Then
            SalTrace.WriteLine("SalWindow", "PostMsg", "Window to PostMsg to is null", TraceLevel.Error)
            Return False
        Else
            ' BeginInvoke passes this array as the delegate's arguments, so the element order must
            ' match SendMsgDelegate's parameters.
            Dim [ParamArray](3) As Object
            [ParamArray](0) = Window
            [ParamArray](1) = MessageNum
            [ParamArray](2) = wParam
            [ParamArray](3) = lParam

            Dim uiElem As System.Windows.UIElement = Nothing

            ' The dispatcher has to come from a UIElement. A SalColumn is not one, so its grid's
            ' dispatcher is used. Any other non-UIElement window is logged and refused with False.
            If TypeOf Window Is System.Windows.UIElement Then
                uiElem = CType(Window, System.Windows.UIElement)
            ElseIf TypeOf Window Is SalColumn Then
                uiElem = CType(Window, SalColumn).m_MySalGrid
            Else
                SalTrace.WriteLine("SalWindow", "PostMsg", "Window to PostMsg is not a Control Type.  PostMsg cannot be implemented.", TraceLevel.Error)
                Return False
            End If
            ' A column whose m_MySalGrid is Nothing reaches this point with no element. The method
            ' then returns False without logging.
            If Not (uiElem Is Nothing) Then
                uiElem.Dispatcher.BeginInvoke(_SendMsgDelegate, [ParamArray])
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ' Summary: Return the appropriate control to use with the messaging functions based on a given container
    ' Parameters:
    '   currentScope: The current scope a window/control which should be used to reference the current window item.
    Public Shared ReadOnly Property WindowItem(ByVal currentScope As ISalWindow) As ISalWindow
        Get
            'if last window isn't set the current scope is always the current window item
            Dim bLastMsgNothing As Boolean
            'if last window isn't a SalWindow current scope is always the current window item
            Dim bLastMsgNotISalWindow As Boolean

            ' lastMsgWindow is set only while SendMsg is delivering to an ISalWindow. When it is
            ' Nothing, no message is in progress and the scope itself is the window item.
            bLastMsgNothing = (Not lastMsgWindow IsNot Nothing)

            If bLastMsgNothing Then
                If currentScope Is Nothing Then
                    Return Nothing
                Else
                    Return currentScope
                End If
            Else ' Last message is set
                'if Current is null there is no window item
                If currentScope Is Nothing Then
                    Return Nothing
                End If

                ' Inside a child grid, only a column whose ParentForm is that grid counts. For any
                ' other scope, any ISalControl whose ParentForm is the scope counts. Example:
                ' while SendMsg delivers to a column of child grid G, WindowItem(G) returns the
                ' column. WindowItem(F) for the surrounding form F returns F whenever the column's
                ' ParentForm is G rather than F.
                If TypeOf (currentScope) Is SalChildGrid Then
                    If TypeOf (lastMsgWindow) Is SalColumn AndAlso lastMsgWindow.ParentForm Is currentScope Then
                        Return lastMsgWindow
                    Else
                        Return currentScope
                    End If
                Else
                    If TypeOf (lastMsgWindow) Is ISalControl AndAlso lastMsgWindow.ParentForm Is currentScope Then
                        Return lastMsgWindow
                    Else
                        Return currentScope
                    End If
                End If
            End If
        End Get
    End Property

    ' Summary: Function form of the WindowItem property.
    Public Shared Function GetWindowItem(ByVal currentScope As ISalWindow) As ISalWindow
        ' Gives the same result as WindowItem, for callers that need a method instead of an
        ' indexed property.
        Return WindowItem(currentScope)
    End Function

    ' Summary: Helper function, used to obtain the parent form of a certain control
    Public Shared Function GetWindowForm(ByVal currentScope As ISalWindow) As ISalWindow
        ' A parent window is its own form, and anything else resolves to its ParentForm.
        ' currentScope must not be Nothing: GetWindowItem then returns Nothing, and reading
        ' ParentForm on that throws NullReferenceException.
        Dim winItem As ISalWindow = GetWindowItem(currentScope)
        If TypeOf winItem Is ISalParentWindow Then
            Return winItem
        Else
            Return winItem.ParentForm
        End If
    End Function

    ' Summary: Primary entry point to send a windows message to a control.
    ' Parameters:
    '  Window:  The window to send the message to
    '  MessageNum: The Message to Send.  See the Windows Message Constants
    Public Shared Function SendMsg(ByVal Window As IMessageable, ByVal MessageNum As Long) As Object
        ' Sends with both parameters zero and with forwarding to the native window allowed.
        Return SendMsg(Window, MessageNum, SalMsgParam.Zero, SalMsgParam.Zero, True)
    End Function

    ' Summary: Primary entry point to send a windows message to a control.
    ' Parameters:
    '  Window:  The window to send the message to
    '  MessageNum: The Message to Send.  See the Windows Message Constants
    '  wParam:  First parameter pass to the message (unique to each message)
    '  lParam:  Second parameter passed to the message (unique to each mesage)
    Public Shared Function SendMsg(ByVal Window As IMessageable, ByVal MessageNum As Long, ByVal wParam As Object, ByVal lParam As Object) As Object
        ' The public overloads always allow forwarding to the native window. Only Friend callers
        ' can pass SendToWindows as False.
        Return SendMsg(Window, MessageNum, wParam, lParam, True)
    End Function

    ''' <summary>
    ''' The core send path runs in this order. It drops sends to closed forms and to toolbars of
    ''' forms whose accessories are disabled, without raising anything. It then marks the target as
    ''' the current message window and raises a native or user event. Unhandled low system messages
    ''' may be forwarded to the native window. Finally the previous message window is restored.
    ''' Handler exceptions are reported and turn into SalMsgParam.Zero, while a SalQuitException
    ''' quits the application.
    ''' </summary>
    Friend Shared Function SendMsg(ByVal Window As IMessageable, ByVal MessageNum As Long, ByVal wParam As Object, ByVal lParam As Object, ByVal SendToWindows As Boolean) As Object
        Dim sWindowName As String = ""
        Dim msgArgs As WindowsMsgEventArgs
        If Window Is Nothing Then
            SalTrace.WriteLine("SalWindow", "SendMsg", "Window to SendMsg to is null", TraceLevel.Error)
            Return SalMsgParam.Zero
        End If

        ' When the window's form has AccessoriesEnabled off, a toolbar, or a control whose direct
        ' ParentControl is a toolbar, gets SalMsgParam.Zero and no event. Only that one parent
        ' level is checked.
        If TypeOf Window Is ISalWindow AndAlso TypeOf (CType(Window, ISalWindow).ParentForm) Is SalManagedForm Then
            Dim formCheck As SalManagedForm = CType(CType(Window, ISalWindow).ParentForm, SalManagedForm)
            If Not formCheck.AccessoriesEnabled Then
                If TypeOf Window Is SalToolbar Then
                    Return SalMsgParam.Zero
                ElseIf TypeOf Window Is IControl AndAlso TypeOf (CType(Window, IControl).ParentControl) Is SalToolbar Then
                    Return SalMsgParam.Zero
                End If
            End If
        End If

        ' Only execute this code if the Window is an ISalWindow.
        If TypeOf Window Is SalManagedForm Then
            If CType(Window, SalManagedForm).IsClosed Then
                Return SalMsgParam.Zero
            End If
        ElseIf TypeOf (Window) Is ISalWindow Then
            'First get the winForm
            Dim winForm As ISalParentWindow
            ' A column's ParentForm can be a child grid. In that case one more ParentForm step
            ' reaches the form that owns the grid, so the closed check runs on a real form.
            If TypeOf (Window) Is ISalGrid Then
                winForm = CType(CType(Window, ISalGrid).ParentForm, ISalParentWindow)
            ElseIf TypeOf Window Is SalColumn Then
                winForm = CType(Window, SalColumn).ParentForm
                If TypeOf (winForm) Is SalChildGrid Then
                    winForm = CType(winForm, ISalWindow).ParentForm
                End If
            Else
                winForm = CType(Window, ISalWindow).ParentForm
            End If
            If Not winForm Is Nothing Then
                ' Every ParentForm reaching this point has to be a SalManagedForm. The cast runs
                ' before the Try block, so an InvalidCastException here is not handled by this
                ' method's Catch.
                If CType(winForm, SalManagedForm).IsClosed Then
                    winForm = Nothing
                    Return SalMsgParam.Zero
                End If
            Else
                Return SalMsgParam.Zero
            End If
        End If

        ' Saving the outer message window lets a nested SendMsg made from a handler put it back
        ' afterwards. WindowItem relies on lastMsgWindow naming the innermost window being
        ' handled. An IMessageable that is not an ISalWindow leaves the field unchanged.
        Dim previousMsgWindow As ISalWindow = Nothing
        If TypeOf (Window) Is ISalWindow Then
            previousMsgWindow = lastMsgWindow
            lastMsgWindow = CType(Window, ISalWindow)
        End If

        Try
            ' CInt narrows the message number. A number outside the Integer range throws
            ' OverflowException here, which the general Catch below turns into a traced error and
            ' SalMsgParam.Zero.
            msgArgs = New WindowsMsgEventArgs(CInt(MessageNum), wParam, lParam)
            LastWinMsg = msgArgs
            ' Which event fires depends only on the number: below SAM_User goes to
            ' FireNativeEvent, anything else to FireUserEvent.
            If NativeVBEvent(MessageNum) Then
                Window.FireNativeEvent(msgArgs)
            Else
                Window.FireUserEvent(msgArgs)
            End If

            ' Low level windows code that passes the message through the
            ' emulation layer and into the native .NET libraries.  The result
            ' is used as the primary return value.
            If IsNothing(msgArgs.ReturnValue) AndAlso MessageNum < WM_USER AndAlso Not (MessageNum >= WM_MOUSEMOVE And MessageNum <= WM_RBUTTONDBLCLK) AndAlso Not (MessageNum >= WM_KEYDOWN And MessageNum <= WM_CHAR) AndAlso SendToWindows Then
                ' Forwarding needs all of these together: no handler set ReturnValue,
                ' SendToWindows is True, the number is below WM_USER, and it lies outside the
                ' mouse (&H200 to &H206) and key (&H100 to &H102) ranges. Example: SAM_Close
                ' (&H10) with no handler result is forwarded, while WM_LBUTTONDOWN (&H201) and
                ' SAM_Click (&H2006) never are.
                Dim wp As Integer = ConvertToLowLevelWindowsParam(wParam)
                Dim lp As Integer = ConvertToLowLevelWindowsParam(lParam)

                ' The native result fills the empty ReturnValue and becomes SendMsg's return
                ' value.
                msgArgs.ReturnValue = DLLPrep.SendMessage(Window.hwnd, CInt(MessageNum), wp, lp)
            End If
        Catch Q As Global.Elmerio.TD.Runtime.Flat.SalQuitException
            ' A handler's quit request ends the application through AppQuit(0). This path returns
            ' True instead of a message result.
            SalManagedForm.AppQuit(0)
            Return True
        Catch ex As Exception
            ' The outer message window is restored before the report is built, and the failing
            ' window's item name is read for it. ProcessException, SignalNetError and the trace
            ' then run in that order.
            If TypeOf Window Is ISalWindow Then
                lastMsgWindow = previousMsgWindow
                CType(Window, ISalWindow).GetItemName(sWindowName)
            End If
            Global.Elmerio.TD.Runtime.Flat.Sal.ProcessException(ex, sWindowName, MessageNum)
            Global.Elmerio.TD.Runtime.Flat.Sal.SignalNetError()
            SalTrace.WriteLine("SalWindows", "SendMsg", GetSendMsgErrorText(Window, MessageNum) & " Exception:  " & ex.Message, TraceLevel.Error)
            Return SalMsgParam.Zero
        End Try
        ' Restores the outer window on the normal path as well. Together with the Catch branch,
        ' this keeps lastMsgWindow balanced across nested sends that return or fail.
        If TypeOf (Window) Is ISalWindow Then
            lastMsgWindow = previousMsgWindow
        End If
        ' Nothing when no handler set a value and the message was not forwarded.
        Return msgArgs.ReturnValue
    End Function

    ''' <summary>
    ''' Raises only the class event, with both parameters zero.
    ''' </summary>
    Public Shared Function SendClassMessage(ByVal Window As IMessageable, ByVal MessageNum As Long) As Object
        Return SendClassMessage(Window, MessageNum, SalMsgParam.Zero, SalMsgParam.Zero)
    End Function

    ''' <summary>
    ''' Discards the ReturnWasNull flag for callers that do not need it.
    ''' </summary>
    Public Shared Function SendClassMessage(ByVal Window As IMessageable, ByVal MessageNum As Long, ByVal wParam As Object, ByVal lParam As Object) As Object
        Dim ReturnWasNull As Boolean = False
        Return SendClassMessage(Window, MessageNum, wParam, lParam, ReturnWasNull)
    End Function

    ''' <summary>
    ''' Unlike SendMsg, this makes none of the closed-form or toolbar checks, leaves lastMsgWindow
    ''' untouched and never forwards to the native window. It only records LastWinMsg and raises
    ''' FireClassEvent. A handler exception is traced, and whatever ReturnValue holds is still
    ''' returned. ReturnWasNull keeps the value the caller passed in.
    ''' </summary>
    Public Shared Function SendClassMessage(ByVal Window As IMessageable, ByVal MessageNum As Long, ByVal wParam As Object, ByVal lParam As Object, ByRef ReturnWasNull As Boolean) As Object
        If Window Is Nothing Then
            SalTrace.WriteLine("SalWindow", "SendClassMessage", "Window to SendClassMessage to is null", TraceLevel.Error)
            Return SalMsgParam.Zero
        End If
        Dim args As WindowsMsgEventArgs = New WindowsMsgEventArgs(CInt(MessageNum), wParam, lParam)
        LastWinMsg = args

        Try
            Window.FireClassEvent(args)
        Catch e As Exception
            SalTrace.WriteLine("SalWindows", "SendClassMessage", GetSendMsgErrorText(Window, MessageNum) & "Exception:  " & e.Message, TraceLevel.Error)
        End Try

        Return args.ReturnValue
    End Function
    '  Convert Mouse arguments to Msg Parameters:  This function generates the wParam in a 
    '  WMMouse Message
    Public Shared Function GetMouseButtonDownMessageWParam(ByVal e As MouseEventArgs) As Long
        ' Starts from the MK_ bit of the pressed button. A button not listed leaves 0.
        Dim wP As Long = 0
        Select Case e.Button
            Case MouseButtons.Left
                wP = MK_LBUTTON
            Case MouseButtons.Right
                wP = MK_RBUTTON
            Case MouseButtons.Middle
                wP = MK_MBUTTON
            Case MouseButtons.XButton1
                wP = MK_XBUTTON1
            Case MouseButtons.XButton2
                wP = MK_XBUTTON2
        End Select

        ' ModifierKeys is compared for equality, so each test matches one exact combination and at
        ' most one of the three adds bits. Control alone adds 8, Shift alone 4, and both together
        ' 12. Example: right button with Shift and Control gives 2 + 12 = 14; with Alt also held
        ' none of the tests match and the result is 2.
        If System.Windows.Forms.Control.ModifierKeys = System.Windows.Forms.Keys.Control Then
            wP += MK_CONTROL
        End If
        If System.Windows.Forms.Control.ModifierKeys = System.Windows.Forms.Keys.Shift Then
            wP += MK_SHIFT
        End If
        If System.Windows.Forms.Control.ModifierKeys = (System.Windows.Forms.Keys.Shift Or System.Windows.Forms.Keys.Control) Then
            wP += (MK_SHIFT + MK_CONTROL)
        End If

        Return wP
    End Function

    ' Generates the wParam of a mouse button up message; the left button is not reported.
    Public Shared Function GetMouseButtonUpMessageWParam(ByVal e As MouseEventArgs) As Long
        ' Apart from the missing left-button case, the modifier handling is the same as in the
        ' button-down version. Example: releasing the left button with Control held returns 8, the
        ' MK_CONTROL bit alone.
        Dim wP As Long = 0

        Select Case e.Button
            Case MouseButtons.Right
                wP = MK_RBUTTON
            Case MouseButtons.Middle
                wP = MK_MBUTTON
            Case MouseButtons.XButton1
                wP = MK_XBUTTON1
            Case MouseButtons.XButton2
                wP = MK_XBUTTON2
        End Select

        If System.Windows.Forms.Control.ModifierKeys = System.Windows.Forms.Keys.Control Then
            wP += MK_CONTROL
        End If
        If System.Windows.Forms.Control.ModifierKeys = System.Windows.Forms.Keys.Shift Then
            wP += MK_SHIFT
        End If
        If System.Windows.Forms.Control.ModifierKeys = (System.Windows.Forms.Keys.Shift Or System.Windows.Forms.Keys.Control) Then
            wP += (MK_SHIFT + MK_CONTROL)
        End If

        Return wP
    End Function
#End Region

#Region "Private Shared Helper Functions"
    ''' <summary>
    ''' The window whose message SendMsg is delivering right now, or Nothing outside a send. Each
    ''' send saves and restores it, so it names the innermost window, and WindowItem reads it.
    ''' </summary>
    Private Shared lastMsgWindow As ISalWindow
    ''' <summary>
    ''' Turns a message parameter into the Integer the native call takes. A string becomes 0, since
    ''' no pointer is passed. A numeric value goes through CInt, a SalDecimal through its Value, and
    ''' any other object is tried as an IMessageable and replaced by its hwnd. Nothing gives 0. A
    ''' number beyond the Integer range throws OverflowException, which SendMsg's Catch handles.
    ''' </summary>
    Private Shared Function ConvertToLowLevelWindowsParam(ByVal Param As Object) As Integer
        If TypeOf Param Is String Then
            Return 0
        ElseIf IsNumeric(Param) Then
            Return CInt(Param)
        ElseIf TypeOf Param Is SalDecimal Then
            Dim myDecimal As SalDecimal = CType(Param, SalDecimal)
            Return Convert.ToInt32(myDecimal.Value)
        ElseIf TypeOf (Param) Is Object Then
            ' An object that is not an IMessageable fails the cast. That exception is caught here
            ' and gives 0.
            Try
                Dim o As IMessageable = CType(Param, IMessageable)
                Return o.hwnd
            Catch ex As Exception
                Return 0
            End Try
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' The worker thread YieldEnable created last. Starting a new one replaces the reference, so a
    ''' later stop request reaches only the newest thread.
    ''' </summary>
    Private Shared SalThread As System.Threading.Thread

    ' Summary: Determine if the Visual Basic development environment is using a
    ' native VB event instead of a Sal Event
    Private Shared Function NativeVBEvent(ByVal MessageNum As Long) As Boolean
        ' Any number below SAM_User (&H4000) counts as native. Example: SAM_Click (&H2006) is a
        ' native event, while SAM_User + 5 is a user event.
        Dim native As Boolean = False
        If MessageNum < SAM_User Then
            native = True
        ElseIf MessageNum = SAM_Close Or MessageNum = SAM_Timer Then
            native = True
        Else
            native = False
        End If
        Return native
    End Function


#Region "Application Functions, Classes, and properties"

    ' Summary: Shows a retry prompt for known recoverable errors.
    Public Shared Function VisErrorRecovery(ByVal recoverableErrorCaption As String) As Long
        ' The caption is compared in upper case against five fixed error names, and only those
        ' show the Retry/Cancel box. Cancel gives ACTION_Abort and Retry ACTION_Retry. Any other
        ' caption falls through and returns 0, the default of the Long result. A Nothing caption
        ' makes ToUpper throw NullReferenceException, a SystemException, which is answered with
        ' ACTION_Abort.
        Try

            If (recoverableErrorCaption.ToUpper = "DISK FULL" Or _
                recoverableErrorCaption.ToUpper = "DISK NOT READY" Or _
                recoverableErrorCaption.ToUpper = "OUT OF MEMORY" Or _
                recoverableErrorCaption.ToUpper = "OUT OF STRING SPACE" Or _
                recoverableErrorCaption.ToUpper = "OUT OF STACK SPACE") Then
                Dim answer As Integer = CInt(MsgBox("An error has occured in your application", MsgBoxStyle.RetryCancel, recoverableErrorCaption))

                If answer = MsgBoxResult.Cancel Then
                    Return ACTION_Abort
                ElseIf answer = MsgBoxResult.Retry Then
                    Return ACTION_Retry
                End If
            End If

        Catch se As System.SystemException
            Return ACTION_Abort
        End Try
    End Function

    ''' <summary>
    ''' Only the keys listed are supported; any other code returns -1. NumLock, Caps Lock and Scroll
    ''' Lock test bit 1 of GetKeyState, the toggle bit KS_LockOn names. All other keys test bit
    ''' &amp;H80, the pressed bit KS_Down names. A supported key that is up or off falls out of the
    ''' Select and returns 0.
    ''' </summary>
    Public Shared Function VisGetKeyState(ByVal lngVirtualKey As Long) As Long
        Select Case lngVirtualKey
            Case VK_Numlock
                ' The results differ by key. NumLock and Caps Lock give 1, Scroll Lock its own
                ' code &H91, and Shift, Control and Alt the Windows Forms Keys modifier values
                ' (&H10000, &H20000, &H40000). Every other key gives its own VK code.
                If (1 And DLLPrep.GetKeyState(VK_Numlock)) = 1 Then
                    Return 1
                End If
            Case VK_Capital
                If (1 And DLLPrep.GetKeyState(VK_Capital)) = 1 Then
                    Return 1
                End If
            Case VK_ScrollLock
                If (1 And DLLPrep.GetKeyState(VK_ScrollLock)) = 1 Then
                    Return VK_ScrollLock
                End If
            Case VK_Shift
                If (128 And DLLPrep.GetKeyState(VK_Shift)) = 128 Then
                    Return System.Windows.Forms.Keys.Shift
                End If
            Case VK_Control
                If (128 And DLLPrep.GetKeyState(VK_Control)) = 128 Then
                    Return System.Windows.Forms.Keys.Control
                End If
            Case VK_Alt
                If (128 And DLLPrep.GetKeyState(VK_Alt)) = 128 Then
                    Return System.Windows.Forms.Keys.Alt
                End If
            Case VK_Return
                If (128 And DLLPrep.GetKeyState(VK_Return)) = 128 Then
                    Return VK_Return
                End If
            Case VK_Escape
                If (128 And DLLPrep.GetKeyState(VK_Escape)) = 128 Then
                    Return VK_Escape
                End If
            Case VK_Tab
                If (128 And DLLPrep.GetKeyState(VK_Tab)) = 128 Then
                    Return VK_Tab
                End If
            Case VK_F1
                If (128 And DLLPrep.GetKeyState(VK_F1)) = 128 Then
                    Return VK_F1
                End If
            Case VK_F2
                If (128 And DLLPrep.GetKeyState(VK_F2)) = 128 Then
                    Return VK_F2
                End If
            Case VK_F7
                If (128 And DLLPrep.GetKeyState(VK_F7)) = 128 Then
                    Return VK_F7
                End If
            Case VK_F11
                If (128 And DLLPrep.GetKeyState(VK_F11)) = 128 Then
                    Return VK_F11
                End If
            Case VK_F12
                If (128 And DLLPrep.GetKeyState(VK_F12)) = 128 Then
                    Return VK_F12
                End If
            Case VK_Add
                If (128 And DLLPrep.GetKeyState(VK_Add)) = 128 Then
                    Return VK_Add
                End If
            Case VK_Subtract
                If (128 And DLLPrep.GetKeyState(VK_Subtract)) = 128 Then
                    Return VK_Subtract
                End If
            Case VK_Delete
                If (128 And DLLPrep.GetKeyState(VK_Delete)) = 128 Then
                    Return VK_Delete
                End If
            Case VK_Backspace
                If (128 And DLLPrep.GetKeyState(VK_Backspace)) = 128 Then
                    Return VK_Backspace
                End If
            Case VK_Insert
                If (128 And DLLPrep.GetKeyState(VK_Insert)) = 128 Then
                    Return VK_Insert
                End If
            Case VK_Left
                If (128 And DLLPrep.GetKeyState(VK_Left)) = 128 Then
                    Return VK_Left
                End If
            Case VK_Right
                If (128 And DLLPrep.GetKeyState(VK_Right)) = 128 Then
                    Return VK_Right
                End If
            Case VK_End
                If (128 And DLLPrep.GetKeyState(VK_End)) = 128 Then
                    Return VK_End
                End If
            Case VK_PageDown
                If (128 And DLLPrep.GetKeyState(VK_PageDown)) = 128 Then
                    Return VK_PageDown
                End If
            Case VK_PageUp
                If (128 And DLLPrep.GetKeyState(VK_PageUp)) = 128 Then
                    Return VK_PageUp
                End If
            Case VK_S
                If (128 And DLLPrep.GetKeyState(VK_S)) = 128 Then
                    Return VK_S
                End If
            Case VK_P
                If (128 And DLLPrep.GetKeyState(VK_P)) = 128 Then
                    Return VK_P
                End If
            Case Else
                Return -1
        End Select

    End Function

    ' Summary:  Retrieve system metrics
    ' Parameters
    '  nIndex The system metric to set, must be one of the SM_ values
    Public Shared Function VisGetSystemMetrics(ByVal nIndex As Long) As Long
        ' nIndex is narrowed with CInt and passed on unchanged, so it should be one of the SM_
        ' indexes.
        Return DLLPrep.GetSystemMetrics(CInt(nIndex))
    End Function

#End Region

#Region "Drag and Drop Helper Functions"
    ''' <summary>
    ''' Starting a drag also resets both flags, so a SetDragDropEnabled(False) or
    ''' SetDragDropStopped(True) from an earlier drag never carries over.
    ''' </summary>
    Friend Shared Sub SetDragSource(ByVal src As ISalWindow, ByVal xpos As Long, ByVal ypos As Long)
        ' The source is stored both locally in the SalWindow namespace 
        '    and shared with the drop site so that we can effectively 
        '    implement GetAcceptFiles...
        dragSource = src
        dragSourceX = xpos
        dragSourceY = ypos
        SalWindows.dragAndDropEnabled = True
        SalWindows.dragAndDropStopped = False
    End Sub

    ''' <summary>
    ''' Returns the values last given to SetDragSource. After DragDropDone, src is Nothing but xpos
    ''' and ypos still hold the old coordinates.
    ''' </summary>
    Public Shared Sub GetDragSource(ByRef src As ISalWindow, ByRef xpos As Long, ByRef ypos As Long)
        src = dragSource
        xpos = dragSourceX
        ypos = dragSourceY
    End Sub

    Public Shared Function GetDragSource() As ISalWindow
        Return SalWindows.dragSource
    End Function

    ''' <summary>
    ''' Records where the data is being dropped. GetDropSite hands these values back unchanged.
    ''' </summary>
    Friend Shared Sub SetDropSite(ByVal site As ISalWindow, ByVal xpos As Long, ByVal ypos As Long)
        dropSite = site
        dropSiteX = xpos
        dropSiteY = ypos
    End Sub

    ''' <summary>
    ''' Returns the last values given to SetDropSite, whether or not a drag is still in progress.
    ''' </summary>
    Public Shared Sub GetDropSite(ByRef site As ISalWindow, ByRef xpos As Long, ByRef ypos As Long)
        site = dropSite
        xpos = dropSiteX
        ypos = dropSiteY
    End Sub
    ''' <summary>
    ''' True unless SetDragDropEnabled(False) was called after the last SetDragSource or
    ''' DragDropDone.
    ''' </summary>
    Public Shared Function GetDragDropEnabled() As Boolean
        Return dragAndDropEnabled
    End Function

    ''' <summary>
    ''' The setting lasts only until SetDragSource or DragDropDone sets the flag back to True.
    ''' </summary>
    Public Shared Sub SetDragDropEnabled(ByVal val As Boolean)
        dragAndDropEnabled = val
    End Sub

    ''' <summary>
    ''' src must implement ISalDragDrop, IMessageable and IControl for the three casts here to
    ''' succeed. The drag value is read first, so changes a SAM_DragStart handler makes to it are
    ''' not part of the dragged data.
    ''' </summary>
    Public Shared Sub DragDropStart(ByVal src As ISalWindow, ByVal X As Long, ByVal Y As Long)
        Dim dataToDrag As Object = CType(src, ISalDragDrop).GetDragDropValue
        ' For classic Sal compatibility purposes:  If value is null, drag an empty string
        If dataToDrag Is Nothing Then dataToDrag = String.Empty

        ' The source is recorded before SAM_DragStart is sent, so the handler can already read it
        ' with GetDragSource.
        SetDragSource(src, X, Y)
        SendMsg(CType(src, IMessageable), SAM_DragStart, X, Y)

        ' All drag effects are offered. Which one applies is decided at the drop site, for example
        ' by InitializeDragAction.
        CType(src, IControl).DoDragDrop(dataToDrag, System.Windows.DragDropEffects.All)
    End Sub
    ''' <summary>
    ''' Uses 0,0 as the source coordinates. HandleTimer starts auto drags through this overload.
    ''' </summary>
    Public Shared Sub DragDropStart(ByVal src As ISalWindow)
        DragDropStart(src, 0, 0)
    End Sub
    ''' <summary>
    ''' Resets to False at the next SetDragSource or DragDropDone.
    ''' </summary>
    Public Shared Sub SetDragDropStopped(ByVal val As Boolean)
        dragAndDropStopped = val
    End Sub
    Public Shared Function GetDragDropStopped() As Boolean
        Return dragAndDropStopped
    End Function
    ''' <summary>
    ''' Ends a drag by resetting both flags and clearing dragSource. The drop site, autoDragSource
    ''' and dragFiles are left as they were.
    ''' </summary>
    Public Shared Sub DragDropDone()
        dragAndDropEnabled = True
        dragAndDropStopped = False
        dragSource = Nothing
    End Sub

    ''' <summary>
    ''' FileDrop data is first copied into dragFiles. When mustBeString is set, data that offers a
    ''' byte array or bitmap but no string form is refused with DragDropEffects.None. Otherwise the
    ''' effect is set only while the left button is held.
    ''' </summary>
    Public Shared Sub InitializeDragAction(ByVal arg As DragEventArgs, ByVal mustBeString As Boolean)
        ' Invoked during dragenter and dragover to do the query 
        ' whether the given data will be accepted by the drop site
        If arg.Data.GetDataPresent("FileDrop") Then
            dragFiles = CType(arg.Data.GetData("FileDrop"), String())
        End If
        ' Both GetDataPresent checks run, because Or does not short-circuit. The refusal applies
        ' only when no string can be obtained from the data.
        If mustBeString AndAlso (arg.Data.GetDataPresent("System.Byte[]") Or arg.Data.GetDataPresent("System.Drawing.Bitmap")) AndAlso Not (arg.Data.GetData(GetType(String)) IsNot Nothing) Then
            arg.Effect = System.Windows.DragDropEffects.None
        Else
            ' KeyState bit 1 is the left mouse button and bit 8 the Control key. Left plus Control
            ' gives Copy, and left alone gives Move. With the left button up, Effect keeps
            ' whatever value it already had.
            If (arg.KeyState And 1) <> 0 Then
                If (arg.KeyState And 8) <> 0 Then
                    arg.Effect = System.Windows.DragDropEffects.Copy
                Else
                    arg.Effect = System.Windows.DragDropEffects.Move
                End If
            End If
        End If
    End Sub

    ' Summary: Function used by the system timer to start dragging when a custom control is dragged for 5 seconds.
    Public Shared Sub HandleTimer(ByVal source As Object, ByVal args As EventArgs)

        ' Stopping first makes each StartAutoDragTimer call produce at most one tick.
        autoDragTimer.Stop()

        If Not autoDragSource Is Nothing Then
            Try
                ' Any exception from starting the drag is swallowed, and autoDragSource is cleared
                ' either way.
                DragDropStart(autoDragSource)
            Catch e As Exception
            End Try
            autoDragSource = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Cancels a pending auto drag, so HandleTimer will not fire for the control that was waiting.
    ''' </summary>
    Friend Shared Sub ClearAutoDragTimer()
        autoDragTimer.Stop()
        autoDragSource = Nothing
    End Sub

    ''' <summary>
    ''' Calling this again before the tick replaces the control that will be dragged, and the timer
    ''' keeps running.
    ''' </summary>
    Friend Shared Sub StartAutoDragTimer(ByVal control As ISalWindow)

        autoDragSource = control
        autoDragTimer.Start()
    End Sub

#End Region

    ''' <summary>
    ''' The menu is placed at the mouse pointer over hostControl, which must be a UIElement for the
    ''' cast to succeed. True is returned as soon as IsOpen is set.
    ''' </summary>
    Public Shared Function TrackPopupMenuHelper(ByVal hostControl As ISalWindow, ByVal newMenu As SalContextMenu, ByVal flags As Long, ByVal xPos As Long, ByVal yPos As Long) As Boolean

        newMenu.Placement = System.Windows.Controls.Primitives.PlacementMode.Mouse
        newMenu.PlacementTarget = CType(hostControl, System.Windows.UIElement)
        newMenu.IsOpen = True
        Return True
    End Function

#Region "Windows Messaging Helper Functions"

    ''' <summary>
    ''' Builds the trace text for a failed send. An exception while reading the item name is caught,
    ''' so building the text does not throw.
    ''' </summary>
    Friend Shared Function GetSendMsgErrorText(ByVal Window As IMessageable, ByVal MessageNum As Long) As String
        Dim SendMsgStr As String
        Dim winName As String = String.Empty
        Try
            If TypeOf Window Is ISalWindow Then
                CType(Window, ISalWindow).GetItemName(winName)
                SendMsgStr = "Sent to Window: " & winName
            Else
                SendMsgStr = "Sent to non-ISalWindow"
            End If
        Catch ex As Exception
            SendMsgStr = "Sent from non-ISalWindow"
        End Try
        Return "Exception sending message.  Message:  " & GetMessageName(MessageNum) & "  " & SendMsgStr
    End Function

    ' Returns the name of a known message, or the message number as text.
    Friend Shared Function GetMessageName(ByVal MessageNum As Long) As String
        ' Only the core SAM_ messages have names here. Every other number comes back in decimal.
        ' Example: SAM_DragDrop (&H2032) returns "8242" and SAM_User + 1 returns "16385".
        ' SAM_TblDoDetails shares its value with SAM_RowSetContext and so returns
        ' "SAM_RowSetContext".
        Select Case MessageNum
            Case SAM_Activate
                Return "SAM_Activate"
            Case SAM_AnyEdit
                Return "SAM_AnyEdit"
            Case SAM_AppExit
                Return "SAM_AppExit"
            Case SAM_AppStartup
                Return "SAM_AppStartup"
            Case SAM_CaptionDoubleClick
                Return "SAM_CaptionDoubleClick"
            Case SAM_Click
                Return "SAM_Click"
            Case SAM_Close
                Return "SAM_Close"
            Case SAM_Create
                Return "SAM_Create"
            Case SAM_CreateComplete
                Return "SAM_CreateComplete"
            Case SAM_ColumnSelectClick
                Return "SAM_ColumnSelectClick"
            Case SAM_ContextMenu
                Return "SAM_ContextMenu"
            Case SAM_CornerClick
                Return "SAM_CornerClick"
            Case SAM_CornerDoubleClick
                Return "SAM_CornerDoubleClick"
            Case SAM_CountRows
                Return "SAM_CountRows"
            Case SAM_Destroy
                Return "SAM_Destroy"
            Case SAM_DoubleClick
                Return "SAM_DoubleClick"
            Case SAM_DropDown
                Return "SAM_DropDown"
            Case SAM_DropFiles
                Return "SAM_DropFiles"
            Case SAM_EndCellTab
                Return "SAM_EndCellTab"
            Case SAM_FieldEdit
                Return "SAM_FieldEdit"
            Case SAM_FetchDone
                Return "SAM_FetchDone"
            Case SAM_FetchRow
                Return "SAM_FetchRow"
            Case SAM_FetchRowDone
                Return "SAM_FetchRowDone"
            Case SAM_Help
                Return "SAM_Help"
            Case SAM_KillFocus
                Return "SAM_KillFocus"
            Case SAM_Print
                Return "SAM_Print"
            Case SAM_ReportStart
                Return "SAM_ReportStart"
            Case SAM_ReportFetchInit
                Return "SAM_ReportFetchInit"
            Case SAM_ReportFetchNext
                Return "SAM_ReportFetchNext"
            Case SAM_ReportFinish
                Return "SAM_ReportFinish"
            Case SAM_RowHeaderClick
                Return "SAM_RowHeaderClick"
            Case SAM_RowHeaderDoubleClick
                Return "SAM_RowHeaderDoubleClick"
            Case SAM_RowValidate
                Return "SAM_RowValidate"
            Case SAM_RowSetContext
                Return "SAM_RowSetContext"
            Case SAM_ScrollBar
                Return "SAM_ScrollBar"
            Case SAM_SetFocus
                Return "SAM_SetFocus"
            Case SAM_SqlError
                Return "SAM_SqlError"
            Case SAM_Timer
                Return "SAM_Timer"
            Case SAM_User
                Return "SAM_User"
            Case SAM_Validate
                Return "SAM_Validate"
            Case Else
                Return MessageNum.ToString
        End Select
    End Function

    'GET PROPERTY accepts a collection of properties and looks inside the collections for a property of
    'the name that is passed by the caller.  If it finds the property it returns the value of the property.
    'An error occured and a proper property was not found inside the collection.  The function returns
    'false.
    Public Shared Function GetSalProperty(ByRef colProperties As SalPropertyCollection, ByVal strPropName As String, ByRef strPropValue As String) As Boolean
        ' Returns True at the first property whose Name equals strPropName under =, which follows
        ' the project's Option Compare setting. If no property matches, or colProperties is
        ' Nothing, strPropValue is left untouched and False is returned. An exception during the
        ' walk is traced and also gives False.
        GetSalProperty = False
        Try
            'Loop through the property list and find the property.
            If Not colProperties Is Nothing Then
                Dim salProp As SalProperty
                For Each salProp In colProperties
                    If salProp.Name = strPropName Then
                        strPropValue = salProp.Value
                        Return True
                    End If
                Next
            End If

        Catch e As Exception
            SalTrace.WriteLine("SalWindow", "WindowGetProperty - Helper Function", "Error in looking up property:  " & e.Message, TraceLevel.Error)
        End Try
    End Function

    ' Returns the first popup menu style found in the flags.
    Friend Shared Function GetPopupMenuStyle(ByVal flags As Long) As Long
        ' The tests run in a fixed order, and only the first one that matches counts. Examples:
        ' &H4008 (context menu plus right align) returns &H4000, &H8 returns TPM_RightAlign, and
        ' &H2 returns TPM_RightButton. &H1 passes the left-button test because its &H2 bit is
        ' clear, and returns TPM_LeftButton, which is 0.
        If (flags And TPM_ContextMenu) = TPM_ContextMenu Then
            Return TPM_ContextMenu
        ElseIf (flags And TPM_CursorX) = TPM_CursorX Then
            Return TPM_CursorX
        ElseIf (flags And TPM_CursorY) = TPM_CursorY Then
            Return TPM_CursorY
        ElseIf (flags And TPM_CenterAlign) = TPM_CenterAlign Then
            Return TPM_CenterAlign
        ElseIf flags = TPM_LeftAlign Then
            Return TPM_LeftAlign
        ElseIf (flags And TPM_RightAlign) = TPM_RightAlign Then
            Return TPM_RightAlign
        ElseIf (flags And TPM_RightButton) = TPM_LeftButton Then
            Return TPM_LeftButton
        ElseIf (flags And TPM_RightButton) = TPM_RightButton Then
            Return TPM_RightButton
        Else
            Return 0
        End If
    End Function

#End Region

#Region "Private shared helper functions"
    ' Summary: Converts a Sal color value to a .NET color.
    Public Shared Function SalColorToDotNetColor(ByVal salColor As Long, ByVal salColorIndex As Long) As System.Drawing.Color
        ' Each named Sal color maps to a fixed .NET color, and the special high values map to
        ' SystemColors. Anything else is unpacked with red in bits 0-7, green in 8-15 and blue in
        ' 16-23. Example: &HFF8040 is not a named value, so it gives red &H40, green &H80 and blue
        ' &HFF, which is FromArgb(64, 128, 255).
        Dim returnColor As System.Drawing.Color
        Dim red, green, blue As Integer
        Select Case salColor
            Case COLOR_Black
                returnColor = System.Drawing.Color.Black
            Case COLOR_Red
                returnColor = System.Drawing.Color.Red
            Case COLOR_Green
                returnColor = System.Drawing.Color.LawnGreen
            Case COLOR_Yellow
                returnColor = System.Drawing.Color.Yellow
            Case COLOR_Maize
                returnColor = System.Drawing.Color.FromArgb(255, 255, 128)
            Case COLOR_Blue
                returnColor = System.Drawing.Color.Blue
            Case COLOR_Magenta
                returnColor = System.Drawing.Color.Magenta
            Case COLOR_Cyan
                returnColor = System.Drawing.Color.Cyan
            Case COLOR_White
                returnColor = System.Drawing.Color.White
            Case COLOR_Teal
                returnColor = System.Drawing.Color.Teal
            Case COLOR_Gray
                returnColor = System.Drawing.Color.Gray
            Case COLOR_DarkGray
                returnColor = System.Drawing.Color.DarkGray
            Case COLOR_LightGray
                returnColor = System.Drawing.Color.LightGray
            Case COLOR_Sky
                returnColor = System.Drawing.Color.PaleTurquoise
            Case COLOR_DarkAqua
                returnColor = System.Drawing.Color.LightSeaGreen
            Case COLOR_Marigold
                returnColor = System.Drawing.Color.Coral
            Case COLOR_Salmon
                returnColor = System.Drawing.Color.Salmon
            Case COLOR_LightGreen
                returnColor = System.Drawing.Color.LightGreen
            Case COLOR_DarkGreen
                returnColor = System.Drawing.Color.Green
            Case COLOR_Chartreuse
                returnColor = System.Drawing.Color.Olive
            Case COLOR_Jade
                returnColor = System.Drawing.Color.DarkSlateGray
            Case COLOR_DarkRed
                returnColor = System.Drawing.Color.DarkRed
            Case COLOR_Burgundy
                returnColor = System.Drawing.Color.Maroon
            Case COLOR_LightAqua
                returnColor = System.Drawing.Color.PaleTurquoise
            Case COLOR_LightPeriwinkle
                returnColor = System.Drawing.Color.LightSteelBlue
            Case COLOR_Periwinkle
                returnColor = System.Drawing.Color.MediumSlateBlue
            Case COLOR_DarkBlue
                returnColor = System.Drawing.Color.DarkBlue
            Case COLOR_MidnightBlue
                returnColor = System.Drawing.Color.MidnightBlue
            Case COLOR_RoyalBlue
                returnColor = System.Drawing.Color.RoyalBlue
            Case COLOR_Orchid
                returnColor = System.Drawing.Color.Orchid
            Case COLOR_Purple
                returnColor = System.Drawing.Color.Purple
            Case COLOR_Charcoal
                returnColor = System.Drawing.Color.FromArgb(64, 64, 64)
            Case COLOR_3DFace
                returnColor = System.Drawing.SystemColors.Control
            Case COLOR_3DShadow
                returnColor = System.Drawing.SystemColors.ControlDark
            Case COLOR_3DHighlight
                returnColor = System.Drawing.SystemColors.ControlLight
            Case COLOR_SysWindowFrame
                returnColor = System.Drawing.SystemColors.WindowFrame
            ' COLOR_None sets nothing, so the result stays at the structure's default,
            ' Color.Empty.
            Case COLOR_None
            Case COLOR_SysWindowText
                returnColor = System.Drawing.SystemColors.WindowText
            Case COLOR_SysWindow
                returnColor = System.Drawing.SystemColors.Window
            Case COLOR_Default
                ' COLOR_Default depends on the slot: the text slot gives WindowText and the window
                ' slot gives Window. Any other index leaves Color.Empty.
                If salColorIndex = COLOR_IndexWindowText Then
                    returnColor = System.Drawing.SystemColors.WindowText
                ElseIf salColorIndex = COLOR_IndexWindow Then
                    returnColor = System.Drawing.SystemColors.Window
                End If
            Case Else
                ' CInt throws OverflowException for a Long above the Integer range. Bits above the
                ' third byte are masked away, so only the low 24 bits decide the color.
                red = CInt(salColor) And 255
                green = (CInt(salColor) >> 8) And 255
                blue = (CInt(salColor) >> 16) And 255
                returnColor = System.Drawing.Color.FromArgb(red, green, blue)
        End Select
        Return returnColor
    End Function

    ' Summary: Converts a .NET color to a Sal color value.
    Public Shared Function DotNetColorToSalColor(ByVal dotNetColor As System.Drawing.Color, ByVal salColorIndex As Long) As Long
        ' Matching is by Color.Name. A known color's name is its color name, while an unnamed ARGB
        ' color's name is its hex ARGB text. So Color.Gray returns COLOR_Gray, but an unnamed
        ' FromArgb(128, 128, 128) with the same components packs to &H808080, which is
        ' COLOR_DarkGray. FromArgb(255, 0, 0) misses the Red case but packs to &HFF, which is
        ' COLOR_Red anyway.
        Dim colorName As String = dotNetColor.Name
        Select Case colorName
            Case System.Drawing.Color.Black.Name
                Return COLOR_Black
            Case System.Drawing.Color.Red.Name
                Return COLOR_Red
            Case System.Drawing.Color.LawnGreen.Name
                Return COLOR_Green
            Case System.Drawing.Color.Yellow.Name
                Return COLOR_Yellow
            ' The Name of a color built with FromArgb is its hex ARGB text. This case therefore
            ' matches any unnamed color with full alpha and these exact components.
            Case System.Drawing.Color.FromArgb(255, 255, 128).Name
                Return COLOR_Maize
            Case System.Drawing.Color.Blue.Name
                Return COLOR_Blue
            Case System.Drawing.Color.Magenta.Name
                Return COLOR_Magenta
            Case System.Drawing.Color.Cyan.Name
                Return COLOR_Cyan
            Case System.Drawing.Color.White.Name
                Return COLOR_White
            Case System.Drawing.Color.Teal.Name
                Return COLOR_Teal
            Case System.Drawing.Color.Gray.Name
                Return COLOR_Gray
            Case System.Drawing.Color.DarkGray.Name
                Return COLOR_DarkGray
            Case System.Drawing.Color.LightGray.Name
                Return COLOR_LightGray
            Case System.Drawing.Color.PaleTurquoise.Name
                Return COLOR_Sky
            Case System.Drawing.Color.LightSeaGreen.Name
                Return COLOR_DarkAqua
            Case System.Drawing.Color.Coral.Name
                Return COLOR_Marigold
            Case System.Drawing.Color.Salmon.Name
                Return COLOR_Salmon
            Case System.Drawing.Color.LightGreen.Name
                Return COLOR_LightGreen
            Case System.Drawing.Color.Green.Name
                Return COLOR_DarkGreen
            Case System.Drawing.Color.Olive.Name
                Return COLOR_Chartreuse
            Case System.Drawing.Color.DarkSlateGray.Name
                Return COLOR_Jade
            Case System.Drawing.Color.DarkRed.Name
                Return COLOR_DarkRed
            Case System.Drawing.Color.Maroon.Name
                Return COLOR_Burgundy
            Case System.Drawing.Color.PaleTurquoise.Name
                Return COLOR_LightAqua
            Case System.Drawing.Color.LightSteelBlue.Name
                Return COLOR_LightPeriwinkle
            Case System.Drawing.Color.MediumSlateBlue.Name
                Return COLOR_Periwinkle
            Case System.Drawing.Color.DarkBlue.Name
                Return COLOR_DarkBlue
            Case System.Drawing.Color.MidnightBlue.Name
                Return COLOR_MidnightBlue
            Case System.Drawing.Color.RoyalBlue.Name
                Return COLOR_RoyalBlue
            Case System.Drawing.Color.Orchid.Name
                Return COLOR_Orchid
            Case System.Drawing.Color.Purple.Name
                Return COLOR_Purple
            Case System.Drawing.Color.FromArgb(64, 64, 64).Name
                Return COLOR_Charcoal
            Case System.Drawing.SystemColors.Control.Name
                Return COLOR_3DFace
            Case System.Drawing.SystemColors.ControlDark.Name
                Return COLOR_3DShadow
            Case System.Drawing.SystemColors.ControlLight.Name
                Return COLOR_3DHighlight
            Case System.Drawing.SystemColors.WindowFrame.Name
                Return COLOR_SysWindowFrame
            Case System.Drawing.SystemColors.WindowText.Name
                ' The system text color becomes 0 when asked for the text slot and
                ' COLOR_SysWindowText otherwise. The window color works the same way with the
                ' window slot.
                If salColorIndex = COLOR_IndexWindowText Then
                    Return 0
                Else
                    Return COLOR_SysWindowText
                End If
            Case System.Drawing.SystemColors.Window.Name
                If salColorIndex = COLOR_IndexWindow Then
                    Return 0
                Else
                    Return COLOR_SysWindow
                End If
            Case System.Drawing.SystemColors.WindowText.Name
                Return COLOR_IndexWindowText
            Case System.Drawing.SystemColors.Window.Name
                Return COLOR_IndexWindow
            Case Else
                ' Alpha is dropped and the bytes are packed back as red, green << 8 and blue <<
                ' 16, so the result is between 0 and &HFFFFFF. Example: FromArgb(64, 128, 255)
                ' packs to &HFF8040, the reverse of the SalColorToDotNetColor example.
                Dim red As Long = dotNetColor.R
                Dim green As Long = CLng(dotNetColor.G) << 8
                Dim blue As Long = CLng(dotNetColor.B) << 16
                Return red Or green Or blue
        End Select
    End Function

    ' Summary: Converts form units to pixels for the form or toolbar that holds the control.
    Public Shared Function FormUnitsToPixels(ByVal formUnits As Decimal, ByVal bVertical As Boolean, ByVal control As Object) As Long
        ' Uses the form or toolbar that FindFormOrToolbar finds above control, which must be a
        ' Form or a ToolBar for the casts below. With the System font a form unit is 96 pixels
        ' vertically and 80 horizontally, rounded down. Any other font is scaled by
        ' SizeUtil.GetPixelCoord from the container's Font.
        If control Is Nothing Then
            SalTrace.WriteLine("SalWindow", "FormUnitsToPixels", "Parent Window is null", TraceLevel.Error)
            Return 0
        Else
            Dim fontName As String = Nothing
            Dim container As IControl = Form.FindFormOrToolbar(control)
            If TypeOf container Is Form Then
                Dim containerForm As Form = CType(container, Form)
                fontName = CType(containerForm, System.Windows.Controls.Control).FontFamily.Source
            Else
                Dim containerToolbar As ToolBar = CType(container, ToolBar)
                fontName = containerToolbar.FontFamily.Source
            End If
            ' Decimal.Floor rounds down, toward negative infinity. Example: 1.5 units horizontally
            ' gives 120 pixels, 0.99 units vertically gives Floor(95.04) = 95, and -0.01 units
            ' horizontally gives Floor(-0.8) = -1.
            If fontName = "System" Then
                If bVertical Then
                    Return Convert.ToInt64(Decimal.Floor(formUnits * 96L))
                Else
                    Return Convert.ToInt64(Decimal.Floor(formUnits * 80L))
                End If
            Else
                Return Global.Elmerio.TD.Common.SizeUtil.GetPixelCoord(formUnits, container.Font, bVertical)
            End If
        End If
    End Function

    ' Summary: Converts form units to pixels for the given form.
    Public Shared Function FormUnitsToPixels(ByVal formUnits As Decimal, ByVal bVertical As Boolean, ByVal parentWindow As Form) As Long
        ' Same scale as the overload above, except that an MDI frame (SalMDI) always uses the
        ' fixed 96 and 80 pixel scale, whatever its font.
        If parentWindow Is Nothing Then
            SalTrace.WriteLine("SalWindow", "FormUnitsToPixels", "Parent Window is null", TraceLevel.Error)
            Return 0
        Else
            Dim fontName As String = CType(parentWindow, System.Windows.Controls.Control).FontFamily.Source
            If fontName = "System" OrElse TypeOf parentWindow Is SalMDI Then
                If bVertical Then
                    Return Convert.ToInt64(Decimal.Floor(formUnits * 96L))
                Else
                    Return Convert.ToInt64(Decimal.Floor(formUnits * 80L))
                End If
            Else
                Return Global.Elmerio.TD.Common.SizeUtil.GetPixelCoord(formUnits, parentWindow.Font, bVertical)
            End If
        End If
    End Function

    ' Summary: Converts pixels to form units for the form or toolbar that holds the control.
    Public Shared Function PixelsToFormUnits(ByVal numPixels As Long, ByVal bVertical As Boolean, ByVal control As Object) As Decimal
        ' The inverse of FormUnitsToPixels for the same container. With the System font, pixels
        ' are divided as Double by 96 or 80 and converted to Decimal, with no rounding down. A
        ' Nothing control is logged and gives Decimal.Zero.
        If control Is Nothing Then
            SalTrace.WriteLine("SalWindow", "PixelsToFormUnits", "Parent Window is null", TraceLevel.Error)
            Return Decimal.Zero
        Else
            Dim fontName As String = Nothing
            Dim container As IControl = Form.FindFormOrToolbar(control)
            If TypeOf container Is Form Then
                Dim containerForm As Form = CType(container, Form)
                fontName = CType(containerForm, System.Windows.Controls.Control).FontFamily.Source
            Else
                Dim containerToolbar As ToolBar = CType(container, ToolBar)
                fontName = containerToolbar.FontFamily.Source
            End If
            ' Example: 100 horizontal pixels give 1.25 units, which converts back to 100 exactly.
            ' 95 vertical pixels give 0.989583333333333 after the Double-to-Decimal conversion
            ' keeps 15 significant digits, and FormUnitsToPixels turns that back into 94.
            If fontName = "System" Then
                If bVertical Then
                    Return CDec(numPixels / 96)
                Else
                    Return CDec(numPixels / 80)
                End If
            Else
                Return Global.Elmerio.TD.Common.SizeUtil.GetInchCoord(CInt(numPixels), container.Font, bVertical)
            End If
        End If
    End Function

    ' Summary: Converts pixels to form units for the given form.
    Public Shared Function PixelsToFormUnits(ByVal numPixels As Long, ByVal bVertical As Boolean, ByVal parentWindow As Form) As Decimal
        ' Same conversion for a given form. As in the matching FormUnitsToPixels overload, an MDI
        ' frame always uses the fixed 96 and 80 pixel scale.
        If parentWindow Is Nothing Then
            SalTrace.WriteLine("SalWindow", "PixelsToFormUnits", "Parent Window is null", TraceLevel.Error)
            Return Decimal.Zero
        Else
            Dim fontName As String = CType(parentWindow, System.Windows.Controls.Control).FontFamily.Source
            If fontName = "System" OrElse TypeOf parentWindow Is SalMDI Then
                If bVertical Then
                    Return CDec(numPixels / 96)
                Else
                    Return CDec(numPixels / 80)
                End If
            Else
                Return Global.Elmerio.TD.Common.SizeUtil.GetInchCoord(CInt(numPixels), parentWindow.Font, bVertical)
            End If
        End If
    End Function

    ' Summary: Builds the Sal font enhancement flags from the font styles.
    Public Shared Function FontGet(ByVal IsBold As Boolean, ByVal IsItalic As Boolean, ByVal IsStrikeOut As Boolean, ByVal IsUnderline As Boolean) As Long
        ' Example: bold and underline give &H8 Or &H4 = &HC. No styles gives 0, which is
        ' FONT_EnhNormal. FONT_EnhDefault is never set here.
        Dim flags As Long
        If IsBold Then flags = flags Or FONT_EnhBold
        If IsItalic Then flags = flags Or FONT_EnhItalic
        If IsStrikeOut Then flags = flags Or FONT_EnhStrikeOut
        If IsUnderline Then flags = flags Or FONT_EnhUnderline
        Return flags
    End Function

    ' Summary: Creates a font from a name, a size and Sal font enhancement flags.
    Public Shared Function FontSet(ByVal FontName As String, ByVal Size As Single, ByVal EnhancementFlags As Long) As System.Drawing.Font
        ' The reverse of FontGet. Only the four style bits are read, so other bits such as
        ' FONT_EnhDefault (&H1) are ignored. An ArgumentException from the Font constructor, for
        ' example for a size of zero or less, gives Nothing, and callers must check for it.
        Dim fontSize As Single = Size
        Dim style As System.Drawing.FontStyle
        If (EnhancementFlags And FONT_EnhBold) <> 0 Then style = style Or System.Drawing.FontStyle.Bold
        If (EnhancementFlags And FONT_EnhItalic) <> 0 Then style = style Or System.Drawing.FontStyle.Italic
        If (EnhancementFlags And FONT_EnhStrikeOut) <> 0 Then style = style Or System.Drawing.FontStyle.Strikeout
        If (EnhancementFlags And FONT_EnhUnderline) <> 0 Then style = style Or System.Drawing.FontStyle.Underline
        Try
            Return New System.Drawing.Font(FontName, fontSize, style)
        Catch ex As ArgumentException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike ColorFromRGB, this returns the .NET ARGB integer: alpha in the top byte, red in bits
    ''' 16-23 and blue in the low byte, sign-extended into a Long. Example: (255, 255, 0, 0) gives
    ''' &amp;HFFFF0000 as an Integer, which is -65536. A part outside 0-255 makes FromArgb throw
    ''' ArgumentException.
    ''' </summary>
    Friend Shared Function ColorValueFromARGB(ByVal Alpha As Long, ByVal Red As Long, ByVal Green As Long, ByVal Blue As Long) As Long
        Return System.Drawing.Color.FromArgb(CInt(Alpha), CInt(Red), CInt(Green), CInt(Blue)).ToArgb()
    End Function

    ''' <summary>
    ''' True for every named COLOR_ value, including the system and special ones. DlgChooseColor
    ''' uses this to decide whether to keep a packed RGB value or store the .NET ARGB value instead.
    ''' </summary>
    Friend Shared Function IsKnownRGBColor(ByVal colorValue As Long) As Boolean
        Select Case colorValue
            Case COLOR_3DFace, COLOR_3DHighlight, COLOR_3DShadow, COLOR_Black, COLOR_Blue, COLOR_Burgundy, _
                 COLOR_Charcoal, COLOR_Chartreuse, COLOR_Cyan, COLOR_DarkAqua, COLOR_DarkBlue, COLOR_DarkGray, _
                 COLOR_DarkGreen, COLOR_DarkRed, COLOR_Default, COLOR_Gray, COLOR_Green, COLOR_Jade, _
                 COLOR_LightAqua, COLOR_LightGray, COLOR_LightGreen, COLOR_LightPeriwinkle, COLOR_Magenta, _
                 COLOR_Maize, COLOR_Marigold, COLOR_MidnightBlue, COLOR_None, COLOR_Orchid, COLOR_Periwinkle, _
                 COLOR_Purple, COLOR_Red, COLOR_RoyalBlue, COLOR_Salmon, COLOR_Sky, COLOR_SysWindow, _
                 COLOR_SysWindowFrame, COLOR_SysWindowText, COLOR_Teal, COLOR_White, COLOR_Yellow
                Return True
            Case Else
                Return False
        End Select
    End Function

    ' Summary: Sets the column and statement properties of an object to their empty values.
    Friend Shared Sub ResetNullMembers(ByVal targetObj As Object)
        ' Walks the public properties and, by exact property type, assigns the matching
        ' EmptyColumn or EmptyQuery value. Properties of derived or other types are left alone. A
        ' read-only property of one of these types makes SetValue throw, which ends the loop at
        ' that point: later properties are not reset, and the failure is traced only at Info
        ' level.
        Try
            Dim props As System.Reflection.PropertyInfo() = targetObj.GetType().GetProperties()
            For i As Integer = 0 To props.GetUpperBound(0)
                Dim propType As Type = props(i).PropertyType
                ' Is compares type identity, so a property declared as a subclass of one of these
                ' types does not match.
                If propType Is GetType(SalColumnString) Then
                    props(i).SetValue(targetObj, SalColumnString.EmptyColumn, Nothing)
                ElseIf propType Is GetType(SalColumnLong) Then
                    props(i).SetValue(targetObj, SalColumnLong.EmptyColumn, Nothing)
                ElseIf propType Is GetType(SalColumnDecimal) Then
                    props(i).SetValue(targetObj, SalColumnDecimal.EmptyColumn, Nothing)
                ElseIf propType Is GetType(SalColumnDate) Then
                    props(i).SetValue(targetObj, SalColumnDate.EmptyColumn, Nothing)
                ElseIf propType Is GetType(SalColumnBinary) Then
                    props(i).SetValue(targetObj, SalColumnBinary.EmptyColumn, Nothing)
                ElseIf propType Is GetType(Global.Elmerio.TD.Runtime.Database.SqlStatement) Then
                    props(i).SetValue(targetObj, Global.Elmerio.TD.Runtime.Database.SqlStatement.EmptyQuery, Nothing)
                End If
            Next
        Catch ex As Exception
            SalTrace.WriteLine("SalWindows", "ResetNullMembers", ex.Message, TraceLevel.Info)
        End Try
    End Sub

    ''' <summary>
    ''' Returns exactly one name, with a leading space and asterisk. The ElseIf chain stops at the
    ''' first test that matches, and the WS_TILED test matches every input because WS_TILED is zero.
    ''' Example: WS_CHILD Or WS_VISIBLE gives " *WS_CHILD", and 0 gives " *WS_TILED".
    ''' </summary>
    Friend Shared Function GetVisWinSetStyle(ByVal nstyles As Long) As String
        GetVisWinSetStyle = String.Empty
        'Windows Style Constants
        If (nstyles And WS_CHILD) = WS_CHILD Then
            GetVisWinSetStyle &= " *WS_CHILD"
        ElseIf (nstyles And WS_CHILD) = WS_CHILD Then
            GetVisWinSetStyle &= " *WS_CHILDWINDOW"
        ElseIf (nstyles And WS_CLIPCHILDREN) = WS_CLIPCHILDREN Then
            GetVisWinSetStyle &= " *WS_CLIPCHILDREN"
        ElseIf (nstyles And WS_CLIPSIBLINGS) = WS_CLIPSIBLINGS Then
            GetVisWinSetStyle &= " *WS_CLIPSIBLINGS"
        ElseIf (nstyles And WS_EX_ACCEPTFILES) = WS_EX_ACCEPTFILES Then
            GetVisWinSetStyle &= " *WS_EX_ACCEPTFILES"
        ElseIf (nstyles And WS_EX_DLGMODALFRAME) = WS_EX_DLGMODALFRAME Then
            GetVisWinSetStyle &= " *WS_EX_DLGMODALFRAME"
        ElseIf (nstyles And WS_EX_NOPARENTNOTIFY) = WS_EX_NOPARENTNOTIFY Then
            GetVisWinSetStyle &= " *WS_EX_NOPARENTNOTIFY"
        ElseIf (nstyles And WS_GROUP) = WS_GROUP Then
            GetVisWinSetStyle &= " *WS_GROUP"
        ElseIf (nstyles And WS_HSCROLL) = WS_HSCROLL Then
            GetVisWinSetStyle &= " *WS_HSCROLL"
        ElseIf (nstyles And WS_VSCROLL) = WS_VSCROLL Then
            GetVisWinSetStyle &= " *WS_VSCROLL"
        ElseIf (nstyles And WS_ICONIC) = WS_ICONIC Then
            GetVisWinSetStyle &= " *WS_ICONIC"
        ElseIf (nstyles And WS_MINIMIZE) = WS_MINIMIZE Then
            GetVisWinSetStyle &= " *WS_MINIMIZE"
        ElseIf (nstyles And WS_MINIMIZE) = WS_MINIMIZE Then
            GetVisWinSetStyle &= " *WS_MINIMIZE"
        ElseIf (nstyles And WS_CAPTION) = WS_CAPTION Then
            GetVisWinSetStyle &= " *WS_CAPTION"
        ElseIf (nstyles And WS_OVERLAPPEDWINDOW) = WS_OVERLAPPEDWINDOW Then
            GetVisWinSetStyle &= " *WS_OVERLAPPEDWINDOW"
        ElseIf (nstyles And WS_SYSMENU) = WS_SYSMENU Then
            GetVisWinSetStyle &= " *WS_SYSMENU"
        ElseIf (nstyles And WS_THICKFRAME) = WS_THICKFRAME Then
            GetVisWinSetStyle &= " *WS_THICKFRAME"
        ElseIf (nstyles And WS_MINIMIZEBOX) = WS_MINIMIZEBOX Then
            GetVisWinSetStyle &= " *WS_MINIMIZEBOX"
        ElseIf (nstyles And WS_MAXIMIZEBOX) = WS_MAXIMIZEBOX Then
            GetVisWinSetStyle &= " *WS_MAXIMIZEBOX"
        ElseIf (nstyles And WS_POPUP) = WS_POPUP Then
            GetVisWinSetStyle &= " *WS_POPUP"
        ElseIf (nstyles And WS_POPUPWINDOW) = WS_POPUPWINDOW Then
            GetVisWinSetStyle &= " *WS_POPUPWINDOW"
        ElseIf (nstyles And WS_BORDER) = WS_SYSMENU Then
            GetVisWinSetStyle &= " *WS_SYSMENU"
        ElseIf (nstyles And WS_BORDER) = WS_BORDER Then
            GetVisWinSetStyle &= " *WS_BORDER"
        ElseIf (nstyles And WS_SIZEBOX) = WS_SIZEBOX Then
            GetVisWinSetStyle &= " *WS_SIZEBOX"
        ElseIf (nstyles And WS_TABSTOP) = WS_TABSTOP Then
            GetVisWinSetStyle &= " *WS_TABSTOP"
        ElseIf (nstyles And WS_THICKFRAME) = WS_THICKFRAME Then
            GetVisWinSetStyle &= " *WS_THICKFRAME"
        ElseIf (nstyles And WS_TILEDWINDOW) = WS_TILEDWINDOW Then
            GetVisWinSetStyle &= " *WS_TILEDWINDOW"
        ElseIf (nstyles And WS_VSCROLL) = WS_VSCROLL Then
            GetVisWinSetStyle &= " *WS_VSCROLL"
            ' Edit Box Style Constants
        ElseIf (nstyles And ES_AUTOHSCROLL) = ES_AUTOHSCROLL Then
            GetVisWinSetStyle &= " *ES_AUTOHSCROLL"
        ElseIf (nstyles And ES_MULTILINE) = ES_MULTILINE Then
            GetVisWinSetStyle &= " *ES_MULTILINE"
        ElseIf (nstyles And ES_READONLY) = ES_READONLY Then
            GetVisWinSetStyle &= " *ES_READONLY"
        ElseIf (nstyles And ES_WANTRETURN) = ES_WANTRETURN Then
            GetVisWinSetStyle &= " *ES_WANTRETURN"
        ElseIf (nstyles And ES_OEMCONVERT) = ES_OEMCONVERT Then
            GetVisWinSetStyle &= " *ES_OEMCONVERT"
        ElseIf (nstyles And ES_AUTOVSCROLL) = ES_AUTOVSCROLL Then
            GetVisWinSetStyle &= " *ES_AUTOVSCROLL"
        ElseIf (nstyles And ES_PASSWORD) = ES_PASSWORD Then
            GetVisWinSetStyle &= " *ES_PASSWORD"
        ElseIf (nstyles And ES_LOWERCASE) = ES_LOWERCASE Then
            GetVisWinSetStyle &= " *ES_LOWERCASE"
        ElseIf (nstyles And WS_EX_TOPMOST) = WS_EX_TOPMOST Then
            GetVisWinSetStyle &= " *WS_EX_TOPMOST"
        ElseIf (nstyles And ES_UPPERCASE) = ES_UPPERCASE Then
            GetVisWinSetStyle &= " *ES_UPPERCASE"
        ElseIf (nstyles And ES_RIGHT) = ES_RIGHT Then
            GetVisWinSetStyle &= " *ES_RIGHT"
        ElseIf (nstyles And ES_CENTER) = ES_CENTER Then
            GetVisWinSetStyle &= " *ES_CENTER"
        ElseIf (nstyles And WS_TILED) = WS_TILED Then
            GetVisWinSetStyle &= " *WS_TILED"
        ElseIf (nstyles And ES_LEFT) = ES_LEFT Then
            GetVisWinSetStyle &= " *ES_LEFT"
        ElseIf (nstyles And WS_OVERLAPPED) = WS_OVERLAPPED Then
            GetVisWinSetStyle &= " *WS_OVERLAPPED"
        End If
    End Function

    ' Summary:  This function should be used to wrap a SalForm,SalToolbar, SalControl calls to .FindForm(). 
    Public Shared Function FindParentForm(ByVal control As IControl) As ISalParentWindow
        ' Returns Nothing when FindForm does. A form that is not an ISalParentWindow makes the
        ' cast throw InvalidCastException.
        Return CType(control.FindForm, ISalParentWindow)
    End Function
#End Region

#Region "File and Other Dialogs"
    Public Shared Function DlgOpenFile(ByVal objWindow As ISalWindow, ByVal strDlgTitle As String _
     , ByVal strFilters As StringArray, ByVal intFilters As Long, ByRef intIndex As SalLong _
     , ByRef strFile As String, ByRef strPath As String) As Boolean

        ' The dialog is seeded from strPath. An existing folder becomes the initial directory, and
        ' an existing file is split into its folder and file name. Otherwise the current directory
        ' is used and strFile becomes the proposed name. intFilters 0 makes the Substring call
        ' below throw, so the method returns False without showing a dialog.
        Dim fVariable As New OpenFileDialog
        Dim Filters As String = String.Empty

        Try
            ' strPath is ByRef and is rewritten to the folder here. The caller's variable changes
            ' even if the user later cancels.
            If strPath <> String.Empty Then
                Dim dir As New IO.DirectoryInfo(strPath)
                If dir.Exists = True Then
                    fVariable.InitialDirectory = dir.FullName
                Else
                    Dim finf As New IO.FileInfo(strPath)
                    If finf.Exists = True Then
                        ' The folder is rebuilt by rejoining every backslash-separated part except
                        ' the last. Example: C:\Data\a.txt splits into C:, Data and a.txt. The
                        ' loop produces C:\, appending Data gives C:\Data, and a.txt becomes the
                        ' proposed file name.
                        Dim finfElements As String() = Split(finf.FullName, "\")
                        Dim upperBound As Integer = finfElements.GetUpperBound(0)
                        strPath = String.Empty
                        For i As Integer = 0 To upperBound - 2
                            strPath = strPath & finfElements(i) & "\"
                        Next
                        strPath = strPath & finfElements(upperBound - 1)
                        dir = New IO.DirectoryInfo(strPath)
                        If dir.Exists = True Then
                            fVariable.InitialDirectory = dir.FullName
                            fVariable.FileName = finfElements(upperBound)
                        End If
                    End If
                End If

            End If
            'if no initial directory was set, use the current directory
            If fVariable.InitialDirectory = String.Empty Then fVariable.InitialDirectory = System.Environment.CurrentDirectory()

            ' strFile is used only when the path did not already supply a file name.
            If fVariable.FileName = String.Empty Then fVariable.FileName = strFile

            ' Joins the first intFilters entries with "|", so entries must come as description and
            ' pattern pairs. Example: Text, *.txt, All, *.* with intFilters 4 becomes
            ' "Text|*.txt|All|*.*" after the trailing bar is cut off.
            For i As Integer = 0 To CInt(intFilters) - 1
                Filters = Filters & strFilters(i) & "|"
            Next
            Filters = Filters.Substring(0, Filters.Length - 1)
            fVariable.Filter = Filters
            fVariable.RestoreDirectory = True
            fVariable.Title = strDlgTitle

            Dim dlgResult As Boolean

            ' Both branches show the dialog without an owner window. objWindow only decides which
            ' ShowDialog overload is called.
            If (objWindow Is Nothing) Then
                dlgResult = (fVariable.ShowDialog = DialogResult.OK)
            Else
                dlgResult = (fVariable.ShowDialog(CType(Nothing, System.Windows.Window)) = DialogResult.OK)
            End If

            ' On OK, strPath gets the chosen file's full path and strFile its name only. intIndex
            ' gets FilterIndex, which counts filter pairs from 1.
            If dlgResult Then
                Dim newFile As IO.FileInfo = New IO.FileInfo(fVariable.FileName)
                intIndex.Value = fVariable.FilterIndex
                strPath = newFile.FullName
                strFile = newFile.Name
            End If
            Return dlgResult

        Catch ex As Exception
            SalTrace.WriteLine("SalWindow", "DlgOpenFile", "Exception:  " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' intIndex is converted to SalLong for the call and back afterwards. The conversion back runs
    ''' on every outcome, so the caller's variable is rewritten even when the dialog is cancelled.
    ''' </summary>
    Public Shared Function DlgOpenFile(ByVal objWindow As ISalWindow, ByVal strDlgTitle As String _
      , ByVal strFilters As SalArray(Of String), ByVal intFilters As Long, ByRef intIndex As SalDecimal _
      , ByRef strFile As String, ByRef strPath As String) As Boolean
        Dim intermediateIndex As SalLong = intIndex.ToSalLong
        Dim returnVal As Boolean = DlgOpenFile(objWindow, strDlgTitle, strFilters, intFilters, intermediateIndex, strFile, strPath)
        intIndex = intermediateIndex.ToSalDecimal
        Return returnVal
    End Function
    ''' <summary>
    ''' Same steps as the StringArray overload, but the filters are read from a SalArray(Of String).
    ''' </summary>
    Public Shared Function DlgOpenFile(ByVal objWindow As ISalWindow, ByVal strDlgTitle As String _
        , ByVal strFilters As SalArray(Of String), ByVal intFilters As Long, ByRef intIndex As SalLong _
        , ByRef strFile As String, ByRef strPath As String) As Boolean

        Dim fVariable As New OpenFileDialog
        Dim Filters As String = String.Empty

        Try
            If strPath <> String.Empty Then
                Dim dir As New IO.DirectoryInfo(strPath)
                If dir.Exists = True Then
                    fVariable.InitialDirectory = dir.FullName
                Else
                    Dim finf As New IO.FileInfo(strPath)
                    If finf.Exists = True Then
                        Dim finfElements As String() = Split(finf.FullName, "\")
                        Dim upperBound As Integer = finfElements.GetUpperBound(0)
                        strPath = String.Empty
                        For i As Integer = 0 To upperBound - 2
                            strPath = strPath & finfElements(i) & "\"
                        Next
                        strPath = strPath & finfElements(upperBound - 1)
                        dir = New IO.DirectoryInfo(strPath)
                        If dir.Exists = True Then
                            fVariable.InitialDirectory = dir.FullName
                            fVariable.FileName = finfElements(upperBound)
                        End If
                    End If
                End If

            End If
            'if no initial directory was set, use the current directory
            If fVariable.InitialDirectory = String.Empty Then fVariable.InitialDirectory = System.Environment.CurrentDirectory()

            If fVariable.FileName = String.Empty Then fVariable.FileName = strFile

            For i As Integer = 0 To CInt(intFilters) - 1
                Filters = Filters & strFilters(i) & "|"
            Next
            Filters = Filters.Substring(0, Filters.Length - 1)
            fVariable.Filter = Filters
            fVariable.RestoreDirectory = True
            fVariable.Title = strDlgTitle

            Dim dlgResult As Boolean

            If (objWindow Is Nothing) Then
                dlgResult = (fVariable.ShowDialog = DialogResult.OK)
            Else
                dlgResult = (fVariable.ShowDialog(CType(Nothing, System.Windows.Window)) = DialogResult.OK)
            End If

            If dlgResult Then
                Dim newFile As IO.FileInfo = New IO.FileInfo(fVariable.FileName)
                intIndex.Value = fVariable.FilterIndex
                strPath = newFile.FullName
                strFile = newFile.Name
            End If
            Return dlgResult

        Catch ex As Exception
            SalTrace.WriteLine("SalWindow", "DlgOpenFile", "Exception:  " & ex.Message, TraceLevel.Error)

            Return False
        End Try
    End Function

    Public Shared Function DlgSaveFile(ByVal objWindow As ISalWindow, ByVal strDlgTitle As String _
    , ByVal strFilters As StringArray, ByVal intFilters As Long, ByRef intIndex As SalLong _
    , ByRef strFile As String, ByRef strPath As String) As Boolean


        ' Unlike DlgOpenFile, a Nothing owner window is refused with False before the dialog is
        ' prepared.
        If objWindow Is Nothing Then
            SalTrace.WriteLine("SalWindow", "DlgSaveFile", "Owner Window is null", TraceLevel.Error)
            Return False
        End If

        Dim ParentWindow As Form = SalManagedForm.GetParentForm(objWindow)

        Dim fVariable As New SaveFileDialog
        Dim Filters As String = String.Empty

        Try
            ' The same path seeding as in DlgOpenFile, so strPath is rewritten to the folder even
            ' if the user cancels.
            If strPath <> String.Empty Then
                Dim dir As New IO.DirectoryInfo(strPath)
                If dir.Exists = True Then
                    fVariable.InitialDirectory = dir.FullName
                Else
                    Dim finf As New IO.FileInfo(strPath)
                    If finf.Exists = True Then
                        Dim finfElements As String() = Split(finf.FullName, "\")
                        Dim upperBound As Integer = finfElements.GetUpperBound(0)
                        strPath = String.Empty
                        For i As Integer = 0 To upperBound - 2
                            strPath = strPath & finfElements(i) & "\"
                        Next
                        strPath = strPath & finfElements(upperBound - 1)
                        dir = New IO.DirectoryInfo(strPath)
                        If dir.Exists = True Then
                            fVariable.InitialDirectory = dir.FullName
                            fVariable.FileName = finfElements(upperBound)
                        End If
                    End If
                End If

            End If
            'if no initial directory was set, use the current directory
            If fVariable.InitialDirectory = String.Empty Then fVariable.InitialDirectory = System.Environment.CurrentDirectory()

            If fVariable.FileName = String.Empty Then fVariable.FileName = strFile

            For i As Integer = 0 To CInt(intFilters) - 1
                Filters = Filters & strFilters(i) & "|"
            Next
            Filters = Filters.Substring(0, Filters.Length - 1)
            fVariable.Filter = Filters
            fVariable.RestoreDirectory = True
            fVariable.Title = strDlgTitle
            ' The dialog is shown without an owner window, as in DlgOpenFile.
            If fVariable.ShowDialog(CType(Nothing, System.Windows.Window)) = DialogResult.OK Then

                Dim newFile As IO.FileInfo = New IO.FileInfo(fVariable.FileName)
                intIndex.Value = fVariable.FilterIndex
                ' DirectoryName plus a backslash plus Name gives back the chosen file's full path.
                ' strFile gets the name alone.
                strPath = newFile.DirectoryName & "\" & newFile.Name
                strFile = newFile.Name

                Return True

            Else

                Return False

            End If

        Catch ex As Exception

            SalTrace.WriteLine("SalWindow", "DlgSaveFile", "Exception:  " & ex.Message, TraceLevel.Error)
            Return False

        End Try



    End Function

    ''' <summary>
    ''' Same steps as the StringArray overload, but the filters are read from a SalArray(Of String).
    ''' </summary>
    Public Shared Function DlgSaveFile(ByVal objWindow As ISalWindow, ByVal strDlgTitle As String _
      , ByVal strFilters As SalArray(Of String), ByVal intFilters As Long, ByRef intIndex As SalLong _
      , ByRef strFile As String, ByRef strPath As String) As Boolean


        If objWindow Is Nothing Then
            SalTrace.WriteLine("SalWindow", "DlgSaveFile", "Owner Window is null", TraceLevel.Error)
            Return False
        End If

        Dim ParentWindow As Form = SalManagedForm.GetParentForm(objWindow)

        Dim fVariable As New SaveFileDialog
        Dim Filters As String = String.Empty

        Try
            If strPath <> String.Empty Then
                Dim dir As New IO.DirectoryInfo(strPath)
                If dir.Exists = True Then
                    fVariable.InitialDirectory = dir.FullName
                Else
                    Dim finf As New IO.FileInfo(strPath)
                    If finf.Exists = True Then
                        Dim finfElements As String() = Split(finf.FullName, "\")
                        Dim upperBound As Integer = finfElements.GetUpperBound(0)
                        strPath = String.Empty
                        For i As Integer = 0 To upperBound - 2
                            strPath = strPath & finfElements(i) & "\"
                        Next
                        strPath = strPath & finfElements(upperBound - 1)
                        dir = New IO.DirectoryInfo(strPath)
                        If dir.Exists = True Then
                            fVariable.InitialDirectory = dir.FullName
                            fVariable.FileName = finfElements(upperBound)
                        End If
                    End If
                End If

            End If
            'if no initial directory was set, use the current directory
            If fVariable.InitialDirectory = String.Empty Then fVariable.InitialDirectory = System.Environment.CurrentDirectory()

            If fVariable.FileName = String.Empty Then fVariable.FileName = strFile

            For i As Integer = 0 To CInt(intFilters) - 1
                Filters = Filters & strFilters(i) & "|"
            Next
            Filters = Filters.Substring(0, Filters.Length - 1)
            fVariable.Filter = Filters
            fVariable.RestoreDirectory = True
            fVariable.Title = strDlgTitle
            If fVariable.ShowDialog(CType(Nothing, System.Windows.Window)) = DialogResult.OK Then

                Dim newFile As IO.FileInfo = New IO.FileInfo(fVariable.FileName)
                intIndex.Value = fVariable.FilterIndex
                strPath = newFile.DirectoryName & "\" & newFile.Name
                strFile = newFile.Name

                Return True

            Else

                Return False

            End If

        Catch ex As Exception

            SalTrace.WriteLine("SalWindow", "DlgSaveFile", "Exception:  " & ex.Message, TraceLevel.Error)
            Return False

        End Try



    End Function

#Region "Color and Font"

    ''' <summary>
    ''' A Nothing owner window is refused with False, and no dialog is shown.
    ''' </summary>
    Public Shared Function DlgChooseColor(ByVal objWindow As ISalWindow, ByRef lngColor As SalLong) As Boolean

        If objWindow Is Nothing Then
            SalTrace.WriteLine("SalWindow", "DlgChooseColor", "Owner Window is null", TraceLevel.Error)
            Return False
        End If

        Dim ParentWindow As Form = SalManagedForm.GetParentForm(objWindow)


        Try
            Dim colObj As New ColorDialog
            colObj.AllowFullOpen = True
            colObj.FullOpen = True
            colObj.AnyColor = False
            colObj.ShowHelp = True

            If colObj.ShowDialog(CType(Nothing, System.Windows.Window)) = DialogResult.OK Then
                Dim col As System.Drawing.Color
                col = colObj.Color
                Dim lngColorTmp As Long
                ' The color is packed with ColorFromRGB. If the packed value equals a named COLOR_
                ' constant it is stored as is; otherwise the .NET ARGB integer is stored. Example:
                ' pure red packs to &HFF, which is COLOR_Red, and is stored as &HFF. RGB(1, 2, 3)
                ' is stored as ToArgb, &HFF010203, which is -16711165.
                lngColorTmp = ColorFromRGB(col.R, col.G, col.B)

                If IsKnownRGBColor(lngColorTmp) Then
                    lngColor.Value = lngColorTmp
                Else
                    lngColor.Value = col.ToArgb
                End If

                Return True
            End If
            Return False
        Catch ex As Exception
            SalTrace.WriteLine("SalWindow", "DlgChooseColor", "Exception:  " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The color is converted to SalLong for the call and back afterwards, so the caller's value is
    ''' rewritten even when the dialog is cancelled.
    ''' </summary>
    Public Shared Function DlgChooseColor(ByVal objWindow As ISalWindow, ByRef color As SalDecimal) As Boolean
        Dim intermediateColor As SalLong = color.ToSalLong
        Dim returnVal As Boolean = DlgChooseColor(objWindow, intermediateColor)
        color = intermediateColor.ToSalDecimal

        Return returnVal
    End Function

    ''' <summary>
    ''' The dialog's owner is the nearest WPF Window above objWindow. On OK the font name, size and
    ''' style bits are written back, and the method returns True.
    ''' </summary>
    Public Shared Function DlgChooseFont(ByVal objWindow As ISalWindow, ByRef strFontName As String, ByRef Size As SalLong, ByRef Enhancements As SalLong, ByRef lngColor As SalLong) As Boolean

        Dim ParentWindow As Form
        If objWindow Is Nothing Then
            ParentWindow = Form.ActiveForm
        Else
            ParentWindow = SalManagedForm.GetParentForm(objWindow)
        End If

        Dim fontObj As New FontDialog
        Dim ownerWindow As System.Windows.Window = Nothing
        ' GetAncestorOfType climbs from objWindow to the first System.Windows.Window and returns
        ' it as the owner of the font dialog.
        ownerWindow = CType(Form.GetAncestorOfType(objWindow, GetType(System.Windows.Window), False), System.Windows.Window)
        Try
            fontObj.AllowScriptChange = False
            fontObj.AllowSimulations = False
            fontObj.AllowVectorFonts = False
            fontObj.AllowVerticalFonts = False
            fontObj.ShowHelp = True
            If fontObj.ShowDialog(ownerWindow) = DialogResult.OK Then
                strFontName = fontObj.Font.Name
                ' CLng rounds the Single size to the nearest whole number, and halves go to the
                ' even neighbour. Example: 9.75 gives 10 and 10.5 gives 10.
                Size.Value = CLng(fontObj.Font.Size)
                Enhancements.Value = FontGet(fontObj.Font.Bold, fontObj.Font.Italic, fontObj.Font.Strikeout, fontObj.Font.Underline)
                ' The font dialog returns no color. The caller's color becomes SalLong.Null rather
                ' than keeping its old value.
                lngColor = SalLong.Null
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            SalTrace.WriteLine("SalWindow", "DlgChooseFont", "Exception:  " & ex.Message, TraceLevel.Error)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' This and the overloads below convert each SalDecimal argument to SalLong, call the
    ''' all-SalLong version and convert the results back. SalLong arguments pass straight through.
    ''' Here only size is converted.
    ''' </summary>
    Public Shared Function DlgChooseFont(ByVal objWindow As ISalWindow, ByRef strFontName As String, ByRef size As SalDecimal, ByRef enhancements As SalLong, ByRef color As SalLong) As Boolean
        Dim intermediateSize As SalLong = size.ToSalLong
        Dim returnVal As Boolean = DlgChooseFont(objWindow, strFontName, intermediateSize, enhancements, color)
        size = intermediateSize.ToSalDecimal

        Return returnVal
    End Function
    Public Shared Function DlgChooseFont(ByVal objWindow As ISalWindow, ByRef strFontName As String, ByRef size As SalLong, ByRef enhancements As SalDecimal, ByRef color As SalLong) As Boolean
        Dim intermediateEnhancements As SalLong = enhancements.ToSalLong
        Dim returnVal As Boolean = DlgChooseFont(objWindow, strFontName, size, intermediateEnhancements, color)
        enhancements = intermediateEnhancements.ToSalDecimal

        Return returnVal
    End Function
    Public Shared Function DlgChooseFont(ByVal objWindow As ISalWindow, ByRef strFontName As String, ByRef size As SalLong, ByRef enhancements As SalLong, ByRef color As SalDecimal) As Boolean
        Dim intermediateColor As SalLong = color.ToSalLong
        Dim returnVal As Boolean = DlgChooseFont(objWindow, strFontName, size, enhancements, intermediateColor)
        color = intermediateColor.ToSalDecimal

        Return returnVal
    End Function
    ''' <summary>
    ''' Converts size and enhancements. Both are written back whatever the dialog result, with
    ''' unchanged values when it is cancelled.
    ''' </summary>
    Public Shared Function DlgChooseFont(ByVal objWindow As ISalWindow, ByRef strFontName As String, ByRef size As SalDecimal, ByRef enhancements As SalDecimal, ByRef color As SalLong) As Boolean
        Dim intermediateEnhancements As SalLong = enhancements.ToSalLong
        Dim intermediateSize As SalLong = size.ToSalLong

        Dim returnVal As Boolean = DlgChooseFont(objWindow, strFontName, intermediateSize, intermediateEnhancements, color)
        size = intermediateSize.ToSalDecimal
        enhancements = intermediateEnhancements.ToSalDecimal

        Return returnVal
    End Function
    Public Shared Function DlgChooseFont(ByVal objWindow As ISalWindow, ByRef strFontName As String, ByRef size As SalDecimal, ByRef enhancements As SalLong, ByRef color As SalDecimal) As Boolean
        Dim intermediateColor As SalLong = color.ToSalLong
        Dim intermediateSize As SalLong = size.ToSalLong

        Dim returnVal As Boolean = DlgChooseFont(objWindow, strFontName, intermediateSize, enhancements, intermediateColor)
        size = intermediateSize.ToSalDecimal
        color = intermediateColor.ToSalDecimal

        Return returnVal
    End Function
    Public Shared Function DlgChooseFont(ByVal objWindow As ISalWindow, ByRef strFontName As String, ByRef size As SalLong, ByRef enhancements As SalDecimal, ByRef color As SalDecimal) As Boolean
        Dim intermediateColor As SalLong = color.ToSalLong
        Dim intermediateEnhancements As SalLong = enhancements.ToSalLong

        Dim returnVal As Boolean = DlgChooseFont(objWindow, strFontName, size, intermediateEnhancements, intermediateColor)
        enhancements = intermediateEnhancements.ToSalDecimal
        color = intermediateColor.ToSalDecimal

        Return returnVal
    End Function
    ''' <summary>
    ''' Converts all three numeric arguments. Color comes back as the decimal form of SalLong.Null
    ''' when the dialog returns OK.
    ''' </summary>
    Public Shared Function DlgChooseFont(ByVal objWindow As ISalWindow, ByRef strFontName As String, ByRef size As SalDecimal, ByRef enhancements As SalDecimal, ByRef color As SalDecimal) As Boolean
        Dim intermediateColor As SalLong = color.ToSalLong
        Dim intermediateEnhancements As SalLong = enhancements.ToSalLong
        Dim intermediateSize As SalLong = size.ToSalLong

        Dim returnVal As Boolean = DlgChooseFont(objWindow, strFontName, intermediateSize, intermediateEnhancements, intermediateColor)
        size = intermediateSize.ToSalDecimal
        enhancements = intermediateEnhancements.ToSalDecimal
        color = intermediateColor.ToSalDecimal

        Return returnVal
    End Function

    ' Summary: Builds a Sal color value from red, green and blue parts; -1 means 255 and 256 means 0.
    Public Shared Function ColorFromRGB(ByVal Red As Long, ByVal Green As Long, ByVal Blue As Long) As Long
        ' Example: (255, 128, 0) gives 0 + (128 << 8) + 255 = &H80FF. Values outside 0-255, other
        ' than -1 and 256, are not clamped: a red of 300 adds 300 and spills into the green byte.
        If Red = -1 Then
            Red = 255
        ElseIf Red = 256 Then
            Red = 0
        End If
        If Green = -1 Then
            Green = 255
        ElseIf Green = 256 Then
            Green = 0
        End If
        If Blue = -1 Then
            Blue = 255
        ElseIf Blue = 256 Then
            Blue = 0
        End If
        ' Blue is shifted 16 bits and green 8, which matches the unpacking in
        ' SalColorToDotNetColor.
        Return (Blue << 16) + (Green << 8) + Red
    End Function
#End Region

#End Region

#End Region

#Region "Application Loading and Pause Functions"

    '  Summary: LoadApp runs the specified application (command line) and parameters asynchronously.
    '  Parameters:
    '   strAppname:  The executable command to run
    '   strParmas:  The parameters to pass to the launching application.
    Public Shared Function LoadApp(ByVal strAppName As String, ByVal strParameters As String) As Boolean
        ' The command line is the application name and the parameters joined by one space. Shell
        ' with Wait False returns as soon as the process starts. Only FileNotFoundException is
        ' turned into False, and other exceptions reach the caller.
        Dim intAppId As Long
        Dim launchString As String

        Try
            launchString = strAppName & Space(1) & strParameters
            intAppId = Interaction.Shell(launchString, AppWinStyle.NormalFocus, False, -1)
            Return True
        Catch fnfex As System.IO.FileNotFoundException
            SalTrace.WriteLine("SalWindows", "LoadApp", "File Not Found Exception occured.", TraceLevel.Error)
            Return False
        End Try
    End Function

    '  Summary: LoadAppAndWait runs the specified application (command line) and parameters synchronously, this function blocks
    '     the thread until the application completes.
    '  Parameters:
    '   strAppname: The application to call.  Parameters should be included in the command line.
    '   lngMode:  The mode that the application should be executed in.  This parameter determines start state of the application window.  See
    '     VisWin constants Window_NotVisible, Window_Maximized, Window_Minimized, Window_Normal
    '   lngRet:  Holds the returned value from the exited application.
    Public Shared Function LoadAppAndWait(ByVal strAppName As String, ByVal lngMode As Long, ByRef lngRet As SalLong) As Boolean
        ' The command is split at its first space: the text before it is the executable, and the
        ' trimmed rest becomes the arguments. Example: "notepad a.txt" runs notepad with argument
        ' a.txt. An executable path containing a space is therefore cut at that space.
        Dim ret As Boolean = False
        Dim p As Process
        Try
            Dim procParamIndex As Integer = strAppName.IndexOf(" ")
            Dim procParam As String = String.Empty
            If procParamIndex <> -1 Then
                procParam = strAppName.Substring(procParamIndex).Trim
                strAppName = strAppName.Substring(0, procParamIndex)
            End If
            Dim pStartInfo As New ProcessStartInfo(strAppName)
            pStartInfo.Arguments = procParam
            ' With UseShellExecute False, strAppName has to name an executable that can be started
            ' directly, not a document opened through file associations.
            pStartInfo.UseShellExecute = False
            Select Case lngMode
                Case Window_NotVisible
                    pStartInfo.WindowStyle = ProcessWindowStyle.Hidden
                Case Window_Maximized
                    pStartInfo.WindowStyle = ProcessWindowStyle.Maximized
                Case Window_Minimized
                    pStartInfo.WindowStyle = ProcessWindowStyle.Minimized
                Case Window_Normal
                    pStartInfo.WindowStyle = ProcessWindowStyle.Normal
            End Select
            p = Process.Start(pStartInfo)

            ' Blocks the calling thread until the process exits. Then lngRet gets the exit code
            ' and True is returned. An exception is traced, leaves lngRet unchanged and gives
            ' False. The Finally block disposes the process in every case.
            p.WaitForExit()
            If (p.HasExited) Then
                lngRet.Value = p.ExitCode
            End If
            Return True
        Catch e As Exception
            SalTrace.WriteLine("SalWindows", "LoadAppAndWait", e.Message, TraceLevel.Error)
        Finally
            If p IsNot Nothing Then p.Dispose()
        End Try
        Return ret
    End Function
    Public Shared Function LoadAppAndWait(ByVal strAppName As String, ByVal lngMode As Long, ByRef Ret As SalDecimal) As Boolean
        Dim intermediateInt As SalLong = Ret.ToSalLong
        Dim returnVal As Boolean = LoadAppAndWait(strAppName, lngMode, intermediateInt)
        Ret = intermediateInt.ToSalDecimal
        Return returnVal
    End Function

    ''' <summary>
    ''' Runs the same blocking LoadAppAndWait, so the calling thread handles no messages while it
    ''' waits.
    ''' </summary>
    Public Shared Function LoadAppAndProcessMsgs(ByVal strAppName As String, ByVal lngMode As Long, ByRef Ret As SalDecimal) As Boolean
        Return LoadAppAndWait(strAppName, lngMode, Ret)
    End Function

    ' Summary: Pause is an function to pause the underlying thread for a certain number of milliseconds.
    ' Parameters:
    '   milliseconds: The number of milliseconds to pause
    Public Shared Function Pause(ByVal milliseconds As Long) As Boolean
        ' Sleeps the calling thread; on the UI thread, the windows freeze for that time. -1 sleeps
        ' with no time limit. Another negative value, or one outside the Integer range, throws.
        ' The exception is traced, and the function returns False, the Boolean default.
        Try
            System.Threading.Thread.Sleep(CInt(milliseconds))
            Return True
        Catch e As Exception
            SalTrace.WriteLine("SalWindows", "Pause", e.Message, TraceLevel.Warning)
        End Try
    End Function

    ' Summary: YieldEnable is a function to set the entry point of a worker thread.  This does not full enable
    ' threading.  The Method Passed in is run on a seperate thread.
    ' Parameters:
    '   myMethod:  A MethodInvoker to execute on a seperate thread.
    '   bSet:  A boolean to start the thread (true), or to abort the thread (false).
    Public Shared Function YieldEnable(ByVal myMethod As System.Windows.Forms.MethodInvoker, ByVal bSet As Boolean) As Boolean
        ' bSet True starts myMethod on a new background thread, which does not keep the process
        ' alive, and replaces SalThread.
        Try
            If bSet Then
                SalThread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf myMethod.Invoke))
                SalThread.IsBackground = True
                SalThread.Start()
            Else
                ' Aborts only the last thread started. If none was started, SalThread is Nothing,
                ' and the resulting exception is traced and gives False.
                SalThread.Abort()
            End If
        Catch e As Exception
            SalTrace.WriteLine("SalWindows", "YieldEnable", "Exception:  " & e.Message, TraceLevel.Error)
            Return False
        End Try
        Return True
    End Function

#End Region

#Region "Application Focus and Finding Functions"

    Public Shared Function AppFind(ByVal strAppName As String, ByVal blnActivate As Boolean) As Boolean
        ' Finds processes by name, without the file extension. The running program counts only
        ' when another copy is running: its own name needs more than one match, while any other
        ' name needs just one. Example: asking for this program's own name with a single instance
        ' running returns False.
        Try
            Dim processList() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName(strAppName)
            Dim currentProcess As String = System.Diagnostics.Process.GetCurrentProcess.ProcessName.ToUpper
            ' The names are compared after ToUpper, so the own-name check ignores case.
            If strAppName.ToUpper = currentProcess AndAlso processList.Length > 1 Then Return True
            If strAppName.ToUpper <> currentProcess AndAlso processList.Length > 0 Then Return True

            Return False
        Catch ex As Exception
            SalTrace.WriteLine("SalWindows", "AppFind", "Exception:  " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    Public Shared Function WinHelp(ByVal hwndParent As ISalWindow, ByVal strFile As String, ByVal lngCommand As Long, ByVal lngData As Long, ByVal strData As String) As Boolean
        ' If something has focus, hwndParent is replaced by that window's top-level form, or by
        ' the window itself when it is already top level. The cast to ISalTopLevelWindow happens
        ' before the Try block.
        Dim helpFocus As ISalWindow = GetFocus()
        If Not helpFocus Is Nothing Then
            If TypeOf helpFocus Is ISalTopLevelWindow Then
                hwndParent = CType(helpFocus, ISalTopLevelWindow)
            Else
                hwndParent = CType(helpFocus.ParentForm, ISalTopLevelWindow)
            End If
        End If

        Try
            ' An empty file name shows a fixed default help file and returns True.
            If strFile = String.Empty Then
                System.Windows.Forms.Help.ShowHelp(CType(Nothing, System.Windows.Forms.Control), "C:\Program Files\CTD21\Midemex.hlp")
                Return True
            Else
                Dim hlpType As System.Windows.Forms.HelpNavigator
                ' Selects the help view from lngCommand. HELP_Index and HELP_SetIndex both open
                ' the index. HELP_Quit and any unknown command return True without showing
                ' anything.
                Select Case lngCommand
                    Case HELP_Context
                        hlpType = System.Windows.Forms.HelpNavigator.Topic
                    Case HELP_Finder
                        hlpType = System.Windows.Forms.HelpNavigator.Find
                    Case HELP_HelpOnHelp
                        hlpType = System.Windows.Forms.HelpNavigator.TableOfContents
                    Case HELP_Index
                        hlpType = System.Windows.Forms.HelpNavigator.Index
                    Case HELP_Key
                        hlpType = System.Windows.Forms.HelpNavigator.KeywordIndex
                    Case HELP_SetIndex
                        hlpType = System.Windows.Forms.HelpNavigator.Index
                    Case HELP_Quit
                        Return True
                    Case Else
                        Return True
                End Select
                Dim nullControl As System.Windows.Forms.Control = Nothing
                ' lngData is passed to ShowHelp only for HELP_Context; strData is not passed
                ' for any command.
                If lngCommand = HELP_Context Then
                    System.Windows.Forms.Help.ShowHelp(nullControl, strFile, hlpType, lngData)
                Else
                    System.Windows.Forms.Help.ShowHelp(nullControl, strFile, hlpType)
                End If
            End If
        Catch NullEx As System.NullReferenceException
            SalTrace.WriteLine("SalWindows", "WinHelp", "Null Reference Exception occured.", TraceLevel.Error)
            Return False
        Catch ArgumentEx As System.ArgumentException
            SalTrace.WriteLine("SalWindows", "WinHelp", "Argument Exception occured.", TraceLevel.Error)
            Return False
        Catch FileNotFoundEx As System.IO.FileNotFoundException
            SalTrace.WriteLine("SalWindows", "WinHelp", "File not found: " & strFile, TraceLevel.Error)
            Return False
        Catch DirNotFoundEx As System.IO.DirectoryNotFoundException
            SalTrace.WriteLine("SalWindows", "WinHelp", "Directory not found for file: " & strFile, TraceLevel.Error)
            Return False
        Catch FileLoadEx As System.IO.FileLoadException
            SalTrace.WriteLine("SalWindows", "WinHelp", "File load problem for file: " & strFile, TraceLevel.Error)
            Return False
        Catch PathLongEx As System.IO.PathTooLongException
            SalTrace.WriteLine("SalWindows", "WinHelp", "Path too long for file: " & strFile, TraceLevel.Error)
            Return False
        Catch IOEx As System.IO.IOException
            SalTrace.WriteLine("SalWindows", "WinHelp", "File already open or file name is invalid: " & strFile, TraceLevel.Error)
            Return False

        End Try
    End Function

#End Region

#Region "Focus Model"

    ''' <summary>
    ''' Moves focus to FocusControl. It returns the window that had focus, or the new form when
    ''' focus ended up on another form. Nothing means the target, or a target column's grid, is
    ''' hidden or disabled, or its ParentControl is disabled. If FocusControl already has focus, it
    ''' is returned at once.
    ''' </summary>
    Public Shared Function SetFocus(ByVal FocusControl As ISalWindow) As ISalWindow

        Dim sgFocusControl As SalColumn = Nothing
        ' Read before anything changes. It serves both as the early-out test and as the normal
        ' return value.
        Dim removingFrom As ISalWindow = GetFocus()
        sgFocusControl = Nothing

        'If the window is already focused do nothing, and return the window.  The window automatically has focus.
        If removingFrom Is FocusControl Then Return removingFrom

        'If Focus Control is nothing remove existing focus
        If FocusControl Is Nothing Then
            ' Passing Nothing clears the active control of the currently focused window's form.
            ' Something must have focus for this, because removingFrom.ParentForm is read
            ' directly.
            If TypeOf removingFrom.ParentForm Is Form Then
                CType(removingFrom.ParentForm, Form).ActiveControl = Nothing
            End If
        Else

            ' If the form containing the control to receive the focus is not active then call BringToFront to
            ' make the form active.  This will send the SAM_Activate event and the control will gain the focus.
            ' If the form containing the control is already active then set the focus to the window.  Need to
            ' check to see if ContainsFocus is true for the form because VisWin will issue an error of the form
            ' is not active.
            If TypeOf FocusControl.ParentForm Is Form AndAlso CType(FocusControl.ParentForm, Form).ContainsFocus = False Then
                CType(FocusControl.ParentForm, ISalWindow).PutFocus()
            End If

            ' Set a variable to be the focus control in case a column must receive the focus when the control
            ' receives the focus.
            If TypeOf FocusControl Is SalColumn Then
                ' A column cannot take focus itself. Its grid takes the keyboard focus,
                ' SAM_SetFocus goes to the grid, and FocusColumn then moves to the column.
                sgFocusControl = CType(FocusControl, SalColumn)
                FocusControl = sgFocusControl.m_MySalGrid   ' Set focus to the columns Spreadsheet 
            End If

            ' The window must be enabled and visible or else it does not get the focus.
            Dim ctls As IControl = CType(FocusControl, IControl)
            ' The return of Nothing comes after the form activation above. A hidden or disabled
            ' target can still leave its form activated, even though it gets no focus.
            If (Not ctls.Visible OrElse Not ctls.Enabled) Then
                'No point searching this control's children, since this control is not going to get focus
                Return Nothing
            End If

            'If the control's parent is disabled, it's not going to get the focus
            If Not ctls.ParentControl Is Nothing AndAlso Not ctls.ParentControl.Enabled Then
                ' Only the direct ParentControl is checked. A disabled ancestor further up is not
                ' considered.
                Return Nothing
            End If

            ' Set the focus on the control
            Dim cw As Boolean = FocusControl.PutFocus()

            ' If the focus was successfully won, and the control's parent form is active, send the VisWin SAM_SetFocus
            ' event because .NET is only firing the Enter event when the window is active.
            If (cw) Then
                ' SAM_SetFocus is sent only when the form's ActiveControl is now exactly the
                ' target. wParam carries LastControlWithFocus, or zero when there was none.
                Dim fm As Form = CType(FocusControl.ParentForm, Form)
                ' Execute only if the control and the form that contains the control is already active
                If Not fm Is Nothing AndAlso fm.ActiveControl Is FocusControl Then
                    ' Send the set focus to the SAM and pass the control that had focus last
                    ' if this value is nothing then pass an empty SalMsgParam
                    If SalManagedForm.LastControlWithFocus Is Nothing Then
                        SendMsg(CType(FocusControl, IMessageable), SAM_SetFocus, SalMsgParam.Zero, SalMsgParam.Zero)
                    Else
                        SendMsg(CType(FocusControl, IMessageable), SAM_SetFocus, SalManagedForm.LastControlWithFocus, SalMsgParam.Zero)
                    End If
                End If
            End If

            ' If the control is a column then the column must be set to recieve the focus.
            If Not (sgFocusControl Is Nothing) Then
                sgFocusControl.FocusColumn()
            End If
        End If

        ' Focus is read back after the change. If the old and the new focus belong to different
        ' forms, the new form is returned instead of the old window. Example: moving from a field
        ' on form A to a field on form B returns B, while moving within A returns the old field.
        Dim drivingTo As ISalWindow = GetFocus()

        If Not drivingTo Is Nothing AndAlso Not removingFrom Is Nothing Then
            Dim removingControl As IControl
            Dim removingFromForm As Form
            Dim drivingControl As IControl
            Dim drivingToForm As Form
            ' Columns are replaced by their grids before FindForm, the same grid that receives
            ' focus for a column.
            If TypeOf (removingFrom) Is SalColumn Then
                removingControl = CType(removingFrom, SalColumn).m_MySalGrid
            Else
                removingControl = CType(removingFrom, IControl)
            End If
            If TypeOf (drivingTo) Is SalColumn Then
                drivingControl = CType(drivingTo, SalColumn).m_MySalGrid
            Else
                drivingControl = CType(drivingTo, IControl)
            End If
            drivingToForm = drivingControl.FindForm()
            removingFromForm = removingControl.FindForm()

            If Not removingFromForm Is drivingToForm Then
                Return CType(drivingToForm, ISalWindow)
            End If
        End If

        Return removingFrom
    End Function

    Public Shared Function GetFocus() As ISalWindow
        Try
            Dim winFocus As ISalWindow = Nothing
            ' Starts from the form SalManagedForm reports as focused. A grid, or a GridEditor
            ' inside one, reports its current column when that column is enabled, and otherwise
            ' the grid. Any other ISalWindow active control reports itself, and a form with no
            ' usable active control reports itself. Errors are traced and give Nothing.
            Dim focusForm As Form = SalManagedForm.GetFormWithFocus()
            Dim focusGrid As SalChildGrid
            Dim focusColIndex As Integer
            Dim focusColumn As SalColumn
            If (focusForm IsNot Nothing) Then
                If (focusForm.ActiveControl IsNot Nothing) Then
                    ' An ISalGrid that is not a SalChildGrid fails the cast below. The exception
                    ' is caught, and the method returns Nothing.
                    If (TypeOf (focusForm.ActiveControl) Is ISalGrid OrElse TypeName(focusForm.ActiveControl) = "GridEditor") Then
                        'If active control is a Grid, any child Grid, or template Grid Editor, get the focus cell
                        If TypeOf (focusForm.ActiveControl) Is ISalGrid Then
                            focusGrid = CType(focusForm.ActiveControl, SalChildGrid)
                        Else
                            focusGrid = CType(focusForm.ActiveControl.ParentControl, SalChildGrid)
                        End If

                        focusColIndex = focusGrid.Col

                        ' Only column indexes above 0 are looked up. A Col of 0 or less, a missing
                        ' column or a disabled column leaves the grid as the focus.
                        If focusColIndex > 0 Then
                            focusColumn = CType(focusGrid.ColumnHandler(focusColIndex), SalColumn)
                            If Not focusColumn Is Nothing Then
                                If focusColumn.Enabled Then
                                    winFocus = focusColumn
                                End If
                            End If
                        End If
                        If winFocus Is Nothing Then winFocus = focusGrid
                    ElseIf TypeOf (focusForm.ActiveControl) Is ISalWindow Then
                        winFocus = CType(focusForm.ActiveControl, ISalWindow)
                    ElseIf TypeOf (focusForm) Is ISalWindow Then
                        winFocus = CType(focusForm, ISalWindow)
                    End If
                ElseIf TypeOf (focusForm) Is ISalWindow Then
                    winFocus = CType(focusForm, ISalWindow)
                End If
            End If
            Return winFocus
        Catch ex As Exception
            SalTrace.WriteLine("SalWindows", "GetFocus", "Exception:  " & ex.Message, TraceLevel.Error)
            Return Nothing
        End Try
    End Function
    'SendValidateMsg sends a SAM_Validate message to the currently focused the control by first calling GetFocus. 
    'References to controls are obtained from the currently focused form or the grid in which a cell has the focus.

    Public Shared Function SendValidateMsg() As Long
        ' Returns 1 when there is nothing to validate: no focused ISalControl, a control that has
        ' not been edited, or a SAM_Validate with no handler result. Any exception, including a
        ' return value CLng cannot convert, is traced and gives -1.
        Try
            Dim ctrl As ISalControl = Nothing
            Dim focus As ISalWindow = GetFocus()
            If (TypeOf (focus) Is ISalControl) Then
                ctrl = CType(focus, ISalControl)
            End If

            If Not ctrl Is Nothing Then
                ' Only send the validate message if a change has been made to the control.
                If ctrl.IsEdited Then

                    Dim valCode As Object

                    ' SAM_Validate is above WM_USER, so SendMsg never forwards it. The result
                    ' comes only from handlers.
                    valCode = SendMsg(CType(ctrl, IMessageable), SAM_Validate)

                    ' A known validate code is returned as is, any other code is returned as 3
                    If Not valCode Is Nothing Then
                        Dim returnVal As Long = CLng(valCode)
                        Select Case returnVal
                            Case 1, 2, 3
                                Return returnVal
                        End Select
                        Return 3
                    Else
                        Return 1
                    End If
                Else
                    Return 1
                End If
            Else
                Return 1
            End If

        Catch e As Exception
            SalTrace.WriteLine("SalWindows", "SendValidateMsg", "Exception:  " & e.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

#End Region

#Region "CopyPaste"

    ''' <summary>
    ''' Returns True unless a clipboard call throws. That exception is not caught here and reaches
    ''' the caller.
    ''' </summary>
    Public Shared Function CopyString(ByVal strValue As String) As Boolean
        ' Remove everything from the Windows clipboard
        Clipboard.SetDataObject(String.Empty)

        ' Set the clipboard contents
        Clipboard.SetDataObject(strValue)
        Return True
    End Function

    ''' <summary>
    ''' Reads only the Text format. When there is no text, strValue is left as it was and False is
    ''' returned.
    ''' </summary>
    Public Shared Function PasteString(ByRef strValue As String) As Boolean
        ' Get a reference to the clipboard
        Dim currentClipboard As System.Windows.IDataObject = Clipboard.GetDataObject

        ' Check to see if the Windows clipboard contains text
        If currentClipboard.GetDataPresent(System.Windows.DataFormats.Text) = True Then
            strValue = CStr(currentClipboard.GetData(System.Windows.DataFormats.Text))
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Each clipboard helper below asks GetFocus for the current window. If there is no focus, or
    ''' the focus is not an ISalControl, the helper returns False and touches nothing. Otherwise the
    ''' control's own capability or operation member gives the answer.
    ''' </summary>
    Public Shared Function CanCut() As Boolean
        Dim focus As ISalControl = Nothing
        Dim focusWin As ISalWindow = GetFocus()
        If (TypeOf (focusWin) Is ISalControl) Then
            focus = CType(focusWin, ISalControl)
        End If

        If Not focus Is Nothing Then
            If focus.Can_Cut Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Public Shared Function CanPaste() As Boolean
        Dim focus As ISalControl = Nothing
        Dim focusWin As ISalWindow = GetFocus()
        If (TypeOf (focusWin) Is ISalControl) Then
            focus = CType(focusWin, ISalControl)
        End If

        If Not focus Is Nothing Then
            If focus.Can_Paste Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Public Shared Function CanUndo() As Boolean
        Dim focus As ISalControl = Nothing
        Dim focusWin As ISalWindow = GetFocus()
        If (TypeOf (focusWin) Is ISalControl) Then
            focus = CType(focusWin, ISalControl)
        End If

        If Not focus Is Nothing Then
            If focus.Can_Undo Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Public Shared Function Cut() As Boolean
        Dim focus As ISalControl = Nothing
        Dim focusWin As ISalWindow = GetFocus()
        If (TypeOf (focusWin) Is ISalControl) Then
            focus = CType(focusWin, ISalControl)
        End If

        If Not focus Is Nothing Then
            If focus.C_u_t Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' For a TextBox with no selection, the whole text is selected so Copied takes all of it. The
    ''' caret is then put back with an empty selection. Example: with the caret at 4 in "abcdef",
    ''' Copy copies "abcdef" and leaves the caret at 4.
    ''' </summary>
    Public Shared Function Copy() As Boolean
        Dim focus As ISalControl = Nothing
        Dim selectionStart As Integer
        Dim needToSelectAll As Boolean = False
        Dim returnValue As Boolean

        Dim focusWin As ISalWindow = GetFocus()
        If (TypeOf (focusWin) Is ISalControl) Then
            focus = CType(focusWin, ISalControl)
        End If

        If Not focus Is Nothing Then
            If TypeOf (focus) Is TextBox Then
                Dim t As TextBox = CType(focus, TextBox)
                ' Only an empty selection triggers select-all. A partial selection is copied as it
                ' is and left untouched.
                If t.SelectionLength = 0 Then
                    selectionStart = t.SelectionStart
                    t.SelectAll()
                    needToSelectAll = True
                End If
            End If
            returnValue = focus.Copied
            ' The caret is restored after Copied returns. If Copied throws, the whole text stays
            ' selected.
            If needToSelectAll Then
                Dim t As TextBox = CType(focus, TextBox)
                t.SelectionStart = selectionStart
                t.SelectionLength = 0
            End If
            Return returnValue
        Else
            Return False
        End If
    End Function

    Public Shared Function Clear() As Boolean
        Dim focus As ISalControl = Nothing
        Dim focusWin As ISalWindow = GetFocus()
        If (TypeOf (focusWin) Is ISalControl) Then
            focus = CType(focusWin, ISalControl)
        End If

        If Not focus Is Nothing Then
            If focus.Cleared Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Public Shared Function Paste() As Boolean
        Dim focus As ISalControl = Nothing
        Dim focusWin As ISalWindow = GetFocus()
        If (TypeOf (focusWin) Is ISalControl) Then
            focus = CType(focusWin, ISalControl)
        End If

        If Not focus Is Nothing Then
            If focus.Pasted Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Public Shared Function Undo() As Boolean
        Dim focus As ISalControl = Nothing
        Dim focusWin As ISalWindow = GetFocus()
        If (TypeOf (focusWin) Is ISalControl) Then
            focus = CType(focusWin, ISalControl)
        End If

        If Not focus Is Nothing Then
            If focus.Undone Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Public Shared Function CanCopyTo() As Boolean
        Dim focus As ISalControl = Nothing
        Dim focusWin As ISalWindow = GetFocus()
        If (TypeOf (focusWin) Is ISalControl) Then
            focus = CType(focusWin, ISalControl)
        End If

        ' Only an editable SalPictureBox that holds an image qualifies. TypeOf Nothing is False,
        ' so with no focus this returns False.
        If TypeOf (focus) Is SalPictureBox AndAlso CType(focus, SalPictureBox).Editable AndAlso Not CType(focus, SalPictureBox).Image Is Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function CopyTo() As Boolean
        Return False
    End Function

    Public Shared Function CanPasteFrom() As Boolean
        Dim focus As ISalControl = Nothing
        Dim focusWin As ISalWindow = GetFocus()
        If (TypeOf (focusWin) Is ISalControl) Then
            focus = CType(focusWin, ISalControl)
        End If

        ' Only an editable SalPictureBox qualifies. Unlike CanCopyTo, it does not need an image.
        If TypeOf (focus) Is SalPictureBox AndAlso CType(focus, SalPictureBox).Editable Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function PasteFrom() As Boolean
        Return False
    End Function

#End Region


    Public Shared Function GetMenuParentForm(ByVal host As Object) As ISalParentWindow
        ' Only the two menu host types are handled; any other host, Nothing included, gives
        ' Nothing. The ImageMenuItem's ParentForm is cast, so it must be an ISalParentWindow or
        ' Nothing.
        If TypeOf host Is ImageMenuItem Then
            Return CType(CType(host, ImageMenuItem).ParentForm, ISalParentWindow)
        ElseIf TypeOf host Is SalContextMenu Then
            Return CType(host, SalContextMenu).ParentForm
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function GetParentContext(ByVal winContext As ISalWindow) As ISalParentWindow
        ' Resolves the form a window belongs to, stepping into an MDI frame's active child when
        ' there is one. Example: called with an MDI frame whose child C is active, it returns C.
        ' With no active child it returns the frame.
        If winContext Is Nothing Then Return Nothing

        Dim parentContext As ISalParentWindow
        'If the current context is a form then that form is the parent
        If TypeOf winContext Is ISalParentWindow Then
            parentContext = CType(winContext, ISalParentWindow)
        Else  'Else the parent form is the parent context
            parentContext = winContext.ParentForm
        End If

        'If the parent context is a mdi parent form then return the active child 
        'of the mdi else return the parent context.
        If TypeOf parentContext Is Form AndAlso CType(parentContext, Form).IsMdiContainer AndAlso Not CType(parentContext, Form).ActiveMdiChild Is Nothing Then
            ' The active MDI child is cast to ISalParentWindow, so every MDI child must implement
            ' it.
            parentContext = CType(CType(parentContext, Form).ActiveMdiChild, ISalParentWindow)
        End If
        Return parentContext
    End Function

End Class
End Namespace
