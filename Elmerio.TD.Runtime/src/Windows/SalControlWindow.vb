Imports System.Windows.Media
Imports System.Windows.Input
Imports Elmerio.TD.Runtime.Wpf.Emulation

Namespace Windows

''' <summary>
''' The ISalWindow operations of a control, on the emulation's IControl: position and size in form
''' units, fonts, colours, cursors, status text, window flags and the timer message. The tree
''' view, the rich text box, the Vis list box and the child grid answer ISalWindow through these.
''' </summary>
Friend NotInheritable Class SalControlWindow
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The nearest ancestor that looks up variables as a parent window (form, tab page, grid).
    ''' </summary>
    Public Shared Function GetParent(ByVal ctrl As IControl) As IVarLookupParent
        Dim ancestor As IControl = ctrl.ParentControl
        While ancestor IsNot Nothing
            If TypeOf ancestor Is IVarLookupParent Then Return CType(ancestor, IVarLookupParent)
            ancestor = ancestor.ParentControl
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' The text a drop carries: the string of a data object, a string itself, or empty for Nothing;
    ''' other values leave the text as it was.
    ''' </summary>
    Public Shared Function DroppedText(ByVal data As Object, ByVal current As String) As String
        If data Is Nothing Then Return String.Empty
        If TypeOf data Is System.Windows.Forms.IDataObject Then Return CStr(CType(data, System.Windows.Forms.IDataObject).GetData(GetType(String)))
        If TypeOf data Is String Then Return CStr(data)
        Return current
    End Function

    ''' <summary>
    ''' The handle of the native window that shows the element; 0 while it is not shown.
    ''' </summary>
    Public Shared Function Hwnd(ByVal element As Visual) As Integer
        Dim source As System.Windows.Interop.HwndSource = TryCast(PresentationSource.FromVisual(element), System.Windows.Interop.HwndSource)
        If source Is Nothing Then Return 0
        Return source.Handle.ToInt32()
    End Function

    Public Shared Function BringWindowToTop(ByVal element As FrameworkElement) As Boolean
        Utils.BringToFront(element)
        Return True
    End Function

    ''' <summary>
    ''' Centres the control on its form's initial size.
    ''' </summary>
    Public Shared Function Center(ByVal ctrl As IControl) As Boolean
        Try
            ctrl.Left = CInt((ctrl.FindForm.InitialWidth - ctrl.Width) / 2)
            ctrl.Top = CInt((ctrl.FindForm.InitialHeight - ctrl.Height) / 2)
            Return True
        Catch e As Exception
            SalTrace.WriteLine("SalControlWindow", "Center", "Exception occured: " + e.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Any flags value but 1 attaches the menu as the control's context menu.
    ''' </summary>
    Public Shared Function ContextMenuSetPopup(ByVal element As FrameworkElement, ByVal menuName As SalContextMenu, ByVal flags As Long) As Boolean
        If flags <> 1 Then element.ContextMenu = menuName
        Return True
    End Function

    ''' <summary>
    ''' A SalTimer passes its TimerID with the timer message (SAM_Timer), any other sender zero.
    ''' </summary>
    Public Shared Sub OnTick(ByVal window As IMessageable, ByVal sender As Object)
        If TypeOf sender Is SalTimer Then
            SalWindows.SendMsg(window, SalWindows.SAM_Timer, CType(sender, SalTimer).TimerID, SalMsgParam.Zero)
        Else
            SalWindows.SendMsg(window, SalWindows.SAM_Timer, SalMsgParam.Zero, SalMsgParam.Zero)
        End If
    End Sub

    ''' <summary>
    ''' The focus goes to the control through its form's ActiveControl; a control with no form keeps
    ''' the focus where it is.
    ''' </summary>
    Public Shared Function PutFocus(ByVal ctrl As IControl) As Boolean
        Try
            Dim form As SalManagedForm = TryCast(SalWindows.FindParentForm(ctrl), SalManagedForm)
            If form IsNot Nothing Then form.ActiveControl = ctrl
            Return True
        Catch e As Exception
            SalTrace.WriteLine("SalControlWindow", "PutFocus", "Exception occured: " + e.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' WIN_STATE_VISIBLE (5) or WIN_STATE_HIDDEN (2).
    ''' </summary>
    Public Shared Function GetState(ByVal ctrl As IControl) As Long
        If ctrl.Visible Then Return 5
        Return 2
    End Function

    ''' <summary>
    ''' The first length characters of the text, and their count.
    ''' </summary>
    Public Shared Function GetText(ByVal text As String, ByRef strText As String, ByVal length As Long) As Long
        If length > 0 AndAlso text IsNot Nothing Then
            strText = Strings.Left(text, CInt(length))
        Else
            strText = String.Empty
        End If
        Return strText.Length
    End Function

    ''' <summary>
    ''' The next child of the form, or of the tab page that holds the control.
    ''' </summary>
    Public Shared Function GetNextChild(ByVal window As ISalWindow, ByVal ctrl As IControl, ByVal lngTypeMask As Long) As ISalWindow
        Dim tabPage As SalTabPage = TryCast(ctrl.ParentControl, SalTabPage)
        If tabPage IsNot Nothing Then Return tabPage.GetNextChildHelper(window, lngTypeMask)
        Dim container As ISalParentWindow = TryCast(ctrl.FindForm, ISalParentWindow)
        If container Is Nothing Then Return Nothing
        Return container.GetNextChildHelper(window, lngTypeMask)
    End Function

    Public Shared Function GetLocation(ByVal ctrl As IControl, ByRef X As SalDecimal, ByRef Y As SalDecimal) As Boolean
        X = New SalDecimal(SalWindows.PixelsToFormUnits(CLng(ctrl.Left), False, ctrl))
        Y = New SalDecimal(SalWindows.PixelsToFormUnits(CLng(ctrl.Top), True, ctrl))
        Return True
    End Function

    ''' <summary>
    ''' Places the control in form units, below or beside the first docked toolbar of its parent.
    ''' </summary>
    Public Shared Function SetLocation(ByVal ctrl As IControl, ByVal X As Decimal, ByVal Y As Decimal) As Boolean
        ctrl.Left = SalWindows.FormUnitsToPixels(X, False, ctrl)
        ctrl.Top = SalWindows.FormUnitsToPixels(Y, True, ctrl)
        If ctrl.ParentControl IsNot Nothing Then
            For Each sibling As IControl In ctrl.ParentControl.Controls
                Dim tb As SalToolbar = TryCast(sibling, SalToolbar)
                If tb IsNot Nothing Then
                    If tb.Dock = DockStyle.Top Then
                        ctrl.Top += tb.Height
                    ElseIf tb.Dock = DockStyle.Left Then
                        ctrl.Left += tb.Width
                    End If
                    Exit For
                End If
            Next
        End If
        Return True
    End Function

    Public Shared Function MoveObject(ByVal ctrl As IControl, ByVal X As Decimal, ByVal Y As Decimal) As Boolean
        ctrl.Left += SalWindows.FormUnitsToPixels(X, False, ctrl)
        ctrl.Top += SalWindows.FormUnitsToPixels(Y, True, ctrl)
        Return True
    End Function

    ''' <summary>
    ''' The rendered size once the control is loaded, its desired size before.
    ''' </summary>
    Public Shared Function GetSize(ByVal element As FrameworkElement, ByRef Width As SalDecimal, ByRef Height As SalDecimal) As Boolean
        Dim w As Double = element.ActualWidth
        Dim h As Double = element.ActualHeight
        If Not element.IsLoaded Then
            w = element.DesiredSize.Width
            h = element.DesiredSize.Height
        End If
        Width = New SalDecimal(SalWindows.PixelsToFormUnits(CLng(w), False, element))
        Height = New SalDecimal(SalWindows.PixelsToFormUnits(CLng(h), True, element))
        Return True
    End Function

    Public Shared Function SetSize(ByVal ctrl As IControl, ByVal Width As Decimal, ByVal Height As Decimal) As Boolean
        ctrl.Width = SalWindows.FormUnitsToPixels(Width, False, ctrl)
        ctrl.Height = SalWindows.FormUnitsToPixels(Height, True, ctrl)
        Return True
    End Function

    Public Shared Function FontGet(ByVal ctrl As IControl, ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalLong) As Boolean
        Dim font As System.Drawing.Font = ctrl.Font
        FontName = font.Name
        Size = New SalLong(CLng(font.Size))
        EnhancementFlags = New SalLong(SalWindows.FontGet(font.Bold, font.Italic, font.Strikeout, font.Underline))
        Return True
    End Function

    Public Shared Function FontSet(ByVal ctrl As IControl, ByVal FontName As String, ByVal Size As Long, ByVal EnhancementFlags As Long) As Boolean
        ctrl.Font = SalWindows.FontSet(FontName, Size, EnhancementFlags)
        Return ctrl.Font IsNot Nothing
    End Function

    ''' <summary>
    ''' The background (5) and text (8) colours; other indexes read 0.
    ''' </summary>
    Public Shared Function SalColorGet(ByVal ctrl As IControl, ByVal salColorIndex As Long) As Long
        Select Case salColorIndex
            Case SalWindows.COLOR_IndexWindow
                Return SalWindows.DotNetColorToSalColor(ctrl.BackColor, salColorIndex)
            Case SalWindows.COLOR_IndexWindowText
                Return SalWindows.DotNetColorToSalColor(ctrl.ForeColor, salColorIndex)
        End Select
        Return 0
    End Function

    Public Shared Function SalColorSet(ByVal ctrl As IControl, ByVal salColorIndex As Long, ByVal salColor As Long) As Boolean
        Select Case salColorIndex
            Case SalWindows.COLOR_IndexWindow
                ctrl.BackColor = SalWindows.SalColorToDotNetColor(salColor, salColorIndex)
                Return True
            Case SalWindows.COLOR_IndexWindowText
                ctrl.ForeColor = SalWindows.SalColorToDotNetColor(salColor, salColorIndex)
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' The text of the status bar of the control's form, cut to maxLen.
    ''' </summary>
    Public Shared Function StatusGetText(ByVal window As ISalWindow, ByRef Text As String, ByVal MaxLen As Long) As Long
        Dim form As Form = SalManagedForm.GetParentForm(window)
        If form Is Nothing Then Return 0
        For Each child As IControl In form.Controls
            If TypeName(child) = "StatusBar" Then
                Text = Strings.Left(child.Text, CInt(MaxLen))
                Return Text.Length
            End If
        Next
        Return 0
    End Function

    Public Shared Function StatusSetText(ByVal window As ISalWindow, ByVal Text As String) As Boolean
        Dim form As Form = SalManagedForm.GetParentForm(window)
        If form Is Nothing Then Return False
        For Each child As IControl In form.Controls
            If TypeName(child) = "StatusBar" Then
                child.Text = Text
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The flags with winFlags set or cleared; WF_DisplayOnly also disables the control.
    ''' </summary>
    Public Shared Function VisWinSetFlags(ByVal ctrl As IControl, ByVal flags As Long, ByVal winFlags As Long, ByVal bState As Boolean) As Long
        If (winFlags And SalWindows.WF_DisplayOnly) <> 0 Then ctrl.Enabled = Not bState
        If bState Then Return flags Or winFlags
        Return flags And Not winFlags
    End Function

    ''' <summary>
    ''' No ES_* or WS_* style is applied at run time; the style is traced and False returned.
    ''' </summary>
    Public Shared Function VisWinSetStyle(ByVal source As String, ByVal styles As Long) As Boolean
        Dim applied As String = SalWindows.GetVisWinSetStyle(styles)
        If applied = String.Empty Then applied = "This ES_*/WS_*"
        SalTrace.WriteLine(source, "VisWinSetStyle", applied + " window style is not currently implemented.", TraceLevel.Warning)
        Return False
    End Function

    ''' <summary>
    ''' A cursor given as a Cursor, a .cur file's bytes or a file name; Nothing when it cannot be read.
    ''' </summary>
    Public Shared Function ToCursor(ByVal resource As Object) As Cursor
        Try
            If TypeOf resource Is Cursor Then Return CType(resource, Cursor)
            If TypeOf resource Is Byte() Then Return New Cursor(New System.IO.MemoryStream(CType(resource, Byte())))
            If TypeOf resource Is String AndAlso CStr(resource) <> String.Empty Then Return New Cursor(CStr(resource))
        Catch ex As Exception
            SalTrace.WriteLine("SalControlWindow", "ToCursor", "Exception occured: " + ex.Message, TraceLevel.Error)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets the normal cursor (shown at once), the drag or the no-drag cursor; Nothing clears it, the
    ''' normal cursor back to the arrow.
    ''' </summary>
    Public Shared Function SetCursor(ByVal element As FrameworkElement, ByVal crs As Cursor, ByVal lngType As Long, ByRef normal As Cursor, ByRef drag As Cursor, ByRef noDrag As Cursor) As Boolean
        Select Case lngType
            Case SalWindows.CURSOR_Window
                If crs Is Nothing Then crs = Cursors.Arrow
                element.Cursor = crs
                normal = crs
            Case SalWindows.CURSOR_DragDrop
                drag = crs
            Case SalWindows.CURSOR_DisableDrop
                noDrag = crs
            Case Else
                SalTrace.WriteLine("SalControlWindow", "SetCursor", "Incorrect value given for argument 'lngType'", TraceLevel.Warning)
                Return False
        End Select
        Return True
    End Function
End Class

End Namespace
