Imports System.Windows.Threading

Namespace Windows

''' <summary>
''' A named toolbar of the program: a SAL toolbar window whose buttons the compiled toolbar class
''' adds to Items. Buttons with an enabled-when expression are re-evaluated by ResetEnabledChildren,
''' which EnableTimer polls.
''' </summary>
Public Class SalNamedToolbar
    Inherits SalToolbar

    ''' <summary>
    ''' Binds a button's IsEnabled setter for its enabled-when expression.
    ''' </summary>
    Public Delegate Sub MySetDelegate(ByVal value As Boolean)

    ''' <summary>
    ''' The form the toolbar was created on.
    ''' </summary>
    Public Shadows parentForm As ISalParentWindow

    Private ReadOnly m_Bar As New System.Windows.Controls.ToolBar()
    Private m_EnableTimer As DispatcherTimer

    Public Sub New()
        Me.Children.Add(m_Bar)
    End Sub

    ''' <summary>
    ''' The buttons and other items of the toolbar.
    ''' </summary>
    Public ReadOnly Property Items() As System.Windows.Controls.ItemCollection
        Get
            Return m_Bar.Items
        End Get
    End Property

    ''' <summary>
    ''' Re-evaluates the enabled-when expressions of the buttons; the program's toolbar class
    ''' overrides it.
    ''' </summary>
    Public Overridable Sub ResetEnabledChildren()
    End Sub

    ''' <summary>
    ''' Starts polling ResetEnabledChildren while the application is idle.
    ''' </summary>
    Public Sub EnableTimer()
        If m_EnableTimer IsNot Nothing Then Return
        m_EnableTimer = New DispatcherTimer(TimeSpan.FromMilliseconds(250), DispatcherPriority.ApplicationIdle,
                                            Sub(sender, e) ResetEnabledChildren(), Me.Dispatcher)
    End Sub

    ''' <summary>
    ''' Puts the toolbar on the form, docked or floating as startPosition says.
    ''' </summary>
    Public Shared Sub CreateToolbar(ByVal newTB As SalNamedToolbar, ByVal form As SalManagedForm, ByVal startPosition As Long, ByVal xPos As Long, ByVal yPos As Long)
        newTB.parentForm = form
        form.Controls.Add(newTB)
        newTB.Dock(startPosition, New System.Windows.Point(xPos, yPos))
    End Sub

    ''' <summary>
    ''' Docks the toolbar at a side (DW_DOCK_LEFT 1, TOP 2, RIGHT 4, BOTTOM 8); any other orientation
    ''' floats it at position.
    ''' </summary>
    Public Shadows Sub Dock(ByVal orientation As Long, ByVal position As System.Windows.Point)
        Select Case orientation
            Case 1
                MyBase.Dock = Wpf.Emulation.DockStyle.Left
            Case 2
                MyBase.Dock = Wpf.Emulation.DockStyle.Top
            Case 4
                MyBase.Dock = Wpf.Emulation.DockStyle.Right
            Case 8
                MyBase.Dock = Wpf.Emulation.DockStyle.Bottom
            Case Else
                MyBase.Dock = Wpf.Emulation.DockStyle.None
                Me.Left = position.X
                Me.Top = position.Y
        End Select
    End Sub
End Class

End Namespace
