Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalTreeView

    ' ISalWindow: the control as a SAL window, through SalControlWindow.
    Protected m_NormalCursor As System.Windows.Input.Cursor
    ''' <summary>
    ''' The normal, drag and no-drag cursors are read in this file only as arguments to
    ''' SalControlWindow.SetCursor, always passed together in the same order, and no method here
    ''' assigns them itself.
    ''' </summary>
    Protected m_DragCursor As System.Windows.Input.Cursor
    Protected m_NoDragCursor As System.Windows.Input.Cursor
    ''' <summary>
    ''' WindowGetProperty hands this collection to SalWindows.GetSalProperty as the store to search,
    ''' and no method in this file assigns it.
    ''' </summary>
    Private m_SalProperties As SalPropertyCollection
    ''' <summary>
    ''' Holds the flag bits that VisWinGetFlags reports; it is 0 until the first VisWinSetFlags call
    ''' replaces it.
    ''' </summary>
    Private m_VisWinFlags As Long

    ''' <summary>
    ''' The window a class instance of the program stands for (its SAL root): when set, it gives
    ''' the parent form and the class name.
    ''' </summary>
    Private m_AltRoot As ISalWindow

    ''' <summary>
    ''' Setting a root changes both ParentForm and WindowClassName, and passing Nothing makes both
    ''' fall back to this control's own values.
    ''' </summary>
    Protected Sub SetAltRoot(ByVal newRoot As ISalWindow)
        m_AltRoot = newRoot
    End Sub

    Private ReadOnly Property ISalWindow_ParentForm() As ISalParentWindow Implements ISalWindow.ParentForm
        Get
            ' With no alternate root, the parent form is searched for starting from this control;
            ' with one, the root's own ParentForm answers, so the tree reports the same form as
            ' the window it stands for.
            Return If(m_AltRoot Is Nothing, SalWindows.FindParentForm(Me), m_AltRoot.ParentForm)
        End Get
    End Property

    Public Overridable ReadOnly Property ControlType() As Long Implements ISalWindow.ControlType
        Get
            ' Overridable so that derived tree types can report another type constant; here it is
            ' always the tree-control type.
            Return SalWindows.TYPE_TreeControl
        End Get
    End Property

    ''' <summary>
    ''' Enabled, Visible and Text forward straight to the control's own properties, with no
    ''' conversion or checks.
    ''' </summary>
    Private Property ISalWindow_Enabled() As Boolean Implements ISalWindow.Enabled
        Get
            Return Me.Enabled
        End Get
        Set(ByVal value As Boolean)
            Me.Enabled = value
        End Set
    End Property

    Private Property ISalWindow_Visible() As Boolean Implements ISalWindow.Visible
        Get
            Return Me.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.Visible = value
        End Set
    End Property

    Private Property ISalWindow_Text() As String Implements ISalWindow.Text
        Get
            Return Me.Text
        End Get
        Set(ByVal value As String)
            Me.Text = value
        End Set
    End Property

    Private Sub ISalWindow_OnTick(ByVal sender As Object, ByVal e As System.EventArgs) Implements ISalWindow.OnTick
        ' Both this control and the timer that raised the tick are passed on, so the shared
        ' handler can tell which timer fired.
        SalControlWindow.OnTick(Me, sender)
    End Sub

    Public Function BringWindowToTop() As Boolean Implements ISalWindow.BringWindowToTop
        Return SalControlWindow.BringWindowToTop(Me)
    End Function

    Public Function Center() As Boolean Implements ISalWindow.Center
        Return SalControlWindow.Center(Me)
    End Function

    Private Function ISalWindow_Invalidate() As Boolean Implements ISalWindow.Invalidate
        ' Reports True without checking anything: InvalidateVisual only requests a redraw, while
        ' Update below runs UpdateLayout before returning.
        Me.InvalidateVisual()
        Return True
    End Function

    Private Function ISalWindow_Update() As Boolean Implements ISalWindow.Update
        Me.UpdateLayout()
        Return True
    End Function

    Public Function PutFocus() As Boolean Implements ISalWindow.PutFocus
        Return SalControlWindow.PutFocus(Me)
    End Function

    Public Function GetState() As Long Implements ISalWindow.GetState
        Return SalControlWindow.GetState(Me)
    End Function

    Public Function GetItemName(ByRef strItemName As String) As Boolean Implements ISalWindow.GetItemName
        ' Always succeeds and returns the control's Name as it is, even when that is empty.
        strItemName = Me.Name
        Return True
    End Function

    Public Function GetText(ByRef strText As String, ByVal Length As Long) As Long Implements ISalWindow.GetText
        ' The current Text and the caller's Length go to the shared helper, which fills strText;
        ' the returned count comes from that helper.
        Return SalControlWindow.GetText(Me.Text, strText, Length)
    End Function

    Public Function GetNextChild(ByVal lngTypeMask As Long) As ISalWindow Implements ISalWindow.GetNextChild
        ' This control is passed twice, as the window that owns the children and as the place the
        ' search starts from.
        Return SalControlWindow.GetNextChild(Me, Me, lngTypeMask)
    End Function

    Public Function WindowClassName() As String Implements ISalWindow.WindowClassName
        ' The runtime type is used, so a derived control reports its own class name; with an
        ' alternate root set, the root's type name is returned instead.
        Return If(m_AltRoot Is Nothing, Me, m_AltRoot).GetType().Name
    End Function

    Public Function WindowGetProperty(ByVal Name As String, ByRef Value As String) As Boolean Implements ISalWindow.WindowGetProperty
        Return SalWindows.GetSalProperty(m_SalProperties, Name, Value)
    End Function

    Public Function GetLocation(ByRef X As SalDecimal, ByRef Y As SalDecimal) As Boolean Implements ISalWindow.GetLocation
        Return SalControlWindow.GetLocation(Me, X, Y)
    End Function

    Public Function SetLocation(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.SetLocation
        Return SalControlWindow.SetLocation(Me, X, Y)
    End Function

    Public Function MoveObject(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.MoveObject
        Return SalControlWindow.MoveObject(Me, X, Y)
    End Function

    Public Function GetSize(ByRef Width As SalDecimal, ByRef Height As SalDecimal) As Boolean Implements ISalWindow.GetSize
        Return SalControlWindow.GetSize(Me, Width, Height)
    End Function

    Public Function SetSize(ByVal Width As Decimal, ByVal Height As Decimal) As Boolean Implements ISalWindow.SetSize
        Return SalControlWindow.SetSize(Me, Width, Height)
    End Function

    Public Function FormUnitsToPixels(ByVal FormUnits As Decimal, ByVal bVertical As Boolean) As Long Implements ISalWindow.FormUnitsToPixels
        ' Both conversions take this control as the window whose form units and pixels are
        ' measured.
        Return SalWindows.FormUnitsToPixels(FormUnits, bVertical, Me)
    End Function

    Public Function PixelsToFormUnits(ByVal NumPixels As Long, ByVal bVertical As Boolean) As Decimal Implements ISalWindow.PixelsToFormUnits
        Return SalWindows.PixelsToFormUnits(NumPixels, bVertical, Me)
    End Function

    Public Function CursorSet(ByVal curResource As Object, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSet
        ' The resource is converted first, and if no cursor results the call returns False before
        ' SetCursor runs.
        Dim crs As System.Windows.Input.Cursor = SalControlWindow.ToCursor(curResource)
        If crs Is Nothing Then Return False
        Return SalControlWindow.SetCursor(Me, crs, lngType, m_NormalCursor, m_DragCursor, m_NoDragCursor)
    End Function

    Public Function CursorSetFile(ByVal sFile As String, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSetFile
        ' Same path as CursorSet, except the cursor is built from a file path.
        Dim crs As System.Windows.Input.Cursor = SalControlWindow.ToCursor(sFile)
        If crs Is Nothing Then Return False
        Return SalControlWindow.SetCursor(Me, crs, lngType, m_NormalCursor, m_DragCursor, m_NoDragCursor)
    End Function

    Public Function CursorClear(ByVal lngType As Long) As Boolean Implements ISalWindow.CursorClear
        ' Passes Nothing as the cursor; this is the only one of the three cursor methods that
        ' reaches SetCursor without a cursor object.
        Return SalControlWindow.SetCursor(Me, Nothing, lngType, m_NormalCursor, m_DragCursor, m_NoDragCursor)
    End Function

    Public Function FontSet(ByVal FontName As String, ByVal Size As Long, ByVal EnhancementFlags As Long) As Boolean Implements ISalWindow.FontSet
        Return SalControlWindow.FontSet(Me, FontName, Size, EnhancementFlags)
    End Function

    Public Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
        ' Only this overload fills the caller's variables directly; the other three read into
        ' SalLong locals and convert afterwards.
        Return SalControlWindow.FontGet(Me, FontName, Size, EnhancementFlags)
    End Function

    Public Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
        Dim longSize As SalLong
        Dim result As Boolean = SalControlWindow.FontGet(Me, FontName, longSize, EnhancementFlags)
        ' The conversion runs even when FontGet returned False, so Size is overwritten whatever
        ' the result; a size of 10 comes back as the SalDecimal 10.
        Size = longSize.ToSalDecimal()
        Return result
    End Function

    Public Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
        Dim longFlags As SalLong
        Dim result As Boolean = SalControlWindow.FontGet(Me, FontName, Size, longFlags)
        ' As above, except here the flags are converted and Size is filled directly.
        EnhancementFlags = longFlags.ToSalDecimal()
        Return result
    End Function

    Public Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
        Dim longSize, longFlags As SalLong
        Dim result As Boolean = SalControlWindow.FontGet(Me, FontName, longSize, longFlags)
        ' Both values are converted after the single helper call, and both are written even on
        ' failure.
        Size = longSize.ToSalDecimal()
        EnhancementFlags = longFlags.ToSalDecimal()
        Return result
    End Function

    Public Function SalColorGet(ByVal salColorIndex As Long) As Long Implements ISalWindow.SalColorGet
        Return SalControlWindow.SalColorGet(Me, salColorIndex)
    End Function

    Public Function SalColorSet(ByVal salColorIndex As Long, ByVal salColor As Long) As Boolean Implements ISalWindow.SalColorSet
        Return SalControlWindow.SalColorSet(Me, salColorIndex, salColor)
    End Function

    Public Function ContextMenuSetPopup(ByVal menuName As SalContextMenu, ByVal flags As Long) As Boolean Implements ISalWindow.ContextMenuSetPopup
        Return SalControlWindow.ContextMenuSetPopup(Me, menuName, flags)
    End Function

    Public Function TrackPopupMenu(ByVal menuName As SalContextMenu, ByVal flags As Long, ByVal xPos As Long, ByVal yPos As Long) As Boolean Implements ISalWindow.TrackPopupMenu
        ' Unlike ContextMenuSetPopup, this goes through SalWindows rather than SalControlWindow,
        ' and the x and y position is passed through unchanged.
        Return SalWindows.TrackPopupMenuHelper(Me, menuName, flags, xPos, yPos)
    End Function

    Public Function StatusGetText(ByRef Text As String, ByVal MaxLen As Long) As Long Implements ISalWindow.StatusGetText
        Return SalControlWindow.StatusGetText(Me, Text, MaxLen)
    End Function

    Public Function StatusSetText(ByVal Text As String) As Boolean Implements ISalWindow.StatusSetText
        Return SalControlWindow.StatusSetText(Me, Text)
    End Function

    Public Function VisWinGetFlags() As Long Implements ISalWindow.VisWinGetFlags
        ' Returns the cached bits as they are, without asking the helper.
        Return m_VisWinFlags
    End Function

    Public Function VisWinSetFlags(ByVal WinFlags As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetFlags
        ' The helper gets the old bits, the bits to change and bState, and its result replaces the
        ' cache; the method reports True whatever the helper returned.
        m_VisWinFlags = SalControlWindow.VisWinSetFlags(Me, m_VisWinFlags, WinFlags, bState)
        Return True
    End Function

    Public Function VisWinSetStyle(ByVal Style As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetStyle
        ' The helper receives only the fixed class-name string and Style, not this instance.
        Return SalControlWindow.VisWinSetStyle("SalTreeView", Style)
    End Function

    Public Function VisWinGetText() As String Implements ISalWindow.VisWinGetText
        ' Returns the same value as the Text property.
        Return Me.Text
    End Function

End Class
End Namespace
