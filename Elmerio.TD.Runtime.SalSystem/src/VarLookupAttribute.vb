' Defines an attribute with no data that may be applied only to an assembly.
Imports System

<AttributeUsage(AttributeTargets.Assembly)> _
Public Class VarLookupAttribute
    Inherits Attribute
    ' Methods
    Public Sub New()
        MyBase.New()
    End Sub

End Class
