Namespace Windows

''' <summary>
''' An MDI window of the program, which arranges its MDI children.
''' </summary>
Public Class SalMDI
    Inherits SalManagedForm

    Public Function Cascade() As Boolean
        Me.LayoutMdi(Wpf.Emulation.MdiLayout.Cascade)
        Return True
    End Function

    ''' <summary>
    ''' Tiles the children side by side when bVertical is set, else one above the other.
    ''' </summary>
    Public Function Tile(ByVal bVertical As Boolean) As Boolean
        If bVertical Then
            Me.LayoutMdi(Wpf.Emulation.MdiLayout.TileVertical)
        Else
            Me.LayoutMdi(Wpf.Emulation.MdiLayout.TileHorizontal)
        End If
        Return True
    End Function

    Public Function ArrangeIcons() As Boolean
        Me.LayoutMdi(Wpf.Emulation.MdiLayout.ArrangeIcons)
        Return True
    End Function
End Class

End Namespace
