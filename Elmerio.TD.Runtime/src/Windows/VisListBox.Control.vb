Imports System.ComponentModel
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class VisListBox

    ''' <summary>
    ''' Set when the user changed the control since the program last cleared it.
    ''' </summary>
    Public Property IsEdited() As Boolean Implements ISalControl.IsEdited

    ' ISalControl: the list's label, clipboard queries and tab order.

    Private m_lblMyLabel As Wpf.Emulation.Label
    Private m_labelName As String

    <Browsable(False)>
    Public Property Label As Wpf.Emulation.Label
        Get
            Return m_lblMyLabel
        End Get
        Set(ByVal value As Wpf.Emulation.Label)
            m_lblMyLabel = value
        End Set
    End Property

    Public Property LabelName As String
        Get
            Return m_labelName
        End Get
        Set(ByVal value As String)
            m_labelName = value
        End Set
    End Property

    ''' <summary>
    ''' The label is the sibling Label control named LabelName.
    ''' </summary>
    Public Sub InitializeLabel() Implements ISalControl.InitializeLabel
        If String.IsNullOrEmpty(m_labelName) OrElse Me.ParentControl Is Nothing Then Return
        For Each ctl As Wpf.Emulation.IControl In Me.ParentControl.Controls
            If ctl.Name = m_labelName AndAlso TypeOf ctl Is Wpf.Emulation.Label Then
                m_lblMyLabel = DirectCast(ctl, Wpf.Emulation.Label)
                Exit For
            End If
        Next
    End Sub

    Public Function GetControlLabelText(ByRef strText As String, ByVal intMaxLength As Long) As Long Implements ISalControl.GetControlLabelText
        If m_lblMyLabel Is Nothing Then
            strText = String.Empty
        Else
            strText = Strings.Left(m_lblMyLabel.Text, CInt(Math.Max(intMaxLength, 0)))
        End If
        Return strText.Length
    End Function

    Public Function SetControlLabelText(ByVal strText As String) As Boolean Implements ISalControl.SetControlLabelText
        If m_lblMyLabel IsNot Nothing Then m_lblMyLabel.Text = strText
        Return True
    End Function

    Public Function ShowControlAndLabel() As Boolean Implements ISalControl.ShowControlAndLabel
        If m_lblMyLabel IsNot Nothing Then m_lblMyLabel.Visible = True
        Me.Visible = True
        Return True
    End Function

    Public Function HideControlAndLabel() As Boolean Implements ISalControl.HideControlAndLabel
        If m_lblMyLabel IsNot Nothing Then m_lblMyLabel.Visible = False
        Me.Visible = False
        Return True
    End Function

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
    ''' The label as a window, when statics are treated as windows.
    ''' </summary>
    Public Function GetWindowLabel() As ISalWindow Implements ISalControl.GetWindowLabel
        If SalManagedForm.bStaticsAsWindows Then Return TryCast(m_lblMyLabel, ISalWindow)
        Return Nothing
    End Function

    ''' <summary>
    ''' A list holds no field value, so there is nothing to clear.
    ''' </summary>
    Public Function ClearField() As Boolean Implements ISalControl.ClearField
        Return True
    End Function

    Public Function DropFilesAcceptFiles(ByVal bAccept As Boolean) As Boolean Implements ISalControl.DropFilesAcceptFiles
        Me.AllowDrop = bAccept
        Return True
    End Function

    ''' <summary>
    ''' Swaps tab indexes with insertAfterControl, so the list comes right after it; with no control
    ''' the list leaves the tab order.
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

    ''' <summary>
    ''' A list's items are not edited as text: as in SalListBox, nothing is cut, copied, pasted,
    ''' undone or cleared.
    ''' </summary>
    Public Function Can_Cut() As Boolean Implements ISalControl.Can_Cut
        Return False
    End Function

    Public Function Can_Paste() As Boolean Implements ISalControl.Can_Paste
        Return False
    End Function

    Public Function Can_Undo() As Boolean Implements ISalControl.Can_Undo
        Return False
    End Function

    Public Function C_u_t() As Boolean Implements ISalControl.C_u_t
        Return False
    End Function

    Public Function Pasted() As Boolean Implements ISalControl.Pasted
        Return False
    End Function

    Public Function Undone() As Boolean Implements ISalControl.Undone
        Return False
    End Function

    Public Function Cleared() As Boolean Implements ISalControl.Cleared
        Return False
    End Function

    Public Function Copied() As Boolean Implements ISalControl.Copied
        Return False
    End Function

End Class
End Namespace
