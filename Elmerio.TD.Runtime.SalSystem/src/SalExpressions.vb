' Represents parsed SAL expressions as a small tree, where literals hold a token data type with
' its text and operator nodes hold an operator with two child expressions. Evaluate walks an
' operator node in post-order, asking SalEvaluator to emit steps for each operand into a shared
' list before appending one arithmetic step. ToString renders the tree in prefix form.
Imports System
Imports System.Security.Permissions
Imports Elmerio.Framework

Public MustInherit Class SalExpression
End Class

Public Class SalLiteral
	Inherits SalExpression
	Private mstrText As String
	Private meDataType As TokenDataType

	Public Sub New(ByVal pDataType As TokenDataType, ByVal pText As String)
		MyBase.New()
		Me.mstrText = pText
		Me.meDataType = pDataType
	End Sub

	Public Property DataType() As TokenDataType
		Get
			Return meDataType
		End Get
		Set(ByVal Value As TokenDataType)
			meDataType = value
		End Set
	End Property
	
	Public Property Text() As String
		Get
			Return mstrText
		End Get
		Set(ByVal Value As String)
			mstrText = value
		End Set
	End Property

	Public Overrides Function ToString() As String
		' Produces the enum name of the data type followed by the raw text in parentheses.
		Return DataType.ToString & "(" & Text & ")"
	End Function
End Class

Public Class SalExpressionOp
	Inherits SalExpression
	Private meOpType As OperatorType
	Private mobjOperand1 As SalExpression
	''' <summary>
	''' May be Nothing, which ToString prints as "null" and Evaluate rejects.
	''' </summary>
	Private mobjOperand2 As SalExpression

	Public Sub New(ByVal pOpType As OperatorType, ByVal pOperand1 As SalExpression, ByVal pOperand2 As SalExpression)
		MyBase.New()
		Me.meOpType = pOpType
		Me.mobjOperand1 = pOperand1
		Me.mobjOperand2 = pOperand2
	End Sub

	Public Property OpType() As OperatorType
		Get
			Return meOpType
		End Get
		Set(ByVal Value As OperatorType)
			meOpType = value
		End Set
	End Property
			
	Public Property Operand1() As SalExpression
		Get
			Return mobjOperand1
		End Get
		Set(ByVal Value As SalExpression)
			mobjOperand1 = value
		End Set
	End Property
	
	Public Property Operand2() As SalExpression
		Get
			Return mobjOperand2
		End Get
		Set(ByVal Value As SalExpression)
			mobjOperand2 = value
		End Set
	End Property
	
	<ReflectionPermission(SecurityAction.Demand, Flags:=ReflectionPermissionFlag.TypeInformation Or ReflectionPermissionFlag.MemberAccess Or ReflectionPermissionFlag.ReflectionEmit Or ReflectionPermissionFlag.RestrictedMemberAccess)>
	Public Shared Sub Evaluate(ByVal express As SalExpressionOp, ByVal currContext As SalContext, ByVal UseValue As Boolean, ByVal evaluationSteps As List(Of EvalOp), ByRef dataType As System.Type, ByVal setDataType As System.Type)
		' Steps are appended to this caller-owned list rather than returned, so the list must
		' exist before the first call.
		If evaluationSteps Is Nothing Then
			Throw New NullReferenceException("evaluationSteps must be instantiated.")

		End If

		If Not (express.Operand1 Is Nothing) AndAlso Not (express.Operand2 Is Nothing) Then
			' The four arithmetic operators force SalDecimal as the type passed to both operands
			' and the step; since setDataType is ByVal, the caller's value is unchanged. Any other
			' operator passes the caller's type through.
			If express.OpType = OperatorType.OpAdd Or express.OpType = OperatorType.OpSub Or express.OpType = OperatorType.OpMultiply Or express.OpType = OperatorType.OpDivide Then
				setDataType = GetType(SalDecimal)
			End If
				
			' Order matters. For a - b, the list gains a's steps, then b's steps, then
			' EvalOpSubtraction. The ByRef dataType is shared by both calls.
			SalEvaluator.Evaluate(express.Operand1, currContext, UseValue, evaluationSteps, dataType, setDataType)
			SalEvaluator.Evaluate(express.Operand2, currContext, UseValue, evaluationSteps, dataType, setDataType)

			' Operator types outside these four append no step of their own.
			Select Case express.OpType
				Case OperatorType.OpAdd
					evaluationSteps.Add(New EvalOpAddition(setDataType))
				Case OperatorType.OpSub
					evaluationSteps.Add(New EvalOpSubtraction(setDataType))
				Case OperatorType.OpMultiply
					evaluationSteps.Add(New EvalOpMultiplication(setDataType))
				Case OperatorType.OpDivide
					evaluationSteps.Add(New EvalOpDivision(setDataType))

			End Select
				
		Else
			Throw New SalEvaluatorException("Evalation of one-operand expressions not yet supported.")
		
		End If
		
	End Sub

	Public Overrides Function ToString() As String
		Dim strOp2 As String
		
		If Operand2 Is Nothing Then
			strOp2 = "null"
		Else
			strOp2 = Operand2.ToString
		End If

		Return OpType.ToString & "(" & Operand1.ToString & "," & strOp2 & ")"
	End Function

End Class
