Imports System.Windows.Controls.Primitives
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows

''' <summary>
''' The scroll bar control (SalHScrollBar, SalVScrollBar): position and range for SalScroll*, and
''' SAM_ScrollBar with the SB_ code as wParam and the position as lParam when the user scrolls.
''' </summary>
Partial Public MustInherit Class SalScrollBar
    Inherits SalManagedControl
    Implements ISalScrollBar

    ''' <summary>
    ''' The one WPF scroll bar that every position and range call reads and writes; the constructor
    ''' makes it the control's Content.
    ''' </summary>
    Private ReadOnly m_bar As New ScrollBar()

    ''' <summary>
    ''' Protected, so only the horizontal and vertical subclasses build the control; the orientation
    ''' they pass is the only difference in the bar, and the Scroll handler is attached here once
    ''' per instance.
    ''' </summary>
    Protected Sub New(ByVal orientation As System.Windows.Controls.Orientation)
        m_bar.Orientation = orientation
        Me.Content = m_bar
        AddHandler m_bar.Scroll, AddressOf OnBarScroll
    End Sub

    ''' <summary>
    ''' Maps each WPF scroll event type to its SB_ code, e.g. a click on the track past the thumb
    ''' (LargeIncrement) becomes SB_PageDown.
    ''' </summary>
    Private Sub OnBarScroll(ByVal sender As Object, ByVal e As ScrollEventArgs)
        Dim code As Long
        Select Case e.ScrollEventType
            Case ScrollEventType.SmallDecrement : code = SB_LineUp
            Case ScrollEventType.SmallIncrement : code = SB_LineDown
            Case ScrollEventType.LargeDecrement : code = SB_PageUp
            Case ScrollEventType.LargeIncrement : code = SB_PageDown
            Case ScrollEventType.ThumbPosition : code = SB_ThumbPosition
            Case ScrollEventType.ThumbTrack : code = SB_ThumbTrack
            Case ScrollEventType.First : code = SB_Top
            Case ScrollEventType.Last : code = SB_Bottom
            ' Event types outside these eight cases, such as EndScroll, send no message at all.
            Case Else : Return
        End Select
        ' NewValue is a Double, and CLng rounds it to the nearest whole number with ties going to
        ' even, so 2.5 is sent as 2 and 3.5 as 4.
        SalWindows.SendMsg(Me, SalWindows.SAM_ScrollBar, code, CLng(e.NewValue))
    End Sub

    Public Function GetPos(ByRef lngPosition As SalLong) As Boolean Implements ISalScrollBar.GetPos
        ' The SalLong overload rounds the bar's Double value the same way as the scroll message,
        ' while the SalDecimal overload keeps the fraction.
        lngPosition = CLng(m_bar.Value)
        Return True
    End Function

    Public Function GetPos(ByRef position As SalDecimal) As Boolean Implements ISalScrollBar.GetPos
        position = CDec(m_bar.Value)
        Return True
    End Function

    Public Function SetPos(ByVal lngPosition As SalLong) As Boolean Implements ISalScrollBar.SetPos
        ' Setting Value on a WPF RangeBase coerces it into Minimum..Maximum, so a position outside
        ' the range lands on the nearest limit, and the call still returns True.
        m_bar.Value = lngPosition.Value
        Return True
    End Function

    Public Function SetPos(ByVal position As SalDecimal) As Boolean Implements ISalScrollBar.SetPos
        m_bar.Value = position.Value
        Return True
    End Function

    Public Function SetRange(ByVal lngMin As Long, ByVal lngMax As Long, ByVal lngSmallChange As Long, ByVal lngLargeChange As Long) As Boolean Implements ISalScrollBar.SetRange
        ' Minimum is set before Maximum, and WPF coerces Maximum up to Minimum, so SetRange(10, 5,
        ' ...) leaves both at 10; the current Value is also coerced into the new range.
        m_bar.Minimum = lngMin
        m_bar.Maximum = lngMax
        m_bar.SmallChange = lngSmallChange
        m_bar.LargeChange = lngLargeChange
        Return True
    End Function

    ''' <summary>
    ''' Sixteen overloads cover every mix of SalLong and SalDecimal for the four outputs; each reads
    ''' the same four bar properties and differs only in which values CLng rounds and which keep
    ''' their fractions through CDec.
    ''' </summary>
    Public Function GetRange(ByRef min As SalLong, ByRef max As SalLong, ByRef smallChange As SalLong, ByRef largeChange As SalLong) As Boolean Implements ISalScrollBar.GetRange
        min = CLng(m_bar.Minimum) : max = CLng(m_bar.Maximum) : smallChange = CLng(m_bar.SmallChange) : largeChange = CLng(m_bar.LargeChange)
        Return True
    End Function

    Public Function GetRange(ByRef min As SalLong, ByRef max As SalLong, ByRef smallChange As SalLong, ByRef largeChange As SalDecimal) As Boolean Implements ISalScrollBar.GetRange
        min = CLng(m_bar.Minimum) : max = CLng(m_bar.Maximum) : smallChange = CLng(m_bar.SmallChange) : largeChange = CDec(m_bar.LargeChange)
        Return True
    End Function

    Public Function GetRange(ByRef min As SalLong, ByRef max As SalLong, ByRef smallChange As SalDecimal, ByRef largeChange As SalLong) As Boolean Implements ISalScrollBar.GetRange
        min = CLng(m_bar.Minimum) : max = CLng(m_bar.Maximum) : smallChange = CDec(m_bar.SmallChange) : largeChange = CLng(m_bar.LargeChange)
        Return True
    End Function

    Public Function GetRange(ByRef min As SalLong, ByRef max As SalLong, ByRef smallChange As SalDecimal, ByRef largeChange As SalDecimal) As Boolean Implements ISalScrollBar.GetRange
        min = CLng(m_bar.Minimum) : max = CLng(m_bar.Maximum) : smallChange = CDec(m_bar.SmallChange) : largeChange = CDec(m_bar.LargeChange)
        Return True
    End Function

    Public Function GetRange(ByRef min As SalLong, ByRef max As SalDecimal, ByRef smallChange As SalLong, ByRef largeChange As SalLong) As Boolean Implements ISalScrollBar.GetRange
        min = CLng(m_bar.Minimum) : max = CDec(m_bar.Maximum) : smallChange = CLng(m_bar.SmallChange) : largeChange = CLng(m_bar.LargeChange)
        Return True
    End Function

    Public Function GetRange(ByRef min As SalLong, ByRef max As SalDecimal, ByRef smallChange As SalLong, ByRef largeChange As SalDecimal) As Boolean Implements ISalScrollBar.GetRange
        min = CLng(m_bar.Minimum) : max = CDec(m_bar.Maximum) : smallChange = CLng(m_bar.SmallChange) : largeChange = CDec(m_bar.LargeChange)
        Return True
    End Function

    Public Function GetRange(ByRef min As SalLong, ByRef max As SalDecimal, ByRef smallChange As SalDecimal, ByRef largeChange As SalLong) As Boolean Implements ISalScrollBar.GetRange
        min = CLng(m_bar.Minimum) : max = CDec(m_bar.Maximum) : smallChange = CDec(m_bar.SmallChange) : largeChange = CLng(m_bar.LargeChange)
        Return True
    End Function

    Public Function GetRange(ByRef min As SalLong, ByRef max As SalDecimal, ByRef smallChange As SalDecimal, ByRef largeChange As SalDecimal) As Boolean Implements ISalScrollBar.GetRange
        min = CLng(m_bar.Minimum) : max = CDec(m_bar.Maximum) : smallChange = CDec(m_bar.SmallChange) : largeChange = CDec(m_bar.LargeChange)
        Return True
    End Function

    ''' <summary>
    ''' The overloads follow a binary count over min, max, small change and large change, with
    ''' SalLong as 0 and SalDecimal as 1; from here on, min comes back as SalDecimal.
    ''' </summary>
    Public Function GetRange(ByRef min As SalDecimal, ByRef max As SalLong, ByRef smallChange As SalLong, ByRef largeChange As SalLong) As Boolean Implements ISalScrollBar.GetRange
        min = CDec(m_bar.Minimum) : max = CLng(m_bar.Maximum) : smallChange = CLng(m_bar.SmallChange) : largeChange = CLng(m_bar.LargeChange)
        Return True
    End Function

    Public Function GetRange(ByRef min As SalDecimal, ByRef max As SalLong, ByRef smallChange As SalLong, ByRef largeChange As SalDecimal) As Boolean Implements ISalScrollBar.GetRange
        min = CDec(m_bar.Minimum) : max = CLng(m_bar.Maximum) : smallChange = CLng(m_bar.SmallChange) : largeChange = CDec(m_bar.LargeChange)
        Return True
    End Function

    Public Function GetRange(ByRef min As SalDecimal, ByRef max As SalLong, ByRef smallChange As SalDecimal, ByRef largeChange As SalLong) As Boolean Implements ISalScrollBar.GetRange
        min = CDec(m_bar.Minimum) : max = CLng(m_bar.Maximum) : smallChange = CDec(m_bar.SmallChange) : largeChange = CLng(m_bar.LargeChange)
        Return True
    End Function

    Public Function GetRange(ByRef min As SalDecimal, ByRef max As SalLong, ByRef smallChange As SalDecimal, ByRef largeChange As SalDecimal) As Boolean Implements ISalScrollBar.GetRange
        min = CDec(m_bar.Minimum) : max = CLng(m_bar.Maximum) : smallChange = CDec(m_bar.SmallChange) : largeChange = CDec(m_bar.LargeChange)
        Return True
    End Function

    Public Function GetRange(ByRef min As SalDecimal, ByRef max As SalDecimal, ByRef smallChange As SalLong, ByRef largeChange As SalLong) As Boolean Implements ISalScrollBar.GetRange
        min = CDec(m_bar.Minimum) : max = CDec(m_bar.Maximum) : smallChange = CLng(m_bar.SmallChange) : largeChange = CLng(m_bar.LargeChange)
        Return True
    End Function

    Public Function GetRange(ByRef min As SalDecimal, ByRef max As SalDecimal, ByRef smallChange As SalLong, ByRef largeChange As SalDecimal) As Boolean Implements ISalScrollBar.GetRange
        min = CDec(m_bar.Minimum) : max = CDec(m_bar.Maximum) : smallChange = CLng(m_bar.SmallChange) : largeChange = CDec(m_bar.LargeChange)
        Return True
    End Function

    Public Function GetRange(ByRef min As SalDecimal, ByRef max As SalDecimal, ByRef smallChange As SalDecimal, ByRef largeChange As SalLong) As Boolean Implements ISalScrollBar.GetRange
        min = CDec(m_bar.Minimum) : max = CDec(m_bar.Maximum) : smallChange = CDec(m_bar.SmallChange) : largeChange = CLng(m_bar.LargeChange)
        Return True
    End Function

    Public Function GetRange(ByRef min As SalDecimal, ByRef max As SalDecimal, ByRef smallChange As SalDecimal, ByRef largeChange As SalDecimal) As Boolean Implements ISalScrollBar.GetRange
        ' With all four as SalDecimal nothing is rounded, so the values come back exactly as the
        ' bar holds them.
        min = CDec(m_bar.Minimum) : max = CDec(m_bar.Maximum) : smallChange = CDec(m_bar.SmallChange) : largeChange = CDec(m_bar.LargeChange)
        Return True
    End Function

End Class

''' <summary>
''' A horizontal scroll bar.
''' </summary>
Public Class SalHScrollBar
    Inherits SalScrollBar

    ''' <summary>
    ''' Passes Horizontal to the base; every scroll behaviour is shared with the vertical bar.
    ''' </summary>
    Public Sub New()
        MyBase.New(System.Windows.Controls.Orientation.Horizontal)
    End Sub

    ''' <summary>
    ''' The type code is what lets SAL code tell this bar from the vertical one.
    ''' </summary>
    Public Overrides ReadOnly Property ControlType() As Long
        Get
            Return SalWindows.TYPE_HorizScrollBar
        End Get
    End Property

End Class

''' <summary>
''' A vertical scroll bar.
''' </summary>
Public Class SalVScrollBar
    Inherits SalScrollBar

    Public Sub New()
        ' Passes Vertical to the base, so the bar's line and page changes move along the vertical
        ' axis.
        MyBase.New(System.Windows.Controls.Orientation.Vertical)
    End Sub

    ''' <summary>
    ''' Reports the vertical scroll bar type in place of the base control's type code.
    ''' </summary>
    Public Overrides ReadOnly Property ControlType() As Long
        Get
            Return SalWindows.TYPE_VertScrollBar
        End Get
    End Property

End Class

End Namespace
