Imports System.ComponentModel

''' <summary>
''' Base of the numeric arrays (LongArray, DecimalArray, SalDecimalArray, SalLongArray,
''' BooleanArray). Each element type supplies the readers and comparisons; the SAL array
''' functions (sum, average, maximum, minimum, find) are written once here on top of them.
''' </summary>
Public MustInherit Class SalNumberArray
    Inherits SalBaseArray

    Protected Sub New(ByVal arrayType As Type, ByVal length1 As Integer)
        MyBase.New(arrayType, length1)
    End Sub

    Protected Sub New(ByVal arrayType As Type, ByVal dimension0 As Bounds)
        MyBase.New(arrayType, dimension0)
    End Sub

    Protected Sub New(ByVal arrayType As Type, ByVal length1 As Integer, ByVal length2 As Integer)
        MyBase.New(arrayType, length1, length2)
    End Sub

    Protected Sub New(ByVal arrayType As Type, ByVal dimension0 As Bounds, ByVal dimension1 As Bounds)
        MyBase.New(arrayType, dimension0, dimension1)
    End Sub

    Protected Sub New(ByVal arrayType As Type, ByVal length1 As Integer, ByVal length2 As Integer, ByVal length3 As Integer)
        MyBase.New(arrayType, length1, length2, length3)
    End Sub

    Protected Sub New(ByVal arrayType As Type, ByVal dimension0 As Bounds, ByVal dimension1 As Bounds, ByVal dimension2 As Bounds)
        MyBase.New(arrayType, dimension0, dimension1, dimension2)
    End Sub

    Protected Sub New(ByVal arrayType As Type, ByVal lengths() As Integer)
        MyBase.New(arrayType, lengths)
    End Sub

    Protected Sub New(ByVal arrayType As Type, ByVal dimensions() As Bounds)
        MyBase.New(arrayType, dimensions)
    End Sub

    Public MustOverride Function GetValue(ByVal index0 As Integer) As Decimal
    Public MustOverride Function GetValue1(ByVal index0 As Integer) As SalDecimal
    Public MustOverride Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer) As Decimal
    Public MustOverride Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer, ByVal index2 As Integer) As Decimal
    Public MustOverride Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As Decimal
    Public MustOverride Function GetValue(ByVal index0 As Integer, ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As Decimal

    Public MustOverride Overloads Function Equals(ByVal num1Index1 As Integer, ByVal targetValue As SalDecimal) As Boolean
    Public MustOverride Function Compare_To(ByVal num1Index1 As Integer, ByVal num2Index1 As Integer) As Integer
    Public MustOverride Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer) As Integer
    Public MustOverride Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer) As Integer
    Public MustOverride Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, ByVal num1Index4 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer, ByVal num2Index4 As Integer) As Integer
    Public MustOverride Function Compare_To(ByVal num1Index1 As Integer, ByVal num1Index2 As Integer, ByVal num1Index3 As Integer, ByVal num1Index4 As Integer, ByVal num1Index5 As Integer, ByVal num2Index1 As Integer, ByVal num2Index2 As Integer, ByVal num2Index3 As Integer, ByVal num2Index4 As Integer, ByVal num2Index5 As Integer) As Integer

    ''' <summary>
    ''' Fills a one-dimensional array of T: the first count elements get newValue and the rest
    ''' zero, raising the upper bound to lower bound + count - 1 when it is below.
    ''' </summary>
    Protected Function FillDim0(Of T)(ByVal newValue As T, ByVal zero As T, ByVal count As Long) As Boolean
        Try
            If Rank > 1 Then Return False
            If UpperBound(0) < LowerBound(0) + count - 1 Then UpperBound(0) = LowerBound(0) + CInt(count) - 1
            For i As Integer = 0 To IndexDim0(UpperBound(0))
                CType(m_Array, T())(i) = If(i < count, newValue, zero)
            Next
            Return True
        Catch ex As Exception
            SalTrace.WriteLine(Me.GetType().Name, "VisArrayFillNumber", ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Every element in index order, the last dimension varying fastest. A one-dimensional array
    ''' gives its elements through GetValue1, so a NULL element stays NULL; the others give plain
    ''' values.
    ''' </summary>
    Private Iterator Function Elements() As IEnumerable(Of SalDecimal)
        Dim idx(Rank - 1) As Integer
        Dim d As Integer
        For d = 0 To Rank - 1
            If Count(d) < 1 Then Return
            idx(d) = LowerBound(d)
        Next
        Do
            Select Case Rank
                Case 1
                    Yield GetValue1(idx(0))
                Case 2
                    Yield New SalDecimal(GetValue(idx(0), idx(1)))
                Case 3
                    Yield New SalDecimal(GetValue(idx(0), idx(1), idx(2)))
                Case 4
                    Yield New SalDecimal(GetValue(idx(0), idx(1), idx(2), idx(3)))
                Case Else
                    Yield New SalDecimal(GetValue(idx(0), idx(1), idx(2), idx(3), idx(4)))
            End Select
            d = Rank - 1
            Do While d >= 0
                idx(d) += 1
                If idx(d) <= UpperBound(d) Then Exit Do
                idx(d) = LowerBound(d)
                d -= 1
            Loop
        Loop While d >= 0
    End Function

    ''' <summary>
    ''' The sum of all elements; NULL elements count as zero.
    ''' </summary>
    Public Function Sum() As Decimal
        Dim ttl As Decimal = 0
        For Each value As SalDecimal In Elements()
            ttl += value.Value
        Next
        Return ttl
    End Function

    ''' <summary>
    ''' The sum divided by the number of elements; zero for an empty array.
    ''' </summary>
    Public Function Average() As SalDecimal
        Dim iCount As Integer = TrueLength
        If iCount = 0 Then Return SalDecimal.Zero
        Return New SalDecimal(Sum() / iCount)
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Function Max() As Decimal
        Return MaxMin(1).Value
    End Function

    Public Function Maximum() As SalDecimal
        Return MaxMin(1)
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Function Min() As Decimal
        Return MaxMin(-1).Value
    End Function

    Public Function Minimum() As SalDecimal
        Return MaxMin(-1)
    End Function

    ''' <summary>
    ''' The maximum for +1 and the minimum for -1. A NULL element makes either one NULL.
    ''' </summary>
    Private Function MaxMin(ByVal minusOneIfMin As Integer) As SalDecimal
        Dim ret As SalDecimal = SalDecimal.Zero
        Dim first As Boolean = True
        For Each value As SalDecimal In Elements()
            If value.IsNull Then Return SalDecimal.Null
            If first OrElse minusOneIfMin * ret.Value.CompareTo(value.Value) < 0 Then
                ret = New SalDecimal(value.Value)
                first = False
            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' The index of the first element equal to findVal in a one-dimensional array, else -1.
    ''' </summary>
    Public Function VisArrayFindNumber(ByVal findVal As SalDecimal) As Long
        Try
            If Rank > 1 Then Return -1
            For i As Integer = LowerBound(0) To UpperBound(0)
                If Equals(i, findVal) Then Return i
            Next
            Return -1
        Catch ex As Exception
            SalTrace.WriteLine("SalNumberArray", "VisArrayFindNumber", ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function
End Class
