Namespace Windows

''' <summary>
''' The cell type of a child-grid column class ("Standard", "Drop Down List", "Popup Edit",
''' "Checkbox Title", "Radio Button", "Date Time" ...), from which the grid creates the column.
''' </summary>
<AttributeUsage(AttributeTargets.Class, Inherited:=True, AllowMultiple:=False)>
Public Class ColumnCellTypeAttribute
    Inherits Attribute

    Private ReadOnly m_CellType As String

    Public Sub New(ByVal cellType As String)
        m_CellType = cellType
    End Sub

    Public ReadOnly Property CellType() As String
        Get
            Return m_CellType
        End Get
    End Property
End Class

End Namespace
