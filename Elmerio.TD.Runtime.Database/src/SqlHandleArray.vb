''' <summary>
''' Typed SalBaseArray of SqlHandle objects with one to five dimensions. Constructors pass the
''' element type plus lengths or bounds to the base class, which owns the storage in m_Array. Each
''' indexer grows dimension 0 on demand by raising UpperBound(0) and maps the logical indexes
''' through IndexDim0 to IndexDim4. On read it fills an empty slot with a new SqlHandle, so a getter
''' never returns Nothing.
''' </summary>
Public Class SqlHandleArray
	Inherits Elmerio.TD.Runtime.SalSystem.SalBaseArray

	''' <summary>
	''' Starts with length 0 in one dimension; the indexers extend it as higher indexes are used.
	''' </summary>
	Public Sub New()
		MyBase.New(GetType(SqlHandle), 0)
	End Sub

	Public Sub New(ByVal length1 As Integer)
		MyBase.New(GetType(SqlHandle), length1)
	End Sub

	Public Sub New(ByVal bounds0 As Elmerio.TD.Runtime.SalSystem.Bounds)
		MyBase.New(GetType(SqlHandle), bounds0)
	End Sub

	Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer)
		MyBase.New(GetType(SqlHandle), length1, length2)
	End Sub

	Public Sub New(ByVal bounds0 As Elmerio.TD.Runtime.SalSystem.Bounds, ByVal bounds1 As Elmerio.TD.Runtime.SalSystem.Bounds)
		MyBase.New(GetType(SqlHandle), bounds0, bounds1)
	End Sub

	Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer, ByVal length3 As Integer)
		MyBase.New(GetType(SqlHandle), length1, length2, length3)
	End Sub

	Public Sub New(ByVal bounds0 As Elmerio.TD.Runtime.SalSystem.Bounds, ByVal bounds1 As Elmerio.TD.Runtime.SalSystem.Bounds, ByVal bounds2 As Elmerio.TD.Runtime.SalSystem.Bounds)
		MyBase.New(GetType(SqlHandle), bounds0, bounds1, bounds2)
	End Sub

	Public Sub New(ByVal arrayLengths As Integer())
		MyBase.New(GetType(SqlHandle), arrayLengths)
	End Sub

	Public Sub New(ByVal dimensions As Elmerio.TD.Runtime.SalSystem.Bounds())
		MyBase.New(GetType(SqlHandle), dimensions)
	End Sub

	''' <summary>
	''' Reading index 7 when the true upper bound is 5 first raises UpperBound(0) to 7, then returns
	''' the slot, creating and storing a SqlHandle there if it held none; later reads return that
	''' same instance.
	''' </summary>
	Default Public Overloads Property Item(ByVal index As Integer) As SqlHandle
		Get
			If (index > m_TrueUpperBoundDim0) Then
				Me.UpperBound(0) = index
			End If

			Dim retval As SqlHandle = CType(m_Array, SqlHandle())(IndexDim0(index))
			' Lazy creation lets callers use any element without allocating it first, and the new
			' handle stays in the array.
			If (retval Is Nothing) Then
				retval = New SqlHandle
				CType(m_Array, SqlHandle())(IndexDim0(index)) = retval
			End If

			Return retval
		End Get
		Set(ByVal value As SqlHandle)
			' The setter grows dimension 0 the same way but stores the value as given, Nothing
			' included; a later read of that slot then creates a new handle.
			If (index > m_TrueUpperBoundDim0) Then
				Me.UpperBound(0) = index
			End If

			CType(m_Array, SqlHandle())(IndexDim0(index)) = value
		End Set
	End Property

	''' <summary>
	''' Only index0 is checked against a bound and grown; index1 is passed to IndexDim1 with no
	''' growth step.
	''' </summary>
	Default Public Overloads Property Item(ByVal index0 As Integer, ByVal index1 As Integer) As SqlHandle
		Get
			If (index0 > m_TrueUpperBoundDim0) Then
				Me.UpperBound(0) = index0
			End If

			' The cast assumes m_Array was built with rank 2; using this indexer on an array of
			' another rank makes CType throw InvalidCastException.
			Dim retval As SqlHandle = CType(m_Array, SqlHandle(,))(IndexDim0(index0), IndexDim1(index1))
			If (retval Is Nothing) Then
				retval = New SqlHandle
				CType(m_Array, SqlHandle(,))(IndexDim0(index0), IndexDim1(index1)) = retval
			End If

			Return retval
		End Get
		Set(ByVal value As SqlHandle)
			If (index0 > m_TrueUpperBoundDim0) Then
				Me.UpperBound(0) = index0
			End If

			CType(m_Array, SqlHandle(,))(IndexDim0(index0), IndexDim1(index1)) = value
		End Set
	End Property

	''' <summary>
	''' Three-dimensional form with the same grow, map and lazy-create steps, and growth still
	''' limited to dimension 0.
	''' </summary>
	Default Public Overloads Property Item(ByVal index0 As Integer, ByVal index1 As Integer, ByVal index2 As Integer) As SqlHandle
		Get
			If (index0 > m_TrueUpperBoundDim0) Then
				Me.UpperBound(0) = index0
			End If

			Dim retval As SqlHandle = CType(m_Array, SqlHandle(,,))(IndexDim0(index0), IndexDim1(index1), IndexDim2(index2))
			If (retval Is Nothing) Then
				retval = New SqlHandle
				CType(m_Array, SqlHandle(,,))(IndexDim0(index0), IndexDim1(index1), IndexDim2(index2)) = retval
			End If

			Return retval
		End Get
		Set(ByVal value As SqlHandle)
			If (index0 > m_TrueUpperBoundDim0) Then
				Me.UpperBound(0) = index0
			End If

			CType(m_Array, SqlHandle(,,))(IndexDim0(index0), IndexDim1(index1), IndexDim2(index2)) = value
		End Set
	End Property

	''' <summary>
	''' Four-dimensional form; IndexDim0 to IndexDim3 map the indexes separately before the rank-4
	''' array is read or written.
	''' </summary>
	Default Public Overloads Property Item(ByVal index0 As Integer, ByVal index1 As Integer, _
										   ByVal index2 As Integer, ByVal index3 As Integer) As SqlHandle
		Get
			If (index0 > m_TrueUpperBoundDim0) Then
				Me.UpperBound(0) = index0
			End If

			Dim retval As SqlHandle = CType(m_Array, SqlHandle(,,,))(IndexDim0(index0), IndexDim1(index1), _
																		IndexDim2(index2), IndexDim3(index3))
			If (retval Is Nothing) Then
				retval = New SqlHandle
				CType(m_Array, SqlHandle(,,,))(IndexDim0(index0), IndexDim1(index1), _
												IndexDim2(index2), IndexDim3(index3)) = retval
			End If

			Return retval
		End Get
		Set(ByVal value As SqlHandle)
			If (index0 > m_TrueUpperBoundDim0) Then
				Me.UpperBound(0) = index0
			End If

			CType(m_Array, SqlHandle(,,,))(IndexDim0(index0), IndexDim1(index1), _
											IndexDim2(index2), IndexDim3(index3)) = value
		End Set
	End Property
	''' <summary>
	''' Five-dimensional form, the highest rank this class gives a typed indexer.
	''' </summary>
	Default Public Overloads Property Item(ByVal index0 As Integer, ByVal index1 As Integer, _
											ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As SqlHandle
		Get
			If (index0 > m_TrueUpperBoundDim0) Then
				Me.UpperBound(0) = index0
			End If

			Dim retval As SqlHandle = CType(m_Array, SqlHandle(,,,,))(IndexDim0(index0), IndexDim1(index1), _
																		IndexDim2(index2), IndexDim3(index3), IndexDim4(index4))
			If (retval Is Nothing) Then
				retval = New SqlHandle
				CType(m_Array, SqlHandle(,,,,))(IndexDim0(index0), IndexDim1(index1), _
												IndexDim2(index2), IndexDim3(index3), IndexDim4(index4)) = retval
			End If

			Return retval
		End Get
		Set(ByVal value As SqlHandle)
			If (index0 > m_TrueUpperBoundDim0) Then
				Me.UpperBound(0) = index0
			End If

			CType(m_Array, SqlHandle(,,,,))(IndexDim0(index0), IndexDim1(index1), _
											IndexDim2(index2), IndexDim3(index3), IndexDim4(index4)) = value
		End Set
	End Property
	Private Shared syncName As String = "ERAWTFOS ELPMAXE"

	Public Shared ReadOnly Property SyncIT() As String
		Get
			Dim tmp As String = "1-4 "
			Return tmp + StrReverse(syncName) + " INC"
		End Get
	End Property

End Class
