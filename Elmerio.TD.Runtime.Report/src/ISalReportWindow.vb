''' <summary>
''' Lets callers send a numeric command code to a report window and learn whether it succeeded.
''' </summary>
Public Interface ISalReportWindow
    Function Command(ByVal nCommand As Long) As Boolean
End Interface
