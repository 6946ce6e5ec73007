Partial Public MustInherit Class SalBaseArray

    Protected m_IsDirty As Boolean

    ''' <summary>
    ''' Records that the contents changed outside the indexers.
    ''' </summary>
    Public Sub SetDirty()
        m_IsDirty = True
    End Sub

    ''' <summary>
    ''' The lower bound of a dimension, numbered from 1. False for a dimension the array lacks.
    ''' </summary>
    Public Function GetLowerBound(ByVal dimension As Long, ByRef lBound As SalLong) As Boolean
        If dimension < 1 OrElse dimension > Rank Then Return False
        lBound = New SalLong(CLng(LowerBound(CInt(dimension) - 1)))
        Return True
    End Function

    ''' <summary>
    ''' The upper bound of a dimension, numbered from 1. False for a dimension the array lacks.
    ''' </summary>
    Public Function GetUpperBound(ByVal dimension As Long, ByRef uBound As SalLong) As Boolean
        If dimension < 1 OrElse dimension > Rank Then Return False
        uBound = New SalLong(CLng(UpperBound(CInt(dimension) - 1)))
        Return True
    End Function

    ''' <summary>
    ''' The bounds of the first dimension; returns 1 (TRUE).
    ''' </summary>
    Public Function QueryArrayBounds(ByRef lBound As SalLong, ByRef uBound As SalLong) As Long
        lBound = New SalLong(CLng(LowerBound(0)))
        uBound = New SalLong(CLng(UpperBound(0)))
        Return 1
    End Function
End Class
