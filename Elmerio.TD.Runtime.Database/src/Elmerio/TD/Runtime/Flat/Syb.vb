' Static wrappers forward procedure preparation and execution to a SqlHandle, taking fewer
' parameters than the Odr counterparts: no procedure name, context or error-exception flag. Each
' method writes a warning trace under the class name Syb and returns False when the handle is
' Nothing; otherwise it returns the handle's result.
Imports Elmerio.TD.Runtime.Database
Namespace Global.Elmerio.TD.Runtime.Flat

    Public NotInheritable Class Syb

        ''' <summary>
        ''' Private so this Shared-only class is never instantiated.
        ''' </summary>
        Private Sub New()
            ' There is no public use of this constructor
        End Sub

        Public Shared Function ExecuteProc(ByVal obj As Elmerio.TD.Runtime.Database.SqlHandle, ByVal [arg1] As Elmerio.TD.Runtime.Database.SqlStatement) As Boolean
            If obj Is Nothing Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Syb", "ExecuteProc", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                Return obj.ExecuteProc([arg1])
            End If
        End Function

        Public Shared Function ExecuteProcEx(ByVal obj As Elmerio.TD.Runtime.Database.SqlHandle, ByVal [arg1] As Elmerio.TD.Runtime.Database.SqlStatement, ByRef [arg2] As Boolean) As Boolean
            If obj Is Nothing Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Syb", "ExecuteProcEx", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                ' arg2 is passed by reference, so a value the handle writes reaches the caller; on
                ' the null path it keeps the caller's value.
                Return obj.ExecuteProcEx([arg1], [arg2])
            End If
        End Function

        Public Shared Function PrepareProc(ByVal obj As Elmerio.TD.Runtime.Database.SqlHandle, ByVal [arg1] As Elmerio.TD.Runtime.Database.SqlStatement) As Boolean
            If obj Is Nothing Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Syb", "PrepareProc", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                ' Unlike Odr.PrepareProc, arg1 is not checked for Nothing here and is passed whole
                ' to the handle.
                Return obj.PrepareProc([arg1])
            End If
        End Function

    End Class

End Namespace
