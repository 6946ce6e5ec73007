' Implements the runtime's window and control contracts for a quick-graph panel. It routes runtime
' messages to one handler each, keeps a companion label found among its siblings, and converts
' between form units and pixels for position and size. Messages enter through FireUserEvent; timer
' ticks come back in through OnTick, which sends WM_TIMER to this same control. The label methods
' share m_lblMyLabel and each one skips the label when it is Nothing. Position, size and unit
' calls are measured against the form returned by FindForm, and an alternate root, once set with
' SetAltRoot, changes which parent form the control reports.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Media
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalQuickGraph
    Inherits Wpf.Emulation.Panel
    Implements ISalControl, ISalDragDrop, Wpf.Emulation.IDockingControl

#Region "Fields"

    ''' <summary>
    ''' Companion caption shown beside the graph. Every label method checks it for Nothing first, so
    ''' a control without a label still hides, shows, enables and disables itself normally.
    ''' </summary>
    Private m_lblMyLabel As Wpf.Emulation.Label
    ''' <summary>
    ''' Name of the sibling label that InitializeLabel looks for; when Nothing or empty, no search
    ''' is made.
    ''' </summary>
    Private m_labelName As String

#End Region

#Region "Methods"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fires a user-defined event for this control.  Such events need to be triggered
    ''' by SQL processing being performed from within SAL events.
    ''' </summary>
    ''' <param name="MsgEventArgs">The event arguments that describe the user-defined event being 
    ''' sent.</param>
    '''-----------------------------------------------------------------------------
    Public Shadows Sub FireUserEvent(ByRef MsgEventArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs) Implements IMessageable.FireUserEvent
        ' Select Case runs only the first Case that matches. The order of this list therefore
        ' decides which handler runs if two constants share a value, and every named message is
        ' tested before the WM_USER range at the end. Messages below WM_USER that no Case names
        ' are ignored.
        Select Case MsgEventArgs.Message
            Case Api.WindowsMessages.WM_CREATE
                OnCreate(MsgEventArgs)

            Case Api.WindowsMessages.WM_DESTROY
                OnDestroy(MsgEventArgs)

            Case Api.WindowsMessages.WM_SETFOCUS
                OnSetFocus(MsgEventArgs)

            Case Api.WindowsMessages.WM_KILLFOCUS
                OnKillFocus(MsgEventArgs)

            Case Api.WindowsMessages.WM_ANYEDIT
                OnAnyEdit(MsgEventArgs)

            Case Api.WindowsMessages.WM_FIELDEDIT
                OnFieldEdit(MsgEventArgs)

            Case Api.WindowsMessages.WM_VALIDATE
                OnValidate(MsgEventArgs)

            Case Api.WindowsMessages.WM_TIMER
                OnTimer(MsgEventArgs)

            Case Api.WindowsMessages.WM_CONTEXTMENUCLICK
                OnContextMenuClick(MsgEventArgs)

            Case Api.WindowsMessages.WM_CHAR
                OnWMChar(MsgEventArgs)

            Case Api.WindowsMessages.WM_KEYDOWN
                OnWMKeyDown(MsgEventArgs)

            Case Api.WindowsMessages.WM_KEYUP
                OnWMKeyUp(MsgEventArgs)

            Case Api.WindowsMessages.WM_LBUTTONDOWN
                OnWMLButtonDown(MsgEventArgs)

            Case Api.WindowsMessages.WM_RBUTTONDOWN
                OnWMRButtonDown(MsgEventArgs)

            Case Api.WindowsMessages.WM_LBUTTONDBLCLK
                OnWMLButtonDblClk(MsgEventArgs)

            Case Api.WindowsMessages.WM_MOUSEMOVE
                OnWMMouseMove(MsgEventArgs)

            ' Compared only after the Api focus-loss case above, so this handler runs only for a
            ' value that no earlier Case matched.
            Case SalWindows.WM_KILLFOCUS
                OnWMKillFocus(MsgEventArgs)

            Case Api.WindowsMessages.WM_LBUTTONUP
                OnWMLButtonUp(MsgEventArgs)

            Case Api.WindowsMessages.WM_REPORTSTART
                OnReportStart(MsgEventArgs)

            Case Api.WindowsMessages.WM_REPORTFETCHINIT
                OnReportFetchInit(MsgEventArgs)

            Case Api.WindowsMessages.WM_REPORTFETCHNEXT
                OnReportFetchNext(MsgEventArgs)

            Case Api.WindowsMessages.WM_REPORTFINISH
                OnReportFinish(MsgEventArgs)

            Case Api.WindowsMessages.WM_REPORTNOTIFY
                OnReportNotify(MsgEventArgs)

            Case Api.WindowsMessages.WM_APPEXIT
                OnAppExit(MsgEventArgs)

            Case Api.WindowsMessages.WM_APPSTARTUP
                OnAppStartup(MsgEventArgs)

            Case Api.WindowsMessages.WM_CAPTIONDOUBLECLICK
                OnCaptionDoubleClick(MsgEventArgs)

            Case Api.WindowsMessages.WM_CLICKED
                OnClicked(MsgEventArgs)

            Case Api.WindowsMessages.WM_CLOSEFORM
                OnCloseForm(MsgEventArgs)

            Case Api.WindowsMessages.WM_COLUMNSELECTCLICK
                OnColumnSelectClick(MsgEventArgs)

            Case Api.WindowsMessages.WM_CORNERCLICK
                OnCornerClick(MsgEventArgs)

            Case Api.WindowsMessages.WM_CORNERDOUBLECLICK
                OnCornerDoubleClick(MsgEventArgs)

            Case Api.WindowsMessages.WM_COUNTROWS
                OnCountRows(MsgEventArgs)

            Case Api.WindowsMessages.WM_DOUBLECLICK
                OnDoubleClick(MsgEventArgs)

            Case Api.WindowsMessages.WM_DROPPINGDOWN
                OnDroppingDown(MsgEventArgs)

            Case Api.WindowsMessages.WM_DROPFILES
                OnDropFiles(MsgEventArgs)

            Case Api.WindowsMessages.WM_ENDCELLTAB
                OnEndCellTab(MsgEventArgs)

            Case Api.WindowsMessages.WM_FETCHDONE
                OnFetchDone(MsgEventArgs)

            Case Api.WindowsMessages.WM_FETCHROW
                OnFetchRow(MsgEventArgs)

            Case Api.WindowsMessages.WM_HELP
                OnHelp(MsgEventArgs)

            Case Api.WindowsMessages.WM_PRINT
                OnPrint(MsgEventArgs)

            Case Api.WindowsMessages.WM_ROWHEADERCLICK
                OnRowHeaderClick(MsgEventArgs)

            Case Api.WindowsMessages.WM_ROWHEADERDOUBLECLICK
                OnRowHeaderDoubleClick(MsgEventArgs)

            Case Api.WindowsMessages.WM_ROWVALIDATE
                OnRowValidate(MsgEventArgs)

            Case Api.WindowsMessages.WM_SCROLLBAR
                OnScrollBar(MsgEventArgs)

            Case Api.WindowsMessages.WM_SQLERROR
                OnSqlError(MsgEventArgs)

            Case Api.WindowsMessages.WM_TIMER
                OnTimer(MsgEventArgs)

            Case Api.WindowsMessages.WM_ACTIVATEFORM
                OnActivateForm(MsgEventArgs)

            Case Api.WindowsMessages.WM_CREATECOMPLETE
                OnCreateComplete(MsgEventArgs)

            Case Api.WindowsMessages.WM_FETCHROWDONE
                OnFetchRowDone(MsgEventArgs)

            Case Api.WindowsMessages.WM_ROWSETCONTEXT
                OnRowSetContext(MsgEventArgs)

            ' Any message at or above WM_USER that no named Case caught is treated as
            ' application-defined and goes out through the UserEvent event.
            Case Is >= Api.WindowsMessages.WM_USER
                RaiseEvent UserEvent(MsgEventArgs)
                ' Processed lets a UserEvent subscriber claim the message, in which case the
                ' overridable OnUserEvent is skipped; an unclaimed message reaches both the
                ' subscribers and OnUserEvent.
                If Not MsgEventArgs.Processed Then OnUserEvent(MsgEventArgs)

        End Select

    End Sub

    Public ReadOnly Property hwnd() As Integer Implements IMessageable.hwnd
        Get
            Return CInt(Me.Handle)
        End Get
    End Property

    Public Function ClearField() As Boolean Implements ISalControl.ClearField
        SalTrace.WriteLine("SalQuickGraph", "ClearField", "Method not currently implemented", TraceLevel.Warning)
    End Function

    Public Property IsEdited() As Boolean Implements ISalControl.IsEdited
        Get
            SalTrace.WriteLine("SalQuickGraph", "IsEdited", "Property not currently implemented", TraceLevel.Warning)
        End Get
        Set(ByVal Value As Boolean)
            SalTrace.WriteLine("SalQuickGraph", "IsEdited", "Property not currently implemented", TraceLevel.Warning)
        End Set
    End Property

    ''' <summary>
    ''' Returns True on both paths: when the tab indices are reordered against another control, and
    ''' when it is given Nothing. Any exception, including a failed cast of the argument, is traced
    ''' and gives False.
    ''' </summary>
    Public Function VisWinSetTabOrder(ByVal insertAfterControl As ISalControl) As Boolean Implements ISalControl.VisWinSetTabOrder
        Try

            If Not insertAfterControl Is Nothing Then

                ' The argument must really be a Windows Forms control; an ISalControl of another
                ' kind makes CType throw, and the Catch below turns that into False.
                Dim ctr As System.Windows.Forms.Control = CType(insertAfterControl, System.Windows.Forms.Control)

                ctr.TabStop = True
                Me.TabStop = True

                ' The two tab positions are swapped, only when this control comes first, not
                ' inserted after. Example: this control at 3 and the other at 7 end up at 7 and
                ' 3. Both controls are forced to be tab stops.
                Dim sourceTabIndex As Integer = Me.TabIndex
                Dim otherTabIndex As Integer = ctr.TabIndex

                If sourceTabIndex < otherTabIndex Then
                    Me.TabIndex = otherTabIndex
                    ctr.TabIndex = sourceTabIndex
                End If

                Return True

            Else
                ' Passing Nothing takes this control out of the tab order entirely and leaves
                ' every other control's tab settings untouched.
                Me.TabStop = False
            End If

            Return True

        Catch ex As Exception
            SalTrace.WriteLine("SalQuickGraph", "VisWinSetTabOrder", ex.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies at most Length characters of the label text into strText and returns how many were
    ''' copied. For example, the label "Customer" with Length 5 gives "Custo" and 5, and with Length
    ''' 20 gives "Customer" and 8. With no label, strText becomes empty and the result is 0.
    ''' </summary>
    Public Function GetControlLabelText(ByRef strText As String, ByVal Length As Long) As Long Implements ISalControl.GetControlLabelText

        If Me.m_lblMyLabel Is Nothing Then
            strText = String.Empty
            Return 0
        End If

        Dim iLabelLength As Integer = Me.m_lblMyLabel.Text.Length

        ' CInt(Length) cannot overflow here, because this branch runs only when Length is no
        ' larger than the label's Integer length. A Length of 0 gives an empty string and 0.
        If iLabelLength >= Length Then
            strText = Me.m_lblMyLabel.Text.Substring(0, CInt(Length))

        Else
            strText = Me.m_lblMyLabel.Text

        End If

        Return strText.Length

    End Function

    ''' <summary>
    ''' Returns False and changes nothing when the control is already hidden, so the label is hidden
    ''' only as part of hiding a visible control.
    ''' </summary>
    Public Function HideControlAndLabel() As Boolean Implements ISalControl.HideControlAndLabel

        If Visible Then
            Me.Hide()
            If Not (Me.m_lblMyLabel Is Nothing) Then
                Me.m_lblMyLabel.Visible = False
            End If
            Return True

        End If

        Return False

    End Function

    ''' <summary>
    ''' Looks for the label among the controls that share this control's parent, so it finds the
    ''' label only once the label has been added there. When m_labelName is set, ParentControl must
    ''' not be Nothing.
    ''' </summary>
    Public Sub InitializeLabel() Implements ISalControl.InitializeLabel

        If Not String.IsNullOrEmpty(Me.m_labelName) Then

            ' The sibling must match both the stored name and the Label type; the first sibling
            ' that matches is handed to the Label property and the search stops.
            For Each oSibling As Wpf.Emulation.IControl In Me.ParentControl.Controls
                If oSibling.Name = Me.m_labelName AndAlso TypeOf oSibling Is Wpf.Emulation.Label Then
                    Me.Label = CType(oSibling, Wpf.Emulation.Label)
                    Exit For
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns True even when there is no label, in which case the text is dropped.
    ''' </summary>
    Public Overloads Function SetControlLabelText(ByVal strText As String) As Boolean Implements ISalControl.SetControlLabelText

        ' Store this protected info in a member variable so we don't have to dispose and recreate the label every time
        ' SetCtlLblTxt() is called.
        If Me.m_lblMyLabel IsNot Nothing Then
            Me.m_lblMyLabel.Text = strText
        End If

        Return True

    End Function

    ''' <summary>
    ''' Shows the control and, if there is one, its label. It always returns True, whether or not
    ''' the control was visible before.
    ''' </summary>
    Public Function ShowControlAndLabel() As Boolean Implements ISalControl.ShowControlAndLabel

        MyBase.Show()
        If Not (Me.m_lblMyLabel Is Nothing) Then
            Me.m_lblMyLabel.Visible = True
        End If
        Return True

    End Function

    ''' <summary>
    ''' Disables the control and its label together; the result is True whether or not a label
    ''' exists.
    ''' </summary>
    Public Function DisableControlAndLabel() As Boolean Implements ISalControl.DisableControlAndLabel

        Me.Enabled = False
        If Not (Me.m_lblMyLabel Is Nothing) Then
            Me.m_lblMyLabel.Enabled = False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Turns the control and its label back on together. Like the disable call, it reports True
    ''' even without a label.
    ''' </summary>
    Public Function EnableControlAndLabel() As Boolean Implements ISalControl.EnableControlAndLabel

        Me.Enabled = True
        If Not (Me.m_lblMyLabel Is Nothing) Then
            Me.m_lblMyLabel.Enabled = True
        End If
        Return True

    End Function

    ''' <summary>
    ''' The label is exposed as a window only when the form-wide statics-as-windows switch is on and
    ''' the label object implements ISalWindow; otherwise callers get Nothing.
    ''' </summary>
    Public Function GetWindowLabel() As ISalWindow Implements ISalControl.GetWindowLabel
        If SalManagedForm.bStaticsAsWindows AndAlso TypeOf Me.Label Is ISalWindow Then
            Return CType(Me.Label, ISalWindow)
        Else
            Return Nothing
        End If
    End Function

#End Region

#Region "ISalDragDrop"

    ''' <summary>
    ''' Maps file-drop acceptance straight onto AllowDrop, so passing False stops the control from
    ''' taking drops.
    ''' </summary>
    Public Function DropFilesAcceptFiles(ByVal bAccept As Boolean) As Boolean Implements ISalControl.DropFilesAcceptFiles
        Me.AllowDrop = bAccept
        Return True
    End Function

#End Region

#Region "ISalClipBoard"

    Public Function Can_Cut() As Boolean Implements ISalControl.Can_Cut
        SalTrace.WriteLine("SalQuickGraph", "C_u_t", "Method not currently implemented", TraceLevel.Warning)
    End Function

    Public Function Can_Undo() As Boolean Implements ISalControl.Can_Undo
        SalTrace.WriteLine("SalQuickGraph", "Can_Undo", "Method not currently implemented", TraceLevel.Warning)
    End Function

    Public Function Can_Paste() As Boolean Implements ISalControl.Can_Paste
        SalTrace.WriteLine("SalQuickGraph", "Can_Paste", "Method not currently implemented", TraceLevel.Warning)
    End Function

    Public Function Cleared() As Boolean Implements ISalControl.Cleared
        SalTrace.WriteLine("SalQuickGraph", "Cleared", "Method not currently implemented", TraceLevel.Warning)
    End Function

    Public Function C_u_t() As Boolean Implements ISalControl.C_u_t
        SalTrace.WriteLine("SalQuickGraph", "C_u_t", "Method not currently implemented", TraceLevel.Warning)
    End Function

    Public Function Pasted() As Boolean Implements ISalControl.Pasted
        SalTrace.WriteLine("SalQuickGraph", "Pasted", "Method not currently implemented", TraceLevel.Warning)
    End Function

    Public Function Copied() As Boolean Implements ISalControl.Copied
        SalTrace.WriteLine("SalQuickGraph", "Copied", "Method not currently implemented", TraceLevel.Warning)
    End Function

    Public Function Undone() As Boolean Implements ISalControl.Undone
        SalTrace.WriteLine("SalQuickGraph", "Undone", "Method not currently implemented", TraceLevel.Warning)
    End Function

#End Region

#Region "ISalWindow"

    ''' <summary>
    ''' The class name reported is whatever the base type's ToString gives for this instance.
    ''' </summary>
    Public Function WindowClassName() As String Implements ISalWindow.WindowClassName

        Return MyBase.ToString()

    End Function

    Public Function BringWindowToTop() As Boolean Implements ISalWindow.BringWindowToTop

        Me.BringToFront()

        Return True

    End Function

    Public Function StatusGetText(ByRef Text As String, ByVal MaxLen As Long) As Long Implements ISalWindow.StatusGetText
        SalTrace.WriteLine("SalQuickGraph", "StatusGetText", "Method not implemented", TraceLevel.Warning)
    End Function

    ''' <summary>
    ''' Writes the text into the first status bar found directly on the parent form and returns
    ''' whether one was found.
    ''' </summary>
    Public Function StatusSetText(ByVal Text As String) As Boolean Implements ISalWindow.StatusSetText

        Dim FoundStatusBar As Boolean = False
        Dim oParentForm As Wpf.Emulation.Form = SalManagedForm.GetParentForm(Me)

        Dim I As Integer

        For I = 0 To oParentForm.Controls.Count - 1

            ' The match is on the exact runtime type name, so only controls whose type is named
            ' StatusBar count. Status bars nested inside other containers are not searched.
            If TypeName(oParentForm.Controls(I)) = "StatusBar" Then

                oParentForm.Controls(I).Text = Text

                FoundStatusBar = True

                Exit For

            End If

        Next I

        Return FoundStatusBar

    End Function

    Public Function ContextMenuSetPopup(ByVal menuName As SalContextMenu, ByVal flags As Long) As Boolean Implements ISalWindow.ContextMenuSetPopup
        SalTrace.WriteLine("SalQuickGraph", "ContextMenuSetPopup", "Method not implemented", TraceLevel.Warning)
    End Function

    Public Function TrackPopupMenu(ByVal menuName As SalContextMenu, ByVal flags As Long, ByVal xPos As Long, ByVal yPos As Long) As Boolean Implements ISalWindow.TrackPopupMenu
        SalTrace.WriteLine("SalQuickGraph", "StatusGetText", "Method not implemented", TraceLevel.Warning)
    End Function

    ''' <summary>
    ''' Centres the control within the form's initial size rather than its current size.
    ''' </summary>
    Public Function Center() As Boolean Implements ISalWindow.Center

        ' The division yields a Double, and CInt rounds halves to even. For example, InitialWidth
        ' 801 and Width 200 give (801 - 200) / 2 = 300.5, so Left becomes 300. A control wider
        ' than the form gets a negative offset.
        Me.Left = CInt((Me.FindForm.InitialWidth - Me.Width) / 2)
        Me.Top = CInt((Me.FindForm.InitialHeight - Me.Height) / 2)

        Return True

    End Function

    Public ReadOnly Property ControlType() As Long Implements ISalWindow.ControlType
        Get
            Return Api.WindowClassStyles.VIS_QUICKGRAPH
        End Get
    End Property

    Private Property ISalWindowEnabled As Boolean Implements ISalWindow.Enabled
        Get
        End Get
        Set
        End Set
    End Property

    Public Function FontGet(ByRef FontName As String, ByRef Size As Elmerio.TD.Runtime.SalSystem.SalDecimal, ByRef EnhancementFlags As Elmerio.TD.Runtime.SalSystem.SalDecimal) As Boolean Implements ISalWindow.FontGet
        SalTrace.WriteLine("SalQuickGraph", "FontGet", "Method not implemented", TraceLevel.Warning)
    End Function

    Public Function FontGet(ByRef FontName As String, ByRef Size As Elmerio.TD.Runtime.SalSystem.SalLong, ByRef EnhancementFlags As Elmerio.TD.Runtime.SalSystem.SalDecimal) As Boolean Implements ISalWindow.FontGet
        SalTrace.WriteLine("SalQuickGraph", "FontGet", "Method not implemented", TraceLevel.Warning)
    End Function

    Public Function FontGet(ByRef FontName As String, ByRef Size As Elmerio.TD.Runtime.SalSystem.SalDecimal, ByRef EnhancementFlags As Elmerio.TD.Runtime.SalSystem.SalLong) As Boolean Implements ISalWindow.FontGet
        SalTrace.WriteLine("SalQuickGraph", "FontGet", "Method not implemented", TraceLevel.Warning)
    End Function

    Public Function FontGet(ByRef FontName As String, ByRef Size As Elmerio.TD.Runtime.SalSystem.SalLong, ByRef EnhancementFlags As Elmerio.TD.Runtime.SalSystem.SalLong) As Boolean Implements ISalWindow.FontGet
        SalTrace.WriteLine("SalQuickGraph", "FontGet", "Method not implemented", TraceLevel.Warning)
    End Function

    Public Function FontSet(ByVal FontName As String, ByVal Size As Long, ByVal EnhancementFlags As Long) As Boolean Implements ISalWindow.FontSet
        SalTrace.WriteLine("SalQuickGraph", "FontSet", "Method not implemented", TraceLevel.Warning)
    End Function

    ''' <summary>
    ''' Unit conversions in both directions use the form that FindForm returns for this control, so
    ''' the same number of form units can map to different pixel counts on different forms.
    ''' </summary>
    Public Function FormUnitsToPixels(ByVal FormUnits As Decimal, ByVal bVertical As Boolean) As Long Implements ISalWindow.FormUnitsToPixels
        Return SalWindows.FormUnitsToPixels(FormUnits, bVertical, Me.FindForm())
    End Function

    Public Function GetItemName(ByRef strItemName As String) As Boolean Implements ISalWindow.GetItemName

        strItemName = Me.Name

        Return True

    End Function

    ''' <summary>
    ''' Left and Top are converted from pixels to form units: horizontal for X and vertical for Y.
    ''' Any exception during the conversion or the assignment is traced and reported as False.
    ''' </summary>
    Public Function GetLocation(ByRef X As Elmerio.TD.Runtime.SalSystem.SalDecimal, ByRef Y As Elmerio.TD.Runtime.SalSystem.SalDecimal) As Boolean Implements ISalWindow.GetLocation

        Try
            X.Value = SalWindows.PixelsToFormUnits(CLng(Me.Left), False, Me.FindForm())
            Y.Value = SalWindows.PixelsToFormUnits(CLng(Me.Top), True, Me.FindForm())
            Return True
        Catch ex As Exception
            SalTrace.WriteLine("SalQuickGraph", "GetLocation", ex.Message, TraceLevel.Warning)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Finds the nearest ancestor that implements ISalParentWindow and lets it choose the next
    ''' child after this one that fits lngTypeMask. Any exception from the lookup or from the helper
    ''' is traced and gives Nothing.
    ''' </summary>
    Public Function GetNextChild(ByVal lngTypeMask As Long) As ISalWindow Implements ISalWindow.GetNextChild

        Try
            Dim oSalParentWindow As ISalParentWindow
            oSalParentWindow = CType(Wpf.Emulation.Form.GetAncestorOfType(Me, GetType(ISalParentWindow)), ISalParentWindow)
            Return oSalParentWindow.GetNextChildHelper(Me, lngTypeMask)
        Catch ex As Exception
            SalTrace.WriteLine("SalQuickGraph", "GetNextChild", ex.Message, TraceLevel.Warning)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Size is read through Utils.GetWidth and GetHeight rather than the Width and Height
    ''' properties. Unlike GetLocation, this has no Try block, so conversion errors reach the
    ''' caller.
    ''' </summary>
    Public Function GetSize(ByRef Width As Elmerio.TD.Runtime.SalSystem.SalDecimal, ByRef Height As Elmerio.TD.Runtime.SalSystem.SalDecimal) As Boolean Implements ISalWindow.GetSize
        Width.Value = SalWindows.PixelsToFormUnits(CLng(Wpf.Emulation.Utils.GetWidth(Me)), False, Me.FindForm())
        Height.Value = SalWindows.PixelsToFormUnits(CLng(Wpf.Emulation.Utils.GetHeight(Me)), True, Me.FindForm())
        Return True
    End Function

    ''' <summary>
    ''' Visibility is the only thing checked, so the result is always one of two states: a visible
    ''' control is reported as opened and painted, and a hidden one as closed.
    ''' </summary>
    Public Function GetState() As Long Implements ISalWindow.GetState

        If Me.Visible Then
            Return Api.Enums.WindowState.OpenedPainted
        Else
            Return Api.Enums.WindowState.Closed

        End If

    End Function

    Public Function GetText(ByRef Text As String, ByVal Length As Long) As Long Implements ISalWindow.GetText
        SalTrace.WriteLine("SalQuickGraph", "GetText", "Method not implemented", TraceLevel.Warning)
    End Function

    ''' <summary>
    ''' Moves the control by an offset rather than to a point. For example, with Left 100 and X
    ''' converting to 20 pixels, Left becomes 120; negative values move it left or up. SetLocation
    ''' is the absolute counterpart.
    ''' </summary>
    Public Function MoveObject(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.MoveObject

        Try

            Dim MoveX As Integer = CInt(SalWindows.FormUnitsToPixels(X, False, Me.FindForm()))
            Dim MoveY As Integer = CInt(SalWindows.FormUnitsToPixels(Y, True, Me.FindForm()))

            ' The += assignments can push the control past the edges of its parent, because no
            ' bounds are checked here.
            Me.Left += MoveX
            Me.Top += MoveY

            Return True

        Catch ex As Exception

            SalTrace.WriteLine("SalQuickGraph", "MoveObject", ex.Message, TraceLevel.Warning)

            Return False

        End Try

    End Function

  ''' <summary>
  ''' Turns a timer tick into a WM_TIMER message sent to this control. The first message parameter
  ''' carries the timer's ID when the sender is a SalTimer and is zero otherwise; the second is
  ''' always zero.
  ''' </summary>
  Friend Sub OnTick(ByVal sender As Object, ByVal e As System.EventArgs)

    Dim oSalTimer As SalTimer = TryCast(sender, SalTimer)

    If oSalTimer IsNot Nothing Then
      SalWindows.SendMsg(Me, Api.WindowsMessages.WM_TIMER, _
            oSalTimer.TimerID, _
            Elmerio.TD.Runtime.SalSystem.SalMsgParam.Zero)
    Else
      SalWindows.SendMsg(Me, Api.WindowsMessages.WM_TIMER, _
            Elmerio.TD.Runtime.SalSystem.SalMsgParam.Zero, _
            Elmerio.TD.Runtime.SalSystem.SalMsgParam.Zero)
    End If

  End Sub

  ''' <summary>
  ''' The interface's tick entry point, which simply forwards to OnTick. OnTick is Friend, so
  ''' runtime code outside this class can attach it to a timer directly.
  ''' </summary>
  Private Sub OnTick1(ByVal sender As Object, ByVal e As System.EventArgs) Implements ISalWindow.OnTick
    OnTick(sender, e)
  End Sub

    ''' <summary>
    ''' The window a class instance of the program stands for (its SAL root): when set, it gives
    ''' the parent form and the class name.
    ''' </summary>
    Private m_AltRoot As ISalWindow

    ''' <summary>
    ''' Once a root is set, ParentForm no longer searches upward from this control and asks the root
    ''' instead; passing Nothing brings back the search.
    ''' </summary>
    Protected Sub SetAltRoot(ByVal newRoot As ISalWindow)
        m_AltRoot = newRoot
    End Sub

    Public ReadOnly Property ParentForm() As ISalParentWindow Implements ISalWindow.ParentForm
        Get
            ' Without a root, the parent form is found by searching from this control; with one,
            ' the root's own ParentForm answer is returned unchanged.
            Return If(m_AltRoot Is Nothing, SalWindows.FindParentForm(Me), m_AltRoot.ParentForm)
        End Get
    End Property

    ''' <summary>
    ''' Uses the same form-relative conversion as FormUnitsToPixels, in the opposite direction.
    ''' </summary>
    Public Function PixelsToFormUnits(ByVal NumPixels As Long, ByVal bVertical As Boolean) As Decimal Implements ISalWindow.PixelsToFormUnits
        Return SalWindows.PixelsToFormUnits(NumPixels, bVertical, Me.FindForm)
    End Function

    ''' <summary>
    ''' Reports the base Focus result, so False means the control did not take focus.
    ''' </summary>
    Public Function PutFocus() As Boolean Implements ISalWindow.PutFocus
        Return MyBase.Focus
    End Function

    ''' <summary>
    ''' Only the background and foreground colours are read from the control; palette, light and any
    ''' other index give 0.
    ''' </summary>
    Public Function SalColorGet(ByVal salColorIndex As Long) As Long Implements ISalWindow.SalColorGet

        Select Case salColorIndex
            Case Api.Enums.windowAttributes.COLOR_BACK
                ' return a RGB() color value
                Return SalWindows.DotNetColorToSalColor(Me.BackColor, salColorIndex)

            Case Api.Enums.windowAttributes.COLOR_FORE
                ' return a RGB() color value
                Return SalWindows.DotNetColorToSalColor(Me.ForeColor, salColorIndex)

            Case Api.Enums.windowAttributes.COLOR_PALETTE
                Return 0

            Case Api.Enums.windowAttributes.COLOR_LIGHT
                Return 0

            Case Else
                Return 0

        End Select

    End Function

    ''' <summary>
    ''' Only the background and foreground indices change the control and return True. Palette,
    ''' light and unknown indices are refused with False, and a conversion that throws is traced and
    ''' also gives False.
    ''' </summary>
    Public Function SalColorSet(ByVal salColorIndex As Long, ByVal salColor As Long) As Boolean Implements ISalWindow.SalColorSet

        Try

            Select Case salColorIndex
                Case Api.Enums.windowAttributes.COLOR_BACK
                    ' set a RGB() value passed into this control
                    Me.BackColor = SalWindows.SalColorToDotNetColor(salColor, salColorIndex)
                    Return True

                Case Api.Enums.windowAttributes.COLOR_FORE
                    ' set a RGB() value passed into this control
                    Me.ForeColor = SalWindows.SalColorToDotNetColor(salColor, salColorIndex)
                    Return True

                Case Api.Enums.windowAttributes.COLOR_PALETTE
                    ' Palette colors are now ignored
                    Return False

                Case Api.Enums.windowAttributes.COLOR_LIGHT
                    ' Light colors are now ignored
                    Return False

                Case Else
                    Return False

            End Select

        Catch ex As Exception

            SalTrace.WriteLine("SalQuickGraph", "SalColorSet", ex.Message, TraceLevel.Warning)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Places the control at an absolute point, measured from inside any toolbar docked on the
    ''' parent. Errors are traced and reported as False.
    ''' </summary>
    Public Function SetLocation(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.SetLocation

        Try

            Me.Left = CInt(SalWindows.FormUnitsToPixels(X, False, Me.FindForm()))
            Me.Top = CInt(SalWindows.FormUnitsToPixels(Y, True, Me.FindForm()))

            ' The assumption here is that if the user sets the location of the control
            ' then it is floating
            If Me.ParentControl IsNot Nothing Then
                For Each oSibling As Wpf.Emulation.IControl In Me.ParentControl.Controls
                    If TypeOf oSibling Is SalToolbar Then
                        If CType(oSibling, SalToolbar).Dock = Wpf.Emulation.DockStyle.Top Then
                            Me.Top += oSibling.Height
                        ElseIf CType(oSibling, SalToolbar).Dock = Wpf.Emulation.DockStyle.Left Then
                            Me.Left += oSibling.Width
                        End If
                        ' The loop stops at the first toolbar even when it is docked at neither
                        ' the top nor the left, in which case the position is not adjusted.
                        Exit For
                    End If
                Next
            End If

            Return True

        Catch ex As Exception

            SalTrace.WriteLine("SalQuickGraph", "SetLocation", ex.Message, TraceLevel.Warning)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Width and height are converted separately along their own axes. A value too large for
    ''' Integer makes CInt throw, and the Catch turns that into False.
    ''' </summary>
    Public Function SetSize(ByVal Width As Decimal, ByVal Height As Decimal) As Boolean Implements ISalWindow.SetSize

        Try

            Me.Width = CInt(SalWindows.FormUnitsToPixels(Width, False, Me.FindForm()))
            Me.Height = CInt(SalWindows.FormUnitsToPixels(Height, True, Me.FindForm()))

            Return True

        Catch ex As Exception

            SalTrace.WriteLine("SalQuickGraph", "SetSize", ex.Message, TraceLevel.Warning)
            Return False

        End Try

    End Function

    Public Overloads Overrides Property Text() As String Implements ISalWindow.Text
        Get
            SalTrace.WriteLine("SalQuickGraph", "Text", "Property not implemented", TraceLevel.Warning)
            Return String.Empty

        End Get
        Set(ByVal value As String)
            SalTrace.WriteLine("SalQuickGraph", "Text", "Property not implemented", TraceLevel.Warning)

        End Set
    End Property

    ''' <summary>
    ''' Runs the base Update and always reports True.
    ''' </summary>
    Public Function Update() As Boolean Implements ISalWindow.Update

        MyBase.Update()

        Return True

    End Function


    Public Function VisWinGetText() As String Implements ISalWindow.VisWinGetText
        SalTrace.WriteLine("SalQuickGraph", "VisWinGetText", "Method not implemented", TraceLevel.Warning)
        Return String.Empty
    End Function

    Public Function VisWinGetFlags() As Long Implements ISalWindow.VisWinGetFlags
        SalTrace.WriteLine("SalQuickGraph", "VisWinGetFlags", "Method not implemented", TraceLevel.Warning)
    End Function

    Public Function VisWinSetFlags(ByVal WinFlags As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetFlags
        SalTrace.WriteLine("SalQuickGraph", "VisWinSetFlags", "Method not implemented", TraceLevel.Warning)
    End Function

    Public Function VisWinSetStyle(ByVal nStyle As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetStyle
        SalTrace.WriteLine("SalQuickGraph", "VisWinSetStyle", "Method not implemented", TraceLevel.Warning)
    End Function

    Public Function WindowGetProperty(ByVal Name As String, ByRef Value As String) As Boolean Implements ISalWindow.WindowGetProperty
        SalTrace.WriteLine("SalQuickGraph", "WindowGetProperty", "Method not implemented", TraceLevel.Warning)
    End Function

    Public Function CursorSet(ByVal curResource As Object, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSet
        SalTrace.WriteLine("SalQuickGraph", "CursorSet", "Method not implemented", TraceLevel.Warning)
    End Function

    Public Function CursorSet(ByVal curResource As System.Windows.Input.Cursor, ByVal lngType As Long) As Boolean
        SalTrace.WriteLine("SalQuickGraph", "CursorSet", "Method not implemented", TraceLevel.Warning)
    End Function

    Public Function CursorSet(ByVal curResource() As Byte, ByVal lngType As Long) As Boolean
        SalTrace.WriteLine("SalQuickGraph", "CursorSet", "Method not implemented", TraceLevel.Warning)
    End Function

#End Region

End Class

End Namespace
