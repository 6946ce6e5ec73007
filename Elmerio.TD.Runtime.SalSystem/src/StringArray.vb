''' <summary>
''' Holds strings in a SalBaseArray of one to five dimensions and adds search, fill and sort helpers
''' for one-dimension arrays. Every indexer returns String.Empty, never Nothing, both for a read
''' past the first dimension's true upper bound and for an unset slot. A write past that bound first
''' assigns the new index through UpperBound(0). GetItem and SetItem forward to the indexers. The
''' helpers work either on physical slots through IndexDim0 or on logical indices through Item, and
''' they log exceptions through SalTrace.
''' </summary>
Public Class StringArray
    Inherits SalBaseArray

    Public Sub New()
        ' Calls the same base overload as New(length1), with a length of 0.
        MyBase.New(GetType(System.String), 0)
    End Sub

    Public Sub New(ByVal length1 As Integer)
        MyBase.New(GetType(System.String), length1)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds)
        MyBase.New(GetType(System.String), bounds0)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer)
        MyBase.New(GetType(System.String), length1, length2)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds)
        MyBase.New(GetType(System.String), bounds0, bounds1)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer, ByVal length3 As Integer)
        MyBase.New(GetType(System.String), length1, length2, length3)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds, ByVal bounds2 As Bounds)
        MyBase.New(GetType(System.String), bounds0, bounds1, bounds2)
    End Sub

    Public Sub New(ByVal arrayLengths As Integer())
        MyBase.New(GetType(System.String), arrayLengths)
    End Sub

    Public Sub New(ByVal dimensions As Bounds())
        MyBase.New(GetType(System.String), dimensions)
    End Sub

    ''' <summary>
    ''' Reading index 9 with a true upper bound of 4, or reading a slot that holds Nothing, both
    ''' give String.Empty, so callers cannot tell an unset slot from one set to an empty string.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As String
        Get
            If index > m_TrueUpperBoundDim0 Then
                Return String.Empty
            Else
                Dim element As String = CType(m_Array, System.String())(IndexDim0(index))
                If element Is Nothing Then
                    Return String.Empty
                Else
                    Return element
                End If
            End If
        End Get
        Set(ByVal Value As String)
            ' The new index is assigned to UpperBound(0) first, so the store that follows
            ' addresses an index inside the new bound.
            If index > m_TrueUpperBoundDim0 Then
                Me.UpperBound(0) = index
            End If
            CType(m_Array, System.String())(IndexDim0(index)) = Value
        End Set
    End Property
    ''' <summary>
    ''' Forwards to the indexers, so the String.Empty rules for reads apply here too.
    ''' </summary>
    Public Function GetItem(ByVal index As Integer) As String
        Return Me.Item(index)
    End Function
    Public Function GetItem(ByVal index1 As Integer, ByVal index2 As Integer) As String
        Return Me.Item(index1, index2)
    End Function
    ''' <summary>
    ''' Forwards to the one-index setter, including its growth of the first dimension.
    ''' </summary>
    Public Sub SetItem(ByVal index As Integer, ByVal value As String)
        Me.Item(index) = value
    End Sub

    ' Set the supplied value in the specified position in this two dimentional array.
    Public Sub SetItem(ByVal index1 As Integer, ByVal index2 As Integer, ByVal value As String)
        Me.Item(index1, index2) = value
    End Sub
    Default Public Property Item(ByVal index1 As Integer, ByVal index2 As Integer) As String
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return String.Empty
            Else
                ' The rank-2 cast throws InvalidCastException unless m_Array has exactly two
                ' dimensions; the higher-rank indexers below follow the same pattern with their
                ' own casts.
                Dim element As String = CType(m_Array, System.String(,))(IndexDim0(index1), IndexDim1(index2))
                If element Is Nothing Then
                    Return String.Empty
                Else
                    Return element
                End If
            End If
        End Get
        Set(ByVal Value As String)
            ' Only index1 is compared with a bound; index2 goes straight to IndexDim1.
            If index1 > m_TrueUpperBoundDim0 Then
                Me.UpperBound(0) = index1
            End If
            CType(m_Array, System.String(,))(IndexDim0(index1), IndexDim1(index2)) = Value
        End Set
    End Property
    Default Public Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As String
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return String.Empty
            Else
                Dim element As String = CType(m_Array, System.String(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3))
                If element Is Nothing Then
                    Return String.Empty
                Else
                    Return element
                End If
            End If
        End Get
        Set(ByVal Value As String)
            If index1 > m_TrueUpperBoundDim0 Then
                Me.UpperBound(0) = index1
            End If
            CType(m_Array, System.String(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)) = Value
        End Set
    End Property
    Default Public Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As String
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return String.Empty
            Else
                Dim element As String = CType(m_Array, System.String(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4))
                If element Is Nothing Then
                    Return String.Empty
                Else
                    Return element
                End If
            End If
        End Get
        Set(ByVal Value As String)
            If index1 > m_TrueUpperBoundDim0 Then
                Me.UpperBound(0) = index1
            End If
            CType(m_Array, System.String(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)) = Value
        End Set
    End Property
    Default Public Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer, ByVal index5 As Integer) As String
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return String.Empty
            Else
                Dim element As String = CType(m_Array, System.String(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5))
                If element Is Nothing Then
                    Return String.Empty
                Else
                    Return element
                End If
            End If
        End Get
        Set(ByVal Value As String)
            If index1 > m_TrueUpperBoundDim0 Then
                Me.UpperBound(0) = index1
            End If
            CType(m_Array, System.String(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)) = Value
        End Set
    End Property

    ''' <summary>
    ''' Scans LowerBound(0) upward and returns the logical index of the first element equal to
    ''' findVal, ignoring case. It returns -1 when nothing matches or when the array has more than
    ''' one dimension.
    ''' </summary>
    Public Function VisArrayFindString(ByVal findVal As String) As Long
        Dim index As Integer

        Try
            If Me.Rank > 1 Then
                Return -1
            End If
            For index = Me.LowerBound(0) To Me.UpperBound(0)
                ' Item turns unset slots into String.Empty, so an empty findVal matches the first
                ' unset slot; with elements "a" and "B", findVal "b" returns the second logical
                ' index.
                If String.Compare(findVal, Me.Item(index), True) = 0 Then
                    Return index
                End If
            Next
            Return -1
        Catch ex As Exception
            SalTrace.WriteLine("StringArray", "VisArrayFindString", String.Concat("Exception Occurred: ", ex.Message), TraceLevel.Error)
        End Try
    End Function


    ''' <summary>
    ''' Fills a one-dimension array so that the first count physical slots of its range hold
    ''' newValue and the rest hold String.Empty; a rank above one, or a count of zero or less,
    ''' returns False with nothing changed.
    ''' </summary>
    Public Function VisArrayFillString(ByVal newValue As String, ByVal count As Long) As Boolean
        Try
            Dim index As Integer

            If (Me.Rank > 1) OrElse (count <= 0) Then Return False
            ' Grows the array when count exceeds its length: lower bound 0, upper bound 1 and
            ' count 4 raise the upper bound to 3. A count beyond Integer range makes CInt throw,
            ' which is logged, and False is returned.
            If (Me.UpperBound(0) < Me.LowerBound(0) + count - 1) Then Me.UpperBound(0) = Me.LowerBound(0) + CInt(count) - 1
            For index = IndexDim0(Me.LowerBound(0)) To IndexDim0(Me.UpperBound(0))
                ' This compares the physical slot number with count: over slots 0 to 9 with count
                ' 3, slots 0 to 2 get newValue and slots 3 to 9 become String.Empty.
                If index < count Then
                    CType(m_Array, System.String())(index) = newValue
                Else
                    CType(m_Array, System.String())(index) = String.Empty
                End If
            Next
            Return True
        Catch ex As Exception
            Call SalTrace.WriteLine("StringArray", "VisArrayFillString", ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' sortOrder 0 sorts ascending and any other value sorts descending, over physical slots 0
    ''' to IndexDim0(UpperBound(0)). A multi-dimensional array fails the String() cast inside
    ''' the sort; the exception is logged and -1 returned.
    ''' </summary>
    Public Function VisArraySort(ByVal sortOrder As Long) As Long
        Try
            If (sortOrder = 0) Then
                Me.ArraySortInternalAsc(0, IndexDim0(Me.UpperBound(0)))
            Else
                Me.ArraySortInternalDesc(0, IndexDim0(Me.UpperBound(0)))
            End If
            ' Returns the number of slots sorted, counted from slot 0: an upper slot of 4 gives 5.
            Return IndexDim0(Me.UpperBound(0)) + 1
        Catch ex As Exception
            SalTrace.WriteLine("StringArray", "VisArraySort", String.Concat("Exception Occurred: ", ex.Message), TraceLevel.Error)
            Return -1
        End Try
    End Function


    ''' <summary>
    ''' In-place quicksort on slots left to right, with the middle slot as pivot. Comparisons use
    ''' VB string operators, so the order follows Option Compare and Nothing sorts as an empty
    ''' string. It need not match the case-insensitive search above.
    ''' </summary>
    Private Sub ArraySortInternalAsc(ByVal left As Integer, ByVal right As Integer)
        ' i and j keep the original range, because the partition moves left and right and they
        ' must be reset before recursing.
        Dim i As Integer = left
        Dim j As Integer = right
        ' The middle slot's value is held in temp and slot left's value moves into its place,
        ' leaving slot left as a hole that the partition loop fills from alternate ends. Text
        ' already in order is then split in halves, not one element per nested call.
        Dim temp As String = CType(m_Array, System.String())((left + right) \ 2)
        CType(m_Array, System.String())((left + right) \ 2) = CType(m_Array, System.String())(left)

        Do While (left < right)

            ' And evaluates both sides, so the slot at right is read even when left equals right;
            ' left never passes right, so the read stays in range. Values equal to the pivot are
            ' skipped and stay on the side where they are.
            Do While CType(m_Array, System.String())(right) >= temp And left < right
                right -= 1
            Loop

            ' Moves the smaller value found at right into the hole at left; the hole is now at
            ' right, and the next scan fills it from the left side.
            If left <> right Then
                CType(m_Array, System.String())(left) = CType(m_Array, System.String())(right)
                left += 1
            End If

            Do While CType(m_Array, System.String())(left) <= temp And left < right
                left += 1
            Loop

            If left <> right Then
                CType(m_Array, System.String())(right) = CType(m_Array, System.String())(left)
                right -= 1
            End If
        Loop

        ' The pivot fills the last hole, where left and right meet; nothing before it is greater
        ' and nothing after it is smaller. For c,a,b the pivot is a, the right scan runs down to
        ' slot 0, and a lands there, giving a,c,b before the right part c,b is sorted.
        CType(m_Array, System.String())(left) = temp
        Dim tempLeft As Integer = left
        left = i
        right = j

        ' Each side is sorted without the pivot slot; these tests skip an empty side, and a
        ' one-slot side returns after a single pass.
        If (left < tempLeft) Then
            Me.ArraySortInternalAsc(left, tempLeft - 1)
        End If

        If (right > tempLeft) Then
            Me.ArraySortInternalAsc(tempLeft + 1, right)
        End If

        Return
    End Sub

    ''' <summary>
    ''' Mirrors the ascending sort with every comparison reversed, so larger values end up first.
    ''' </summary>
    Private Sub ArraySortInternalDesc(ByVal left As Integer, ByVal right As Integer)
        Dim i As Integer = left
        Dim j As Integer = right
        Dim temp As String = CType(m_Array, System.String())((left + right) \ 2)
        CType(m_Array, System.String())((left + right) \ 2) = CType(m_Array, System.String())(left)

        Do While (left < right)

            ' Values no greater than the pivot are skipped from the right, so larger ones move
            ' toward the hole at left.
            Do While CType(m_Array, System.String())(right) <= temp And left < right
                right -= 1
            Loop

            If left <> right Then
                CType(m_Array, System.String())(left) = CType(m_Array, System.String())(right)
                left += 1
            End If

            Do While CType(m_Array, System.String())(left) >= temp And left < right
                left += 1
            Loop

            If left <> right Then
                CType(m_Array, System.String())(right) = CType(m_Array, System.String())(left)
                right -= 1
            End If
        Loop

        CType(m_Array, System.String())(left) = temp
        Dim tempLeft As Integer = left
        left = i
        right = j

        If (left < tempLeft) Then
            Me.ArraySortInternalDesc(left, tempLeft - 1)
        End If

        If (right > tempLeft) Then
            Me.ArraySortInternalDesc(tempLeft + 1, right)
        End If
        Return
    End Sub
End Class
