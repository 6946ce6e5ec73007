' Provides two typed array wrappers over SalNumberArray, one holding SalDecimal elements and one
' holding Boolean elements, each indexable through one to five dimensions. Each constructor passes
' its element type and its sizes or Bounds to the base class, which owns the backing array m_Array
' and the index mapping. Every indexed access casts m_Array to the matching rank, checks only the
' first index against m_TrueUpperBoundDim0, and turns each index into a slot with IndexDim0 to
' IndexDim4. Reads past that bound return a zero or False default without touching the array,
' while writes past it first assign UpperBound(0). The SalDecimal class also sorts its
' one-dimensional contents in place with a recursive quicksort.
Option Strict Off
Option Explicit On

Imports System.Diagnostics
Imports Elmerio.TD.Runtime.Base
Imports Elmerio.TD.Runtime.NumberDate


#Region "SalDecimalArray"

''' <summary>
''' Typed array of SalDecimal values. Each overload casts the base m_Array to the rank that matches
''' its own number of indexes, so calling an overload whose rank differs from the one the array was
''' built with fails with an InvalidCastException.
''' </summary>
Public Class SalDecimalArray : Inherits SalNumberArray

    'With SalDecimalArray there is an opportunity to handle Contents and NULL properly
    'However, we have a number of compiler defects that have to be resolved first
    'that affect the ability to declare and resolve the correct classes.
    '
    'I expect that these defects can probably be
    'resolved in such a way as to gain easy compliance with the language specification,
    'however time was limited so we used the expedient route of declaring array types 
    'corresponding to each primitive type, with simpler indexing.

    Public Sub New()
        ' With no sizes, the first dimension is requested with a length of 0.
        MyBase.New(GetType(SalDecimal), 0)
    End Sub

    ''' <summary>
    ''' Integer lengths and Bounds values are both handed to the base constructor unchanged; how
    ''' each is read is decided there.
    ''' </summary>
    Public Sub New(ByVal length1 As Integer)
        MyBase.New(GetType(SalDecimal), length1)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds)
        MyBase.New(GetType(SalDecimal), bounds0)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer)
        MyBase.New(GetType(SalDecimal), length1, length2)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds)
        MyBase.New(GetType(SalDecimal), bounds0, bounds1)
    End Sub


    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer, ByVal length3 As Integer)
        MyBase.New(GetType(SalDecimal), length1, length2, length3)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds, ByVal bounds2 As Bounds)
        MyBase.New(GetType(SalDecimal), bounds0, bounds1, bounds2)
    End Sub


    ''' <summary>
    ''' Takes one length per dimension, so the number of array entries sets the rank that the
    ''' indexers below must then match.
    ''' </summary>
    Public Sub New(ByVal arrayLengths() As Integer)
        MyBase.New(GetType(SalDecimal), arrayLengths)
    End Sub

    ''' <summary>
    ''' Takes one Bounds per dimension; the array's length sets the rank.
    ''' </summary>
    Public Sub New(ByVal dimensions() As Bounds)
        MyBase.New(GetType(SalDecimal), dimensions)
    End Sub

    ''' <summary>
    ''' Default indexer for a one-dimensional array, so arr(i) reads or writes element i as a full
    ''' SalDecimal, null state included.
    ''' </summary>
    Default Public Overloads Property Contents(ByVal index As Integer) As SalDecimal
        Get
            ' An index past the current first-dimension bound reads as SalDecimal.Zero and not as
            ' a null, and the array is not grown by a read.
            If index > m_TrueUpperBoundDim0 Then
                Return SalDecimal.Zero
            End If
            ' IndexDim0 turns the caller's index into the slot in m_Array, so callers never index
            ' m_Array directly.
            Dim idx As Integer = IndexDim0(index)
            Return CType(m_Array, SalDecimal())(idx)
        End Get

        Set(ByVal Val As SalDecimal)
            ' A write past the bound first assigns the index to UpperBound(0), so the slot
            ' computed next lies inside the array.
            If index > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index
            End If
            Dim idx As Integer = IndexDim0(index)
            CType(m_Array, SalDecimal())(idx) = Val
        End Set
    End Property

    ''' <summary>
    ''' Two-dimensional indexer. Only the first index is checked against m_TrueUpperBoundDim0; the
    ''' second goes straight to IndexDim1, and what happens when it is out of range is left to
    ''' IndexDim1 and the array access.
    ''' </summary>
    Default Public Overloads Property Contents( _
    ByVal index1 As Integer, ByVal index2 As Integer) As SalDecimal
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return SalDecimal.Zero
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            ' Each later dimension has its own mapping method, from IndexDim1 up to IndexDim4.
            Dim idx2 As Integer = IndexDim1(index2)
            Return CType(m_Array, SalDecimal(,))(idx1, idx2)
        End Get
        Set(ByVal Val As SalDecimal)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            CType(m_Array, SalDecimal(,))(idx1, idx2) = Val
        End Set
    End Property

    ''' <summary>
    ''' Three-dimensional indexer. Growth on write happens only in the first dimension, through
    ''' UpperBound(0).
    ''' </summary>
    Default Public Overloads Property Contents( _
    ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As SalDecimal
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return SalDecimal.Zero
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            Dim idx3 As Integer = IndexDim2(index3)
            Return CType(m_Array, SalDecimal(,,))(idx1, idx2, idx3)
        End Get
        Set(ByVal Val As SalDecimal)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            Dim idx3 As Integer = IndexDim2(index3)
            CType(m_Array, SalDecimal(,,))(idx1, idx2, idx3) = Val
        End Set
    End Property

    ''' <summary>
    ''' Four-dimensional indexer with the same first-index check and the same growth on write.
    ''' </summary>
    Default Public Overloads Property Contents( _
    ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, _
    ByVal index4 As Integer) As SalDecimal
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return SalDecimal.Zero
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            Dim idx3 As Integer = IndexDim2(index3)
            Dim idx4 As Integer = IndexDim3(index4)
            Return CType(m_Array, SalDecimal(,,,))(idx1, idx2, idx3, idx4)
        End Get
        Set(ByVal Val As SalDecimal)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            Dim idx3 As Integer = IndexDim2(index3)
            Dim idx4 As Integer = IndexDim3(index4)
            CType(m_Array, SalDecimal(,,,))(idx1, idx2, idx3, idx4) = Val
        End Set
    End Property

    ''' <summary>
    ''' Five-dimensional indexer, the highest rank this class supports.
    ''' </summary>
    Default Public Overloads Property Contents( _
    ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, _
    ByVal index4 As Integer, ByVal index5 As Integer) As SalDecimal
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return SalDecimal.Zero
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            Dim idx3 As Integer = IndexDim2(index3)
            Dim idx4 As Integer = IndexDim3(index4)
            Dim idx5 As Integer = IndexDim4(index5)
            Return CType(m_Array, SalDecimal(,,,,))(idx1, idx2, idx3, idx4, idx5)
        End Get
        Set(ByVal Val As SalDecimal)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            Dim idx3 As Integer = IndexDim2(index3)
            Dim idx4 As Integer = IndexDim3(index4)
            Dim idx5 As Integer = IndexDim4(index5)
            CType(m_Array, SalDecimal(,,,,))(idx1, idx2, idx3, idx4, idx5) = Val
        End Set
    End Property


    'This 'Value' property is optimized for performance
    Public Property Value(ByVal index As Integer) As Decimal
        Get
            ' Reads past the first-dimension bound give 0D, which matches the SalDecimal.Zero that
            ' the indexer returns.
            If index > m_TrueUpperBoundDim0 Then
                Return 0D
            End If
            Dim idx As Integer = IndexDim0(index)
            ' Reads the raw Decimal of the stored element, skipping the SalDecimal copy that the
            ' indexer returns.
            Return CType(m_Array, SalDecimal())(idx).Value
        End Get

        Set(ByVal Val As Decimal)
            If index > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index
            End If
            Dim idx As Integer = IndexDim0(index)
            ' Writes only the element's Value member in place and does not replace the whole
            ' element.
            CType(m_Array, SalDecimal())(idx).Value = Val
        End Set
    End Property

    'This 'Value' property is optimized for performance
    Public Property Value( _
    ByVal index1 As Integer, ByVal index2 As Integer) As Decimal
        Get
            ' Same pattern as the one-index Value property; each rank up to five has its own
            ' overload.
            If index1 > m_TrueUpperBoundDim0 Then
                Return 0D
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            Return CType(m_Array, SalDecimal(,))(idx1, idx2).Value
        End Get
        Set(ByVal Val As Decimal)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            CType(m_Array, SalDecimal(,))(idx1, idx2).Value = Val
        End Set
    End Property

    'This 'Value' property is optimized for performance
    Public Property Value( _
    ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As Decimal
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return 0D
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            Dim idx3 As Integer = IndexDim2(index3)
            Return CType(m_Array, SalDecimal(,,))(idx1, idx2, idx3).Value
        End Get
        Set(ByVal Val As Decimal)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            Dim idx3 As Integer = IndexDim2(index3)
            CType(m_Array, SalDecimal(,,))(idx1, idx2, idx3).Value = Val
        End Set
    End Property

    'This 'Value' property is optimized for performance
    Public Property Value( _
    ByVal index1 As Integer, ByVal index2 As Integer, _
    ByVal index3 As Integer, ByVal index4 As Integer) As Decimal
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return 0D
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            Dim idx3 As Integer = IndexDim2(index3)
            Dim idx4 As Integer = IndexDim3(index4)
            Return CType(m_Array, SalDecimal(,,,))(idx1, idx2, idx3, idx4).Value
        End Get
        Set(ByVal Val As Decimal)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            Dim idx3 As Integer = IndexDim2(index3)
            Dim idx4 As Integer = IndexDim3(index4)
            CType(m_Array, SalDecimal(,,,))(idx1, idx2, idx3, idx4).Value = Val
        End Set
    End Property

    'This 'Value' property is optimized for performance
    Public Property Value( _
    ByVal index1 As Integer, ByVal index2 As Integer, _
    ByVal index3 As Integer, ByVal index4 As Integer, _
    ByVal index5 As Integer) As Decimal
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return 0D
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            Dim idx3 As Integer = IndexDim2(index3)
            Dim idx4 As Integer = IndexDim3(index4)
            Dim idx5 As Integer = IndexDim4(index5)
            Return CType(m_Array, SalDecimal(,,,,))(idx1, idx2, idx3, idx4, idx5).Value
        End Get
        Set(ByVal Val As Decimal)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            Dim idx3 As Integer = IndexDim2(index3)
            Dim idx4 As Integer = IndexDim3(index4)
            Dim idx5 As Integer = IndexDim4(index5)
            CType(m_Array, SalDecimal(,,,,))(idx1, idx2, idx3, idx4, idx5).Value = Val
        End Set
    End Property

    ''' <summary>
    ''' Reports whether the element holds a SQL-style null and not a number.
    ''' </summary>
    Public Function IsNull(ByVal index As Integer) As Boolean
        ' Positions past the bound are not null, which matches the Zero that the indexer reads
        ' there.
        If index > m_TrueUpperBoundDim0 Then
            Return False
        End If
        Dim idx As Integer = IndexDim0(index)
        Return CType(m_Array, SalDecimal())(idx).IsNull
    End Function

    Public Function IsNull(ByVal index1 As Integer, ByVal index2 As Integer) As Boolean
        If index1 > m_TrueUpperBoundDim0 Then
            Return False
        End If
        Dim idx1 As Integer = IndexDim0(index1)
        Dim idx2 As Integer = IndexDim1(index2)
        Return CType(m_Array, SalDecimal(,))(idx1, idx2).IsNull
    End Function

    Public Function IsNull(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As Boolean
        If index1 > m_TrueUpperBoundDim0 Then
            Return False
        End If
        Dim idx1 As Integer = IndexDim0(index1)
        Dim idx2 As Integer = IndexDim1(index2)
        Dim idx3 As Integer = IndexDim2(index3)
        Return CType(m_Array, SalDecimal(,,))(idx1, idx2, idx3).IsNull
    End Function

    Public Function IsNull(ByVal index1 As Integer, ByVal index2 As Integer, _
                           ByVal index3 As Integer, ByVal index4 As Integer) As Boolean
        If index1 > m_TrueUpperBoundDim0 Then
            Return False
        End If
        Dim idx1 As Integer = IndexDim0(index1)
        Dim idx2 As Integer = IndexDim1(index2)
        Dim idx3 As Integer = IndexDim2(index3)
        Dim idx4 As Integer = IndexDim3(index4)
        Return CType(m_Array, SalDecimal(,,,))(idx1, idx2, idx3, idx4).IsNull
    End Function

    Public Function IsNull(ByVal index1 As Integer, ByVal index2 As Integer, _
                           ByVal index3 As Integer, ByVal index4 As Integer, ByVal index5 As Integer) As Boolean
        If index1 > m_TrueUpperBoundDim0 Then
            Return False
        End If
        Dim idx1 As Integer = IndexDim0(index1)
        Dim idx2 As Integer = IndexDim1(index2)
        Dim idx3 As Integer = IndexDim2(index3)
        Dim idx4 As Integer = IndexDim3(index4)
        Dim idx5 As Integer = IndexDim4(index5)
        Return CType(m_Array, SalDecimal(,,,,))(idx1, idx2, idx3, idx4, idx5).IsNull
    End Function

    ''' <summary>
    ''' Marks one element null, growing the first dimension first when the index lies past the
    ''' bound.
    ''' </summary>
    Public Sub SetNull(ByVal index As Integer)
        If index > m_TrueUpperBoundDim0 Then
            UpperBound(0) = index
        End If
        Dim idx As Integer = IndexDim0(index)
        CType(m_Array, SalDecimal())(idx).SetNull()
        ' SetNull calls SetDirty after the change; the indexer and Value setters above do not make
        ' that call themselves.
        SetDirty()
    End Sub

    Public Sub SetNull(ByVal index1 As Integer, ByVal index2 As Integer)
        If index1 > m_TrueUpperBoundDim0 Then
            UpperBound(0) = index1
        End If
        Dim idx1 As Integer = IndexDim0(index1)
        Dim idx2 As Integer = IndexDim1(index2)
        CType(m_Array, SalDecimal(,))(idx1, idx2).SetNull()
        SetDirty()
    End Sub

    Public Sub SetNull(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer)
        If index1 > m_TrueUpperBoundDim0 Then
            UpperBound(0) = index1
        End If
        Dim idx1 As Integer = IndexDim0(index1)
        Dim idx2 As Integer = IndexDim1(index2)
        Dim idx3 As Integer = IndexDim2(index3)
        CType(m_Array, SalDecimal(,,))(idx1, idx2, idx3).SetNull()
        SetDirty()
    End Sub

    Public Sub SetNull(ByVal index1 As Integer, ByVal index2 As Integer, _
                        ByVal index3 As Integer, ByVal index4 As Integer)
        If index1 > m_TrueUpperBoundDim0 Then
            UpperBound(0) = index1
        End If
        Dim idx1 As Integer = IndexDim0(index1)
        Dim idx2 As Integer = IndexDim1(index2)
        Dim idx3 As Integer = IndexDim2(index3)
        Dim idx4 As Integer = IndexDim3(index4)
        CType(m_Array, SalDecimal(,,,))(idx1, idx2, idx3, idx4).SetNull()
        SetDirty()
    End Sub


    Public Sub SetNull(ByVal index1 As Integer, ByVal index2 As Integer, _
                        ByVal index3 As Integer, ByVal index4 As Integer, ByVal index5 As Integer)
        If index1 > m_TrueUpperBoundDim0 Then
            UpperBound(0) = index1
        End If
        Dim idx1 As Integer = IndexDim0(index1)
        Dim idx2 As Integer = IndexDim1(index2)
        Dim idx3 As Integer = IndexDim2(index3)
        Dim idx4 As Integer = IndexDim3(index4)
        Dim idx5 As Integer = IndexDim4(index5)
        CType(m_Array, SalDecimal(,,,,))(idx1, idx2, idx3, idx4, idx5).SetNull()
        SetDirty()
    End Sub

    ''' <summary>
    ''' Goes through the default indexer, so an index past the bound yields Zero's Value.
    ''' </summary>
    Public Overrides Function GetValue(ByVal index0 As Integer) As Decimal
        Return Me(index0).Value
    End Function

    ''' <summary>
    ''' Returns the whole SalDecimal, with its null state, and not the bare Decimal.
    ''' </summary>
    Public Overrides Function GetValue1(ByVal index0 As Integer) As SalDecimal
        Return Me(index0)
    End Function
    Public Overrides Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer) As Decimal
        Return Me(index0, index1).Value
    End Function

    Public Overrides Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer, ByVal index2 As Integer) As Decimal
        Return Me(index0, index1, index2).Value
    End Function

    Public Overrides Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As Decimal
        Return Me(index0, index1, index2, index3).Value
    End Function

    Public Overrides Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As Decimal
        Return Me(index0, index1, index2, index3, index4).Value
    End Function
#Region "Methods"
    ''' <summary>
    ''' Compares the element with targetValue through SalNumber.Equals, so any rule there for null
    ''' operands applies here as well.
    ''' </summary>
    Public Overrides Function Equals(ByVal num1Index1 As Integer, ByVal targetValue As SalDecimal) As Boolean
        Return SalNumber.Equals(Me(num1Index1), targetValue)
    End Function

    ''' <summary>
    ''' Compares two elements of this same array with SalDecimal.CompareTo; the first group of
    ''' indexes picks the left element and the second group the right one.
    ''' </summary>
    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num2Index1 As Integer) As Integer
        Return Me(num1Index1).CompareTo(Me(num2Index1))
    End Function

    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer) As Integer
        Return Me(num1Index1, num1Index2).CompareTo(Me(num2Index1, num2Index2))
    End Function

    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer) As Integer
        Return Me(num1Index1, num1Index2, num1Index3).CompareTo(Me(num2Index1, num2Index2, num2Index3))
    End Function

    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, ByVal num1Index4 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer, ByVal num2Index4 As Integer) As Integer
        Return Me(num1Index1, num1Index2, num1Index3, num1Index4).CompareTo(Me(num2Index1, num2Index2, num2Index3, num2Index4))
    End Function

    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, ByVal num1Index4 As Integer, ByVal num1Index5 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer, ByVal num2Index4 As Integer, ByVal num2Index5 As Integer) As Integer
        Return Me(num1Index1, num1Index2, num1Index3, num1Index4, num1Index5).CompareTo(Me(num2Index1, num2Index2, num2Index3, num2Index4, num2Index5))
    End Function

    ''' <summary>
    ''' Converts a SalLong to SalDecimal with ToSalDecimal and then uses the SalDecimal overload, so
    ''' both fill paths meet in one place.
    ''' </summary>
    Public Overloads Function VisArrayFillNumber(ByVal newValue As SalLong, ByVal count As Long) As Boolean
        Return VisArrayFillNumber(newValue.ToSalDecimal, count)
    End Function

    ''' <summary>
    ''' FillDim0 receives the new value, SalDecimal.Zero and the count; the fill logic itself is in
    ''' the base class.
    ''' </summary>
    Public Overrides Function VisArrayFillNumber(ByVal newValue As SalDecimal, ByVal count As Long) As Boolean
        Return FillDim0(newValue, SalDecimal.Zero, count)
    End Function

    ''' <summary>
    ''' Sorts the one-dimensional contents in place. A sortOrder of 0 sorts in ascending order, and
    ''' any other value sorts in descending order. The result is the number of slots covered, from 0
    ''' through IndexDim0(UpperBound(0)), or -1 when an exception reaches this method.
    ''' </summary>
    Public Function VisArraySort(ByVal sortOrder As Long) As Long
        Dim retVal As Long
        Try
            ' Both sorts run over slots and not over caller indexes, so the range ends at
            ' IndexDim0 of the upper bound.
            If sortOrder = 0 Then
                ArraySortInternalAsc(0, IndexDim0(UpperBound(0)))
            Else
                ArraySortInternalDesc(0, IndexDim0(UpperBound(0)))
            End If
            ' The count is the last slot plus one; for example, if the upper bound maps to slot 4,
            ' the result is 5.
            retVal = IndexDim0(UpperBound(0)) + 1
        Catch ex As Exception
            ' Exceptions are traced at Error level and not rethrown; a failed sort returns -1.
            SalTrace.WriteLine("SalDecimalArray", "VisArraySort", "Exception Occurred: " & ex.Message, TraceLevel.[Error])
            retVal = -1
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Recursive quicksort in ascending order that uses the first slot of the range as its pivot.
    ''' The pivot is held in nM and its slot is left as a hole. Values from the right that are
    ''' smaller than the pivot fill the hole on the left, and values from the left that are larger
    ''' fill the new hole on the right. This continues until left and right meet, and the pivot is
    ''' then written there. For example, [3,1,2] first becomes [2,1,3] with the pivot at slot 2; the
    ''' range 0 to 1 then becomes [1,2], giving [1,2,3].
    ''' </summary>
    Private Sub ArraySortInternalAsc(ByVal left As Integer, ByVal right As Integer)
        Dim leftOrginal As Integer
        Dim rightOrginal As Integer
        Dim nM As SalDecimal
        Try
            leftOrginal = left
            rightOrginal = right

            ' Taking a copy of the pivot first frees its slot to act as the first hole.
            nM = CType(m_Array, SalDecimal())(left)
            Do While left < right
                ' Values equal to the pivot are skipped on the right, so equal keys stay on the
                ' pivot's right side.
                Do While CType(m_Array, SalDecimal())(right).Value >= nM.Value And left < right
                    right = right - 1
                Loop
                ' When left and right have not met, the smaller value moves into the left hole and
                ' its old right slot becomes the hole.
                If left <> right Then
                    CType(m_Array, SalDecimal())(left) = CType(m_Array, SalDecimal())(right)
                    left = left + 1
                End If
                ' Scans from the left for a value larger than the pivot. The left < right test
                ' keeps both scans inside the range.
                Do While CType(m_Array, SalDecimal())(left).Value <= nM.Value And left < right
                    left = left + 1
                Loop
                ' The larger value moves into the right hole and its old left slot becomes the new
                ' hole.
                If left <> right Then
                    CType(m_Array, SalDecimal())(right) = CType(m_Array, SalDecimal())(left)
                    right = right - 1
                End If
            Loop
            ' left and right have met, and that slot is the pivot's final place.
            CType(m_Array, SalDecimal())(left) = nM
            ' The nM variable is reused to hold the pivot's slot as a Decimal, so the recursion
            ' bounds below are converted back with Convert.ToInt32.
            nM.Value = left
            left = leftOrginal
            right = rightOrginal
            ' Sorts the part left of the pivot only if it has at least one slot; ranges of one or
            ' no slots end the recursion.
            If left < nM.Value Then
                ArraySortInternalAsc(left, Convert.ToInt32(nM.Value) - 1)
            End If
            ' Sorts the part right of the pivot under the same rule.
            If right > nM.Value Then
                ArraySortInternalAsc(Convert.ToInt32(nM.Value) + 1, right)
            End If
        Catch ex As Exception
            ' Exceptions at any level are traced and not rethrown, so VisArraySort still returns
            ' its count after a failure deep in the recursion.
            SalTrace.WriteLine("SalDecimalArray", "ArraySortInternalAsc", "Exception Occurred: " & ex.Message, TraceLevel.[Error])
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of the ascending sort with the comparisons reversed, so larger values end up on the
    ''' left. It has no handler of its own, so any exception travels up to VisArraySort, which then
    ''' returns -1.
    ''' </summary>
    Private Sub ArraySortInternalDesc(ByVal left As Integer, ByVal right As Integer)
        Dim leftOrginal As Integer = left
        Dim nM As SalDecimal


        Dim rightOrginal As Integer = right


        ' As in the ascending sort, the first slot of the range is the pivot and also the first
        ' hole.
        nM = CType(m_Array, SalDecimal())(left)

        Do While left < right
            ' Skips values on the right that are less than or equal to the pivot, so equal keys
            ' stay on the pivot's right side.
            Do While CType(m_Array, SalDecimal())(right).Value <= nM.Value And left < right
                right = right - 1
            Loop
            If left <> right Then
                CType(m_Array, SalDecimal())(left) = CType(m_Array, SalDecimal())(right)
                left = left + 1
            End If

            ' Skips values on the left that are greater than or equal to the pivot, looking for a
            ' smaller one to move right.
            Do While CType(m_Array, SalDecimal())(left).Value >= nM.Value And left < right
                left = left + 1
            Loop
            If left <> right Then
                CType(m_Array, SalDecimal())(right) = CType(m_Array, SalDecimal())(left)
                right = right - 1
            End If
        Loop
        ' The pivot lands in the slot where the two scans met, and nM then holds that slot for the
        ' recursive calls.
        CType(m_Array, SalDecimal())(left) = nM
        nM.Value = left
        left = leftOrginal
        right = rightOrginal
        If left < nM.Value Then
            ArraySortInternalDesc(left, Convert.ToInt32(nM.Value) - 1)
        End If
        If right > nM.Value Then
            ArraySortInternalDesc(Convert.ToInt32(nM.Value) + 1, right)
        End If
    End Sub
#End Region
End Class
#End Region

#Region "BooleanArray"
''' <summary>
''' Array of plain Boolean elements, with no null state, built on the same base class and using the
''' same rules for the first-index bound and for growth.
''' </summary>
Public Class BooleanArray : Inherits SalNumberArray
    Public Sub New()
        ' Passing GetType(Boolean) makes the base allocate a Boolean array, which the indexers
        ' below cast m_Array to.
        MyBase.New(GetType(Boolean), 0)
    End Sub

    Public Sub New(ByVal length1 As Integer)
        MyBase.New(GetType(Boolean), length1)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds)
        MyBase.New(GetType(Boolean), bounds0)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer)
        MyBase.New(GetType(Boolean), length1, length2)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds)
        MyBase.New(GetType(Boolean), bounds0, bounds1)
    End Sub


    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer, ByVal length3 As Integer)
        MyBase.New(GetType(Boolean), length1, length2, length3)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds, ByVal bounds2 As Bounds)
        MyBase.New(GetType(Boolean), bounds0, bounds1, bounds2)
    End Sub


    Public Sub New(ByVal arrayLengths() As Integer)
        MyBase.New(GetType(Boolean), arrayLengths)
    End Sub

    Public Sub New(ByVal dimensions() As Bounds)
        MyBase.New(GetType(Boolean), dimensions)
    End Sub


    ''' <summary>
    ''' Under Option Strict Off the Boolean widens to Decimal by Visual Basic rules, so True gives
    ''' -1 and False gives 0.
    ''' </summary>
    Public Overrides Function GetValue(ByVal index0 As Integer) As Decimal
        Return Me(index0)
    End Function

    ''' <summary>
    ''' The Boolean element is converted implicitly to the SalDecimal return type.
    ''' </summary>
    Public Overrides Function GetValue1(ByVal index0 As Integer) As SalDecimal
        Return Me(index0)
    End Function
    Public Overrides Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer) As Decimal
        Return Me(index0, index1)
    End Function

    Public Overrides Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer, ByVal index2 As Integer) As Decimal
        Return Me(index0, index1, index2)
    End Function

    Public Overrides Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As Decimal
        Return Me(index0, index1, index2, index3)
    End Function

    Public Overrides Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As Decimal
        Return Me(index0, index1, index2, index3, index4)
    End Function

    ''' <summary>
    ''' Uses Boolean.CompareTo, so False sorts before True.
    ''' </summary>
    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num2Index1 As Integer) As Integer
        Return Me(num1Index1).CompareTo(Me(num2Index1))
    End Function

    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer) As Integer
        Return Me(num1Index1, num1Index2).CompareTo(Me(num2Index1, num2Index2))
    End Function

    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer) As Integer
        Return Me(num1Index1, num1Index2, num1Index3).CompareTo(Me(num2Index1, num2Index2, num2Index3))
    End Function

    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, ByVal num1Index4 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer, ByVal num2Index4 As Integer) As Integer
        Return Me(num1Index1, num1Index2, num1Index3, num1Index4).CompareTo(Me(num2Index1, num2Index2, num2Index3, num2Index4))
    End Function

    Public Overrides Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, ByVal num1Index4 As Integer, ByVal num1Index5 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer, ByVal num2Index4 As Integer, ByVal num2Index5 As Integer) As Integer
        Return Me(num1Index1, num1Index2, num1Index3, num1Index4, num1Index5).CompareTo(Me(num2Index1, num2Index2, num2Index3, num2Index4, num2Index5))
    End Function
    ''' <summary>
    ''' A null target never matches, whatever the element holds.
    ''' </summary>
    Public Overrides Function Equals(ByVal num1Index1 As Integer, ByVal targetValue As SalDecimal) As Boolean
        If targetValue.IsNull Then
            Return False
        End If
        ' The element is converted with CDec before the comparison, so a target of -1 matches True
        ' and a target of 0 matches False.
        Return targetValue.Value = CDec(Me(num1Index1))
    End Function


    ''' <summary>
    ''' Default indexer for a one-dimensional Boolean array, following the same read and write rules
    ''' as the SalDecimal class.
    ''' </summary>
    Default Public Overloads Property Contents(ByVal index As Integer) As Boolean
        Get
            ' Reads past the first-dimension bound return False and do not grow the array.
            If index > m_TrueUpperBoundDim0 Then
                Return False
            End If
            Dim idx As Integer = IndexDim0(index)
            Return CType(m_Array, Boolean())(idx)
        End Get
        Set(ByVal Val As Boolean)
            ' A write past the bound assigns the index to UpperBound(0) before the slot is
            ' computed.
            If index > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index
            End If
            Dim idx As Integer = IndexDim0(index)
            CType(m_Array, Boolean())(idx) = Val
        End Set
    End Property

    Default Public Overloads Property Contents( _
    ByVal index1 As Integer, ByVal index2 As Integer) As Boolean
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return False
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            Return CType(m_Array, Boolean(,))(idx1, idx2)
        End Get
        Set(ByVal Val As Boolean)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            CType(m_Array, Boolean(,))(idx1, idx2) = Val
        End Set
    End Property

    Default Public Overloads Property Contents( _
    ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As Boolean
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return False
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            Dim idx3 As Integer = IndexDim2(index3)
            Return CType(m_Array, Boolean(,,))(idx1, idx2, idx3)
        End Get
        Set(ByVal Val As Boolean)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            Dim idx3 As Integer = IndexDim2(index3)
            CType(m_Array, Boolean(,,))(idx1, idx2, idx3) = Val
        End Set
    End Property

    Default Public Overloads Property Contents( _
    ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, _
    ByVal index4 As Integer) As Boolean
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return False
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            Dim idx3 As Integer = IndexDim2(index3)
            Dim idx4 As Integer = IndexDim3(index4)
            Return CType(m_Array, Boolean(,,,))(idx1, idx2, idx3, idx4)
        End Get
        Set(ByVal Val As Boolean)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            Dim idx3 As Integer = IndexDim2(index3)
            Dim idx4 As Integer = IndexDim3(index4)
            CType(m_Array, Boolean(,,,))(idx1, idx2, idx3, idx4) = Val
        End Set
    End Property

    Default Public Overloads Property Contents( _
    ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, _
    ByVal index4 As Integer, ByVal index5 As Integer) As Boolean
        Get
            If index1 > m_TrueUpperBoundDim0 Then
                Return False
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            Dim idx3 As Integer = IndexDim2(index3)
            Dim idx4 As Integer = IndexDim3(index4)
            Dim idx5 As Integer = IndexDim4(index5)
            Return CType(m_Array, Boolean(,,,,))(idx1, idx2, idx3, idx4, idx5)
        End Get
        Set(ByVal Val As Boolean)
            If index1 > m_TrueUpperBoundDim0 Then
                UpperBound(0) = index1
            End If
            Dim idx1 As Integer = IndexDim0(index1)
            Dim idx2 As Integer = IndexDim1(index2)
            Dim idx3 As Integer = IndexDim2(index3)
            Dim idx4 As Integer = IndexDim3(index4)
            Dim idx5 As Integer = IndexDim4(index5)
            CType(m_Array, Boolean(,,,,))(idx1, idx2, idx3, idx4, idx5) = Val
        End Set
    End Property

    ''' <summary>
    ''' Appends a value one position past the current first-dimension bound.
    ''' </summary>
    Public Overloads Function Add(ByVal val As Boolean) As Long
        ' Writing through the default indexer makes the setter's growth step extend the array to
        ' fit the new position.
        Me(m_TrueUpperBoundDim0 + 1) = val

        ' The value is read after the write, so it reflects the bound as the setter left it.
        Return m_TrueUpperBoundDim0
    End Function


    ''' <summary>
    ''' Convert.ToBoolean turns the base total into a Boolean, so any nonzero number gives True and
    ''' zero gives False.
    ''' </summary>
    Public Overloads Function Sum() As Boolean
        Return Convert.ToBoolean(MyBase.Sum)
    End Function

    Public Function VisArrayFind(ByVal TargetNumber As SalLong) As SalLong
        ' Only one-dimensional arrays are accepted; for any higher rank the method throws
        ' ArgumentException.
        If m_Array.Rank > 1 Then
            Throw New ArgumentException("Not supported for multi-dimensional arrays.")
        End If
        Return New SalLong()
    End Function
End Class
#End Region
