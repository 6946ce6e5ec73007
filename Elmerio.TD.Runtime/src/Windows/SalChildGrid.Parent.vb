Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalChildGrid

    ''' <summary>
    ''' Set when the user changed the control since the program last cleared it.
    ''' </summary>
    Public Property IsEdited() As Boolean Implements ISalControl.IsEdited

    ''' <summary>
    ''' The column objects of the grid, as a top-level table window hands them over.
    ''' </summary>
    Protected Friend WriteOnly Property ColumnHandlers() As SalColumn()
        Set(ByVal value As SalColumn())
            m_SalColumnHandler = value
        End Set
    End Property

    ' ISalParentWindow: the grid is the parent window of its columns.

    Private Iterator Function ChildColumns() As IEnumerable(Of SalColumn)
        If m_SalColumnHandler Is Nothing Then Return
        For Each col As SalColumn In m_SalColumnHandler
            If col IsNot Nothing Then Yield col
        Next
    End Function

    Public Function GetFirstChild(ByVal TypeMask As Long) As ISalWindow Implements ISalParentWindow.GetFirstChild
        For Each col As SalColumn In ChildColumns()
            If (CType(col, ISalWindow).ControlType And TypeMask) <> 0 Then Return col
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The column after curChild that matches TypeMask.
    ''' </summary>
    Public Function GetNextChildHelper(ByVal curChild As ISalWindow, ByVal TypeMask As Long) As ISalWindow Implements ISalParentWindow.GetNextChildHelper
        Dim passed As Boolean = False
        For Each col As SalColumn In ChildColumns()
            If passed AndAlso (CType(col, ISalWindow).ControlType And TypeMask) <> 0 Then Return col
            If col Is curChild Then passed = True
        Next
        Return Nothing
    End Function

    Public Function SendMsgToChildren(ByVal MessageNum As Long, ByVal wParam As Object, ByVal lParam As Object) As Boolean Implements ISalParentWindow.SendMsgToChildren
        For Each col As SalColumn In ChildColumns()
            SalWindows.SendMsg(col, MessageNum, wParam, lParam)
        Next
        Return True
    End Function

    ''' <summary>
    ''' The column whose item name is sWindowName.
    ''' </summary>
    Public Function FindWindow(ByVal sWindowName As String) As ISalWindow Implements ISalParentWindow.FindWindow
        For Each col As SalColumn In ChildColumns()
            Dim name As String = Nothing
            If col.GetItemName(name) AndAlso String.Equals(name, sWindowName, StringComparison.OrdinalIgnoreCase) Then Return col
        Next
        Return Nothing
    End Function

    Public Function VisWinGetHandle(ByVal sContext As String, ByVal nWindowType As Long) As ISalWindow Implements ISalParentWindow.VisWinGetHandle
        Dim found As ISalWindow = FindWindow(sContext)
        If found IsNot Nothing AndAlso (found.ControlType And nWindowType) <> 0 Then Return found
        Return Nothing
    End Function

    Public Function VisWinClearAllFields() As Long Implements ISalParentWindow.VisWinClearAllFields
        Dim count As Long = 0
        For Each col As SalColumn In ChildColumns()
            If col.ClearField() Then count += 1
        Next
        Return count
    End Function

    Public Function VisWinClearAllEditFlags() As Long Implements ISalParentWindow.VisWinClearAllEditFlags
        Dim count As Long = 0
        For Each col As SalColumn In ChildColumns()
            col.IsEdited = False
            count += 1
        Next
        Return count
    End Function

    ''' <summary>
    ''' The first column that the program marked required (RTYP_FLG_REQUIRED) and that holds no value.
    ''' </summary>
    Public Function VisWinIsRequiredFieldNull() As ISalWindow Implements ISalParentWindow.VisWinIsRequiredFieldNull
        For Each col As SalColumn In ChildColumns()
            If (CType(col, ISalWindow).VisWinGetFlags() And 1) <> 0 AndAlso col.IsNull() Then Return col
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A grid has no push buttons and hosts no forms: these are traced and do nothing.
    ''' </summary>
    Public Function GetDefButton() As SalButton Implements ISalParentWindow.GetDefButton
        SalTrace.WriteLine("SalChildGrid", "GetDefButton", "A child grid has no default button", TraceLevel.Warning)
        Return Nothing
    End Function

    Public Function SetDefButton(ByRef objButton As Wpf.Emulation.IButtonControl) As Boolean Implements ISalParentWindow.SetDefButton
        SalTrace.WriteLine("SalChildGrid", "SetDefButton", "A child grid has no default button", TraceLevel.Warning)
        Return False
    End Function

    Public Sub AddChildForm(ByVal formWindow As SalForm) Implements ISalParentWindow.AddChildForm
        SalTrace.WriteLine("SalChildGrid", "AddChildForm", "A child grid cannot hold a form", TraceLevel.Warning)
    End Sub

    ' ISalDragDrop: a drag carries the value of the focused cell, a drop sets it.

    Public Function GetDragDropValue() As Object Implements ISalDragDrop.GetDragDropValue
        Dim currentCol As Integer = SelectedColumnIndex
        If currentCol < 0 OrElse currentCol >= m_SalColumnHandler.Length Then Return Nothing
        Return m_SalColumnHandler(currentCol).CurrentCellValue
    End Function

    Public Sub SetDragDropValue(ByVal data As Object) Implements ISalDragDrop.SetDragDropValue
        Dim currentCol As Integer = SelectedColumnIndex
        If currentCol < 0 OrElse currentCol >= m_SalColumnHandler.Length Then Return
        Dim field As IVarLookupFieldValue = TryCast(m_SalColumnHandler(currentCol), IVarLookupFieldValue)
        If field IsNot Nothing Then field.SetObjectValue(SalControlWindow.DroppedText(data, Nothing))
    End Sub

End Class
End Namespace
