#Region "Namespaces"

Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Text

#End Region

''' <summary>
''' Generic array base class
''' </summary>
''' <remarks>
''' Sabertooth array objects get split into two type of classes, the base class
''' that doesn't change (i.e. the hook to the object during compilation),
''' and the class the can change with the advent of new technology (getting the
''' detailed information). The best way to think of this is that the base array class
''' remains in the compiler and You won't want to change the way the compiler interacts
''' with the arrays. Once the array is being proccessed you should have some way to upgrade
''' to larger arrays, and to some degree change the underlying architecture of the array (the interface remains).
''' 
''' One added benefit of the Sabertooth arrays (over native arrays) is that they allow the
''' ease of use that is consistent with native booleans (i.e. boolean extended not to allow
''' True/False/null). While
''' </remarks>
Partial Public MustInherit Class SalBaseArray
    Implements IList

#Region "Class variables"

    ''' <summary>
    ''' The native array is zero-based in every dimension when built by these constructors. Sal
    ''' indexes are mapped onto it through the IndexDimN functions, and dimension 0 may hold
    ''' unused spare capacity beyond the logical upper bound.
    ''' </summary>
    Protected m_Array As Array

    ''' <summary>
    ''' This is the logical upper bound of dimension 0 in Sal index terms, and it is independent
    ''' of the native length of dimension 0. A value of lower bound minus 1 means the array is
    ''' empty.
    ''' </summary>
    Protected m_TrueUpperBoundDim0 As Integer
    ''' <summary>
    ''' Lower bounds are stored only here and never in m_Array, which is why the other
    ''' dimensions' upper bounds are computed as native upper bound plus the stored lower bound.
    ''' </summary>
    Protected m_LowerBoundDim0 As Integer
    Protected m_LowerBoundDim1 As Integer
    Protected m_LowerBoundDim2 As Integer
    Protected m_LowerBoundDim3 As Integer
    Protected m_LowerBoundDim4 As Integer

    Protected m_Type As System.Type
    Protected m_IsStatic As Boolean
#End Region

    ''' <summary>
    ''' This is the minimum native length of dimension 0. Other dimensions never get spare
    ''' capacity.
    ''' </summary>
    Public Const DEFAULT_CAPACITY As Integer = 16

    ' SORT defines

    Public Const AC_Dynamic As Long = &H80000000L

    Public Const SORT_Ascending As Long = &H0
    Public Const SORT_Descending As Long = &H1

#Region "Constructors"
    ''' <summary>
    ''' This constructor leaves m_Array and m_Type unset. A derived class must assign them
    ''' before Rank, Length, bounds or any array operation is used.
    ''' </summary>
    Protected Sub New()

    End Sub

    Protected Sub New(ByVal arrayType As Type)
        Me.New(arrayType, 0)
    End Sub

    Protected Sub New(ByVal arrayType As Type, ByVal length1 As Integer)
        ' Example: length1 = 20 gives a native length of 32 and an upper bound of 19, while
        ' length1 = 0 gives 16 native slots and an upper bound of -1 (empty).
        m_Array = Array.CreateInstance(arrayType, DetermineNewCapacity(length1))
        m_TrueUpperBoundDim0 = length1 - 1
        m_Type = arrayType
    End Sub

    Protected Sub New(ByVal arrayType As Type, ByVal dimension0 As Bounds)
        m_TrueUpperBoundDim0 = dimension0.Upper
        m_LowerBoundDim0 = dimension0.Lower
        ' Example: dimension 0 bounded 1 to 10 holds 10 items in 16 native slots, with native
        ' slot 0 holding Sal index 1.
        m_Array = Array.CreateInstance(arrayType, DetermineNewCapacity(m_TrueUpperBoundDim0 - m_LowerBoundDim0 + 1))
        m_Type = arrayType
    End Sub

    Protected Sub New(ByVal arrayType As Type, ByVal length1 As Integer, ByVal length2 As Integer)
        m_Array = Array.CreateInstance(arrayType, DetermineNewCapacity(length1), length2)
        m_TrueUpperBoundDim0 = length1 - 1
        m_Type = arrayType
    End Sub

    Protected Sub New(ByVal arrayType As Type, ByVal dimension0 As Bounds, _
                            ByVal dimension1 As Bounds)
        m_TrueUpperBoundDim0 = dimension0.Upper
        m_LowerBoundDim0 = dimension0.Lower
        m_LowerBoundDim1 = dimension1.Lower
        m_Array = Array.CreateInstance(arrayType, _
                                        DetermineNewCapacity(m_TrueUpperBoundDim0 - m_LowerBoundDim0 + 1), _
                                        dimension1.Upper - m_LowerBoundDim1 + 1)
        m_Type = arrayType
    End Sub

    Protected Sub New(ByVal arrayType As Type, ByVal length1 As Integer, ByVal length2 As Integer, ByVal length3 As Integer)
        m_Array = Array.CreateInstance(arrayType, DetermineNewCapacity(length1), length2, length3)
        m_TrueUpperBoundDim0 = length1 - 1
        m_Type = arrayType
    End Sub

    Protected Sub New(ByVal arrayType As Type, ByVal dimension0 As Bounds, _
                            ByVal dimension1 As Bounds, ByVal dimension2 As Bounds)
        m_TrueUpperBoundDim0 = dimension0.Upper
        m_LowerBoundDim0 = dimension0.Lower
        m_LowerBoundDim1 = dimension1.Lower
        m_LowerBoundDim2 = dimension2.Lower
        m_Array = Array.CreateInstance(arrayType, _
                                        DetermineNewCapacity(m_TrueUpperBoundDim0 - m_LowerBoundDim0 + 1), _
                                        dimension1.Upper - m_LowerBoundDim1 + 1, _
                                        dimension2.Upper - m_LowerBoundDim2 + 1)
        m_Type = arrayType
    End Sub

    Protected Sub New(ByVal arrayType As Type, ByVal lengths() As Integer)
        m_TrueUpperBoundDim0 = lengths(0) - 1
        ' lengths is a reference, so the caller's lengths(0) is overwritten with the capacity.
        ' Callers must not reuse the array expecting the original length.
        lengths(0) = DetermineNewCapacity(lengths(0))
        m_Array = Array.CreateInstance(arrayType, lengths)
        m_Type = arrayType
    End Sub

    Protected Sub New(ByVal arrayType As Type, ByVal dimensions() As Bounds)
        Dim idx As Integer
        Dim upperBounds(dimensions.Length - 1) As Integer

        ' Only the first five lower bounds are stored; LowerBound throws for any index above
        ' 4.
        m_TrueUpperBoundDim0 = dimensions(0).Upper

        For idx = 0 To dimensions.Length - 1
            Select Case idx
                Case 0
                    m_LowerBoundDim0 = dimensions(0).Lower
                Case 1
                    m_LowerBoundDim1 = dimensions(1).Lower
                Case 2
                    m_LowerBoundDim2 = dimensions(2).Lower
                Case 3
                    m_LowerBoundDim3 = dimensions(3).Lower
                Case 4
                    m_LowerBoundDim4 = dimensions(4).Lower
            End Select

            upperBounds(idx) = dimensions(idx).Upper - dimensions(idx).Lower + 1
        Next

        ' The loop computed exact lengths for every dimension, and dimension 0 is now replaced
        ' by its rounded-up capacity.
        upperBounds(0) = DetermineNewCapacity(m_TrueUpperBoundDim0 - m_LowerBoundDim0 + 1)
        m_Array = Array.CreateInstance(arrayType, upperBounds)
        m_Type = arrayType
    End Sub
#End Region


#Region "Array property & methods"
    Public Overridable ReadOnly Property ArrayType() As Type
        Get
            Return m_Type
        End Get
    End Property

    ''' <summary>Static function to get element type by passing in array type.</summary>
    ''' <param name="myArrayType">The array type</param>
    ''' <returns>The member type for the passed array type</returns>
    ''' <remarks>
    ''' Member types are the type of each element of the array.  This function determines what
    ''' type to return based on name truncation.  The type is returned for the array type
    ''' passed in.
    ''' </remarks>
    Public Shared Function MemberType(ByVal myArrayType As Type) As Type
        Dim arrayName As String

        arrayName = myArrayType.Name

        ' The match is on the exact Type.Name only. A derived class with another name, or a
        ' generic type whose name carries a backtick and arity, returns Nothing.
        Select Case arrayName
            Case "BooleanArray"
                Return GetType(Boolean)
            Case "ByteByteArray"
                Return GetType(Byte())
            Case "DecimalArray"
                Return GetType(Decimal)
            Case "FileHandleArray"
                Return GetType(Int32)
            Case "LongArray"
                Return GetType(Int64)
            Case "ResourceArray"
                ' Could directly cast to string but difficult to compare in code and I think object is
                ' more apt here.
                Return GetType(Object)
            Case "SalDate"
                Return GetType(SalDate)
            Case "SalDateArray"
                Return GetType(SalDate)
            Case "SalDecimal"
                Return GetType(SalDecimal)
            Case "SalDecimalArray"
                Return GetType(SalDecimal)
            Case "SalFunClassArray"
                Return GetType(IVarLookupFunClass)
            Case "SalLong"
                Return GetType(SalLong)
            Case "SalMsgParamArray"
                Return GetType(Object)
            Case "SalWindowArray"
                Return GetType(IVarLookupWindow)
            Case "StringArray"
                Return GetType(String)
        End Select
        Return Nothing
    End Function

    Public Property IsStatic() As Boolean
        Get
            Return m_IsStatic
        End Get

        Set(ByVal Value As Boolean)
            m_IsStatic = Value
        End Set
    End Property

    Public ReadOnly Property LowerBoundDimension0() As Integer
        Get
            Return m_LowerBoundDim0
        End Get
    End Property

    Public Property NativeArray() As Array
        Get
            Return m_Array
        End Get

        Set(ByVal Value As Array)
            ' The stored upper bound and lower bounds are not touched here. The caller must
            ' keep them consistent with the new native array.
            m_Array = Value
        End Set
    End Property

    Protected Function IndexDim0(ByVal index As Integer) As Integer
        ' IndexDim0 converts a Sal index to a native index. With lower bound 1, Sal index 5 is
        ' native index 4.
        Return index - m_LowerBoundDim0
    End Function

    Protected Function IndexDim1(ByVal index As Integer) As Integer
        Return index - m_LowerBoundDim1
    End Function

    Protected Function IndexDim2(ByVal index As Integer) As Integer
        Return index - m_LowerBoundDim2
    End Function

    Protected Function IndexDim3(ByVal index As Integer) As Integer
        Return index - m_LowerBoundDim3
    End Function

    Protected Function IndexDim4(ByVal index As Integer) As Integer
        Return index - m_LowerBoundDim4
    End Function

    ''' <summary>Number of dimensions in the array.</summary>
    Public ReadOnly Property Rank() As Integer
        Get
            Return m_Array.Rank
        End Get
    End Property

    ''' <summary>Return number of elements in array.</summary>
    ''' <remarks>
    ''' Array.Length does not exist in vis, but it is safe to extend it for native
    ''' </remarks>
    Public ReadOnly Property Length() As Integer
        Get
            ' The total includes the spare capacity of dimension 0. One dimension with 10
            ' items in 16 slots reports 16 here, while TrueLength reports 10.
            Return m_Array.Length
        End Get
    End Property

    ''' <summary>Length of the array allocated in each dimension specified by index</summary>
    ''' <remarks>
    ''' Array.GetLength(index) in native code is problematic.
    ''' </remarks>
    Public ReadOnly Property Length(ByVal index As Integer) As Integer
        Get
            ' For dimension 0 this is the capacity, not the item count.
            Return m_Array.GetLength(index)
        End Get
    End Property

    Public ReadOnly Property Lengths() As Integer()
        Get
            Dim l(Rank - 1) As Integer
            Dim i As Integer

            For i = 0 To Rank - 1
                ' Lengths are native lengths, so entry 0 is the capacity.
                l(i) = m_Array.GetLength(i)
            Next
            Return l
        End Get
    End Property

    ''' <summary>We miss this in native code in many places!</summary>
    ''' <remarks>
    ''' In VB.NET the following is not allowed because the identifiers differ
    ''' only in the case format.  This prevents compiler from casting to CLS standards.
    ''' So TrueLength() becomes TrueLength(dimension).
    '''    Public ReadOnly Property TrueLength() As Integer
    ''' </remarks>
    Public ReadOnly Property TrueLength(ByVal dimension As Integer) As Integer
        Get
            ' Returns the length of the specified dimension.  This is found
            ' by subtracting the lower bound from the upper bound and adding
            ' 1 (to account for zero).

            Return Me.UpperBound(dimension) - Me.LowerBound(dimension) + 1
        End Get
    End Property

    ''' <summary>Function to avoid complexity on the compiler</summary>
    ''' <remarks>
    ''' We have an overload for LowerBound and UpperBound methods, unfortunately
    ''' you can't do that in VB.Net because the identifiers differ only in the case format.
    ''' </remarks>
    Public ReadOnly Property TrueLength() As Integer
        Get
            Dim idx As Integer
            Dim myTrueLength As Integer
            myTrueLength = 1
            For idx = 0 To Rank - 1
                ' TrueLength is the product of the logical counts. For dimension 0 bounded 1
                ' to 10 and dimension 1 of length 4, it gives 40, even when Length reports 64.
                myTrueLength *= Count(idx)
            Next
            Return myTrueLength
        End Get
    End Property

    ''' <summary>Returns the number of elements in the specified dimension</summary>
    ''' <remarks>
    ''' There were issues pointing at the difference between native arrays and
    ''' Sabertooth arrays.  Therefore, the 'hook' between Sabertooth and native arrays must
    ''' remain as native arrays (note it can be accessed via NativeArray proerty) and everything else
    ''' should adhere to the Sabertooth style (Lower bounds can be set in the native array, for
    ''' instance).  The compiler must ONLY access the array from the base class (i.e. NEVER
    ''' the extended array class) to maintain a central point of control.
    ''' 
    ''' Note the base classes are not intended to ever change thus limitations must be
    ''' modeled in the native code (the legacy code).  However, the compiler doesn't have this
    ''' same restriction.
    ''' </remarks>
    Public ReadOnly Property Count(ByVal index As Integer) As Integer
        Get
            If index = 0 Then
                ' Dimension 0 is counted from the stored bounds because its native length
                ' includes spare capacity.
                Return m_TrueUpperBoundDim0 - m_LowerBoundDim0 + 1
            End If

            ' Other dimensions carry no spare capacity, so their native length is their count.
            Return m_Array.GetLength(index)
        End Get
    End Property

    Public ReadOnly Property LowerBound(ByVal index As Integer) As Integer
        Get
            If index = 0 Then
                Return m_LowerBoundDim0
            ElseIf index = 1 Then
                Return m_LowerBoundDim1
            ElseIf index = 2 Then
                Return m_LowerBoundDim2
            ElseIf index = 3 Then
                Return m_LowerBoundDim3
            ElseIf index = 4 Then
                Return m_LowerBoundDim4
            Else
                Throw New ArgumentException("Only 1,2,3,4 & 5 dimensional arrays currently supported.")
            End If
        End Get

    End Property

    Public ReadOnly Property LowerBound() As Integer()
        Get
            Dim l(Rank - 1) As Integer
            Dim i As Integer
            For i = 0 To Rank - 1
                ' This reads the native array's lower bounds, which are 0 for arrays built by
                ' these constructors. The Sal lower bounds come from LowerBound(index).
                l(i) = m_Array.GetLowerBound(i)
            Next
            Return l
        End Get
    End Property

    Public Property UpperBound(ByVal index As Integer) As Integer
        Get
            Dim myUpperBound As Integer

            If index = 0 Then
                myUpperBound = m_TrueUpperBoundDim0
            ElseIf index = 1 Then
                myUpperBound = m_Array.GetUpperBound(index) + m_LowerBoundDim1
            ElseIf index = 2 Then
                myUpperBound = m_Array.GetUpperBound(index) + m_LowerBoundDim2
            ElseIf index = 3 Then
                myUpperBound = m_Array.GetUpperBound(index) + m_LowerBoundDim3
            ElseIf index = 4 Then
                myUpperBound = m_Array.GetUpperBound(index) + m_LowerBoundDim4
            Else
            End If
            ' An index above 4 falls through and returns 0 rather than throwing.
            Return myUpperBound
        End Get

        Set(ByVal value As Integer)
            Dim newBound As Integer

            ' The new bound is turned into a native zero-based index. With lower bound 1,
            ' upper bound 10 and capacity 16, setting 20 gives newBound 19. Since 19 >= 16,
            ' AddCapacity(20) grows the native length to 32, and native slots 10 to 19 are
            ' initialized. Setting 5 instead gives newBound 4 and clears native slots 5 to 9.
            newBound = IndexDim0(value)
            If index = 0 Then
                ' If the array is dynamic and the lower bound(s) are 0 then allow the auto resize.
                ' If assign upper bound higher than current size and there is space make the assignment.
                ' If the array cannot accomodate an increase in size it will increase its capacity.
                ' NOTE!!! In real upgrade you will want to propgate changes to static var array back to
                ' system var array.
                If value > m_TrueUpperBoundDim0 Then
                    ' When lowering bounds to less than 0, need to reset the old old upper bounds
                    ' to the lower bound...
                    If newBound >= Me.Length(0) Then
                        AddCapacity(newBound + 1)
                    End If

                    ' This runs after AddCapacity so that an override writes into the grown
                    ' array. Both arguments are native indexes, not Sal indexes.
                    InitializeElements(IndexDim0(m_TrueUpperBoundDim0) + 1, newBound)

                ElseIf value < m_TrueUpperBoundDim0 Then
                    ' If assigning the upper bound to something less than what it was before
                    ' update the upper bounds then clear the elements that are no longer in the array.
                    Clear(newBound + 1, IndexDim0(m_TrueUpperBoundDim0))
                End If

                ' The stored bound changes last, because both branches above use
                ' IndexDim0(m_TrueUpperBoundDim0) to locate the old end.
                m_TrueUpperBoundDim0 = value
            Else
                ' Other dimensions are resized by length, not by bound. With lower bound 1 on
                ' that dimension, a new upper bound of 5 means length 5.
                SetUpperBoundMultiDim(value + 1 - Me.LowerBound(index), index)
            End If
        End Set

    End Property

    Protected Overridable Function DetermineNewCapacity(ByVal NewMinSize As Integer) As Integer
        ' The result is never below DEFAULT_CAPACITY, so even an empty array allocates 16
        ' native slots in dimension 0.
        Return DetermineNewCapacity(NewMinSize, DEFAULT_CAPACITY)
    End Function

    Protected Overridable Function DetermineNewCapacity(ByVal NewMinSize As Integer, ByVal CurrentCapacity As Integer) As Integer
        Dim CurrentAttemptSize As Integer
        CurrentAttemptSize = CurrentCapacity
        If CurrentAttemptSize = 0 Then
            CurrentAttemptSize = 1
        End If

        ' DetermineNewCapacity keeps doubling until NewMinSize fits. Example: NewMinSize 20
        ' with capacity 16 gives 32, and NewMinSize 0 or below returns the starting capacity
        ' unchanged. The zero guard above matters because doubling 0 stays 0, so the loop
        ' would never end for any positive NewMinSize.
        While CurrentAttemptSize < NewMinSize
            CurrentAttemptSize *= 2
        End While

        Return CurrentAttemptSize
    End Function

    Protected Overridable Function AddCapacity(ByVal newMinSize As Integer) As Boolean

        Dim newUpperBound As Integer
        Dim oldLen As Integer
        Dim oldDimen As Array
        Dim lengths() As Integer
        Dim success As Boolean = True

        ' If the array is dynamic and the lower bound(s) are 0 then allow the auto resize.
        ' If assign upper bound higher than current size and there is space make the assignment.
        ' If the array cannot accomodate an increase in size it will increase its capacity.
        ' NOTE!!! In real upgrade you will want to propagate changes to static var array back to
        ' system var array.
        newUpperBound = DetermineNewCapacity(newMinSize, Me.Length(0) * 2)
        ' The search starts from twice the current dimension-0 length, so capacity at least
        ' doubles on each growth. With length 16 and newMinSize 20 the new length is 32; with
        ' newMinSize 70 it is 128 (32, 64, 128). Only dimension 0 changes in lengths; the
        ' other dimensions keep their sizes.
        oldLen = Me.Length
        oldDimen = m_Array
        lengths = Me.Lengths
        lengths(0) = newUpperBound

        Try
            m_Array = Array.CreateInstance(m_Type, lengths)
            ' Array.Copy treats a multidimensional array as one flat row-major block in which
            ' the first index varies slowest. Growing only dimension 0 therefore adds whole
            ' rows at the end, and this flat copy of oldLen elements leaves every element at
            ' the same indices. That is why spare capacity is only ever kept in dimension 0;
            ' growing any other dimension needs the element-by-element copy in
            ' SetUpperBoundMultiDim.
            Array.Copy(oldDimen, m_Array, oldLen)
        Catch e1 As System.RankException
            SalTrace.WriteLine("SalBaseArray", "AddCapacity", "RankException occured: " & e1.Message, TraceLevel.Error)
            success = False
        Catch e2 As System.ArrayTypeMismatchException
            SalTrace.WriteLine("SalBaseArray", "AddCapacity", "ArrayTypeMismatchException occured: " & e2.Message, TraceLevel.Error)
            success = False
        Catch e3 As System.InvalidCastException
            SalTrace.WriteLine("SalBaseArray", "AddCapacity", "InvalidCastException occured: " & e3.Message, TraceLevel.Error)
            success = False
        Catch e4 As System.ArgumentException
            SalTrace.WriteLine("SalBaseArray", "AddCapacity", "ArgumentException occured: " & e4.Message, TraceLevel.Error)
            success = False
        Catch ex As Exception
            SalTrace.WriteLine("SalBaseArray", "AddCapacity", "Exception Occurred: " & ex.Message, TraceLevel.Error)
            success = False
        End Try

        Return success
    End Function

    Protected Overridable Function SetUpperBoundMultiDim(ByVal newSize As Integer, ByVal dimen As Integer) As Boolean

        Dim oldLen As Integer
        Dim oldDimen As Array
        Dim lengths() As Integer
        Dim oldSize As Integer
        Try
            oldLen = Me.Length
            oldDimen = m_Array
            lengths = Me.Lengths
            oldSize = lengths(dimen)
            lengths(dimen) = newSize

            ' The new array differs from the old one only in dimension dimen. All elements are
            ' copied by hand because a flat copy would misplace them once a non-first
            ' dimension changes.
            m_Array = Array.CreateInstance(m_Type, lengths)

            Dim j, k, endBound As Integer

            ' endBound is the last index of the resized dimension that exists in both arrays.
            ' Growing from length 4 to 6 copies indices 0 to 3, and shrinking to 2 copies 0 to
            ' 1.
            If newSize > oldSize Then
                endBound = oldSize - 1
            Else
                endBound = newSize - 1
            End If

            ' NOT CALCULATED BOUNDS!!! may have to use case select.
            ' WARNING, for multi array resizing we use this method (I think this was a short term 
            ' solution but it will do as we have no immediate need to resolve).
            ' The two most important things to do here are to encapsulate this (dont allow direct
            ' accessing of array with array handle, only through the array object).  Then you can
            ' create one or more classes than extend the native array and provide additional functionality.
            ' The native array provides the following problems for our case (the first few were nto
            ' problems until we got into multi dimensional arrays.
            '   1.  In the cases of multi arrays you have to recreate and copy data.  It is not as incremantal
            '       as with one dimension arrays.  Thus, this classes resolve that issue.
            '   2.  You can't reset the upper bound.
            '   3.  You can't set lower bound (shared code with #1 in one dimension arrays).

            ' Finally, I am concerned that there may be a bug in native arrays where we set the value leaving
            ' it at the desired lower bound (design) but not by exactly the same indexes (where data hasn't
            ' been copied. i.e. myArray.SetValue0 0 if data was lost going from 5 to 0 but the array's address
            ' still starts at index 1.

            Select Case Rank
                Case 2

                    ' For rank 2 only dimension 1 can be resized here, since dimension 0 goes
                    ' through the capacity path.
                    For j = 0 To Me.Lengths(0) - 1
                        For k = 0 To endBound
                            Select Case m_Type.Name
                                Case "String"
                                    CType(m_Array, String(,))(j, k) = CType(oldDimen, String(,))(j, k)
                                Case "Decimal"
                                    CType(m_Array, Decimal(,))(j, k) = CType(oldDimen, Decimal(,))(j, k)
                                Case "SalDecimal"
                                    CType(m_Array, SalDecimal(,))(j, k) = CType(oldDimen, SalDecimal(,))(j, k)
                                Case "Int64"
                                    CType(m_Array, Int64(,))(j, k) = CType(oldDimen, Int64(,))(j, k)
                                Case "SalLong"
                                    CType(m_Array, SalLong(,))(j, k) = CType(oldDimen, SalLong(,))(j, k)
                                Case "Int32"
                                    CType(m_Array, Int32(,))(j, k) = CType(oldDimen, Int32(,))(j, k)
                                Case "Boolean"
                                    CType(m_Array, Boolean(,))(j, k) = CType(oldDimen, Boolean(,))(j, k)
                                Case "SalDate"
                                    CType(m_Array, SalDate(,))(j, k) = CType(oldDimen, SalDate(,))(j, k)
                                Case "Object"
                                    CType(m_Array, Object(,))(j, k) = CType(oldDimen, Object(,))(j, k)
                                ' Element types not listed, such as byte arrays, are copied
                                ' through Array.GetValue and SetValue.
                                Case Else
                                    m_Array.SetValue(oldDimen.GetValue(j, k), j, k)
                            End Select
                        Next
                    Next

                Case 3

                    Dim l As Integer
                    Dim lastLengthIdx2, lastLengthIdx1, lastLengthIdx0 As Integer

                    ' Loop limits are read from the new array. Unchanged dimensions have the
                    ' same lengths in both arrays, and the resized dimension is limited to
                    ' endBound. Dimension 0 is walked over its full capacity, spare slots
                    ' included.
                    lastLengthIdx2 = Me.Lengths(0) - 1
                    lastLengthIdx1 = Me.Lengths(1) - 1
                    lastLengthIdx0 = Me.Lengths(2) - 1

                    Select Case dimen
                        Case 1
                            lastLengthIdx1 = endBound
                        Case 2
                            lastLengthIdx0 = endBound
                    End Select

                    For j = 0 To lastLengthIdx2
                        For k = 0 To lastLengthIdx1
                            For l = 0 To lastLengthIdx0
                                Select Case m_Type.Name
                                    Case "String"
                                        CType(m_Array, String(,,))(j, k, l) = CType(oldDimen, String(,,))(j, k, l)
                                    Case "Decimal"
                                        CType(m_Array, Decimal(,,))(j, k, l) = CType(oldDimen, Decimal(,,))(j, k, l)
                                    Case "SalDecimal"
                                        CType(m_Array, SalDecimal(,,))(j, k, l) = CType(oldDimen, SalDecimal(,,))(j, k, l)
                                    Case "Int64"
                                        CType(m_Array, Int64(,,))(j, k, l) = CType(oldDimen, Int64(,,))(j, k, l)
                                    Case "SalLong"
                                        CType(m_Array, SalLong(,,))(j, k, l) = CType(oldDimen, SalLong(,,))(j, k, l)
                                    Case "Int32"
                                        CType(m_Array, Int32(,,))(j, k, l) = CType(oldDimen, Int32(,,))(j, k, l)
                                    Case "Boolean"
                                        CType(m_Array, Boolean(,,))(j, k, l) = CType(oldDimen, Boolean(,,))(j, k, l)
                                    Case "SalDate"
                                        CType(m_Array, SalDate(,,))(j, k, l) = CType(oldDimen, SalDate(,,))(j, k, l)
                                    Case "Object"
                                        CType(m_Array, Object(,,))(j, k, l) = CType(oldDimen, Object(,,))(j, k, l)
                                    Case Else
                                        m_Array.SetValue(oldDimen.GetValue(j, k, l), j, k, l)
                                End Select
                            Next
                        Next
                    Next
                Case 4
                    Dim l, m As Integer
                    Dim lastLengthIdx3, lastLengthIdx2, lastLengthIdx1, lastLengthIdx0 As Integer

                    lastLengthIdx3 = Me.Lengths(0) - 1
                    lastLengthIdx2 = Me.Lengths(1) - 1
                    lastLengthIdx1 = Me.Lengths(2) - 1
                    lastLengthIdx0 = Me.Lengths(3) - 1

                    Select Case dimen
                        Case 1
                            lastLengthIdx2 = endBound
                        Case 2
                            lastLengthIdx1 = endBound
                        Case 3
                            lastLengthIdx0 = endBound
                    End Select

                    For j = 0 To lastLengthIdx3
                        For k = 0 To lastLengthIdx2
                            For l = 0 To lastLengthIdx1
                                For m = 0 To lastLengthIdx0
                                    Select Case m_Type.Name
                                        Case "String"
                                            CType(m_Array, String(,,,))(j, k, l, m) = CType(oldDimen, String(,,,))(j, k, l, m)
                                        Case "Decimal"
                                            CType(m_Array, Decimal(,,,))(j, k, l, m) = CType(oldDimen, Decimal(,,,))(j, k, l, m)
                                        Case "SalDecimal"
                                            CType(m_Array, SalDecimal(,,,))(j, k, l, m) = CType(oldDimen, SalDecimal(,,,))(j, k, l, m)
                                        Case "Int64"
                                            CType(m_Array, Int64(,,,))(j, k, l, m) = CType(oldDimen, Int64(,,,))(j, k, l, m)
                                        Case "SalLong"
                                            CType(m_Array, SalLong(,,,))(j, k, l, m) = CType(oldDimen, SalLong(,,,))(j, k, l, m)
                                        Case "Int32"
                                            CType(m_Array, Int32(,,,))(j, k, l, m) = CType(oldDimen, Int32(,,,))(j, k, l, m)
                                        Case "Boolean"
                                            CType(m_Array, Boolean(,,,))(j, k, l, m) = CType(oldDimen, Boolean(,,,))(j, k, l, m)
                                        Case "SalDate"
                                            CType(m_Array, SalDate(,,,))(j, k, l, m) = CType(oldDimen, SalDate(,,,))(j, k, l, m)
                                        Case "Object"
                                            CType(m_Array, Object(,,,))(j, k, l, m) = CType(oldDimen, Object(,,,))(j, k, l, m)
                                        Case Else
                                            m_Array.SetValue(oldDimen.GetValue(j, k, l, m), j, k, l, m)
                                    End Select
                                Next
                            Next
                        Next
                    Next
                Case 5
                    Dim l, m, n As Integer
                    Dim lastLengthIdx4, lastLengthIdx3, lastLengthIdx2, lastLengthIdx1, lastLengthIdx0 As Integer

                    lastLengthIdx4 = Me.Lengths(0) - 1
                    lastLengthIdx3 = Me.Lengths(1) - 1
                    lastLengthIdx2 = Me.Lengths(2) - 1
                    lastLengthIdx1 = Me.Lengths(3) - 1
                    lastLengthIdx0 = Me.Lengths(4) - 1

                    Select Case dimen
                        Case 1
                            lastLengthIdx3 = endBound
                        Case 2
                            lastLengthIdx2 = endBound
                        Case 3
                            lastLengthIdx1 = endBound
                        Case 4
                            lastLengthIdx0 = endBound
                    End Select

                    For j = 0 To lastLengthIdx4
                        For k = 0 To lastLengthIdx3
                            For l = 0 To lastLengthIdx2
                                For m = 0 To lastLengthIdx1
                                    For n = 0 To lastLengthIdx0
                                        Select Case m_Type.Name
                                            Case "String"
                                                CType(m_Array, String(,,,,))(j, k, l, m, n) = CType(oldDimen, String(,,,,))(j, k, l, m, n)
                                            Case "Decimal"
                                                CType(m_Array, Decimal(,,,,))(j, k, l, m, n) = CType(oldDimen, Decimal(,,,,))(j, k, l, m, n)
                                            Case "SalDecimal"
                                                CType(m_Array, SalDecimal(,,,,))(j, k, l, m, n) = CType(oldDimen, SalDecimal(,,,,))(j, k, l, m, n)
                                            Case "Int64"
                                                CType(m_Array, Int64(,,,,))(j, k, l, m, n) = CType(oldDimen, Int64(,,,,))(j, k, l, m, n)
                                            Case "SalLong"
                                                CType(m_Array, SalLong(,,,,))(j, k, l, m, n) = CType(oldDimen, SalLong(,,,,))(j, k, l, m, n)
                                            Case "Int32"
                                                CType(m_Array, Int32(,,,,))(j, k, l, m, n) = CType(oldDimen, Int32(,,,,))(j, k, l, m, n)
                                            Case "Boolean"
                                                CType(m_Array, Boolean(,,,,))(j, k, l, m, n) = CType(oldDimen, Boolean(,,,,))(j, k, l, m, n)
                                            Case "SalDate"
                                                CType(m_Array, SalDate(,,,,))(j, k, l, m, n) = CType(oldDimen, SalDate(,,,,))(j, k, l, m, n)
                                            Case "Object"
                                                CType(m_Array, Object(,,,,))(j, k, l, m, n) = CType(oldDimen, Object(,,,,))(j, k, l, m, n)
                                            Case Else
                                                m_Array.SetValue(oldDimen.GetValue(j, k, l, m, n), j, k, l, m, n)
                                        End Select
                                    Next
                                Next
                            Next
                        Next
                    Next
            End Select
            Return True
        Catch ex As Exception
            SalTrace.WriteLine("SalBaseArray", "SetUpperBoundMultiDim", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try

    End Function

    ''' <summary>Initialize new field values (used when resizing)</summary>
    ''' <param name="startInitAt">Starting array index</param>
    ''' <param name="endInitAt">Ending array index</param>
    Protected Overridable Sub InitializeElements(ByVal startInitAt As Integer, ByVal endInitAt As Integer)
        ' Do nothing.
    End Sub

    ''' <summary>Clear fields in array</summary>
    ''' <param name="startClearAt">Starting array index</param>
    ''' <param name="endClearAt">Ending array index</param>
    ''' <remarks>Since we have lost some fields we must clear them.</remarks>
    Protected Overridable Sub Clear(ByVal startClearAt As Integer, ByVal endClearAt As Integer)
        If Rank = 1 Then
            ' The end index is clamped to the native length. With 16 native slots, clearing 10
            ' to 19 clears slots 10 to 15. Arrays of rank above 1 are left as they are.
            If startClearAt < m_Array.Length Then
                ' Elements before index will already have values
                Array.Clear(m_Array, startClearAt, _
                    Math.Min(m_Array.Length - startClearAt, endClearAt - startClearAt + 1))
            End If
        Else
        End If
    End Sub

    ''' <summary>Allocate the array with no elements allocated</summary>
    Private Sub Reinit()
        Dim max1, max2 As Integer
        Dim lengths() As Integer

        ' Lower bounds, element type and the lengths of the other dimensions are kept. The
        ' upper bound falls to one below the lower bound, so Count is 0 and IsEmpty is True.
        m_TrueUpperBoundDim0 = m_LowerBoundDim0 - 1

        If Rank = 1 Then
            m_Array = Array.CreateInstance(ArrayType, DetermineNewCapacity(0))
        ElseIf Rank = 2 Then
            max1 = m_Array.GetUpperBound(1)
            m_Array = Array.CreateInstance(ArrayType, DetermineNewCapacity(0), max1 + 1)
        ElseIf Rank = 3 Then
            max2 = m_Array.GetUpperBound(2)
            max1 = m_Array.GetUpperBound(1)
            m_Array = Array.CreateInstance(ArrayType, DetermineNewCapacity(0), max1 + 1, max2 + 1)
        Else
            ' Multi dimensional arrays don't take kindly to resetting one dimension.
            lengths = Me.Lengths
            lengths(0) = DetermineNewCapacity(0)
            m_Array = Array.CreateInstance(ArrayType, lengths)
        End If
    End Sub

    Public Overrides Function ToString() As String
        Dim sb As StringBuilder = New StringBuilder("Array ")
        Dim arrayRank As Integer = m_Array.Rank
        Dim index As Integer
        Dim lastIdx As Integer

        sb.Append(m_Type.Name)
        lastIdx = arrayRank - 1
        For index = 0 To lastIdx
            ' The output shows logical bounds, not capacity. Example: "Array String[1:10]" for
            ' a String array with bounds 1 to 10.
            sb.Append("["c).Append(Me.LowerBound(index)).Append(":"c).Append(Me.UpperBound(index)).Append("]"c)
        Next
        Return sb.ToString()
    End Function

#End Region

#Region "IList, ICollection, IEnumerable"

    Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
        ' Positional edits go through VisArrayInsertItem and VisArrayDeleteItem instead.
        Throw New NotSupportedException("SalListArray does not support Insert() method.")
    End Sub

    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.IList.IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable Function Add(ByVal value As Object) As Integer Implements System.Collections.IList.Add

    End Function

    Public Sub Clear() Implements System.Collections.IList.Clear
        ' Clear empties the array through Reinit, keeping the element type and lower bounds.
        Reinit()
    End Sub

    Public Function Contains(ByVal value As Object) As Boolean Implements System.Collections.IList.Contains

    End Function

    Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        Dim idx, endBound As Integer
        endBound = array.Length - 1
        ' Exactly target.Length elements are read, starting at native position 0. A target
        ' longer than the native array makes GetValue throw.
        For idx = 0 To endBound
            array.SetValue(m_Array.GetValue(idx), idx)
        Next

    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            ' Count is the logical count of dimension 0 only, not the product over all
            ' dimensions.
            Return Count(0)
        End Get
    End Property

    Public Function GetValue(ByVal index1 As Integer) As Object
        ' index1 is a zero-based native position, not an index offset by the lower bound.
        Return CObj(m_Array.GetValue(index1))
    End Function

    Public Function GetValue2(ByVal index1 As Integer, ByVal index2 As Integer) As Object
        Return m_Array.GetValue(index1, index2)
    End Function

    Public Function GetValue3(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As Object
        Return m_Array.GetValue(index1, index2, index3)
    End Function

    Public Function GetValue4(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As Object
        Dim obj As Object

        obj = m_Array.GetValue(New Integer() {index1, index2, index3, index4})
        Return obj
    End Function

    Public Sub SetValue(ByVal value As Object, ByVal index1 As Integer)
        m_Array.SetValue(value, index1)
    End Sub

    Public Sub SetValue2(ByVal value As Object, ByVal index1 As Integer, ByVal index2 As Integer)
        m_Array.SetValue(value, index1, index2)
    End Sub

    Public Sub SetValue3(ByVal value As Object, ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer)
        m_Array.SetValue(value, index1, index2, index3)
    End Sub

    Public Sub SetValue4(ByVal value As Object, ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer)
        m_Array.SetValue(value, New Integer() {index1, index2, index3, index4})
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' The enumerator walks the whole native array, spare capacity slots and every
        ' dimension included.
        Return m_Array.GetEnumerator()
    End Function

    Public Function IndexOf(ByVal value As Object) As Integer Implements System.Collections.IList.IndexOf
        ' IndexOf returns a native position, and it can match a default-valued spare slot
        ' beyond the upper bound. Array.IndexOf throws RankException for arrays of rank above
        ' 1.
        Return Array.IndexOf(m_Array, value)
    End Function

    Private Property Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
        Get
            ' As in GetValue, index is a native zero-based position.
            Return m_Array.GetValue(index)
        End Get

        Set(ByVal Value As Object)

        End Set
    End Property

    Public Sub Remove(ByVal value As Object) Implements System.Collections.IList.Remove
        Throw New NotSupportedException("SalListArray does not support Remove() method.")
    End Sub

    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
        Throw New NotSupportedException("SalListArray does not support RemoveAt() method.")
    End Sub
#End Region

#Region "Sal interface methods"

    Public Function SetUpperBound(ByVal dimension As Long, ByVal newUpperBound As Long) As Boolean
        Try
            ' These checks run before any change, so a rejected call leaves the array
            ' untouched.
            If dimension < 1 Or newUpperBound < -1 Then
                SalTrace.WriteLine("SalBaseArray", "SetUpperBound", "Dimension must be >= 1, UpperBound must be >= -1", TraceLevel.Warning)
                Return False
            ElseIf (dimension > 5) Then
                SalTrace.WriteLine("SalBaseArray", "SetUpperBound", "Only five dimension arrays are supported in the current version of Sabertooth.", TraceLevel.Warning)
                Return False
            End If

            ' If the array is dynamic and the lower bound(s) are 0 then allow the auto resize.
            If newUpperBound <> SalBaseArray.AC_Dynamic Then
                ' AC_Dynamic never reaches this point and leaves the bounds unchanged while
                ' still returning True. A value of -1 empties the whole array through Reinit,
                ' whichever dimension was named.
                If newUpperBound = -1 Then
                    Reinit()
                Else
                    ' The dimension argument is 1-based. CInt throws OverflowException for a
                    ' bound beyond the Integer range, and the Catch below turns that into
                    ' False.
                    UpperBound(CInt(dimension) - 1) = CInt(newUpperBound)
                End If
            End If
            Return True
        Catch e As Exception
            SalTrace.WriteLine("SalBaseArray", "SetUpperBound", "Exception Occurred: " & e.Message, TraceLevel.Error)
            Return False
        End Try

    End Function

    Public Function SetArrayBounds(ByVal lowerb As Long, ByVal upperb As Long) As Boolean
        Try
            ' Only the upper bound of dimension 0 can change here. The lower bound passed in
            ' must equal the current one, so for an array with lower bound 1,
            ' SetArrayBounds(1, 20) is the same as SetUpperBound(1, 20).
            If lowerb <> LowerBound(0) Then
                SalTrace.WriteLine("SalBaseArray", "SetArrayBounds", "Sabertooth does not currrently support setting lowerbound dynamically.", TraceLevel.Warning)
                Return False
            End If
            Return SetUpperBound(1, upperb)
        Catch e As Exception
            SalTrace.WriteLine("SalBaseArray", "SetArrayBounds", "Exception Occurred: " & e.Message, TraceLevel.Error)
            Return False
        End Try

    End Function

    Public ReadOnly Property IsEmpty() As Boolean
        Get
            ' With lower bound 0 and upper bound -1 this is True. With lower 1 and upper 1 it
            ' is False (one item).
            Return m_LowerBoundDim0 > m_TrueUpperBoundDim0
        End Get

    End Property

    Public Function GetLowerBound(ByVal dimension As Long, ByRef lBound As SalDecimal) As Boolean
        Try
            Dim myRetLng As Boolean
            Dim myval As SalLong

            ' The SalLong overload does the lookup, and this one only converts in and out.
            myval = lBound.ToSalLong()
            myRetLng = GetLowerBound(dimension, myval)
            lBound = myval.ToSalDecimal()

            Return myRetLng
        Catch e As Exception
            SalTrace.WriteLine("SalBaseArray", "GetLowerBound", "Exception Occurred: " & e.Message, TraceLevel.Error)
            Return False
        End Try

    End Function

    Public Function GetUpperBound(ByVal dimension As Long, ByRef uBound As SalDecimal) As Boolean
        Dim retVal As Boolean

        Dim myval As SalLong

        ' These calls sit outside the Try, so their exceptions reach the caller. A failure in
        ' the conversion back is traced, and the function then returns False.
        myval = uBound.ToSalLong()
        retVal = GetUpperBound(dimension, myval)

        Try
            uBound = myval.ToSalDecimal()
            Return retVal
        Catch e As Exception
            SalTrace.WriteLine("SalBaseArray", "GetUpperBound", "Exception Occurred: " & e.Message, TraceLevel.Error)
        End Try

    End Function

    Public Function QueryArrayBounds(ByRef lBound As SalDecimal, ByRef uBound As SalDecimal) As Long
        Dim myValL As SalLong
        Dim myValU As SalLong
        Dim myRetLng As Long

        ' The conversions in sit outside the Try. A failure inside is traced, and the function
        ' returns 0.
        myValL = lBound.ToSalLong()
        myValU = uBound.ToSalLong()
        Try
            myRetLng = Me.QueryArrayBounds(myValL, myValU)
            lBound = myValL.ToSalDecimal()
            uBound = myValU.ToSalDecimal()
            Return myRetLng
        Catch e As Exception
            SalTrace.WriteLine("SalBaseArray", "QueryArrayBounds", "Exception Occurred: " & e.Message, TraceLevel.Error)
        End Try

    End Function

    Public Function QueryArrayBounds(ByRef lBound As SalDecimal, ByRef uBound As SalLong) As Long
        Dim myValL As SalLong
        Dim myRetLng As Long

        myValL = lBound.ToSalLong()
        Try
            myRetLng = Me.QueryArrayBounds(myValL, uBound)
            lBound = myValL.ToSalDecimal()

            Return myRetLng
        Catch e As Exception
            SalTrace.WriteLine("SalBaseArray", "QueryArrayBounds", "Exception Occurred: " & e.Message, TraceLevel.Error)
        End Try

    End Function

    Public Function QueryArrayBounds(ByRef lBound As SalLong, ByRef uBound As SalDecimal) As Long
        Dim myValU As SalLong
        Dim myRetLng As Long

        myValU = uBound.ToSalLong()
        Try
            myRetLng = Me.QueryArrayBounds(lBound, myValU)
            uBound = myValU.ToSalDecimal()

            Return myRetLng
        Catch e As Exception
            SalTrace.WriteLine("SalBaseArray", "QueryArrayBounds", "Exception Occurred: " & e.Message, TraceLevel.Error)
        End Try

    End Function

    Public Function VisArrayAppend(ByVal CopyTo As SalBaseArray, ByVal ArrayType As Long) As Long

        Try
            Dim appendCount As Integer
            Dim baseCount As Integer
            Dim combinedArray As Array

            If (Me.Rank > 1) Then
                SalTrace.WriteLine("SalBaseArray", "VisArrayAppend", _
                    "Function does not work for multi-dimensional arrays.", _
                    TraceLevel.Warning)

                Return -1
            ElseIf (Not (CopyTo.m_Type Is Me.m_Type) Or CopyTo.Rank <> Me.Rank) Then
                SalTrace.WriteLine("SalBaseArray", "VisArrayAppend", _
                    "Both arrays must be the same type and same number of dimensions.", _
                    TraceLevel.Warning)

                ' A type or rank mismatch leaves both arrays unchanged and returns the sum of
                ' their lengths. The multi-dimension and exception paths return -1.
                Return Me.TrueLength + CopyTo.TrueLength
            End If

            ' IndexDim0 of upper bound + 1 gives the item count. With lower bound 1 and upper
            ' bound 4 it gives 4.
            baseCount = CopyTo.IndexDim0(CopyTo.UpperBound(0) + 1)
            appendCount = Me.IndexDim0(Me.UpperBound(0) + 1)

            ' Both counts are logical counts, not native lengths. Example: CopyTo holds 3
            ' items (lower 0, upper 2) and this array holds 2. The new native array has length
            ' 6, CopyTo's upper bound becomes 4, and the result is 5.
            combinedArray = Array.CreateInstance(Me.m_Type, baseCount + appendCount + 1)
            Array.Copy(CopyTo.m_Array, 0, combinedArray, 0, baseCount)
            Array.Copy(Me.m_Array, 0, combinedArray, baseCount, appendCount)

            CopyTo.m_Array = combinedArray
            ' CopyTo.m_Array is replaced before the bound is raised. Because the new native
            ' length is the combined count plus one, the setter never calls AddCapacity here.
            ' The setter does call InitializeElements over the appended range, and those slots
            ' already hold the appended items when it runs.
            CopyTo.UpperBound(0) = CopyTo.UpperBound(0) + appendCount

            Return CopyTo.TrueLength

        Catch e As Exception
            SalTrace.WriteLine("SalBaseArray", "VisArrayAppend", "Exception Occurred: " & e.Message, TraceLevel.Error)

            Return -1
        End Try
    End Function

    Public Function VisArrayCopy(ByVal CopyTo As SalBaseArray, ByVal ArrayType As Long) As Long

        Try
            If (Me.Rank > 1) Then
                SalTrace.WriteLine("SalBaseArray", "VisArrayCopy", _
                    "Function does not work for multi-dimensional arrays.", _
                    TraceLevel.Warning)

                Return -1
            ElseIf (Not (CopyTo.m_Type Is Me.m_Type) Or CopyTo.Rank <> Me.Rank) Then
                SalTrace.WriteLine("SalBaseArray", "VisArrayCopy", _
                    "Both arrays must be the same type and same number of dimensions.", _
                    TraceLevel.Warning)

                Return -1
            End If

            ' Array.Clone is a shallow copy: reference-type elements are shared between the
            ' two arrays afterwards. The target also takes over the source's spare capacity
            ' and all lower bounds.
            CopyTo.m_Array = CType(m_Array.Clone, Array)
            CopyTo.m_LowerBoundDim0 = Me.m_LowerBoundDim0
            CopyTo.m_LowerBoundDim1 = Me.m_LowerBoundDim1
            CopyTo.m_LowerBoundDim2 = Me.m_LowerBoundDim2
            CopyTo.m_LowerBoundDim3 = Me.m_LowerBoundDim3
            CopyTo.m_LowerBoundDim4 = Me.m_LowerBoundDim4
            CopyTo.m_TrueUpperBoundDim0 = Me.m_TrueUpperBoundDim0

            Return CopyTo.TrueLength
        Catch e As Exception
            SalTrace.WriteLine("SalBaseArray", "VisArrayCopy", "Exception Occurred: " & e.Message, TraceLevel.Error)

            Return -1
        End Try
    End Function

    Public Function VisArrayDeleteItem(ByVal ArrayIndex As Long, _
                            ByVal ArrayType As Long) As Long
        Dim index As Integer

        Try
            If (Me.Rank > 1) Then
                SalTrace.WriteLine("SalBaseArray", "VisArrayDeleteItem", _
                    "Function does not work for multi-dimensional arrays.", _
                    TraceLevel.Warning)

                Return -1
            ElseIf (ArrayIndex > Me.UpperBound(0) Or ArrayIndex < Me.LowerBound(0)) Then
                SalTrace.WriteLine("SalBaseArray", "VisArrayDeleteItem", _
                    "Index is outside of array bounds", _
                    TraceLevel.Warning)

                'Return the run-time error SAL has.
                Return -87
            End If
            index = Me.IndexDim0(CInt(ArrayIndex))

            If (index >= 0) Then
                ' The whole native length is shifted left by one, so the old slot of the last
                ' item still holds a value afterwards. Lowering the bound next clears that
                ' slot through Clear. Lowering the bound first would clear the last item
                ' before it was moved down.
                Array.Copy(m_Array, index + 1, m_Array, index, m_Array.Length - index - 1)
            End If
            Me.UpperBound(0) = Me.UpperBound(0) - 1

            ' The result is the new item count of dimension 0.
            Return Me.Count(0)

        Catch e As Exception
            SalTrace.WriteLine("SalBaseArray", "VisArrayDeleteItem", _
                "Exception Occurred: " & e.Message, TraceLevel.Error)

            Return -1
        End Try
    End Function

    Public Function VisArrayInsertItem(ByVal ArrayIndex As Long, _
                            ByVal ArraySalType As Long) As Long
        Dim CopyTo As System.Array

        Dim index As Integer

        Try
            If (Me.Rank > 1) Then
                SalTrace.WriteLine("SalBaseArray", "VisArrayInsertItem", _
                    "Function does not work for multi-dimensional arrays.", _
                    TraceLevel.Warning)

                Return -1
            ElseIf Not (ArrayIndex <= Me.UpperBound(0) AndAlso ArrayIndex >= Me.LowerBound(0)) Then
                SalTrace.WriteLine("SalBaseArray", "VisArrayInsertItem", _
                    "Index is outside of array bounds", _
                    TraceLevel.Warning)

                'Return the run-time error SAL has.
                Return -87
            End If

            ' Increment the array upper bound
            Me.UpperBound(0) = Me.UpperBound(0) + 1
            index = Me.IndexDim0(CInt(ArrayIndex))

            ' The bound was raised before the copy, so any capacity growth and the
            ' InitializeElements call happened on the old array. The new native array is one
            ' slot longer than that array. Example: lower bound 0, items a, b, c, capacity 16,
            ' insert at 1. The bound becomes 3 and the new array has length 17. a is copied to
            ' slot 0, and b, c are copied to slots 2 and 3, which leaves slot 1 empty.
            CopyTo = Array.CreateInstance(m_Type, m_Array.GetUpperBound(0) + 2)
            Array.Copy(m_Array, 0, CopyTo, 0, index)
            ' After the raise, UpperBound(0) - ArrayIndex is the number of old items from
            ' ArrayIndex to the old upper bound. In the example that is 3 - 1 = 2 items.
            Array.Copy(m_Array, index, CopyTo, index + 1, Me.UpperBound(0) - CInt(ArrayIndex))
            m_Array = CopyTo

            ' Set default value to that index
            If (ArrayType Is GetType(SalDecimal)) Then
                If (TypeOf Me Is SalNumericArray(Of SalDecimal)) Then
                    CType(Me, SalNumericArray(Of SalDecimal))(CInt(ArrayIndex)) = SalDecimal.Null
                Else
                    CType(Me, SalDecimalArray)(CInt(ArrayIndex)) = SalDecimal.Null
                End If
            ElseIf (ArrayType Is GetType(SalLong)) Then
                If (TypeOf Me Is SalNumericArray(Of SalLong)) Then
                    CType(Me, SalNumericArray(Of SalLong))(CInt(ArrayIndex)) = SalLong.Null
                Else
                    CType(Me, SalLongArray)(CInt(ArrayIndex)) = SalLong.Null
                End If
            End If

            ' The result is the new item count, one more than before the call.
            Return Me.Count(0)

        Catch e As Exception
            SalTrace.WriteLine("SalBaseArray", "VisArrayInsertItem", _
                "Exception Occurred: " & e.Message, TraceLevel.Error)

            Return -1
        End Try
    End Function

    Public Overridable Function VisArrayFillNumber(ByVal newVal As SalDecimal, ByVal count As Long) As Boolean

    End Function

#End Region

End Class
