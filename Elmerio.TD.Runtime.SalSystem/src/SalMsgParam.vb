''' <summary>
''' Message parameter and reply values. Zero and One are single boxed objects, so a reply can be
''' tested with Is as well as by value.
''' </summary>
Public NotInheritable Class SalMsgParam
    Private Sub New()
    End Sub

    Public Shared ReadOnly Zero As Object = 0L
    Public Shared ReadOnly One As Object = 1L
End Class
