Namespace Windows

''' <summary>
''' A check box: Value is whether it is checked; a click sends SAM_Click.
''' </summary>
Public Class SalCheckBox
    Inherits SalManagedControl
    Implements ISalCheckable

    ''' <summary>
    ''' The WPF check box is the control's whole content, and Text and Value read and write it
    ''' directly.
    ''' </summary>
    Private ReadOnly m_box As New System.Windows.Controls.CheckBox()

    Public Sub New()
        Me.Content = m_box
        ' WPF toggles the box before raising Click, so a SAM_Click handler that reads Value sees
        ' the new state.
        AddHandler m_box.Click, Sub(s, e) SalWindows.SendMsg(Me, SalWindows.SAM_Click)
    End Sub

    Public Overrides ReadOnly Property ControlType() As Long
        Get
            Return SalWindows.TYPE_CheckBox
        End Get
    End Property

    Public Overrides Property Text() As String
        Get
            Return CStr(m_box.Content)
        End Get
        Set(ByVal value As String)
            m_box.Content = value
        End Set
    End Property

    Public Property Value() As Boolean
        Get
            ' IsChecked is a nullable Boolean, so an indeterminate box (Nothing) reads as
            ' unchecked, the same as False.
            Return m_box.IsChecked = True
        End Get
        Set(ByVal value As Boolean)
            m_box.IsChecked = value
        End Set
    End Property

    Public Function IsButtonChecked() As Boolean Implements ISalCheckable.IsButtonChecked
        Return Value
    End Function

    Public Overrides Function ClearField() As Boolean
        ' Clearing only unchecks the box and always reports success.
        Value = False
        Return True
    End Function

End Class

End Namespace
