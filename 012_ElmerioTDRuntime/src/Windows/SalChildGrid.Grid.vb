Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalChildGrid

    ''' <summary>
    ''' The values of one row for the given columns, in their order.
    ''' </summary>
    Public Function RowOfGridToObjectArray(ByVal rowNum As Integer, ByVal columnList() As SalColumn) As Object() Implements ISalGrid.RowOfGridToObjectArray
        Dim values(columnList.Length - 1) As Object
        Dim row As System.Data.DataRowView = Me.DataTable.DefaultView(rowNum)
        For i As Integer = 0 To columnList.Length - 1
            values(i) = row(columnList(i).m_MySalColumn.BindingPath)
        Next
        Return values
    End Function

    ' The grid functions below have no implementation in this runtime; like the other unsupported
    ' functions they are traced and report failure.

    Private Function NotImplemented(ByVal functionName As String) As Boolean
        SalTrace.WriteLine("SalChildGrid", functionName, "Method not currently implemented", TraceLevel.Warning)
        Return False
    End Function

    Public Function Export(ByVal filename As String, ByVal format As Long) As Boolean Implements ISalGrid.Export
        Return NotImplemented("Export")
    End Function

    Public Function ExportEx(ByVal filename As String, ByVal format As Long, ByVal visibleOnly As Boolean, ByVal reserved As Long) As Boolean Implements ISalGrid.ExportEx
        Return NotImplemented("ExportEx")
    End Function

    Public Function Import(ByVal filename As String, ByVal format As Long) As Boolean Implements ISalGrid.Import
        Return NotImplemented("Import")
    End Function

    Public Function SetFromXMLSchema(ByVal file As String) As Boolean Implements ISalGrid.SetFromXMLSchema
        Return NotImplemented("SetFromXMLSchema")
    End Function

    Public Function SetCellPicture(ByVal gridArea As Integer, ByVal column As SalColumn, ByVal rowNum As Long, ByVal propType As Integer, ByVal image As String) As Boolean Implements ISalGrid.SetCellPicture
        Return NotImplemented("SetCellPicture")
    End Function

    Public Function SetCellProp(ByVal gridArea As Long, ByVal column As SalColumn, ByVal row As Long, ByVal propType As Long, ByVal dwPropValue As Long) As Boolean Implements ISalGrid.SetCellProp
        Return NotImplemented("SetCellProp")
    End Function

    Public Function GetCellProp(ByVal gridArea As Long, ByVal column As SalColumn, ByVal row As Long, ByVal propType As Long, ByRef dwPropValue As Long) As Boolean Implements ISalGrid.GetCellProp
        Return NotImplemented("GetCellProp")
    End Function

    Public Function SetCellType(ByVal row As Long, ByVal col As Long, ByVal cell As ISalWindow, ByVal cellTypeId As Long) As Boolean Implements ISalGrid.SetCellType
        Return NotImplemented("SetCellType")
    End Function

    Public Function GetCellType(ByVal row As Long, ByRef cellTypeId As Long, ByVal cell As ISalWindow, ByVal cellTypeLevel As Long) As Boolean Implements ISalGrid.GetCellType
        Return NotImplemented("GetCellType")
    End Function

    Public Function SetColumnType(ByVal col As Long, ByVal column As ISalWindow) As Boolean Implements ISalGrid.SetColumnType
        Return NotImplemented("SetColumnType")
    End Function

    Public Function GetColumnType(ByRef colType As Long, ByVal column As ISalWindow) As Boolean Implements ISalGrid.GetColumnType
        Return NotImplemented("GetColumnType")
    End Function

End Class
End Namespace
