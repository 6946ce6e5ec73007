''' <summary>
''' SalLong array with one to five dimensions, the SalLong counterpart of SalDecimalArray.
''' Reading past the upper bound of the first dimension gives SalLong.Zero; writing there raises
''' the bound first.
''' </summary>
Public Class SalLongArray : Inherits SalNumberArray

    ''' <summary>
    ''' Each constructor passes GetType(SalLong) and the requested shape to the base; this one
    ''' starts with a first dimension of length 0.
    ''' </summary>
    Public Sub New()
        MyBase.New(GetType(SalLong), 0)
    End Sub

    Public Sub New(ByVal length1 As Integer)
        MyBase.New(GetType(SalLong), length1)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds)
        MyBase.New(GetType(SalLong), bounds0)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer)
        MyBase.New(GetType(SalLong), length1, length2)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds)
        MyBase.New(GetType(SalLong), bounds0, bounds1)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer, ByVal length3 As Integer)
        MyBase.New(GetType(SalLong), length1, length2, length3)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds, ByVal bounds2 As Bounds)
        MyBase.New(GetType(SalLong), bounds0, bounds1, bounds2)
    End Sub

    Public Sub New(ByVal arrayLengths() As Integer)
        MyBase.New(GetType(SalLong), arrayLengths)
    End Sub

    Public Sub New(ByVal dimensions() As Bounds)
        MyBase.New(GetType(SalLong), dimensions)
    End Sub

    ''' <summary>
    ''' The element at the given Sal indexes, one a dimension; SalLong.Zero past the end.
    ''' </summary>
    Private Function Element(ByVal ParamArray index() As Integer) As SalLong
        ' Only the first index is compared with the upper bound, so any read past it gives
        ' SalLong.Zero without touching m_Array.
        If index(0) > m_TrueUpperBoundDim0 Then Return SalLong.Zero
        ' Sal indexes are converted to zero-based positions one dimension at a time: with a lower
        ' bound of 1, Sal index 3 becomes native index 2.
        Dim native(index.Length - 1) As Integer
        For d As Integer = 0 To index.Length - 1
            native(d) = index(d) - LowerBound(d)
        Next
        Return CType(m_Array.GetValue(native), SalLong)
    End Function

    Default Public Overloads Property Contents(ByVal index As Integer) As SalLong
        Get
            Return Element(index)
        End Get
        Set(ByVal Val As SalLong)
            ' A write past the current upper bound raises UpperBound(0) to that index first, so
            ' the cast and IndexDim0 call below see m_Array after that change.
            If index > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index
            End If
            ' The cast to a one-dimensional SalLong() means this setter works only on a
            ' single-dimension array.
            CType(m_Array, SalLong())(IndexDim0(index)) = Val
        End Set
    End Property

    ''' <summary>
    ''' This gives a plain Long view of an element, so a past-end read gives 0.
    ''' </summary>
    Public Property Value(ByVal index As Integer) As Long
        Get
            Return Element(index).Value
        End Get
        Set(ByVal Val As Long)
            ' The value is wrapped in a new SalLong and routed through Contents, so writing past
            ' the end grows the array in the same way.
            Contents(index) = New SalLong(Val)
        End Set
    End Property

    ''' <summary>
    ''' The Long of the element is widened to Decimal to fit the numeric-array contract shared with
    ''' the other number arrays.
    ''' </summary>
    Public Overrides Function GetValue(ByVal index0 As Integer) As Decimal
        Return Element(index0).Value
    End Function

    ''' <summary>
    ''' Unlike GetValue, this returns the element as a SalDecimal through ToSalDecimal.
    ''' </summary>
    Public Overrides Function GetValue1(ByVal index0 As Integer) As SalDecimal
        Return Element(index0).ToSalDecimal()
    End Function

    Public Overrides Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer) As Decimal
        Return Element(index0, index1).Value
    End Function

    Public Overrides Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer, ByVal index2 As Integer) As Decimal
        Return Element(index0, index1, index2).Value
    End Function

    Public Overrides Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As Decimal
        Return Element(index0, index1, index2, index3).Value
    End Function

    Public Overrides Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As Decimal
        Return Element(index0, index1, index2, index3, index4).Value
    End Function

    ''' <summary>
    ''' The element is compared with the SalDecimal target through SalNumber.Equals; an index past
    ''' the end is compared as SalLong.Zero.
    ''' </summary>
    Public Overrides Function Equals(ByVal num1Index1 As Integer, ByVal targetValue As SalDecimal) As Boolean
        Return SalNumber.Equals(Element(num1Index1), targetValue)
    End Function

    ''' <summary>
    ''' Each element is read through Element, so an index past the end compares as zero.
    ''' </summary>
    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num2Index1 As Integer) As Integer
        Return Element(num1Index1).CompareTo(Element(num2Index1))
    End Function

    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer) As Integer
        Return Element(num1Index1, num1Index2).CompareTo(Element(num2Index1, num2Index2))
    End Function

    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer) As Integer
        Return Element(num1Index1, num1Index2, num1Index3).CompareTo(Element(num2Index1, num2Index2, num2Index3))
    End Function

    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, ByVal num1Index4 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer, ByVal num2Index4 As Integer) As Integer
        Return Element(num1Index1, num1Index2, num1Index3, num1Index4).CompareTo(Element(num2Index1, num2Index2, num2Index3, num2Index4))
    End Function

    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, ByVal num1Index4 As Integer, ByVal num1Index5 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer, ByVal num2Index4 As Integer, ByVal num2Index5 As Integer) As Integer
        Return Element(num1Index1, num1Index2, num1Index3, num1Index4, num1Index5).CompareTo(Element(num2Index1, num2Index2, num2Index3, num2Index4, num2Index5))
    End Function

    ''' <summary>
    ''' The fill is handed to FillDim0, with SalLong.Zero given as its second argument.
    ''' </summary>
    Public Overloads Function VisArrayFillNumber(ByVal newValue As SalLong, ByVal count As Long) As Boolean
        Return FillDim0(newValue, SalLong.Zero, count)
    End Function

    ''' <summary>
    ''' Sorts the first dimension by value: ascending for a sortOrder of 0, else descending.
    ''' </summary>
    Public Function VisArraySort(ByVal sortOrder As Long) As Long
        Try
            ' Only the first Count(0) slots are sorted, starting at position 0.
            Dim items As Integer = Count(0)
            ' The comparer orders elements by their Long Value.
            Array.Sort(CType(m_Array, SalLong()), 0, items, Comparer(Of SalLong).Create(Function(a, b) a.Value.CompareTo(b.Value)))
            ' A descending order is made by reversing the ascending result: [3, 1, 2] sorts to [1,
            ' 2, 3], and a nonzero sortOrder turns that into [3, 2, 1].
            If sortOrder <> 0 Then Array.Reverse(m_Array, 0, items)
            Return items
        Catch ex As Exception
            SalTrace.WriteLine("SalLongArray", "VisArraySort", "Exception Occurred: " & ex.Message, TraceLevel.Error)
        End Try
        Return -1
    End Function
End Class
