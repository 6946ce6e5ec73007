''' <summary>
''' Holds Object values in an array of one to five dimensions that SalBaseArray builds from
''' GetType(Object) and the given lengths or Bounds. Each Item overload casts m_Array to an Object
''' array of its rank and maps indexes through IndexDim0 to IndexDim4. Writes above the first
''' dimension's true upper bound set UpperBound(0) first. Reads above it return a boxed Integer 0,
''' not Nothing.
''' </summary>
Public Class SalMsgParamArray '' Message Parameters Array
    Inherits SalBaseArray

    '' Constructors
    Public Sub New()
        ' Creates one dimension of length 0, the same as New(0).
        MyBase.New(GetType(Object), 0)
    End Sub

    Public Sub New(ByVal length1 As Integer)
        MyBase.New(GetType(Object), length1)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds)
        MyBase.New(GetType(Object), bounds0)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer)
        MyBase.New(GetType(Object), length1, length2)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds)
        MyBase.New(GetType(Object), bounds0, bounds1)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer, ByVal length3 As Integer)
        MyBase.New(GetType(Object), length1, length2, length3)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds, ByVal bounds2 As Bounds)
        MyBase.New(GetType(Object), bounds0, bounds1, bounds2)
    End Sub

    Public Sub New(ByVal arrayLengths() As Integer)
        MyBase.New(GetType(Object), arrayLengths)
    End Sub

    Public Sub New(ByVal arrayBounds() As Bounds)
        MyBase.New(GetType(Object), arrayBounds)
    End Sub

    '
    ' Item property for getting single-dimension array elements
    '
    Default Public Property Item(ByVal index As Integer) As Object
        Get
            ' A read past the true bound gives 0, an Integer boxed as Object rather than Nothing,
            ' so a caller testing Is Nothing will not catch it. For example, with a true bound of
            ' 2, Item(5) returns 0 and the array is unchanged.
            If (index > m_TrueUpperBoundDim0) Then
                Return 0
            End If
            ' In range, the stored Object is returned as it is, so its runtime type is whatever
            ' was assigned.
            Return DirectCast(m_Array, Object())(IndexDim0(index))
        End Get
        Set(ByVal Value As Object)
            ' Raising UpperBound(0) before the store lets a write past the end, such as index 3
            ' with a true bound of 2, land inside the array.
            If (index > m_TrueUpperBoundDim0) Then
                UpperBound(0) = index
            End If
            ' The cast requires a one-dimensional Object array, and a multi-dimensional m_Array
            ' fails it with InvalidCastException.
            DirectCast(m_Array, Object())(IndexDim0(index)) = Value
        End Set
    End Property

    '
    ' Item property for getting two-dimension array elements
    '
    Default Public Property Item(ByVal index1 As Integer, ByVal index2 As Integer) As Object
        Get
            ' Only index1 is checked against the true bound, and past it the read is again Integer
            ' 0.
            If (index1 > m_TrueUpperBoundDim0) Then
                Return 0
            End If

            Return DirectCast(m_Array, Object(,))(IndexDim0(index1), IndexDim1(index2))
        End Get
        Set(ByVal Value As Object)
			' A write changes only the first dimension's bound, whatever the other indexes are.
			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If
			DirectCast(m_Array, Object(,))(IndexDim0(index1), IndexDim1(index2)) = Value
		End Set
	End Property

    '
    ' Item property for getting Three dimension array elements
    '
    Default Public Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As Object
        Get
            If (index1 > m_TrueUpperBoundDim0) Then
                Return 0
            End If

            Return DirectCast(m_Array, Object(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3))
        End Get
        Set(ByVal Value As Object)
			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If
			DirectCast(m_Array, Object(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)) = Value
		End Set
	End Property

    '
    ' Item property for getting Four dimension array elements
    '
    Default Public Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As Object
        Get
            If (index1 > m_TrueUpperBoundDim0) Then
                Return 0
            End If

            Return DirectCast(m_Array, Object(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4))
        End Get
        Set(ByVal Value As Object)
			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If
			DirectCast(m_Array, Object(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)) = Value
		End Set
	End Property


    '
    ' Item property for getting Five dimension array elements
    '
    Default Public Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer, ByVal index5 As Integer) As Object
        Get
            If (index1 > m_TrueUpperBoundDim0) Then
                Return 0
            End If

            ' The five-index form needs a five-dimensional m_Array for this cast to succeed.
            Return DirectCast(m_Array, Object(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5))
        End Get
        Set(ByVal Value As Object)
			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If
			DirectCast(m_Array, Object(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)) = Value
		End Set
	End Property
End Class
