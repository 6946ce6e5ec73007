' Declares what a window with child windows must provide: stepping through children by type mask,
' looking them up by name or context, sending a message to all of them, clearing fields and edit
' flags, and handling a default button.
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation

Namespace Windows
Public Interface ISalParentWindow
    Inherits ISalWindow, IVarLookupParent
    Function GetFirstChild(ByVal TypeMask As Long) As ISalWindow
    Function GetNextChildHelper(ByVal curChild As ISalWindow, ByVal TypeMask As Long) As ISalWindow
    Function SendMsgToChildren(ByVal MessageNum As Long, ByVal wParam As Object, ByVal lParam As Object) As Boolean
    ''' <summary>
    ''' SetDefButton takes an IButtonControl ByRef, but GetDefButton returns the narrower SalButton
    ''' type.
    ''' </summary>
    Function SetDefButton(ByRef objButton As IButtonControl) As Boolean
    Function GetDefButton() As SalButton

    Function FindWindow(ByVal sWindowName As String) As ISalWindow

    Function VisWinClearAllFields() As Long
    Function VisWinClearAllEditFlags() As Long
    Function VisWinIsRequiredFieldNull() As ISalWindow
    Function VisWinGetHandle(ByVal sContext As String, ByVal nWindowType As Long) As ISalWindow
    Sub AddChildForm(ByVal formWindow As SalForm)
End Interface 'ISalParentWindow
End Namespace 'Elmerio.TD.Runtime.Windows
