' SalLabel adapts an emulated WPF label so that runtime code can drive it through the ISalWindow,
' IMessageable and IVariableLookup interfaces like any other window. Position and size calls
' convert between form units and pixels through SalWindows helpers, using the form that contains
' the label as the scale reference. Font and colour calls translate between Sal values and the
' control's Font, BackColor and ForeColor. A derived class can call SetAltRoot to redirect
' ParentForm and WindowClassName to another window.
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports System.Windows

Namespace Windows
Public Class SalLabel
    Inherits Wpf.Emulation.Label
    Implements ISalWindow, IMessageable, IVariableLookup


    ''' <summary>
    ''' When set, ParentForm delegates to this window and WindowClassName reports its type name;
    ''' when Nothing, the label answers for itself.
    ''' </summary>
    Private m_AltRoot As ISalWindow

    ''' <summary>
    ''' Protected, so only derived classes can redirect the root; passing Nothing restores the
    ''' label's own answers.
    ''' </summary>
    Protected Sub SetAltRoot(ByVal newRoot As ISalWindow)
        m_AltRoot = newRoot
    End Sub


    ''' <summary>
    ''' Every name yields Nothing because the label holds no variables that can be looked up by
    ''' name.
    ''' </summary>
    Public Function LateGet(ByVal varName As String) As Object Implements IVariableLookup.LateGet
        Return Nothing
    End Function

    ''' <summary>
    ''' errorOnNotFound has no effect, so no error is raised for an unknown name and Nothing is
    ''' returned.
    ''' </summary>
    Public Function LateGet(ByVal varName As String, ByVal errorOnNotFound As Boolean) As Object Implements IVariableLookup.LateGet
        Return Nothing
    End Function

    ''' <summary>
    ''' The value is discarded for any name, and both LateSet overloads behave the same way.
    ''' </summary>
    Public Sub LateSet(ByVal varName As String, ByVal newValue As Object) Implements IVariableLookup.LateSet
    End Sub

    Public Sub LateSet(ByVal varName As String, ByVal newValue As Object, ByVal errorOnNotFound As Boolean) Implements IVariableLookup.LateSet
    End Sub

    ''' <summary>
    ''' The message arguments arrive by reference but are left unchanged, as they are by the native
    ''' and user hooks below.
    ''' </summary>
    Friend Sub FireClassEvent(ByRef MsgEventArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs) Implements IMessageable.FireClassEvent
    End Sub

    Friend Sub FireNativeEvent(ByRef MsgEventArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent
    End Sub

    Friend Sub FireUserEvent(ByRef MsgEventArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs) Implements IMessageable.FireUserEvent
    End Sub

    Friend ReadOnly Property hwnd() As Integer Implements IMessageable.hwnd
        Get
            ' Exposes the control's handle as a 32-bit integer for message-based callers.
            Return Handle.ToInt32
        End Get
    End Property


    Public Function BringWindowToTop() As Boolean Implements ISalWindow.BringWindowToTop
        ' Raises the label in the z-order among its siblings and reports success unconditionally.
        Me.BringToFront()
        Return True
    End Function

    Public Function Center() As Boolean Implements ISalWindow.Center
        ' Centering uses the form's InitialWidth and InitialHeight, not its current size. For
        ' example, InitialWidth 401 and Width 100 give 150.5, which CInt rounds to the even value
        ' 150. If FindForm returns Nothing, the member access throws.
        Me.Left = CInt((CType(Me.FindForm, Form).InitialWidth - Me.Width) / 2)
        Me.Top = CInt((CType(Me.FindForm, Form).InitialHeight - Me.Height) / 2)

        Return True
    End Function

    Public Function ContextMenuSetPopup(ByVal menuName As SalContextMenu, ByVal flags As Long) As Boolean Implements ISalWindow.ContextMenuSetPopup

    End Function


    Public ReadOnly Property ControlType() As Long Implements ISalWindow.ControlType
        Get
            ' Type-mask searches such as GetNextChild therefore classify the label as background
            ' text.
            Return SalWindows.TYPE_BkgdText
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
    ''' Shadows the base property so it can satisfy the interface, while both read and write the
    ''' same MyBase.Enabled.
    ''' </summary>
    Public Shadows Property Enabled() As Boolean Implements ISalWindow.Enabled
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property

    Public Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
        FontName = Me.Font.Name
        ' CLng uses banker's rounding, so a 10.5 point font reports 10 and an 11.5 point font
        ' reports 12.
        Size.Value = CLng(MyBase.Font.Size)
        ' SalWindows.FontGet packs the bold, italic, strikeout and underline states into one flags
        ' value.
        EnhancementFlags.Value = SalWindows.FontGet(Me.Font.Bold, Me.Font.Italic, Me.Font.Strikeout, Me.Font.Underline)

        Return True

    End Function

    Public Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
        Dim bResult As Boolean
        ' The incoming size is only converted here and never read afterwards, because the core
        ' overload overwrites sizeAsLong.
        Dim sizeAsLong As SalLong = Size.ToSalLong

        bResult = FontGet(FontName, sizeAsLong, EnhancementFlags)

        ' Because the size passes through SalLong, the decimal result is always a whole number.
        Size = sizeAsLong.ToSalDecimal

        Return bResult

    End Function

    Public Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
        Dim bResult As Boolean
        ' This is the same wrapping as above, with the flags going through SalLong and the size
        ' passed straight to the core overload.
        Dim flagsAsLong As SalLong = EnhancementFlags.ToSalLong

        bResult = FontGet(FontName, Size, flagsAsLong)

        EnhancementFlags = flagsAsLong.ToSalDecimal

        Return bResult

    End Function


    Public Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
        Dim bResult As Boolean
        ' Both arguments are wrapped, so this overload forwards to the all-SalLong version.
        Dim sizeAsLong As SalLong = Size.ToSalLong
        Dim flagsAsLong As SalLong = EnhancementFlags.ToSalLong

        bResult = FontGet(FontName, sizeAsLong, flagsAsLong)

        Size = sizeAsLong.ToSalDecimal
        EnhancementFlags = flagsAsLong.ToSalDecimal

        Return bResult

    End Function

    Public Function FontSet(ByVal FontName As String, ByVal Size As Long, ByVal EnhancementFlags As Long) As Boolean Implements ISalWindow.FontSet
        Me.Font = SalWindows.FontSet(FontName, Size, EnhancementFlags)

        ' Success is judged by reading Font back after the assignment rather than by checking the
        ' helper's return value.
        Return Me.Font IsNot Nothing

    End Function


    ''' <summary>
    ''' This is a private explicit implementation, so it does not clash with the base Invalidate
    ''' method it calls.
    ''' </summary>
    Private Function ISalWindow_Invalidate() As Boolean Implements ISalWindow.Invalidate
        Me.Invalidate()

        Return True
    End Function

    Public Function MoveObject(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.MoveObject
        ' Each axis is converted separately because the form-unit scale can differ horizontally
        ' and vertically.
        Dim x_offset As Integer = CInt(SalWindows.FormUnitsToPixels(X, False, Me.FindForm))
        Dim y_offset As Integer = CInt(SalWindows.FormUnitsToPixels(Y, True, Me.FindForm))

        ' The offsets are added to the current position, so this moves the label relative to where
        ' it is. No toolbar adjustment is applied, unlike in SetLocation.
        Me.Left += x_offset
        Me.Top += y_offset

        Return True
    End Function

    Friend Sub OnTick(sender As Object, e As EventArgs) Implements ISalWindow.OnTick

    End Sub

    Public Function FormUnitsToPixels(ByVal FormUnits As Decimal, ByVal bVertical As Boolean) As Long Implements ISalWindow.FormUnitsToPixels
        ' Uses the containing form as the scale reference, as the other geometry members do.
        Return SalWindows.FormUnitsToPixels(FormUnits, bVertical, Me.FindForm)
    End Function

    Public Function GetItemName(ByRef strItemName As String) As Boolean Implements ISalWindow.GetItemName
        strItemName = Me.Name
        Return True
    End Function

    Public Function GetLocation(ByRef X As SalDecimal, ByRef Y As SalDecimal) As Boolean Implements ISalWindow.GetLocation
        ' No toolbar offset is removed here, so after SetLocation with a top-docked toolbar the Y
        ' read back includes that toolbar's height.
        X.Value = SalWindows.PixelsToFormUnits(CLng(Me.Left), False, Me.FindForm)
        Y.Value = SalWindows.PixelsToFormUnits(CLng(Me.Top), True, Me.FindForm)

        Return True
    End Function

    Public Function GetNextChild(ByVal lngTypeMask As Long) As ISalWindow Implements ISalWindow.GetNextChild
        ' Finds the nearest ancestor implementing ISalParentWindow and lets it pick the next
        ' matching sibling. If there is no such ancestor, parentForm is Nothing and the call
        ' throws.
        Dim parentForm As ISalParentWindow = CType(Form.GetAncestorOfType(Me, GetType(ISalParentWindow)), ISalParentWindow)
        Return parentForm.GetNextChildHelper(Me, lngTypeMask)
    End Function

    Public Function GetSize(ByRef Width As SalDecimal, ByRef Height As SalDecimal) As Boolean Implements ISalWindow.GetSize
        ' The size comes from Utils.GetWidth and Utils.GetHeight rather than from the Width and
        ' Height properties that SetSize writes.
        Width.Value = SalWindows.PixelsToFormUnits(CLng(Wpf.Emulation.Utils.GetWidth(Me)), False, Me.FindForm)
        Height.Value = SalWindows.PixelsToFormUnits(CLng(Wpf.Emulation.Utils.GetHeight(Me)), True, Me.FindForm)

        Return True

    End Function

    Public Function GetState() As Long Implements ISalWindow.GetState
        ' Only visibility decides the result; the Enabled state is not consulted.
        If Me.Visible Then
            Return 5
        End If

        Return 2
    End Function

    Public Function GetText(ByRef strText As String, ByVal Length As Long) As Long Implements ISalWindow.GetText
        ' The result may be shorter than Length when the text is shorter. A Length of 0 yields an
        ' empty string, -1 the whole text, and any other negative Length makes Strings.Left throw.
        strText = Strings.Left(Me.Text, If(Length = -1, Len(Me.Text), CInt(Length)))
        ' Returns the length of the text actually produced. For Text "Hello", a Length of 3 gives
        ' "Hel" and 3, while a Length of 10 gives "Hello" and 5. A Length beyond the Integer range
        ' makes CInt throw.
        Return strText.Length
    End Function


    Public Shadows ReadOnly Property ParentForm() As ISalParentWindow Implements ISalWindow.ParentForm
        Get
            ' With an alternate root, the lookup follows that root, which may itself delegate
            ' further.
            If (m_AltRoot Is Nothing) Then
                Return SalWindows.FindParentForm(Me)
            Else
                Return m_AltRoot.ParentForm
            End If
        End Get
    End Property


    Public Function PixelsToFormUnits(ByVal NumPixels As Long, ByVal bVertical As Boolean) As Decimal Implements ISalWindow.PixelsToFormUnits
        Return SalWindows.PixelsToFormUnits(NumPixels, bVertical, Me.FindForm)
    End Function

    Public Function PutFocus() As Boolean Implements ISalWindow.PutFocus

    End Function


    Public Function SalColorGet(ByVal salColorIndex As Long) As Long Implements ISalWindow.SalColorGet
        ' Only the window and window-text indices map to real colours; transparent, cell text and
        ' every other index return 0.
        Select Case salColorIndex
            Case SalWindows.COLOR_IndexWindow
                Return SalWindows.DotNetColorToSalColor(Me.BackColor, salColorIndex)

            Case SalWindows.COLOR_IndexWindowText
                Return SalWindows.DotNetColorToSalColor(Me.ForeColor, salColorIndex)

            Case SalWindows.COLOR_IndexTransparent
                Return 0

            Case SalWindows.COLOR_IndexCellText
                Return 0

            Case Else
                Return 0

        End Select

    End Function

    Public Function SalColorSet(ByVal salColorIndex As Long, ByVal salColor As Long) As Boolean Implements ISalWindow.SalColorSet
        ' Returns True only for the two indices it applies. Any other index leaves the colours
        ' untouched and returns False.
        Select Case salColorIndex
            Case SalWindows.COLOR_IndexWindow
                Me.BackColor = SalWindows.SalColorToDotNetColor(salColor, salColorIndex)
                Return True

            Case SalWindows.COLOR_IndexWindowText
                Me.ForeColor = SalWindows.SalColorToDotNetColor(salColor, salColorIndex)
                Return True

            Case SalWindows.COLOR_IndexTransparent
                Return False

            Case SalWindows.COLOR_IndexCellText
                Return False

            Case Else
                Return False

        End Select

    End Function

    Public Function SetLocation(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.SetLocation
        Try
            ' Sets an absolute position, unlike MoveObject. If the Top conversion throws, Left has
            ' already changed when False is returned.
            Me.Left = CInt(SalWindows.FormUnitsToPixels(X, False, Me.FindForm))
            Me.Top = CInt(SalWindows.FormUnitsToPixels(Y, True, Me.FindForm))

            ' Offsets if ParentControl has toolbar docked.
            If ParentControl IsNot Nothing Then
                ' Only the first SalToolbar found counts, because of Exit For. A top-docked
                ' toolbar pushes the label down by its Height, for example 20 px plus a 28 px
                ' toolbar gives Top 48. A left-docked toolbar shifts it right by its Width, and
                ' other dock styles shift nothing.
                For Each ctrl As Wpf.Emulation.IControl In ParentControl.Controls
                    If TypeOf ctrl Is SalToolbar Then
                        If CType(ctrl, SalToolbar).Dock = Wpf.Emulation.DockStyle.Top Then
                            Me.Top += ctrl.Height
                        ElseIf CType(ctrl, SalToolbar).Dock = Wpf.Emulation.DockStyle.Left Then
                            Me.Left += ctrl.Width
                        End If

                        Exit For
                    End If
                Next
            End If

            Return True
        Catch Ex As Exception
            SalTrace.WriteLine("SalLabel", "SetLocation", Ex.Message, TraceLevel.Error)

            Return False
        End Try

    End Function

    Public Function SetSize(ByVal Width As Decimal, ByVal Height As Decimal) As Boolean Implements ISalWindow.SetSize

        ' This method has no Try block, so a conversion error or a CInt overflow propagates to the
        ' caller.
        Me.Width = CInt(SalWindows.FormUnitsToPixels(Width, False, Me.FindForm))
        Me.Height = CInt(SalWindows.FormUnitsToPixels(Height, True, Me.FindForm))

        Return True
    End Function

    Public Function StatusGetText(ByRef Text As String, ByVal MaxLen As Long) As Long Implements ISalWindow.StatusGetText

    End Function

    Public Function StatusSetText(ByVal Text As String) As Boolean Implements ISalWindow.StatusSetText

    End Function

    ''' <summary>
    ''' This pass-through lets the base Text property satisfy ISalWindow.Text.
    ''' </summary>
    Public Overrides Property Text() As String Implements ISalWindow.Text
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
        End Set
    End Property

    Public Function TrackPopupMenu(ByVal menuName As SalContextMenu, ByVal flags As Long, ByVal xPos As Long, ByVal yPos As Long) As Boolean Implements ISalWindow.TrackPopupMenu

    End Function

    Private Function ISalWindow_Update() As Boolean Implements ISalWindow.Update
        ' Calls the base Update, which processes pending repaints, and always reports success.
        Me.Update()

        Return True
    End Function

    Private Property ISalWindow_Visible As Boolean Implements ISalWindow.Visible
        Get
            ' This explicit implementation reads and writes the base Visible property, which is
            ' the same state GetState checks.
            Return Me.Visible
        End Get
        Set(value As Boolean)
            Me.Visible = value
        End Set
    End Property

    Public Function VisWinGetFlags() As Long Implements ISalWindow.VisWinGetFlags

    End Function

    Public Function VisWinGetText() As String Implements ISalWindow.VisWinGetText
        ' Returns the same value as the Text property.
        Return Me.Text
    End Function

    Public Function VisWinSetFlags(ByVal WinFlags As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetFlags

    End Function

    Public Function VisWinSetStyle(ByVal Style As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetStyle
        Try
            ' The Select has only a Case Else, so every style is logged as a warning and returns
            ' False. GetVisWinSetStyle supplies the style's name when it knows one, and otherwise
            ' the generic message is logged.
            Select Case Style
                Case Else
                    Dim staticControlStyle As String = SalWindows.GetVisWinSetStyle(Style)

                    If staticControlStyle <> String.Empty Then
                        SalTrace.WriteLine("SalLabel", "VisWinSetStyle", staticControlStyle & " window style is not currently implemented.", TraceLevel.Warning)
                    Else
                        SalTrace.WriteLine("SalLabel", "VisWinSetStyle", "This ES_*/WS_* window style is not currently implemented.", TraceLevel.Warning)
                    End If

                    Return False

            End Select

        Catch Ex As Exception
            ' After an exception is logged, the function falls through and returns the default
            ' False.
            SalTrace.WriteLine("SalLabel", "VisWinSetStyle", "Exception occurred: " & Ex.Message, TraceLevel.Error)
        End Try

    End Function

    Public Function WindowClassName() As String Implements ISalWindow.WindowClassName
        If (m_AltRoot Is Nothing) Then
            ' Uses the runtime type, so a derived class reports its own name rather than SalLabel.
            Return Me.GetType.Name
        Else
            Return m_AltRoot.GetType.Name
        End If
    End Function

    Public Function WindowGetProperty(ByVal Name As String, ByRef Value As String) As Boolean Implements ISalWindow.WindowGetProperty

    End Function

End Class
End Namespace
