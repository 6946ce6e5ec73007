Namespace Windows

''' <summary>
''' A top-level table window of the program: a form holding one child grid, whose columns the
''' compiled window sets through NumColumns and ColumnHandlers.
''' </summary>
Public Class SalTopLevelGrid
    Inherits SalManagedForm

    Private ReadOnly m_Grid As New SalChildGrid()

    Public Sub New()
        Me.Controls.Add(m_Grid)
    End Sub

    Public ReadOnly Property TopLevelGrid() As SalChildGrid
        Get
            Return m_Grid
        End Get
    End Property

    Public WriteOnly Property NumColumns() As Long
        Set(ByVal value As Long)
            m_Grid.NumColumns = value
        End Set
    End Property

    Public WriteOnly Property ColumnHandlers() As SalColumn()
        Set(ByVal value As SalColumn())
            m_Grid.ColumnHandlers = value
        End Set
    End Property

    Public Overrides ReadOnly Property ControlType() As Long
        Get
            Return SalWindows.TYPE_TableWindow
        End Get
    End Property
End Class

End Namespace
