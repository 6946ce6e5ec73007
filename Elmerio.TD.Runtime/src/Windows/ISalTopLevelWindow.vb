' Declares what a top-level window must provide on top of ISalParentWindow: destroying or closing
' it, the menu bar, ribbon pages, status and toolbar visibility, show state and
' minimized/maximized/restored checks, keyboard accelerators, and printing.
Imports Elmerio.TD.Runtime.Windows
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Public Interface ISalTopLevelWindow
    Inherits ISalParentWindow, IVarLookupTopLevel

    Function DestroyWindow() As Boolean

    Function DrawMenuBar() As Boolean

    Function GetActiveRibbonPage() As Long
    Function SetActiveRibbonPage(ByVal idx As Long) As Boolean
    Function GetRibbonState(ByRef state As SalDecimal) As Boolean

    Function StatusSetVisible(ByVal bShow As Boolean) As Boolean

    Function TBarSetVisible(ByVal bShow As Boolean) As Boolean

    Function VisWinShow(ByVal lngShowFlag As Long) As Boolean

    Function VisWinIsMinimized() As Boolean

    Function VisWinIsMaximized() As Boolean
    Function VisWinIsRestored() As Boolean

    ''' <summary>
    ''' This returns an Integer, the same type VisWinFreeAccelerator takes ByRef, so the returned
    ''' value can be stored and later passed to it.
    ''' </summary>
    Function VisWinLoadAccelerator(ByVal hWndNotify As ISalWindow, ByVal lngMsg As Long, ByRef lngKeyDownState As Long, ByVal lngVirtualKey As Long, ByVal lngValue As Long, ByVal intAcceleratorID As Integer) As Integer

    Function VisWinFreeAccelerator(ByRef lngAcc As Integer) As Boolean

    Function DestroyForm() As Boolean
    Sub Close()

    Function PrintForm() As Boolean


End Interface 'ISalTopLevelWindow
End Namespace 'Elmerio.TD.Runtime.Windows
