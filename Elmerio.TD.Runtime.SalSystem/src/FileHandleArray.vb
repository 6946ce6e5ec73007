''' <summary>
''' Holds Int32 elements in an array of one to five dimensions that the SalBaseArray base builds
''' from the element type and the lengths or Bounds given to each constructor. Each Item overload
''' casts the shared m_Array to the rank it expects and maps every index to a storage position
''' through IndexDim0 to IndexDim4. Reads above the first dimension's true upper bound yield 0
''' without touching storage. Writes above it first set UpperBound(0) to that index, so assignment
''' can extend only the first dimension.
''' </summary>
Public Class FileHandleArray
	Inherits SalBaseArray

	' Constructors

	Public Sub New()
		' Passes a single length of 0, the same path that New(0) takes.
		MyBase.New(GetType(Int32), 0)
	End Sub

	Public Sub New(ByVal length1 As Int32)
		MyBase.New(GetType(Int32), length1)
	End Sub

	Public Sub New(ByVal bounds0 As Bounds)
		MyBase.New(GetType(Int32), bounds0)
	End Sub


	Public Sub New(ByVal length1 As Int32, ByVal length2 As Int32)
		MyBase.New(GetType(Int32), length1, length2)
	End Sub

	Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds)
		MyBase.New(GetType(Int32), bounds0, bounds1)
	End Sub

	Public Sub New(ByVal length1 As Int32, ByVal length2 As Int32, ByVal length3 As Int32)
		MyBase.New(GetType(Int32), length1, length2, length3)
	End Sub

	Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds, ByVal bounds2 As Bounds)
		MyBase.New(GetType(Int32), bounds0, bounds1, bounds2)
	End Sub


	Public Sub New(ByVal arrayLengths As Int32())
		MyBase.New(GetType(Int32), arrayLengths)
	End Sub

	Public Sub New(ByVal arrayBounds As Bounds())
		MyBase.New(GetType(Int32), arrayBounds)
	End Sub

	'
	' Item property for getting single-dimension array elements
	'

	Default Public Property Item(ByVal index As Int32) As Int32
		Get
			' Only the first index is checked, so a read above m_TrueUpperBoundDim0 returns 0 and
			' leaves the array as it is; for example, with a true upper bound of 4, Item(7) gives
			' 0.
			If (index > m_TrueUpperBoundDim0) Then
				Return 0
			End If
			' The cast needs m_Array to be a one-dimensional Int32 array, and an array of any
			' other rank makes DirectCast throw InvalidCastException.
			Return DirectCast(m_Array, Int32())(IndexDim0(index))
		End Get
		Set(ByVal Value As Int32)
			' The write below targets a position past the old bound, so the bound is raised to the
			' index before the store.
			If (index > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index
			End If
			DirectCast(m_Array, Int32())(IndexDim0(index)) = Value
		End Set
	End Property

	'
	' Item property for getting two-dimension array elements
	'

	Default Public Property Item(ByVal index1 As Int32, ByVal index2 As Int32) As Int32
		Get
			' As in the one-index form, only index1 is compared with the true bound, and index2
			' goes to IndexDim1 without a check here.
			If (index1 > m_TrueUpperBoundDim0) Then
				Return 0
			End If

			Return DirectCast(m_Array, Int32(,))(IndexDim0(index1), IndexDim1(index2))
		End Get
		Set(ByVal Value As Int32)
			' Only UpperBound(0) is changed here, whatever index2 is.
			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If
			DirectCast(m_Array, Int32(,))(IndexDim0(index1), IndexDim1(index2)) = Value
		End Set
	End Property

	'
	' Item property for getting Three dimension array elements
	'

	Default Public Property Item(ByVal index1 As Int32, ByVal index2 As Int32, ByVal index3 As Int32) As Int32
		Get
			If (index1 > m_TrueUpperBoundDim0) Then
				Return 0
			End If

			Return DirectCast(m_Array, Int32(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3))
		End Get
		Set(ByVal Value As Int32)
			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If
			DirectCast(m_Array, Int32(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)) = Value
		End Set
	End Property

	'
	' Item property for getting Four dimension array elements
	'

	Default Public Property Item(ByVal index1 As Int32, ByVal index2 As Int32, ByVal index3 As Int32, ByVal index4 As Int32) As Int32
		Get
			If (index1 > m_TrueUpperBoundDim0) Then
				Return 0
			End If

			Return DirectCast(m_Array, Int32(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4))
		End Get
		Set(ByVal Value As Int32)
			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If
			DirectCast(m_Array, Int32(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)) = Value
		End Set
	End Property

	'
	' Item property for getting Five dimension array elements
	'

	Default Public Property Item(ByVal index1 As Int32, ByVal index2 As Int32, ByVal index3 As Int32, ByVal index4 As Int32, ByVal index5 As Int32) As Int32
		Get
			If (index1 > m_TrueUpperBoundDim0) Then
				Return 0
			End If

			Return DirectCast(m_Array, Int32(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5))
		End Get
		Set(ByVal Value As Int32)
			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If
			DirectCast(m_Array, Int32(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)) = Value
		End Set
	End Property
End Class
