' SalBox adapts a group-box control to the ISalWindow and IMessageable interfaces, so runtime code
' can drive it like any other window. Positions and sizes cross the interface in form units and
' are converted to pixels by SalWindows helpers, scaled against the enclosing form. Fonts, colors
' and timer ticks are translated the same way; ticks arrive as SAM_Timer messages. An optional
' alternate root, set by subclasses, redirects parent-form and class-name lookups. SalGroupBox
' only fixes the control type. SalFrame also tracks border style and corners, and rebuilds
' DisplayStyle whenever either changes.
Imports System.Drawing
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports System.Windows

Namespace Windows
Public Class SalBox
    Inherits GroupBox
    Implements ISalWindow, IMessageable

    ''' <summary>
    ''' When set, ParentForm and WindowClassName answer for this window instead of for the box
    ''' itself; Nothing means the box answers for itself.
    ''' </summary>
    Private m_AltRoot As ISalWindow

    ''' <summary>
    ''' Only subclasses can redirect lookups; passing Nothing restores the default behaviour of
    ''' ParentForm and WindowClassName.
    ''' </summary>
    Protected Sub SetAltRoot(ByVal newRoot As ISalWindow)
        Me.m_AltRoot = newRoot
    End Sub 'SetAltRoot

#Region " Constructor "

    ''' <summary>
    ''' Protected, so a SalBox is only ever built through a subclass such as SalGroupBox or
    ''' SalFrame.
    ''' </summary>
    Protected Sub New()
    End Sub 'New

#End Region

#Region " Late Dynamic Night "

    Public Function LateGet(ByVal varName As String) As Object
    End Function 'LateGet

    Public Function LateGet(ByVal varname As String, ByVal errorOnNotFound As Boolean) As Object
    End Function 'LateGet

    Public Sub LateSet(ByVal varName As String, ByVal newValue As Object)
    End Sub 'LateSet

    Public Sub LateSet(ByVal varName As String, ByVal newValue As Object, ByVal errorOnNotFound As Boolean)
    End Sub 'LateSet

#End Region

#Region " IMessageable "

    Friend Sub FireClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireClassEvent
    End Sub
    Friend Sub FireNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent
    End Sub
    Friend Sub FireUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireUserEvent
    End Sub

    Friend Shadows ReadOnly Property hwnd() As Int32 Implements IMessageable.hwnd
        Get
            ' The native handle is narrowed to a 32-bit value for the messaging interface.
            Return Me.Handle.ToInt32

        End Get
    End Property

#End Region

    Public Function BringWindowToTop() As Boolean Implements ISalWindow.BringWindowToTop
        ' BringToFront only changes the z-order among sibling controls; the result is always True.
        Me.BringToFront()
        Return True
    End Function


    Public Function Center() As Boolean Implements ISalWindow.Center
        ' Centering uses the form's initial size, not its current size, and Math.Round rounds
        ' halves to even. With InitialWidth 600 and Width 203, (600 - 203) / 2 = 198.5, which
        ' rounds to 198.
        Me.Left = CInt(Math.Round((Me.FindForm.InitialWidth - Width) / 2, 0))
        Me.Top = CInt(Math.Round((Me.FindForm.InitialHeight - Height) / 2, 0))
        Return True
    End Function


    Public Function ContextMenuSetPopup(ByVal menuName As SalContextMenu, ByVal flags As Long) As Boolean Implements ISalWindow.ContextMenuSetPopup
    End Function

    ''' <summary>
    ''' Overridable so subclasses can report their own kind; SalFrame returns TYPE_Frame.
    ''' </summary>
    Public Overridable ReadOnly Property ControlType() As Long Implements ISalWindow.ControlType
        Get
            Return SalWindows.TYPE_GroupBox

        End Get
    End Property

    Public Function CursorClear(ByVal lngType As Long) As Boolean Implements ISalWindow.CursorClear
    End Function

    Public Function CursorSet(ByVal curResource As Object, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSet
    End Function


    Public Function CursorSet(ByVal curResource() As Byte, ByVal lngType As Long) As Boolean
    End Function

    Public Function CursorSetFile(ByVal sFile As String, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSetFile
    End Function

    ''' <summary>
    ''' Shadows the base property only so it can be bound to the interface; reads and writes pass
    ''' straight through to the base.
    ''' </summary>
    Public Shadows Property Enabled() As Boolean Implements ISalWindow.Enabled
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' CLng rounds a fractional point size to the nearest whole number, halves to even, so 8.5
    ''' becomes 8. The four style booleans are packed into one flag value by SalWindows.FontGet.
    ''' </summary>
    Public Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
        FontName = Font.Name
        Size.Value = CLng(Me.Font.Size)
        EnhancementFlags.Value = SalWindows.FontGet(Font.Bold, Font.Italic, Font.Strikeout, Font.Underline)
        Return True
    End Function

    ''' <summary>
    ''' The incoming Size only supplies a SalLong container. The SalLong overload fills it, and the
    ''' result is converted back and assigned through ByRef.
    ''' </summary>
    Public Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
        Dim bResult As Boolean
        Dim lngSize As SalLong = Size.ToSalLong()
        bResult = FontGet(FontName, lngSize, EnhancementFlags)
        Size = lngSize.ToSalDecimal()
        Return bResult
    End Function
    ''' <summary>
    ''' Same conversion pattern as above, applied to the flags argument instead of the size.
    ''' </summary>
    Public Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
        Dim bResult As Boolean
        Dim lngFlags As SalLong = EnhancementFlags.ToSalLong()
        bResult = FontGet(FontName, Size, lngFlags)
        EnhancementFlags = lngFlags.ToSalDecimal()
        Return bResult
    End Function

    ''' <summary>
    ''' Converts both arguments to SalLong, calls the all-SalLong overload, then writes both results
    ''' back as SalDecimal.
    ''' </summary>
    Public Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
        Dim bResult As Boolean
        Dim lngFlags As SalLong
        Dim lngSize As SalLong = Size.ToSalLong()
        lngFlags = EnhancementFlags.ToSalLong()
        bResult = FontGet(FontName, lngSize, lngFlags)
        Size = lngSize.ToSalDecimal()
        EnhancementFlags = lngFlags.ToSalDecimal()
        Return bResult
    End Function

    ''' <summary>
    ''' The font built from the name, size and flags is assigned first. Success is then judged by
    ''' whether Font reads back as something other than Nothing.
    ''' </summary>
    Public Function FontSet(ByVal FontName As String, ByVal Size As Long, ByVal EnhancementFlags As Long) As Boolean Implements ISalWindow.FontSet
        Me.Font = SalWindows.FontSet(FontName, Size, EnhancementFlags)
        Return Not Me.Font Is Nothing
    End Function

    ''' <summary>
    ''' Scaling depends on the containing form, so the same number of form units can give different
    ''' pixel counts on different forms.
    ''' </summary>
    Public Function FormUnitsToPixels(ByVal FormUnits As Decimal, ByVal bVertical As Boolean) As Long Implements ISalWindow.FormUnitsToPixels
        Return SalWindows.FormUnitsToPixels(FormUnits, bVertical, MyBase.FindForm())
    End Function

    Public Function GetItemName(ByRef strItemName As String) As Boolean Implements ISalWindow.GetItemName
        strItemName = Name
        Return True
    End Function

    Public Function GetLocation(ByRef X As SalDecimal, ByRef Y As SalDecimal) As Boolean Implements ISalWindow.GetLocation
        ' Converts the current pixel position back into form units; the Boolean selects the
        ' horizontal or vertical scale.
        X.Value = SalWindows.PixelsToFormUnits(CLng(Me.Left), False, MyBase.FindForm())
        Y.Value = SalWindows.PixelsToFormUnits(CLng(Me.Top), True, MyBase.FindForm())
        Return True
    End Function

    Public Function GetNextChild(ByVal lngTypeMask As Long) As ISalWindow Implements ISalWindow.GetNextChild
        ' Walks up to the nearest ancestor that implements ISalParentWindow and lets it pick the
        ' next child that matches the type mask, starting after this box.
        Dim frmParent As ISalParentWindow = DirectCast(Form.GetAncestorOfType(Me, GetType(ISalParentWindow)), ISalParentWindow)
        Return frmParent.GetNextChildHelper(Me, lngTypeMask)
    End Function

    Public Function GetSize(ByRef Width As SalDecimal, ByRef Height As SalDecimal) As Boolean Implements ISalWindow.GetSize
        ' Size comes from Utils.GetWidth and Utils.GetHeight rather than the Width and Height
        ' properties, then is converted to form units per axis.
        Width.Value = SalWindows.PixelsToFormUnits(CLng(Utils.GetWidth(Me)), False, MyBase.FindForm())
        Height.Value = SalWindows.PixelsToFormUnits(CLng(Utils.GetHeight(Me)), True, MyBase.FindForm())
        Return True
    End Function

    Public Function GetState() As Long Implements ISalWindow.GetState
        ' Only two state codes are ever produced, chosen by visibility alone.
        If Visible Then
            Return 5
        Else
            Return 2
        End If
    End Function

    Public Function GetText(ByRef strText As String, ByVal Length As Long) As Long Implements ISalWindow.GetText
        ' Left returns the whole text when Length is longer than the text or -1, and an empty
        ' string when Length is 0. Any other negative Length throws ArgumentException. The return
        ' value is the number of characters actually copied.
        strText = Microsoft.VisualBasic.Left(MyBase.Text, If(Length = -1, Len(MyBase.Text), CInt(Length)))
        Return strText.Length
    End Function

    ''' <summary>
    ''' Implemented privately so the interface's Invalidate does not clash with the base class
    ''' Invalidate. It always reports True.
    ''' </summary>
    Private Function ISalWindow_Invalidate() As Boolean Implements ISalWindow.Invalidate
        MyBase.Invalidate()
        Return True
    End Function

    ''' <summary>
    ''' The move is relative, not absolute. Each offset is converted to pixels and added to the
    ''' current Left and Top, so calling it twice with the same values moves the box twice as far.
    ''' </summary>
    Public Overloads Function MoveObject(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.MoveObject
        Dim X2 As Integer = CInt(SalWindows.FormUnitsToPixels(X, False, MyBase.FindForm()))
        Dim Y2 As Integer = CInt(SalWindows.FormUnitsToPixels(Y, True, MyBase.FindForm()))

        MyBase.Left = MyBase.Left + X2
        MyBase.Top = MyBase.Top + Y2
        Return True
    End Function

    Friend Sub OnTick(ByVal sender As Object, ByVal e As System.EventArgs)
        If TypeOf sender Is SalTimer Then
            ' A SalTimer sender passes its TimerID as the first message parameter, so handlers can
            ' tell timers apart. Any other sender gets zero in both parameters.
            SalWindows.SendMsg(Me, SalWindows.SAM_Timer, DirectCast(sender, SalTimer).TimerID, SalMsgParam.Zero)
        Else
            SalWindows.SendMsg(Me, SalWindows.SAM_Timer, SalMsgParam.Zero, SalMsgParam.Zero)
        End If
    End Sub

    ''' <summary>
    ''' The interface entry point forwards to the Friend OnTick, so the same handler can also be
    ''' attached directly to timer events.
    ''' </summary>
    Private Sub ISalWindow_OnTick(ByVal sender As Object, ByVal e As System.EventArgs) Implements ISalWindow.OnTick
        OnTick(sender, e)
    End Sub

    Public ReadOnly Property ParentForm() As ISalParentWindow Implements ISalWindow.ParentForm
        Get
            ' With an alternate root set, the lookup is delegated to that window's ParentForm,
            ' which may itself redirect further.
            If Me.m_AltRoot Is Nothing Then
                Return SalWindows.FindParentForm(Me)
            Else
                Return Me.m_AltRoot.ParentForm
            End If
        End Get
    End Property

    Public Function PixelsToFormUnits(ByVal NumPixels As Long, ByVal bVertical As Boolean) As Decimal Implements ISalWindow.PixelsToFormUnits
        Return SalWindows.PixelsToFormUnits(NumPixels, bVertical, MyBase.FindForm())
    End Function

    Public Function PutFocus() As Boolean Implements ISalWindow.PutFocus
    End Function

    Public Function SalColorGet(ByVal salColorIndex As Long) As Long Implements ISalWindow.SalColorGet
        ' Only the window (background) and window-text indexes map to real colors. The transparent
        ' and cell-text indexes, and any other index, return 0.
        Select Case salColorIndex
            Case SalWindows.COLOR_IndexWindow '->  SAM_Color_BtnFace(Frame properties default to this color)
                Return SalWindows.DotNetColorToSalColor(BackColor, salColorIndex)
            Case SalWindows.COLOR_IndexWindowText '->  SAM_Color_BtnText
                Return SalWindows.DotNetColorToSalColor(ForeColor, salColorIndex)
            Case SalWindows.COLOR_IndexTransparent '->  SAM_Color_ToolBackground
                Return 0 ' no equivalent color within .NET, yet
            Case SalWindows.COLOR_IndexCellText '->  SAM_Color_ToolText
                Return 0 ' no equivalent color within .NET, yet
        End Select

        Return 0
    End Function

    Public Function SalColorSet(ByVal salColorIndex As Long, ByVal salColor As Long) As Boolean Implements ISalWindow.SalColorSet
        ' Returns True only for the two indexes that map to BackColor or ForeColor. Every other
        ' index leaves the colors unchanged and returns False.
        Select Case salColorIndex
            Case SalWindows.COLOR_IndexWindow '->  SAM_Color_BtnFace(Frame properties default to this color)
                BackColor = SalWindows.SalColorToDotNetColor(salColor, salColorIndex)
                Return True
            Case SalWindows.COLOR_IndexWindowText '->  SAM_Color_BtnText
                ForeColor = SalWindows.SalColorToDotNetColor(salColor, salColorIndex)
                Return True
            Case SalWindows.COLOR_IndexTransparent '->  SAM_Color_ToolBackground
                Return False ' no equivalent color within .NET, yet

            Case SalWindows.COLOR_IndexCellText '->  SAM_Color_ToolText
                Return False ' no equivalent color within .NET, yet
        End Select

        Return False
    End Function

    Public Function SetLocation(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.SetLocation
        Try
            ' The location is absolute. After converting it to pixels, the box is pushed past the
            ' first SalToolbar found among the parent's children. For example, Y converting to 10
            ' px with a top-docked toolbar 30 px high gives Top = 40.
            MyBase.Left = CInt(SalWindows.FormUnitsToPixels(X, False, MyBase.FindForm()))
            MyBase.Top = CInt(SalWindows.FormUnitsToPixels(Y, True, MyBase.FindForm()))
            'Adjust location of this control after any dock menu or toolbar
            If Not (Me.ParentControl Is Nothing) Then
                For Each ctlTmp As IControl In Me.ParentControl.Controls
                    If TypeOf ctlTmp Is SalToolbar Then
                        If CType(ctlTmp, SalToolbar).Dock = DockStyle.Top Then
                            MyBase.Top = MyBase.Top + ctlTmp.Height
                        ElseIf CType(ctlTmp, SalToolbar).Dock = DockStyle.Left Then
                            MyBase.Left = MyBase.Left + ctlTmp.Width
                        End If
                        ' Only the first toolbar found is considered. A toolbar docked at another
                        ' edge still ends the search, with no shift.
                        Exit For
                    End If
                Next ctlTmp
            End If
            Return True
        Catch ex As Exception
            SalTrace.WriteLine("SalGroupBox", "SetLocation", ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    Public Function SetSize(ByVal Width As Decimal, ByVal Height As Decimal) As Boolean Implements ISalWindow.SetSize
        ' Sets an absolute size, converted per axis. Unlike SetLocation, no toolbar adjustment is
        ' made.
        MyBase.Width = CInt(SalWindows.FormUnitsToPixels(Width, False, MyBase.FindForm()))
        MyBase.Height = CInt(SalWindows.FormUnitsToPixels(Height, True, MyBase.FindForm()))
        Return True
    End Function
    Public Function StatusGetText(ByRef Text As String, ByVal MaxLen As Long) As Long Implements ISalWindow.StatusGetText
    End Function

    Public Function StatusSetText(ByVal Text As String) As Boolean Implements ISalWindow.StatusSetText
    End Function

    ''' <summary>
    ''' Overridden only so the base Text can serve as the interface's Text.
    ''' </summary>
    Public Overrides Property Text() As String Implements ISalWindow.Text
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
        End Set
    End Property

    Public Function TrackPopupMenu(ByVal menuName As SalContextMenu, ByVal flags As Long, ByVal xPos As Long, ByVal yPos As Long) As Boolean Implements ISalWindow.TrackPopupMenu
    End Function
    ''' <summary>
    ''' Implemented privately to avoid clashing with the base Update. It repaints pending invalid
    ''' regions and always reports True.
    ''' </summary>
    Private Function ISalWindow_Update() As Boolean Implements ISalWindow.Update
        MyBase.Update()
        Return True
    End Function

    ''' <summary>
    ''' Private, so it is reachable only through ISalWindow or inside the class. GetState relies on
    ''' it.
    ''' </summary>
    Private Property Visible() As Boolean Implements ISalWindow.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Visible = Value
        End Set
    End Property

    Public Function VisWinGetFlags() As Long Implements ISalWindow.VisWinGetFlags
    End Function
    ''' <summary>
    ''' Returns the same caption that the Text property exposes.
    ''' </summary>
    Public Function VisWinGetText() As String Implements ISalWindow.VisWinGetText
        Return Me.Text
    End Function
    Public Function VisWinSetFlags(ByVal WinFlags As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetFlags
    End Function
    Public Function VisWinSetStyle(ByVal Style As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetStyle
        Try
            Dim strUnimplemented As String

            ' No style is supported, so every call falls to Case Else. It logs a warning that
            ' names the style when SalWindows recognizes it, uses a generic message otherwise, and
            ' returns False.
            Select Case Style
                Case Else
                    strUnimplemented = SalWindows.GetVisWinSetStyle(Style)
                    If strUnimplemented <> String.Empty Then
                        SalTrace.WriteLine("SalBox", "VisWinSetStyle", strUnimplemented + " window style is not currently implemented.", TraceLevel.Warning)
                    Else
                        SalTrace.WriteLine("SalBox", "VisWinSetStyle", "This ES_*/WS_* window style is not currently implemented.", TraceLevel.Warning)
                    End If
            End Select
            Return False
        Catch ex As Exception
            SalTrace.WriteLine("SalBox", "VisWinSetStyle", "Exception occurred: " + ex.Message, TraceLevel.Error)
        End Try
    End Function
    Public Function WindowClassName() As String Implements ISalWindow.WindowClassName
        ' Reports the runtime type name, so a SalFrame answers "SalFrame". With an alternate root
        ' set, that window's type name is used instead.
        If Me.m_AltRoot Is Nothing Then
            Return Me.GetType().Name
        Else
            Return Me.m_AltRoot.GetType().Name
        End If
    End Function

    Public Function WindowGetProperty(ByVal Name As String, ByRef Value As String) As Boolean Implements ISalWindow.WindowGetProperty
    End Function
End Class 'SalBox


''' <summary>
'''     Wrapper for the .NET WPF GroupBox that implements the ISalWindow interface.
''' </summary>

Public Class SalGroupBox
    Inherits SalBox
    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides ReadOnly Property ControlType() As Long
        Get
            Return SalWindows.TYPE_GroupBox

        End Get
    End Property

End Class 'SalGroupBox
''' <summary>
'''     Implements the ISalWindow interface for a frame drawn on a WPF group box.
''' </summary>

Public Class SalFrame
    Inherits SalBox

#Region " Properties "

    ''' <summary>
    ''' Frames start with a plain line border. m_Corner starts at the enum's default value, which
    ''' does not select the corner variants.
    ''' </summary>
    Private m_BorderStyle As BorderStyle = BorderStyle.Line
    Private m_Corner As Corners

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Only colors are set here. DisplayStyle is first derived when Corners or BorderStyle is
    ''' assigned.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        BorderColor = Color.Black
        BackColor = Color.Transparent

    End Sub


    ''' <summary>
    ''' Each assignment recomputes DisplayStyle from both stored settings, so the two can be set in
    ''' either order.
    ''' </summary>
    Public Property Corners() As Corners
        Get
            Return m_Corner
        End Get
        Set(ByVal Value As Corners)
            m_Corner = Value
            SetDisplayStyle()
        End Set
    End Property

    ''' <summary>
    ''' Like Corners, each assignment triggers SetDisplayStyle with the current corner setting.
    ''' </summary>
    Public Property BorderStyle() As BorderStyle
        Get
            Return m_BorderStyle
        End Get
        Set(ByVal Value As BorderStyle)
            m_BorderStyle = Value

            SetDisplayStyle()
        End Set
    End Property
#End Region

    ''' <summary>
    ''' A border style of None always wins, whatever the corners are. Otherwise Corners.Corner
    ''' selects the corner variants and any other corners value selects the box variants. For
    ''' example, InsetRectangle3D gives Well with corners and Etched without. A border style not
    ''' listed leaves DisplayStyle unchanged.
    ''' </summary>
    Private Sub SetDisplayStyle()

        If m_BorderStyle = Wpf.Emulation.BorderStyle.None Then
            DisplayStyle = Wpf.Emulation.DisplayStyle.None
        ElseIf m_Corner = Wpf.Emulation.Corners.Corner Then
            Select Case m_BorderStyle
                Case Wpf.Emulation.BorderStyle.Line
                    DisplayStyle = Wpf.Emulation.DisplayStyle.BoxCorner
                Case Wpf.Emulation.BorderStyle.RoundedRectangle2D
                    DisplayStyle = Wpf.Emulation.DisplayStyle.BoxCorner3D
                Case Wpf.Emulation.BorderStyle.InsetRectangle3D
                    DisplayStyle = Wpf.Emulation.DisplayStyle.Well
                Case Wpf.Emulation.BorderStyle.SunkenRectangle3D
                    DisplayStyle = Wpf.Emulation.DisplayStyle.BoxCorner3DRC
            End Select
        Else
            Select Case m_BorderStyle
                Case Wpf.Emulation.BorderStyle.Line
                    DisplayStyle = Wpf.Emulation.DisplayStyle.Box
                Case Wpf.Emulation.BorderStyle.RoundedRectangle2D
                    DisplayStyle = Wpf.Emulation.DisplayStyle.Box3DRC
                Case Wpf.Emulation.BorderStyle.InsetRectangle3D
                    DisplayStyle = Wpf.Emulation.DisplayStyle.Etched
                Case Wpf.Emulation.BorderStyle.SunkenRectangle3D
                    DisplayStyle = Wpf.Emulation.DisplayStyle.Box3D
            End Select
        End If
    End Sub

#Region " ISalWindow Functions Implemented Natively "

    ''' <summary>
    ''' Overrides the group-box type reported by SalBox, so callers can tell frames apart from group
    ''' boxes.
    ''' </summary>
    Public Overrides ReadOnly Property ControlType() As Long
        Get
            Return SalWindows.TYPE_Frame
        End Get
    End Property
#End Region

    Protected Overrides Sub OnPropertyChanged(ByVal arg As System.Windows.DependencyPropertyChangedEventArgs)
        ' The base handler runs first. Afterwards, a change to BorderThickness is mirrored into
        ' LineThickness using only the bottom edge's value.
        MyBase.OnPropertyChanged(arg)
        If arg.[Property] Is System.Windows.Controls.Control.BorderThicknessProperty Then
            LineThickness = BorderThickness.Bottom
        End If

    End Sub

End Class 'SalFrame
End Namespace
