' Uses the OLE DB behaviour unchanged, except that its isolation level is RepeatableRead.
Imports System.Data
Imports System.Data.Common

Public Class SqlbaseOleDbADOImplementation
    Inherits OleDbADOImplementation

    Public Overrides Function GetIsolationLevel() As IsolationLevel
        Return IsolationLevel.RepeatableRead
    End Function

End Class
