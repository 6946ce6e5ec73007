' Routes SAL-style window messages for a list box to handlers, and adds name-based variable
' access, parent lookup, drag-and-drop value transfer and a reported window class name. A message
' enters through FireNativeEvent, which raises the matching public event first. Only if no event
' handler marks it Processed does FireClassEvent call the class's overridable On* method. Messages
' with no case there reach OnUserEvent when numbered at or above WM_USER. FireUserEvent uses the
' same event-then-override order for user messages, and the IMessageable members forward to these
' methods.
Imports Elmerio.TD.Runtime.Wpf.Common
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Windows

Namespace Windows

    Partial Public Class SalListBox
        Inherits Wpf.Emulation.ListBox
        Implements ISalList, ISalDragDrop, IMessageable

#Region "Sal Emulation"

#Region "Sal Code"

        ''' <summary>
        ''' Entry point for a message: raise the public event, then run the class-level handler.
        ''' Shadows hides any base member of the same name, so a caller holding a base-class
        ''' reference reaches the base version instead. Callers holding IMessageable reach this one
        ''' through the private forwarder below.
        ''' </summary>
        Friend Shadows Sub FireNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs)
            ' Each listed message raises exactly one event with the same argument object. Messages
            ' not listed raise nothing here but still reach FireClassEvent below, because
            ' Processed stays as it arrived.
            Select Case MsgEventArgs.Message
                Case salWM.WM_CREATE
                    RaiseEvent Create(MsgEventArgs)
                Case salWM.WM_DESTROY
                    RaiseEvent Destroy(MsgEventArgs)
                Case salWM.WM_LBUTTON_CLICK
                    RaiseEvent Clicked(MsgEventArgs)
                Case salWM.WM_LBUTTON_DOUBLECLICK
                    RaiseEvent DoubleClicked(MsgEventArgs)
                Case salWM.WM_SETFOCUS
                    RaiseEvent SetFocus(MsgEventArgs)
                Case salWM.WM_KILLFOCUS
                    RaiseEvent KillFocus(MsgEventArgs)
                Case salWM.WM_TIMER
                    RaiseEvent Timer(MsgEventArgs)
                Case salWM.WM_CONTEXTMENUCLICK
                    RaiseEvent ContextMenuClick(MsgEventArgs)
                Case salWM.WM_LBUTTONDOWN
                    RaiseEvent WMLButtonDown(MsgEventArgs)
                Case salWM.WM_RBUTTONDOWN
                    RaiseEvent WMRButtonDown(MsgEventArgs)
                Case salWM.WM_RBUTTONUP
                    RaiseEvent WMRButtonUp(MsgEventArgs)
                Case salWM.WM_KEYUP
                    RaiseEvent WMKeyUp(MsgEventArgs)
                Case salWM.WM_KEYDOWN
                    RaiseEvent WMKeyDown(MsgEventArgs)
                ' WM_CHAR and the drag messages DRAGCANAUTOSTART, DRAGSTART, DRAGEND, DRAGNOTIFY,
                ' DRAGEXIT and DRAGMOVE raise events here. They have no case of their own in
                ' FireClassEvent, so they only reach OnUserEvent through its Case Else.
                Case salWM.WM_CHAR
                    RaiseEvent WMChar(MsgEventArgs)
                Case salWM.WM_MOUSEMOVE
                    RaiseEvent WMMouseMove(MsgEventArgs)
                Case salWM.WM_REPORTSTART
                    RaiseEvent ReportStart(MsgEventArgs)
                Case salWM.WM_REPORTFETCHINIT
                    RaiseEvent ReportFetchInit(MsgEventArgs)
                Case salWM.WM_REPORTFETCHNEXT
                    RaiseEvent ReportFetchNext(MsgEventArgs)
                Case salWM.WM_REPORTFINISH
                    RaiseEvent ReportFinish(MsgEventArgs)
                Case salWM.WM_REPORTNOTIFY
                    RaiseEvent ReportNotify(MsgEventArgs)
                Case salWM.WM_ANY_EDIT
                    RaiseEvent AnyEdit(MsgEventArgs)
                Case salWM.WM_APPEXIT
                    RaiseEvent AppExit(MsgEventArgs)
                Case salWM.WM_APPSTARTUP
                    RaiseEvent AppStartup(MsgEventArgs)
                Case salWM.WM_CAPTION_DBLCLICK
                    RaiseEvent CaptionDoubleClick(MsgEventArgs)
                Case salWM.WM_CLOSEFORM
                    RaiseEvent CloseForm(MsgEventArgs)
                Case salWM.WM_COLUMN_SELECT_CLICK
                    RaiseEvent ColumnSelectClick(MsgEventArgs)
                Case salWM.WM_CORNER_CLICK
                    RaiseEvent CornerClick(MsgEventArgs)
                Case salWM.WM_CORNER_DOUBLECLICK
                    RaiseEvent CornerDoubleClick(MsgEventArgs)
                Case salWM.WM_COUNTROWS
                    RaiseEvent CountRows(MsgEventArgs)
                Case salWM.WM_DROPDOWN
                    RaiseEvent DropDown(MsgEventArgs)
                Case salWM.WM_DROPFILES
                    RaiseEvent DropFiles(MsgEventArgs)
                Case salWM.WM_ENDCELLTAB
                    RaiseEvent EndCellTab(MsgEventArgs)
                Case salWM.WM_FETCH_DONE
                    RaiseEvent FetchDone(MsgEventArgs)
                Case salWM.WM_FETCH_ROW
                    RaiseEvent FetchRow(MsgEventArgs)
                Case salWM.WM_FIELD_EDIT
                    RaiseEvent FieldEdit(MsgEventArgs)
                Case salWM.WM_HELP
                    RaiseEvent Help(MsgEventArgs)
                Case salWM.WM_PRINT
                    RaiseEvent Print(MsgEventArgs)
                Case salWM.WM_ROWHEADER_CLICK
                    RaiseEvent RowHeaderClick(MsgEventArgs)
                Case salWM.WM_ROWHEADER_DBLCLICK
                    RaiseEvent RowHeaderDoubleClick(MsgEventArgs)
                Case salWM.WM_ROW_SETCONTEXT
                    RaiseEvent RowSetContext(MsgEventArgs)
                Case salWM.WM_ROW_VALIDATE
                    RaiseEvent RowValidate(MsgEventArgs)
                Case salWM.WM_SCROLLBAR
                    RaiseEvent ScrollBar(MsgEventArgs)
                Case salWM.WM_SQL_ERROR
                    RaiseEvent SqlError(MsgEventArgs)
                Case salWM.WM_VALIDATE
                    RaiseEvent Validate(MsgEventArgs)
                Case salWM.WM_FORMACTIVATE
                    RaiseEvent ActivateForm(MsgEventArgs)
                Case salWM.WM_CREATE_COMPLETE
                    RaiseEvent CreateComplete(MsgEventArgs)
                Case salWM.WM_FETCH_ROW_DONE
                    RaiseEvent FetchRowDone(MsgEventArgs)
                Case salWM.WM_DRAGCANAUTOSTART
                    RaiseEvent DragCanAutoStart(MsgEventArgs)
                Case salWM.WM_DRAGDROPPED
                    RaiseEvent DragDropped(MsgEventArgs)
                Case salWM.WM_DRAGSTART
                    RaiseEvent DragStart(MsgEventArgs)
                Case salWM.WM_DRAGEND
                    RaiseEvent DragEnd(MsgEventArgs)
                Case salWM.WM_DRAGENTER
                    RaiseEvent DragEnter(MsgEventArgs)
                Case salWM.WM_DRAGNOTIFY
                    RaiseEvent DragNotify(MsgEventArgs)
                Case salWM.WM_DRAGEXIT
                    RaiseEvent DragExit(MsgEventArgs)
                Case salWM.WM_DRAGMOVE
                    RaiseEvent DragMove(MsgEventArgs)
            End Select

            ' The order is the contract: event subscribers run first and can suppress the class
            ' default by setting Processed. If Processed is already True on entry, the class
            ' handler is skipped even when no subscriber exists.
            If (MsgEventArgs.Processed = False) Then
                FireClassEvent(MsgEventArgs)
            End If
        End Sub

        ''' <summary>
        ''' Explicit interface implementation, so code that talks to IMessageable gets this class's
        ''' shadowing version rather than the base class's.
        ''' </summary>
        Private Sub IMessageable_FireNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent
            FireNativeEvent(MsgEventArgs)
        End Sub

        ''' <summary>
        ''' Second stage of dispatch, mapping each message to an overridable On* method. It is
        ''' called from FireNativeEvent only when Processed is False, and IMessageable callers can
        ''' also call it directly to bypass the events.
        ''' </summary>
        Friend Shadows Sub FireClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs)
            Select Case MsgEventArgs.Message
                Case salWM.WM_LBUTTON_CLICK
                    OnClicked(MsgEventArgs)
                Case salWM.WM_LBUTTON_DOUBLECLICK
                    OnDoubleClicked(MsgEventArgs)
                Case salWM.WM_CREATE
                    OnCreate(MsgEventArgs)
                Case salWM.WM_DESTROY
                    OnDestroy(MsgEventArgs)
                Case salWM.WM_SETFOCUS
                    OnSetFocus(MsgEventArgs)
                Case salWM.WM_KILLFOCUS
                    OnKillFocus(MsgEventArgs)
                Case salWM.WM_TIMER
                    OnTimer(MsgEventArgs)
                Case salWM.WM_CONTEXTMENUCLICK
                    OnContextMenuClick(MsgEventArgs)
                Case salWM.WM_LBUTTONDOWN
                    OnWMLButtonDown(MsgEventArgs)
                Case salWM.WM_RBUTTONDOWN
                    OnWMRButtonDown(MsgEventArgs)
                Case salWM.WM_RBUTTONUP
                    OnWMRButtonUp(MsgEventArgs)
                Case salWM.WM_KEYUP
                    OnWMKeyUp(MsgEventArgs)
                Case salWM.WM_KEYDOWN
                    OnWMKeyDown(MsgEventArgs)
                Case salWM.WM_MOUSEMOVE
                    OnWMMouseMove(MsgEventArgs)
                Case salWM.WM_REPORTSTART
                    OnReportStart(MsgEventArgs)
                Case salWM.WM_REPORTFETCHINIT
                    OnReportFetchInit(MsgEventArgs)
                Case salWM.WM_REPORTFETCHNEXT
                    OnReportFetchNext(MsgEventArgs)
                Case salWM.WM_REPORTFINISH
                    OnReportFinish(MsgEventArgs)
                Case salWM.WM_REPORTNOTIFY
                    OnReportNotify(MsgEventArgs)
                Case salWM.WM_ANY_EDIT
                    OnAnyEdit(MsgEventArgs)
                Case salWM.WM_APPEXIT
                    OnAppExit(MsgEventArgs)
                Case salWM.WM_APPSTARTUP
                    OnAppStartup(MsgEventArgs)
                Case salWM.WM_CAPTION_DBLCLICK
                    OnCaptionDoubleClick(MsgEventArgs)
                Case salWM.WM_CLOSEFORM
                    OnCloseForm(MsgEventArgs)
                Case salWM.WM_COLUMN_SELECT_CLICK
                    OnColumnSelectClick(MsgEventArgs)
                Case salWM.WM_CORNER_CLICK
                    OnCornerClick(MsgEventArgs)
                Case salWM.WM_CORNER_DOUBLECLICK
                    OnCornerDoubleClick(MsgEventArgs)
                Case salWM.WM_COUNTROWS
                    OnCountRows(MsgEventArgs)
                ' Handler names do not always match event names: WM_DROPDOWN goes to
                ' OnDroppingDown and WM_PRINT to OnFormPrint.
                Case salWM.WM_DROPDOWN
                    OnDroppingDown(MsgEventArgs)
                Case salWM.WM_DROPFILES
                    OnDropFiles(MsgEventArgs)
                Case salWM.WM_ENDCELLTAB
                    OnEndCellTab(MsgEventArgs)
                Case salWM.WM_FETCH_DONE
                    OnFetchDone(MsgEventArgs)
                Case salWM.WM_FETCH_ROW
                    OnFetchRow(MsgEventArgs)
                Case salWM.WM_FIELD_EDIT
                    OnFieldEdit(MsgEventArgs)
                Case salWM.WM_HELP
                    OnHelp(MsgEventArgs)
                Case salWM.WM_PRINT
                    OnFormPrint(MsgEventArgs)
                Case salWM.WM_ROWHEADER_CLICK
                    OnRowHeaderClick(MsgEventArgs)
                Case salWM.WM_ROWHEADER_DBLCLICK
                    OnRowHeaderDoubleClick(MsgEventArgs)
                Case salWM.WM_ROW_VALIDATE
                    OnRowValidate(MsgEventArgs)
                Case salWM.WM_ROW_SETCONTEXT
                    OnRowSetContext(MsgEventArgs)
                Case salWM.WM_SCROLLBAR
                    OnScrollBar(MsgEventArgs)
                Case salWM.WM_SQL_ERROR
                    OnSqlError(MsgEventArgs)
                Case salWM.WM_VALIDATE
                    OnValidate(MsgEventArgs)
                Case salWM.WM_FORMACTIVATE
                    OnActivateForm(MsgEventArgs)
                Case salWM.WM_CREATE_COMPLETE
                    OnCreateComplete(MsgEventArgs)
                Case salWM.WM_FETCH_ROW_DONE
                    OnFetchRowDone(MsgEventArgs)
                Case salWM.WM_DRAGDROPPED
                    OnDragDropped(MsgEventArgs)
                Case salWM.WM_DRAGENTER
                    OnDragEnter(MsgEventArgs)
                ' Any message with no explicit case is forwarded to OnUserEvent only if its number
                ' is at or above WM_USER. Lower numbers without a case are dropped with no handler
                ' called.
                Case Else
                    If (MsgEventArgs.Message >= salWM.WM_USER) Then
                        OnUserEvent(MsgEventArgs)
                    End If
            End Select
        End Sub

        Private Sub IMessageable_FireClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireClassEvent
            FireClassEvent(MsgEventArgs)
        End Sub

        ''' <summary>
        ''' Dispatch for user-defined messages: the UserEvent subscribers run first, and OnUserEvent
        ''' runs only if none of them set Processed.
        ''' </summary>
        Protected Sub FireUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs)
            RaiseEvent UserEvent(MsgEventArgs)
            If MsgEventArgs.Processed = False Then
                OnUserEvent(MsgEventArgs)
            End If
        End Sub

        Private Sub IMessageable_FireUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireUserEvent
            FireUserEvent(MsgEventArgs)
        End Sub

        ''' <summary>
        ''' Empty default, so unhandled user messages do nothing. Derived classes override it to act
        ''' on WM_USER-range messages coming from FireUserEvent or FireClassEvent.
        ''' </summary>
        Protected Overridable Sub OnUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs)
        End Sub
#End Region
#Region "Sal Platform Independent"

        Friend ReadOnly Property hwnd() As Int32 Implements IMessageable.hwnd
            Get
                ' IMessageable exposes the handle as a 32-bit integer, so the native handle is
                ' narrowed with ToInt32 here.
                Return Me.Handle.ToInt32()
            End Get
        End Property


#End Region

#End Region

#Region "Sal MDI helpers"
        ''' <summary>
        ''' Finds the nearest enclosing control that can resolve variables. Example: list box inside
        ''' a panel inside a form, where only the form implements IVarLookupParent. The
        ''' direct-parent test fails on the panel, the loop starts at the form and returns it. With
        ''' no parent or no matching ancestor the result is Nothing.
        ''' </summary>
        Public Function GetParent() As SalSystem.IVarLookupParent Implements IVarLookupWindow.GetParent
            Try
                ' The direct parent is tested on its own, so the loop below starts one level
                ' higher, at the grandparent.
                If TypeOf (Me.ParentControl) Is SalSystem.IVarLookupParent Then Return Me.ParentControl
                If Me.ParentControl IsNot Nothing Then
                    Dim tempControl As Wpf.Emulation.IControl = Me.ParentControl.ParentControl
                    While tempControl IsNot Nothing
                        If TypeOf (tempControl) Is SalSystem.IVarLookupParent Then
                            Return tempControl
                        End If
                        tempControl = tempControl.ParentControl
                    End While
                End If
            Catch ex As Exception
                ' Any exception while walking the chain is traced and swallowed, and the caller
                ' gets Nothing, as if no parent had been found.
                SalTrace.WriteLine("SalListBox", "GetParent", ex.Message, System.Diagnostics.TraceLevel.Error)
            End Try
            Return Nothing
        End Function
#End Region

#Region "Sal Reflection helper"
        Public Function LateGet(ByVal varName As String) As Object Implements IVariableLookup.LateGet
            ' One-argument form: a missing name is not treated as an error.
            Return LateGet(varName, False)
        End Function

        Public Function LateGet(ByVal varName As String, ByVal errorOnNotFound As Boolean) As Object Implements IVariableLookup.LateGet
            Dim returnValue As Object = Nothing
            ' The helper reports success through its Boolean result and writes the value into
            ' returnValue. On failure Nothing is returned, so callers cannot tell a missing
            ' variable from one whose value is Nothing.
            If SalReflection.LateGetHelper(Me, varName, returnValue, errorOnNotFound) Then
                Return returnValue
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' One-argument form: writing an unknown name is not treated as an error.
        ''' </summary>
        Public Sub LateSet(ByVal varName As String, ByVal newValue As Object) Implements IVariableLookup.LateSet
            LateSet(varName, newValue, False)
        End Sub

        Public Sub LateSet(ByVal varName As String, ByVal newValue As Object, ByVal errorOnNotFound As Boolean) Implements IVariableLookup.LateSet
            ' The helper's result is not checked here. Whether a failed write is reported depends
            ' only on errorOnNotFound inside the helper.
            SalReflection.LateSetHelper(Me, varName, newValue, errorOnNotFound)
        End Sub
#End Region

#Region "ISalDragDrop Implementation"

        Public Function GetDragDropValue() As Object Implements ISalDragDrop.GetDragDropValue
            ' Reads SelectedValue through the WPF Selector view of this control. With no selected
            ' item this is Nothing, so a drag from an empty selection carries no value.
            Return CType(Me, System.Windows.Controls.Primitives.Selector).SelectedValue
        End Function

        ''' <summary>
        ''' Accepts a dropped value as the list box text. Nothing clears it, a Windows Forms data
        ''' object supplies its string-format data, and a plain string is used as is. Any other type
        ''' is ignored and leaves Text unchanged.
        ''' </summary>
        Public Sub SetDragDropValue(ByVal obj As Object) Implements ISalDragDrop.SetDragDropValue
            If obj Is Nothing Then
                Me.Text = String.Empty
            ElseIf TypeOf obj Is System.Windows.Forms.IDataObject Then
                Dim oData As System.Windows.Forms.IDataObject = obj
                ' IDataObject.GetData returns Nothing when no string format is present, so Text is
                ' then set to Nothing rather than left as it was.
                Me.Text = oData.GetData(GetType(String))
            ElseIf TypeOf obj Is String Then
                Me.Text = obj
            End If
        End Sub

#End Region

#Region "ClassName Emulation"

        ' Summary:
        '     Gets the class name of the element. 
        '
        ' Returns:
        '     The class name of the element.
        Public Function WindowClassName() As String Implements ISalWindow.WindowClassName
            ' GetType returns the runtime type, so a subclass reports its own name, for example
            ' "MyList" rather than "SalListBox". When m_AltRoot is set, that object's type name is
            ' reported instead. Any exception is traced and an empty string is returned.
            Try
                If (Me.m_AltRoot Is Nothing) Then
                    Return Me.GetType.Name
                Else
                    Return Me.m_AltRoot.GetType.Name
                End If
            Catch ex As Exception
                SalTrace.WriteLine("SalListBox", "WindowClassName", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
                Return ""
            End Try
        End Function

#End Region

    End Class
End Namespace
