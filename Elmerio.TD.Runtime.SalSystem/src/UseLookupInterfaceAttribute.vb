''' <summary>
''' Class-only attribute that records an interface Type, set in its constructor and replaceable
''' through LookupInterface, stored without any check.
''' </summary>
<AttributeUsage(AttributeTargets.Class)> _
Public Class UseLookupInterfaceAttribute
    Inherits Attribute

    Private interfaceType As Type

    Public Sub New(ByVal iType As Type)
        interfaceType = iType
    End Sub

    Public Property LookupInterface() As Type
        Get
            Return interfaceType
        End Get
        Set(ByVal value As Type)
            interfaceType = value
        End Set
    End Property
End Class
