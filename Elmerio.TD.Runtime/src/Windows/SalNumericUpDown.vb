Namespace Windows

''' <summary>
''' A spin field: a number with up and down buttons.
''' </summary>
Public Class SalNumericUpDown
    Inherits SalManagedControl

    Private ReadOnly m_upDown As New Wpf.Emulation.NumericUpDown()

    Public Sub New()
        Me.Content = m_upDown
    End Sub

End Class

End Namespace
