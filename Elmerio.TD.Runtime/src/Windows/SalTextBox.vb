Namespace Windows

''' <summary>
''' The data field of a form, base of the typed fields (string, number, date, binary). It is the
''' rich text box's field, with its formats, masks and ISalField members.
''' </summary>
Public Class SalTextBox
    Inherits SalRichTextBox
    Implements IMessageable

    ''' <summary>
    ''' A data field is one line, without the rich text box's ruler, toolbars and status bar; the
    ''' program turns them on where it wants them.
    ''' </summary>
    Public Sub New()
        ' These defaults are set in the constructor, so any assignment made to the same properties
        ' after the field is created overrides them.
        Multiline = False
        IsRulerVisible = False
        IsToolBarVisible = False
        StatusBarVisible = False
    End Sub

    ''' <summary>
    ''' The message events of a data field, which the compiled program attaches to through
    ''' SalTextBox/<Event>EventHandler; SalMessageDispatch raises them, then the field's class handler.
    ''' </summary>
    Public Shadows Event ActivateForm(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Each event here is declared Shadows, so it hides any same-named event of the base classes. A
    ''' handler attached through a SalTextBox reference joins this event, and raising a base class's
    ''' event of that name does not reach it.
    ''' </summary>
    Public Shadows Event AnyEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AppExit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AppStartup(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CaptionDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Clicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CloseForm(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Create(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CreateComplete(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ColumnSelectClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ContextMenuClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CornerClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CornerDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CountRows(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Destroy(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Dock(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockChange(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockResize(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockResizeNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DoubleClicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragDropped(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragEnter(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DroppingDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DropFiles(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event EndCellTab(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FieldEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchRow(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchRowDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Help(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event KillFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Print(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFetchInit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFetchNext(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFinish(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowHeaderClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowHeaderDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowValidate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowSetContext(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ScrollBar(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event SetFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event SqlError(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Timer(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Validate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CustControlCmd(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragCanAutoStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragEnd(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragExit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragMove(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event TabChange(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RTFFileModified(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RTFFileExists(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavResize(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ItemExpanded(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ItemCollapsed(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavGroupExpanded(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavGroupCollapsed(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavChange(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event XMLRowDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event WPFEvent(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NetException(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' FireFieldUserEvent names this event by the string "UserEvent" when it calls
    ''' SalMessageDispatch.RaiseNamedEvent, so this name and that string must stay the same.
    ''' </summary>
    Public Shadows Event UserEvent(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    ''' <summary>
    ''' This is a private implementation of IMessageable.FireNativeEvent, so callers can reach it
    ''' only through the interface. It passes the field itself as the sender, so the dispatcher
    ''' works on this field's events.
    ''' </summary>
    Private Sub FireFieldNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent
        SalMessageDispatch.FireNativeEvent(Me, MsgEventArgs)
    End Sub

    ''' <summary>
    ''' The implementing method is named FireFieldClassEvent, so inside the class the name
    ''' FireClassEvent refers to another member in scope, not to this method. The call below is
    ''' therefore not recursive.
    ''' </summary>
    Private Sub FireFieldClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireClassEvent
        FireClassEvent(MsgEventArgs)
    End Sub

    ''' <summary>
    ''' The handlers attached to UserEvent run first. OnUserEvent is the fallback and runs only when
    ''' those handlers leave Processed False. For example, if one handler sets Processed to True,
    ''' OnUserEvent is skipped for that message.
    ''' </summary>
    Private Sub FireFieldUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireUserEvent
        SalMessageDispatch.RaiseNamedEvent(Me, "UserEvent", MsgEventArgs)
        If Not MsgEventArgs.Processed Then OnUserEvent(MsgEventArgs)
    End Sub

    ''' <summary>
    ''' This gives the interface the control's own hwnd under the interface's member name. Because
    ''' the implementing name differs, the hwnd read below is the inherited property, not this one.
    ''' </summary>
    Private ReadOnly Property FieldHwnd() As Integer Implements IMessageable.hwnd
        Get
            Return hwnd
        End Get
    End Property

    ''' <summary>
    ''' The value of a binary field, which has no text of its own.
    ''' </summary>
    Protected m_TextBoxBinary As Byte()

    ''' <summary>
    ''' Code that branches on ControlType sees this control as a data field, not as the rich text
    ''' box it inherits from.
    ''' </summary>
    Public Overrides ReadOnly Property ControlType() As Long
        Get
            Return SalWindows.TYPE_DataField
        End Get
    End Property

    ''' <summary>
    ''' A long string field reports DT_LongString.
    ''' </summary>
    Public Property StringType() As Wpf.Emulation.StringType

    ''' <summary>
    ''' The picture while the format is FMT_Picture, otherwise the format's name without "FMT_".
    ''' Setting a name sets that format; any other text becomes the picture.
    ''' </summary>
    Public Property ExtendedFormat() As String
        Get
            ' The early return keeps a picture format from coming out as the bare word "Picture";
            ' the caller gets the picture text itself.
            If Format = SalFormat.Format.FMT_Picture Then Return Picture
            ' Substring(4) removes the four characters "FMT_" from the enum member's name. For
            ' example, a format whose member name is FMT_Abc reads as "Abc".
            Return Format.ToString().Substring(4)
        End Get
        Set(ByVal value As String)
            ' ToFomratEnum fills both fmt and pic through its arguments. The value is either a
            ' format name or picture text.
            Dim fmt As SalFormat.Format
            ' pic starts as Nothing and is filled only by the call below. It is read only when fmt
            ' comes back as FMT_Picture.
            Dim pic As String = Nothing
            SalFormat.ToFomratEnum(value, fmt, pic)
            ' On the picture branch only Picture is assigned, and Format is not assigned here. On
            ' the other branch only Format is assigned, and Picture is not touched.
            If fmt = SalFormat.Format.FMT_Picture Then
                Picture = pic
            Else
                Format = fmt
            End If
        End Set
    End Property
End Class

End Namespace
