' Wraps SalArray with numeric operations for arrays of up to five dimensions whose element type is
' Long, Decimal, Boolean, SalLong or SalDecimal. Each accessor turns the caller's indexes into
' storage positions with the inherited IndexDim0 to IndexDim4 helpers and reads m_Array. It then
' picks a conversion by matching the element type's short name as a string at run time. Sum,
' Average and the min/max family are built on GetValue and GetValue1, VisArrayFindNumber is built
' on Equals, and the fill methods may raise UpperBound(0) before writing. Most methods catch their
' own exceptions, log them through SalTrace and return a neutral value such as zero, False or -1
' instead of throwing.
Imports System.ComponentModel

''' <summary>
''' The element type is unconstrained, so any type compiles, but only the type names listed in the
''' Select Case blocks get numeric behaviour. Any other type reaches the Case Else branches, which
''' log through SalTrace and return a default, or, in SetNull and the fill methods, write nothing.
''' </summary>
Public Class SalNumericArray(Of elementType)
    Inherits SalArray(Of elementType)

    ''' <summary>
    ''' Creates a one-dimensional array of length 0; ToSalArray starts from this and grows the
    ''' result one element at a time through Add.
    ''' </summary>
    Public Sub New()
        MyBase.New(0)
    End Sub

    ''' <summary>
    ''' This and the overloads below pass their arguments unchanged to the matching SalArray
    ''' constructor. They differ only in the number of dimensions, whether each dimension is given
    ''' as a length or as a Bounds, and whether a default element value is supplied.
    ''' </summary>
    Public Sub New(ByVal length1 As Integer)
        MyBase.New(length1)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal defaultValue As elementType)
        MyBase.New(length1, defaultValue)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds)
        MyBase.New(bounds0)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal defaultValue As elementType)
        MyBase.New(bounds0, defaultValue)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer)
        MyBase.New(length1, length2)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer, ByVal defaultValue As elementType)
        MyBase.New(length1, length2, defaultValue)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds)
        MyBase.New(bounds0, bounds1)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds, ByVal defaultValue As elementType)
        MyBase.New(bounds0, bounds1, defaultValue)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer, ByVal length3 As Integer)
        MyBase.New(length1, length2, length3)
    End Sub

    Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer, ByVal length3 As Integer, ByVal defaultValue As elementType)
        MyBase.New(length1, length2, length3, defaultValue)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds, ByVal bounds2 As Bounds)
        MyBase.New(bounds0, bounds1, bounds2)
    End Sub

    Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds, ByVal bounds2 As Bounds, ByVal defaultValue As elementType)
        MyBase.New(bounds0, bounds1, bounds2, defaultValue)
    End Sub

    ''' <summary>
    ''' The array forms hand the per-dimension lengths or Bounds to the base constructor as a single
    ''' array instead of as separate parameters.
    ''' </summary>
    Public Sub New(ByVal lengths() As Integer)
        MyBase.New(lengths)
    End Sub

    Public Sub New(ByVal lengths() As Integer, ByVal defaultValue As elementType)
        MyBase.New(lengths, defaultValue)
    End Sub

    Public Sub New(ByVal allbounds() As Bounds)
        MyBase.New(allbounds)
    End Sub

    Public Sub New(ByVal allbounds() As Bounds, ByVal defaultValue As elementType)
        MyBase.New(allbounds, defaultValue)
    End Sub

    ''' <summary>
    '''  Public "workaround" for assignment from a System.Array
    ''' </summary>
    Public Shared Function ToSalArray(ByVal arr As Array) As SalNumericArray(Of elementType)

        ' Builds a new one-dimensional result rather than wrapping arr. For Each visits a
        ' multidimensional System.Array in row-major order, with the last index changing fastest,
        ' so a source of any rank is flattened. Example: a 2x2 source holding 1,2 in its first row
        ' and 3,4 in its second gives a four-element result 1,2,3,4.
        Dim outArray As New SalNumericArray(Of elementType)()
        Dim firstElement As Object

        ' There is no Try block here, so a Nothing source, or a conversion that throws, propagates
        ' to the caller.
        For Each firstElement In arr
            ' Each element goes through the inherited ConvertObjectToElementType before Add writes
            ' it one past the current true upper bound, so the source's enumeration order is kept.
            outArray.Add(ConvertObjectToElementType(firstElement))
        Next

        ' An empty source returns the zero-length array created above.
        ToSalArray = outArray

    End Function

    ''' <summary>
    '''  Returns the value in the array at the given index, as a decimal regardless of the datatype of the array.
    ''' </summary>
    Public Function GetValue(ByVal index0 As Integer) As Decimal
        ' Reads the element at index0 of a one-dimensional array as a Decimal. Boolean maps True
        ' to 1 and False to 0. An unknown element type, and any exception such as an out-of-range
        ' index or a failed cast, yields 0 after a SalTrace entry, so a caller cannot tell a
        ' stored zero from a failure.
        Try
            Dim myTypeName As String
            ' The name comes from the type parameter, not from the stored value, so every element
            ' is converted the same way. It is the short CLR name: GetType(Long).Name is "Int64",
            ' and any type called SalDecimal matches "SalDecimal" whatever its namespace.
            myTypeName = GetType(elementType).Name

            Select Case myTypeName
                Case "Int64", "Decimal"
                    ' Int64 and Decimal elements both go through CType to Decimal; every 64-bit
                    ' integer fits in a Decimal, so a Long converts exactly.
                    Return CType(m_Array(IndexDim0(index0)), Decimal)
                Case "SalDecimal"
                    Dim sd As SalDecimal = CType(m_Array(IndexDim0(index0)), SalDecimal)
                    ' Only the Value is returned, so a null SalDecimal loses its null state here;
                    ' GetValue1 returns the SalDecimal itself when that state matters.
                    Return sd.Value
                Case "SalLong"
                    Dim sl As SalLong = CType(m_Array(IndexDim0(index0)), SalLong)
                    Return sl.Value
                Case "Boolean"
                    Dim b As Boolean = CType(m_Array(IndexDim0(index0)), Boolean)
                    If b = True Then
                        Return Decimal.One
                    Else
                        Return Decimal.Zero
                    End If
                Case Else
                    ' An unknown element type is logged at Warning level and read as zero, so Sum
                    ' and the rank 2 to 5 min/max helpers treat such elements as zeros.
                    SalTrace.WriteLine("SalNumericArray", "GetValue", "Unexpected Type encountered.", TraceLevel.Warning)
                    Return Decimal.Zero
            End Select

        Catch ex As Exception
            ' Failures are logged at Error level with the exception message only.
            SalTrace.WriteLine("SalNumericArray", "GetValue", ex.Message, TraceLevel.Error)
            Return Decimal.Zero
        End Try

    End Function

    ''' <summary>
    ''' Single-dimension read that returns a SalDecimal instead of a Decimal, so a null SalDecimal
    ''' element stays null for callers such as MaxMin1. The two failure paths differ: an unknown
    ''' element type returns SalDecimal.Null, while a caught exception returns a zero SalDecimal.
    ''' </summary>
    Public Function GetValue1(ByVal index0 As Integer) As SalDecimal
        Try
            Dim myTypeName As String
            myTypeName = GetType(elementType).Name

            Select Case myTypeName
                Case "Int64", "Decimal"
                    Dim d As Decimal = CType(m_Array(IndexDim0(index0)), Decimal)
                    ' Int64 elements also pass through Decimal here, so a stored Long 7 comes back
                    ' as SalDecimal 7.
                    Return New SalDecimal(d)
                Case "SalDecimal"
                    Dim sd As SalDecimal = CType(m_Array(IndexDim0(index0)), SalDecimal)
                    ' The stored SalDecimal is returned as read, including its null state.
                    Return sd
                Case "SalLong"
                    Dim sl As SalLong = CType(m_Array(IndexDim0(index0)), SalLong)
                    ' SalLong elements convert through their own ToSalDecimal, which decides how a
                    ' null SalLong is carried over.
                    Return sl.ToSalDecimal()
                Case "Boolean"
                    Dim b As Boolean = CType(m_Array(IndexDim0(index0)), Boolean)
                    If b = True Then
                        Return New SalDecimal(Decimal.One)
                    Else
                        Return New SalDecimal(Decimal.Zero)
                    End If
                Case Else
                    SalTrace.WriteLine("SalNumericArray", "GetValue1", "Unexpected Type encountered.", TraceLevel.Warning)
                    Return SalDecimal.Null
            End Select

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "GetValue1", ex.Message, TraceLevel.Error)
            ' The CType from Decimal.Zero relies on a conversion defined on SalDecimal; the result
            ' is zero, not Null as in the Case Else branch.
            Return CType(Decimal.Zero, SalDecimal)
        End Try

    End Function

    ''' <summary>
    '''  Returns the value in the array at the given index, as a decimal regardless of the datatype of the array.
    ''' </summary>
    Public Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer) As Decimal
        ' Two-dimensional counterpart of GetValue: the first index goes through IndexDim0 and the
        ' second through IndexDim1 before m_Array is read. Conversions and failure results match
        ' the one-index form, and Sum2 and MaxMin2 read every element through it.
        Try
            Dim myTypeName As String
            myTypeName = GetType(elementType).Name

            Select Case myTypeName
                Case "Int64", "Decimal"
                    Return CType(m_Array(IndexDim0(index0), IndexDim1(index1)), Decimal)
                Case "SalDecimal"
                    Dim sd As SalDecimal = CType(m_Array(IndexDim0(index0), IndexDim1(index1)), SalDecimal)
                    Return sd.Value
                Case "SalLong"
                    Dim sl As SalLong = CType(m_Array(IndexDim0(index0), IndexDim1(index1)), SalLong)
                    Return sl.Value
                Case "Boolean"
                    Dim b As Boolean = CType(m_Array(IndexDim0(index0), IndexDim1(index1)), Boolean)
                    If b = True Then
                        Return Decimal.One
                    Else
                        Return Decimal.Zero
                    End If
                Case Else
                    SalTrace.WriteLine("SalNumericArray", "GetValue", "Unexpected Type encountered.", TraceLevel.Warning)
                    Return Decimal.Zero
            End Select

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "GetValue", ex.Message, TraceLevel.Error)
            Return Decimal.Zero
        End Try

    End Function

    ''' <summary>
    '''  Returns the value in the array at the given index, as a decimal regardless of the datatype of the array.
    ''' </summary>
    Public Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer, ByVal index2 As Integer) As Decimal
        ' Three-index form used by Sum3 and MaxMin3. Each index passes through the helper for its
        ' own dimension, and a wrong rank or an out-of-range index ends in the Catch with a result
        ' of 0.
        Try
            Dim myTypeName As String
            myTypeName = GetType(elementType).Name

            Select Case myTypeName
                Case "Int64", "Decimal"
                    Return CType(m_Array(IndexDim0(index0), IndexDim1(index1), IndexDim2(index2)), Decimal)
                Case "SalDecimal"
                    Dim sd As SalDecimal = CType(m_Array(IndexDim0(index0), IndexDim1(index1), IndexDim2(index2)), SalDecimal)
                    Return sd.Value
                Case "SalLong"
                    Dim sl As SalLong = CType(m_Array(IndexDim0(index0), IndexDim1(index1), IndexDim2(index2)), SalLong)
                    Return sl.Value
                Case "Boolean"
                    Dim b As Boolean = CType(m_Array(IndexDim0(index0), IndexDim1(index1), IndexDim2(index2)), Boolean)
                    If b = True Then
                        Return Decimal.One
                    Else
                        Return Decimal.Zero
                    End If
                Case Else
                    SalTrace.WriteLine("SalNumericArray", "GetValue", "Unexpected Type encountered.", TraceLevel.Warning)
                    Return Decimal.Zero
            End Select

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "GetValue", ex.Message, TraceLevel.Error)
            Return Decimal.Zero
        End Try

    End Function

    ''' <summary>
    '''  Returns the value in the array at the given index, as a decimal regardless of the datatype of the array.
    ''' </summary>
    Public Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As Decimal
        ' Four-index form used by Sum4 and MaxMin4, with IndexDim3 for the fourth index. The
        ' conversion rules and the zero-on-failure result are the same as in the one-index form.
        Try
            Dim myTypeName As String
            myTypeName = GetType(elementType).Name

            Select Case myTypeName
                Case "Int64", "Decimal"
                    Return CType(m_Array(IndexDim0(index0), IndexDim1(index1), IndexDim2(index2), IndexDim3(index3)), Decimal)
                Case "SalDecimal"
                    Dim sd As SalDecimal = CType(m_Array(IndexDim0(index0), IndexDim1(index1), IndexDim2(index2), IndexDim3(index3)), SalDecimal)
                    Return sd.Value
                Case "SalLong"
                    Dim sl As SalLong = CType(m_Array(IndexDim0(index0), IndexDim1(index1), IndexDim2(index2), IndexDim3(index3)), SalLong)
                    Return sl.Value
                Case "Boolean"
                    Dim b As Boolean = CType(m_Array(IndexDim0(index0), IndexDim1(index1), IndexDim2(index2), IndexDim3(index3)), Boolean)
                    If b = True Then
                        Return Decimal.One
                    Else
                        Return Decimal.Zero
                    End If
                Case Else
                    SalTrace.WriteLine("SalNumericArray", "GetValue", "Unexpected Type encountered.", TraceLevel.Warning)
                    Return Decimal.Zero
            End Select

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "GetValue", ex.Message, TraceLevel.Error)
            Return Decimal.Zero
        End Try

    End Function

    ''' <summary>
    '''  Returns the value in the array at the given index, as a decimal regardless of the datatype of the array.
    ''' </summary>
    Public Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As Decimal
        ' Five-index form, the highest rank handled, with IndexDim4 for the fifth index. Sum5 and
        ' MaxMin5 depend on it, and it keeps the conversion and failure rules of the one-index
        ' form.
        Try
            Dim myTypeName As String
            myTypeName = GetType(elementType).Name

            Select Case myTypeName
                Case "Int64", "Decimal"
                    Return CType(m_Array(IndexDim0(index0), IndexDim1(index1), IndexDim2(index2), IndexDim3(index3), IndexDim4(index4)), Decimal)
                Case "SalDecimal"
                    Dim sd As SalDecimal = CType(m_Array(IndexDim0(index0), IndexDim1(index1), IndexDim2(index2), IndexDim3(index3), IndexDim4(index4)), SalDecimal)
                    Return sd.Value
                Case "SalLong"
                    Dim sl As SalLong = CType(m_Array(IndexDim0(index0), IndexDim1(index1), IndexDim2(index2), IndexDim3(index3), IndexDim4(index4)), SalLong)
                    Return sl.Value
                Case "Boolean"
                    Dim b As Boolean = CType(m_Array(IndexDim0(index0), IndexDim1(index1), IndexDim2(index2), IndexDim3(index3), IndexDim4(index4)), Boolean)
                    If b = True Then
                        Return Decimal.One
                    Else
                        Return Decimal.Zero
                    End If
                Case Else
                    SalTrace.WriteLine("SalNumericArray", "GetValue", "Unexpected Type encountered.", TraceLevel.Warning)
                    Return Decimal.Zero
            End Select

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "GetValue", ex.Message, TraceLevel.Error)
            Return Decimal.Zero
        End Try

    End Function

    ''' <summary>
    '''  Returns -1 if num1 < num2, 0 if num1 = num2 and +1 if num1 > num2
    ''' </summary>
    Public Function Compare_To(ByVal num1Index1 As Integer, ByVal num2Index1 As Integer) As Integer
        ' Compares the elements at two positions of a one-dimensional array using the element
        ' type's own CompareTo, giving a negative, zero or positive result; for Boolean, False
        ' orders before True. On an unknown element type or a caught exception no Return runs, so
        ' the function yields Integer's default of 0.
        Try

            ' Get datatype of the value stored in the index element. 
            Dim myTypeName As String
            myTypeName = GetType(elementType).Name

            Select Case myTypeName
                Case "Int64", "Long"
                    ' CLng and CDec convert the Object read from m_Array according to its runtime
                    ' value, so both elements go through the same conversion before CompareTo.
                    Return CLng(m_Array(IndexDim0(num1Index1))).CompareTo(CLng(m_Array(IndexDim0(num2Index1))))
                Case "Decimal"
                    Return CDec(m_Array(IndexDim0(num1Index1))).CompareTo(CDec(m_Array(IndexDim0(num2Index1))))
                Case "SalLong"
                    Dim sl1 As SalLong = CType(m_Array(IndexDim0(num1Index1)), SalLong)
                    Dim sl2 As SalLong = CType(m_Array(IndexDim0(num2Index1)), SalLong)
                    ' SalLong and SalDecimal use their own CompareTo, which decides how null
                    ' elements order against other values.
                    Return sl1.CompareTo(sl2)
                Case "SalDecimal"
                    Dim sd1 As SalDecimal = CType(m_Array(IndexDim0(num1Index1)), SalDecimal)
                    Dim sd2 As SalDecimal = CType(m_Array(IndexDim0(num2Index1)), SalDecimal)
                    Return sd1.CompareTo(sd2)
                Case "Boolean"
                    Dim b1 As Boolean = CBool(m_Array(IndexDim0(num1Index1)))
                    Dim b2 As Boolean = CBool(m_Array(IndexDim0(num2Index1)))
                    Return b1.CompareTo(b2)
                Case Else
                    SalTrace.WriteLine("SalNumericArray", "Compare_To", "Unexpected Type encountered.", TraceLevel.Warning)
            End Select

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "Compare_To", ex.Message, TraceLevel.Error)
        End Try

    End Function

    ''' <summary>
    '''  Returns -1 if num1 < num2, 0 if num1 = num2 and +1 if num1 > num2
    ''' </summary>
    Public Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer) As Integer
        ' Two-dimensional form. The first pair of arguments locates the first element and the
        ' second pair locates the second, so all of one element's indexes come before the other's,
        ' not interleaved by dimension. Each index goes through the helper for its own dimension.
        Try

            ' Get datatype of the value stored in the index element. 
            Dim myTypeName As String
            myTypeName = GetType(elementType).Name

            Select Case myTypeName
                Case "Int64", "Long"
                    Return CLng(m_Array(IndexDim0(num1Index1), IndexDim1(num1Index2))).CompareTo(CLng(m_Array(IndexDim0(num2Index1), IndexDim1(num2Index2))))
                Case "Decimal"
                    Return CDec(m_Array(IndexDim0(num1Index1), IndexDim1(num1Index2))).CompareTo(CDec(m_Array(IndexDim0(num2Index1), IndexDim1(num2Index2))))
                Case "SalLong"
                    Dim sl1 As SalLong = CType(m_Array(IndexDim0(num1Index1), IndexDim1(num1Index2)), SalLong)
                    Dim sl2 As SalLong = CType(m_Array(IndexDim0(num2Index1), IndexDim1(num2Index2)), SalLong)
                    Return sl1.CompareTo(sl2)
                Case "SalDecimal"
                    Dim sd1 As SalDecimal = CType(m_Array(IndexDim0(num1Index1), IndexDim1(num1Index2)), SalDecimal)
                    Dim sd2 As SalDecimal = CType(m_Array(IndexDim0(num2Index1), IndexDim1(num2Index2)), SalDecimal)
                    Return sd1.CompareTo(sd2)
                Case "Boolean"
                    Dim b1 As Boolean = CBool(m_Array(IndexDim0(num1Index1), IndexDim1(num1Index2)))
                    Dim b2 As Boolean = CBool(m_Array(IndexDim0(num2Index1), IndexDim1(num2Index2)))
                    Return b1.CompareTo(b2)
                Case Else
                    SalTrace.WriteLine("SalNumericArray", "Compare_To", "Unexpected Type encountered.", TraceLevel.Warning)
            End Select

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "Compare_To", ex.Message, TraceLevel.Error)
        End Try

    End Function

    ''' <summary>
    '''  Returns -1 if num1 < num2, 0 if num1 = num2 and +1 if num1 > num2
    ''' </summary>
    Public Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, _
                               ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer) As Integer
        Try

            ' The parameters are ByVal, so replacing them with storage positions leaves the
            ' caller's variables untouched; from here on they hold storage positions, not the
            ' caller's indexes.
            num1Index1 = IndexDim0(num1Index1)
            num1Index2 = IndexDim1(num1Index2)
            num1Index3 = IndexDim2(num1Index3)
            num2Index1 = IndexDim0(num2Index1)
            num2Index2 = IndexDim1(num2Index2)
            num2Index3 = IndexDim2(num2Index3)

            ' Get datatype of the value stored in the index element. 
            Dim myTypeName As String
            myTypeName = GetType(elementType).Name

            Select Case myTypeName
                Case "Int64", "Long"
                    Return CLng(m_Array(num1Index1, num1Index2, num1Index3)).CompareTo(CLng(m_Array(num2Index1, num2Index2, num2Index3)))
                Case "Decimal"
                    Return CDec(m_Array(num1Index1, num1Index2, num1Index3)).CompareTo(CDec(m_Array(num2Index1, num2Index2, num2Index3)))
                Case "SalLong"
                    Dim sl1 As SalLong = CType(m_Array(num1Index1, num1Index2, num1Index3), SalLong)
                    Dim sl2 As SalLong = CType(m_Array(num2Index1, num2Index2, num2Index3), SalLong)
                    Return sl1.CompareTo(sl2)
                Case "SalDecimal"
                    Dim sd1 As SalDecimal = CType(m_Array(num1Index1, num1Index2, num1Index3), SalDecimal)
                    Dim sd2 As SalDecimal = CType(m_Array(num2Index1, num2Index2, num2Index3), SalDecimal)
                    Return sd1.CompareTo(sd2)
                Case "Boolean"
                    Dim b1 As Boolean = CBool(m_Array(num1Index1, num1Index2, num1Index3))
                    Dim b2 As Boolean = CBool(m_Array(num2Index1, num2Index2, num2Index3))
                    Return b1.CompareTo(b2)
                Case Else
                    SalTrace.WriteLine("SalNumericArray", "Compare_To", "Unexpected Type encountered.", TraceLevel.Warning)
            End Select

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "Compare_To", ex.Message, TraceLevel.Error)
        End Try

    End Function

    ''' <summary>
    '''  Returns -1 if num1 < num2, 0 if num1 = num2 and +1 if num1 > num2
    ''' </summary>
    Public Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, ByVal num1Index4 As Integer, _
                               ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer, ByVal num2Index4 As Integer) As Integer
        ' Four indexes for the first element are followed by four for the second. All eight are
        ' converted before any read, so a bad index throws inside the Try and the method returns
        ' the default 0.
        Try

            num1Index1 = IndexDim0(num1Index1)
            num1Index2 = IndexDim1(num1Index2)
            num1Index3 = IndexDim2(num1Index3)
            num1Index4 = IndexDim3(num1Index4)
            num2Index1 = IndexDim0(num2Index1)
            num2Index2 = IndexDim1(num2Index2)
            num2Index3 = IndexDim2(num2Index3)
            num2Index4 = IndexDim3(num2Index4)

            ' Get datatype of the value stored in the index element. 
            Dim myTypeName As String
            myTypeName = GetType(elementType).Name

            Select Case myTypeName
                Case "Int64", "Long"
                    Return CLng(m_Array(num1Index1, num1Index2, num1Index3, num1Index4)).CompareTo(CLng(m_Array(num2Index1, num2Index2, num2Index3, num2Index4)))
                Case "Decimal"
                    Return CDec(m_Array(num1Index1, num1Index2, num1Index3, num1Index4)).CompareTo(CDec(m_Array(num2Index1, num2Index2, num2Index3, num2Index4)))
                Case "SalLong"
                    Dim sl1 As SalLong = CType(m_Array(num1Index1, num1Index2, num1Index3, num1Index4), SalLong)
                    Dim sl2 As SalLong = CType(m_Array(num2Index1, num2Index2, num2Index3, num2Index4), SalLong)
                    Return sl1.CompareTo(sl2)
                Case "SalDecimal"
                    Dim sd1 As SalDecimal = CType(m_Array(num1Index1, num1Index2, num1Index3, num1Index4), SalDecimal)
                    Dim sd2 As SalDecimal = CType(m_Array(num2Index1, num2Index2, num2Index3, num2Index4), SalDecimal)
                    Return sd1.CompareTo(sd2)
                Case "Boolean"
                    Dim b1 As Boolean = CBool(m_Array(num1Index1, num1Index2, num1Index3, num1Index4))
                    Dim b2 As Boolean = CBool(m_Array(num2Index1, num2Index2, num2Index3, num2Index4))
                    Return b1.CompareTo(b2)
                Case Else
                    SalTrace.WriteLine("SalNumericArray", "Compare_To", "Unexpected Type encountered.", TraceLevel.Warning)
            End Select

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "Compare_To", ex.Message, TraceLevel.Error)
        End Try

    End Function

    ''' <summary>
    '''  Returns -1 if num1 < num2, 0 if num1 = num2 and +1 if num1 > num2
    ''' </summary>
    Public Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, ByVal num1Index4 As Integer, ByVal num1Index5 As Integer, _
                               ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer, ByVal num2Index4 As Integer, ByVal num2Index5 As Integer) As Integer
        ' Ten arguments: the first five address the first element and the last five the second.
        ' The nth index of each element goes through the same IndexDim helper, so both elements
        ' are mapped with the same bounds.
        Try

            num1Index1 = IndexDim0(num1Index1)
            num1Index2 = IndexDim1(num1Index2)
            num1Index3 = IndexDim2(num1Index3)
            num1Index4 = IndexDim3(num1Index4)
            num1Index5 = IndexDim4(num1Index5)

            ' The second element's indexes are converted with the same helpers, in the same order,
            ' as the first element's.
            num2Index1 = IndexDim0(num2Index1)
            num2Index2 = IndexDim1(num2Index2)
            num2Index3 = IndexDim2(num2Index3)
            num2Index4 = IndexDim3(num2Index4)
            num2Index5 = IndexDim4(num2Index5)

            ' Get datatype of the value stored in the index element. 
            Dim myTypeName As String
            myTypeName = GetType(elementType).Name

            Select Case myTypeName
                Case "Int64", "Long"
                    Return CLng(m_Array(num1Index1, num1Index2, num1Index3, num1Index4, num1Index5)).CompareTo( _
                        CLng(m_Array(num2Index1, num2Index2, num2Index3, num2Index4, num2Index5)))
                Case "Decimal"
                    Return CDec(m_Array(num1Index1, num1Index2, num1Index3, num1Index4, num1Index5)).CompareTo( _
                        CDec(m_Array(num2Index1, num2Index2, num2Index3, num2Index4, num2Index5)))
                Case "SalLong"
                    Dim sl1 As SalLong = CType(m_Array(num1Index1, num1Index2, num1Index3, num1Index4, num1Index5), SalLong)
                    Dim sl2 As SalLong = CType(m_Array(num2Index1, num2Index2, num2Index3, num2Index4, num2Index5), SalLong)
                    Return sl1.CompareTo(sl2)
                Case "SalDecimal"
                    Dim sd1 As SalDecimal = CType(m_Array(num1Index1, num1Index2, num1Index3, num1Index4, num1Index5), SalDecimal)
                    Dim sd2 As SalDecimal = CType(m_Array(num2Index1, num2Index2, num2Index3, num2Index4, num2Index5), SalDecimal)
                    Return sd1.CompareTo(sd2)
                Case "Boolean"
                    Dim b1 As Boolean = CBool(m_Array(num1Index1, num1Index2, num1Index3, num1Index4, num1Index5))
                    Dim b2 As Boolean = CBool(m_Array(num2Index1, num2Index2, num2Index3, num2Index4, num2Index5))
                    Return b1.CompareTo(b2)
                Case Else
                    SalTrace.WriteLine("SalNumericArray", "Compare_To", "Unexpected Type encountered.", TraceLevel.Warning)
            End Select

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "Compare_To", ex.Message, TraceLevel.Error)
        End Try

    End Function

    ''' <summary>
    '''  Returns true if the value indexed at the given location is NULL
    ''' </summary>
    Public Function IsNull(ByVal index As Integer) As Boolean

        ' Reports whether one element is null. An index beyond m_TrueUpperBoundDim0 answers False
        ' without reading storage. Long, Decimal and Boolean elements always answer False because
        ' those types have no null state. An unknown type or a caught exception leaves the
        ' function at Boolean's default, False.
        Try
            ' The comparison uses the index as the caller passed it, before IndexDim0 is applied.
            If index > m_TrueUpperBoundDim0 Then Return False

            Select Case GetType(elementType).Name
                Case "Int64", "Long", "Decimal", "Boolean"
                    Return False
                Case "SalLong"
                    Dim sl As SalLong = CType(m_Array(IndexDim0(index)), SalLong)
                    Return sl.IsNull
                Case "SalDecimal"
                    Dim sd As SalDecimal = CType(m_Array(IndexDim0(index)), SalDecimal)
                    Return sd.IsNull
                Case Else
                    SalTrace.WriteLine("SalNumericArray", "IsNull", _
                        "Unexpected Type encountered.", TraceLevel.Error)
            End Select

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "IsNull", ex.Message, TraceLevel.Error)
        End Try

    End Function

    ''' <summary>
    '''  Returns true if the value indexed at the given location is NULL
    ''' </summary>
    Public Function IsNull(ByVal index1 As Integer, ByVal index2 As Integer) As Boolean

        Try
            ' Only the first index is tested against m_TrueUpperBoundDim0. The other indexes are
            ' left to their helpers and the array access, where an out-of-range value lands in the
            ' Catch and gives False.
            If index1 > m_TrueUpperBoundDim0 Then Return False

            ' The indexes are converted only after the bound check, so that check sees the
            ' caller's value.
            index1 = IndexDim0(index1)
            index2 = IndexDim1(index2)

            Select Case GetType(elementType).Name
                Case "Int64", "Long", "Decimal", "Boolean"
                    Return False
                Case "SalLong"
                    Dim sl As SalLong = CType(m_Array(index1, index2), SalLong)
                    Return sl.IsNull
                Case "SalDecimal"
                    Dim sd As SalDecimal = CType(m_Array(index1, index2), SalDecimal)
                    Return sd.IsNull
                Case Else
                    SalTrace.WriteLine("SalNumericArray", "IsNull", _
                        "Unexpected Type encountered.", TraceLevel.Error)
            End Select

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "IsNull", ex.Message, TraceLevel.Error)
        End Try

    End Function

    ''' <summary>
    '''  Returns true if the value indexed at the given location is NULL
    ''' </summary>
    Public Function IsNull(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As Boolean

        ' Three-index form with the same rules: an early False past the first dimension's true
        ' upper bound, False for types without a null state, and False after any caught exception.
        Try
            If index1 > m_TrueUpperBoundDim0 Then Return False

            index1 = IndexDim0(index1)
            index2 = IndexDim1(index2)
            index3 = IndexDim2(index3)

            Select Case GetType(elementType).Name
                Case "Int64", "Long", "Decimal", "Boolean"
                    Return False
                Case "SalLong"
                    Dim sl As SalLong = CType(m_Array(index1, index2, index3), SalLong)
                    Return sl.IsNull
                Case "SalDecimal"
                    Dim sd As SalDecimal = CType(m_Array(index1, index2, index3), SalDecimal)
                    Return sd.IsNull
                Case Else
                    SalTrace.WriteLine("SalNumericArray", "IsNull", _
                        "Unexpected Type encountered.", TraceLevel.Error)
            End Select

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "IsNull", ex.Message, TraceLevel.Error)
        End Try

    End Function

    ''' <summary>
    '''  Returns true if the value indexed at the given location is NULL
    ''' </summary>
    Public Function IsNull(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As Boolean

        ' Four-index form: only index1 is tested against m_TrueUpperBoundDim0, and every index is
        ' then converted by its own dimension's helper before the read.
        Try
            If index1 > m_TrueUpperBoundDim0 Then Return False

            index1 = IndexDim0(index1)
            index2 = IndexDim1(index2)
            index3 = IndexDim2(index3)
            index4 = IndexDim3(index4)

            Select Case GetType(elementType).Name
                Case "Int64", "Long", "Decimal", "Boolean"
                    Return False
                Case "SalLong"
                    Dim sl As SalLong = CType(m_Array(index1, index2, index3, index4), SalLong)
                    Return sl.IsNull
                Case "SalDecimal"
                    Dim sd As SalDecimal = CType(m_Array(index1, index2, index3, index4), SalDecimal)
                    Return sd.IsNull
                Case Else
                    SalTrace.WriteLine("SalNumericArray", "IsNull", _
                        "Unexpected Type encountered.", TraceLevel.Error)
            End Select

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "IsNull", ex.Message, TraceLevel.Error)
        End Try

    End Function

    ''' <summary>
    '''  Returns true if the value indexed at the given location is NULL
    ''' </summary>
    Public Function IsNull(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer, ByVal index5 As Integer) As Boolean

        ' Five-index form: same early bound test on index1, and the same default of False when the
        ' element type is unknown or the access throws.
        Try
            If index1 > m_TrueUpperBoundDim0 Then Return False

            index1 = IndexDim0(index1)
            index2 = IndexDim1(index2)
            index3 = IndexDim2(index3)
            index4 = IndexDim3(index4)
            index5 = IndexDim4(index5)

            Select Case GetType(elementType).Name
                Case "Int64", "Long", "Decimal", "Boolean"
                    Return False
                Case "SalLong"
                    Dim sl As SalLong = CType(m_Array(index1, index2, index3, index4, index5), SalLong)
                    Return sl.IsNull
                Case "SalDecimal"
                    Dim sd As SalDecimal = CType(m_Array(index1, index2, index3, index4, index5), SalDecimal)
                    Return sd.IsNull
                Case Else
                    SalTrace.WriteLine("SalNumericArray", "IsNull", _
                        "Unexpected Type encountered.", TraceLevel.Error)
            End Select

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "IsNull", ex.Message, TraceLevel.Error)
        End Try

    End Function

    ''' <summary>
    '''  Sets the value indexed at the given location to NULL
    ''' </summary>
    Public Sub SetNull(ByVal index As Integer)
        ' Marks one element null. When index lies beyond m_TrueUpperBoundDim0, UpperBound(0) is
        ' raised first so the slot exists. Only SalLong and SalDecimal elements change; for any
        ' other element type the bound may still grow, but no value is written and nothing is
        ' logged.
        Try
            If index > m_TrueUpperBoundDim0 Then
                Me.UpperBound(0) = index
            End If

            Select Case GetType(elementType).Name
                Case "SalLong"
                    ' m_Array is cast to a typed SalLong array so that SetNull runs on the array
                    ' slot itself. If SalLong is a structure, calling SetNull on a value read out
                    ' of m_Array would change only a copy.
                    CType(m_Array, SalLong())(IndexDim0(index)).SetNull()
                Case "SalDecimal"
                    CType(m_Array, SalDecimal())(IndexDim0(index)).SetNull()
            End Select

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "SetNull", ex.Message, TraceLevel.Error)
        End Try

    End Sub

    ''' <summary>
    '''  Sets the value indexed at the given location to NULL
    ''' </summary>
    Public Sub SetNull(ByVal index1 As Integer, ByVal index2 As Integer)
        Try
            ' Only the first dimension is ever grown; index2 must already be in range, or the
            ' access throws and the failure is only logged.
            If index1 > m_TrueUpperBoundDim0 Then
                Me.UpperBound(0) = index1
            End If

            Select Case GetType(elementType).Name
                Case "SalLong"
                    ' The cast must match the array's real rank, SalLong(,) for two dimensions;
                    ' any other rank makes CType throw InvalidCastException, which the Catch logs.
                    CType(m_Array, SalLong(,))(IndexDim0(index1), IndexDim1(index2)).SetNull()
                Case "SalDecimal"
                    CType(m_Array, SalDecimal(,))(IndexDim0(index1), IndexDim1(index2)).SetNull()
            End Select

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "SetNull", ex.Message, TraceLevel.Error)
        End Try

    End Sub

    ''' <summary>
    '''  Sets the value indexed at the given location to NULL
    ''' </summary>
    Public Sub SetNull(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer)
        Try
            If index1 > m_TrueUpperBoundDim0 Then
                Me.UpperBound(0) = index1
            End If
            ' The conversion happens after the possible resize, so IndexDim0 works against the
            ' updated first dimension.
            index1 = IndexDim0(index1)
            index2 = IndexDim1(index2)
            index3 = IndexDim2(index3)

            Select Case GetType(elementType).Name
                Case "SalLong"
                    CType(m_Array, SalLong(,,))(index1, index2, index3).SetNull()
                Case "SalDecimal"
                    CType(m_Array, SalDecimal(,,))(index1, index2, index3).SetNull()
            End Select

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "SetNull", ex.Message, TraceLevel.Error)
        End Try

    End Sub

    ''' <summary>
    '''  Sets the value indexed at the given location to NULL
    ''' </summary>
    Public Sub SetNull(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer)
        Try
            ' Same order as the lower ranks: grow the first dimension if needed, convert all four
            ' indexes, then null the slot through an array cast to four dimensions.
            If index1 > m_TrueUpperBoundDim0 Then
                Me.UpperBound(0) = index1
            End If

            index1 = IndexDim0(index1)
            index2 = IndexDim1(index2)
            index3 = IndexDim2(index3)
            index4 = IndexDim3(index4)

            Select Case GetType(elementType).Name
                Case "SalLong"
                    CType(m_Array, SalLong(,,,))(index1, index2, index3, index4).SetNull()
                Case "SalDecimal"
                    CType(m_Array, SalDecimal(,,,))(index1, index2, index3, index4).SetNull()
            End Select

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "SetNull", ex.Message, TraceLevel.Error)
        End Try

    End Sub

    ''' <summary>
    '''  Sets the value indexed at the given location to NULL
    ''' </summary>
    Public Sub SetNull(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer, ByVal index5 As Integer)
        Try
            ' Five-index form; the first dimension may grow, and the other four indexes must
            ' already be inside their bounds.
            If index1 > m_TrueUpperBoundDim0 Then
                Me.UpperBound(0) = index1
            End If

            index1 = IndexDim0(index1)
            index2 = IndexDim1(index2)
            index3 = IndexDim2(index3)
            index4 = IndexDim3(index4)
            index5 = IndexDim4(index5)

            Select Case GetType(elementType).Name
                Case "SalLong"
                    CType(m_Array, SalLong(,,,,))(index1, index2, index3, index4, index5).SetNull()
                Case "SalDecimal"
                    CType(m_Array, SalDecimal(,,,,))(index1, index2, index3, index4, index5).SetNull()
            End Select

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "SetNull", ex.Message, TraceLevel.Error)
        End Try

    End Sub

    ''' <summary>
    '''  Added to target 4GL equal() function.  It is necessary to compare values stored
    '''  in arrays to other values (ie. when testing for the end of a structure data type).
    ''' </summary>
    Public Function Equals(ByVal num1Index1 As Integer, ByVal targetValue As SalDecimal) As Boolean
        ' Tests one element of a one-dimensional array against a SalDecimal, choosing the
        ' comparison by element type. This two-parameter Equals is an overload, not an override of
        ' Object.Equals. An unlisted element type, or any exception, leaves the function at its
        ' default of False, which VisArrayFindNumber reads as no match.
        Try
            num1Index1 = IndexDim0(num1Index1)

            Dim theTypeName As String = GetType(elementType).Name
            If theTypeName = "SalLong" Then
                Dim sl As SalLong = CType(m_Array(num1Index1), SalLong)
                ' SalLong and SalDecimal elements use SalNumber.Equals, which decides how null
                ' values compare.
                Return SalNumber.Equals(sl, targetValue)
            ElseIf theTypeName = "SalDecimal" Then
                Dim sd As SalDecimal = CType(m_Array(num1Index1), SalDecimal)
                Return SalNumber.Equals(sd, targetValue)
            ElseIf theTypeName = "Int64" OrElse theTypeName = "Long" Then
                Dim iVal As Long = CType(m_Array(num1Index1), Long)
                ' For Long elements the target is first turned into a SalLong and its Value
                ' compared, so the result depends on how ToSalLong handles a fractional target.
                Dim sl As SalLong = targetValue.ToSalLong()
                Return (iVal = sl.Value)
            ElseIf theTypeName = "Decimal" Then
                ' Decimal elements compare exactly against targetValue.Value; Decimal equality
                ' ignores trailing zeros, so a stored 2.50 equals a target of 2.5.
                Return CType(m_Array(num1Index1), Decimal) = CType(targetValue.Value, Decimal)
            ElseIf theTypeName = "Boolean" Then
                Dim bArr As Boolean = CType(m_Array(num1Index1), Boolean)
                ' Boolean matching treats the target as a truth value: a stored True equals any
                ' nonzero target such as 5, and a stored False equals only 0.
                If (bArr = True AndAlso targetValue.Value <> Decimal.Zero) OrElse _
                   (bArr = False AndAlso targetValue = Decimal.Zero) Then
                    Return True
                Else
                    Return False
                End If
            End If

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "Equals", ex.Message, TraceLevel.Error)
        End Try

    End Function

    ''' <summary>
    ''' 	Adds one val to the end of the array.  Only valid if array is one dimensional
    '''  and if compiled with dimension of AC_Dynamic.  Thus, should only be called from
    '''  the new function.  (See the Visual SAL function author's note in the help file)
    ''' </summary>
    Public Overloads Function Add(ByVal val As elementType) As Long
        ' Appends through the Item setter at one past m_TrueUpperBoundDim0. The returned value is
        ' read after that assignment, so it reports m_TrueUpperBoundDim0 as the setter left it;
        ' ToSalArray discards it.
        Me.Item(m_TrueUpperBoundDim0 + 1) = val
        Return m_TrueUpperBoundDim0
    End Function

    ''' <summary>
    ''' 	Returns the average of the values in the array.  Works with Decimal, Long or Integer
    '''  elementTypes.  Returned as a decimal regardless of the datatype of the array.
    ''' </summary>
    Public Function Average() As SalDecimal
        ' Divides Sum by TrueLength. Example: elements 1, 2 and 4 with TrueLength 3 give 7 / 3 =
        ' 2.3333333333333333333333333333 in Decimal. A TrueLength of 0 returns SalDecimal.Zero
        ' instead of dividing.
        Dim iCount As Integer = TrueLength
        If iCount = 0 Then Return SalDecimal.Zero

        ' Decimal division by 0 would throw DivideByZeroException, which the check above prevents;
        ' nothing here catches any other error.
        Return New SalDecimal(Sum() / iCount)
    End Function

    ''' <summary>
    ''' 	Returns the sum of the values in the array
    ''' </summary>
    Public Function Sum() As Decimal
        ' Picks a nested-loop adder by Rank; a Rank outside 1 to 5 matches no case and returns
        ' Decimal's default, 0. Every adder reads each element through GetValue, so Boolean True
        ' counts as 1, a null SalDecimal counts as its Value, and an unreadable element counts as
        ' 0.
        Select Case Rank
            Case 1
                Return Sum1()
            Case 2
                Return Sum2()
            Case 3
                Return Sum3()
            Case 4
                Return Sum4()
            Case 5
                Return Sum5()
        End Select
    End Function

    Private Function Sum1() As Decimal
        ' Walks LowerBound(0) to UpperBound(0) inclusive. Example: bounds 0 to 2 holding 1.5, 2
        ' and 3 give 6.5.
        Dim i As Integer, ttl As Decimal = 0
        For i = Me.LowerBound(0) To Me.UpperBound(0)
            ttl += GetValue(i)
        Next
        Return ttl
    End Function
    Private Function Sum2() As Decimal
        Dim i As Integer, j As Integer, ttl As Decimal = 0
        ' VB evaluates For limits each time a loop starts, so the inner bounds are read again for
        ' every outer index.
        For i = Me.LowerBound(0) To Me.UpperBound(0)
            For j = Me.LowerBound(1) To Me.UpperBound(1)
                ttl += GetValue(i, j)
            Next
        Next
        Return ttl
    End Function
    Private Function Sum3() As Decimal
        ' Three nested loops visit every index combination between each dimension's lower and
        ' upper bound, first dimension outermost.
        Dim i As Integer, j As Integer, k As Integer, ttl As Decimal = 0
        For i = Me.LowerBound(0) To Me.UpperBound(0)
            For j = Me.LowerBound(1) To Me.UpperBound(1)
                For k = Me.LowerBound(2) To Me.UpperBound(2)
                    ttl += GetValue(i, j, k)
                Next
            Next
        Next
        Return ttl
    End Function
    Private Function Sum4() As Decimal
        ' Four-dimensional adder; the number of GetValue calls is the product of the four
        ' dimension sizes.
        Dim i As Integer, j As Integer, k As Integer, l As Integer, ttl As Decimal = 0
        For i = Me.LowerBound(0) To Me.UpperBound(0)
            For j = Me.LowerBound(1) To Me.UpperBound(1)
                For k = Me.LowerBound(2) To Me.UpperBound(2)
                    For l = Me.LowerBound(3) To Me.UpperBound(3)
                        ttl += GetValue(i, j, k, l)
                    Next
                Next
            Next
        Next
        Return ttl
    End Function
    Private Function Sum5() As Decimal
        ' Five-dimensional adder with the same inclusive bounds in every dimension.
        Dim i As Integer, j As Integer, k As Integer, l As Integer, m As Integer, ttl As Decimal = 0
        For i = Me.LowerBound(0) To Me.UpperBound(0)
            For j = Me.LowerBound(1) To Me.UpperBound(1)
                For k = Me.LowerBound(2) To Me.UpperBound(2)
                    For l = Me.LowerBound(3) To Me.UpperBound(3)
                        For m = Me.LowerBound(4) To Me.UpperBound(4)
                            ttl += GetValue(i, j, k, l, m)
                        Next
                    Next
                Next
            Next
        Next
        Return ttl
    End Function

    ''' <summary>
    ''' 	Returns the largest value in the array.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Function Max() As Decimal
        ' Returns only the Decimal part of MaxMin's SalDecimal, so a null result surfaces as
        ' whatever Value holds for a null SalDecimal; Maximum keeps the null.
        Return MaxMin(1).Value
    End Function

    ''' <summary>
    ''' Returns MaxMin's SalDecimal unchanged, so a one-dimensional array with a null element gives
    ''' SalDecimal.Null.
    ''' </summary>
    Public Function Maximum() As SalDecimal
        Return MaxMin(1)
    End Function

    ''' <summary>
    ''' 	Returns the smallest value in the array.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Function Min() As Decimal
        ' Decimal form of the minimum, with the same loss of null state as Max.
        Return MaxMin(-1).Value
    End Function

    ''' <summary>
    ''' Returns MaxMin's SalDecimal unchanged, with the same null behaviour as Maximum.
    ''' </summary>
    Public Function Minimum() As SalDecimal
        Return MaxMin(-1)
    End Function

    ''' <summary>
    ''' 	Calculates the max if minusOneIfMin is "+1" and the min if it is "-1"
    ''' </summary>
    Private Function MaxMin(ByVal minusOneIfMin As Integer) As SalDecimal
        ' Dispatches by Rank like Sum. The rank-1 helper returns SalDecimal and can report Null.
        ' The helpers for ranks 2 to 5 work on plain Decimals from GetValue and have no null to
        ' report. A Rank outside 1 to 5 returns the default SalDecimal.
        Select Case Rank
            Case 1
                Return MaxMin1(minusOneIfMin)
            Case 2
                Return MaxMin2(minusOneIfMin)
            Case 3
                Return MaxMin3(minusOneIfMin)
            Case 4
                Return MaxMin4(minusOneIfMin)
            Case 5
                Return MaxMin5(minusOneIfMin)
        End Select
    End Function

    Private Function MaxMin1(ByVal minusOneIfMin As Integer) As SalDecimal
        ' Starts from the element at the lower bound and keeps the winner in ret. With
        ' minusOneIfMin = 1, ret 3 against value 5 gives 1 * 3.CompareTo(5) = -1 < 0, so ret
        ' becomes 5; with -1 the product is +1 and 3 is kept. One loop therefore serves both
        ' maximum and minimum, and ties give 0 and keep the earlier element.
        Dim ret As SalDecimal = GetValue1(Me.LowerBound(0)), i As Integer, value As SalDecimal
        ' If LowerBound(0) exceeds UpperBound(0) the loop never runs, and the result is whatever
        ' GetValue1 returned for LowerBound(0).
        For i = Me.LowerBound(0) To Me.UpperBound(0)
            value = GetValue1(i)
            ' A null element ends the maximum or the minimum at once with Null.
            If value.IsNull Then Return SalDecimal.Null
            If minusOneIfMin * ret.Value.CompareTo(value.Value) < 0 Then
                ret = New SalDecimal(value.Value)
            End If
        Next
        Return ret
    End Function

    Private Function MaxMin2(ByVal minusOneIfMin As Integer) As Decimal
        ' Same sign rule as MaxMin1 over two dimensions, but on Decimals from GetValue, so null
        ' elements are not detected and take part through their Value.
        Dim ret As Decimal = GetValue(Me.LowerBound(0), Me.LowerBound(1)), i As Integer, j As Integer, value As Decimal
        For i = Me.LowerBound(0) To Me.UpperBound(0)
            For j = Me.LowerBound(1) To Me.UpperBound(1)
                value = GetValue(i, j)
                If minusOneIfMin * ret.CompareTo(value) < 0 Then
                    ret = value
                End If
            Next
        Next
        Return ret
    End Function

    Private Function MaxMin3(ByVal minusOneIfMin As Integer) As Decimal
        ' Three-dimensional scan seeded from the element at every dimension's lower bound.
        Dim ret As Decimal = GetValue(Me.LowerBound(0), Me.LowerBound(1), Me.LowerBound(2)), i As Integer, j As Integer, k As Integer, value As Decimal
        For i = Me.LowerBound(0) To Me.UpperBound(0)
            For j = Me.LowerBound(1) To Me.UpperBound(1)
                For k = Me.LowerBound(2) To Me.UpperBound(2)
                    value = GetValue(i, j, k)
                    If minusOneIfMin * ret.CompareTo(value) < 0 Then
                        ret = value
                    End If
                Next
            Next
        Next
        Return ret
    End Function

    Private Function MaxMin4(ByVal minusOneIfMin As Integer) As Decimal
        ' Four-dimensional scan with the same seed, sign test and tie rule.
        Dim ret As Decimal = GetValue(Me.LowerBound(0), Me.LowerBound(1), Me.LowerBound(2), Me.LowerBound(3)), _
            i As Integer, j As Integer, k As Integer, l As Integer, value As Decimal
        For i = Me.LowerBound(0) To Me.UpperBound(0)
            For j = Me.LowerBound(1) To Me.UpperBound(1)
                For k = Me.LowerBound(2) To Me.UpperBound(2)
                    For l = Me.LowerBound(3) To Me.UpperBound(3)
                        value = GetValue(i, j, k, l)
                        If minusOneIfMin * ret.CompareTo(value) < 0 Then
                            ret = value
                        End If
                    Next
                Next
            Next
        Next
        Return ret
    End Function

    Private Function MaxMin5(ByVal minusOneIfMin As Integer) As Decimal
        ' Five-dimensional scan; each candidate comes from GetValue, so an unreadable element
        ' takes part as 0.
        Dim ret As Decimal = GetValue(Me.LowerBound(0), Me.LowerBound(1), Me.LowerBound(2), Me.LowerBound(3), Me.LowerBound(4)), _
           i As Integer, j As Integer, k As Integer, l As Integer, m As Integer, value As Decimal
        For i = Me.LowerBound(0) To Me.UpperBound(0)
            For j = Me.LowerBound(1) To Me.UpperBound(1)
                For k = Me.LowerBound(2) To Me.UpperBound(2)
                    For l = Me.LowerBound(3) To Me.UpperBound(3)
                        For m = Me.LowerBound(4) To Me.UpperBound(4)
                            value = GetValue(i, j, k, l, m)
                            If minusOneIfMin * ret.CompareTo(value) < 0 Then
                                ret = value
                            End If
                        Next
                    Next
                Next
            Next
        Next
        Return ret
    End Function

    ''' <summary>
    '''  Searches the numeric [unidimensional] array for the findVal provided to the
    '''  function and returns the index of the first value encountered before returning
    '''  the index to the caller.  If the item is not found, *-1 is returned.*
    ''' </summary>
    Public Function VisArrayFindNumber(ByVal findVal As SalDecimal) As Long
        ' Linear search of a one-dimensional array for the first element that Equals reports equal
        ' to findVal. It returns the caller-side index held by the loop variable, not a storage
        ' position. Example: bounds 1 to 3 holding 4, 7, 7 with findVal 7 return 2.
        Dim i As Integer

        Try

            ' Only valid if array is one dimensional
            If Rank > 1 Then
                Return -1
            End If

            For i = Me.LowerBound(0) To Me.UpperBound(0)
                ' Equals catches its own errors and returns False, so an element it cannot compare
                ' is skipped instead of ending the search.
                If Equals(i, findVal) Then
                    Return i
                End If
            Next

            ' If we drop out of loop w/o finding, return -1
            Return -1

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "VisArrayFindNumber", ex.Message, TraceLevel.Error)
            ' Only errors raised outside Equals, such as reading the bounds, reach this Catch.
            Return -1
        End Try

    End Function

    ''' <summary>
    '''  Loops through the dimensioned array, filling in the requested count's worth of
    '''  indices with the value specified.  *Does not work with date or string datatypes.*
    ''' </summary>
    Public Overloads Function VisArrayFillNumber(ByVal newValue As Long, ByVal count As Long) As Boolean
        ' Writes newValue, converted to the element type, into the first count slots of a
        ' one-dimensional array and returns True. Slots from position count onward keep their old
        ' values. Boolean elements store False for 0 and True for anything else.
        Dim i As Integer
        Dim myTypeName As String

        Try

            ' Only valid if array is one dimensional
            If Rank > 1 Then
                Return False
            End If

            ' Grows the array so it holds at least count elements from LowerBound(0). Example:
            ' LowerBound 1, UpperBound 3, count 5: 3 < 1 + 5 - 1 = 5, so UpperBound(0) becomes 5
            ' before filling.
            If Me.UpperBound(0) < (Me.LowerBound(0) + count - 1) Then
                ' CType(count, Integer) throws OverflowException for a count above
                ' Integer.MaxValue; the Catch then returns False before any slot is written.
                Me.UpperBound(0) = Me.LowerBound(0) + CType(count, Integer) - 1
            End If

            ' The loop runs over storage positions from IndexDim0, and i < count compares those
            ' positions with count. Filling stops at the first position that reaches count, or
            ' when the upper bound ends the loop.
            For i = Me.IndexDim0(Me.LowerBound(0)) To Me.IndexDim0(Me.UpperBound(0))
                If i < count Then
                    ' Figure out the datatype represented by the objects assigned to this array
                    myTypeName = GetType(elementType).Name

                    ' An element type not listed leaves the slot unwritten, yet the method still
                    ' returns True.
                    Select Case myTypeName
                        Case "Int64", "Long"
                            ' Assign value
                            m_Array(i) = newValue
                        Case "Decimal"
                            ' Assign value
                            m_Array(i) = CDec(newValue)
                        Case "SalLong"
                            ' Assign value
                            m_Array(i) = New SalLong(newValue)
                        Case "SalDecimal"
                            ' Assign value
                            m_Array(i) = New SalDecimal(newValue)
                        Case "Boolean"
                            ' Assign value
                            If newValue = 0 Then
                                m_Array(i) = False
                            Else
                                m_Array(i) = True
                            End If
                    End Select
                Else
                    Exit For
                End If
            Next i

            Return True

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "VisArrayFillNumber", ex.Message, TraceLevel.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    '''  Loops through the dimensioned array, filling in the requested count's worth of
    '''  indices with the value specified.  *Does not work with date or string datatypes.*
    ''' </summary>
    Public Overloads Function VisArrayFillNumber(ByVal newValue As Decimal, ByVal count As Long) As Boolean
        ' Same flow as the Long overload, with a Decimal source. A conversion that throws partway
        ' through ends in False, but the slots already filled keep their new values.
        Dim i As Integer
        Dim myTypeName As String

        Try

            ' Only valid if array is one dimensional
            If Rank > 1 Then
                Return False
            End If

            ' The comparison runs in Long arithmetic; only the assignment narrows count to
            ' Integer.
            If Me.UpperBound(0) < (Me.LowerBound(0) + count - 1) Then
                Me.UpperBound(0) = Me.LowerBound(0) + CType(count, Integer) - 1
            End If

            For i = Me.IndexDim0(Me.LowerBound(0)) To Me.IndexDim0(Me.UpperBound(0))
                If i < count Then
                    ' Figure out the datatype represented by the objects assigned to this array
                    myTypeName = GetType(elementType).Name

                    Select Case myTypeName
                        Case "Int64", "Long"
                            ' Assign value
                            m_Array(i) = Convert.ToInt64(newValue)
                        Case "Decimal"
                            ' Assign value
                            m_Array(i) = newValue
                        Case "SalLong"
                            ' Assign value
                            m_Array(i) = New SalLong(Convert.ToInt64(newValue))
                        Case "SalDecimal"
                            ' Assign value
                            m_Array(i) = New SalDecimal(newValue)
                        Case "Boolean"
                            ' Assign value
                            If newValue = 0 Then
                                m_Array(i) = False
                            Else
                                m_Array(i) = True
                            End If
                    End Select
                Else
                    Exit For
                End If
            Next i

            Return True

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "VisArrayFillNumber", ex.Message, TraceLevel.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    '''  Loops through the dimensioned array, filling in the requested count's worth of
    '''  indices with the value specified.  *Does not work with date or string datatypes.*
    ''' </summary>
    Public Overloads Function VisArrayFillNumber(ByVal newValue As SalLong, ByVal count As Long) As Boolean
        ' Same flow as the other overloads, with a SalLong source. Long elements take
        ' newValue.Value, while Decimal and SalDecimal elements go through newValue.ToSalDecimal.
        Dim i As Integer
        Dim myTypeName As String

        Try

            ' Only valid if array is one dimensional
            If Rank > 1 Then
                Return False
            End If

            If Me.UpperBound(0) < (Me.LowerBound(0) + count - 1) Then
                Me.UpperBound(0) = Me.LowerBound(0) + CType(count, Integer) - 1
            End If

            For i = Me.IndexDim0(Me.LowerBound(0)) To Me.IndexDim0(Me.UpperBound(0))
                If i < count Then
                    ' Figure out the datatype represented by the objects assigned to this array
                    myTypeName = GetType(elementType).Name

                    Select Case myTypeName
                        Case "Int64", "Long"
                            ' Assign value
                            m_Array(i) = newValue.Value
                        Case "Decimal"
                            ' Assign value
                            m_Array(i) = newValue.ToSalDecimal.Value
                        Case "SalLong"
                            ' Assign value
                            m_Array(i) = newValue
                        Case "SalDecimal"
                            ' Assign value
                            m_Array(i) = newValue.ToSalDecimal
                        Case "Boolean"
                            ' Assign value
                            If newValue.Value = 0 Then
                                m_Array(i) = False
                            Else
                                m_Array(i) = True
                            End If
                    End Select
                Else
                    Exit For
                End If
            Next i

            Return True

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "VisArrayFillNumber", ex.Message, TraceLevel.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    '''  Loops through the dimensioned array, filling in the requested count's worth of
    '''  indices with the value specified.  *Does not work with date or string datatypes.*
    ''' </summary>
    Public Overrides Function VisArrayFillNumber(ByVal newValue As SalDecimal, ByVal count As Long) As Boolean
        ' Overrides the base SalDecimal fill and checks count before the Try. A negative count
        ' returns False. A zero count returns True only when UpperBound(0) equals AC_Dynamic, and
        ' writes nothing. Because these checks run outside the Try, an exception from
        ' UpperBound(0) here reaches the caller instead of being logged.
        Dim myTypeName As String

        Dim i As Integer

        ' Example: count 0 on an array whose UpperBound(0) is AC_Dynamic returns True with the
        ' array unchanged; count 0 on any other array returns False.
        If count < 0 Then
            Return False
        ElseIf count = 0 Then
            ' Make sure an array without a dimension is sizeable
            If Me.UpperBound(0) = AC_Dynamic Then
                Return True
            Else
                Return False
            End If
        End If

        Try

            ' Only valid if array is one dimensional
            If Rank > 1 OrElse count < 0 Then
                Return False
            End If

            ' From here on count is at least 1. Example: LowerBound 0 and count 1 require
            ' UpperBound(0) to be at least 0.
            If Me.UpperBound(0) < (Me.LowerBound(0) + count - 1) Then
                Me.UpperBound(0) = Me.LowerBound(0) + CType(count, Integer) - 1
            End If

            For i = Me.IndexDim0(Me.LowerBound(0)) To Me.IndexDim0(Me.UpperBound(0))
                If i < count Then
                    ' Figure out the datatype represented by the objects assigned to this array
                    myTypeName = GetType(elementType).Name

                    Select Case myTypeName
                        Case "Int64", "Long"
                            ' Assign value
                            m_Array(i) = Convert.ToInt64(newValue.Value)
                        Case "Decimal"
                            ' Assign value
                            m_Array(i) = newValue.Value
                        Case "SalLong"
                            ' Assign value
                            m_Array(i) = newValue.ToSalLong
                        Case "SalDecimal"
                            ' Assign value
                            m_Array(i) = newValue
                        Case "Boolean"
                            ' Assign value
                            If newValue.Value = 0 Then
                                m_Array(i) = False
                            Else
                                m_Array(i) = True
                            End If
                    End Select
                Else
                    Exit For
                End If
            Next i

            ' True is returned whenever the loop ends, including when an unlisted element type
            ' meant no slot was written.
            Return True

        Catch ex As Exception
            SalTrace.WriteLine("SalNumericArray", "VisArrayFillNumber", ex.Message, TraceLevel.Error)
            Return False
        End Try

    End Function

End Class
