' Connects a grid column to the runtime's message dispatch. Each incoming window message or
' runtime notification is first offered to subscribers of a matching public event. If none of them
' marked it processed, it then goes to an overridable class method. FireNativeEvent is the entry
' point and hands unprocessed messages to FireClassEvent, which also sends unlisted codes at or
' above WM_USER to OnUserEvent; FireUserEvent applies the same two-stage order to the UserEvent
' event. The arguments object is passed ByRef through every stage, so the Processed flag set by
' one stage is what the next stage reads.
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Windows.Interop.Windows.API
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.Wpf.Emulation.Primitives


Namespace Windows
    Partial Public Class SalColumn
        Implements ISalField, ISalList, ISalCheckable, IMessageable, IVarLookupColumn

        ''' <summary>
        ''' Entry point for a message aimed at this column. The Select below raises at most one
        ''' event per message code, and codes it does not list raise nothing. Processed is checked
        ''' only after the event returns, so a subscriber that sets it suppresses the class-level
        ''' handler, and leaving it unset lets the message continue to FireClassEvent. For a code
        ''' that raises no event here, the fallback depends only on the Processed value the caller
        ''' passed in.
        ''' </summary>
        Friend Sub FireNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent
            ' Route the messages
            Select Case MsgEventArgs.Message
                Case WM_Types.WM_USER_EDIT
                    RaiseEvent AnyEdit(MsgEventArgs)
                Case WM_Types.WM_USER_CREATE
                    RaiseEvent Create(MsgEventArgs)
                Case WM_Types.WM_USER_COLUMN_SELECT_CLICK
                    RaiseEvent ColumnSelectClick(MsgEventArgs)
                Case WM_Types.WM_USER_CAPTION_DOUBLECLICK
                    RaiseEvent CaptionDoubleClick(MsgEventArgs)
                Case WM_Types.WM_USER_CLICKED
                    RaiseEvent Clicked(MsgEventArgs)
                Case WM_Types.WM_USER_CORNER_CLICK
                    RaiseEvent CornerClick(MsgEventArgs)
                Case WM_Types.WM_USER_CREATE_COMPLETE
                    RaiseEvent CreateComplete(MsgEventArgs)
                Case WM_Types.WM_USER_DESTROY
                    RaiseEvent Destroy(MsgEventArgs)
                Case WM_Types.WM_USER_DOUBLECLICKED
                    RaiseEvent DoubleClicked(MsgEventArgs)
                Case WM_Types.WM_USER_DROPPING_DOWN
                    RaiseEvent DroppingDown(MsgEventArgs)
                Case WM_Types.WM_DROPFILES
                    RaiseEvent DropFiles(MsgEventArgs)
                Case WM_Types.WM_USER_FIELDEDIT
                    RaiseEvent FieldEdit(MsgEventArgs)
                Case WM_Types.WM_USER_KILLFOCUS
                    RaiseEvent KillFocus(MsgEventArgs)
                Case WM_Types.WM_USER_SETFOCUS
                    RaiseEvent SetFocus(MsgEventArgs)
                Case WM_Types.WM_USER_VALIDATE
                    RaiseEvent Validate(MsgEventArgs)
                Case WM_Types.WM_USER_CONTEXTMENUCLICK
                    RaiseEvent ContextMenuClick(MsgEventArgs)
                Case WM_Types.WM_CHAR
                    RaiseEvent WMChar(MsgEventArgs)
                Case WM_Types.WM_KEYDOWN
                    RaiseEvent WMKeyDown(MsgEventArgs)
                Case WM_Types.WM_KEYUP
                    RaiseEvent WMKeyUp(MsgEventArgs)
                Case WM_Types.WM_LBUTTONDOWN
                    RaiseEvent WMLButtonDown(MsgEventArgs)
                Case WM_Types.WM_RBUTTONDOWN
                    RaiseEvent WMRButtonDown(MsgEventArgs)
                Case WM_Types.WM_RBUTTONUP
                    RaiseEvent WMRButtonUp(MsgEventArgs)
                Case WM_Types.WM_LBUTTONDBLCLK
                    RaiseEvent WMLButtonDblClk(MsgEventArgs)
                Case WM_Types.WM_RBUTTONDBLCLK
                    RaiseEvent WMRButtonDblClk(MsgEventArgs)
                ' WM_MOUSEMOVE has no case in FireClassEvent, so an unprocessed mouse move lands
                ' in that method's Case Else and reaches OnUserEvent only if its code is not below
                ' WM_USER.
                Case WM_Types.WM_MOUSEMOVE
                    RaiseEvent WMMouseMove(MsgEventArgs)
                Case WM_Types.WM_APPEXIT
                    RaiseEvent AppExit(MsgEventArgs)
                Case WM_Types.WM_APPSTARTUP
                    RaiseEvent AppStartup(MsgEventArgs)
                Case WM_Types.WM_CLOSE
                    RaiseEvent CloseForm(MsgEventArgs)
                Case WM_Types.WM_USER_CORNER_DOUBLECLICK
                    RaiseEvent CornerDoubleClick(MsgEventArgs)
                Case WM_Types.WM_USER_COUNTROWS
                    RaiseEvent CountRows(MsgEventArgs)
                Case WM_Types.WM_USER_ENDCELLTAB
                    RaiseEvent EndCellTab(MsgEventArgs)
                Case WM_Types.WM_USER_FETCHDONE
                    RaiseEvent FetchDone(MsgEventArgs)
                ' This case raises FetchRow while the class stage calls OnFetchedRow, so match the
                ' two Select blocks by message code rather than by name when adding a message.
                Case WM_Types.WM_USER_FETCHROW
                    RaiseEvent FetchRow(MsgEventArgs)
                Case WM_Types.WM_USER_HELP
                    RaiseEvent Help(MsgEventArgs)
                Case WM_Types.WM_USER_PRINT
                    RaiseEvent Print(MsgEventArgs)
                Case WM_Types.WM_USER_REPORT_FETCH_INIT
                    RaiseEvent ReportFetchInit(MsgEventArgs)
                Case WM_Types.WM_USER_REPORT_FETCH_NEXT
                    RaiseEvent ReportFetchNext(MsgEventArgs)
                Case WM_Types.WM_USER_REPORT_FINISH
                    RaiseEvent ReportFinish(MsgEventArgs)
                Case WM_Types.WM_USER_REPORT_NOTIFY
                    RaiseEvent ReportNotify(MsgEventArgs)
                Case WM_Types.WM_USER_REPORT_START
                    RaiseEvent ReportStart(MsgEventArgs)
                Case WM_Types.WM_USER_ROWHEADERCLICK
                    RaiseEvent RowHeaderClick(MsgEventArgs)
                Case WM_Types.WM_USER_ROWHEADERDOUBLECLICK
                    RaiseEvent RowHeaderDoubleClick(MsgEventArgs)
                Case WM_Types.WM_USER_ROWVALIDATE
                    RaiseEvent RowValidate(MsgEventArgs)
                Case WM_Types.WM_USER_SCROLLBAR
                    RaiseEvent ScrollBar(MsgEventArgs)
                Case WM_Types.WM_USER_SQL_ERROR
                    RaiseEvent SqlError(MsgEventArgs)
                Case WM_Types.WM_TIMER
                    RaiseEvent Timer(MsgEventArgs)
                Case WM_Types.WM_ACTIVATE
                    RaiseEvent ActivateForm(MsgEventArgs)
                Case WM_Types.WM_USER_DRAGCANAUTOSTART
                    RaiseEvent DragCanAutoStart(MsgEventArgs)
                Case WM_Types.WM_USER_DRAGSTART
                    RaiseEvent DragStart(MsgEventArgs)
                Case WM_Types.WM_USER_DRAGEND
                    RaiseEvent DragEnd(MsgEventArgs)
                Case WM_Types.WM_USER_DRAGNOTIFY
                    RaiseEvent DragNotify(MsgEventArgs)
                Case WM_Types.WM_USER_DRAGEXIT
                    RaiseEvent DragExit(MsgEventArgs)
                Case WM_Types.WM_USER_DRAGMOVE
                    RaiseEvent DragMove(MsgEventArgs)
                Case WM_Types.WM_USER_DRAGENTER
                    RaiseEvent DragEnter(MsgEventArgs)
            End Select

            ' If not processed then Fire the class event
            If Not (MsgEventArgs.Processed) Then
                ' Runs at most once per message, after every subscriber of the matching event has
                ' returned.
                FireClassEvent(MsgEventArgs)
            End If
        End Sub

        ''' <summary>
        ''' Second stage of dispatch that maps the message code to the matching On* method. It does
        ''' not read Processed itself, so any caller other than FireNativeEvent invokes the handler
        ''' unconditionally. Because the arguments are ByRef, changes the handler makes to them
        ''' reach the caller.
        ''' </summary>
        Friend Sub FireClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireClassEvent
            ' Route the messages

            ' Route the message
            Select Case MsgEventArgs.Message
                Case WM_Types.WM_USER_EDIT
                    OnAnyEdit(MsgEventArgs)
                Case WM_Types.WM_USER_CREATE
                    OnCreate(MsgEventArgs)
                Case WM_Types.WM_USER_CREATE_COMPLETE
                    OnCreateComplete(MsgEventArgs)
                Case WM_Types.WM_USER_CAPTION_DOUBLECLICK
                    OnCaptionDoubleClick(MsgEventArgs)
                Case WM_Types.WM_USER_CLICKED
                    OnClicked(MsgEventArgs)
                Case WM_Types.WM_USER_COLUMN_SELECT_CLICK
                    OnColumnSelectClick(MsgEventArgs)
                Case WM_Types.WM_USER_CORNER_CLICK
                    OnCornerClick(MsgEventArgs)
                Case WM_Types.WM_USER_DESTROY
                    OnDestroy(MsgEventArgs)
                Case WM_Types.WM_USER_DOUBLECLICKED
                    OnDoubleClicked(MsgEventArgs)
                Case WM_Types.WM_USER_DROPPING_DOWN
                    OnDroppingDown(MsgEventArgs)
                Case WM_Types.WM_DROPFILES
                    OnDropFiles(MsgEventArgs)
                Case WM_Types.WM_USER_FIELDEDIT
                    OnFieldEdit(MsgEventArgs)
                Case WM_Types.WM_USER_KILLFOCUS
                    OnKillFocus(MsgEventArgs)
                Case WM_Types.WM_USER_SETFOCUS
                    OnSetFocus(MsgEventArgs)
                Case WM_Types.WM_USER_VALIDATE
                    OnValidate(MsgEventArgs)
                Case WM_Types.WM_USER_CONTEXTMENUCLICK
                    OnContextMenuClick(MsgEventArgs)
                Case WM_Types.WM_CHAR
                    OnWMChar(MsgEventArgs)
                Case WM_Types.WM_KEYDOWN
                    OnWMKeyDown(MsgEventArgs)
                Case WM_Types.WM_KEYUP
                    OnWMKeyUp(MsgEventArgs)
                Case WM_Types.WM_LBUTTONDOWN
                    OnWMLButtonDown(MsgEventArgs)
                Case WM_Types.WM_RBUTTONDOWN
                    OnWMRButtonDown(MsgEventArgs)
                Case WM_Types.WM_RBUTTONUP
                    OnWMRButtonUp(MsgEventArgs)
                Case WM_Types.WM_LBUTTONDBLCLK
                    OnWMLButtonDblClk(MsgEventArgs)
                Case WM_Types.WM_RBUTTONDBLCLK
                    OnWMRButtonDblClk(MsgEventArgs)
                Case WM_Types.WM_APPEXIT
                    OnAppExit(MsgEventArgs)
                Case WM_Types.WM_APPSTARTUP
                    OnAppStartup(MsgEventArgs)
                Case WM_Types.WM_CLOSE
                    OnCloseForm(MsgEventArgs)
                Case WM_Types.WM_USER_CORNER_DOUBLECLICK
                    OnCornerDoubleClick(MsgEventArgs)
                Case WM_Types.WM_USER_COUNTROWS
                    OnCountRows(MsgEventArgs)
                Case WM_Types.WM_USER_ENDCELLTAB
                    OnEndCellTab(MsgEventArgs)
                Case WM_Types.WM_USER_FETCHDONE
                    OnFetchDone(MsgEventArgs)
                Case WM_Types.WM_USER_FETCHROW
                    OnFetchedRow(MsgEventArgs)
                Case WM_Types.WM_USER_HELP
                    OnHelp(MsgEventArgs)
                Case WM_Types.WM_USER_PRINT
                    OnPrint(MsgEventArgs)
                Case WM_Types.WM_USER_REPORT_FETCH_INIT
                    OnReportFetchInit(MsgEventArgs)
                Case WM_Types.WM_USER_REPORT_FETCH_NEXT
                    OnReportFetchNext(MsgEventArgs)
                Case WM_Types.WM_USER_REPORT_FINISH
                    OnReportFinish(MsgEventArgs)
                Case WM_Types.WM_USER_REPORT_NOTIFY
                    OnReportNotify(MsgEventArgs)
                Case WM_Types.WM_USER_REPORT_START
                    OnReportStart(MsgEventArgs)
                Case WM_Types.WM_USER_ROWHEADERCLICK
                    OnRowHeaderClick(MsgEventArgs)
                Case WM_Types.WM_USER_ROWHEADERDOUBLECLICK
                    OnRowHeaderDoubleClick(MsgEventArgs)
                Case WM_Types.WM_USER_ROWVALIDATE
                    OnRowValidate(MsgEventArgs)
                Case WM_Types.WM_USER_SCROLLBAR
                    OnScrollBar(MsgEventArgs)
                Case WM_Types.WM_USER_SQL_ERROR
                    OnSqlError(MsgEventArgs)
                Case WM_Types.WM_TIMER
                    OnTimer(MsgEventArgs)
                Case WM_Types.WM_ACTIVATE
                    OnActivateForm(MsgEventArgs)
                ' WM_USER_DRAGDROP has a case only in this Select, so its handler is reached
                ' through FireNativeEvent's fallback without any public event being raised first.
                Case WM_Types.WM_USER_DRAGDROP
                    OnDragDropped(MsgEventArgs)
                Case WM_Types.WM_USER_DRAGCANAUTOSTART
                    OnDragCanAutoStart(MsgEventArgs)
                Case WM_Types.WM_USER_DRAGSTART
                    OnDragStart(MsgEventArgs)
                Case WM_Types.WM_USER_DRAGEND
                    OnDragEnd(MsgEventArgs)
                Case WM_Types.WM_USER_DRAGNOTIFY
                    OnDragNotify(MsgEventArgs)
                Case WM_Types.WM_USER_DRAGEXIT
                    OnDragExit(MsgEventArgs)
                Case WM_Types.WM_USER_DRAGMOVE
                    OnDragMove(MsgEventArgs)
                Case WM_Types.WM_USER_DRAGENTER
                    OnDragEnter(MsgEventArgs)

                ' Codes with no case here are either user-level messages or ignored. An unlisted
                ' code at or above WM_USER goes to OnUserEvent, and an unlisted code below it is
                ' dropped without any handler running.
                Case Else ' unknow window message
                    ' If this is a user defined message then fire the user event
                    If (MsgEventArgs.Message >= WM_Types.WM_USER) Then
                        ' This path skips the UserEvent event; only FireUserEvent raises that
                        ' before calling OnUserEvent.
                        OnUserEvent(MsgEventArgs)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Helper function for firing user events
        ''' </summary>
        ''' <param name="MsgEventArgs"></param>
        ''' <remarks></remarks>
        Protected Sub FireUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireUserEvent
            ' Fire the event
            RaiseEvent UserEvent(MsgEventArgs)

            ' Fire the virtaul method if it is not processed
            If Not (MsgEventArgs.Processed) Then
                ' UserEvent subscribers run first, and the overridable handler runs only if none
                ' set Processed, the same order FireNativeEvent uses.
                OnUserEvent(MsgEventArgs)
            End If
        End Sub

        ''' <summary>
        ''' Does nothing by default, so user-level messages are discarded unless a derived class
        ''' overrides it. It is reached both from FireClassEvent's fallback and from FireUserEvent.
        ''' </summary>
        Protected Overridable Sub OnUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs)

        End Sub

        'not implemnted
        Friend ReadOnly Property hwnd() As Integer Implements IMessageable.hwnd
            Get
                ' Every read writes a warning to the trace, so code that queries hwnd repeatedly
                ' adds one trace entry per query.
                SalTrace.WriteLine("SalColumn", "hwnd", "Property is not implemented for this class.", TraceLevel.Warning)
                ' Callers get 0 instead of an exception, so code that uses IMessageable
                ' generically keeps running but never receives a usable handle from a column.
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Turns a cell value into text. Nothing becomes the empty string, and a Boolean becomes
        ''' lowercase "true" or "false". Any other value uses its own ToString. For check-box and
        ''' radio-button columns the result is then reduced to one of the column's two configured
        ''' values.
        ''' </summary>
        Friend Function ConvertToTextValue(objVal As Object) As String

            ' Stays empty when objVal is Nothing, which the check-box branch below then treats as
            ' unchecked.
            Dim sReturnVal As String = String.Empty
            Dim bBoxVal As Boolean
            If Not (objVal Is Nothing) Then
                ' Booleans are handled separately because Boolean.ToString yields "True" or
                ' "False". Writing fixed lowercase text produces the "true" that the check-box
                ' branch compares against.
                If TypeOf objVal Is Boolean Then
                    bBoxVal = CBool(objVal)
                    If bBoxVal = True Then
                        sReturnVal = "true"
                    Else
                        sReturnVal = "false"
                    End If
                Else
                    sReturnVal = objVal.ToString
                End If
            End If


            ' The type test is made on m_MySalColumn, not on this class. Any text other than
            ' "true" maps to the unchecked value. For example, True gives "true" and then
            ' CheckBoxValue, while False, Nothing or the number 1 give "false", "" or "1" and then
            ' UnCheckBoxValue. A String "true" also counts as checked, since ToString returns it
            ' unchanged.
            If TypeOf m_MySalColumn Is CheckBoxColumn OrElse TypeOf m_MySalColumn Is RadioButtonColumn Then
                If sReturnVal = "true" Then
                    sReturnVal = CheckBoxValue
                Else
                    sReturnVal = UnCheckBoxValue
                End If
            End If

            ' For other column types the converted text is returned unchanged.
            Return sReturnVal

        End Function


    End Class
End Namespace
