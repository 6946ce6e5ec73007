' Holds one named reference with optional index expressions and renders it as the name followed by
' its indexes in square brackets.
Option Explicit On
Imports System
Imports System.Collections.Generic
Public Class SalReferenceSimple
	Inherits SalReference
	Public Sub New(ByVal pDotType As DotType, ByVal pName As String, ByVal pIndexes As List(Of SalExpression))
		MyBase.New(pDotType)
		_name = pName
		_indexes = pIndexes
	End Sub
	Public Overrides Function ToString() As String
		Dim strIndexes As String = String.Empty
		If _indexes IsNot Nothing AndAlso _indexes.Count > 0 Then
			strIndexes = "[" & Indexes(0).ToString
			For ixExpression As Integer = 1 To Indexes.Count - 1
				strIndexes = strIndexes & ", " & Indexes(ixExpression).ToString
			Next
			strIndexes = strIndexes & "]"
		End If
		Return Name & strIndexes
	End Function

	Private _indexes As List(Of SalExpression)
	Public Property Indexes() As List(Of SalExpression)
		Get
			Return _indexes
		End Get
		Set(ByVal value As List(Of SalExpression))
			_indexes = value
		End Set
	End Property

	Private _name As String
	Public Property Name() As String
		Get
			Return _name
		End Get
		Set(ByVal value As String)
			_name = value
		End Set
	End Property
End Class
