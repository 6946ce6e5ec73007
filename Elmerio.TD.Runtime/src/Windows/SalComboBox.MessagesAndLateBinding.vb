' Routes runtime and Windows messages for this combo box to public events and then to overridable
' class handlers, and adds late-bound variable access, drag-and-drop values and window operations.
' FireNativeEvent raises the event that matches the message code; if no handler sets Processed,
' FireClassEvent calls the On* method for the same code, and any unmatched code at or above
' SAM_User goes to OnUserEvent. The value accessors read and write Value, and GetParent climbs the
' parent controls to find the nearest IVarLookupParent. When m_AltRoot is set, it supplies the
' class name and the parent form instead of the control itself. Most members catch exceptions, log
' them through SalTrace and return Nothing or False.
Imports System.Windows
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Controls
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports winforms = System.Windows.Forms

Namespace Windows
Partial Public Class SalComboBox
    Inherits Elmerio.TD.Runtime.Wpf.Emulation.ComboBox
    Implements ISalList, ISalField, IMessageable, Elmerio.TD.Runtime.SalSystem.IVarLookupFieldString, ISalDragDrop

#Region "Methods"
#Region "IMessageable Implementation"

    ''' <summary>
    ''' Stage one of dispatch: the message code selects one event to raise. Codes that match no case
    ''' raise nothing but still reach FireClassEvent. Because the arguments are passed ByRef, a
    ''' handler can set Processed, and that flag is read after the Select.
    ''' </summary>
    Friend Sub FireNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent
        Select Case MsgEventArgs.Message
            Case SalWindows.SAM_Create
                RaiseEvent Create(MsgEventArgs)
            Case SalWindows.SAM_Destroy
                RaiseEvent Destroy(MsgEventArgs)
            Case SalWindows.SAM_Click
                RaiseEvent Clicked(MsgEventArgs)
            Case SalWindows.SAM_DoubleClick
                RaiseEvent DoubleClicked(MsgEventArgs)
            Case SalWindows.SAM_SetFocus
                RaiseEvent SetFocus(MsgEventArgs)
            Case SalWindows.SAM_KillFocus
                RaiseEvent KillFocus(MsgEventArgs)
            Case SalWindows.SAM_AnyEdit
                RaiseEvent AnyEdit(MsgEventArgs)
            Case SalWindows.SAM_FieldEdit
                RaiseEvent FieldEdit(MsgEventArgs)
            Case SalWindows.SAM_Validate
                RaiseEvent Validate(MsgEventArgs)
            Case SalWindows.SAM_DropDown
                RaiseEvent DroppingDown(MsgEventArgs)
            Case SalWindows.SAM_DropFiles
                'Windows Drop Files Event
                RaiseEvent DropFiles(MsgEventArgs)
            Case SalWindows.SAM_Timer
                RaiseEvent Timer(MsgEventArgs)
            Case SalWindows.SAM_ContextMenu
                RaiseEvent ContextMenuClick(MsgEventArgs)
            ' Raw keyboard and mouse messages (WM_*) take the same path as the SAM_ runtime
            ' messages, so subscribers handle both kinds the same way.
            Case SalWindows.WM_CHAR
                RaiseEvent WMChar(MsgEventArgs)
            Case SalWindows.WM_KEYUP
                RaiseEvent WMKeyUp(MsgEventArgs)
            Case SalWindows.WM_KEYDOWN
                RaiseEvent WMKeyDown(MsgEventArgs)
            Case SalWindows.WM_LBUTTONUP
                RaiseEvent WMLButtonUp(MsgEventArgs)
            Case SalWindows.WM_LBUTTONDOWN
                RaiseEvent WMLButtonDown(MsgEventArgs)
            Case SalWindows.WM_RBUTTONDOWN
                RaiseEvent WMRButtonDown(MsgEventArgs)
            Case SalWindows.WM_LBUTTONDBLCLK
                RaiseEvent WMLButtonDblClk(MsgEventArgs)
            Case SalWindows.WM_MOUSEMOVE
                RaiseEvent WMMouseMove(MsgEventArgs)

            Case SalWindows.SAM_ReportStart
                RaiseEvent ReportStart(MsgEventArgs)

            Case SalWindows.SAM_ReportFetchInit
                RaiseEvent ReportFetchInit(MsgEventArgs)

            Case SalWindows.SAM_ReportFetchNext
                RaiseEvent ReportFetchNext(MsgEventArgs)

            Case SalWindows.SAM_ReportFinish
                RaiseEvent ReportFinish(MsgEventArgs)

            Case SalWindows.SAM_ReportNotify
                RaiseEvent ReportNotify(MsgEventArgs)

            Case SalWindows.SAM_Activate
                RaiseEvent ActivateForm(MsgEventArgs)


            Case SalWindows.SAM_Close
                RaiseEvent CloseForm(MsgEventArgs)


            Case SalWindows.SAM_ColumnSelectClick
                RaiseEvent ColumnSelectClick(MsgEventArgs)

            Case SalWindows.SAM_CreateComplete
                RaiseEvent CreateComplete(MsgEventArgs)

            Case SalWindows.SAM_FetchRowDone
                RaiseEvent FetchRowDone(MsgEventArgs)

            Case SalWindows.SAM_Help
                RaiseEvent Help(MsgEventArgs)

            Case SalWindows.SAM_RowSetContext
                RaiseEvent RowSetContext(MsgEventArgs)

            Case SalWindows.SAM_DragDrop
                RaiseEvent DragDropped(MsgEventArgs)

            Case SalWindows.SAM_CanAutoStart
                RaiseEvent DragCanAutoStart(MsgEventArgs)

            Case SalWindows.SAM_DragStart
                RaiseEvent DragStart(MsgEventArgs)


            Case SalWindows.SAM_DragEnd
                RaiseEvent DragEnd(MsgEventArgs)


            Case SalWindows.SAM_DragEnter
                RaiseEvent DragEnter(MsgEventArgs)

            Case SalWindows.SAM_DragNotify
                RaiseEvent DragNotify(MsgEventArgs)

            Case SalWindows.SAM_DragExit
                RaiseEvent DragExit(MsgEventArgs)

            Case SalWindows.SAM_DragMove
                RaiseEvent DragMove(MsgEventArgs)


        End Select
        ' Stage two runs only if no event handler set Processed. A handler that sets it suppresses
        ' the class-level On* behaviour for this message.
        If Not MsgEventArgs.Processed Then
            FireClassEvent(MsgEventArgs)
        End If

    End Sub

    ''' <summary>
    ''' Maps each message code to its On* method, so a derived class can react by overriding instead
    ''' of subscribing. It is reached from FireNativeEvent only when the message is still
    ''' unprocessed.
    ''' </summary>
    Friend Sub FireClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireClassEvent
        Select Case MsgEventArgs.Message

            Case SalWindows.SAM_Click
                OnClicked(MsgEventArgs)

            Case SalWindows.SAM_DoubleClick
                OnDoubleClicked(MsgEventArgs)

            Case SalWindows.SAM_Create
                OnCreate(MsgEventArgs)

            Case SalWindows.SAM_Destroy
                OnDestroy(MsgEventArgs)

            Case SalWindows.SAM_SetFocus
                OnSetFocus(MsgEventArgs)

            Case SalWindows.SAM_KillFocus
                OnKillFocus(MsgEventArgs)

            Case SalWindows.SAM_AnyEdit
                OnAnyEdit(MsgEventArgs)

            Case SalWindows.SAM_FieldEdit
                OnFieldEdit(MsgEventArgs)

            Case SalWindows.SAM_Validate
                OnValidate(MsgEventArgs)

            Case SalWindows.SAM_DropDown
                OnDroppingDown(MsgEventArgs)

            Case SalWindows.SAM_DropFiles
                'Windows Drop Files Event
                OnDropFiles(MsgEventArgs)

            Case SalWindows.SAM_Timer
                OnTimer(MsgEventArgs)

            Case SalWindows.SAM_ContextMenu
                OnContextMenuClick(MsgEventArgs)

            Case SalWindows.WM_CHAR
                OnWMChar(MsgEventArgs)

            Case SalWindows.WM_KEYUP
                OnWMKeyUp(MsgEventArgs)

            Case SalWindows.WM_KEYDOWN
                OnWMKeyDown(MsgEventArgs)

            Case SalWindows.WM_LBUTTONUP
                OnWMLButtonUp(MsgEventArgs)

            Case SalWindows.WM_RBUTTONDOWN
                OnWMRButtonDown(MsgEventArgs)

            Case SalWindows.WM_LBUTTONDBLCLK
                OnWMLButtonDblClk(MsgEventArgs)

            Case SalWindows.WM_MOUSEMOVE
                OnWMMouseMove(MsgEventArgs)


            Case SalWindows.SAM_ReportStart
                OnReportStart(MsgEventArgs)

            Case SalWindows.SAM_ReportFetchInit
                OnReportFetchInit(MsgEventArgs)

            Case SalWindows.SAM_ReportFetchNext
                OnReportFetchNext(MsgEventArgs)

            Case SalWindows.SAM_ReportFinish
                OnReportFinish(MsgEventArgs)

            Case SalWindows.SAM_ReportNotify
                OnReportNotify(MsgEventArgs)

            Case SalWindows.SAM_Activate
                OnActivateForm(MsgEventArgs)

            Case SalWindows.SAM_Close
                OnCloseForm(MsgEventArgs)

            Case SalWindows.SAM_ColumnSelectClick
                OnColumnSelectClick(MsgEventArgs)

            Case SalWindows.SAM_CreateComplete
                OnCreateComplete(MsgEventArgs)

            Case SalWindows.SAM_FetchRowDone
                OnFetchRowDone(MsgEventArgs)

            Case SalWindows.SAM_Help
                OnHelp(MsgEventArgs)

            Case SalWindows.SAM_RowSetContext
                OnRowSetContext(MsgEventArgs)


            Case SalWindows.SAM_DragDrop
                OnDragDropped(MsgEventArgs)

            Case SalWindows.SAM_CanAutoStart
                OnDragCanAutoStart(MsgEventArgs)

            Case SalWindows.SAM_DragStart
                OnDragStart(MsgEventArgs)


            Case SalWindows.SAM_DragEnd
                OnDragEnd(MsgEventArgs)


            Case SalWindows.SAM_DragEnter
                OnDragEnter(MsgEventArgs)

            Case SalWindows.SAM_DragNotify
                OnDragNotify(MsgEventArgs)

            Case SalWindows.SAM_DragExit
                OnDragExit(MsgEventArgs)

            Case SalWindows.SAM_DragMove
                OnDragMove(MsgEventArgs)

            ' Select Case takes the first matching case, so this range test applies only to codes
            ' that matched none of the exact cases above. For example, SAM_User + 5 lands here. A
            ' code below SAM_User that is not listed does nothing.
            Case Is >= SalWindows.SAM_User
                OnUserEvent(MsgEventArgs)

        End Select
    End Sub

    ''' <summary>
    ''' Dispatch for user-defined messages follows the same two stages: UserEvent subscribers go
    ''' first, and OnUserEvent runs only if none of them set Processed.
    ''' </summary>
    Protected Sub FireUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireUserEvent
        RaiseEvent UserEvent(MsgEventArgs)
        If Not MsgEventArgs.Processed Then
            OnUserEvent(MsgEventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Empty by default; a derived class overrides it to handle custom messages. It can be reached
    ''' from both FireClassEvent and FireUserEvent.
    ''' </summary>
    Protected Overridable Sub OnUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs)
    End Sub

#End Region


    Friend ReadOnly Property hwnd() As Integer Implements IMessageable.hwnd
        Get
            ' Handle is cast to IntPtr and narrowed with ToInt32, because the interface declares
            ' hwnd as Integer.
            Return CType(Handle, IntPtr).ToInt32()
        End Get
    End Property

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' GetObjectValue returns the value of the object
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public Function GetObjectValue() As Object Implements IVarLookupFieldValue.GetObjectValue
        ' Any exception from reading Value is logged as a warning and turned into Nothing, so
        ' callers cannot tell a failed read from an empty value.
        Try
            Return Me.Value
        Catch ex As Exception
            SalTrace.WriteLine("SalComboBox", "GetObjectValue", ex.Message, TraceLevel.Warning)
            Return Nothing
        End Try
    End Function


    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''   Sets the value of the text to the passed object
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public Sub SetObjectValue(ByVal oValue As Object) Implements IVarLookupFieldValue.SetObjectValue

        Try
            ' Non-string input is converted with CStr before it is assigned; for example, the
            ' integer 42 becomes "42". If the conversion throws, the assignment never runs, and
            ' the error is logged instead of propagated.
            Me.Value = CStr(oValue)
        Catch ex As Exception
            SalTrace.WriteLine("SalComboBox", "SetObjectValue", ex.Message, TraceLevel.Error)
            Return
        End Try

    End Sub


    ''' <summary>
    ''' Unlike the object-typed accessors, GetValue and SetValue have no exception handling, so
    ''' errors from Value reach the caller.
    ''' </summary>
    Public Function GetValue() As String Implements Elmerio.TD.Runtime.SalSystem.IVarLookupFieldString.GetValue
        Return Me.Value
    End Function


    Public Sub SetValue(ByVal value As String) Implements Elmerio.TD.Runtime.SalSystem.IVarLookupFieldString.SetValue
        Me.Value = value
    End Sub

    ''' <summary>
    ''' Returns the nearest ancestor that implements IVarLookupParent. It returns Nothing when no
    ''' ancestor qualifies, when there is no parent, or when an exception is caught and logged.
    ''' </summary>
    Public Function GetParent() As IVarLookupParent Implements Elmerio.TD.Runtime.SalSystem.IVarLookupFieldString.GetParent
        ' This method is implemented by each of the varLookup controls to find the next varLookup
        ' container.

        Try
            If TypeOf Me.ParentControl Is IVarLookupParent Then
                Return CType(Me.ParentControl, IVarLookupParent)
            ElseIf Me.ParentControl IsNot Nothing Then
                ' The climb starts at the grandparent because the immediate parent was already
                ' tested above. Each loop step moves up one ParentControl until it finds a match
                ' or reaches Nothing.
                Dim Searcher As Elmerio.TD.Runtime.Wpf.Emulation.IControl = Me.ParentControl.ParentControl
                While Searcher IsNot Nothing
                    If TypeOf Searcher Is IVarLookupParent Then
                        Return CType(Searcher, IVarLookupParent)
                    Else
                        Searcher = Searcher.ParentControl
                    End If
                End While
            End If
        Catch ex As Exception
            SalTrace.WriteLine("SalComboBox", "GetParent", ex.Message, TraceLevel.Error)
        End Try
        Return Nothing
    End Function

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="varName">A string containing the name of a control or field.</param>
    ''' <returns>The value of the variable specified in varName.</returns>
    ''' <remarks>When LateGet executes, it returns the value of the variable specified
    ''' in varName. If the variable specified in varName is not found, Nothing is
    ''' returned. varName is not case sensitive.</remarks>
    ''' --------------------------------------------------------------------------------
    Public Function LateGet(ByVal varName As String) As Object Implements IVariableLookup.LateGet
        ' Convenience overload: unknown names give Nothing instead of an error.
        Return Me.LateGet(varName, False)
    End Function

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="varName">A string containing the name of a control or field.</param>
    ''' <param name="errorOnNotFound">A Variant expression specifying whether to return
    ''' an error if a variable is not found.</param>
    ''' <returns>The value of the variable specified in varName</returns>
    ''' <remarks>Same as LateGet() but has the ability to throw errors if the field is
    ''' not found.</remarks>
    ''' --------------------------------------------------------------------------------
    Public Function LateGet(ByVal varName As String, _
                            ByVal errorOnNotFound As Boolean) As Object Implements IVariableLookup.LateGet
        Dim _value As Object = Nothing

        ' The helper reports success through its return value and writes the result into _value by
        ' reference. If it fails, Nothing is returned whatever _value holds.
        If SalReflection.LateGetHelper(Me, varName, _value, errorOnNotFound) Then
            Return _value
        Else
            Return Nothing
        End If
    End Function

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="varName">A string containing the name of a control or field.</param>
    ''' <param name="newValue">An expression specifying a value to assign to the
    ''' variable specified in varName.</param>
    ''' <remarks>When LateSet executes, it sets the variable specified in varName to
    ''' the value specified in newValue.</remarks>
    ''' --------------------------------------------------------------------------------
    Public Sub LateSet(ByVal varName As String, _
                       ByVal newValue As Object) Implements IVariableLookup.LateSet
        ' Convenience overload that passes errorOnNotFound as False.
        Me.LateSet(varName, newValue, False)
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="varName">A string containing the name of a control or field.</param>
    ''' <param name="newValue">An expression specifying a value to assign to the
    ''' variable specified in varName.</param>
    ''' <param name="errorOnNotFound">A Variant expression specifying whether to return
    ''' an error if a variable is not found.</param>
    ''' <remarks>Same as LateSet() but has the ability to throw errors if the field is
    ''' not found.</remarks>
    ''' --------------------------------------------------------------------------------
    Public Sub LateSet(ByVal varName As String, _
                       ByVal newValue As Object, _
                       ByVal errorOnNotFound As Boolean) Implements IVariableLookup.LateSet
        Dim _value As Object = newValue

        ' SalReflection.LateSetHelper looks up the name on this control and assigns the value;
        ' errorOnNotFound is passed through unchanged.
        SalReflection.LateSetHelper(Me, varName, _value, errorOnNotFound)
    End Sub

#Region "IDragDrop implementation"
    ''' <summary>
    ''' When this control is the drag source, it offers SelectedValue, not the displayed Text.
    ''' </summary>
    Public Function GetDragDropValue() As Object Implements ISalDragDrop.GetDragDropValue
        Return Me.SelectedValue
    End Function

    ''' <summary>
    ''' The drop target accepts three shapes of input: Nothing clears Text, an IDataObject supplies
    ''' its string data, and a String is used directly. Any other type leaves Text unchanged.
    ''' </summary>
    Public Sub SetDragDropValue(ByVal obj As Object) Implements ISalDragDrop.SetDragDropValue
        'Sets the value of the control
        If obj Is Nothing Then
            Text = String.Empty
            Return
        End If
        'If the drop is a DataObject
        If TypeOf obj Is winforms.IDataObject Then
            With CType(obj, winforms.IDataObject)
                ' Only the String format is requested from the data object; other formats it
                ' carries are ignored.
                Text = CStr(.GetData(GetType(String)))
            End With
            Return
        End If
        'If the drag was a string (text) just pass that back directly
        If TypeOf obj Is String Then
            Dim s As String = CStr(obj)
            Text = s
            Return
        End If
    End Sub
#End Region

#Region "WindowMessageBroadcast"

    ''' <summary>
    ''' With m_AltRoot set, the combo box reports the type name of that root instead of its own.
    ''' Without it, the runtime type name is used, so a derived class named MyCombo reports
    ''' "MyCombo".
    ''' </summary>
    Public Function WindowClassName() As String Implements ISalWindow.WindowClassName
        If m_AltRoot Is Nothing Then
            Return Me.GetType().Name
        Else
            Return m_AltRoot.GetType().Name
        End If
    End Function

    Public Function BringWindowToTop() As Boolean Implements ISalWindow.BringWindowToTop
        ' Always returns True; BringToFront reports no failure.
        Me.BringToFront()
        Return True
    End Function

#End Region
#Region "SalAutomationElement"
    'Property set 
    Private Property ISalWindow_Enabled() As Boolean Implements ISalWindow.Enabled
        Get
            ' The explicit ISalWindow members forward to the base control, so interface callers
            ' and direct callers see the same state.
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property
    ''' <summary>
    ''' Editable combo boxes take the text as is. Non-editable ones select the first item whose text
    ''' starts with the given value; with items "Apple" and "Apricot", setting "Ap" selects index 0.
    ''' The comparison is case-sensitive, and when nothing matches, the current selection is kept.
    ''' </summary>
    Private Property ISalWindow_Text() As String Implements ISalWindow.Text
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            If Me.IsEditable Then
                MyBase.Text = value
            Else
                Dim itemindex As Integer = 0
                For Each oldItem As Object In Me.Items
                    Dim itemText As String = Nothing
                    ' Item text is read from VisComboRecord, String or ComboBoxItem entries. Items
                    ' of any other type have no text and cannot match.
                    If TypeOf oldItem Is VisComboRecord Then
                        itemText = CType(oldItem, VisComboRecord).Text
                    ElseIf TypeOf oldItem Is String Then
                        itemText = CStr(oldItem)
                    ElseIf TypeOf oldItem Is System.Windows.Controls.ComboBoxItem Then
                        itemText = CStr(CType(oldItem, System.Windows.Controls.ComboBoxItem).Content)
                    End If
                    If Not itemText Is Nothing AndAlso itemText.StartsWith(value) Then
                        Me.SelectedIndex = itemindex
                        Exit For
                    End If
                    ' The index advances for every item, including those without text, so it stays
                    ' equal to the item's position in Items.
                    itemindex += 1
                Next
            End If
        End Set
    End Property
    Private Property ISalWindow_Visible() As Boolean Implements ISalWindow.Visible
        Get
            ' Visibility is forwarded to the base control.
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property
    Private Function Update1() As Boolean Implements ISalWindow.Update
        ' Update and Invalidate forward to the base control and report True unconditionally.
        MyBase.Update()
        Return True
    End Function
    Private Function Invalidate1() As Boolean Implements ISalWindow.Invalidate
        MyBase.Invalidate()
        Return True
    End Function
#End Region
    Public Function ContextMenuSetPopup(ByVal menuName As SalContextMenu, ByVal flags As Long) As Boolean Implements ISalWindow.ContextMenuSetPopup
        Try
            ' A flags value of 1 leaves the current context menu in place but still returns True;
            ' any other value installs the given menu. A failed cast or other exception is logged
            ' and gives False, and a NullReferenceException gets its own log text.
            If flags <> 1 Then
                ContextMenu = CType(menuName, System.Windows.Controls.ContextMenu)
            End If
            Return True
        Catch exert As NullReferenceException
            SalTrace.WriteLine("SalComboBox", "ContextMenuSetPopup", "NullReferenceException occurred.", TraceLevel.Error)
            Return False
        Catch ex As Exception
            SalTrace.WriteLine("SalComboBox", "ContextMenuSetPopup", "Exception occurred: " + ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function


    Public Function TrackPopupMenu(ByVal menuName As SalContextMenu, ByVal flags As Long, ByVal xPos As Long, ByVal yPos As Long) As Boolean Implements ISalWindow.TrackPopupMenu
        Try
            ' Menu display is delegated to SalWindows.TrackPopupMenuHelper with this control as
            ' the owner. Any exception is logged and turned into False.
            Return SalWindows.TrackPopupMenuHelper(Me, menuName, flags, xPos, yPos)
        Catch ex As Exception
            SalTrace.WriteLine("SalComboBox", "TrackPopupMenu", "Exception occured: " + ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function
    Public ReadOnly Property ControlType() As Long Implements ISalWindow.ControlType
        Get
            ' Identifies this control to the runtime as a combo box through the fixed
            ' TYPE_ComboBox constant.
            Return SalWindows.TYPE_ComboBox
        End Get
    End Property


    'Property Set
    Public ReadOnly Property ParentForm() As ISalParentWindow Implements ISalWindow.ParentForm
        Get
            ' With m_AltRoot set, the parent form comes from that root. Otherwise,
            ' SalWindows.FindParentForm locates it from this control.
            If m_AltRoot Is Nothing Then
                Return SalWindows.FindParentForm(Me)
            Else
                Return m_AltRoot.ParentForm
            End If
        End Get
    End Property
    Friend Sub OnTick(ByVal sender As Object, ByVal e As System.EventArgs) Implements ISalWindow.OnTick
        Try
            If TypeOf sender Is SalTimer Then
                ' A timer tick is turned into a SAM_Timer message sent to this control, so timer
                ' handling goes through the message path. A SalTimer passes its TimerID as the
                ' first parameter, letting handlers tell timers apart; other senders pass zero.
                SalWindows.SendMsg(Me, SalWindows.SAM_Timer, DirectCast(sender, SalTimer).TimerID, SalMsgParam.Zero)
            Else
                SalWindows.SendMsg(Me, SalWindows.SAM_Timer, SalMsgParam.Zero, SalMsgParam.Zero)
            End If
        Catch ex As Exception
            SalTrace.WriteLine("SalComboBox", "OnTick", "Exception occured: " + ex.Message, TraceLevel.Error)
        End Try
    End Sub


    Public Function VisWinSetStyle(ByVal styles As Long, ByVal state As Boolean) As Boolean Implements ISalWindow.VisWinSetStyle
        Try
            ' No style is actually applied. The call only logs a warning, naming the style when
            ' GetVisWinSetStyle returns text and using a generic message otherwise. Both the
            ' normal path and the exception path return False, the latter through the function's
            ' default Boolean value.
            Dim applied As String = SalWindows.GetVisWinSetStyle(styles)
            If applied <> "" Then
                SalTrace.WriteLine("SalComboBox", "VisWinSetStyle", applied + " window style is not currently implemented.", TraceLevel.Warning)
            Else
                SalTrace.WriteLine("SalComboBox", "VisWinSetStyle", "This ES_*/WS_* window style is not currently implemented.", TraceLevel.Warning)
            End If
            Return False
        Catch ex As Exception
            SalTrace.WriteLine("SalComboBox", "VisWinSetStyle", "Exception occurred: " + ex.Message, TraceLevel.Error)
        End Try
    End Function
#End Region
End Class

End Namespace
