Option Explicit On
Imports System

''' <summary>
''' This attribute marks variable that are actually a delegate option with an actual variable to be set.
''' </summary>
<AttributeUsage(AttributeTargets.Field)> _
Public Class SalDelegationLinkAttribute
	Inherits Attribute
	''' <summary>
	''' A marker only. It carries no data and can be applied only to fields.
	''' </summary>
	Public Sub New()
	End Sub

End Class ' SalDelegationLinkAttribute
