Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Automation

Namespace Windows

''' <summary>
''' Represents a Windows control that produces a scrolling effect.
''' </summary>
Partial Public Class SalScrollBar


#Region " Global Constants "

    ''' <summary>
    ''' The user clicks the left arrow (up arrow if scroll bar is vertical) of the bar 
    ''' scrolling value by 1 unit of the bar control.
    ''' </summary>
    Public Const SB_LineUp As Long = 0L
    ''' <summary>
    ''' The user clicks the right arrow (left arrow if scroll bar is vertical) of the 
    ''' bar scrolling value by 1 unit of the bar control.
    ''' </summary>
    Public Const SB_LineDown As Long = 1L
    ''' <summary>
    ''' The user clicks between the elevator and the right arrow of the bar moving the 
    ''' value to the right by a "page" amount (decided internally by the bar based on 
    ''' the difference of its maximum and minimum value). The scroll box is scrolled 
    ''' either up or down one page.
    ''' </summary>
    Public Const SB_PageUp As Long = 2L
    ''' <summary>
    ''' The user clicks between the elevator and the left arrow of the bar moving the 
    ''' value to the left by a "page" amount (decided internally by the bar based on 
    ''' the difference of its maximum and minimum value).
    ''' </summary>
    Public Const SB_PageDown As Long = 3L
    ''' <summary>
    ''' The user has been dragging the elevator (thumb box) (using the mouse) of the bar 
    ''' and has positioned it to the value of the 'scroll_pos' key by setting the 
    ''' position of the elevator (also a window) based on the bar's position. When the 
    ''' elevator has stopped moving, the function receives the SB_ThumbPosition message.
    ''' </summary>
    Public Const SB_ThumbPosition As Long = 4L
    ''' <summary>
    ''' The user is dragging the elevator part (thumb box) of the bar. When the thumb 
    ''' reaches the given key of 'scroll_pos', the function receives the SB_ThumbTrack 
    ''' message.
    ''' </summary>
    Public Const SB_ThumbTrack As Long = 5L
    ''' <summary>
    ''' The user moved the scroll bar to its minimum position so that the background 
    ''' appears on the right (left in a vertical scroll bar) of the elevator.
    ''' </summary>
    Public Const SB_Top As Long = 6L
    ''' <summary>
    ''' The user moved the scroll bar to its maximum position so that the background 
    ''' appears on the left (bottoms in a vertical scroll bar) of the elevator.
    ''' </summary>
    Public Const SB_Bottom As Long = 7L

#End Region

End Class

End Namespace
