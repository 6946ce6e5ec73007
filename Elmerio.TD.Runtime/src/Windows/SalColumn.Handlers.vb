' Empty overridable handlers give a column class of the program a hook for each message it may
' receive, and a message with no override has no effect here. Each handler takes the message's
' WindowsMsgEventArgs as its only parameter. The handler names follow the event names of the
' runtime's message table, not the SAM constants. A lookup like SalMessageDispatch.FireClassEvent
' searches public and non-public instance methods for On plus the message's name with one
' WindowsMsgEventArgs parameter. Such a lookup finds a Protected override only if its name and
' parameter type stay exactly as here.
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalColumn

    ''' <summary>
    ''' The message handlers FireClassEvent calls, one per message. A column class of the program
    ''' overrides those it handles; the rest do nothing.
    ''' </summary>
    Protected Overridable Sub OnActivateForm(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnAnyEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnAppExit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnAppStartup(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCaptionDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' In SalMessageDispatch's table SAM_Click is named Clicked, so On plus that name gives this
    ''' method rather than OnClick.
    ''' </summary>
    Protected Overridable Sub OnClicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' SAM_Close is named CloseForm in that table, so the close message maps here and not to an
    ''' OnClose.
    ''' </summary>
    Protected Overridable Sub OnCloseForm(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnColumnSelectClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' SAM_ContextMenu carries the name ContextMenuClick in that table, hence this handler's name.
    ''' </summary>
    Protected Overridable Sub OnContextMenuClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCornerClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCornerDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCountRows(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCreate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCreateComplete(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDestroy(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' SAM_DoubleClick is named DoubleClicked in that table, which gives this method's name.
    ''' </summary>
    Protected Overridable Sub OnDoubleClicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' SAM_CanAutoStart maps to DragCanAutoStart in that table, so the name gains the Drag prefix
    ''' that the constant lacks.
    ''' </summary>
    Protected Overridable Sub OnDragCanAutoStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' SAM_DragDrop is named DragDropped in that table, so this is its handler rather than an
    ''' OnDragDrop.
    ''' </summary>
    Protected Overridable Sub OnDragDropped(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragEnd(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragEnter(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragExit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragMove(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDropFiles(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' SAM_DropDown is named DroppingDown in that table, which yields this method's name.
    ''' </summary>
    Protected Overridable Sub OnDroppingDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnEndCellTab(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFetchDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFetchedRow(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFieldEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnHelp(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnKillFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnPrint(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportFetchInit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportFetchNext(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportFinish(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowHeaderClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowHeaderDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowValidate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnScrollBar(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnSetFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnSqlError(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnTimer(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnValidate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMChar(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMKeyDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMKeyUp(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMLButtonDblClk(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMLButtonDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMRButtonDblClk(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMRButtonDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWMRButtonUp(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

End Class
End Namespace
