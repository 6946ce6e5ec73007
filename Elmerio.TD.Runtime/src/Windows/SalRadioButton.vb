Namespace Windows

''' <summary>
''' A radio button: Value is whether it is selected. Selecting it clears the other radio buttons of
''' its group on its parent; a click sends SAM_Click.
''' </summary>
Public Class SalRadioButton
    Inherits SalManagedControl
    Implements ISalCheckable

    Private ReadOnly m_button As New System.Windows.Controls.RadioButton()

    Public Sub New()
        Me.Content = m_button
        AddHandler m_button.Click, Sub(s, e) SalWindows.SendMsg(Me, SalWindows.SAM_Click)
        AddHandler m_button.Checked, Sub(s, e) ClearSiblings()
    End Sub

    ''' <summary>
    ''' Each button stands in a host of its own, so WPF does not group them: the parent does.
    ''' </summary>
    Private Sub ClearSiblings()
        If Me.ParentControl Is Nothing Then Return
        For Each ctl As Wpf.Emulation.IControl In Me.ParentControl.Controls
            Dim other As SalRadioButton = TryCast(ctl, SalRadioButton)
            If other IsNot Nothing AndAlso other IsNot Me AndAlso other.GroupName = Me.GroupName Then other.Value = False
        Next
    End Sub

    Public Overrides ReadOnly Property ControlType() As Long
        Get
            Return SalWindows.TYPE_RadioButton
        End Get
    End Property

    Public Overrides Property Text() As String
        Get
            Return CStr(m_button.Content)
        End Get
        Set(ByVal value As String)
            m_button.Content = value
        End Set
    End Property

    Public Property Value() As Boolean
        Get
            Return m_button.IsChecked = True
        End Get
        Set(ByVal value As Boolean)
            m_button.IsChecked = value
        End Set
    End Property

    ''' <summary>
    ''' The radio group, which the form's XAML numbers: selecting the button clears the others of
    ''' its group.
    ''' </summary>
    Public Property GroupName() As String

    ''' <summary>
    ''' Value under the name the form's XAML sets.
    ''' </summary>
    Public Property IsChecked() As Boolean
        Get
            Return Value
        End Get
        Set(ByVal checked As Boolean)
            Value = checked
        End Set
    End Property

    Public Function IsButtonChecked() As Boolean Implements ISalCheckable.IsButtonChecked
        Return Value
    End Function

End Class

End Namespace
