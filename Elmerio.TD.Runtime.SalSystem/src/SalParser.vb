Option Compare Text
Option Explicit On
Imports System

''' <summary>
''' Exception raised when a parsing error is encountered.
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class SalParserException
	Inherits ApplicationException

	Public Sub New()
		MyBase.New()
	End Sub

	Public Sub New(ByVal messageString As String)
		MyBase.New(messageString)
	End Sub

	Public Sub New(ByVal messageString As String, ByVal innerException As Exception)
		MyBase.New(messageString, innerException)
	End Sub

	''' <summary>
	''' Needed because the class is Serializable. It adds no fields, so the base holds all state.
	''' </summary>
	Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal ctx As System.Runtime.Serialization.StreamingContext)
		MyBase.New(info, ctx)
	End Sub

	Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
		MyBase.GetObjectData(info, context)
	End Sub

End Class

''' <summary>
''' The SalParser class is used to translate strings into an internal SAL data structure.
''' </summary>
Public Class SalParser
	''' <summary>
	''' Tokens of the expression being parsed; every position in this class indexes into it. Each
	''' call to Parse replaces it, so one instance cannot parse two expressions at once.
	''' </summary>
	Private mcTokens As List(Of SalToken)

#Region "Parsing Routines"
	''' <summary>
	''' Parses one expression, or, when bSetStatement is True, a Set of the form target =
	''' expression. The target goes out in objRef and a trailing comment in strComment, which is
	''' left as it was when there is none. Tokens left unused raise SalParserException.
	''' </summary>
	Public Function Parse(ByVal strExpression As String, ByVal bSetStatement As Boolean, ByRef strComment As String, ByRef objRef As SalReference) As SalExpression
		Dim cTokenizer As New SalTokenizer
		cTokenizer.Tokenize(strExpression)
		mcTokens = cTokenizer.Tokens
		cTokenizer = Nothing
		Dim lRPos As Integer
		Dim lLPos As Integer
		If bSetStatement Then
			' The target is read below the relational level, so its parse stops at "=" and does
			' not turn the whole statement into a comparison.
			Dim objLeft As SalExpression = ParseFunctionCall(0, lLPos)
			objRef = TryCast(objLeft, SalReference)
			If objRef Is Nothing Then
				Throw New SalParserException("The left expression of a Set statement was not a reference.")
			End If
			objLeft = Nothing
			If PopOpToken(lLPos) = "=" Then
				lLPos = lLPos + 1
			Else
				Throw New SalParserException("Missing ""="" in Set expression.")
			End If
		Else
			lLPos = 0
		End If
		Dim objExpression As SalExpression
		objExpression = ParseExp(lLPos, lRPos)
		' A comment is only accepted as the last token, after the complete expression.
		If PopOpToken(lRPos) = "Comment" Then
			strComment = mcTokens(lRPos).Text
			lRPos = lRPos + 1
		End If
		' Leftover tokens mean the expression ended early. For example, "A B" stops after A.
		If lRPos < mcTokens.Count Then
			Throw New SalParserException("Extra text after the expression should have ended.")
		End If
		Return objExpression
	End Function

	''' <summary>
	''' Parses an expression enclosed in an Expr field.
	''' </summary>
	''' <param name="lStartPos">Start position within the token array</param>
	''' <param name="lEndPos">Returns the end position in the token array</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function ParseExp(ByVal lStartPos As Integer, ByRef lEndPos As Integer) As SalExpression
		Dim lCurrentPos As Integer

		' And and Or share one level and nest to the right, so A And B Or C becomes And(A, Or(B,
		' C)). Option Compare Text makes the keyword match ignore case.
		Dim objExp1 As Object = ParseExp1(lStartPos, lCurrentPos)
		Dim strOp As String = PopOpToken(lCurrentPos)
		Dim objNewExp As SalExpression
		If strOp = "And" Or strOp = "Or" Then
			objNewExp = New SalExpressionOp(CType(IIf(strOp = "And", OperatorType.OpAnd, OperatorType.OpOr), OperatorType), DirectCast(objExp1, SalExpression), ParseExp(lCurrentPos + 1, lCurrentPos))
		Else
			objNewExp = DirectCast(objExp1, SalExpression)
		End If
		lEndPos = lCurrentPos
		Return objNewExp
	End Function ' ParseExp

	''' <summary>
	''' Parses a logical factor from within the expression (searching for NOT)
	''' </summary>
	''' <param name="lStartPos">Start position within the token array.</param>
	''' <param name="lEndPos">Returns the end position in the token array.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function ParseExp1(ByVal lStartPos As Integer, ByRef lEndPos As Integer) As SalExpression
		Dim lCurrentPos As Integer = lStartPos
		Dim objNewExp As SalExpression
		' NOT binds looser than the relations, so NOT A = B takes A = B as its operand.
		If PopOpToken(lCurrentPos) = "Not" Then
			Dim objOperand As SalExpression = ParseExp1(lCurrentPos + 1, lEndPos)

			' It was a difficult decision to special case the NOT operator like this, because unary operators are
			' treated a bit differently than the other operators. But there is a big advantage to converting, say,
			' NOT A = B to A != B. It gets the conversion out of the way for the Notes generator. Any form that uses
			' this book will save the trouble of doing this conversion.
			Dim objOperandOp As SalExpressionOp = TryCast(objOperand, SalExpressionOp)
			' The rewrite changes the operand node in place. Any other operand, such as A != B or
			' A < B, gets an OpNot wrapper instead.
			If objOperandOp IsNot Nothing AndAlso objOperandOp.OpType = OperatorType.OpEquals Then
				objOperandOp.OpType = OperatorType.OpNotEquals
				objNewExp = objOperand
			Else
				objNewExp = New SalExpressionOp(OperatorType.OpNot, objOperand, Nothing)
			End If
		Else
			objNewExp = ParseExp2(lStartPos, lEndPos)
		End If
		Return objNewExp
	End Function ' ParseExp1


	''' <summary>
	''' Parses a relation from within the expression (searching for =, !=, &lt;, &gt;, &lt;=, &gt;=)
	''' </summary>
	''' <param name="lStartPos">Start position within the token array.</param>
	''' <param name="lEndPos">Returns the end position in the token array.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function ParseExp2(ByVal lStartPos As Integer, ByRef lEndPos As Integer) As SalExpression
		Dim bFound As Boolean = True
		Dim eOpType As OperatorType
		Dim lCurrentPos As Integer
		' Relations nest to the right, so A < B = C becomes LessThan(A, Equals(B, C)).
		Dim objLeft As SalExpression = ParseExp3(lStartPos, lCurrentPos, True)
		Dim strOp As String = PopOpToken(lCurrentPos)
		If strOp = "=" Then
			eOpType = OperatorType.OpEquals
		ElseIf strOp = "!=" Then
			eOpType = OperatorType.OpNotEquals
		ElseIf strOp = "<" Then
			eOpType = OperatorType.OpLessThan
		ElseIf strOp = ">" Then
			eOpType = OperatorType.OpGreaterThan
		ElseIf strOp = ">=" Then
			eOpType = OperatorType.OpGTEquals
		ElseIf strOp = "<=" Then
			eOpType = OperatorType.OpLTEquals
		Else
			bFound = False
		End If

		Dim objNewExp As SalExpression
		If bFound Then
			objNewExp = New SalExpressionOp(eOpType, objLeft, ParseExp2(lCurrentPos + 1, lCurrentPos))
		Else
			objNewExp = objLeft
		End If
		lEndPos = lCurrentPos
		Return objNewExp
	End Function ' ParseExp2


	''' <summary>
	''' Parses an operand from within the expression (searching for + or -)
	''' </summary>
	''' <param name="lStartPos">Start position within the token array.</param>
	''' <param name="lEndPos">Returns the end position in the token array.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function ParseExp3(ByVal lStartPos As Integer, ByRef lEndPos As Integer, ByVal bIsFirstCall As Boolean, Optional ByRef objPrev As SalExpression = Nothing) As SalExpression
		Dim lCurrentPos As Integer = lStartPos
		Dim objLeft As SalExpression
		' Left association comes from passing the tree built so far back in through objPrev, so A
		' - B - C becomes Sub(Sub(A, B), C). Concatenation shares the level of + and -.
		If bIsFirstCall Then
			objLeft = ParseExp4(lCurrentPos, lCurrentPos, True)
		Else
			objLeft = objPrev
		End If
		Dim bFound As Boolean = True

		Dim eOpType As OperatorType
		Dim strOp As String = PopOpToken(lCurrentPos)
		If strOp = "+" Then
			eOpType = OperatorType.OpAdd
		ElseIf strOp = "-" Then
			eOpType = OperatorType.OpSub
		ElseIf strOp = "||" Then
			eOpType = OperatorType.OpConcat
		Else
			bFound = False
		End If

		Dim objNewExp As SalExpression
		If bFound Then
			Dim objRight As SalExpression = ParseExp4(lCurrentPos + 1, lCurrentPos, True)
			Dim objTempExp As SalExpression = New SalExpressionOp(eOpType, objLeft, objRight)
			objNewExp = ParseExp3(lCurrentPos, lCurrentPos, False, objTempExp)
		Else
			objNewExp = objLeft
		End If
		lEndPos = lCurrentPos
		Return objNewExp
	End Function ' ParseExp3

	''' <summary>
	''' Parses an operand from within the expression (searching for * or /)
	''' </summary>
	''' <param name="lStartPos">Start position within the token array.</param>
	''' <param name="lEndPos">Returns the end position in the token array.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function ParseExp4(ByVal lStartPos As Integer, ByRef lEndPos As Integer, ByVal bIsFirstCall As Boolean, Optional ByRef objPrev As SalExpression = Nothing) As SalExpression
		Dim lCurrentPos As Integer = lStartPos
		Dim objLeft As SalExpression
		' Uses the same scheme as ParseExp3. Here * and / bind tighter than + and -, so A + B * C
		' becomes Add(A, Multiply(B, C)).
		If bIsFirstCall Then
			objLeft = ParseExp5(lCurrentPos, lCurrentPos, True)
		Else
			objLeft = objPrev
		End If
		Dim bFound As Boolean = True

		Dim OpType As OperatorType
		Dim strOp As String = PopOpToken(lCurrentPos)
		If strOp = "*" Then
			OpType = OperatorType.OpMultiply
		ElseIf strOp = "/" Then
			OpType = OperatorType.OpDivide
		Else
			bFound = False
		End If

		Dim objNewExp As SalExpression
		If bFound Then
			Dim objRight As SalExpression = ParseExp5(lCurrentPos + 1, lCurrentPos, True)
			Dim objTempExp As SalExpression = New SalExpressionOp(OpType, objLeft, objRight)
			objNewExp = ParseExp4(lCurrentPos, lCurrentPos, False, objTempExp)
		Else
			objNewExp = objLeft
		End If
		lEndPos = lCurrentPos
		Return objNewExp
	End Function ' ParseExp4

	''' <summary>
	''' Parses an operand from within the expression (searching for &amp; or |)
	''' </summary>
	''' <param name="lStartPos">Start position within the token array.</param>
	''' <param name="lEndPos">Returns the end position in the token array.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function ParseExp5(ByVal lStartPos As Integer, ByRef lEndPos As Integer, ByVal bIsFirstCall As Boolean, Optional ByRef objPrev As SalExpression = Nothing) As SalExpression
		Dim lCurrentPos As Integer = lStartPos
		Dim objLeft As SalExpression
		' Here & and | bind tighter than * and /, so A * B & C becomes Multiply(A, BitAnd(B, C)).
		If bIsFirstCall Then
			objLeft = ParseExp6(lCurrentPos, lCurrentPos)
		Else
			objLeft = objPrev
		End If
		Dim bFound As Boolean = True

		Dim OpType As OperatorType
		Dim strOp As String = PopOpToken(lCurrentPos)
		If strOp = "&" Then
			OpType = OperatorType.OpBitAnd
		ElseIf strOp = "|" Then
			OpType = OperatorType.OpBitOr
		Else
			bFound = False
		End If

		Dim objNewExp As SalExpression
		If bFound Then
			Dim objRight As SalExpression = ParseExp6(lCurrentPos + 1, lCurrentPos)
			Dim objTempExp As SalExpression = New SalExpressionOp(OpType, objLeft, objRight)
			objNewExp = ParseExp5(lCurrentPos, lCurrentPos, False, objTempExp)
		Else
			objNewExp = objLeft
		End If
		lEndPos = lCurrentPos
		Return objNewExp
	End Function ' ParseExp5

	''' <summary>
	''' Parses a unary plus or minus operator.
	''' </summary>
	''' <param name="lStartPos">Start position within the token array.</param>
	''' <param name="lEndPos">Returns the end position in the token array.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function ParseExp6(ByVal lStartPos As Integer, ByRef lEndPos As Integer) As SalExpression
		Dim lCurrentPos As Integer = lStartPos
		Dim objNewExp As SalExpression

		' Signs recurse, so - - A gives two nested OpUnaryMinus nodes. A sign binds tighter than
		' any binary operator.
		If PopOpToken(lCurrentPos) = "-" Then
			objNewExp = New SalExpressionOp(OperatorType.OpUnaryMinus, ParseExp6(lCurrentPos + 1, lEndPos), Nothing)
		ElseIf PopOpToken(lCurrentPos) = "+" Then
			objNewExp = New SalExpressionOp(OperatorType.OpUnaryPlus, ParseExp6(lCurrentPos + 1, lEndPos), Nothing)
		Else
			objNewExp = ParseFunctionCall(lStartPos, lEndPos)
		End If

		Return objNewExp
	End Function ' parseExp6

	''' <summary>
	''' Parses a function call.
	''' </summary>
	''' <param name="lStartPos">Start position within the token array.</param>
	''' <param name="lEndPos">Returns the end position in the token array.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function ParseFunctionCall(ByVal lStartPos As Integer, ByRef lEndPos As Integer) As SalExpression
		Dim objNextExp As SalExpression
		Dim lCurrentPos As Integer
		Dim objNewExp As SalExpression = Nothing
		Dim objRef As SalExpression = ParseSingleton(lStartPos, lCurrentPos)

		' A parenthesis only starts a call after a reference. After a literal or a grouped
		' expression it is left unconsumed for the caller.
		If PopOpToken(lCurrentPos) = "(" And TypeOf objRef Is SalReference Then
			Dim cArguments As New List(Of SalExpression)
			' The argument parse stops on the closing parenthesis without consuming it, so it is
			' checked and consumed here.
			ParseArgList(lCurrentPos + 1, lCurrentPos, cArguments)
			If PopOpToken(lCurrentPos) <> ")" Then
				Throw New SalParserException("Missing closing parenthesis.")
			Else
				lCurrentPos = lCurrentPos + 1
			End If

			Dim objFunCall As SalFunctionCall = New SalFunctionCall(DotType.FunCall, DirectCast(objRef, SalReference), cArguments)

			Dim cLast As String = PopOpToken(lCurrentPos)
			' After a call followed by a dot, the rest of the chain is parsed first and the call
			' is then grafted on as its leftmost prefix. For example, f(x).a.b becomes
			' ((f(x).a).b).
			If cLast = "." Or cLast = ".." Then
				objNextExp = ParseFunctionCall(lCurrentPos + 1, lCurrentPos)
				If TypeOf objNextExp Is SalFunctionCall Then
					AddNewPrefixToRef(objNextExp, objFunCall, cLast = "..")
					objNewExp = objNextExp
				ElseIf TypeOf objNextExp Is SalReference Then
					' When the rest is a single name, the ByRef argument is replaced by the new
					' complex reference, so objNextExp already holds the joined result.
					AddNewPrefixToRef(objNextExp, objFunCall, cLast = "..")
					objNewExp = objNextExp
				Else
					Throw New SalParserException("Did not find expression of function call where one was required.")
				End If
			Else
				objNewExp = objFunCall
			End If
		Else
			objNewExp = objRef
		End If

		lEndPos = lCurrentPos
		Return objNewExp
	End Function ' ParseFunctionCall

	''' <summary>
	''' Adds a new prefix to an existing reference.
	''' </summary>
	''' <param name="objOldRef">The reference.</param>
	''' <param name="objPrefix">The prefix to be added.</param>
	''' <param name="bIsDoubleDot"></param>
	Private Sub AddNewPrefixToRef(ByRef objOldRef As SalReference, ByVal objPrefix As SalReference, ByVal bIsDoubleDot As Boolean)
		' Descends to the leftmost simple name and wraps it as Complex(dot, prefix, name). The
		' replacement reaches the parent because VB writes a ByRef property argument back after
		' the call.
		If TypeOf objOldRef Is SalReferenceSimple Then
			objOldRef = New SalReferenceComplex(CType(IIf(bIsDoubleDot, DotType.DoubleDot, DotType.Dot), DotType), objPrefix, objOldRef)
		ElseIf TypeOf objOldRef Is SalFunctionCall Then
			Dim objOldFunCall As SalFunctionCall = DirectCast(objOldRef, SalFunctionCall)
			AddNewPrefixToRef(objOldFunCall.FunReference, objPrefix, bIsDoubleDot)
		ElseIf TypeOf objOldRef Is SalReferenceComplex Then
			Dim objOldRefComplex As SalReferenceComplex = DirectCast(objOldRef, SalReferenceComplex)
			AddNewPrefixToRef(objOldRefComplex.Left, objPrefix, bIsDoubleDot)
		Else
			' unknown type (shouldn't happen)
		End If
	End Sub

	''' <summary>
	''' Parses an argument list.
	''' </summary>
	''' <param name="lStartPos">Start position within the token array.</param>
	''' <param name="lEndPos">Returns the end position in the token array.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function ParseArgList(ByVal lStartPos As Integer, ByRef lEndPos As Integer, ByRef cArgs As List(Of SalExpression)) As Boolean
		' An empty list leaves lEndPos on the ")" so the caller can check it and consume it.
		If PopOpToken(lStartPos) = ")" Then
			lEndPos = lStartPos
		Else
			Dim lCurrentPos As Integer
			Dim objArg As SalExpression = ParseExp(lStartPos, lCurrentPos)
			cArgs.Add(objArg)
			ParseMoreArgs(lCurrentPos, lEndPos, cArgs)
		End If
		Return True
	End Function ' ParseArgList

	''' <summary>
	''' Parses more arguments in the argument list.
	''' </summary>
	''' <param name="lStartPos">Start position within the token array.</param>
	''' <param name="lEndPos">Returns the end position in the token array.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function ParseMoreArgs(ByVal lStartPos As Integer, ByRef lEndPos As Integer, ByRef cArgs As List(Of SalExpression)) As Boolean
		' Recurses once per comma. On ")" the position stays on it. Any other token ends the list,
		' and the caller then reports a missing closing parenthesis.
		If PopOpToken(lStartPos) = ")" Then
			lEndPos = lStartPos
		ElseIf PopOpToken(lStartPos) = "," Then
			Dim lCurrentPos As Integer
			Dim objArg As SalExpression = ParseExp(lStartPos + 1, lCurrentPos)
			cArgs.Add(objArg)
			ParseMoreArgs(lCurrentPos, lEndPos, cArgs)
		End If
		Return True
	End Function ' ParseMoreArgs


	''' <summary>
	''' Parses a singleton.
	''' </summary>
	''' <param name="lStartPos">Start position within the token array.</param>
	''' <param name="lEndPos">Returns the end position in the token array.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function ParseSingleton(ByVal lStartPos As Integer, ByRef lEndPos As Integer) As SalExpression
		Dim objNewExp As SalExpression = Nothing
		Dim lCurrentPos As Integer
		Dim lScratchPos As Integer
		lCurrentPos = lStartPos
		Dim strOp As String = PopOpToken(lCurrentPos)

		' An identifier or a leading ".." starts a reference. Anything other than these, a literal
		' or "(" means a missing operand, and that includes end of input.
		If strOp = "Literal" Then
			objNewExp = ParseLiteral(lCurrentPos, lEndPos)
		ElseIf strOp = "ID" Or strOp = ".." Then
			objNewExp = ParseReference(lCurrentPos, lEndPos)
		ElseIf strOp = "(" Then
			objNewExp = ParseExp(lCurrentPos + 1, lScratchPos)
			If PopOpToken(lScratchPos) <> ")" Then
				Throw New SalParserException("Missing closing parenthesis.")
			Else
				lScratchPos = lScratchPos + 1
			End If

			Dim cLast As String = PopOpToken(lScratchPos)
			' A grouped expression followed by a dot is read again from its opening parenthesis as
			' a reference, replacing the expression just built. For example, (a).b becomes a
			' dotted reference. Content that is not a reference then fails as a missing
			' identifier.
			If cLast = "." Or cLast = ".." Then
				objNewExp = ParseReference(lCurrentPos, lScratchPos)
			End If
			lEndPos = lScratchPos
		Else
			Throw New SalParserException("Missing operand in expression.")
		End If
		Return objNewExp
	End Function ' ParseSingleton

	''' <summary>
	''' Parses a literal.
	''' </summary>
	''' <param name="lStartPos">Start position within the token array.</param>
	''' <param name="lEndPos">Returns the end position in the token array.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function ParseLiteral(ByVal lStartPos As Integer, ByRef lEndPos As Integer) As SalExpression
		' A literal is exactly one token, and its data type and text come straight from the
		' tokenizer.
		Dim cToken As SalToken = mcTokens(lStartPos)
		ParseLiteral = New SalLiteral(cToken.DataType, cToken.Text)
		lEndPos = lStartPos + 1
		cToken = Nothing
	End Function ' parseLiteral

	''' <summary>
	''' Parses a reference.
	''' </summary>
	''' <param name="lStartPos">Start position within the token array.</param>
	''' <param name="lEndPos">Returns the end position in the token array.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function ParseReference(ByVal lStartPos As Integer, ByRef lEndPos As Integer) As SalExpression
		Dim objNewExp As SalExpression = Nothing

		' A leading ".." gives a late-bound single name with no indexes. No dotted chain is read
		' after it here.
		If PopOpToken(lStartPos) = ".." Then
			If PopOpToken(lStartPos + 1) = "ID" Then
				objNewExp = New SalReferenceSimple(DotType.DoubleDot, mcTokens(lStartPos + 1).Text, Nothing)
				lEndPos = lStartPos + 2
			Else
				Throw New SalParserException("Double period for late bound reference without following identifier.")
			End If
		Else
			objNewExp = ParseRefRecursive(lStartPos, lEndPos, True, Nothing)
		End If

		Return objNewExp
	End Function


	''' <summary>
	''' Parses a reference compounded with ".".
	''' </summary>
	''' <param name="lStartPos">Start position within the token array.</param>
	''' <param name="lEndPos">Returns the end position in the token array.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function ParseRefRecursive(ByVal lStartPos As Integer, ByRef lEndPos As Integer, ByVal bIsFirstCall As Boolean, Optional ByVal objPrev As SalReference = Nothing) As SalReference
		Dim lCurrentPos As Integer
		Dim objNewExp As SalReference = Nothing
		lCurrentPos = lStartPos

		' Chains are built to the left through objPrev, so a.b..c becomes ((a.b)..c). A "(" at the
		' start groups a reference. When it appears later, it ends the chain and is left for a
		' function call.
		If PopOpToken(lStartPos) <> "(" Then
			Dim objRef1, objRef2, objRef3 As SalReference
			If bIsFirstCall Then
				objRef1 = ParseSingleRef(lCurrentPos, lCurrentPos)
			Else
				objRef1 = objPrev
			End If

			Dim strOp As String = PopOpToken(lCurrentPos)
			If strOp = "." Or strOp = ".." Then
				' A parenthesised segment after a dot is parsed as its own reference and becomes
				' the right side, as in a.(b.c).
				If PopOpToken(lCurrentPos + 1) <> "(" Then
					objRef2 = ParseSingleRef(lCurrentPos + 1, lCurrentPos)
				Else
					objRef2 = ParseRefRecursive(lCurrentPos + 2, lCurrentPos, True, Nothing)
					If PopOpToken(lCurrentPos) <> ")" Then
						Throw New SalParserException("Missing closing parenthesis.")
					End If
					lCurrentPos = lCurrentPos + 1
				End If

				objRef3 = New SalReferenceComplex(CType(IIf(strOp = ".", DotType.Dot, DotType.DoubleDot), DotType), objRef1, objRef2)
				objNewExp = ParseRefRecursive(lCurrentPos, lEndPos, False, objRef3)
			Else
				objNewExp = objRef1
				lEndPos = lCurrentPos
			End If
		Else
			If bIsFirstCall Then
				lCurrentPos = lCurrentPos + 1
				Dim objNewExp1 As SalReference = ParseRefRecursive(lCurrentPos, lCurrentPos, True, Nothing)
				If PopOpToken(lCurrentPos) <> ")" Then
					Throw New SalParserException("Missing closing parenthesis.")
				End If
				lCurrentPos = lCurrentPos + 1
				objNewExp = ParseRefRecursive(lCurrentPos, lEndPos, False, objNewExp1)
			Else
				objNewExp = objPrev
				lEndPos = lCurrentPos
			End If
		End If
		Return objNewExp
	End Function ' ParseRefRecursive


	''' <summary>
	''' Parses a single reference.
	''' </summary>
	''' <param name="lStartPos">Start position within the token array.</param>
	''' <param name="lEndPos">Returns the end position in the token array.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function ParseSingleRef(ByVal lStartPos As Integer, ByRef lEndPos As Integer) As SalReference
		Dim cIndexes As List(Of SalExpression) = Nothing
		Dim iTblInstance As Short = 0

		' The token after the name decides the form: name[...] for indexes, name#n for a table
		' instance. The #n form uses three tokens. Text outside the Short range makes CShort throw
		' an OverflowException, not a SalParserException.
		If PopOpToken(lStartPos) = "ID" Then
			If PopOpToken(lStartPos + 1) = "[" Then
				cIndexes = New List(Of SalExpression)
				ParseArrayRef(lStartPos + 2, lEndPos, cIndexes)
			ElseIf PopOpToken(lStartPos + 1) = "#" Then
				If lStartPos + 2 < mcTokens.Count Then
					Dim cToken As SalToken = mcTokens(lStartPos + 2)
					If cToken.TokenType = TokenType.TokenLiteral And cToken.DataType = TokenDataType.TokenDataInteger Then
						iTblInstance = CShort(cToken.Text)
						lEndPos = lStartPos + 3
					Else
						Throw New SalParserException("Missing integer after ""#"" in tableName#num expression.")
					End If
					cToken = Nothing
				Else
					Throw New SalParserException("Missing integer after ""#"" in tableName#num expression.")
				End If
			Else
				lEndPos = lStartPos + 1
			End If
		Else
			Throw New SalParserException("Missing Identifier in Reference.")
		End If

		' Every form builds a simple reference with NoDot. Indexes stay Nothing unless brackets
		' were present.
		Return New SalReferenceSimple(DotType.NoDot, mcTokens(lStartPos).Text, cIndexes)
	End Function ' ParseSingleRef

	''' <summary>
	''' Parses a multi-dimensional array reference.
	''' </summary>
	''' <param name="lStartPos">Start position within the token array.</param>
	''' <param name="lEndPos">Returns the end position in the token array.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function ParseArrayRef(ByVal lStartPos As Integer, ByRef lEndPos As Integer, ByRef cArgs As List(Of SalExpression)) As Boolean
		Dim lCurrentPos As Integer = lStartPos
		Dim bContinue As Boolean = True
		' At least one index is required, so a[] fails as a missing operand. Indexes are full
		' expressions separated by commas, and lEndPos ends just past the "]".
		Do While bContinue
			Dim objArg As SalExpression = ParseExp(lCurrentPos, lCurrentPos)
			cArgs.Add(objArg)
			If PopOpToken(lCurrentPos) = "," Then
				lCurrentPos = lCurrentPos + 1
			ElseIf PopOpToken(lCurrentPos) = "]" Then
				lEndPos = lCurrentPos + 1
				bContinue = False
			Else
				Throw New SalParserException("Missing ""]"" at end of array referrence.")
			End If
		Loop
		Return True
	End Function ' ParseArrayRef


#End Region


#Region "Miscellaneous Note Routines"

	''' <summary>
	''' Gets the first token at the specified position in the array.
	''' </summary>
	''' <param name="lPos">The position in the array which is to be removed.</param>
	''' <returns>A string reperesenting the first token in the array.</returns>
	''' <remarks></remarks>
	Private Function PopOpToken(ByRef lPos As Integer) As String
		' Classifies a token without consuming it, and lPos is never changed. Operators return
		' their own text and other kinds a fixed name. A position past the end returns an empty
		' string, which matches no operator, so the end of input stops every level.
		If lPos < mcTokens.Count Then
			Select Case mcTokens(lPos).TokenType
				Case TokenType.TokenOperator
					Return mcTokens(lPos).Text
				Case TokenType.TokenIdentifier
					Return "ID"
				Case TokenType.TokenLiteral
					Return "Literal"
				Case TokenType.TokenComment
					Return "Comment"
				Case Else
					Return String.Empty
			End Select
		Else
			Return String.Empty
		End If
	End Function

#End Region

End Class ' Parser class
