''' <summary>Interface to builder classes that will instantiate connections
''' </summary>
Public Interface IConnectionBuilder
    ''' <summary>
    ''' connections is ByRef and may be replaced. The result reports success.
    ''' </summary>
    Function GetConnections( _
         ByRef connections() As ConnectionDefinition _
     ) As Boolean
End Interface
