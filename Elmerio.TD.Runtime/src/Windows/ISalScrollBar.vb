' Declares what a scroll bar must provide: reading and setting its position, and reading and
' setting its range with small and large change steps. Reads return their values through ByRef
' parameters. Reads and position setting are overloaded on SalLong and SalDecimal so callers can
' use either kind of variable directly.
Imports Elmerio.TD.Runtime.Windows
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Public Interface ISalScrollBar
    Inherits ISalControl

    ''' <summary>
    ''' GetPos has a SalLong and a SalDecimal overload for its ByRef position. SetPos takes the same
    ''' two types ByVal.
    ''' </summary>
    Overloads Function GetPos(ByRef lngPosition As SalLong) As Boolean
    Overloads Function GetPos(ByRef position As SalDecimal) As Boolean
    Function SetPos(ByVal lngPosition As SalLong) As Boolean
    Function SetPos(ByVal position As SalDecimal) As Boolean

    ''' <summary>
    ''' The sixteen GetRange overloads cover every SalLong/SalDecimal mix of the four ByRef
    ''' arguments (2⁴). For example, a SalDecimal min with SalLong max, small and large change binds
    ''' the overload on the next line, so no argument needs a conversion on write-back.
    ''' </summary>
    Overloads Function GetRange(ByRef lngMin As SalLong, ByRef lngMax As SalLong, ByRef lngSmallChange As SalLong, ByRef lngLargeChange As SalLong) As Boolean
    Overloads Function GetRange(ByRef min As SalDecimal, ByRef max As SalLong, ByRef smallChange As SalLong, ByRef largeChange As SalLong) As Boolean
    Overloads Function GetRange(ByRef min As SalLong, ByRef max As SalDecimal, ByRef smallChange As SalLong, ByRef largeChange As SalLong) As Boolean
    Overloads Function GetRange(ByRef min As SalLong, ByRef max As SalLong, ByRef smallChange As SalDecimal, ByRef largeChange As SalLong) As Boolean
    Overloads Function GetRange(ByRef min As SalLong, ByRef max As SalLong, ByRef smallChange As SalLong, ByRef largeChange As SalDecimal) As Boolean
    Overloads Function GetRange(ByRef min As SalDecimal, ByRef max As SalDecimal, ByRef smallChange As SalLong, ByRef largeChange As SalLong) As Boolean
    Overloads Function GetRange(ByRef min As SalDecimal, ByRef max As SalLong, ByRef smallChange As SalDecimal, ByRef largeChange As SalLong) As Boolean
    Overloads Function GetRange(ByRef min As SalDecimal, ByRef max As SalLong, ByRef smallChange As SalLong, ByRef largeChange As SalDecimal) As Boolean
    Overloads Function GetRange(ByRef min As SalLong, ByRef max As SalDecimal, ByRef smallChange As SalDecimal, ByRef largeChange As SalLong) As Boolean
    Overloads Function GetRange(ByRef min As SalLong, ByRef max As SalDecimal, ByRef smallChange As SalLong, ByRef largeChange As SalDecimal) As Boolean
    Overloads Function GetRange(ByRef min As SalLong, ByRef max As SalLong, ByRef smallChange As SalDecimal, ByRef largeChange As SalDecimal) As Boolean
    Overloads Function GetRange(ByRef min As SalDecimal, ByRef max As SalDecimal, ByRef smallChange As SalDecimal, ByRef largeChange As SalLong) As Boolean
    Overloads Function GetRange(ByRef min As SalDecimal, ByRef max As SalDecimal, ByRef smallChange As SalLong, ByRef largeChange As SalDecimal) As Boolean
    Overloads Function GetRange(ByRef min As SalDecimal, ByRef max As SalLong, ByRef smallChange As SalDecimal, ByRef largeChange As SalDecimal) As Boolean
    Overloads Function GetRange(ByRef min As SalLong, ByRef max As SalDecimal, ByRef smallChange As SalDecimal, ByRef largeChange As SalDecimal) As Boolean
    Overloads Function GetRange(ByRef min As SalDecimal, ByRef max As SalDecimal, ByRef smallChange As SalDecimal, ByRef largeChange As SalDecimal) As Boolean


    ''' <summary>
    ''' SetRange takes plain Long values ByVal, so it has a single form, unlike the sixteen ByRef
    ''' GetRange overloads.
    ''' </summary>
    Function SetRange(ByVal lngMin As Long, ByVal lngMax As Long, ByVal lngSmallChange As Long, ByVal lngLargeChange As Long) As Boolean

End Interface 'ISalScrollBar
End Namespace 'Elmerio.TD.Runtime.Windows
