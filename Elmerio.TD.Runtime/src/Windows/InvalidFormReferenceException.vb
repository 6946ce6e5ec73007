Namespace Windows

''' <summary>
''' Raised when a form named in a reference is not open, or is open more than once.
''' </summary>
Public Class InvalidFormReferenceException
    Inherits Exception

    Public Sub New()
        MyBase.New("The referenced form is not open or more than one copy is open.")
    End Sub
End Class

End Namespace
