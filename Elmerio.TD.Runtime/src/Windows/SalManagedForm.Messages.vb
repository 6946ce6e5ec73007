Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalManagedForm
    Implements IMessageable

    ''' <summary>
    ''' Raises the message's event; unless a handler marked it Processed, the class handler runs.
    ''' </summary>
    Friend Sub FireNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent
        ' The form passes itself to the shared SalMessageDispatch, so the dispatch reaches the
        ' events and On handlers of the actual derived form class. Because the args are passed
        ' ByRef, the caller sees the final Processed state.
        SalMessageDispatch.FireNativeEvent(Me, MsgEventArgs)
    End Sub

    ''' <summary>
    ''' Calls the class handler of the message; the program's own messages go to OnUserEvent.
    ''' </summary>
    Friend Sub FireClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireClassEvent
        ' The class handler is chosen by the dispatcher, and the overridable On methods below are
        ' what it can run. A form class changes behaviour by overriding them, not by editing this
        ' method.
        SalMessageDispatch.FireClassEvent(Me, MsgEventArgs)
    End Sub

    ''' <summary>
    ''' UserEvent is raised first; OnUserEvent runs unless a handler marked the message Processed.
    ''' </summary>
    Friend Sub FireUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireUserEvent
        ' The event is raised by its name string, so this line and the UserEvent event name must
        ' stay in step. All attached handlers run before Processed is checked.
        SalMessageDispatch.RaiseNamedEvent(Me, "UserEvent", MsgEventArgs)
        ' If no handler set Processed, OnUserEvent runs after the UserEvent handlers, never before
        ' them.
        If Not MsgEventArgs.Processed Then OnUserEvent(MsgEventArgs)
    End Sub

    ''' <summary>
    ''' The class handlers of the form's messages. A form class of the program overrides those it
    ''' handles; the rest do nothing.
    ''' </summary>
    Protected Overridable Sub OnActivate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' Every base handler here is empty. An override therefore loses nothing by not calling MyBase,
    ''' and a message with no override has no class-level effect.
    ''' </summary>
    Protected Overridable Sub OnAnyEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnAppExit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnAppStartup(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCaptionDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnClicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCloseForm(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' The base OnCreate does nothing. Any set-up a form needs on this message belongs in its
    ''' override, or in a Create event handler that runs first.
    ''' </summary>
    Protected Overridable Sub OnCreate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCreateComplete(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnColumnSelectClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnContextMenuClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCornerClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCornerDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCountRows(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDestroy(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDock(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDockChange(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDockResize(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDockResizeNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDoubleClicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragDropped(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragEnter(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDroppingDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDropFiles(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnEndCellTab(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFieldEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFetchDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' OnFetchRow runs once for each dispatched FetchRow message whose event handlers did not mark
    ''' it Processed.
    ''' </summary>
    Protected Overridable Sub OnFetchRow(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFetchRowDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnHelp(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnKillFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnPrint(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportFetchInit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportFetchNext(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportFinish(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowHeaderClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowHeaderDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowValidate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowSetContext(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnScrollBar(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnSetFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' The base OnSqlError does nothing. Unless a handler or override acts, the message passes
    ''' without effect.
    ''' </summary>
    Protected Overridable Sub OnSqlError(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' Timer messages come through the same dispatch, so a Timer event handler that sets Processed
    ''' suppresses this override for that message.
    ''' </summary>
    Protected Overridable Sub OnTimer(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnValidate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCustControlCmd(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragCanAutoStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragEnd(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragExit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragMove(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnTabChange(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRTFFileModified(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRTFFileExists(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnNavResize(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnItemExpanded(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnItemCollapsed(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnNavGroupExpanded(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnNavGroupCollapsed(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnNavChange(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnXMLRowDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' The WPFEvent class handler has the same signature as the rest. It receives whatever the
    ''' dispatcher put into the args.
    ''' </summary>
    Protected Overridable Sub OnWPFEvent(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnNetException(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' Only FireUserEvent calls this handler, and only after the UserEvent event. An override must
    ''' tell the program's messages apart using the args, since all of them share this one method.
    ''' </summary>
    Protected Overridable Sub OnUserEvent(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' The handle is looked up through SalControlWindow.Hwnd on every read rather than cached. The
    ''' value therefore follows whatever that lookup returns at the moment of the call.
    ''' </summary>
    Public ReadOnly Property hwnd() As Integer Implements IMessageable.hwnd
        Get
            Return SalControlWindow.Hwnd(Me)
        End Get
    End Property

End Class
End Namespace
