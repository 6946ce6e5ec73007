''' <summary>
''' Stores Long elements in one to five dimensions and overrides SalNumberArray's typed members:
''' GetValue widens an element to Decimal, Compare_To orders two elements, and Equals tests one
''' element against a SalDecimal. The Item overloads read 0 above the first dimension's true upper
''' bound and raise UpperBound(0) on writes above it, and Add builds on that setter. Sum, Max, Min
''' and VisArrayFindNumber wrap the base versions and convert between Long and the base's numeric
''' types. Fill and sort work on the one-dimensional storage positions of m_Array directly.
''' </summary>
Public Class LongArray  '' Long Array
    Inherits SalNumberArray

    '' Constructors
    Public Sub New()
        MyBase.New(GetType(Long), 0)
    End Sub

    Public Sub New(ByVal length1 As Integer)
        MyBase.New(GetType(Long), length1)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds)
        MyBase.New(GetType(Long), bounds0)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer)
        MyBase.New(GetType(Long), length1, length2)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds)
        MyBase.New(GetType(Long), bounds0, bounds1)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer, ByVal length3 As Integer)
        MyBase.New(GetType(Long), length1, length2, length3)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds, ByVal bounds2 As Bounds)
        MyBase.New(GetType(Long), bounds0, bounds1, bounds2)
    End Sub

    Public Sub New(ByVal newlengths() As Integer)
        MyBase.New(GetType(Long), newlengths)
    End Sub

    Public Sub New(ByVal Dimensions() As Bounds)
        MyBase.New(GetType(Long), Dimensions)
    End Sub


    Public Overrides Function GetValue(ByVal index0 As Integer) As Decimal
        ' New Decimal(Long) is exact for every Long, so no digits are lost, and an index past the
        ' true upper bound gives 0 through Item.
        Return New Decimal(Me.Item(index0))
    End Function

    <System.CLSCompliant(False)> _
    Public Overrides Function GetValue1(ByVal index0 As Integer) As SalDecimal
        Return New Decimal(Me.Item(index0))
    End Function

    Public Overrides Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer) As Decimal
        Return New Decimal(Me.Item(index0, index1))
    End Function

    Public Overrides Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer, ByVal index2 As Integer) As Decimal
        Return New Decimal(Me.Item(index0, index1, index2))
    End Function

    Public Overrides Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As Decimal
        Return New Decimal(Me.Item(index0, index1, index2, index3))
    End Function

    Public Overrides Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As Decimal
        Return New Decimal(Me.Item(index0, index1, index2, index3, index4))
    End Function

    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num2Index1 As Integer) As Integer
        ' Long.CompareTo returns a negative, zero or positive result, and Item reads 0 above the
        ' true bound; so with element 1 = -5 and a true bound of 4, Compare_To(1, 9) compares -5
        ' with 0 and returns a negative value.
        Return Me.Item(num1Index1).CompareTo(Me.Item(num2Index1))
    End Function

    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer) As Integer
        Return Me.Item(num1Index1, num1Index2).CompareTo(Me.Item(num2Index1, num2Index2))
    End Function

    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer) As Integer
        Return Me.Item(num1Index1, num1Index2, num1Index3).CompareTo(Me.Item(num2Index1, num2Index2, num2Index3))
    End Function

    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, ByVal num1Index4 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer, ByVal num2Index4 As Integer) As Integer
        Return Me.Item(num1Index1, num1Index2, num1Index3, num1Index4).CompareTo(Me.Item(num2Index1, num2Index2, num2Index3, num2Index4))
    End Function

    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, ByVal num1Index4 As Integer, ByVal num1Index5 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer, ByVal num2Index4 As Integer, ByVal num2Index5 As Integer) As Integer
        Return Me.Item(num1Index1, num1Index2, num1Index3, num1Index4, num1Index5).CompareTo(Me.Item(num2Index1, num2Index2, num2Index3, num2Index4, num2Index5))
    End Function

    Public Overrides Function [Equals](ByVal num1Index1 As Integer, ByVal targetValue As SalDecimal) As Boolean
        ' A null target never matches, not even an element that holds 0.
        If (targetValue.IsNull) Then
            Return False
        End If
        ' The test compares Decimal values, so a target with a fraction such as 2.5 matches no
        ' element, while 3.0 matches an element of 3.
        Return (targetValue.Value = New Decimal(Me.Item(num1Index1)))
    End Function

    '
    ' Item property for getting  single-dimension array elements
    '
    Default Public Property Item(ByVal index As Integer) As Long
        Get
            ' Only index is tested against m_TrueUpperBoundDim0, and a read above it returns 0
            ' without growing the array.
            If (index > m_TrueUpperBoundDim0) Then
                Return 0
            End If
            Return DirectCast(m_Array, Long())(IndexDim0(index))
        End Get
        Set(ByVal value As Long)
            ' Raising UpperBound(0) to index before the store lets an assignment one past the end
            ' extend the array, and Add depends on this.
            If (index > m_TrueUpperBoundDim0) Then
                UpperBound(0) = index
            End If
            DirectCast(m_Array, Long())(IndexDim0(index)) = value
        End Set
    End Property

    '
    ' Item property for getting two-dimension array elements
    '
    Default Public Property Item(ByVal index1 As Integer, ByVal index2 As Integer) As Long
        Get
            ' Reads with more indexes follow the same rule and check index1 only.
            If (index1 > m_TrueUpperBoundDim0) Then
                Return 0
            End If

            Return DirectCast(m_Array, Long(,))(IndexDim0(index1), IndexDim1(index2))
        End Get
        Set(ByVal value As Long)
			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If
			DirectCast(m_Array, Long(,))(IndexDim0(index1), IndexDim1(index2)) = value
		End Set
    End Property

    '
    ' Item property for getting Three dimension array elements
    '
    Default Public Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As Long
        Get
            If (index1 > m_TrueUpperBoundDim0) Then
                Return 0
            End If

            Return DirectCast(m_Array, Long(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3))
        End Get
        Set(ByVal value As Long)
			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If
			DirectCast(m_Array, Long(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)) = value
		End Set
    End Property

    '
    ' Item property for getting Four dimension array elements
    '
    Default Public Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As Long
        Get
            If (index1 > m_TrueUpperBoundDim0) Then
                Return 0
            End If

            Return DirectCast(m_Array, Long(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4))
        End Get
        Set(ByVal value As Long)
			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If
			DirectCast(m_Array, Long(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)) = value
		End Set
    End Property


    '
    ' Item property for getting Five dimension array elements
    '
    Default Public Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer, ByVal index5 As Integer) As Long
        Get
            If (index1 > m_TrueUpperBoundDim0) Then
                Return 0
            End If

            Return DirectCast(m_Array, Long(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5))
        End Get
        Set(ByVal value As Long)
			If (index1 > m_TrueUpperBoundDim0) Then
				UpperBound(0) = index1
			End If
			DirectCast(m_Array, Long(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)) = value
		End Set
    End Property

    Public Function Add(ByVal val As Long) As Long
        ' Writing one past the true upper bound goes through the Item setter, which raises
        ' UpperBound(0); with a true upper bound of 4, the value lands at index 5.
        Me(m_TrueUpperBoundDim0 + 1) = val
        ' This is read after the write, so it reflects any bound change the setter made.
        Return m_TrueUpperBoundDim0
    End Function

    '
    ' Function to return the sum of array elements
    '
    Public Overloads Function Sum() As Long
        ' Declared Overloads with the same empty parameter list as the base, so a call through a
        ' LongArray reference reaches this Long version while MyBase.Sum supplies the value.
        ' Convert.ToInt64 throws OverflowException if that value lies outside the Long range.
        Return Convert.ToInt64(MyBase.Sum)
    End Function

    '
    ' Function to return maximum element of the array
    '
    Public Overloads Function Max() As Long
        ' Applies the same Long conversion as Sum to the base maximum.
        Return Convert.ToInt64(MyBase.Max)
    End Function

    '
    ' Function to return minimum element of the array
    '
    Public Overloads Function Min() As Long
        Return Convert.ToInt64(MyBase.Min)
    End Function

    '
    ' Function to find a number in the array
    '
    Public Function VisArrayFindNumber(ByVal findVal As Long) As Long
        ' The Long is wrapped as a SalDecimal so that the base search overload can be reused, and
        ' its result is returned unchanged.
        Dim findNumber As SalDecimal = New SalDecimal(findVal)
        Return MyBase.VisArrayFindNumber(findNumber)
    End Function

    '
    ' Function to fill the array with specific number
    '
    Public Overloads Function VisArrayFillNumber(ByVal newValue As Long, ByVal count As Long) As Boolean
        Dim i As Integer
        Try
            ' The fill applies only to one-dimensional arrays, and higher ranks return False
            ' without changing anything.
            If (Me.Rank > 1) Then
                Return False
            End If

            ' Extends the first dimension so that count elements fit from the lower bound: with
            ' bounds 0..2 and count 5, UpperBound(0) becomes 4, and a smaller count leaves the
            ' bound alone.
            If (UpperBound(0) < (LowerBound(0) + count - 1)) Then
                ' CInt(count) throws OverflowException for a count beyond the Int32 range, and the
                ' Catch turns that into False.
                UpperBound(0) = LowerBound(0) + CInt(count) - 1
            End If

            ' i runs over storage positions, not SAL indexes, and is compared with count directly,
            ' so the first count positions get newValue and every later position is reset to 0.
            ' With positions 0..4 and count 2, positions 0 and 1 get newValue and positions 2 to 4
            ' become 0; a count of 0 or less zeroes the whole range.
            For i = IndexDim0(LowerBound(0)) To IndexDim0(UpperBound(0))
                If (i < count) Then
                    DirectCast(m_Array, Long())(i) = newValue
                Else
                    DirectCast(m_Array, Long())(i) = 0
                End If
            Next

            Return True
        Catch ex As Exception
            ' The trace tag names SalNumberArray rather than LongArray, so searches in the log
            ' must use that name.
            SalTrace.WriteLine("SalNumberArray", "VisArrayFillNumber", ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ' The fill that Vis.ArrayFillNumber reaches through SalBaseArray: the number truncated to Long.
    Public Overrides Function VisArrayFillNumber(ByVal newValue As SalDecimal, ByVal count As Long) As Boolean
        Return VisArrayFillNumber(newValue.ToSalLong().Value, count)
    End Function

    '
    ' Function to sort the array either in ascending - default, or in descending order
    '
    Public Function VisArraySort(ByVal sortOrder As Long) As Long
        ' Any nonzero sortOrder sorts descending. Storage positions 0 through
        ' IndexDim0(UpperBound(0)) are sorted. On any rank but one the Long() cast throws, and
        ' that is traced and reported as -1 like any other exception here.
        Try
            '' Implementation of the Quick Sort Algorithm
            If (sortOrder = 0) Then
                ArraySortInternalAsc(0, IndexDim0(UpperBound(0)))
            Else
                ArraySortInternalDesc(0, IndexDim0(UpperBound(0)))
            End If
            ' Reports how many positions were sorted: with a last storage position of 9, the
            ' result is 10.
            Return IndexDim0(UpperBound(0)) + 1
        Catch ex As Exception
            SalTrace.WriteLine("SalNumberArray", "VisArraySort", "Exception Occurred: " + ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    '
    ' Function which does the ascending order sorting
    '
    Private Sub ArraySortInternalAsc(ByVal left As Integer, ByVal right As Integer)
        ' Hole-style quicksort partition. The pivot is lifted out of the left slot. Values below
        ' it then move into the hole from the right, and values above it move back into the hole
        ' from the left. leftHold and rightHold keep the range because left and right are used up
        ' by the scans. Example: 3,1,4,2 becomes 2,1,3,4 with the pivot at position 2, then 0..1
        ' and 3..3 recurse.
        Dim leftHold As Integer = left
        Dim rightHold As Integer = right

        Dim pivot As Long = DirectCast(m_Array, Long())(left)
        While (left < right)
            ' VB's And evaluates both sides, so the element at right is read even on the pass
            ' where left has reached right; values equal to the pivot are passed over and stay on
            ' the right.
            While (DirectCast(m_Array, Long())(right) >= pivot And left < right)
                right -= 1
            End While

            ' When the scans meet there is no slot to fill, so the hole stays where it is and the
            ' pivot goes there.
            If (left <> right) Then
                DirectCast(m_Array, Long())(left) = DirectCast(m_Array, Long())(right)
                left += 1
            End If

            While (DirectCast(m_Array, Long())(left) <= pivot And left < right)
                left += 1
            End While

            If (left <> right) Then
                DirectCast(m_Array, Long())(right) = DirectCast(m_Array, Long())(left)
                right -= 1
            End If
        End While

        DirectCast(m_Array, Long())(left) = pivot
        ' pivot now holds the pivot's final position instead of its value, which is why the CInt
        ' conversions below are needed.
        pivot = left
        left = leftHold
        right = rightHold

        ' Each side recurses only when it is not empty. The depth depends on how evenly the pivot
        ' splits the range: on input already in ascending order, each call places just one
        ' element.
        If (left < CInt(pivot)) Then
            ArraySortInternalAsc(left, CInt(pivot) - 1)
        End If

        If (right > CInt(pivot)) Then
            ArraySortInternalAsc(CInt(pivot) + 1, right)
        End If
    End Sub

    '
    ' Function which does the descending order sorting
    '
    Private Sub ArraySortInternalDesc(ByVal left As Integer, ByVal right As Integer)
        ' Mirrors ArraySortInternalAsc with every comparison reversed, so larger values move to
        ' the front. For 3,1,4,2 the first pass gives 4,3,1,2 with the pivot at position 1; ranges
        ' 0..0 and 2..3 then recurse, and the result is 4,3,2,1.
        Dim leftHold As Integer = left
        Dim rightHold As Integer = right

        Dim pivot As Long = DirectCast(m_Array, Long())(left)
        While (left < right)
            ' Values equal to the pivot stay on the right here too, and only values above it move
            ' into the hole on the left.
            While (DirectCast(m_Array, Long())(right) <= pivot And left < right)
                right -= 1
            End While

            If (left <> right) Then
                DirectCast(m_Array, Long())(left) = DirectCast(m_Array, Long())(right)
                left += 1
            End If

            While (DirectCast(m_Array, Long())(left) >= pivot And left < right)
                left += 1
            End While

            If (left <> right) Then
                DirectCast(m_Array, Long())(right) = DirectCast(m_Array, Long())(left)
                right -= 1
            End If
        End While

        DirectCast(m_Array, Long())(left) = pivot
        pivot = left
        left = leftHold
        right = rightHold

        If (left < CInt(pivot)) Then
            ArraySortInternalDesc(left, CInt(pivot) - 1)
        End If

        If (right > CInt(pivot)) Then
            ArraySortInternalDesc(CInt(pivot) + 1, right)
        End If
    End Sub
End Class
