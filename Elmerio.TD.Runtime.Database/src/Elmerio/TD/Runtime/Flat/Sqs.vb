Imports Elmerio.TD.Runtime.Database
Namespace Global.Elmerio.TD.Runtime.Flat

    ''' <summary>
    ''' Has no members; the private constructor prevents any instance.
    ''' </summary>
    Public NotInheritable Class Sqs

        Private Sub New()
            ' There is no public use of this constructor
        End Sub

    End Class

End Namespace
