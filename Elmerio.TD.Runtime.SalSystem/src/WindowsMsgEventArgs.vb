''' <summary>
''' A window message handed to the SAL message handlers: the message number, its wParam and
''' lParam, whether a handler processed it and the value it returned.
''' </summary>
Public Class WindowsMsgEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' The message being handled last; late-bound wParam and lParam references read it.
    ''' </summary>
    Public Shared LastMsg As WindowsMsgEventArgs

    Public Property Message As Integer
    Public Property wParam As Object
    Public Property lParam As Object
    Public Property Processed As Boolean
    Public Property ReturnValue As Object

    Public Sub New(ByVal msg As Integer)
        Me.New(msg, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal msg As Integer, ByVal wParam As Object, ByVal lParam As Object)
        Me.Message = msg
        Me.wParam = wParam
        Me.lParam = lParam
    End Sub

    ''' <summary>
    ''' The result of a SalSendClassMessage call: the handler's return value, or 0 when none was set.
    ''' </summary>
    Public ReadOnly Property ReturnValueAlt() As Object
        Get
            If ReturnValue Is Nothing Then Return 0L
            Return ReturnValue
        End Get
    End Property
End Class
