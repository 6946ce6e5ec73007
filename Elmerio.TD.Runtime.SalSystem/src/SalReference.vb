' Abstract base for references. It adds only a dot type, which stays NoDot when the parameterless
' constructor is used.
Option Explicit On
Imports System
Public MustInherit Class SalReference
	Inherits SalExpression
	Public Sub New()
	End Sub

	Public Sub New(ByVal pRefDotType As DotType)
		_refDotType = pRefDotType
	End Sub

	Private _refDotType As DotType = DotType.NoDot
	Public Property RefDotType() As DotType
		Get
			Return _refDotType
		End Get
		Set(ByVal value As DotType)
			_refDotType = value
		End Set
	End Property
End Class
