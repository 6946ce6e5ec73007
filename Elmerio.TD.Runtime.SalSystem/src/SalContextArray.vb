''' <summary>
''' Holds SalContext values in an array of one to five dimensions that SalBaseArray builds from
''' GetType(SalContext) and the given lengths or Bounds. Every constructor and Item overload carries
''' CLSCompliant(False). Each Item overload casts m_Array to the matching SalContext rank and maps
''' indexes through IndexDim0 to IndexDim4. Reads above the first dimension's true upper bound
''' return Nothing, and writes above it set UpperBound(0) before storing.
''' </summary>
Public Class SalContextArray
	Inherits SalBaseArray

	<System.CLSCompliant(False)> _
	Public Sub New()
		MyBase.New(GetType(SalContext), 0)
	End Sub

	<System.CLSCompliant(False)> _
	Public Sub New(ByVal length1 As Int32)
		' Starts as one dimension of length 0, the same as New(0).
		MyBase.New(GetType(SalContext), length1)
	End Sub

	<System.CLSCompliant(False)> _
	Public Sub New(ByVal bounds0 As Bounds)
		MyBase.New(GetType(SalContext), bounds0)
	End Sub

	<System.CLSCompliant(False)> _
	Public Sub New(ByVal length1 As Int32, ByVal length2 As Int32)
		MyBase.New(GetType(SalContext), length1, length2)
	End Sub

	<System.CLSCompliant(False)> _
	Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds)
		MyBase.New(GetType(SalContext), bounds0, bounds1)
	End Sub

	<System.CLSCompliant(False)> _
	Public Sub New(ByVal length1 As Int32, ByVal length2 As Int32, ByVal length3 As Int32)
		MyBase.New(GetType(SalContext), length1, length2, length3)
	End Sub

	<System.CLSCompliant(False)> _
	Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds, ByVal bounds2 As Bounds)
		MyBase.New(GetType(SalContext), bounds0, bounds1, bounds2)
	End Sub

	<System.CLSCompliant(False)> _
	Public Sub New(ByVal arrayLengths As Int32())
		MyBase.New(GetType(SalContext), arrayLengths)
	End Sub

	<System.CLSCompliant(False)> _
	Public Sub New(ByVal arrayBounds As Bounds())
		MyBase.New(GetType(SalContext), arrayBounds)
	End Sub

	'
	' Item property for getting single-dimension array elements
	'
	<System.CLSCompliant(False)> _
	Default Public Property Item(ByVal index As Int32) As SalContext
		Get
			' Nothing here is SalContext's default value, which a caller gets both for a read past
			' the bound and for a slot that holds the default.
			If (index > m_TrueUpperBoundDim0) Then
				Return Nothing
			End If
			' This cast requires a one-dimensional SalContext array, and an array of higher rank
			' makes DirectCast throw InvalidCastException.
			Return DirectCast(m_Array, SalContext())(IndexDim0(index))
		End Get
		Set(ByVal Value As SalContext)
			' Assigning past the true bound first moves UpperBound(0) to index, so the position
			' written lies inside the new bound.
			If (index > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index
			End If
			DirectCast(m_Array, SalContext())(IndexDim0(index)) = Value
		End Set
	End Property

	'
	' Item property for getting two-dimension array elements
	'
	<System.CLSCompliant(False)> _
	Default Public Property Item(ByVal index1 As Int32, ByVal index2 As Int32) As SalContext
		Get
			' Only the first index is compared with the true bound, and index2 reaches IndexDim1
			' without a check here.
			If (index1 > m_TrueUpperBoundDim0) Then
				Return Nothing
			End If

			Return DirectCast(m_Array, SalContext(,))(IndexDim0(index1), IndexDim1(index2))
		End Get
		Set(ByVal Value As SalContext)
			' Writes can extend only the first dimension, and index2 never changes a bound here.
			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If
			DirectCast(m_Array, SalContext(,))(IndexDim0(index1), IndexDim1(index2)) = Value
		End Set
	End Property

	'
	' Item property for getting Three dimension array elements
	'
	<System.CLSCompliant(False)> _
	Default Public Property Item(ByVal index1 As Int32, ByVal index2 As Int32, ByVal index3 As Int32) As SalContext
		Get
			If (index1 > m_TrueUpperBoundDim0) Then
				Return Nothing
			End If

			Return DirectCast(m_Array, SalContext(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3))
		End Get
		Set(ByVal Value As SalContext)
			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If
			DirectCast(m_Array, SalContext(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)) = Value
		End Set
	End Property

	'
	' Item property for getting Four dimension array elements
	'
	<System.CLSCompliant(False)> _
	Default Public Property Item(ByVal index1 As Int32, ByVal index2 As Int32, ByVal index3 As Int32, ByVal index4 As Int32) As SalContext
		Get
			If (index1 > m_TrueUpperBoundDim0) Then
				Return Nothing
			End If

			Return DirectCast(m_Array, SalContext(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4))
		End Get
		Set(ByVal Value As SalContext)
			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If
			DirectCast(m_Array, SalContext(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)) = Value
		End Set
	End Property

	'
	' Item property for getting Five dimension array elements
	'
	<System.CLSCompliant(False)> _
	Default Public Property Item(ByVal index1 As Int32, ByVal index2 As Int32, ByVal index3 As Int32, ByVal index4 As Int32, ByVal index5 As Int32) As SalContext
		Get
			If (index1 > m_TrueUpperBoundDim0) Then
				Return Nothing
			End If

			' The same rules hold with five indexes: only index1 is bounded here, and the cast
			' needs a five-dimensional array.
			Return DirectCast(m_Array, SalContext(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5))
		End Get
		Set(ByVal Value As SalContext)
			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If
			DirectCast(m_Array, SalContext(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)) = Value
		End Set
	End Property
End Class
