Namespace Windows

''' <summary>
''' A form or dialog box of the program. A dialog ends with EndDialog, whose result ShowDialog's
''' caller reads from ReturnValue.
''' </summary>
Public Class SalForm
    Inherits SalManagedForm

    Public Property ReturnValue() As Long

    Public Function EndDialog(ByVal result As Long) As Boolean
        ReturnValue = result
        Me.Close()
        Return True
    End Function
End Class

End Namespace
