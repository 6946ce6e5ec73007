''' <summary>
''' Message numbers the controls send and dispatch. WM_ names with a SAL counterpart carry the SAL
''' message number (SAM_Create, SAM_SetFocus ...); the mouse and key messages keep their Windows
''' numbers. CM_ names are the SAL control messages.
''' </summary>
Public NotInheritable Class SalConstants
    ''' <summary>
    ''' The private constructor stops the class from being instantiated, so its members are used
    ''' only through the class name.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' These four sit just above &amp;H1000, while WM_CLOSE, WM_TIMER and WM_DROPFILES below share
    ''' the low range with the key and mouse numbers.
    ''' </summary>
    Public Const WM_CREATE As Long = &H1001
    Public Const WM_DESTROY As Long = &H1002
    Public Const WM_SETFOCUS As Long = &H1007
    Public Const WM_KILLFOCUS As Long = &H1008
    Public Const WM_CLOSE As Long = &H10
    Public Const WM_TIMER As Long = &H113
    Public Const WM_DROPFILES As Long = &H233
    Public Const WM_KEYDOWN As Long = &H100
    Public Const WM_KEYUP As Long = &H101
    Public Const WM_CHAR As Long = &H102
    Public Const WM_MOUSEMOVE As Long = &H200
    Public Const WM_LBUTTONDOWN As Long = &H201
    Public Const WM_RBUTTONDOWN As Long = &H204

    ''' <summary>
    ''' The CM_ numbers climb from &amp;H2001 with gaps, for example &amp;H2008, &amp;H200B and
    ''' &amp;H201E to &amp;H2020, and no two constants share a value; a new one needs an unused
    ''' number.
    ''' </summary>
    Public Const CM_APPSTARTUP As Long = &H2001
    Public Const CM_APPEXIT As Long = &H2002
    Public Const CM_SQLERROR As Long = &H2003
    Public Const CM_ANYEDIT As Long = &H2004
    Public Const CM_FIELDEDIT As Long = &H2005
    Public Const CM_CLICKED As Long = &H2006
    Public Const CM_FETCHROW As Long = &H2007
    Public Const CM_DOUBLECLICKED As Long = &H2009
    Public Const CM_SCROLLBAR As Long = &H200A
    Public Const CM_VALIDATE As Long = &H200C
    Public Const CM_RPTFETCHINIT As Long = &H200D
    Public Const CM_RPTFETCHNEXT As Long = &H200E
    Public Const CM_REPORTSTART As Long = &H200F
    Public Const CM_REPORTFINISH As Long = &H2010
    Public Const CM_COUNTROWS As Long = &H2011
    Public Const CM_CAPDBLCLK As Long = &H2012
    Public Const CM_FORMPRINT As Long = &H2013
    Public Const CM_ROWHEADERCLK As Long = &H2014
    Public Const CM_ROWHEADERDBLCLK As Long = &H2015
    Public Const CM_CORNERCLK As Long = &H2016
    Public Const CM_CORNERDBLCLK As Long = &H2017
    Public Const CM_ENDCELLTAB As Long = &H2018
    Public Const CM_DROPPINGDOWN As Long = &H2019
    Public Const CM_FETCHDONE As Long = &H201A
    Public Const CM_COLSELECTCLK As Long = &H201B
    Public Const CM_HELP As Long = &H201C
    Public Const CM_ROWVALIDATE As Long = &H201D
    Public Const CM_RPTNOTIFY As Long = &H2021
    ''' <summary>
    ''' These two equal SalConst.SalEventType.On_FetchRowDone and On_SelChangeRow, so changing
    ''' either side alone would make the two names disagree.
    ''' </summary>
    Public Const CM_FETCHROWDONE As Long = &H202D
    Public Const CM_ROWSETCONTEXT As Long = &H2037
    Public Const CM_CREATECOMPLETE As Long = &H2038
    Public Const CM_ACTIVATEFORM As Long = &H2041
    Public Const CM_CONTEXTMENUCLK As Long = &H2048

    ''' <summary>
    ''' Window type flags, as GetNextChild masks them.
    ''' </summary>
    Public Enum ControlType As Long
        ''' <summary>
        ''' The value is a single bit, so a type value can be tested against it with And.
        ''' </summary>
        COLUMN = &H1000
    End Enum
End Class
