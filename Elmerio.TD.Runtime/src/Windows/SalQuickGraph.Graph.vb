Namespace Windows
Partial Public Class SalQuickGraph

    ''' <summary>
    ''' The chart that draws the graph, inside the quick graph's panel.
    ''' </summary>
    Friend ReadOnly __Graph As SalInternalQuickGraph

    Public Sub New()
        __Graph = New SalInternalQuickGraph(Me)
        Me.Children.Add(__Graph)
    End Sub

    ''' <summary>
    ''' The label shown beside the control.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Property Label() As Wpf.Emulation.Label
        Get
            Return m_lblMyLabel
        End Get
        Set(ByVal value As Wpf.Emulation.Label)
            m_lblMyLabel = value
        End Set
    End Property

End Class
End Namespace
