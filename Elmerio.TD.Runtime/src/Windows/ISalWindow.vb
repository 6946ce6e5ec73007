Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows

''' <summary>
''' What every SAL window offers the flat SalWin and VisWin functions: forms, controls, columns
''' and the windows that are not WPF elements (SalGeneralWindow).
''' </summary>
Public Interface ISalWindow
    ''' <summary>
    ''' This is the form the window belongs to. In SalAxHost it follows the alternate root when one
    ''' is set, so it is not always the form that contains the element.
    ''' </summary>
    ReadOnly Property ParentForm() As ISalParentWindow
    ReadOnly Property ControlType() As Long
    Property Enabled() As Boolean
    Property Visible() As Boolean
    Property Text() As String

    ''' <summary>
    ''' OnTick has the System.EventHandler signature, so an implementer's method can be attached
    ''' directly to a timer's Tick event.
    ''' </summary>
    Sub OnTick(ByVal sender As Object, ByVal e As System.EventArgs)

    Function BringWindowToTop() As Boolean
    Function Center() As Boolean
    Function Invalidate() As Boolean
    Function Update() As Boolean
    Function PutFocus() As Boolean
    Function GetState() As Long
    ''' <summary>
    ''' The name comes back through the ByRef parameter, and the Boolean result reports success.
    ''' </summary>
    Function GetItemName(ByRef strItemName As String) As Boolean
    ''' <summary>
    ''' The text comes back through strText, limited by Length. The number returned is whatever the
    ''' implementer computes; SalAxHost passes its Text to SalControlWindow.GetText.
    ''' </summary>
    Function GetText(ByRef strText As String, ByVal Length As Long) As Long
    Function GetNextChild(ByVal lngTypeMask As Long) As ISalWindow
    Function WindowClassName() As String
    Function WindowGetProperty(ByVal Name As String, ByRef Value As String) As Boolean

    ''' <summary>
    ''' The getters return through ByRef SalDecimal, while the setters take plain Decimal. A caller
    ''' reading a position and writing it back has to convert between the two types.
    ''' </summary>
    Function GetLocation(ByRef X As SalDecimal, ByRef Y As SalDecimal) As Boolean
    Function SetLocation(ByVal X As Decimal, ByVal Y As Decimal) As Boolean
    Function MoveObject(ByVal X As Decimal, ByVal Y As Decimal) As Boolean
    Function GetSize(ByRef Width As SalDecimal, ByRef Height As SalDecimal) As Boolean
    Function SetSize(ByVal Width As Decimal, ByVal Height As Decimal) As Boolean
    ''' <summary>
    ''' bVertical picks the axis. SalAxHost passes itself to SalWindows, so the conversion is made
    ''' relative to that window.
    ''' </summary>
    Function FormUnitsToPixels(ByVal FormUnits As Decimal, ByVal bVertical As Boolean) As Long
    Function PixelsToFormUnits(ByVal NumPixels As Long, ByVal bVertical As Boolean) As Decimal

    ''' <summary>
    ''' lngType picks which of the window's cursors is set or cleared.
    ''' </summary>
    Function CursorSet(ByVal curResource As Object, ByVal lngType As Long) As Boolean
    Function CursorSetFile(ByVal sFile As String, ByVal lngType As Long) As Boolean
    Function CursorClear(ByVal lngType As Long) As Boolean

    Function FontSet(ByVal FontName As String, ByVal Size As Long, ByVal EnhancementFlags As Long) As Boolean
    ''' <summary>
    ''' The four FontGet overloads cover each SalLong/SalDecimal combination of size and flags, so a
    ''' caller can pass whichever number type its variables have. SalAxHost sends all four through
    ''' the SalLong/SalLong form and converts afterwards.
    ''' </summary>
    Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalLong) As Boolean
    Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalLong) As Boolean
    Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalDecimal) As Boolean
    Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalDecimal) As Boolean
    ''' <summary>
    ''' salColorIndex takes values such as the Api.Enums.windowAttributes members.
    ''' </summary>
    Function SalColorGet(ByVal salColorIndex As Long) As Long
    Function SalColorSet(ByVal salColorIndex As Long, ByVal salColor As Long) As Boolean

    Function ContextMenuSetPopup(ByVal menuName As SalContextMenu, ByVal flags As Long) As Boolean
    Function TrackPopupMenu(ByVal menuName As SalContextMenu, ByVal flags As Long, ByVal xPos As Long, ByVal yPos As Long) As Boolean
    Function StatusGetText(ByRef Text As String, ByVal MaxLen As Long) As Long
    Function StatusSetText(ByVal Text As String) As Boolean

    ''' <summary>
    ''' SalAxHost keeps these flags in a field of its own and returns them without asking the
    ''' element.
    ''' </summary>
    Function VisWinGetFlags() As Long
    Function VisWinSetFlags(ByVal WinFlags As Long, ByVal bState As Boolean) As Boolean
    Function VisWinSetStyle(ByVal Style As Long, ByVal bState As Boolean) As Boolean
    Function VisWinGetText() As String
End Interface

End Namespace
