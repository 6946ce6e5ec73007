Namespace Windows

Public Interface IMessageable
    ' Native Win32 Events...
    ' Elmerio Windows AS2 Adapters (VisWin...) 
    '   and many internally generated events
    '   fire Native events
    Sub FireNativeEvent(ByRef MsgEventArgs As SalSystem.WindowsMsgEventArgs)   ' Fires from the INPUT signal, not from the forms Events!?
    ''' <summary>
    ''' Arguments are passed ByRef, so a handler can replace them and the caller sees the change.
    ''' </summary>
    Sub FireClassEvent(ByRef MsgEventArgs As SalSystem.WindowsMsgEventArgs)
    Sub FireUserEvent(ByRef MsgEventArgs As SalSystem.WindowsMsgEventArgs)
    ''' <summary>
    ''' The handle of the native window that shows the window, for messages SendMsg passes on.
    ''' </summary>
    ReadOnly Property hwnd() As Integer
End Interface
End Namespace
