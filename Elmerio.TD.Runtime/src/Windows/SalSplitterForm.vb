Namespace Windows

''' <summary>
''' A form split in two panes by a Splitter, which the VisSplit functions move and query.
''' </summary>
Public Class SalSplitterForm
    Inherits SalForm

    Private ReadOnly m_Splitter As New Splitter()

    Public Sub New()
        Me.Controls.Add(m_Splitter)
    End Sub

    Public ReadOnly Property Splitter() As Splitter
        Get
            Return m_Splitter
        End Get
    End Property
End Class

End Namespace
