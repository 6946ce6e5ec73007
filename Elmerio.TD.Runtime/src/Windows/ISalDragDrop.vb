Namespace Windows

''' <summary>
''' The value is passed as Object, so implementers cast it themselves.
''' </summary>
Public Interface ISalDragDrop

    Function GetDragDropValue() As Object 'Used in DragDropInComplete

    Sub SetDragDropValue(data As Object) 'Used in DragDropOutComplete


End Interface
End Namespace
