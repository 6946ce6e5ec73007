' Implements a combo box that turns the emulated WPF mouse, keyboard, focus, text and drag events
' into SAL-style messages, sent through SalWindows.SendMsg. It also provides empty overridable
' handlers named after those messages. Three private flags decide which messages a change
' produces. Mouse or key down sets m_bUserEditing, the Value setters set m_bIndexChangedByCode,
' and m_bChangingText guards text rewrites. A user edit sets m_bEdited, which later gates
' SAM_Validate in OnValidating. Focus messages depend on static state shared with the other
' controls: SalManagedForm.LastControlWithFocus, SalManagedForm.NextControlToGetFocus and
' SalWindows.dragSource. When a mask is set, Text hides it on read and OnTextChanged applies it on
' write.
Imports System.ComponentModel
Imports System.Windows.Forms

Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation

Namespace Windows

Partial Public Class SalComboBox
    Inherits Wpf.Emulation.ComboBox
    Implements ISalList, ISalField, IMessageable, Elmerio.TD.Runtime.SalSystem.IVarLookupFieldString, ISalDragDrop
#Region "Variables and properties"
    ''' <summary>
    ''' Set when a user edit raises SAM_AnyEdit. OnValidating sends SAM_Validate only while this is
    ''' True, and clears it only when the handler returns 2.
    ''' </summary>
    Private m_bEdited As Boolean
    ''' <summary>
    ''' True only while the Value or NullableValue setter runs. It stops SAM_Click and SAM_AnyEdit
    ''' from firing for changes made by code.
    ''' </summary>
    Private m_bIndexChangedByCode As Boolean
    ''' <summary>
    ''' Set by mouse down and key down. Cleared by key up, lost focus and a user selection change.
    ''' OnTextChanged counts a text change as an edit only while this is True.
    ''' </summary>
    Private m_bUserEditing As Boolean
    ''' <summary>
    ''' The last masked text OnTextChanged wrote back. If a new masking result equals it, the typed
    ''' character was rejected.
    ''' </summary>
    Protected m_strExistingText As String
    ''' <summary>
    ''' Re-entrance guard. While True, OnTextChanged returns at once and the Text setter skips
    ''' DropDownList prefix matching.
    ''' </summary>
    Protected m_bChangingText As Boolean
    ''' <summary>
    ''' Empty means no masking in Text, StrippedText, OnTextChanged and OnSelectionChangeCommitted.
    ''' </summary>
    Protected m_strMask As String
    Protected m_FieldKeepMask As Boolean
    Protected m_Country As SalFormat.Country
    Private m_AltRoot As ISalWindow

    ''' <summary>
    ''' Sets the window a class instance of the program stands for; see ParentForm.
    ''' </summary>
    Protected Sub SetAltRoot(ByVal newRoot As ISalWindow)
        m_AltRoot = newRoot
    End Sub

    Private m_strStatusText As String
    ''' <summary>
    ''' Index of the list item OnSelectionChangeCommitted last displayed with the mask applied, or
    ''' -1 when none is tracked.
    ''' </summary>
    Private m_lastSelectedIndex As Integer

#End Region
    Public Overrides Sub OnDragOver(ByVal arg As Elmerio.TD.Runtime.Wpf.Emulation.DragEventArgs)
        MyBase.OnDragOver(arg)

        ' Read before the drag state is initialised; it is passed to both SAM messages below as
        ' the drag partner.
        Dim windowSource As ISalWindow = SalWindows.GetDragSource()

        SalWindows.InitializeDragAction(arg, True)
        SalWindows.SetDropSite(Me, arg.X, arg.Y)

        ' Data in the "FileDrop" format gets no SAM_DragMove or SAM_DragNotify. Other drags notify
        ' this control and send the source SAM_DragNotify with SAM_DragMove as lParam.
        If (Not arg.Data.GetDataPresent("FileDrop")) Then
            SalWindows.SendMsg(Me, SalWindows.SAM_DragMove, windowSource, Nothing)
            SalWindows.SendMsg(windowSource, SalWindows.SAM_DragNotify, Me, SalWindows.SAM_DragMove)
        End If
        ' When drag and drop is disabled globally, the effect is forced to None so the drop is
        ' refused here.
        If (Not SalWindows.GetDragDropEnabled) Then
            arg.Effect = System.Windows.DragDropEffects.None
        End If
    End Sub
    Public Overrides Sub OnDragStart(ByVal arg As Elmerio.TD.Runtime.Wpf.Emulation.DragEventArgs)
        MyBase.OnDragStart(arg)
        ' Only the first drag start registers a source and sends SAM_DragStart. A start while a
        ' source is already set is ignored until OnMouseUp clears it.
        If SalWindows.dragSource Is Nothing Then
            SalWindows.SetDragSource(Me, arg.X, arg.Y)
            SalWindows.SendMsg(Me, SalWindows.SAM_DragStart, arg.X, arg.Y)
        End If
    End Sub

    Public Overrides Sub OnQueryContinueDrag(ByVal arg As Elmerio.TD.Runtime.Wpf.Emulation.QueryContinueDragEventArgs)
        MyBase.OnQueryContinueDrag(arg)
        ' Ends the drag loop as soon as SalWindows reports the drag was stopped.
        If SalWindows.GetDragDropStopped Then
            arg.Action = System.Windows.DragAction.Cancel
        End If
    End Sub

    Public Overrides Sub OnMouseMove(ByVal e As Elmerio.TD.Runtime.Wpf.Emulation.MouseEventArgs)
        MyBase.OnMouseMove(e)
        ' X and Y are packed into lParam with VisNumberMakeLong; wParam is zero.
        SalWindows.SendMsg(Me, SalWindows.WM_MOUSEMOVE, SalMsgParam.Zero, Elmerio.TD.Runtime.SalSystem.SalNumber.VisNumberMakeLong(e.X, e.Y))
    End Sub

    Public Overrides Sub OnMouseUp(ByVal e As Elmerio.TD.Runtime.Wpf.Emulation.MouseEventArgs)
        MyBase.OnMouseUp(e)
        ' Any button release ends a pending drag and stops the auto-drag timer started in
        ' OnMouseDown.
        SalWindows.dragSource = Nothing
        SalWindows.ClearAutoDragTimer()

        If e.Button = Wpf.Emulation.MouseButtons.Left Then
            ' Only single clicks send a button-up message; double clicks are reported by
            ' OnDoubleClick.
            If e.Clicks = 1 Then
                SalWindows.SendMsg(Me, SalWindows.WM_LBUTTONUP, SalWindows.GetMouseButtonUpMessageWParam(e), Elmerio.TD.Runtime.SalSystem.SalNumber.VisNumberMakeLong(e.X, e.Y))
            End If
        ElseIf e.Button = Wpf.Emulation.MouseButtons.Right Then
            If e.Clicks = 1 Then
                ' A right button release becomes SAM_ContextMenu, with raw X and Y as the
                ' parameters.
                SalWindows.SendMsg(Me, SalWindows.SAM_ContextMenu, e.X, e.Y)
            End If
        End If
    End Sub

    Public Overrides Sub OnMouseDown(ByVal e As Elmerio.TD.Runtime.Wpf.Emulation.MouseEventArgs)
        MyBase.OnMouseDown(e)
        If e.Button = Wpf.Emulation.MouseButtons.Left Then
            If e.Clicks = 1 Then
                SalWindows.SendMsg(Me, SalWindows.WM_LBUTTONDOWN, SalWindows.GetMouseButtonDownMessageWParam(e), Elmerio.TD.Runtime.SalSystem.SalNumber.VisNumberMakeLong(e.X, e.Y))
            End If

            ' we don't want a drag started in a Combo box if the mouse has clicked someplace 
            ' other than a list box of a combo box
            If Me.Editable AndAlso Wpf.Emulation.Form.HasAncestorOfType(e.OriginalSource, GetType(System.Windows.Controls.Primitives.ButtonBase)) Then
                ' Returning here for a click inside the drop-down button also skips setting
                ' m_bUserEditing at the end of this method.
                Return
            End If

            ' Auto drag needs an editable style (not DropDownList) and a SAM_CanAutoStart handler
            ' whose result converts to True.
            If Me.DropDownStyle <> Wpf.Emulation.ComboBoxStyle.DropDownList AndAlso SalMsgUtils.ToBool(SalWindows.SendMsg(Me, SalWindows.SAM_CanAutoStart, e.X, e.Y)) Then
                SalWindows.StartAutoDragTimer(Me)
            End If

        ElseIf e.Button = Wpf.Emulation.MouseButtons.Right Then
            If e.Clicks = 1 Then
                SalWindows.SendMsg(Me, SalWindows.WM_RBUTTONDOWN, SalWindows.GetMouseButtonDownMessageWParam(e), Elmerio.TD.Runtime.SalSystem.SalNumber.VisNumberMakeLong(e.X, e.Y))
            End If
        End If

        'to indicate mouse or keyboard will result in edit
        m_bUserEditing = True
    End Sub

    ''' <summary>
    ''' Records this control as the next focus owner. The control that loses focus passes it as
    ''' wParam of SAM_KillFocus and SAM_Validate.
    ''' </summary>
    Public Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        'change focus to this Control
        SalManagedForm.NextControlToGetFocus = Me
    End Sub

    Public Overrides Sub OnKeyUp(ByVal e As Elmerio.TD.Runtime.Wpf.Emulation.KeyEventArgs)
        MyBase.OnKeyUp(e)
        ' The key code goes in wParam. Clearing the flag after key up means later text changes by
        ' code do not count as edits.
        SalWindows.SendMsg(Me, SalWindows.WM_KEYUP, CLng(e.KeyValue), Elmerio.TD.Runtime.SalSystem.SalMsgParam.Zero)
        m_bUserEditing = False
    End Sub

    Public Overrides Sub OnKeyDown(ByVal e As Elmerio.TD.Runtime.Wpf.Emulation.KeyEventArgs)
        MyBase.OnKeyDown(e)

        'handle key down message
        Try
            ' A failing handler is traced and swallowed. m_bUserEditing then stays unchanged,
            ' because the assignment follows SendMsg.
            SalWindows.SendMsg(Me, SalWindows.WM_KEYDOWN, CLng(e.KeyValue), Elmerio.TD.Runtime.SalSystem.SalMsgParam.Zero)

            'to indicate mouse or keyboard will result in edit
            m_bUserEditing = True
        Catch Ex As Exception
            SalTrace.WriteLine("SalComboBox", "OnKeyDown", "Exception occured: " & Ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
    End Sub

    Public Overrides Sub OnKeyPress(ByVal e As Elmerio.TD.Runtime.Wpf.Emulation.KeyEventArgs)
        MyBase.OnKeyPress(e)
        Dim result As Object
        ' The character code is sent as wParam of WM_CHAR.
        result = SalWindows.SendMsg(Me, SalWindows.WM_CHAR, CLng(Asc(e.KeyChar)), Elmerio.TD.Runtime.SalSystem.SalMsgParam.Zero)

        'Handle any special business here....
        If (result IsNot Nothing) Then
            ' Any Boolean or numeric handler result marks the key handled, including False and 0.
            ' A Nothing result or any other type leaves it to the default processing.
            If TypeOf result Is Boolean Then
                e.Handled = True
            ElseIf IsNumeric(result) Then
                e.Handled = True
            End If
        End If
    End Sub

    Public Overrides Sub OnDoubleClick(ByVal e As EventArgs)
        MyBase.OnDoubleClick(e)

        ' Raise the event handlers
        SalWindows.SendMsg(Me, SalWindows.SAM_DoubleClick)
        ' SAM_DoubleClick is sent first, then WM_LBUTTONDBLCLK with zero parameters.
        SalWindows.SendMsg(Me, SalWindows.WM_LBUTTONDBLCLK, SalMsgParam.Zero, SalMsgParam.Zero)
    End Sub

    Protected NotOverridable Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
        MyBase.OnSelectedIndexChanged(e)
        ' Only user selection changes raise SAM_Click. Clearing m_bUserEditing afterwards stops
        ' later text changes from counting as edits until the next mouse or key down.
        If Not m_bIndexChangedByCode Then
            SalWindows.SendMsg(Me, SalWindows.SAM_Click)
            m_bUserEditing = False
        End If
    End Sub

    Public Overrides Sub OnGotFocus(ByVal e As EventArgs)
        MyBase.OnGotFocus(e)

        'apply field instruction if field instruction is not empty
        If (m_strStatusText <> "") Then StatusSetText(m_strStatusText)

        'assign last control to new one.
        'do the reverse validation.
        If (SalManagedForm.LastControlWithFocus Is Nothing) Then
            ' wParam is the control that had focus before (from its own OnLostFocus), or zero when
            ' none is recorded.
            SalWindows.SendMsg(Me, SalWindows.SAM_SetFocus, SalMsgParam.Zero, SalMsgParam.Zero)
        Else
            SalWindows.SendMsg(Me, SalWindows.SAM_SetFocus, SalManagedForm.LastControlWithFocus, SalMsgParam.Zero)
        End If

    End Sub

    ''' <summary>
    ''' Clears the status bar only if this control set a status text. SAM_KillFocus carries the
    ''' control receiving focus. That is NextControlToGetFocus while focus still reports this
    ''' control, otherwise the current focus window or zero. Last, this control is recorded as
    ''' LastControlWithFocus for the next control's OnGotFocus.
    ''' </summary>
    Public Overrides Sub OnLostFocus(ByVal e As EventArgs)
        MyBase.OnLostFocus(e)

        'apply field instruction if field instruction is not empty
        If (m_strStatusText <> "") Then StatusSetText("")

        'check for reverse validation
        If (SalWindows.GetFocus Is Me) Then
            ' VALIDATION DOES NOT OCCUR (MSG_ON_KILL_FOCUS SENT), WHEN SETFOCUS METHOD CALLED
            ' BUT, CAN rely on the NextControlToGetFocus being non-NULL
            If SalManagedForm.NextControlToGetFocus Is Nothing Then
                SalWindows.SendMsg(Me, SalWindows.SAM_KillFocus, SalManagedForm.NextControlToGetFocus, SalMsgParam.Zero)
            Else
                SalWindows.SendMsg(Me, SalWindows.SAM_KillFocus, SalManagedForm.NextControlToGetFocus, SalMsgParam.Zero)
            End If
        Else
            If (SalWindows.GetFocus Is Nothing) Then
                SalWindows.SendMsg(Me, SalWindows.SAM_KillFocus, SalMsgParam.Zero, SalMsgParam.Zero)
            Else
                SalWindows.SendMsg(Me, SalWindows.SAM_KillFocus, SalWindows.GetFocus, SalMsgParam.Zero)
            End If
        End If

        'assign last control with focus
        SalManagedForm.LastControlWithFocus = Me
        m_bUserEditing = False
    End Sub

    Public Overrides Sub OnTextChanged(ByVal e As EventArgs)
        Dim strText As String
        MyBase.OnTextChanged(e)
        ' Setting Me.Text below raises TextChanged again; this return stops that nested call from
        ' masking twice.
        If (m_bChangingText) Then Return

        'Added to support mask
        If (m_strMask <> String.Empty) Then
            strText = Text
            ' ApplyMask rewrites strText in place. The text is replaced only when it reports
            ' success.
            If (SalFormat.ApplyMask(strText, m_strMask)) Then
                'Check for Beep, User Typed in an invalid character
                If (strText = m_strExistingText) Then Beep()
                m_bChangingText = True
                Me.Text = strText
                m_bChangingText = False
                ' Places the caret after the masked text so typing continues at the end.
                Me.SelectionStart = Len(strText)
                m_strExistingText = strText
            End If
        End If

        ' SAM_AnyEdit fires only in DropDown style, never in Simple or DropDownList, and only
        ' during user input, not code changes.
        If (m_bUserEditing AndAlso Not m_bIndexChangedByCode AndAlso Me.DropDownStyle = Wpf.Emulation.ComboBoxStyle.DropDown) Then
            m_bEdited = True
            SalWindows.SendMsg(Me, SalWindows.SAM_AnyEdit)
        End If
    End Sub

    ''' <summary>
    ''' Runs only after a user edit. The SAM_Validate result decides the outcome. 3 cancels
    ''' validation: no SAM_FieldEdit is sent and m_bEdited stays True. 2 clears m_bEdited, then
    ''' sends SAM_FieldEdit. Anything else sends SAM_FieldEdit but keeps m_bEdited set, so the next
    ''' validation asks again.
    ''' </summary>
    Public Overrides Sub OnValidating(ByVal e As CancelEventArgs)
        Dim wResult As Long
        Dim winMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs = New Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs(0, 0, 0)

        MyBase.OnValidating(e)
        If (m_bEdited) Then
            'check for reverse validation
            If (SalWindows.GetFocus Is Me) Then
                ' VALIDATION DOES NOT OCCUR (MSG_ON_KILL_FOCUS SENT), WHEN SETFOCUS METHOD CALLED
                ' BUT, CAN rely on the NextControlToGetFocus being non-NULL
                If SalManagedForm.NextControlToGetFocus Is Nothing Then
                    ' CLng turns a Nothing result into 0, which takes the SAM_FieldEdit branch
                    ' below.
                    wResult = CLng(SalWindows.SendMsg(Me, SalWindows.SAM_Validate, SalMsgParam.Zero, SalMsgParam.Zero))
                Else
                    wResult = CLng(SalWindows.SendMsg(Me, SalWindows.SAM_Validate, SalManagedForm.NextControlToGetFocus, SalMsgParam.Zero))
                End If
            Else
                If (SalWindows.GetFocus Is Nothing) Then
                    wResult = CLng(SalWindows.SendMsg(Me, SalWindows.SAM_Validate, SalMsgParam.Zero, SalMsgParam.Zero))
                Else
                    wResult = CLng(SalWindows.SendMsg(Me, SalWindows.SAM_Validate, SalWindows.GetFocus, SalMsgParam.Zero))
                End If
            End If

            'assign last control with focus
            SalManagedForm.LastControlWithFocus = Me

            If wResult = 3L Then
                e.Cancel = True
            ElseIf wResult = 2L Then
                m_bEdited = False
                SalWindows.SendMsg(Me, SalWindows.SAM_FieldEdit)
            Else
                SalWindows.SendMsg(Me, SalWindows.SAM_FieldEdit)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports the list opening as SAM_DropDown. NotOverridable stops derived classes from
    ''' replacing this.
    ''' </summary>
    Protected NotOverridable Overrides Sub OnDropDown(ByVal e As EventArgs)
        MyBase.OnDropDown(e)
        SalWindows.SendMsg(Me, SalWindows.SAM_DropDown)
    End Sub

    ''' <summary>
    ''' Keeps only the selected list item in masked form. For example, with item 0 masked and index
    ''' 2 selected, item 0 is stripped, item 2 is masked, and m_lastSelectedIndex becomes 2.
    ''' </summary>
    Protected Overrides Sub OnSelectionChangeCommitted(ByVal e As EventArgs)
        Try
            If (m_strMask <> String.Empty) Then

                ' Strip the mask off the selected index before committing
                If m_lastSelectedIndex <> -1 Then
                    Dim oldItem As String = Me.Items(m_lastSelectedIndex).ToString()
                    SalFormat.StripMask(oldItem, m_strMask)
                    Me.Items(m_lastSelectedIndex) = oldItem
                End If

                m_lastSelectedIndex = Me.SelectedIndex

                ' Now apply the mask
                If m_lastSelectedIndex <> -1 Then
                    Dim newItem As String = Me.Items(m_lastSelectedIndex).ToString()
                    SalFormat.ApplyMask(newItem, m_strMask)
                    ' Replacing an item can change the displayed text. The guard stops
                    ' OnTextChanged from masking it again and stops the Text setter from prefix
                    ' matching.
                    m_bChangingText = True
                    Me.Items(m_lastSelectedIndex) = newItem
                    m_bChangingText = False
                End If
            End If
        Catch ex As Exception
            SalTrace.WriteLine("SalList", "OnSelectionChangeCommitted", "Exception occured: " & ex.Message, Diagnostics.TraceLevel.Error)
            'In case of Exception leave without clearing the text explicitly.
            m_lastSelectedIndex = -1
            m_bChangingText = False
        End Try
    End Sub

#Region "IVarLookupControl, IMessagableWindow"

    ''' <summary>
    ''' Empty overridable handlers named after the SAM and WM messages. Derived classes override the
    ''' ones they need; the default does nothing.
    ''' </summary>
    Protected Overridable Sub OnClicked(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDoubleClicked(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnSetFocus(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnKillFocus(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnAnyEdit(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFieldEdit(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnValidate(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDroppingDown(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDropFiles(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCreate(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDestroy(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnTimer(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnContextMenuClick(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMChar(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMLButtonUp(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMLButtonDown(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMRButtonDown(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMLButtonDblClk(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMKeyUp(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMKeyDown(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        'OnWMKeyDown as exist in OnKeyDown
    End Sub

    Protected Overridable Sub OnWMMouseMove(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        'OnWMMouseMove as exist in OnMouseMove
    End Sub

    Protected Overridable Sub OnWMCut(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMClear(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMPaste(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportStart(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportFetchInit(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportFetchNext(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportFinish(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportNotify(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnActivateForm(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnColumnSelectClick(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCloseForm(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCreateComplete(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFetchRowDone(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnHelp(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowSetContext(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragDropped(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragCanAutoStart(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' Overloads the drag-event OnDragStart above. This one takes message arguments instead of drag
    ''' event arguments.
    ''' </summary>
    Protected Overridable Overloads Sub OnDragStart(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragEnd(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragEnter(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragNotify(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragExit(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragMove(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

#End Region

#Region " Properties "
    Public Property AutoFill() As Boolean
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
            ' Turning AutoFill on enables the WPF text search, which selects items as the user
            ' types their leading characters.
            Me.IsTextSearchEnabled = Value
        End Set
    End Property

    Private m_StringType As Wpf.Emulation.StringType
    Public Property StringType() As Wpf.Emulation.StringType
        Get
            Return m_StringType
        End Get
        Set(ByVal value As Wpf.Emulation.StringType)
            m_StringType = value
        End Set
    End Property

    Private m_VerticalScroll As Boolean
    Public Property VerticalScroll() As Boolean
        Get
            Return m_VerticalScroll
        End Get
        Set(ByVal value As Boolean)
            m_VerticalScroll = value
        End Set
    End Property

    ''' <summary>
    ''' Derives the style from two flags. AlwaysShowList gives Simple. Otherwise Editable gives
    ''' DropDown, and anything else gives DropDownList. Example: Editable True and AlwaysShowList
    ''' False gives DropDown. Both setters call this, so the style follows whichever flag changed
    ''' last.
    ''' </summary>
    Private Sub SetDropDownStyle()
        If m_AlwaysShowList Then
            Me.DropDownStyle = Wpf.Emulation.ComboBoxStyle.Simple
        Else
            If Me.Editable Then
                Me.DropDownStyle = Wpf.Emulation.ComboBoxStyle.DropDown
            Else
                Me.DropDownStyle = Wpf.Emulation.ComboBoxStyle.DropDownList
            End If
        End If
    End Sub

    Private m_AlwaysShowList As Boolean
    Public Property AlwaysShowList() As Boolean
        Get
            Return m_AlwaysShowList
        End Get
        Set(ByVal value As Boolean)
            m_AlwaysShowList = value
            SetDropDownStyle()
        End Set
    End Property

    Protected ReadOnly Property StrippedText() As String
        Get
            ' With no mask, or when the mask is not kept in the text, the Text getter already
            ' returns unmasked text.
            If m_strMask = String.Empty OrElse Not (SalFormat.KeepMask OrElse KeepMaskLocal) Then
                Return Me.Text
            End If

            Dim strText As String = MyBase.Text
            ' StripMask edits strText in place. If it fails, the raw base text is returned
            ' unchanged.
            If SalFormat.StripMask(strText, m_strMask) Then
                Return strText
            End If

            Return MyBase.Text
        End Get
    End Property

    Private m_Editable As Boolean
    Public Property Editable() As Boolean
        Get
            Return m_Editable
        End Get
        Set(ByVal value As Boolean)
            m_Editable = value
            SetDropDownStyle()
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Overrides Property Text() As String
        Get
            ' The mask stays visible in Text only when there is no mask or a global or local
            ' keep-mask setting is on. Otherwise the stripped text is returned, or the raw text if
            ' stripping fails.
            If (m_strMask = "" OrElse SalFormat.KeepMask OrElse KeepMaskLocal) Then
                Return MyBase.Text
            Else
                Dim sText As String = MyBase.Text
                If (SalFormat.StripMask(sText, m_strMask)) Then Return sText
                Return MyBase.Text
            End If
        End Get
        Set(ByVal Value As String)
            Try
                If MyBase.MaxLength > 0 Then
                    ' Text longer than a positive MaxLength is cut to that length before use.
                    Value = Strings.Left(Value, MyBase.MaxLength)
                End If

                ' In DropDownList style, a non-empty value selects the first item whose text
                ' starts with it, ignoring case. For example, items "Apple" and "Apricot" with
                ' value "ap" give "Apple". If nothing matches, the text is left as it was.
                If (Not m_bChangingText AndAlso Value <> String.Empty AndAlso Me.DropDownStyle = Wpf.Emulation.ComboBoxStyle.DropDownList) Then
                    For index As Integer = 0 To Me.Items.Count - 1
                        ' VisComboRecord items are compared by their Text and plain strings
                        ' directly; items of other types are skipped.
                        If TypeOf Me.Items(index) Is VisComboRecord Then
                            If CType(Me.Items(index), VisComboRecord).Text.ToLower().StartsWith(Value.ToLower()) Then
                                MyBase.Text = CType(Me.Items(index), VisComboRecord).Text
                                Exit For
                            End If
                        ElseIf TypeOf Me.Items(index) Is String Then
                            If (CStr(Me.Items(index))).ToLower().StartsWith(Value.ToLower) Then
                                MyBase.Text = CStr(Me.Items(index))
                                Exit For
                            End If
                        End If
                    Next
                Else
                    MyBase.Text = Value
                End If

            Catch ex As Exception
                ' Failures are traced and swallowed, leaving the base text as it was before the
                ' call.
                SalTrace.WriteLine("SalComboBox", "Text", "Exception occured: " & ex.Message, Diagnostics.TraceLevel.Error)
            End Try
        End Set
    End Property

    <Browsable(False)> _
    Public Property KeepMaskLocal() As Boolean
        Get
            Return m_FieldKeepMask
        End Get
        Set(ByVal Value As Boolean)
            ' Local counterpart of SalFormat.KeepMask. Either one set keeps the mask in the text
            ' Text returns.
            m_FieldKeepMask = Value
        End Set
    End Property

    Public Property Country() As SalFormat.Country
        Get
            Return m_Country
        End Get
        Set(ByVal value As SalFormat.Country)
            m_Country = value
        End Set
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Value() As String
        Get
            Return Me.Text
        End Get
        Set(ByVal Value As String)
            ' The flag is set for the whole assignment so code changes send neither SAM_Click nor
            ' SAM_AnyEdit.
            m_bIndexChangedByCode = True
            If Value = String.Empty AndAlso Me.DropDownStyle = Wpf.Emulation.ComboBoxStyle.DropDownList Then
                ' An empty value in DropDownList style clears the selection, since there is no
                ' item to match.
                Me.SelectedIndex = -1
            Else
                Me.Text = Value
            End If
            m_bIndexChangedByCode = False
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property NullableValue() As String
        Get
            Return Me.Text
        End Get
        Set(ByVal Value As String)
            ' Unlike Value, an empty string always goes through the Text setter, which assigns it
            ' directly.
            m_bIndexChangedByCode = True
            Me.Text = Value
            m_bIndexChangedByCode = False
        End Set
    End Property
#End Region

End Class

End Namespace
