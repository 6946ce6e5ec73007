Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalRichTextBox

    ''' <summary>
    ''' A drag from this control carries its text, and a drop sets it.
    ''' </summary>
    Public Function GetDragDropValue() As Object Implements ISalDragDrop.GetDragDropValue
        Return Me.Text
    End Function

    Public Sub SetDragDropValue(ByVal data As Object) Implements ISalDragDrop.SetDragDropValue
        Me.Text = SalControlWindow.DroppedText(data, Me.Text)
    End Sub

End Class
End Namespace
