' Defines a serializable ApplicationException whose constructors and GetObjectData forward
' directly to the base class, including the serialization constructor used to rebuild an instance
' after it has been serialized.
Imports System.Runtime.Serialization


#Region "Classes"


<Serializable()> _
Public Class SalEvaluatorException
    Inherits ApplicationException

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
    Public Sub New(ByVal info As SerializationInfo, ByVal ctx As StreamingContext)
        MyBase.New(info, ctx)
    End Sub
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub
End Class
#End Region
