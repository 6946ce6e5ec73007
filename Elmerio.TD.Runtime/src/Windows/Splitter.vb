Namespace Windows

''' <summary>
''' The divider of a splitter form, between its two panes.
''' </summary>
Public Class Splitter
    Inherits Wpf.Emulation.Splitter
End Class

End Namespace
