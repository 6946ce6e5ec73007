' Exception that carries an integer exit code and uses that code's text as its message.
Option Strict On
Option Explicit On

Namespace Windows
Friend Class SalAbortException
    Inherits Exception

    Public exitCode As Integer

    Sub New(ByVal code As Integer)
        MyBase.New(code.ToString)
        exitCode = code
    End Sub

End Class
End Namespace
