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
    ''' This maps message numbers to instance events. A number with no case raises no event but
    ''' still goes on to FireClassEvent, where numbers of 16384 and up reach OnUserEvent.
    ''' </summary>
    Friend Sub FireNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent
        Select Case MsgEventArgs.Message
            Case 4097
                RaiseEvent Create(MsgEventArgs)
            Case 4098
                RaiseEvent Destroy(MsgEventArgs)
            Case 8198
                RaiseEvent Clicked(MsgEventArgs)
            Case 8201
                RaiseEvent DoubleClicked(MsgEventArgs)
            Case 4103
                RaiseEvent SetFocus(MsgEventArgs)
            Case 4104
                RaiseEvent KillFocus(MsgEventArgs)
            Case 8196
                RaiseEvent AnyEdit(MsgEventArgs)
            Case 8197
                RaiseEvent FieldEdit(MsgEventArgs)
            Case 8204
                RaiseEvent Validate(MsgEventArgs)
            Case 8217
                RaiseEvent DroppingDown(MsgEventArgs)
            Case 563
                'Windows Drop Files Event
                RaiseEvent DropFiles(MsgEventArgs)
            Case 275
                RaiseEvent Timer(MsgEventArgs)
            Case 8264
                RaiseEvent ContextMenuClick(MsgEventArgs)
            Case 258
                RaiseEvent WMChar(MsgEventArgs)
            Case 257
                RaiseEvent WMKeyUp(MsgEventArgs)
            Case 256
                RaiseEvent WMKeyDown(MsgEventArgs)
            Case 514
                RaiseEvent WMLButtonUp(MsgEventArgs)
            Case 513
                RaiseEvent WMLButtonDown(MsgEventArgs)
            Case 516
                RaiseEvent WMRButtonDown(MsgEventArgs)
            Case 515
                RaiseEvent WMLButtonDblClk(MsgEventArgs)
            Case 512
                RaiseEvent WMMouseMove(MsgEventArgs)

            Case 8207
                RaiseEvent ReportStart(MsgEventArgs)

            Case 8205
                RaiseEvent ReportFetchInit(MsgEventArgs)

            Case 8206
                RaiseEvent ReportFetchNext(MsgEventArgs)

            Case 8208
                RaiseEvent ReportFinish(MsgEventArgs)

            Case 8225
                RaiseEvent ReportNotify(MsgEventArgs)

            Case 8257
                RaiseEvent ActivateForm(MsgEventArgs)


            Case 16
                RaiseEvent CloseForm(MsgEventArgs)


            Case 8219
                RaiseEvent ColumnSelectClick(MsgEventArgs)

            Case 8248
                RaiseEvent CreateComplete(MsgEventArgs)

            Case 8237
                RaiseEvent FetchRowDone(MsgEventArgs)

            Case 8220
                RaiseEvent Help(MsgEventArgs)

            Case 8247
                RaiseEvent RowSetContext(MsgEventArgs)

            Case 8242
                RaiseEvent DragDropped(MsgEventArgs)

            Case 8243
                RaiseEvent DragCanAutoStart(MsgEventArgs)

            Case 8238
                RaiseEvent DragStart(MsgEventArgs)


            Case 8244
                RaiseEvent DragEnd(MsgEventArgs)


            Case 8239
                RaiseEvent DragEnter(MsgEventArgs)

            Case 8245
                RaiseEvent DragNotify(MsgEventArgs)

            Case 8241
                RaiseEvent DragExit(MsgEventArgs)

            Case 8240
                RaiseEvent DragMove(MsgEventArgs)


        End Select
        ' Handlers get the arguments ByRef and can set Processed. That stops the class-level On*
        ' handler from running for the same message.
        If Not MsgEventArgs.Processed Then
            FireClassEvent(MsgEventArgs)
        End If

    End Sub

    Friend Sub FireClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireClassEvent
        Select Case MsgEventArgs.Message

            Case 8198
                OnClicked(MsgEventArgs)

            Case 8201
                OnDoubleClicked(MsgEventArgs)

            Case 4097
                OnCreate(MsgEventArgs)

            Case 4098
                OnDestroy(MsgEventArgs)

            Case 4103
                OnSetFocus(MsgEventArgs)

            Case 4104
                OnKillFocus(MsgEventArgs)

            Case 8196
                OnAnyEdit(MsgEventArgs)

            Case 8197
                OnFieldEdit(MsgEventArgs)

            Case 8204
                OnValidate(MsgEventArgs)

            Case 8217
                OnDroppingDown(MsgEventArgs)

            Case 563
                'Windows Drop Files Event
                OnDropFiles(MsgEventArgs)

            Case 275
                OnTimer(MsgEventArgs)

            Case 8264
                OnContextMenuClick(MsgEventArgs)

            Case 258
                OnWMChar(MsgEventArgs)

            Case 257
                OnWMKeyUp(MsgEventArgs)

            Case 256
                OnWMKeyDown(MsgEventArgs)

            Case 514
                OnWMLButtonUp(MsgEventArgs)

            Case 516
                OnWMRButtonDown(MsgEventArgs)

            Case 515
                OnWMLButtonDblClk(MsgEventArgs)

            Case 512
                OnWMMouseMove(MsgEventArgs)


            Case 8207
                OnReportStart(MsgEventArgs)

            Case 8205
                OnReportFetchInit(MsgEventArgs)

            Case 8206
                OnReportFetchNext(MsgEventArgs)

            Case 8208
                OnReportFinish(MsgEventArgs)

            Case 8225
                OnReportNotify(MsgEventArgs)

            Case 8257
                OnActivateForm(MsgEventArgs)

            Case 16
                OnCloseForm(MsgEventArgs)

            Case 8219
                OnColumnSelectClick(MsgEventArgs)

            Case 8248
                OnCreateComplete(MsgEventArgs)

            Case 8237
                OnFetchRowDone(MsgEventArgs)

            Case 8220
                OnHelp(MsgEventArgs)

            Case 8247
                OnRowSetContext(MsgEventArgs)


            Case 8242
                OnDragDropped(MsgEventArgs)

            Case 8243
                OnDragCanAutoStart(MsgEventArgs)

            Case 8238
                OnDragStart(MsgEventArgs)


            Case 8244
                OnDragEnd(MsgEventArgs)


            Case 8239
                OnDragEnter(MsgEventArgs)

            Case 8245
                OnDragNotify(MsgEventArgs)

            Case 8241
                OnDragExit(MsgEventArgs)

            Case 8240
                OnDragMove(MsgEventArgs)

            ' This is tested after the fixed cases, and every fixed number is below 16384. No
            ' message can therefore reach both a named handler and OnUserEvent.
            Case Is >= 16384
                OnUserEvent(MsgEventArgs)

        End Select
    End Sub

    ''' <summary>
    ''' UserEvent is raised first. OnUserEvent runs only if no handler marked the message Processed.
    ''' </summary>
    Protected Sub FireUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireUserEvent
        RaiseEvent UserEvent(MsgEventArgs)
        If Not MsgEventArgs.Processed Then
            OnUserEvent(MsgEventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Subclasses can override this hook. It is reached from FireUserEvent and from FireClassEvent
    ''' for messages numbered 16384 and higher.
    ''' </summary>
    Protected Overridable Sub OnUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs)
    End Sub

#End Region


    Friend ReadOnly Property hwnd() As Integer Implements IMessageable.hwnd
        Get
            Return CType(Handle, IntPtr).ToInt32()
        End Get
    End Property

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' GetObjectValue returns the value of the object
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public Function GetObjectValue() As Object Implements IVarLookupFieldValue.GetObjectValue
        ' Any exception from the Value getter is logged as a warning and Nothing is returned, so
        ' callers never see it.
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

        ' CStr throws for values it cannot convert. That error, like any error from the setter, is
        ' logged at Error level and not rethrown.
        Try
            Me.Value = CStr(oValue)
        Catch ex As Exception
            SalTrace.WriteLine("SalComboBox", "SetObjectValue", ex.Message, TraceLevel.Error)
            Return
        End Try

    End Sub


    ''' <summary>
    ''' Unlike GetObjectValue, this has no handler, so exceptions from Value reach the caller.
    ''' </summary>
    Public Function GetValue() As String Implements Elmerio.TD.Runtime.SalSystem.IVarLookupFieldString.GetValue
        Return Me.Value
    End Function


    Public Sub SetValue(ByVal value As String) Implements Elmerio.TD.Runtime.SalSystem.IVarLookupFieldString.SetValue
        Me.Value = value
    End Sub

    Public Function GetParent() As IVarLookupParent Implements Elmerio.TD.Runtime.SalSystem.IVarLookupFieldString.GetParent
        ' This method is implemented by each of the varLookup controls to find the next varLookup
        ' container.

        Try
            ' The direct parent is checked first. The loop below therefore starts one level
            ' higher.
            If TypeOf Me.ParentControl Is IVarLookupParent Then
                Return CType(Me.ParentControl, IVarLookupParent)
            ElseIf Me.ParentControl IsNot Nothing Then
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
        ' This is reached when no ancestor implements IVarLookupParent, when the control has no
        ' parent, or after a logged exception.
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
        ' Unlike the overload with the flag, a name that is not found gives Nothing instead of an
        ' error.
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

        ' When the helper reports failure, Nothing is returned whatever it left in _value. Whether
        ' a miss raises an error is decided by the helper from errorOnNotFound.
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
        ' Unlike the overload with the flag, a name that is not found is not reported.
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

        SalReflection.LateSetHelper(Me, varName, _value, errorOnNotFound)
    End Sub

#Region "IDragDrop implementation"
    Public Function GetDragDropValue() As Object Implements ISalDragDrop.GetDragDropValue
        ' Drag uses SelectedValue, but a drop sets Text. The value dragged out may therefore
        ' differ from what a drop writes.
        Return Me.SelectedValue
    End Function

    Public Sub SetDragDropValue(ByVal obj As Object) Implements ISalDragDrop.SetDragDropValue
        'Sets the value of the control
        If obj Is Nothing Then
            ' A Nothing drop clears the text.
            Text = String.Empty
            Return
        End If
        'If the drop is a DataObject
        If TypeOf obj Is winforms.IDataObject Then
            With CType(obj, winforms.IDataObject)
                ' Only the plain string format is read from the data object.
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

    Public Function WindowClassName() As String Implements ISalWindow.WindowClassName
        ' When an alternate root is set, it supplies the class name and parent form, so this
        ' control reports as that root.
        If m_AltRoot Is Nothing Then
            Return Me.GetType().Name
        Else
            Return m_AltRoot.GetType().Name
        End If
    End Function

    Public Function BringWindowToTop() As Boolean Implements ISalWindow.BringWindowToTop
        Me.BringToFront()
    End Function

#End Region
#Region "SalAutomationElement"
    'Property set 
    Private Property ISalWindow_Enabled() As Boolean Implements ISalWindow.Enabled
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property
    Private Property ISalWindow_Text() As String Implements ISalWindow.Text
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            ' When the box is not editable, the text cannot be typed in, so the first item whose
            ' text starts with the value is selected instead. For items "Apple" and "Apricot", the
            ' value "Ap" selects index 0. The match is case-sensitive. If nothing matches, the
            ' selection is left as it was. An empty value matches the first item with readable
            ' text, and a Nothing value makes StartsWith throw.
            If Me.IsEditable Then
                MyBase.Text = value
            Else
                Dim itemindex As Integer = 0
                For Each oldItem As Object In Me.Items
                    Dim itemText As String = Nothing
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
                    ' The index also counts items of other types, even though they are never
                    ' matched, so it stays equal to the item's position in Items.
                    itemindex += 1
                Next
            End If
        End Set
    End Property
    Private Property ISalWindow_Visible() As Boolean Implements ISalWindow.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property
    ''' <summary>
    ''' This always reports True, because the base Update returns nothing to pass on.
    ''' </summary>
    Private Function Update1() As Boolean Implements ISalWindow.Update
        MyBase.Update()
        Return True
    End Function
    ''' <summary>
    ''' This always reports True, because the base Invalidate returns nothing to pass on.
    ''' </summary>
    Private Function Invalidate1() As Boolean Implements ISalWindow.Invalidate
        MyBase.Invalidate()
        Return True
    End Function
#End Region
    Public Function ContextMenuSetPopup(ByVal menuName As SalContextMenu, ByVal flags As Long) As Boolean Implements ISalWindow.ContextMenuSetPopup
        Try
            ' A flags value of 1 leaves the current context menu unchanged, yet the call still
            ' reports True.
            If flags <> 1 Then
                ' If menuName is not a WPF ContextMenu, the cast throws. The general handler below
                ' catches it and the call returns False.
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
            ' Exceptions from the helper are logged and reported as False, not thrown.
            Return SalWindows.TrackPopupMenuHelper(Me, menuName, flags, xPos, yPos)
        Catch ex As Exception
            SalTrace.WriteLine("SalComboBox", "TrackPopupMenu", "Exception occured: " + ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function
    Public ReadOnly Property ControlType() As Long Implements ISalWindow.ControlType
        Get
            Return 16384
        End Get
    End Property


    'Property Set
    Public ReadOnly Property ParentForm() As ISalParentWindow Implements ISalWindow.ParentForm
        Get
            If m_AltRoot Is Nothing Then
                ' Without an alternate root, the parent form is found from this control.
                Return SalWindows.FindParentForm(Me)
            Else
                Return m_AltRoot.ParentForm
            End If
        End Get
    End Property
    Friend Sub OnTick(ByVal sender As Object, ByVal e As System.EventArgs) Implements ISalWindow.OnTick
        Try
            If TypeOf sender Is SalTimer Then
                ' OnTick sends message 275, which FireNativeEvent raises as the Timer event. Only
                ' a SalTimer passes its TimerID. Any other sender passes zero, so handlers cannot
                ' tell those senders apart.
                SalWindows.SendMsg(Me, SalWindows.SAM_Timer, DirectCast(sender, SalTimer).TimerID, SalMsgParam.Zero)
            Else
                SalWindows.SendMsg(Me, SalWindows.SAM_Timer, SalMsgParam.Zero, SalMsgParam.Zero)
            End If
        Catch ex As Exception
            SalTrace.WriteLine("SalComboBox", "OnTick", "Exception occured: " + ex.Message, TraceLevel.Error)
        End Try
    End Sub


    ''' <summary>
    ''' No style is ever applied, and state is ignored. Every call logs a warning, and the exception
    ''' path also ends with the default result False.
    ''' </summary>
    Public Function VisWinSetStyle(ByVal styles As Long, ByVal state As Boolean) As Boolean Implements ISalWindow.VisWinSetStyle
        Try
            Dim applied As String = SalWindows.GetVisWinSetStyle(styles)
            ' An empty name means GetVisWinSetStyle did not recognise the styles, so a generic
            ' message is logged.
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
