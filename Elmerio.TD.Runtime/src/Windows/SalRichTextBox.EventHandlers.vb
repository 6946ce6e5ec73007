' Extends an emulated rich text box so that it sends window messages and handles input masks. The
' Text setter raises a flag that lets OnTextChanged tell typed changes from changes made in code.
' Typed changes send the modified and any-edit messages and mark the control as edited, and both
' kinds of change reapply the mask and keep the caret in place. On validation, an edited control
' sends SAM_Validate to itself along with the control that is receiving focus, and the reply
' decides whether leaving is cancelled, a field-edit message follows, or ValidateField decides.
' Reading Text removes the mask unless it is kept, and variables are looked up by name through
' reflection helpers and the parent chain.
Option Explicit On
Option Strict On
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Wpf.Common
Imports System.ComponentModel

Namespace Windows

    Partial Public Class SalRichTextBox
        Inherits Elmerio.TD.Runtime.Wpf.Emulation.RichTextBox
#Region " Member Varaibles"
        ''' <summary>
        ''' Set by a typed change and cleared by a programmatic change made outside formatting, or
        ''' by a validate reply of 2. Only while it is True does OnValidating send SAM_Validate and
        ''' a field-edit message.
        ''' </summary>
        Private m_bEdited As Boolean
        Private m_bProgramChangingText As Boolean 'Used to detect whether text change came from a programmed action
        ''' <summary>
        ''' While True, a programmatic text change seen in OnTextChanged leaves m_bEdited unchanged
        ''' instead of clearing it, so reformatting a date during validation does not erase the
        ''' user's edit.
        ''' </summary>
        Private m_bFormatting As Boolean
        ''' <summary>
        ''' The last text produced by applying the mask. A new masked result that equals it after a
        ''' typed change means the keystroke had no effect, which triggers the beep.
        ''' </summary>
        Protected m_strExistingText As String
        ''' <summary>
        ''' Re-entry guard around writing the masked text back. The nested OnTextChanged caused by
        ''' that write runs the base handler and then returns before any edit or mask logic.
        ''' </summary>
        Protected m_bChangingText As Boolean
        ''' <summary>
        ''' An empty string turns off all mask handling here: no caret tracking, no ApplyMask, and
        ''' Text and StrippedText return the base text.
        ''' </summary>
        Protected m_strMask As String
        Protected m_lastKeyCode As Elmerio.TD.Runtime.Wpf.Emulation.Keys
        ''' <summary>
        ''' A value signifying whether or not validation was cancelled after focus is lost.
        ''' </summary>
        ''' <remarks>We can't simply set the Cancel property of the event args when validating, as this marks the control as invalid in CommonControls's AutoValidateContainer.</remarks>
        Private m_bValidationCancelled As Boolean
        ''' <summary>
        ''' A value signifying whether or not the user ever edited any of the data in the text box after it opened.
        ''' </summary>
        ''' <remarks>We need this value because somehow, even after the user didn't edit anything, the Modified property returns true
        ''' even when nothing was edited. We do something special with modified text boxes.</remarks>
        Private m_modified As Boolean
#End Region

        ''' <summary>
        ''' The order matters here. The modified check, the base handler and the re-entry exit come
        ''' first, then the caret position is captured, the edited state is updated, FormatChange
        ''' runs, and the mask is applied last.
        ''' </summary>
        Public NotOverridable Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
            Dim bAtEnd As Boolean = False
            Dim nSelStart As Integer
            Dim str As String

            ' Fires on user text changes only, so message 8281 goes out once until m_modified is
            ' cleared again.
            If Not m_modified AndAlso Not m_bProgramChangingText Then
                m_modified = True
                SalWindows.SendMsg(Me, SalWindows.SAM_RTFFileModified)
            End If

            ' The base handler still runs for the nested change caused by the mask write-back;
            ' only the logic below is skipped for it.
            MyBase.OnTextChanged(e)
            If m_bChangingText Then Exit Sub

            ' The caret is captured before the text is rewritten, because assigning Text can move
            ' it. A caret at or past the end is remembered only as "at end", so it can follow text
            ' that the mask lengthens.
            If m_strMask <> System.String.Empty Then
                If Me.SelectionStart >= Me.Text.Length Then
                    bAtEnd = True
                Else
                    nSelStart = Me.SelectionStart
                End If
            End If

            ' A programmatic change clears m_bEdited unless it happens during formatting.
            ' Assigning Text in code therefore resets the edited state, so a later validation
            ' skips SAM_Validate.
            If Not m_bProgramChangingText Then
                m_bEdited = True
                SalWindows.SendMsg(Me, SalWindows.SAM_AnyEdit)
            ElseIf Not m_bFormatting Then
                m_bEdited = False
            End If

            FormatChange()

            If m_strMask <> System.String.Empty Then
                str = Me.Text
                ' The masked result in str is used only when ApplyMask returns True; otherwise the
                ' text is left exactly as typed.
                If SalFormat.ApplyMask(str, m_strMask) Then
                    If str = m_strExistingText AndAlso Not m_bProgramChangingText Then Beep()
                    ' The write goes through the Text setter, so the nested OnTextChanged sees
                    ' m_bProgramChangingText set and does not mark the control modified. It also
                    ' sees m_bChangingText and returns early.
                    m_bChangingText = True
                    Me.Text = str
                    m_bChangingText = False
                    ' Example: the text had length 5 with the caret at 5, and the mask turns it
                    ' into 7 characters, so the caret moves to 7. With the caret at 2 before the
                    ' change, it is put back at 2.
                    If bAtEnd Then
                        If str.Length > Me.SelectionStart Then Me.SelectionStart = str.Length
                    Else
                        If nSelStart > -1 Then Me.SelectionStart = nSelStart
                    End If
                    m_strExistingText = str
                End If
            End If
        End Sub

        Public Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
            Dim nMsgResult As Long
            Dim args As New Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs(0, 0, 0)
            MyBase.OnValidating(e)

            ' Only an edited control takes part in the SAM_Validate exchange. An unedited one just
            ' runs ValidateField below, and its result is ignored.
            If m_bEdited Then
                Try
                    ' The first reformat of a date/time value runs before the message, and any
                    ' failure here is swallowed. The same conversion is repeated after the reply,
                    ' where a failure does raise an alert.
                    If DataType = SalWindows.DT_DateTime Then
                        If Me.Text <> "" Then
                            m_bFormatting = True
                            'If the incorrect mask is in Design Mode, swallow the error.
                            FormatData(CDate(Me.Text))
                            m_bFormatting = False
                        End If
                    End If
                Catch ex As Exception
                    m_bFormatting = False
                End Try
                ' The wParam of SAM_Validate is the control that focus is moving to. If this
                ' control still holds focus, that is the form's pending next control; otherwise it
                ' is whatever control holds focus now. Zero is sent when there is none.
                If SalWindows.GetFocus Is Me Then
                    If SalManagedForm.NextControlToGetFocus Is Nothing Then
                        nMsgResult = CLng(SalWindows.SendMsg(Me, SalWindows.SAM_Validate, SalSystem.SalMsgParam.Zero, SalSystem.SalMsgParam.Zero))
                    Else
                        nMsgResult = CLng(SalWindows.SendMsg(Me, SalWindows.SAM_Validate, SalManagedForm.NextControlToGetFocus, SalSystem.SalMsgParam.Zero))
                    End If
                Else
                    If SalWindows.GetFocus Is Nothing Then
                        nMsgResult = CLng(SalWindows.SendMsg(Me, SalWindows.SAM_Validate, SalSystem.SalMsgParam.Zero, SalSystem.SalMsgParam.Zero))
                    Else
                        nMsgResult = CLng(SalWindows.SendMsg(Me, SalWindows.SAM_Validate, SalWindows.GetFocus, SalSystem.SalMsgParam.Zero))
                    End If
                End If

                ' Recorded whatever the reply is, before any cancellation below.
                SalManagedForm.LastControlWithFocus = Me

                Try
                    ' A reply of 3 skips the reformat, because leaving the field is cancelled
                    ' anyway.
                    If nMsgResult <> 3 Then
                        If DataType = SalWindows.DT_DateTime Then
                            If Me.Text <> "" Then
                                m_bFormatting = True
                                FormatData(CDate(Me.Text))
                                m_bFormatting = False
                            End If
                        End If
                    End If
                Catch ex As Exception
                    m_bFormatting = False
                    Utils.Alert("Invalid Date/Time Format.", "")
                    e.Cancel = True
                    m_bValidationCancelled = True
                    Exit Sub
                End Try

                ' The reply is handled as follows: 3 cancels leaving the field; 2 clears the
                ' edited flag and sends the field-edit message; 0 hands the decision to
                ' ValidateField, which either cancels or sends the field-edit message; any other
                ' value sends the field-edit message alone.
                If nMsgResult = 3 Then
                    e.Cancel = True
                    m_bValidationCancelled = True
                ElseIf nMsgResult = 2 Then
                    m_bEdited = False
                    SalWindows.SendMsg(Me, SalWindows.SAM_FieldEdit)
                ElseIf nMsgResult = 0 Then
                    If Not ValidateField(1L) Then
                        e.Cancel = True
                        m_bValidationCancelled = True
                    Else
                        SalWindows.SendMsg(Me, SalWindows.SAM_FieldEdit)
                    End If
                Else
                    SalWindows.SendMsg(Me, SalWindows.SAM_FieldEdit)
                End If
            Else
                ValidateField(1L)
            End If
        End Sub

#Region " Empty Event Handlers "
        'Implement empty methods. Classes that inherit from this can override them to provide their own functionality.
        Protected Overridable Overloads Sub OnRTFFileExists(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        ''' <summary>
        ''' Each handler in this region takes the message arguments and does nothing, so a derived
        ''' class overrides only the messages it needs.
        ''' </summary>
        Protected Overridable Overloads Sub OnRTFFileModified(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnSetFocus(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnKillFocus(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnAnyEdit(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnFieldEdit(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnValidate(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnCreate(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overloads Overridable Sub OnDestroy(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnTimer(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnContextMenuClick(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnWMChar(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnWMKeyDown(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnWMKeyUp(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnWMLButtonDown(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnWMRButtonDown(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnWMLButtonDblClk(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnWMMouseMove(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnWMKillFocus(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnWMLButtonUp(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnWMCut(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnWMClear(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnWMPaste(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnReportStart(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnReportFetchInit(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnReportFetchNext(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnReportFinish(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnReportNotify(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnAppExit(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnAppStartup(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnCaptionDoubleClick(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnClicked(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnCloseForm(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnColumnSelectClick(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnCornerClick(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnCornerDoubleClick(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnCountRows(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnDoubleClicked(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnDroppingDown(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnDropFiles(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnEndCellTab(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnFetchDone(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnFetchRow(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnHelp(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnPrint(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnRowHeaderClick(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnRowHeaderDoubleClick(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnRowValidate(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnScrollBar(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnSqlError(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnActivateForm(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnCreateComplete(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnFetchRowDone(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnDragDropped(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnDragCanAutoStart(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnDragStart1(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnRowSetContext(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnDragEnd(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnDragEnter(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnDragNotify(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnDragExit(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
        Protected Overridable Overloads Sub OnDragMove(ByVal WindowsMsgArgs As SalSystem.WindowsMsgEventArgs)
        End Sub
#End Region

#Region "Accessors"
        ''' <summary>
        ''' Unlike Text, this strips the mask whether or not it is kept in the text, either globally or
        ''' for this control. The date type is not checked here.
        ''' </summary>
        Protected ReadOnly Property StrippedText As String
            Get
                ' With no mask, the base text has no mask characters to strip.
                If m_strMask = "" Then
                    ' Unlike the Text getter, this also strips the mask when the mask is kept or
                    ' the data type is date/time.
                    Return MyBase.Text
                Else
                    Dim str As String = MyBase.Text
                    ' If StripMask reports failure, the raw base text is returned, mask characters
                    ' included, rather than a partly stripped value.
                    If SalFormat.StripMask(str, m_strMask) Then
                        Return str
                    Else
                        Return MyBase.Text
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Hidden from the designer and the property grid, so the designer does not persist the
        ''' masked value.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public Overrides Property Text() As String
            Get
                'Return the stripped or masked text based on data type
                If m_strMask = "" OrElse SalFormat.KeepMask OrElse KeepMaskLocal OrElse DataType = SalWindows.DT_DateTime Then
                    Return MyBase.Text
                Else
                    Dim str As String = MyBase.Text
                    If SalFormat.StripMask(str, m_strMask) Then
                        Return str
                    Else
                        Return MyBase.Text
                    End If
                End If
            End Get
            Set(ByVal Value As String)
                ' The flag is held only while the base text is set, so the OnTextChanged raised by
                ' this assignment treats the change as programmatic: it is not marked modified,
                ' sends no any-edit message, and clears m_bEdited unless formatting is in
                ' progress.
                m_bProgramChangingText = True
                MyBase.Text = Value
                m_bProgramChangingText = False
            End Set
        End Property

#Region " VarLookupx "
        ''' <summary>
        ''' Gets the first parent control that implements the IVarLookupParent interface, or Nothing if none exists.
        ''' </summary>
        Public Function GetParent() As SalSystem.IVarLookupParent Implements IVarLookupWindow.GetParent
            ' The immediate parent is checked first, then the search walks up from the grandparent
            ' and returns the first ancestor that implements the interface. Example: a panel
            ' inside a form that implements it returns the form. Any exception is traced, and
            ' Nothing is returned.
            Try
                If TypeOf Me.ParentControl Is SalSystem.IVarLookupParent Then
                    Return CType(Me.ParentControl, SalSystem.IVarLookupParent)
                ElseIf Me.ParentControl IsNot Nothing Then
                    Dim par As IControl = Me.ParentControl.ParentControl
                    Do While par IsNot Nothing
                        If TypeOf par Is SalSystem.IVarLookupParent Then Return CType(par, SalSystem.IVarLookupParent)
                        par = par.ParentControl
                    Loop
                End If
            Catch e As Exception
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalTextBox", "GetParent", e.Message, TraceLevel.Error)
            End Try
            ' Also reached when there is no parent, or when no ancestor implements the interface.
            Return Nothing
        End Function

        Public Function LateGet(ByVal varName As String) As Object Implements IVariableLookup.LateGet
            ' This overload does not ask for an error when the name is not found.
            Return LateGet(varName, False)
        End Function

        Public Function LateGet(ByVal varName As String, ByVal errorOnNotFound As Boolean) As Object Implements IVariableLookup.LateGet
            Dim value As Object = Nothing
            ' The helper fills value and reports success. On failure, Nothing is returned, so a
            ' variable that exists but holds Nothing cannot be told apart from a missing name.
            If SalSystem.SalReflection.LateGetHelper(Me, varName, value, errorOnNotFound) Then
                Return value
            End If
            Return Nothing
        End Function

        Public Sub LateSet(ByVal varName As String, ByVal newValue As Object) Implements IVariableLookup.LateSet
            ' As with LateGet, this overload does not ask for an error when the name is not found.
            LateSet(varName, newValue, False)
        End Sub

        Public Sub LateSet(ByVal varName As String, ByVal newValue As Object, ByVal errorOnNotFound As Boolean) Implements IVariableLookup.LateSet
            ' The outcome depends only on the helper; this method returns nothing to the caller.
            SalSystem.SalReflection.LateSetHelper(Me, varName, newValue, errorOnNotFound)
        End Sub
#End Region


#End Region

    End Class
End Namespace
