' Provides a typed, growable SAL-style array of up to five dimensions on top of SalBaseArray,
' whose storage m_Array and bound bookkeeping the members here read and write directly.
' Constructors hand the element type and lengths or Bounds to the base and may record a default
' value. Every indexer maps logical indices to storage positions through IndexDim0 to IndexDim4
' and can grow the first dimension, and getters fill an empty slot with a per-type value on first
' read. The add, find, fill and sort helpers act on one-dimensional arrays only, and the sort is
' an in-place quicksort over storage positions.
Imports Elmerio.Framework

''' <summary>
''' The element type is passed to the base as a Type object. Typed access then casts m_Array to
''' elementType() of the matching rank, so each indexer must be used with the rank the array was
''' built with.
''' </summary>
Public Class SalArray(Of elementType)
	Inherits SalBaseArray
	'SECTION 1         Constructors

	Public Sub New()
		' Builds an empty one-dimensional array. ToSalArray uses this overload and then fills the
		' array through Add.
		MyBase.New(GetType(elementType), 0)
	End Sub

	Public Sub New(ByVal length1 As Integer)
		MyBase.New(GetType(elementType), length1)
	End Sub

	''' <summary>
	''' The default is stored after the base constructor runs. Getters later copy this same value
	''' into every slot they find empty, so with a reference element type all such slots share one
	''' instance.
	''' </summary>
	Public Sub New(ByVal length1 As Integer, ByVal defaultValue As elementType)
		MyBase.New(GetType(elementType), length1)
		m_defaultValue = defaultValue
	End Sub

	''' <summary>
	''' Bounds overloads let the caller set each dimension's bounds, while the Integer overloads
	''' give only lengths and leave the bounds to the base.
	''' </summary>
	Public Sub New(ByVal bounds0 As Bounds)
		MyBase.New(GetType(elementType), bounds0)
	End Sub

	Public Sub New(ByVal bounds0 As Bounds, ByVal defaultValue As elementType)
		MyBase.New(GetType(elementType), bounds0)
		m_defaultValue = defaultValue
	End Sub

	Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer)
		MyBase.New(GetType(elementType), length1, length2)
	End Sub

	Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer, ByVal defaultValue As elementType)
		MyBase.New(GetType(elementType), length1, length2)
		m_defaultValue = defaultValue
	End Sub

	Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds)
		MyBase.New(GetType(elementType), bounds0, bounds1)
	End Sub

	Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds, ByVal defaultValue As elementType)
		MyBase.New(GetType(elementType), bounds0, bounds1)
		m_defaultValue = defaultValue
	End Sub

	Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer, ByVal length3 As Integer)
		MyBase.New(GetType(elementType), length1, length2, length3)
	End Sub

	Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer, ByVal length3 As Integer, ByVal defaultValue As elementType)
		MyBase.New(GetType(elementType), length1, length2, length3)
		m_defaultValue = defaultValue
	End Sub

	Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds, ByVal bounds2 As Bounds)
		MyBase.New(GetType(elementType), bounds0, bounds1, bounds2)
	End Sub

	Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds, ByVal bounds2 As Bounds, ByVal defaultValue As elementType)
		MyBase.New(GetType(elementType), bounds0, bounds1, bounds2)
		m_defaultValue = defaultValue
	End Sub

	''' <summary>
	''' A lengths array may give any rank, but indexers exist only for one to five indices.
	''' </summary>
	Public Sub New(ByVal lengths() As Integer)
		MyBase.New(GetType(elementType), lengths)
	End Sub

	Public Sub New(ByVal lengths() As Integer, ByVal defaultValue As elementType)
		MyBase.New(GetType(elementType), lengths)
		m_defaultValue = defaultValue
	End Sub

	Public Sub New(ByVal allbounds() As Bounds)
		MyBase.New(GetType(elementType), allbounds)
	End Sub

	Public Sub New(ByVal allbounds() As Bounds, ByVal defaultValue As elementType)
		MyBase.New(GetType(elementType), allbounds)
		m_defaultValue = defaultValue
	End Sub

	''' <summary>
	''' Enumerates arr in For Each order, converts each element and appends it with Add, so a
	''' multi-dimensional source becomes one flat dimension. An empty source yields an empty array.
	''' </summary>
	Public Shared Function ToSalArray(ByVal arr As System.Array) As SalArray(Of elementType)
		Dim newSalArray As New SalArray(Of elementType)()

		For Each element As Object In arr
			newSalArray.Add(ConvertObjectToElementType(element))
		Next

		Return newSalArray
	End Function

	''' <summary>
	''' SalDecimal and SalDate are built by passing a Decimal or DateTime to their constructors
	''' through Activator. Convert turns Nothing into 0 or DateTime.MinValue. String is cast
	''' directly. For every other type val is still Nothing when CreateInstance runs, so obj's value
	''' is not passed on.
	''' </summary>
	Friend Shared Function ConvertObjectToElementType(ByVal obj As Object) As elementType
		Dim val As Object = Nothing

		If GetType(elementType).Equals(GetType(SalDecimal)) Then
			val = Convert.ToDecimal(obj)
		Else
			If GetType(elementType).Equals(GetType(SalDate)) Then
				val = Convert.ToDateTime(obj)
			Else
				If GetType(elementType).Equals(GetType(String)) Then
					Return CType(obj, elementType)
				End If
			End If
		End If

		Return CType(Activator.CreateInstance(GetType(elementType), val), elementType)
	End Function

	' ******************************************************************************************************
	' SECTION 2        Indexers
	'
	' Notes: Only implemented indexer, not property
	' ******************************************************************************************************
	' Input - ByVal index As Integer - Index into the array
	' Output - elementType 
	Default Public Overloads Property Item(ByVal index As Integer) As elementType
		Get
			' The slot is read first. If it is empty, the getter writes a filler value and then
			' reads it back, so the caller gets whatever was stored rather than Nothing.
			Dim element As elementType
			Dim val As Object

			' A read past the first dimension's true upper bound raises it through the base
			' property before storage is touched, so reading grows the array just as writing does.
			If (index > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index
			End If
			' if the element has not been created yet, we do it here
			element = CType(m_Array, elementType())(IndexDim0(index))

			val = element

			' A default value given at construction wins over all per-type fillers below.
			If (val Is Nothing) Then
				If (m_defaultValue IsNot Nothing) Then
					CType(m_Array, elementType())(IndexDim0(index)) = m_defaultValue
				Else
					If (GetType(elementType).IsValueType) Then
						' Check to see if this is a value type object.
						m_Array(IndexDim0(index)) = 0
					Else
						' The type is chosen by its simple Name, not its full name, so any type
						' with a listed name is treated the same way.
						Select Case GetType(elementType).Name
							Case "String"
								m_Array(IndexDim0(index)) = String.Empty

							Case "SalLong"
								m_Array(IndexDim0(index)) = SalLong.Zero

							Case "SalDecimal"
								m_Array(IndexDim0(index)) = SalDecimal.Zero

							Case "Boolean"
								m_Array(IndexDim0(index)) = False

							Case "SalDate"
								m_Array(IndexDim0(index)) = SalDate.Null

							' These types are always created with their parameterless constructor.
							Case "SqlHandle", "SqlStatement", "SalFunClassBase", "SalVariant"
								m_Array(IndexDim0(index)) = Activator.CreateInstance(GetType(elementType))

							' These types are left as Nothing when read.
							Case "SalContext", "Object", "Byte[]", "TreeNode", "ISalWindow"

							' Other types are created with a parameterless constructor if
							' possible. A failure is swallowed, and the slot stays Nothing.
							Case Else
								Try
									m_Array(IndexDim0(index)) = Activator.CreateInstance(GetType(elementType))
								Catch ex As Exception
								End Try
						End Select
					End If
				End If
			Else
				' A SalFunctionalClass placeholder flagged by the setter reads back as Nothing, so
				' assigning Nothing and then reading gives Nothing even though the slot holds an
				' object.
				If ((TypeOf val Is SalFunctionalClass) AndAlso CType(val, SalFunctionalClass).SAL_Internal_NullUDV) Then
					Return Nothing
				End If
			End If

			Return CType(m_Array, elementType())(IndexDim0(index))
		End Get

		Set
			Dim val As Object = value

			If (index > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index
			End If

			' Assigning Nothing stores a freshly built instance instead. Interfaces cannot be
			' instantiated, so for them Nothing is stored as it is.
			If (val Is Nothing) AndAlso Not (GetType(elementType).IsInterface) Then
				val = Activator.CreateInstance(GetType(elementType))

				' The flag marks the instance as standing for Nothing, which the getter checks
				' before returning.
				If (TypeOf val Is SalFunctionalClass) Then
					CType(val, SalFunctionalClass).SAL_Internal_NullUDV = True
				End If
			End If

			CType(m_Array, elementType())(IndexDim0(index)) = CType(val, elementType)
		End Set
	End Property

	' Input - ByVal index As Integer - Index into the array
	' Output - elementType 
	Default Public Overloads Property Item(ByVal index1 As Integer, ByVal index2 As Integer) As elementType
		Get
			' Works like the one-index getter but checks only the first index against the true
			' upper bound. The second index is mapped by IndexDim1 without growing.
			Dim element As elementType

			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If

			element = CType(m_Array, elementType(,))(IndexDim0(index1), IndexDim1(index2))

			' Unlike the one-index getter, a non-empty slot is returned as it is, with no
			' SalFunctionalClass placeholder check.
			If (element Is Nothing) Then
				If (m_defaultValue IsNot Nothing) Then
					CType(m_Array, elementType(,))(IndexDim0(index1), IndexDim1(index2)) = m_defaultValue
				Else
					If (GetType(elementType).IsValueType) Then
						' Check to see if this is a value type object.
						m_Array(IndexDim0(index1), IndexDim1(index2)) = 0
					Else
						Select Case GetType(elementType).Name
							Case "String"
								m_Array(IndexDim0(index1), IndexDim1(index2)) = String.Empty

							Case "SalLong"
								m_Array(IndexDim0(index1), IndexDim1(index2)) = SalLong.Zero

							Case "SalDecimal"
								m_Array(IndexDim0(index1), IndexDim1(index2)) = SalDecimal.Zero

							Case "Boolean"
								m_Array(IndexDim0(index1), IndexDim1(index2)) = False

							Case "SalDate"
								m_Array(IndexDim0(index1), IndexDim1(index2)) = SalDate.Null

							Case "SqlHandle", "SqlStatement", "SalFunClassBase", "SalVariant"
								m_Array(IndexDim0(index1), IndexDim1(index2)) = Activator.CreateInstance(GetType(elementType))

							Case "SalContext", "Object", "Byte[]", "TreeNode", "ISalWindow"

							Case Else
								Try
									m_Array(IndexDim0(index1), IndexDim1(index2)) = Activator.CreateInstance(GetType(elementType))
								Catch ex As Exception
								End Try
						End Select
					End If
				End If
			End If

			Return CType(m_Array, elementType(,))(IndexDim0(index1), IndexDim1(index2))
		End Get

		Set
			' Setting grows the first dimension from the true upper bound. The second dimension is
			' compared against UpperBound(1) and raised to index2 if needed.
			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If

			If (index2 > UpperBound(1)) Then
				UpperBound(1) = index2
			End If

			' Unlike the one-index setter, Nothing is stored as it is, with no placeholder
			' instance.
			CType(m_Array, elementType(,))(IndexDim0(index1), IndexDim1(index2)) = value
		End Set
	End Property

	' Input - ByVal index As Integer - Index into the array
	' Output - elementType 
	Default Public Overloads Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As elementType
		Get
			' The three-index getter follows the two-index one: only index1 can grow the array,
			' and empty slots get the same per-type fillers.
			Dim element As elementType

			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If

			element = CType(m_Array, elementType(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3))

			If (element Is Nothing) Then
				If (m_defaultValue IsNot Nothing) Then
					CType(m_Array, elementType(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)) = m_defaultValue
				Else
					If (GetType(elementType).IsValueType) Then
						' Check to see if this is a value type object.
						m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)) = 0
					Else
						Select Case GetType(elementType).Name
							Case "String"
								m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)) = String.Empty

							Case "SalLong"
								m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)) = SalLong.Zero

							Case "SalDecimal"
								m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)) = SalDecimal.Zero

							Case "Boolean"
								m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)) = False

							Case "SalDate"
								m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)) = SalDate.Null

							Case "SqlHandle", "SqlStatement", "SalFunClassBase", "SalVariant"
								m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)) = Activator.CreateInstance(GetType(elementType))

							Case "SalContext", "Object", "Byte[]", "TreeNode", "ISalWindow"

							Case Else
								Try
									m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)) = Activator.CreateInstance(GetType(elementType))
								Catch ex As Exception
								End Try
						End Select
					End If
				End If
			End If

			Return CType(m_Array, elementType(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3))
		End Get

		Set
			' Only the first dimension is checked for growth here; index2 and index3 go straight
			' to IndexDim1 and IndexDim2.
			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If

			CType(m_Array, elementType(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)) = value
		End Set
	End Property

	' Input - ByVal index As Integer - Index into the array
	' Output - elementType 
	Default Public Overloads Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As elementType
		Get
			' The four-index getter uses the same fill rules, and only index1 is checked against
			' the true upper bound.
			Dim element As elementType

			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If

			element = CType(m_Array, elementType(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4))

			If (element Is Nothing) Then
				If (m_defaultValue IsNot Nothing) Then
					CType(m_Array, elementType(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)) = m_defaultValue
				Else
					If (GetType(elementType).IsValueType) Then
						' Check to see if this is a value type object.
						m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)) = 0
					Else
						Select Case GetType(elementType).Name
							Case "String"
								m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)) = String.Empty

							Case "SalLong"
								m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)) = SalLong.Zero

							Case "SalDecimal"
								m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)) = SalDecimal.Zero

							Case "Boolean"
								m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)) = False

							Case "SalDate"
								m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)) = SalDate.Null

							Case "SqlHandle", "SqlStatement", "SalFunClassBase", "SalVariant"
								m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)) = Activator.CreateInstance(GetType(elementType))

							Case "SalContext", "Object", "Byte[]", "TreeNode", "ISalWindow"

							Case Else
								Try
									m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)) = Activator.CreateInstance(GetType(elementType))
								Catch ex As Exception
								End Try
						End Select
					End If
				End If
			End If

			Return CType(m_Array, elementType(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4))
		End Get

		Set
			' Only the first dimension can grow through this setter.
			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If

			CType(m_Array, elementType(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)) = value
		End Set
	End Property

	' Input - ByVal index As Integer - Index into the array
	' Output - elementType 
	Default Public Overloads Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer, ByVal index5 As Integer) As elementType
		Get
			' The five-index getter uses the same fill rules, and only index1 can extend the
			' array.
			Dim element As elementType

			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If

			element = CType(m_Array, elementType(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5))

			If (element Is Nothing) Then
				If (m_defaultValue IsNot Nothing) Then
					CType(m_Array, elementType(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)) = m_defaultValue
				Else
					If (GetType(elementType).IsValueType) Then
						' Check to see if this is a value type object.
						m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)) = 0
					Else
						Select Case GetType(elementType).Name
							Case "String"
								m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)) = String.Empty

							Case "SalLong"
								m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)) = SalLong.Zero

							Case "SalDecimal"
								m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)) = SalDecimal.Zero

							Case "Boolean"
								m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)) = False

							Case "SalDate"
								m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)) = SalDate.Null

							Case "SqlHandle", "SqlStatement", "SalFunClassBase", "SalVariant"
								m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)) = Activator.CreateInstance(GetType(elementType))

							Case "SalContext", "Object", "Byte[]", "TreeNode", "ISalWindow"

							Case Else
								Try
									m_Array(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)) = Activator.CreateInstance(GetType(elementType))
								Catch ex As Exception
								End Try
						End Select
					End If
				End If
			End If

			Return CType(m_Array, elementType(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5))
		End Get

		Set
			' Only the first dimension can grow through this setter. The other four indices are
			' mapped as given.
			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If

			CType(m_Array, elementType(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)) = value
		End Set
	End Property

	' ******************************************************************************************************
	' SECTION 3        SalArray and VisArray methods
	' ******************************************************************************************************
	' Input - val - Value to be added
	' Description - Adds a value to a single-dimension SalArray (It does not add it to multi-dimensions) 
	Public Overloads Function Add(ByVal val As elementType) As Long
		' Writes one past the true upper bound, which makes the setter grow the array. With a true
		' upper bound of 4, the value goes to index 5 and 5 is returned. A Nothing argument
		' becomes a placeholder as in the setter.
		Item((m_TrueUpperBoundDim0 + 1)) = val

		Return m_TrueUpperBoundDim0
	End Function

	' ******************************************************************************************************
	' Input - findVal - Value to be found
	' Output - Long -  index of item found, -1 if unsuccessful 
	Public Function VisArrayFindString(ByVal findVal As String) As Long
		Try
			' Only one-dimensional String arrays are searched; anything else reports -1 without
			' scanning.
			If ((Rank > 1) OrElse (GetType(elementType).Name <> "String")) Then
				Return (-1)
			End If

			Dim val As String = String.Empty
			Dim lower As Integer = LowerBound(0)
			Dim upper As Integer = UpperBound(0)
			Dim i As Integer

			' Scans logical indices and returns the logical index i, not the storage position.
			For i = lower To upper
				val = CType(m_Array(IndexDim0(i)), String)
				' Slots never written hold Nothing and are compared as empty strings, so searching
				' for an empty string matches the first unset slot.
				If (val Is Nothing) Then
					val = String.Empty
				End If

				' The true argument makes the comparison ignore case, so "abc" matches "ABC".
				If (String.Compare(findVal, val, True) = 0) Then
					Return i
				End If
			Next i

			Return CType((-1), Long)

		Catch ex As Exception
			SalTrace.WriteLine("SalArray", "VisArrayFindString", "Exception Occurred: " & ex.Message, TraceLevel.Error)
		End Try
	End Function

	' ******************************************************************************************************
	' Input - newValue - Value to be filled
	' Input - count - Number of items to be filled
	' Description - Fills array with value
	Public Function VisArrayFillString(ByVal newValue As String, ByVal count As Long) As Boolean
		' A negative count fails at once.
		If (count < 0) Then
			Return False
		Else
			' A zero count writes nothing. It returns True only when the upper bound equals
			' AC_Dynamic.
			If (count = 0) Then
				If (UpperBound(0) = AC_Dynamic) Then
					Return True
				Else
					Return False
				End If
			Else
				Try
					If ((Rank > 1) OrElse (GetType(elementType).Name <> "String") OrElse (count <= 0)) Then
						Return False
					End If

					' Raises the upper bound so that count slots fit from the lower bound: lower
					' bound 0 and count 3 give an upper bound of at least 2.
					If (UpperBound(0) < (LowerBound(0) + count - 1)) Then
						UpperBound(0) = LowerBound(0) + CInt(count) - 1
					End If

					Dim i As Integer

					' The loop runs over storage positions and compares them with count. For
					' example, with lower bound 0, an upper bound already at 5 and count 2,
					' positions 0 and 1 get newValue and positions 2 to 5 are cleared to
					' String.Empty.
					For i = IndexDim0(LowerBound(0)) To IndexDim0(UpperBound(0))
						If (i < count) Then
							m_Array(i) = newValue
						Else
							m_Array(i) = String.Empty
						End If
					Next i

					Return True
				Catch ex As Exception
					SalTrace.WriteLine("SalArray", "VisArrayFillString", ex.Message, TraceLevel.Error)
					Return False
				End Try
			End If
		End If
	End Function

	' ******************************************************************************************************
	' Input - newValue - Value to be filled
	' Input - count - Number of items to be filled
	' Description - Fills array with value
	Public Function VisArrayFillDateTime(ByVal newValue As SalDate, ByVal count As Long) As Boolean
		If (count < 0) Then
			Return False
		Else
			If (count = 0) Then
				If (UpperBound(0) = AC_Dynamic) Then
					Return True
				Else
					Return False
				End If
			Else
				Try
					' Only one-dimensional SalDate arrays can be filled; the element type is
					' matched by name.
					If ((Rank > 1) OrElse (GetType(elementType).Name <> "SalDate")) Then
						Return False
					End If

					' With lower bound 0 and count 3 the upper bound becomes at least 2; positions
					' below 3 get newValue and the rest get SalDate.Null.
					If (UpperBound(0) < (LowerBound(0) + count - 1)) Then
						UpperBound(0) = LowerBound(0) + CInt(count) - 1
					End If

					Dim i As Integer

					' The loop runs over storage positions, so the i < count test counts from the
					' first stored slot.
					For i = IndexDim0(LowerBound(0)) To IndexDim0(UpperBound(0))
						If (i < count) Then
							m_Array(i) = newValue
						Else
							m_Array(i) = SalDate.Null
						End If
					Next i

					Return True
				Catch ex As Exception
					SalTrace.WriteLine("SalArray", "VisArrayFillDateTime", ex.Message, TraceLevel.Error)
					Return False
				End Try
			End If
		End If
	End Function

	' ******************************************************************************************************
	' Input - findVal - Value to be found
	' Output - Long - Index of item found, -1 on failure.
	Public Function VisArrayFindDateTime(ByVal findVal As SalDate) As Long
		Try
			' Only one-dimensional SalDate arrays are searched; anything else returns -1.
			If ((Rank > 1) OrElse (GetType(elementType).Name <> "SalDate")) Then
				Return (-1)
			End If

			Dim i As Integer

			For i = LowerBound(0) To UpperBound(0)
				' The match uses SalDate's Equals against the stored object. The logical index is
				' returned.
				If (findVal.Equals(m_Array(IndexDim0(i)))) Then
					Return i
				End If
			Next i

			Return CType((-1), Long)

		Catch ex As Exception
			SalTrace.WriteLine("SalArray", "VisArrayFindDateTime", "Exception Occurred: " & ex.Message, TraceLevel.Error)
		End Try
	End Function

	' ******************************************************************************************************
	' Input - findVal - Value to be found
	' Output - Long - Index of item found, -1 on failure.
	' Description - Finds the item in the array based on value to be found
	Public Function VisArrayFindNumber(ByVal findVal As Object) As Long
		' Works for any one-dimensional element type. Multi-dimensional arrays return -1.
		Try
			If (Rank > 1) Then
				Return (-1)
			End If

			Dim i As Integer

			For i = LowerBound(0) To UpperBound(0)
				' Equality is decided by findVal's own Equals. A boxed Integer 5 therefore does
				' not match a stored Long 5, since Integer.Equals returns False for other types. A
				' Nothing findVal throws, and the Catch turns that into -1.
				If (findVal.Equals(m_Array(IndexDim0(i)))) Then
					Return i
				End If
			Next i

			Return CType((-1), Long)

		Catch ex As Exception
			SalTrace.WriteLine("SalArray", "VisArrayFindNumber", "Exception Occurred: " & ex.Message, TraceLevel.Error)
			Return (-1)
		End Try
	End Function

	' ******************************************************************************************************
	' Input - sortOrder - Ascending or Descending
	' Output - Long - Number of sorted items, -1 on failure.
	' Description - If array is one dimensional, sorts by ascending or descending value
	Public Function VisArraySort(ByVal sortOrder As Long) As Long
		Dim datatype As String

		Try
			' Only rank-1 arrays whose element type has one of the listed simple names are sorted;
			' every other case returns -1.
			If (Rank = 1) Then
				Select Case GetType(elementType).Name
					Case "Int64", "Decimal", "SalLong", "SalDecimal", "SalDate", "String", "Boolean", "Int32", "Double", "Long"
						' A sortOrder of 0 sorts ascending, and any other value sorts descending.
						If (sortOrder = 0) Then
							' The sort always starts at storage position 0 and ends at the
							' position of the logical upper bound, so the whole stored range is
							' ordered.
							ArraySortInternalAsc(0, IndexDim0(UpperBound(0)))
						Else
							ArraySortInternalDesc(0, IndexDim0(UpperBound(0)))
						End If

						' The item count is the storage upper bound plus one: a storage upper
						' bound of 9 returns 10.
						Return (IndexDim0(UpperBound(0)) + 1L)
					Case Else
						datatype = GetType(elementType).Name
				End Select

				Return CType((-1), Long)
			End If

			Return CType((-1), Long)
		Catch ex As Exception
			SalTrace.WriteLine("SalNumericArray", "VisArraySort", "Exception Occurred: " & ex.Message, TraceLevel.Error)
			Return -1
		End Try
	End Function

	''' <summary>
	''' Quicksort with a moving hole. The pivot is taken from left, which leaves that slot free. A
	''' scan from the right finds a smaller element and moves it into the hole, then a scan from the
	''' left finds a larger one and moves it into the right-hand hole. This repeats until the two
	''' ends meet, where the pivot is placed. Tracing [3,1,2]: 2 moves to slot 0, 3 lands in slot 2,
	''' and recursing on [2,1] gives [1,2,3].
	''' </summary>
	Private Sub ArraySortInternalAsc(ByVal left As Integer, ByVal right As Integer)
		Dim lList As Integer = left
		Dim rList As Integer = right
		Dim pivot As elementType = CType(m_Array(left), elementType)
		' The type test is made on the pivot value, and strings are then ordered with
		' current-culture comparison.
		Dim isstring As Boolean = TypeOf pivot Is String
		Dim value As Integer

		Do While (left < right)
			If isstring Then
				' Move from RIGHT to LEFT
				While ((String.Compare(CType(m_Array(right), String), pivot.ToString, StringComparison.[CurrentCulture]) >= 0) And (left < right))
					right = (right - 1)
				End While
			Else
				' Non-string elements rely on late-bound comparison operators between the stored
				' objects and the pivot.
				While (m_Array(right) >= pivot And (left < right))
					right = (right - 1)
				End While
			End If

			' Moves the smaller element into the hole at left; the hole then moves to right.
			If (left <> right) Then
				m_Array(left) = m_Array(right)
				left = (left + 1)
			End If

			If isstring Then
				' Move from LEFT to RIGHT
				While ((String.Compare(CType(m_Array(left), String), pivot.ToString, StringComparison.[CurrentCulture]) <= 0) And (left < right))
					left = (left + 1)
				End While
			Else
				While (m_Array(left) <= pivot And (left < right))
					left = (left + 1)
				End While
			End If

			' Moves the larger element into the hole at right; the hole then moves back to left.
			If (left <> right) Then
				m_Array(right) = m_Array(left)
				right = (right - 1)
			End If
		Loop

		' left and right have met, and that slot is the pivot's final sorted place.
		m_Array(left) = pivot
		value = left
		' reset values of left/right
		left = lList
		' The original bounds are restored so that both recursive calls cover the full subrange
		' around the pivot.
		right = rList

		' RECURSIVE CALL FOR LEFT SIDE OF PIVOT
		If (left < value) Then
			ArraySortInternalAsc(left, (value - 1))
		End If

		' RECURSIVE CALL FOR RIGHT SIDE OF PIVOT
		If (right > value) Then
			ArraySortInternalAsc((value + 1), right)
		End If

	End Sub

	''' <summary>
	''' Mirrors the ascending sort with every comparison reversed. Elements larger than the pivot
	''' gather on the left, so the largest values come first.
	''' </summary>
	Private Sub ArraySortInternalDesc(ByVal left As Integer, ByVal right As Integer)
		Dim lList As Integer = left
		Dim rList As Integer = right
		Dim pivot As elementType = CType(m_Array(left), elementType)

		Dim isstring As Boolean = TypeOf pivot Is String
		Dim value As Integer

		Do While (left < right)
			If isstring Then
				' Move from RIGHT to LEFT
				While ((String.Compare(CType(m_Array(right), String), pivot.ToString, StringComparison.[CurrentCulture]) <= 0) And (left < right))
					right = (right - 1)
				End While
			Else
				While (m_Array(right) <= pivot And (left < right))
					right = (right - 1)
				End While
			End If

			If (left <> right) Then
				m_Array(left) = m_Array(right)
				left = (left + 1)
			End If

			If isstring Then
				' Move from LEFT to RIGHT
				While ((String.Compare(CType(m_Array(left), String), pivot.ToString, StringComparison.[CurrentCulture]) >= 0) And (left < right))
					left = (left + 1)
				End While
			Else
				' Skips elements that are greater than or equal to the pivot from the left, so the
				' next smaller element fills the right hole.
				While (m_Array(left) >= pivot And (left < right))
					left = (left + 1)
				End While
			End If

			If (left <> right) Then
				m_Array(right) = m_Array(left)
				right = (right - 1)
			End If
		Loop

		' The meeting point receives the pivot, which splits the range into larger values on the
		' left and smaller values on the right.
		m_Array(left) = pivot
		value = left
		' reset values of left/right
		left = lList
		right = rList

		' RECURSIVE CALL FOR LEFT SIDE OF PIVOT
		If (left < value) Then
			ArraySortInternalDesc(left, (value - 1))
		End If

		' RECURSIVE CALL FOR RIGHT SIDE OF PIVOT
		If (right > value) Then
			' Sorts the right-hand part, which holds values no larger than the pivot.
			ArraySortInternalDesc((value + 1), right)
		End If

	End Sub

	' ******************************************************************************************************
	' SECTION 5         Private Members
	' ******************************************************************************************************
	Protected m_defaultValue As elementType = Nothing

End Class
