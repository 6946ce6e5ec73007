' Defines what a SAL control adds on top of a window: clearing its value, tracking user edits, and
' tab order. It also covers a companion label that is shown, hidden, enabled and disabled together
' with the control, clipboard and undo commands with their availability checks, and accepting
' dropped files. It takes on the variable lookup contract from SalSystem as well.
Namespace Windows

Public Interface ISalControl
    Inherits ISalWindow
    Inherits Elmerio.TD.Runtime.SalSystem.IVarLookupControl

    Function ClearField() As Boolean
    ''' <summary>
    ''' Set when the user changed the value since the program last cleared it.
    ''' </summary>
    Property IsEdited() As Boolean
    Function VisWinSetTabOrder(InsertAfterControl As ISalControl) As Boolean
    Function GetControlLabelText(ByRef strText As String, intMaxLength As Long) As Long
    Function SetControlLabelText(strText As String) As Boolean
    Function ShowControlAndLabel() As Boolean
    Function HideControlAndLabel() As Boolean
    Sub InitializeLabel()
    Function EnableControlAndLabel() As Boolean
    Function DisableControlAndLabel() As Boolean
    Function Can_Cut() As Boolean
    Function Can_Paste() As Boolean
    Function Can_Undo() As Boolean
    Function Cleared() As Boolean
    Function Copied() As Boolean
    Function C_u_t() As Boolean
    Function Pasted() As Boolean
    Function Undone() As Boolean
    Function GetWindowLabel() As ISalWindow
    Function DropFilesAcceptFiles(bAccept As Boolean) As Boolean
End Interface

End Namespace
