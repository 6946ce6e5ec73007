Namespace Windows

''' <summary>
''' Base of the functional classes the window runtime and the reports define; their variables are
''' read and written by name like those of any SAL functional class.
''' </summary>
Public Class SalFunClassBase
    Inherits SalFunctionalClass
End Class

End Namespace
