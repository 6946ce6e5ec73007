' Defines an attribute with no data that may be applied only to classes.
Imports System

<AttributeUsage(AttributeTargets.Class)> _
Public Class GlobalModuleAttribute
    Inherits Attribute
    ' Methods
    Public Sub New()
        MyBase.New()
    End Sub

End Class
