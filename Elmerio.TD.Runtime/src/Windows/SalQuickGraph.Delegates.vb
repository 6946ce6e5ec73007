Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalQuickGraph

    ''' <summary>
    ''' One handler type per message event. Each takes the message wrapped in WindowsMsgEventArgs.
    ''' </summary>
    Public Delegate Sub HotNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Being nested in SalQuickGraph, these types are named from outside as
    ''' SalQuickGraph.WMKeyUpEventHandler and so on; since they all share one signature, any Sub
    ''' taking one WindowsMsgEventArgs can be bound to any of them with AddressOf.
    ''' </summary>
    Public Delegate Sub WMKeyUpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub WMKillFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub WMLButtonDblClkEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub WMLButtonDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub WMLButtonUpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub WMMouseMoveEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub WMRButtonDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' The name ends in EventEventHandler and must be kept as written wherever callers refer to it.
    ''' </summary>
    Public Delegate Sub WPFEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

End Class
End Namespace
