''' <summary>
''' Stores byte arrays in a SalBaseArray of one to five dimensions, and every constructor fixes the
''' element type as Byte(). Each indexer casts the inherited m_Array to the jagged array type for
''' its number of indices and maps logical indices to physical slots through IndexDim0 to IndexDim4.
''' A read past the first dimension's true upper bound returns Nothing without touching storage. A
''' write past it first assigns the new index to UpperBound(0). Only the first index is ever
''' compared with a bound here; the others go straight to their index mapping.
''' </summary>
Public Class ByteArrayArray
    Inherits SalBaseArray

    Public Sub New()
        ' Calls the same base overload as New(length1), with a length of 0.
        MyBase.New(GetType(System.Byte()), 0)
    End Sub

    Public Sub New(ByVal length1 As Integer)
        MyBase.New(GetType(System.Byte()), length1)
    End Sub

    ''' <summary>
    ''' The Bounds overloads pass Bounds values instead of lengths, one per dimension; the two array
    ''' overloads at the end take one entry per dimension.
    ''' </summary>
    Public Sub New(ByVal bounds0 As Bounds)
        MyBase.New(GetType(System.Byte()), bounds0)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer)
        MyBase.New(GetType(System.Byte()), length1, length2)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds)
        MyBase.New(GetType(System.Byte()), bounds0, bounds1)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer, ByVal length3 As Integer)
        MyBase.New(GetType(System.Byte()), length1, length2, length3)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds, ByVal bounds2 As Bounds)
        MyBase.New(GetType(System.Byte()), bounds0, bounds1, bounds2)
    End Sub

    Public Sub New(ByVal arrayLengths As Integer())
        MyBase.New(GetType(System.Byte()), arrayLengths)
    End Sub

    Public Sub New(ByVal dimensions As Bounds())
        MyBase.New(GetType(System.Byte()), dimensions)
    End Sub

    Default Public Property Item(ByVal index As Integer) As Byte()
        Get
            ' Index 5 against a true upper bound of 3 returns Nothing at once; an index within the
            ' bound reads slot IndexDim0(index), and an unset slot also gives Nothing.
            If index > m_TrueUpperBoundDim0 Then
                Return Nothing
            Else
                Dim element As Byte() = CType(m_Array, Byte()())(IndexDim0(index))
                If element Is Nothing Then
                    Return Nothing
                Else
                    Return element
                End If
            End If
        End Get
        Set(ByVal Value As Byte())
            ' Writing index 7 when the true upper bound is 3 first assigns 7 to UpperBound(0),
            ' then stores Value at IndexDim0(7); every rank's setter does the same with its first
            ' index.
            If index > m_TrueUpperBoundDim0 Then
                Me.UpperBound(0) = index
            End If
            CType(m_Array, Byte()())(IndexDim0(index)) = Value
        End Set
    End Property
    Default Public Property Item(ByVal index1 As Integer, ByVal index2 As Integer) As Byte()
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return Nothing
            Else
                ' The CType throws InvalidCastException unless m_Array has exactly two dimensions,
                ' so each indexer suits only a backing array of its own rank.
                Dim element As Byte() = CType(m_Array, Byte(,)())(IndexDim0(index1), IndexDim1(index2))
                If element Is Nothing Then
                    Return Nothing
                Else
                    Return element
                End If
            End If
        End Get
        Set(ByVal Value As Byte())
            ' Only index1 can raise a bound; index2 is mapped by IndexDim1 and used as is.
            If index1 > m_TrueUpperBoundDim0 Then
                Me.UpperBound(0) = index1
            End If
            CType(m_Array, Byte(,)())(IndexDim0(index1), IndexDim1(index2)) = Value
        End Set
    End Property
    Default Public Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As Byte()
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return Nothing
            Else
                ' Same pattern as the two-index indexer, with a rank-3 cast.
                Dim element As Byte() = CType(m_Array, Byte(,,)())(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3))
                If element Is Nothing Then
                    Return Nothing
                Else
                    Return element
                End If
            End If
        End Get
        Set(ByVal Value As Byte())
            If index1 > m_TrueUpperBoundDim0 Then
                Me.UpperBound(0) = index1
            End If
            CType(m_Array, Byte(,,)())(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)) = Value
        End Set
    End Property
    Default Public Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As Byte()
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return Nothing
            Else
                ' Same pattern again with a rank-4 cast, and the five-index indexer below uses
                ' rank 5.
                Dim element As Byte() = CType(m_Array, Byte(,,,)())(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4))
                If element Is Nothing Then
                    Return Nothing
                Else
                    Return element
                End If
            End If
        End Get
        Set(ByVal Value As Byte())
            If index1 > m_TrueUpperBoundDim0 Then
                Me.UpperBound(0) = index1
            End If
            CType(m_Array, Byte(,,,)())(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)) = Value
        End Set
    End Property
    Default Public Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer, ByVal index5 As Integer) As Byte()
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return Nothing
            Else
                Dim element As Byte() = CType(m_Array, Byte(,,,,)())(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5))
                If element Is Nothing Then
                    Return Nothing
                Else
                    Return element
                End If
            End If
        End Get
        Set(ByVal Value As Byte())
            If index1 > m_TrueUpperBoundDim0 Then
                Me.UpperBound(0) = index1
            End If
            CType(m_Array, Byte(,,,,)())(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)) = Value
        End Set
    End Property
End Class
