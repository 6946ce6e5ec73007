' Wraps an inner drop-down tree view and a combo box in a sizeable panel, so the program's window,
' tree-view and list calls work on the pair as one control. Messages come in through
' FireClassEvent, which hands each known message number to its handler and sends anything at or
' above SAM_User to the user-event path. Most window calls are passed straight to
' VisDropDownTreeView. Font, colour and enabled changes are applied to both VisDropDownTreeView
' and cmbControl. Position and size calls convert between form units and pixels against the
' panel's form, and failures are logged through SalTrace and reported as False, 0, empty or
' Nothing.
Imports System.Runtime.InteropServices
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.Database
Imports System.Windows.Controls
Imports System.Windows

Namespace Windows
Partial Public Class SalVisDropDownTreeView
    Inherits SizeablePanel
    Implements ISalTreeView, ISalList

    ''' <summary>
    ''' Optional label tied to this control; DisableControlAndLabel disables it along with the panel
    ''' when it is set.
    ''' </summary>
    Private m_lblMyLabel As Elmerio.TD.Runtime.Wpf.Emulation.Label
    Public Property Value As String

    Public Event UserEvent As UserEventEventHandler
    ''' <summary>
    ''' Routes one message to its handler by comparing its number with the SalWindows constants. A
    ''' number that matches no case and is below SAM_User is dropped without any call. MsgEventArgs
    ''' is passed ByRef, so any change a handler makes to it is seen by the code that sent the
    ''' message.
    ''' </summary>
    Friend Overloads Sub FireClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireClassEvent
        Select Case MsgEventArgs.Message
            Case SalWindows.SAM_Click
                Me.OnClicked(MsgEventArgs)
            Case SalWindows.SAM_DoubleClick
                Me.OnDoubleClicked(MsgEventArgs)
            Case SalWindows.SAM_Create
                Me.OnCreate(MsgEventArgs)
            Case SalWindows.SAM_Destroy
                Me.OnDestroy(MsgEventArgs)
            Case SalWindows.SAM_SetFocus
                Me.OnSetFocus(MsgEventArgs)
            Case SalWindows.SAM_KillFocus
                Me.OnKillFocus(MsgEventArgs)
            Case SalWindows.SAM_Timer
                Me.OnTimer(MsgEventArgs)
            Case SalWindows.WM_MOUSEMOVE
                Me.OnWMMouseMove(MsgEventArgs)
            Case SalWindows.SAM_ReportStart
                Me.OnReportStart(MsgEventArgs)
            Case SalWindows.SAM_ReportFetchInit
                Me.OnReportFetchInit(MsgEventArgs)
            Case SalWindows.SAM_ReportFetchNext
                Me.OnReportFetchNext(MsgEventArgs)
            Case SalWindows.SAM_ReportFinish
                Me.OnReportFinish(MsgEventArgs)
            Case SalWindows.SAM_ReportNotify
                Me.OnReportNotify(MsgEventArgs)
            Case SalWindows.SAM_AnyEdit
                Me.OnAnyEdit(MsgEventArgs)
            Case SalWindows.SAM_AppExit
                Me.OnAppExit(MsgEventArgs)
            Case SalWindows.SAM_AppStartup
                Me.OnAppStartup(MsgEventArgs)
            Case SalWindows.SAM_CaptionDoubleClick
                Me.OnCaptionDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_Close
                Me.OnCloseForm(MsgEventArgs)
            Case SalWindows.SAM_ColumnSelectClick
                Me.OnColumnSelectClick(MsgEventArgs)
            Case SalWindows.SAM_ContextMenu
                Me.OnContextMenuClick(MsgEventArgs)
            Case SalWindows.SAM_CornerClick
                Me.OnCornerClick(MsgEventArgs)
            Case SalWindows.SAM_CornerDoubleClick
                Me.OnCornerDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_CountRows
                Me.OnCountRows(MsgEventArgs)
            Case SalWindows.SAM_DropDown
                Me.OnDroppingDown(MsgEventArgs)
            Case SalWindows.SAM_DropFiles
                Me.OnDropFiles(MsgEventArgs)
            Case SalWindows.SAM_EndCellTab
                Me.OnEndCellTab(MsgEventArgs)
            Case SalWindows.SAM_FetchDone
                Me.OnFetchDone(MsgEventArgs)
            Case SalWindows.SAM_FetchRow
                Me.OnFetchRow(MsgEventArgs)
            Case SalWindows.SAM_FieldEdit
                Me.OnFieldEdit(MsgEventArgs)
            Case SalWindows.SAM_Help
                Me.OnHelp(MsgEventArgs)
            Case SalWindows.SAM_Print
                Me.OnFormPrint(MsgEventArgs)
            Case SalWindows.SAM_RowHeaderClick
                Me.OnRowHeaderClick(MsgEventArgs)
            Case SalWindows.SAM_RowHeaderDoubleClick
                Me.OnRowHeaderDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_RowValidate
                Me.OnRowValidate(MsgEventArgs)
            Case SalWindows.SAM_ScrollBar
                Me.OnScrollBar(MsgEventArgs)
            Case SalWindows.SAM_SqlError
                Me.OnSqlError(MsgEventArgs)
            Case SalWindows.SAM_Validate
                Me.OnValidate(MsgEventArgs)
            Case SalWindows.SAM_Activate
                Me.OnActivateForm(MsgEventArgs)
            Case SalWindows.SAM_CreateComplete
                Me.OnCreateComplete(MsgEventArgs)
            Case SalWindows.SAM_FetchRowDone
                Me.OnFetchRowDone(MsgEventArgs)
            Case SalWindows.SAM_RowSetContext
                Me.OnRowSetContext(MsgEventArgs)
            Case Else
                ' Every number from SAM_User upward counts as a user message; this passes it to
                ' the overridable OnUserEvent without raising the UserEvent event.
                If MsgEventArgs.Message >= SalWindows.SAM_User Then
                    Me.OnUserEvent(MsgEventArgs)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Raises UserEvent first, so subscribers get the message before the class does; OnUserEvent
    ''' then runs only if no subscriber marked the message Processed.
    ''' </summary>
    Protected Sub FireUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireUserEvent

        RaiseEvent UserEvent(MsgEventArgs)

        If Not MsgEventArgs.Processed Then
            Me.OnUserEvent(MsgEventArgs)
        End If

    End Sub

    ''' <summary>
    ''' Empty by default; subclasses override it to handle user messages reaching FireClassEvent or
    ''' left unprocessed by FireUserEvent.
    ''' </summary>
    Protected Overridable Sub OnUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs)

    End Sub


    Friend ReadOnly Property hwnd() As Integer Implements IMessageable.hwnd
        Get
            ' Gives the panel's own handle as a 32-bit integer, not the handle of
            ' VisDropDownTreeView.
            Return CType(Me.Handle, IntPtr).ToInt32()
        End Get
    End Property
    ''' <summary>
    ''' Any exception from the inner lookup is logged at Error level and turned into Nothing, so
    ''' callers must treat Nothing as both "no parent" and "lookup failed".
    ''' </summary>
    Public Function GetParent() As IVarLookupParent Implements IVarLookupControl.GetParent
        Try
            Return VisDropDownTreeView.GetParent()
        Catch e As Exception
            SalTrace.WriteLine("SalVisDropDownTreeView", "GetParent", e.Message, TraceLevel.Error)
            ' don't rethrow... we WANT to return nothing here and we want to mask the error
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Same as the two-argument overload with errorOnNotFound False.
    ''' </summary>
    Public Overloads Function LateGet(ByVal varName As String) As Object Implements IVarLookupControl.LateGet
        Return VisDropDownTreeView.LateGet(varName, False)
    End Function
    Public Overloads Function LateGet(ByVal varName As String, ByVal errorOnNotFound As Boolean) As Object Implements IVarLookupControl.LateGet
        Return VisDropDownTreeView.LateGet(varName, errorOnNotFound)
    End Function

    ''' <summary>
    ''' This short form is served by VisDropDownTreeView, while the three-argument overload runs
    ''' SalReflection.LateSetHelper against this panel, so the two overloads can reach different
    ''' objects.
    ''' </summary>
    Public Overloads Sub LateSet(ByVal varName As String, ByVal newValue As Object) Implements IVarLookupControl.LateSet
        VisDropDownTreeView.LateSet(varName, newValue, False)
    End Sub
    Public Overloads Sub LateSet(ByVal varName As String, ByVal newValue As Object, ByVal errorOnNotFound As Boolean) Implements IVarLookupControl.LateSet
        SalReflection.LateSetHelper(Me, varName, newValue, errorOnNotFound)
    End Sub

    Public Function WindowClassName() As String Implements ISalWindow.WindowClassName
        Return VisDropDownTreeView.WindowClassName()
    End Function

    Public Function BringWindowToTop() As Boolean Implements ISalWindow.BringWindowToTop

        ' Brings the panel forward in its container's z-order; the result is True whether or not
        ' the order changed.
        Me.BringToFront()
        Return True

    End Function
    Public Function StatusGetText(ByRef Text As String, ByVal MaxLen As Long) As Long Implements ISalWindow.StatusGetText

        Return VisDropDownTreeView.StatusGetText(Text, MaxLen)

    End Function
    Public Function StatusSetText(ByVal Text As String) As Boolean Implements ISalWindow.StatusSetText

        Return VisDropDownTreeView.StatusSetText(Text)

    End Function
    ''' <summary>
    ''' Only a NullReferenceException is caught here and reported as False; any other exception
    ''' reaches the caller.
    ''' </summary>
    Public Function ContextMenuSetPopup(ByVal menuName As Elmerio.TD.Runtime.Windows.SalContextMenu, ByVal flags As Long) As Boolean Implements ISalWindow.ContextMenuSetPopup
        Try
            Return VisDropDownTreeView.ContextMenuSetPopup(menuName, flags)
        Catch ex As NullReferenceException
            SalTrace.WriteLine("SalVisDropDownTreeView", "ContextMenuSetPopup", "NullReferenceException occurred.", TraceLevel.Warning)
            Return False
        End Try
    End Function

    Public Function TrackPopupMenu(ByVal menuName As SalContextMenu, ByVal flags As Long, ByVal xPos As Long, ByVal yPos As Long) As Boolean Implements ISalWindow.TrackPopupMenu

        ' Passes the panel itself, not VisDropDownTreeView, so the popup position is worked out
        ' relative to the panel.
        Return SalWindows.TrackPopupMenuHelper(Me, menuName, flags, xPos, yPos)

    End Function

    ''' <summary>
    ''' Centres against the form's InitialWidth and InitialHeight, not its current size. Example:
    ''' InitialWidth 801 and Width 200 give CInt(601 / 2) = CInt(300.5) = 300, because CInt rounds
    ''' halves to the nearest even number.
    ''' </summary>
    Public Function Center() As Boolean Implements ISalWindow.Center

        Me.Left = CInt((Me.FindForm().InitialWidth - DirectCast(Me, FrameworkElement).Width) / 2)
        Me.Top = CInt((Me.FindForm().InitialHeight - DirectCast(Me, FrameworkElement).Height) / 2)
        Return True

    End Function

    Public ReadOnly Property ControlType() As Long Implements ISalWindow.ControlType
        Get
            Return 8192
        End Get
    End Property
    ''' <summary>
    ''' Private, so it can only be reached through ISalWindow. The getter reads VisDropDownTreeView
    ''' alone, while the setter changes VisDropDownTreeView and cmbControl together so the two stay
    ''' in step.
    ''' </summary>
    Private Property Enabled_() As Boolean Implements ISalWindow.Enabled
        Get
            Return VisDropDownTreeView.Enabled
        End Get
        Set(ByVal Value As Boolean)
            Me.VisDropDownTreeView.Enabled = Value
            Me.cmbControl.Enabled = Value
        End Set
    End Property
    ''' <summary>
    ''' The four FontGet overloads cover every mix of SalDecimal and SalLong for Size and
    ''' EnhancementFlags; all of them pass the call to VisDropDownTreeView.
    ''' </summary>
    Public Overloads Function FontGet(ByRef FontName As String, ByRef Size As Elmerio.TD.Runtime.SalSystem.SalDecimal, ByRef EnhancementFlags As Elmerio.TD.Runtime.SalSystem.SalDecimal) As Boolean Implements ISalWindow.FontGet
        Return VisDropDownTreeView.FontGet(FontName, Size, EnhancementFlags)
    End Function
    Public Overloads Function FontGet(ByRef FontName As String, ByRef Size As Elmerio.TD.Runtime.SalSystem.SalLong, ByRef EnhancementFlags As Elmerio.TD.Runtime.SalSystem.SalDecimal) As Boolean Implements ISalWindow.FontGet
        Return VisDropDownTreeView.FontGet(FontName, Size, EnhancementFlags)
    End Function
    Public Overloads Function FontGet(ByRef FontName As String, ByRef Size As Elmerio.TD.Runtime.SalSystem.SalDecimal, ByRef EnhancementFlags As Elmerio.TD.Runtime.SalSystem.SalLong) As Boolean Implements ISalWindow.FontGet
        Return VisDropDownTreeView.FontGet(FontName, Size, EnhancementFlags)
    End Function
    Public Overloads Function FontGet(ByRef FontName As String, ByRef Size As Elmerio.TD.Runtime.SalSystem.SalLong, ByRef EnhancementFlags As Elmerio.TD.Runtime.SalSystem.SalLong) As Boolean Implements ISalWindow.FontGet
        Return VisDropDownTreeView.FontGet(FontName, Size, EnhancementFlags)
    End Function

    Public Function FontSet(ByVal FontName As String, ByVal Size As Long, ByVal EnhancementFlags As Long) As Boolean Implements ISalWindow.FontSet
        ' SalWindows.FontSet is called once for each control, so the inner tree view and the combo
        ' box each get a font built from the same name, size and flags.
        VisDropDownTreeView.Font = SalWindows.FontSet(FontName, Size, EnhancementFlags)
        Me.cmbControl.Font = SalWindows.FontSet(FontName, Size, EnhancementFlags)
        Return Me.Font IsNot Nothing
    End Function
    Public Function FormUnitsToPixels(ByVal FormUnits As Decimal, ByVal bVertical As Boolean) As Long Implements ISalWindow.FormUnitsToPixels

        Return SalWindows.FormUnitsToPixels(FormUnits, bVertical, Me.FindForm())

    End Function
    ''' <summary>
    ''' Reports the name of VisDropDownTreeView, not the panel's name; the result is always True.
    ''' </summary>
    Public Overloads Function GetItemName(ByRef strItemName As String) As Boolean Implements ISalWindow.GetItemName
        strItemName = DirectCast(Me.VisDropDownTreeView, FrameworkElement).Name
        Return True
    End Function
    ''' <summary>
    ''' Turns the panel's pixel Left and Top into form units, using the form found from
    ''' VisDropDownTreeView; any failure leaves X and Y unchanged and returns False.
    ''' </summary>
    Public Function GetLocation(ByRef X As Elmerio.TD.Runtime.SalSystem.SalDecimal, ByRef Y As Elmerio.TD.Runtime.SalSystem.SalDecimal) As Boolean Implements ISalWindow.GetLocation
        Try
            X.Value = SalWindows.PixelsToFormUnits(CLng(Me.Left), False, VisDropDownTreeView.FindForm())
            Y.Value = SalWindows.PixelsToFormUnits(CLng(Me.Top), True, VisDropDownTreeView.FindForm())
            Return True
        Catch e As Exception
            SalTrace.WriteLine("SalVisDropDownTreeView", "GetLocation", "Exception occurred:  " + e.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function
    Public Function GetNextChild(ByVal lngTypeMask As Long) As ISalWindow Implements ISalWindow.GetNextChild
        Try
            ' Finds the nearest ancestor that implements ISalParentWindow. If there is none, the
            ' cast yields Nothing, the next call throws, and the catch below turns that into
            ' Nothing.
            Dim parentWin As ISalParentWindow = DirectCast(Elmerio.TD.Runtime.Wpf.Emulation.Form.GetAncestorOfType(Me, GetType(ISalParentWindow)), ISalParentWindow)
            ' The parent window picks the next sibling after this panel whose type matches
            ' lngTypeMask.
            Return parentWin.GetNextChildHelper(Me, lngTypeMask)
        Catch e As Exception
            SalTrace.WriteLine("SalVisDropDownTreeView", "GetNextChild", "Exception occurred:  " + e.Message, TraceLevel.Warning)
            Return Nothing
        End Try
    End Function

    Public Function GetSize(ByRef Width As Elmerio.TD.Runtime.SalSystem.SalDecimal, ByRef Height As Elmerio.TD.Runtime.SalSystem.SalDecimal) As Boolean Implements ISalWindow.GetSize

        ' Uses Utils.GetWidth and GetHeight rather than reading Width and Height directly; the
        ' pixel values are cut to Long before conversion to form units.
        Width.Value = SalWindows.PixelsToFormUnits(CLng(Utils.GetWidth(DirectCast(Me, FrameworkElement))), False, Me.FindForm())
        Height.Value = SalWindows.PixelsToFormUnits(CLng(Utils.GetHeight(DirectCast(Me, FrameworkElement))), True, Me.FindForm())
        Return True

    End Function
    Public Function GetState() As Long Implements ISalTreeView.GetState

        ' The result depends only on the panel's Visible flag; no other state is checked.
        If MyBase.Visible Then
            Return 5
        Else
            Return 2
        End If

    End Function
    Public Function GetText(ByRef Text As String, ByVal Length As Long) As Long Implements ISalWindow.GetText
        Try
            ' Reads the inner tree view's text, not cmbControl's, and cuts it to Length
            ' characters. Example: "Branches" with Length 3 gives "Bra" and returns 3. A negative
            ' Length makes Strings.Left throw, and the catch returns 0.
            Text = Strings.Left(VisDropDownTreeView.Text, CInt(Length))
            Return Text.Length()
        Catch e As Exception
            SalTrace.WriteLine("SalVisDropDownTreeView", "GetText", "Exception occurred:  " + e.Message, TraceLevel.Warning)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Private, so it can only be reached through ISalWindow; it repaints only the inner tree view.
    ''' </summary>
    Private Function Invalidate() As Boolean Implements ISalWindow.Invalidate
        VisDropDownTreeView.Invalidate()
        Return True
    End Function
    ''' <summary>
    ''' Moves by an offset, not to a position: X and Y are turned into pixel deltas and added to the
    ''' current Left and Top. Example: Left 100 and an X worth 20 pixels give Left 120.
    ''' </summary>
    Public Function MoveObject(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.MoveObject
        Dim iX As Integer
        Dim iY As Integer

        Try
            iX = SalWindows.FormUnitsToPixels(X, False, Me.FindForm())
            iY = SalWindows.FormUnitsToPixels(Y, True, Me.FindForm())
            Me.Left = Me.Left + iX
            Me.Top = Me.Top + iY
            Return True
        Catch e As Exception
            SalTrace.WriteLine("SalVisDropDownTreeView", "MoveObject", "Exception occurred:  " + e.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Id of the timer that fired most recently; OnTick sets it before the SAM_Timer message goes
    ''' out.
    ''' </summary>
    Dim lastTimerID As Integer
    Friend Sub OnTick(ByVal sender As Object, ByVal e As EventArgs) Implements ISalWindow.OnTick
        ' Fails with an InvalidCastException if the sender is not a SalTimer; nothing here catches
        ' it.
        lastTimerID = CType(sender, SalTimer).TimerID
        ' The timer id travels as the first message parameter and the second is zero, so handlers
        ' can tell several timers apart.
        SalWindows.SendMsg(VisDropDownTreeView, SalWindows.SAM_Timer, lastTimerID, SalMsgParam.Zero)
    End Sub
    Public ReadOnly Property ParentForm() As ISalParentWindow Implements ISalWindow.ParentForm
        Get
            If m_AltRoot Is Nothing Then
                Return SalWindows.FindParentForm(Me)
            Else
                Return m_AltRoot.ParentForm
            End If

        End Get
    End Property
    Public Function PixelsToFormUnits(ByVal NumPixels As Long, ByVal bVertical As Boolean) As Decimal Implements ISalWindow.PixelsToFormUnits
        Return SalWindows.PixelsToFormUnits(NumPixels, bVertical, Me.FindForm())
    End Function
    Public Function PutFocus() As Boolean Implements ISalTreeView.PutFocus

        ' Focuses the panel itself rather than the inner tree view; the result is
        ' UIElement.Focus's own success flag.
        Return DirectCast(Me, UIElement).Focus()

    End Function

    Function SalColorGet(ByVal salColorIndex As Long) As Long Implements ISalWindow.SalColorGet
        Return VisDropDownTreeView.SalColorGet(salColorIndex)
    End Function

    ''' <summary>
    ''' Only the window background and window text colour indexes are applied, each to both
    ''' VisDropDownTreeView and cmbControl; transparent, cell text and every other index return
    ''' False without changing anything.
    ''' </summary>
    Function SalColorSet(ByVal salColorIndex As Long, ByVal salColor As Long) As Boolean Implements ISalWindow.SalColorSet
        Try
            Select Case salColorIndex
                Case SalWindows.COLOR_IndexWindow
                    VisDropDownTreeView.BackColor = SalWindows.SalColorToDotNetColor(salColor, salColorIndex)
                    Me.cmbControl.BackColor = SalWindows.SalColorToDotNetColor(salColor, salColorIndex)
                    Return True

                Case SalWindows.COLOR_IndexWindowText
                    VisDropDownTreeView.ForeColor = SalWindows.SalColorToDotNetColor(salColor, salColorIndex)
                    Me.cmbControl.ForeColor = SalWindows.SalColorToDotNetColor(salColor, salColorIndex)
                    Return True
                Case SalWindows.COLOR_IndexTransparent
                    Return False
                Case SalWindows.COLOR_IndexCellText
                    Return False
                Case Else
                    Return False

            End Select
        Catch e As Exception
            SalTrace.WriteLine("SalVisDropDownTreeView", "SalColorSet", "Exception occurred:  " + e.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Unlike MoveObject, this sets an absolute position. After the conversion, the first
    ''' SalToolbar among the parent's controls shifts the panel, so the given point is measured from
    ''' inside that toolbar.
    ''' </summary>
    Public Function SetLocation(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.SetLocation
        Dim control As IControl
        Try
            Me.Left = CInt(SalWindows.FormUnitsToPixels(X, False, Me.FindForm()))
            Me.Top = CInt(SalWindows.FormUnitsToPixels(Y, True, Me.FindForm()))
            If Me.ParentControl IsNot Nothing Then
                For Each control In Me.ParentControl.Controls
                    If TypeOf control Is SalToolbar Then
                        ' Example: with a toolbar 30 pixels high docked at the top, Y worth 50
                        ' pixels puts Top at 80. A left-docked toolbar adds its width to Left
                        ' instead, and any other dock adds nothing.
                        If (DirectCast(control, SalToolbar).Dock = DockStyle.Top) Then
                            MyBase.Top += control.Height
                        ElseIf (DirectCast(control, SalToolbar).Dock = DockStyle.Left) Then
                            MyBase.Left += control.Width
                        End If
                        ' Only the first toolbar found is taken into account, even if the parent
                        ' holds several.
                        Exit For
                    End If
                Next
            End If
            Return True
        Catch e As Exception
            SalTrace.WriteLine("SalVisDropDownTreeView", "SetLocation", "Exception occurred:  " + e.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function

    Public Function SetSize(ByVal Width As Decimal, ByVal Height As Decimal) As Boolean Implements ISalWindow.SetSize

        Try
            ' Sets the panel's own WPF Width and Height; the converted pixel values are cut to
            ' Integer first.
            DirectCast(Me, FrameworkElement).Width = CInt(SalWindows.FormUnitsToPixels(Width, False, Me.FindForm()))
            DirectCast(Me, FrameworkElement).Height = CInt(SalWindows.FormUnitsToPixels(Height, True, Me.FindForm()))
            Return True
        Catch e As Exception
            SalTrace.WriteLine("SalVisDropDownTreeView", "SetSize", "Exception occurred:  " + e.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Text reads and writes the combo box, while GetText and VisWinGetText go through
    ''' VisDropDownTreeView, so the two can differ.
    ''' </summary>
    Public Overrides Property Text() As String Implements ISalTreeView.Text
        Get
            Return cmbControl.Text
        End Get
        Set(ByVal Value As String)
            cmbControl.Text = Value
        End Set
    End Property
    Public Function Update() As Boolean Implements ISalWindow.Update

        ' Throws InvalidCastException if VisDropDownTreeView is not the emulation TreeView;
        ' nothing here catches it.
        DirectCast(Me.VisDropDownTreeView, Elmerio.TD.Runtime.Wpf.Emulation.TreeView).Update()
        Return True

    End Function
    Dim m_AltRoot As ISalWindow

    ''' <summary>
    ''' Sets the window a class instance of the program stands for; see ParentForm.
    ''' </summary>
    Protected Sub SetAltRoot(ByVal newRoot As ISalWindow)
        ' Passing Nothing brings back the upward search in ParentForm.
        m_AltRoot = newRoot
    End Sub
    ''' <summary>
    ''' Private, so it can only be reached through ISalWindow; it reads and writes the base panel's
    ''' visibility, which GetState also reads.
    ''' </summary>
    Private Property Visible_() As Boolean Implements ISalWindow.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Visible = Value
        End Set
    End Property

    ''' <summary>
    ''' Exceptions from the inner call are logged and turned into an empty string, so an empty
    ''' result can also mean a failure.
    ''' </summary>
    Public Function VisWinGetText() As String Implements ISalTreeView.VisWinGetText
        Try
            Return VisDropDownTreeView.VisWinGetText()
        Catch e As Exception
            SalTrace.WriteLine("SalVisDropDownTreeView", "VisWinGetText", "Exception occurred:  " + e.Message, TraceLevel.Warning)
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' A failure here is reported as 0, which a caller cannot tell apart from a real flags value of
    ''' 0.
    ''' </summary>
    Public Function VisWinGetFlags() As Long Implements ISalWindow.VisWinGetFlags
        Try
            Return VisDropDownTreeView.VisWinGetFlags()
        Catch e As Exception
            SalTrace.WriteLine("SalVisDropDownTreeView", "VisWinGetFlags", "Exception occurred:  " + e.Message, TraceLevel.Warning)
            Return 0
        End Try
    End Function

    Public Function VisListAddPicture(ByVal sText As String, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer) As Long Implements ISalList.VisListAddPicture

        Return CType(Nothing, Long)

    End Function

    Public Function VisListAddPictureValue(ByVal sText As String, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer, ByVal value As Long) As Long Implements ISalList.VisListAddPictureValue

        Return CType(Nothing, Long)

    End Function

    Public Function VisListGetPicture(ByVal index As Long, ByRef hPicNormal As Integer, ByRef hPicSelect As Integer) As Boolean Implements ISalList.VisListGetPicture

        Return CType(Nothing, Boolean)

    End Function

    Public Function VisListInsertPicture(ByVal index As Long, ByVal sText As String, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer) As Long Implements ISalList.VisListInsertPicture

        Return CType(Nothing, Long)

    End Function

    Public Function VisListInsertPictureValue(ByVal index As Long, ByVal sText As String, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer, ByVal value As Long) As Long Implements ISalList.VisListInsertPictureValue

        Return CType(Nothing, Long)

    End Function

    Public Function VisListSetPicture(ByVal index As Long, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer) As Long Implements ISalList.VisListSetPicture

        Return CType(Nothing, Long)

    End Function

    Public Function VisWinSetFlags(ByVal WinFlags As Long, ByVal bState As Boolean) As Boolean Implements ISalTreeView.VisWinSetFlags
        Try
            Return VisDropDownTreeView.VisWinSetFlags(WinFlags, bState)
        Catch e As Exception
            SalTrace.WriteLine("SalVisDropDownTreeView", "VisWinSetFlags", "Exception occurred:  " + e.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Never applies a style. SalWindows.GetVisWinSetStyle supplies a style name for the warning
    ''' when it knows one, otherwise a general message is logged; the normal path returns False.
    ''' </summary>
    Public Function VisWinSetStyle(ByVal nStyle As Long, ByVal bState As Boolean) As Boolean Implements ISalTreeView.VisWinSetStyle
        Try
            Dim tmp As String = SalWindows.GetVisWinSetStyle(nStyle)
            If tmp <> String.Empty Then
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisWinSetStyle", tmp + " window style is not currently implemented.", TraceLevel.Warning)
            Else
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisWinSetStyle", "This ES_*/WS_* window style is not currently implemented.", TraceLevel.Warning)
            End If
            Return False
        Catch ex As Exception
            SalTrace.WriteLine("SalVisDropDownTreeView", "VisWinSetStyle", "Exception occurred: " + ex.Message, TraceLevel.Error)
        End Try
    End Function
    ''' <summary>
    ''' Holds the named properties that WindowGetProperty reads through SalWindows.GetSalProperty.
    ''' </summary>
    Dim m_SalProperties As SalPropertyCollection
    ''' <summary>
    ''' Value is filled through ByRef by GetSalProperty; the Boolean result says whether the lookup
    ''' worked, and any exception is logged and returned as False.
    ''' </summary>
    Public Function WindowGetProperty(ByVal Name As String, ByRef Value As String) As Boolean Implements ISalTreeView.WindowGetProperty
        Try
            Return SalWindows.GetSalProperty(m_SalProperties, Name, Value)
        Catch e As Exception
            SalTrace.WriteLine("SalVisDropDownTreeView", "WindowGetProperty", "Exception occurred:  " + e.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only this Object overload implements ISalTreeView. The Cursor and Byte-array overloads below
    ''' are picked at compile time when the caller's argument has one of those types, and all three
    ''' pass to VisDropDownTreeView.
    ''' </summary>
    Public Function CursorSet(ByVal curResource As Object, ByVal lngType As Long) As Boolean Implements ISalTreeView.CursorSet
        Try
            Return VisDropDownTreeView.CursorSet(curResource, lngType)
        Catch e As Exception
            SalTrace.WriteLine("SalVisDropDownTreeView", "CursorSet", "Exception occurred:  " + e.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function
    Public Function CursorSet(ByVal curResource As Global.System.Windows.Input.Cursor, ByVal lngType As Long) As Boolean
        Try
            Return VisDropDownTreeView.CursorSet(curResource, lngType)
        Catch e As Exception
            SalTrace.WriteLine("SalVisDropDownTreeView", "CursorSet", "Exception occurred:  " + e.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function

    Public Function CursorClear(ByVal lngType As Long) As Boolean Implements ISalTreeView.CursorClear
        Try
            Return VisDropDownTreeView.CursorClear(lngType)
        Catch e As Exception
            SalTrace.WriteLine("SalVisDropDownTreeView", "CursorClear", "Exception occurred:  " + e.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function

    Public Function CursorSetFile(ByVal sFile As String, ByVal lngType As Long) As Boolean Implements ISalTreeView.CursorSetFile
        Try
            Return VisDropDownTreeView.CursorSetFile(sFile, lngType)
        Catch e As Exception
            SalTrace.WriteLine("SalVisDropDownTreeView", "CursorSetFile", "Exception occurred:  " + e.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Takes cursor data as a byte array and passes it on as it is; any failure is logged and
    ''' returned as False.
    ''' </summary>
    Public Function CursorSet(ByVal curResource() As Byte, ByVal lngType As Long) As Boolean
        Try
            Return VisDropDownTreeView.CursorSet(curResource, lngType)
        Catch e As Exception
            SalTrace.WriteLine("SalVisDropDownTreeView", "CursorSet", "Exception occurred:  " + e.Message, TraceLevel.Warning)
            Return False
        End Try

    End Function

    Public Function ClearField() As Boolean Implements ISalControl.ClearField

        Return True

    End Function



    ''' <summary>
    ''' Both getter and setter pass straight through to VisDropDownTreeView; the panel keeps no
    ''' edited flag of its own.
    ''' </summary>
    Public Property IsEdited() As Boolean Implements ISalControl.IsEdited
        Get
            Return VisDropDownTreeView.IsEdited
        End Get
        Set(ByVal Value As Boolean)
            VisDropDownTreeView.IsEdited = Value
        End Set
    End Property


    Public Function VisWinSetTabOrder(ByVal insertAfterControl As ISalControl) As Boolean Implements ISalControl.VisWinSetTabOrder

        Return CType(Nothing, Boolean)

    End Function

    ''' <summary>
    ''' Disables the base panel directly instead of going through the Enabled_ setter, so the
    ''' Enabled properties of VisDropDownTreeView and cmbControl are not set here. The label is
    ''' changed only when one has been set.
    ''' </summary>
    Public Function DisableControlAndLabel() As Boolean Implements ISalControl.DisableControlAndLabel
        Try
            If m_lblMyLabel IsNot Nothing Then
                Me.m_lblMyLabel.Enabled = False
            End If
            MyBase.Enabled = False
            Return True
        Catch e As Exception
            SalTrace.WriteLine("SalVisDropDownTreeView", "DisableControlAndLabel", "Exception occurred:  " + e.Message, TraceLevel.Warning)
            Return False
        End Try

    End Function

End Class
End Namespace
