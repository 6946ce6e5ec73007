' Joins a left and a right reference with a dot type and prints them in parentheses.
Option Explicit On
Imports System
Public Class SalReferenceComplex
	Inherits SalReference

	Private _left As SalReference
	Private _right As SalReference

	Public Sub New(ByVal pRefDotType As DotType, ByVal pLeft As SalReference, ByVal pRight As SalReference)
		MyBase.New(pRefDotType)
		_left = pLeft
		_right = pRight
	End Sub

	Public Property Left() As SalReference
		Get
			Return _left
		End Get
		Set(ByVal value As SalReference)
			_left = value
		End Set
	End Property

	Public Property Right() As SalReference
		Get
			Return _right
		End Get
		Set(ByVal value As SalReference)
			_right = value
		End Set
	End Property

	Public Overrides Function ToString() As String
		' Any dot type other than DoubleDot prints as a single dot. For example, Dot with A and B
		' gives "(A.B)", and nested joins keep their own parentheses.
		Dim strDot As String = CStr(IIf(RefDotType = DotType.DoubleDot, "..", "."))
		Return "(" & Left.ToString & strDot & Right.ToString & ")"
	End Function
End Class
