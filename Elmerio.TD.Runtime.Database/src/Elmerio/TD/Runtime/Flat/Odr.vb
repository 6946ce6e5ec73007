' Static entry points for stored-procedure calls pass each request to the matching method of a
' SqlHandle. Short overloads fill in defaults (no context, useErrException False) and hand off to
' the fullest overload, so each operation has its null check in one place. When the handle is
' Nothing, every method returns False, and all but GetReturnStatus write a warning trace naming
' the class and the operation. Otherwise the handle's own Boolean result is returned unchanged.
Imports Elmerio.TD.Runtime.Database
Imports Elmerio.TD.Runtime.SalSystem

Namespace Global.Elmerio.TD.Runtime.Flat

    Public NotInheritable Class Odr

        ''' <summary>
        ''' Private so the class cannot be instantiated; together with NotInheritable it only serves
        ''' its Shared members.
        ''' </summary>
        Private Sub New()
            ' There is no public use of this constructor
        End Sub

        Public Shared Function ExecuteProc(ByVal obj As SqlHandle, ByVal [arg1] As SqlStatement, ByVal [arg2] As String) As Boolean
            ' For example, ExecuteProc(h, st, name) behaves exactly as ExecuteProc(h, st, name,
            ' Nothing, False).
            Return ExecuteProc(obj, [arg1], [arg2], Nothing, False)
        End Function

        Public Shared Function ExecuteProc(ByVal obj As SqlHandle, ByVal [arg1] As SqlStatement, ByVal [arg2] As String, _
                                           ByVal useErrException As Boolean) As Boolean
            Return ExecuteProc(obj, [arg1], [arg2], Nothing, useErrException)
        End Function

        Public Shared Function ExecuteProc(ByVal obj As SqlHandle, ByVal [arg1] As SqlStatement, ByVal [arg2] As String, _
                                           ByVal hContext As SalContext) As Boolean
            Return ExecuteProc(obj, [arg1], [arg2], hContext, False)
        End Function

        Public Shared Function ExecuteProc(ByVal obj As SqlHandle, ByVal [arg1] As SqlStatement, ByVal [arg2] As String, _
                                           ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean
            ' A missing handle yields a warning trace and a False result instead of a
            ' NullReferenceException.
            If obj Is Nothing Then
                SalTrace.WriteLine("Odr", "ExecuteProc", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                Return obj.OdrExecuteProc([arg1], [arg2], hContext, useErrException)
            End If
        End Function

        Public Shared Function ExecuteProcEx(ByVal obj As SqlHandle, ByVal [arg1] As SqlStatement, ByVal [arg2] As String, _
                                             ByRef [arg3] As Boolean) As Boolean
            ' On the null path arg3 keeps whatever value the caller passed, so callers should
            ' check the return value before reading it.
            If obj Is Nothing Then
                SalTrace.WriteLine("Odr", "ExecuteProcEx", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                Return obj.ExecuteProcEx([arg1], [arg2], [arg3])
            End If
        End Function

        Public Shared Function GetNextResults(ByVal obj As SqlHandle, ByVal [arg1] As String, ByRef [arg2] As Boolean) As Boolean
            Return GetNextResults(obj, [arg1], [arg2], Nothing)
        End Function

        Public Shared Function GetNextResults(ByVal obj As SqlHandle, ByVal [arg1] As String, ByRef [arg2] As Boolean, _
                                               ByVal hContext As SalContext) As Boolean
            ' Both overloads end here, and the ByRef arg2 is left untouched when obj is Nothing.
            If obj Is Nothing Then
                SalTrace.WriteLine("Odr", "OdrGetNextResults", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                Return obj.OdrGetNextResults([arg1], [arg2], hContext)
            End If
        End Function

        Public Shared Function GetReturnStatus(ByVal obj As SqlHandle, ByRef status As SalDecimal) As Boolean
            ' Unlike the other methods, a missing handle returns False silently, without a trace,
            ' and status keeps its incoming value.
            If Not obj Is Nothing Then
                Return obj.OdrGetReturnStatus(status)
            End If
            Return False
        End Function

        Public Shared Function PrepareNextResults(ByVal obj As SqlHandle, ByVal [arg1] As String, ByRef [arg2] As Boolean, _
                                                   ByVal hContext As SalContext) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Odr", "PrepareNextResults", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                Return obj.OdrPrepareNextResults([arg1], [arg2], hContext)
            End If
        End Function

        Public Shared Function PrepareProc(ByVal obj As SqlHandle, ByVal [arg1] As SqlStatement, ByVal [arg2] As String) As Boolean
            Return PrepareProc(obj, [arg1], [arg2], False)
        End Function

        Public Shared Function PrepareProc(ByVal obj As SqlHandle, ByVal [arg1] As SqlStatement, ByVal [arg2] As String, _
                                           ByVal useErrException As Boolean) As Boolean
            ' OrElse also rejects a missing statement before arg1.SQLStatement is read, which
            ' would otherwise throw; both cases share one trace message.
            If obj Is Nothing OrElse [arg1] Is Nothing Then
                SalTrace.WriteLine("Odr", "PrepareProc", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                ' The handle receives the statement's SQLStatement member, not the SqlStatement
                ' object that ExecuteProc passes.
                Return obj.OdrPrepareProc([arg1].SQLStatement, [arg2], useErrException)
            End If
        End Function

    End Class

End Namespace
