' Provides two Sal-style array wrappers over the m_Array kept by their base classes: DecimalArray
' stores Decimal values and SalDateArray stores SalDate values, in one to five dimensions. Each
' indexed read or write first compares the first index with m_TrueUpperBoundDim0. Reads past it
' return a default (zero, SalDate.Null, True for IsNull, or an exception for the DateTime Value).
' Writes past it set UpperBound(0) before the element is stored. Indexes become storage positions
' through the base class's IndexDim0 to IndexDim4 before the cast to the typed .NET array. Fill,
' find and sort work on the first dimension only, and failures in fill, find and the decimal sort
' are written to the trace rather than thrown.
#Region "Imports"

Option Strict On
Option Explicit On
Option Infer On

Imports Elmerio.TD.Runtime.Number
Imports Elmerio.TD.Runtime.SalSystem.SalTrace

#End Region

#Region "SalNumberArray for Sal Numeric Type Arrays"

''' <summary>
''' Decimal-backed array for the Sal numeric type. Each constructor gives GetType(Decimal) to the
''' base class, and each member below casts m_Array back with DirectCast to a Decimal array of the
''' matching rank.
''' </summary>
Public Class DecimalArray
    Inherits SalNumberArray

    ''' <summary>
    ''' Creates a one-dimensional array with length 0; a later write past the end grows it through
    ''' UpperBound(0).
    ''' </summary>
    Public Sub New()
        MyBase.New(GetType(Decimal), 0)
    End Sub

    Public Sub New(ByVal length1 As Integer)
        MyBase.New(GetType(Decimal), length1)
    End Sub

    ''' <summary>
    ''' The overloads differ only in how the dimensions are described, by lengths or by Bounds, and
    ''' each passes them with the element type to the base constructor.
    ''' </summary>
    Public Sub New(ByVal bounds0 As Bounds)
        MyBase.New(GetType(Decimal), bounds0)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer)
        MyBase.New(GetType(Decimal), length1, length2)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds)
        MyBase.New(GetType(Decimal), bounds0, bounds1)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer, ByVal length3 As Integer)
        MyBase.New(GetType(Decimal), length1, length2, length3)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds, ByVal bounds2 As Bounds)
        MyBase.New(GetType(Decimal), bounds0, bounds1, bounds2)
    End Sub

    Public Sub New(ByVal arrayLengths() As Integer)
        MyBase.New(GetType(Decimal), arrayLengths)
    End Sub

    Public Sub New(ByVal dimensions() As Bounds)
        MyBase.New(GetType(Decimal), dimensions)
    End Sub

    ''' <summary>
    ''' One-dimensional default indexer. Reads past m_TrueUpperBoundDim0 give zero instead of
    ''' failing and do not change the array, so with a true upper bound of 4, Value(9) returns 0.
    ''' </summary>
    Default Public Property Value(ByVal index As Integer) As Decimal
        Get
            If index > m_TrueUpperBoundDim0 Then
                Return Decimal.Zero
            End If

            Return DirectCast(m_Array, Decimal())(IndexDim0(index))
        End Get
        Set(ByVal Val As Decimal)
            ' A write past the end first sets UpperBound(0) to the index, so the base class can
            ' grow the storage before IndexDim0 addresses the slot.
            If index > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index
            End If

            DirectCast(m_Array, Decimal())(IndexDim0(index)) = Val
        End Set
    End Property

    ''' <summary>
    ''' Same rule for two dimensions, but only the first index is compared with m_TrueUpperBoundDim0
    ''' and only dimension 0 is grown on write; the second index goes straight to IndexDim1.
    ''' </summary>
    Default Public Property Value(ByVal index1 As Integer, ByVal index2 As Integer) As Decimal
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return 0D
            End If

            Return DirectCast(m_Array, Decimal(,))(IndexDim0(index1), IndexDim1(index2))
        End Get
        Set(ByVal Val As Decimal)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If

            DirectCast(m_Array, Decimal(,))(IndexDim0(index1), IndexDim1(index2)) = Val
        End Set
    End Property

    ''' <summary>
    ''' Three-dimensional form with the same first-dimension-only check and growth.
    ''' </summary>
    Default Public Property Value(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As Decimal
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return 0D
            End If

            Return DirectCast(m_Array, Decimal(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3))
        End Get
        Set(ByVal Val As Decimal)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If

            DirectCast(m_Array, Decimal(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)) = Val
        End Set
    End Property

    ''' <summary>
    ''' Four-dimensional form; index2 to index4 are used as given.
    ''' </summary>
    Default Public Property Value(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As Decimal
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return 0D
            End If

            Return DirectCast(m_Array, Decimal(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4))
        End Get
        Set(ByVal Val As Decimal)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If

            DirectCast(m_Array, Decimal(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)) = Val
        End Set
    End Property

    ''' <summary>
    ''' Five-dimensional form, the highest rank these indexers handle.
    ''' </summary>
    Default Public Property Value(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer, ByVal index5 As Integer) As Decimal
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return 0D
            End If

            Return DirectCast(m_Array, Decimal(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5))
        End Get
        Set(ByVal Val As Decimal)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If

            DirectCast(m_Array, Decimal(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)) = Val
        End Set
    End Property
#Region "NumberArrayAccess"
    ''' <summary>
    ''' Converts element index0 with SalDecimal's conversion from Decimal; an index past the end
    ''' converts the zero that Value returns.
    ''' </summary>
    Public Overrides Function GetValue1(index0 As Integer) As SalDecimal
        Return CType(Value(index0), SalDecimal)
    End Function

    ''' <summary>
    ''' The GetValue overloads give the base class typed access by forwarding to the default
    ''' indexers, so they share the rule that out-of-range reads give zero.
    ''' </summary>
    Public Overrides Function GetValue(index0 As Integer) As Decimal
        Return Value(index0)
    End Function

    Public Overrides Function GetValue(index0 As Integer, index1 As Integer) As Decimal
        Return Value(index0, index1)
    End Function

    Public Overrides Function GetValue(index0 As Integer, index1 As Integer, index2 As Integer) As Decimal
        Return Value(index0, index1, index2)
    End Function

    Public Overrides Function GetValue(index0 As Integer, index1 As Integer, index2 As Integer, index3 As Integer) As Decimal
        Return Value(index0, index1, index2, index3)
    End Function

    Public Overrides Function GetValue(index0 As Integer, index1 As Integer, index2 As Integer, index3 As Integer, index4 As Integer) As Decimal
        Return Value(index0, index1, index2, index3, index4)
    End Function
#End Region

#Region "NumberArrayOperations"
    ''' <summary>
    ''' A null SalDecimal never matches, not even an unset slot. Otherwise the element is read
    ''' through Value, so an index past the end compares as 0, and Equals(99, 0) is True when 99
    ''' lies beyond the end.
    ''' </summary>
    Public Overrides Function Equals(ByVal num1Index1 As Integer, ByVal targetValue As SalDecimal) As Boolean
        If targetValue.IsNull Then
            Return False
        Else
            Return (targetValue.Value = Value(num1Index1))
        End If
    End Function

    ''' <summary>
    ''' Returns Decimal.CompareTo of the two elements: negative when the first is smaller, zero when
    ''' equal, positive when larger. Comparing 5 with a slot past the end compares 5 with 0 and
    ''' gives a positive result.
    ''' </summary>
    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num2Index1 As Integer) As Integer
        Return Value(num1Index1).CompareTo(Value(num2Index1))
    End Function

    ''' <summary>
    ''' Each higher-rank overload takes all indexes of the first element, then all of the second, in
    ''' the order the indexers expect.
    ''' </summary>
    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer) As Integer
        Return Value(num1Index1, num1Index2).CompareTo(Value(num2Index1, num2Index2))
    End Function

    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer) As Integer
        Return Value(num1Index1, num1Index2, num1Index3).CompareTo(Value(num2Index1, num2Index2, num2Index3))
    End Function

    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, ByVal num1Index4 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer, ByVal num2Index4 As Integer) As Integer
        Return Value(num1Index1, num1Index2, num1Index3, num1Index4).CompareTo(Value(num2Index1, num2Index2, num2Index3, num2Index4))
    End Function

    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, ByVal num1Index4 As Integer, ByVal num1Index5 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer, ByVal num2Index4 As Integer, ByVal num2Index5 As Integer) As Integer
        Return Value(num1Index1, num1Index2, num1Index3, num1Index4, num1Index5).CompareTo(Value(num2Index1, num2Index2, num2Index3, num2Index4, num2Index5))
    End Function
#End Region


#Region "SalNumberArray Visual Functions"

    '''<summary> Fill the values in a one-dimensional array with a certain value. </summary>
    '''<remarks> This method will resize the array if it is smaller than the number
    ''' of times the target value needs to be copied. Multi-dimensional arrays
    ''' are not filled.</remarks>
    ''' <param name="newValue"> The number (value) to fill the array with. </param>
    ''' <param name="count">    Number of times to copy the target value. </param>
    ''' <returns>The truth of the question as to whether the array is filled with requested value</returns>
    ''' <method mapping="VisFncs.VisArrayFill"></method>
    Public Overloads Function VisArrayFillNumber(ByVal newValue As Decimal, ByVal count As Long) As Boolean
        ' The loop writes the raw Decimal() storage, so i is a storage position from IndexDim0,
        ' not a logical index, and the test i < count is made against that position. Any exception
        ' is logged and ends in False, including OverflowException from CInt(count) when a resize
        ' is needed and count exceeds the Integer range.
        Try
            Dim i As Integer

            'If Me is multi-dimensional, forget it:
            If Rank > 1 Then
                ' An array of rank above one is returned unchanged.
                Return (False)
            End If

            'If count > UpperBound, resize the array:
            If UpperBound(0) < LowerBound(0) + count - 1 Then
                ' The test runs in Long arithmetic, and the new bound is LowerBound(0) + count -
                ' 1. For example, lower bound 0, upper bound 4 and count 8 give 7 > 4, so the
                ' upper bound becomes 7.
                UpperBound(0) = LowerBound(0) + CInt(count) - 1
            End If

            ' Every slot from lower to upper bound is written: positions below count get newValue,
            ' the rest are reset to 0. With lower bound 0, upper bound 7, count 3 and IndexDim0
            ' leaving positions unchanged, slots 0 to 2 hold newValue and slots 3 to 7 hold 0. A
            ' count of 0 or less clears every slot.
            For i = Me.IndexDim0(LowerBound(0)) To Me.IndexDim0(UpperBound(0))
                If (i < count) Then
                    DirectCast(m_Array, Decimal())(i) = newValue
                Else
                    DirectCast(m_Array, Decimal())(i) = 0D
                End If
            Next

            Return (True)

        Catch e As Exception
            WriteLine("SalNumberArray", "VisArrayFillNumber", e.Message, TraceLevel.Error)
        End Try

        ' Reached only after a logged exception.
        Return (False)

    End Function

    ''' <summary>
    ''' The fill that Vis.ArrayFillNumber reaches through SalBaseArray: the Decimal fill above.
    ''' </summary>
    Public Overrides Function VisArrayFillNumber(ByVal newValue As SalDecimal, ByVal count As Long) As Boolean
        ' Unwraps the SalDecimal and reuses the Decimal fill, so both entry points share the
        ' resize and zeroing rules.
        Return VisArrayFillNumber(newValue.Value, count)
    End Function

    '''<summary> Sort the Array in ascending/descending order .</summary>
    ''' <param name="sortOrder"> In which order Sorting should be done. </param>
    ''' <method mapping="VisFncs.VisArraySort"></method>
    Public Overloads Function VisArraySort(ByVal sortOrder As Long) As Long
        ' Sorts storage positions 0 through IndexDim0(UpperBound(0)) in place; sortOrder 0 means
        ' ascending and any other value descending. The return value is that last position plus
        ' one, the number of slots sorted. The rank is not checked here.
        Try
            'Call the internal implementation of the sorting function.
            If sortOrder = 0 Then
                ArraySortInternalAsc(0, Me.IndexDim0(UpperBound(0)))
            Else
                ArraySortInternalDesc(0, Me.IndexDim0(UpperBound(0)))
            End If
            Return Me.IndexDim0(UpperBound(0)) + 1
        Catch e As Exception
            ' Exceptions from the sort are logged and not passed on, and -1 is returned. The array
            ' may then be left partly reordered.
            WriteLine("SalDecimalArray", "VisArraySort", "Exception Occurred: " + e.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    '''<summary> Sort the Array in ascending order .</summary>
    ''' <param name="left">  Left Side of the array. </param>
    ''' <param name="right">Right Side of the Array. </param>
    Private Sub ArraySortInternalAsc(ByVal left As Integer, ByVal right As Integer)
        ' Recursive quicksort that uses the first element of the range as pivot. Lifting the pivot
        ' out leaves a hole at left. The right scan moves the first smaller value into the hole,
        ' then the left scan moves the first larger value into the new hole at right, until the
        ' scans meet and the pivot is dropped there. Example: 3,1,2 with pivot 3 moves 2 to
        ' position 0, and the left scan stops at position 2 where 3 is placed, giving 2,1,3. The
        ' call on positions 0 to 1 then gives 1,2,3.
        Dim leftHold As Integer
        Dim rightHold As Integer
        Dim pivot As Decimal
        Dim pivotNew As Decimal
        leftHold = left
        rightHold = right
        ' When left equals right, the outer loop is skipped and the pivot is written back to its
        ' own slot.
        pivot = DirectCast(m_Array, Decimal())(left)
        Do While (left < right)
            ' Both scans skip values equal to the pivot, so ties can end up on either side. And
            ' does not short-circuit, so the element is read even when left < right is false; it
            ' stays in range because right never drops below left.
            Do While (DirectCast(m_Array, Decimal())(right) >= pivot And left < right)
                right -= 1
            Loop

            If (left <> right) Then
                DirectCast(m_Array, Decimal())(left) = DirectCast(m_Array, Decimal())(right)
                left += 1
            End If

            Do While (DirectCast(m_Array, Decimal())(left) <= pivot And left < right)
                left += 1
            Loop

            If (left <> right) Then
                DirectCast(m_Array, Decimal())(right) = DirectCast(m_Array, Decimal())(left)
                right -= 1
            End If
        Loop

        DirectCast(m_Array, Decimal())(left) = pivot
        ' The pivot's final position is held in a Decimal and turned back into an Integer with
        ' Convert.ToInt32; positions are whole numbers, so the round trip is exact.
        pivotNew = CType(left, Decimal)
        left = leftHold
        right = rightHold
        ' Recursion covers only sides with at least two elements. Depth grows with unbalanced
        ' pivots: already ascending input gives one level per element.
        If (left < pivotNew) Then
            ArraySortInternalAsc(left, Convert.ToInt32(pivotNew) - 1)
        End If

        If (right > pivotNew) Then
            ArraySortInternalAsc(Convert.ToInt32(pivotNew) + 1, right)
        End If
    End Sub

    '''<summary> Sort the Array in descending order .</summary>
    '''<param name="left">  Left Side of the array. </param>
    '''<param name="right">Right Side of the Array. </param>
    Private Sub ArraySortInternalDesc(ByVal left As Integer, ByVal right As Integer)
        ' Mirror of the ascending sort with the comparisons reversed, so larger values move to the
        ' front. Example: 1,3,2 with pivot 1 moves 2 to position 0 and puts 1 at position 2,
        ' giving 2,3,1. The call on 2,3 then gives 3,2,1.
        Dim leftHold As Integer
        Dim rightHold As Integer
        Dim pivot As Decimal
        Dim pivotNew As Decimal

        leftHold = left
        rightHold = right
        pivot = DirectCast(m_Array, Decimal())(left)
        Do While (left < right)
            Do While (DirectCast(m_Array, Decimal())(right) <= pivot And left < right)
                right -= 1
            Loop

            If (left <> right) Then
                DirectCast(m_Array, Decimal())(left) = DirectCast(m_Array, Decimal())(right)
                left += 1
            End If

            Do While (DirectCast(m_Array, Decimal())(left) >= pivot And left < right)
                left += 1
            Loop

            If (left <> right) Then
                DirectCast(m_Array, Decimal())(right) = DirectCast(m_Array, Decimal())(left)
                right -= 1
            End If
        Loop

        DirectCast(m_Array, Decimal())(left) = pivot
        ' Same Decimal round trip for the pivot position as in the ascending sort.
        pivotNew = CType(left, Decimal)
        left = leftHold
        right = rightHold
        If (left < pivotNew) Then
            ArraySortInternalDesc(left, Convert.ToInt32(pivotNew) - 1)
        End If

        If (right > pivotNew) Then
            ArraySortInternalDesc(Convert.ToInt32(pivotNew) + 1, right)
        End If
    End Sub
#End Region
End Class
#End Region

#Region "SalDateArray for Sal Date Class Arrays"

''' <summary>
''' Array of SalDate values on SalBaseArray with two views of each slot. The default Item indexers
''' return the SalDate itself, and SalDate.Null past the end. Value reads and writes the underlying
''' DateTime and throws on reads past the end. IsNull and SetNull test and clear a slot.
''' </summary>
Public Class SalDateArray
    Inherits SalBaseArray

    Public Sub New()
        MyBase.New(GetType(SalDate), 0)
    End Sub

    Public Sub New(ByVal length1 As Integer)
        MyBase.New(GetType(SalDate), length1)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds)
        MyBase.New(GetType(SalDate), bounds0)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer)
        MyBase.New(GetType(SalDate), length1, length2)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds)
        MyBase.New(GetType(SalDate), bounds0, bounds1)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer, ByVal length3 As Integer)
        MyBase.New(GetType(SalDate), length1, length2, length3)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds, ByVal bounds2 As Bounds)
        MyBase.New(GetType(SalDate), bounds0, bounds1, bounds2)
    End Sub

    Public Sub New(ByVal arrayLengths() As Integer)
        MyBase.New(GetType(SalDate), arrayLengths)
    End Sub

    Public Sub New(ByVal dimensions() As Bounds)
        MyBase.New(GetType(SalDate), dimensions)
    End Sub

    ''' <summary>
    ''' Reads past m_TrueUpperBoundDim0 return SalDate.Null, and writes past it set UpperBound(0)
    ''' first. As in the Decimal array, the higher-rank overloads check and grow only the first
    ''' index.
    ''' </summary>
    Default Overloads Property Item(ByVal index As Integer) As SalDate
        Get
            If index > m_TrueUpperBoundDim0 Then
                Return SalDate.Null
            End If

            Return DirectCast(m_Array, SalDate())(IndexDim0(index))
        End Get
        Set(ByVal Val As SalDate)
            If index > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index
            End If

            DirectCast(m_Array, SalDate())(IndexDim0(index)) = Val
        End Set
    End Property

    Default Overloads Property Item(ByVal index1 As Integer, ByVal index2 As Integer) As SalDate
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return SalDate.Null
            End If

            Return DirectCast(m_Array, SalDate(,))(IndexDim0(index1), IndexDim1(index2))
        End Get
        Set(ByVal Val As SalDate)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If

            DirectCast(m_Array, SalDate(,))(IndexDim0(index1), IndexDim1(index2)) = Val
        End Set
    End Property

    Default Overloads Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As SalDate
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return SalDate.Null
            End If

            Return DirectCast(m_Array, SalDate(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3))
        End Get
        Set(ByVal Val As SalDate)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If

            DirectCast(m_Array, SalDate(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)) = Val
        End Set
    End Property

    Default Overloads Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As SalDate
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return SalDate.Null
            End If

            Return DirectCast(m_Array, SalDate(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4))
        End Get
        Set(ByVal Val As SalDate)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If

            DirectCast(m_Array, SalDate(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)) = Val
        End Set
    End Property

    Default Overloads Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer, ByVal index5 As Integer) As SalDate
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return SalDate.Null
            End If

            Return DirectCast(m_Array, SalDate(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5))
        End Get
        Set(ByVal Val As SalDate)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If

            DirectCast(m_Array, SalDate(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)) = Val
        End Set
    End Property

    ''' <summary>
    ''' DateTime view of a slot. A read past the end throws ApplicationException with the message
    ''' "Date is NULL" instead of returning a default, so callers reading possibly unset slots can
    ''' test IsNull first.
    ''' </summary>
    Overloads Property Value(ByVal index As Integer) As DateTime
        Get
            If index > m_TrueUpperBoundDim0 Then
                Throw New ApplicationException("Date is NULL")
            End If

            Return DirectCast(m_Array, SalDate())(IndexDim0(index)).Value
        End Get
        Set(ByVal Val As DateTime)
            If index > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index
            End If

            ' The DateTime is written through the Value setter of the element in the array slot,
            ' after any growth of dimension 0.
            DirectCast(m_Array, SalDate())(IndexDim0(index)).Value = Val
        End Set
    End Property

    Overloads Property Value(ByVal index1 As Integer, ByVal index2 As Integer) As DateTime
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Throw New ApplicationException("Date is NULL")
            End If

            Return DirectCast(m_Array, SalDate(,))(IndexDim0(index1), IndexDim1(index2)).Value
        End Get
        Set(ByVal Val As DateTime)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If

            DirectCast(m_Array, SalDate(,))(IndexDim0(index1), IndexDim1(index2)).Value = Val
        End Set
    End Property

    Overloads Property Value(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As DateTime
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Throw New ApplicationException("Date is NULL")
            End If

            Return DirectCast(m_Array, SalDate(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)).Value
        End Get
        Set(ByVal Val As DateTime)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If

            DirectCast(m_Array, SalDate(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)).Value = Val
        End Set
    End Property

    Overloads Property Value(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As DateTime
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Throw New ApplicationException("Date is NULL")
            End If

            Return DirectCast(m_Array, SalDate(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)).Value
        End Get
        Set(ByVal Val As DateTime)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If

            DirectCast(m_Array, SalDate(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)).Value = Val
        End Set
    End Property

    Overloads Property Value(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer, ByVal index5 As Integer) As DateTime
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Throw New ApplicationException("Date is NULL")
            End If

            Return DirectCast(m_Array, SalDate(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)).Value
        End Get
        Set(ByVal Val As DateTime)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If

            DirectCast(m_Array, SalDate(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)).Value = Val
        End Set
    End Property

    ''' <summary>
    ''' A slot past the end counts as null; otherwise the element's own IsNull decides.
    ''' </summary>
    Function IsNull(ByVal index As Integer) As Boolean
        If index > m_TrueUpperBoundDim0 Then
            Return (True)
        End If

        Return DirectCast(m_Array, SalDate())(IndexDim0(index)).IsNull
    End Function

    Function IsNull(ByVal index1 As Integer, ByVal index2 As Integer) As Boolean
        If index1 > m_TrueUpperBoundDim0 Then
            Return (True)
        End If

        Return DirectCast(m_Array, SalDate(,))(IndexDim0(index1), IndexDim1(index2)).IsNull
    End Function

    Function IsNull(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As Boolean
        If index1 > m_TrueUpperBoundDim0 Then
            Return (True)
        End If

        Return DirectCast(m_Array, SalDate(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)).IsNull
    End Function

    Function IsNull(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As Boolean
        If index1 > m_TrueUpperBoundDim0 Then
            Return (True)
        End If

        Return DirectCast(m_Array, SalDate(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)).IsNull
    End Function

    Function IsNull(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer, ByVal index5 As Integer) As Boolean
        If index1 > m_TrueUpperBoundDim0 Then
            Return (True)
        End If

        Return DirectCast(m_Array, SalDate(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)).IsNull
    End Function

    ''' <summary>
    ''' Clearing a slot can grow the array like a write does: on an array whose upper bound is below
    ''' 9, SetNull(9) first sets UpperBound(0) to 9 and then clears that slot.
    ''' </summary>
    Sub SetNull(ByVal index As Integer)
        If index > m_TrueUpperBoundDim0 Then
            UpperBound(0) = index
        End If

        DirectCast(m_Array, SalDate())(IndexDim0(index)).SetNull()
    End Sub

    Sub SetNull(ByVal index1 As Integer, ByVal index2 As Integer)
        If index1 > m_TrueUpperBoundDim0 Then
            UpperBound(0) = index1
        End If

        DirectCast(m_Array, SalDate(,))(IndexDim0(index1), IndexDim1(index2)).SetNull()
    End Sub

    Sub SetNull(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer)
        If index1 > m_TrueUpperBoundDim0 Then
            UpperBound(0) = index1
        End If

        DirectCast(m_Array, SalDate(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)).SetNull()
    End Sub

    Sub SetNull(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer)
        If index1 > m_TrueUpperBoundDim0 Then
            UpperBound(0) = index1
        End If

        DirectCast(m_Array, SalDate(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)).SetNull()
    End Sub

    Sub SetNull(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer, ByVal index5 As Integer)
        If index1 > m_TrueUpperBoundDim0 Then
            UpperBound(0) = index1
        End If

        DirectCast(m_Array, SalDate(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)).SetNull()
    End Sub

#Region "Arrays Visual Functions"
    '''<summary> Searches the array for a date value.</summary>
    '''<param name="findVal"> Contains the date value whose index we wish to find.</param>
    '''<returns> The index of chosen argument or -1. </returns>
    Public Function VisArrayFindDateTime(ByVal findVal As SalDate) As Long
        ' Linear search over logical indexes from LowerBound(0) to UpperBound(0), calling
        ' findVal.Equals on each SalDate read through the default indexer. Returns the first
        ' match's index, or -1 when nothing matches or the rank is above one. After a logged
        ' exception the function ends with no Return, so Visual Basic gives back the Long default
        ' 0.
        Try
            Dim i As Integer

            'Function will abort if called on a multidimensional array:
            If Me.Rank > 1 Then
                Return (-1L)
            End If

            For i = Me.LowerBound(0) To Me.UpperBound(0)
                If findVal.Equals(Me(i)) Then
                    Return (i)
                End If
            Next

            Return (-1L)
        Catch e As Exception
            WriteLine("SalDecimalArray", "VisArrayFindDateTime", "Exception Occurred: " + e.Message, TraceLevel.Error)
        End Try
    End Function

    '''<summary> Fill the values in a one-dimensional array with a certain value. </summary>
    ''' <remarks> This method will resize the array if it is smaller than the number
    ''' of times the target value needs to be copied. Multi-dimensional arrays
    ''' are not filled.</remarks>
    ''' <param name="newValue"> The date (value) to fill the array with. </param>
    ''' <param name="count">    Number of times to copy the target value. </param>
    ''' <returns>The truth of the question as to whether the array is filled with requested value</returns>
    Public Overloads Function VisArrayFillDateTime(ByVal newValue As SalDate, ByVal count As Long) As Boolean
        ' Same resize and fill steps as the Decimal fill, but positions from count onward are
        ' reset to SalDate.Null instead of zero. Example: lower bound 0, upper bound 1, count 3
        ' (with IndexDim0 leaving positions unchanged) raises the upper bound to 2, and all three
        ' slots get newValue.
        Try
            Dim i As Integer

            'If Me is multi-dimensional, forget it:
            If Rank > 1 Then
                Return (False)
            End If

            'If count > UpperBound, resize the array:
            If UpperBound(0) < LowerBound(0) + count - 1 Then
                UpperBound(0) = LowerBound(0) + CInt(count) - 1
            End If

            For i = Me.IndexDim0(LowerBound(0)) To Me.IndexDim0(UpperBound(0))
                If (i < count) Then
                    DirectCast(m_Array, SalDate())(i) = newValue
                Else
                    DirectCast(m_Array, SalDate())(i) = SalDate.Null
                End If
            Next

            Return (True)

        Catch e As Exception
            WriteLine("SalDateArray", "VisArrayFillDateTime", e.Message, TraceLevel.Error)
        End Try

        Return (False)

    End Function

    ''' <method mapping="VisFncs.VisArraySort"></method>
    Public Overloads Function VisArraySort(ByVal sortOrder As Long) As Long

        'Call the internal implementation of the sorting function.
        If sortOrder = 0 Then
            ' Unlike the Decimal sort, this one has no Try block, so exceptions from the cast or
            ' from reading SalDate.Value reach the caller. sortOrder 0 sorts ascending, and the
            ' return value is the last sorted position plus one.
            ArraySortInternalAsc(0, Me.IndexDim0(Me.UpperBound(0)))
        Else
            ArraySortInternalDesc(0, Me.IndexDim0(Me.UpperBound(0)))
        End If
        Return Me.IndexDim0(Me.UpperBound(0)) + 1
    End Function

    ''' <summary>
    ''' Same hole-filling quicksort as in DecimalArray, ordered by each SalDate's DateTime Value.
    ''' The pivot position is kept as an Integer, so no conversion is needed.
    ''' </summary>
    Private Sub ArraySortInternalAsc(ByVal left As Integer, ByVal right As Integer)
        Dim leftHold As Integer
        Dim rightHold As Integer
        Dim pivot As SalDate
        Dim pivotNew As Integer
        leftHold = left
        rightHold = right
        pivot = DirectCast(m_Array, SalDate())(left)
        Do While (left < right)
            ' Both sides of each comparison read .Value, so each slot in the range takes part
            ' through its DateTime. The non-short-circuit And still reads position right when the
            ' scans meet, which stays within the range.
            Do While (DirectCast(m_Array, SalDate())(right).Value >= pivot.Value And left < right)
                right -= 1
            Loop

            If (left <> right) Then
                DirectCast(m_Array, SalDate())(left) = DirectCast(m_Array, SalDate())(right)
                left += 1
            End If

            Do While (DirectCast(m_Array, SalDate())(left).Value <= pivot.Value And left < right)
                left += 1
            Loop

            If (left <> right) Then
                DirectCast(m_Array, SalDate())(right) = DirectCast(m_Array, SalDate())(left)
                right -= 1
            End If
        Loop

        DirectCast(m_Array, SalDate())(left) = pivot
        pivotNew = left
        left = leftHold
        right = rightHold
        If (left < pivotNew) Then
            ArraySortInternalAsc(left, pivotNew - 1)
        End If

        If (right > pivotNew) Then
            ArraySortInternalAsc(pivotNew + 1, right)
        End If
    End Sub

    ''' <summary>
    ''' Descending mirror for dates: both scans skip ties with the pivot, and later DateTime values
    ''' move to the front.
    ''' </summary>
    Private Sub ArraySortInternalDesc(ByVal left As Integer, ByVal right As Integer)
        Dim leftHold As Integer
        Dim rightHold As Integer
        Dim pivot As SalDate
        Dim pivotNew As Integer

        leftHold = left
        rightHold = right
        pivot = DirectCast(m_Array, SalDate())(left)
        Do While (left < right)
            Do While (DirectCast(m_Array, SalDate())(right).Value <= pivot.Value And left < right)
                right -= 1
            Loop

            If (left <> right) Then
                DirectCast(m_Array, SalDate())(left) = DirectCast(m_Array, SalDate())(right)
                left += 1
            End If

            Do While (DirectCast(m_Array, SalDate())(left).Value >= pivot.Value And left < right)
                left += 1
            Loop

            If (left <> right) Then
                DirectCast(m_Array, SalDate())(right) = DirectCast(m_Array, SalDate())(left)
                right -= 1
            End If
        Loop

        DirectCast(m_Array, SalDate())(left) = pivot
        pivotNew = left
        left = leftHold
        right = rightHold
        ' As in the ascending sort, sides shorter than two elements are not recursed into.
        If (left < pivotNew) Then
            ArraySortInternalDesc(left, pivotNew - 1)
        End If

        If (right > pivotNew) Then
            ArraySortInternalDesc(pivotNew + 1, right)
        End If
    End Sub
#End Region

End Class
#End Region
