Namespace Windows

''' <summary>
''' A list view: items with sub-items, shown as details, a list or icons.
''' </summary>
Public Class SalListView
    Inherits SalManagedControl

    Private ReadOnly m_list As New Wpf.Emulation.ListView()

    Public Sub New()
        Me.Content = m_list
    End Sub

End Class

End Namespace
