' Holds a function call as a callee reference plus a list of argument expressions, and turns it
' back into text. As a SalReference, it also carries the dot type given to its constructor.
Option Explicit On
Imports System
Imports System.Collections.Generic
Public Class SalFunctionCall
	Inherits SalReference
	Public Sub New(ByVal pDotType As DotType, ByVal pFunRef As SalReference, ByVal pArgs As List(Of SalExpression))
		MyBase.New(pDotType)
		_funRef = pFunRef
		_args = pArgs
	End Sub

	Public Overrides Function ToString() As String
		' When the argument list is Nothing or empty, the text is "()". Otherwise the first
		' argument opens the list and each later one follows ", ". For example, callee F with
		' arguments A and B yields "F(A, B)".
		Dim strArgs As String = String.Empty
		If _args IsNot Nothing AndAlso _args.Count > 0 Then
			strArgs = "(" & Args(0).ToString
			For ixExpression As Integer = 1 To Args.Count - 1
				strArgs = strArgs & ", " & Args(ixExpression).ToString
			Next
			strArgs = strArgs & ")"
		Else
			strArgs = "()"
		End If
		Return FunReference.ToString & strArgs
	End Function
	Private _funRef As SalReference
	Public Property FunReference() As SalReference
		Get
			Return _funRef
		End Get
		Set(ByVal value As SalReference)
			_funRef = value
		End Set
	End Property

	Private _args As List(Of SalExpression)
	Public Property Args() As List(Of SalExpression)
		Get
			Return _args
		End Get
		Set(ByVal value As List(Of SalExpression))
			_args = value
		End Set
	End Property
End Class
