' Declares the handler signatures for window messages on the rich text box: left double-click,
' left button down, left button up, mouse move and right button down. Each receives a
' WindowsMsgEventArgs and returns nothing.
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalRichTextBox
    Inherits Elmerio.TD.Runtime.Wpf.Emulation.RichTextBox

    Public Delegate Sub WMLButtonDblClkEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub WMLButtonDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub WMLButtonUpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub WMMouseMoveEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub WMRButtonDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

End Class
End Namespace
