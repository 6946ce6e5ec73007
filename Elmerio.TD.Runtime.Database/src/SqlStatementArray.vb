''' <summary>
''' Typed SalBaseArray holding SqlStatement objects in one to five dimensions, with the base class
''' owning m_Array and the bounds. Reads and writes extend the first dimension when its index passes
''' m_TrueUpperBoundDim0 and translate every index through the matching IndexDimN helper. Reads fill
''' empty slots with a new SqlStatement that stays in the array, so element access never yields
''' Nothing.
''' </summary>
Public Class SqlStatementArray
	Inherits Elmerio.TD.Runtime.SalSystem.SalBaseArray

	''' <summary>
	''' Zero-length, one-dimensional starting point that grows as higher indexes are accessed.
	''' </summary>
	Public Sub New()
		MyBase.New(GetType(SqlStatement), 0)
	End Sub


	Public Sub New(ByVal length1 As Integer)
		MyBase.New(GetType(SqlStatement), length1)
	End Sub


	''' <summary>
	''' Bounds-based constructors take a bound object for each dimension instead of plain lengths,
	''' and the base class decides how those bounds are applied.
	''' </summary>
	Public Sub New(ByVal bounds0 As Elmerio.TD.Runtime.SalSystem.Bounds)
		MyBase.New(GetType(SqlStatement), bounds0)
	End Sub


	Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer)
		MyBase.New(GetType(SqlStatement), length1, length2)
	End Sub


	Public Sub New(ByVal bounds0 As Elmerio.TD.Runtime.SalSystem.Bounds, ByVal bounds1 As Elmerio.TD.Runtime.SalSystem.Bounds)
		MyBase.New(GetType(SqlStatement), bounds0, bounds1)
	End Sub


	Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer, ByVal length3 As Integer)
		MyBase.New(GetType(SqlStatement), length1, length2, length3)
	End Sub


	Public Sub New(ByVal bounds0 As Elmerio.TD.Runtime.SalSystem.Bounds, ByVal bounds1 As Elmerio.TD.Runtime.SalSystem.Bounds, ByVal bounds2 As Elmerio.TD.Runtime.SalSystem.Bounds)
		MyBase.New(GetType(SqlStatement), bounds0, bounds1, bounds2)
	End Sub


	Public Sub New(ByVal arrayLengths As Integer())
		MyBase.New(GetType(SqlStatement), arrayLengths)
	End Sub


	Public Sub New(ByVal dimensions As Elmerio.TD.Runtime.SalSystem.Bounds())
		MyBase.New(GetType(SqlStatement), dimensions)
	End Sub


	''' <summary>
	''' With a true upper bound of 2, reading index 4 sets UpperBound(0) to 4, finds Nothing in the
	''' new slot, stores a new SqlStatement there and returns it.
	''' </summary>
	Default Public Overloads Property Item(ByVal index As Integer) As SqlStatement
		Get
			If (index > m_TrueUpperBoundDim0) Then
				Me.UpperBound(0) = index
			End If

			Dim retval As SqlStatement = CType(m_Array, SqlStatement())(IndexDim0(index))
			' Storing the created statement means repeated reads of one index share a single
			' instance.
			If (retval Is Nothing) Then
				retval = New SqlStatement
				CType(m_Array, SqlStatement())(IndexDim0(index)) = retval
			End If

			Return retval
		End Get
		Set(ByVal value As SqlStatement)
			' Writing also grows dimension 0 first, so assigning past the current end extends the
			' array instead of failing; the value is stored unchanged, even Nothing.
			If (index > m_TrueUpperBoundDim0) Then
				Me.UpperBound(0) = index
			End If

			CType(m_Array, SqlStatement())(IndexDim0(index)) = value
		End Set
	End Property


	''' <summary>
	''' Growth applies to index0 only; index1 goes to IndexDim1 without any bound adjustment.
	''' </summary>
	Default Public Overloads Property Item(ByVal index0 As Integer, ByVal index1 As Integer) As SqlStatement
		Get
			If (index0 > m_TrueUpperBoundDim0) Then
				Me.UpperBound(0) = index0
			End If

			' m_Array must have rank 2 here, otherwise the cast to SqlStatement(,) throws
			' InvalidCastException.
			Dim retval As SqlStatement = CType(m_Array, SqlStatement(,))(IndexDim0(index0), IndexDim1(index1))
			If (retval Is Nothing) Then
				retval = New SqlStatement
				CType(m_Array, SqlStatement(,))(IndexDim0(index0), IndexDim1(index1)) = retval
			End If

			Return retval
		End Get
		Set(ByVal value As SqlStatement)
			If (index0 > m_TrueUpperBoundDim0) Then
				Me.UpperBound(0) = index0
			End If

			CType(m_Array, SqlStatement(,))(IndexDim0(index0), IndexDim1(index1)) = value
		End Set
	End Property

	''' <summary>
	''' Rank-3 access follows the same order: grow dimension 0, map all indexes, then create lazily
	''' on read.
	''' </summary>
	Default Public Overloads Property Item(ByVal index0 As Integer, ByVal index1 As Integer, ByVal index2 As Integer) As SqlStatement
		Get
			If (index0 > m_TrueUpperBoundDim0) Then
				Me.UpperBound(0) = index0
			End If

			Dim retval As SqlStatement = CType(m_Array, SqlStatement(,,))(IndexDim0(index0), IndexDim1(index1), IndexDim2(index2))
			If (retval Is Nothing) Then
				retval = New SqlStatement
				CType(m_Array, SqlStatement(,,))(IndexDim0(index0), IndexDim1(index1), IndexDim2(index2)) = retval
			End If

			Return retval
		End Get
		Set(ByVal value As SqlStatement)
			If (index0 > m_TrueUpperBoundDim0) Then
				Me.UpperBound(0) = index0
			End If

			CType(m_Array, SqlStatement(,,))(IndexDim0(index0), IndexDim1(index1), IndexDim2(index2)) = value
		End Set
	End Property

	''' <summary>
	''' Rank-4 access; only index0 can enlarge the array.
	''' </summary>
	Default Public Overloads Property Item(ByVal index0 As Integer, ByVal index1 As Integer, _
    										  ByVal index2 As Integer, ByVal index3 As Integer) As SqlStatement
		Get
			If (index0 > m_TrueUpperBoundDim0) Then
				Me.UpperBound(0) = index0
			End If

			Dim retval As SqlStatement = CType(m_Array, SqlStatement(,,,))(IndexDim0(index0), IndexDim1(index1), _
    																		IndexDim2(index2), IndexDim3(index3))
			If (retval Is Nothing) Then
				retval = New SqlStatement
				CType(m_Array, SqlStatement(,,,))(IndexDim0(index0), IndexDim1(index1), _
    												IndexDim2(index2), IndexDim3(index3)) = retval
			End If

			Return retval
		End Get
		Set(ByVal value As SqlStatement)
			If (index0 > m_TrueUpperBoundDim0) Then
				Me.UpperBound(0) = index0
			End If

			CType(m_Array, SqlStatement(,,,))(IndexDim0(index0), IndexDim1(index1), _
    											IndexDim2(index2), IndexDim3(index3)) = value
		End Set
	End Property


	''' <summary>
	''' Rank-5 access, the largest rank with a typed indexer in this class.
	''' </summary>
	Default Public Overloads Property Item(ByVal index0 As Integer, ByVal index1 As Integer, _
    										 ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As SqlStatement
		Get
			If (index0 > m_TrueUpperBoundDim0) Then
				Me.UpperBound(0) = index0
			End If

			Dim retval As SqlStatement = CType(m_Array, SqlStatement(,,,,))(IndexDim0(index0), IndexDim1(index1), _
    																		IndexDim2(index2), IndexDim3(index3), IndexDim4(index4))
			If (retval Is Nothing) Then
				retval = New SqlStatement
				CType(m_Array, SqlStatement(,,,,))(IndexDim0(index0), IndexDim1(index1), _
    												IndexDim2(index2), IndexDim3(index3), IndexDim4(index4)) = retval
			End If

			Return retval
		End Get
		Set(ByVal value As SqlStatement)
			If (index0 > m_TrueUpperBoundDim0) Then
				Me.UpperBound(0) = index0
			End If

			' The setter does no lazy creation, so a slot assigned Nothing is refilled with a new
			' SqlStatement on the next read.
			CType(m_Array, SqlStatement(,,,,))(IndexDim0(index0), IndexDim1(index1), _
    											IndexDim2(index2), IndexDim3(index3), IndexDim4(index4)) = value
		End Set
	End Property

End Class
