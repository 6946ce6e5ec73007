Namespace Windows
Partial Public Class SalTreeView

    ''' <summary>
    ''' Set when the user changed the control since the program last cleared it.
    ''' </summary>
    Public Property IsEdited() As Boolean Implements ISalControl.IsEdited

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

    ''' <summary>
    ''' A tree holds no field value, so there is nothing to clear.
    ''' </summary>
    Public Function ClearField() As Boolean Implements ISalControl.ClearField
        Return True
    End Function

    ''' <summary>
    ''' The label and the tree are enabled together, like HideControlAndLabel hides them together.
    ''' </summary>
    Public Function EnableControlAndLabel() As Boolean Implements ISalControl.EnableControlAndLabel
        If m_lblMyLabel IsNot Nothing Then m_lblMyLabel.Enabled = True
        Me.Enabled = True
        Return True
    End Function

    Public Function DisableControlAndLabel() As Boolean Implements ISalControl.DisableControlAndLabel
        If m_lblMyLabel IsNot Nothing Then m_lblMyLabel.Enabled = False
        Me.Enabled = False
        Return True
    End Function

    ''' <summary>
    ''' Swaps tab indexes with insertAfterControl, so the tree comes right after it; with no control
    ''' the tree leaves the tab order.
    ''' </summary>
    Public Function VisWinSetTabOrder(ByVal insertAfterControl As ISalControl) As Boolean Implements ISalControl.VisWinSetTabOrder
        Dim related As Wpf.Emulation.IControl = TryCast(insertAfterControl, Wpf.Emulation.IControl)
        If related Is Nothing Then
            Me.TabStop = False
            Return True
        End If
        related.TabStop = True
        Me.TabStop = True
        Dim myTabIndex As Integer = Me.TabIndex
        If myTabIndex < related.TabIndex Then
            Me.TabIndex = related.TabIndex
            related.TabIndex = myTabIndex
        End If
        Return True
    End Function

End Class
End Namespace
