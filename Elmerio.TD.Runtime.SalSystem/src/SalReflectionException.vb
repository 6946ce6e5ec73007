' Defines a serializable exception for reflection errors. Its message, inner-exception and
' deserialization constructors pass their arguments straight to ApplicationException.
Option Explicit On

Imports System
''' <summary>
''' Raised when an reflection error occurs.
''' </summary>
<Serializable()>
Public Class SalReflectionException
	Inherits ApplicationException

	Public Sub New()
	End Sub

	Public Sub New(ByVal message As String)
		MyBase.New(message)
	End Sub

	Public Sub New(ByVal message As String, ByVal innerexception As Exception)
		MyBase.New(message, innerexception)
	End Sub

	Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal ctx As System.Runtime.Serialization.StreamingContext)
		MyBase.New(info, ctx)
	End Sub
	''' <summary>
	''' The class adds no fields of its own, so serialization stores only the base exception's data.
	''' </summary>
	Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
		MyBase.GetObjectData(info, context)
	End Sub

End Class
