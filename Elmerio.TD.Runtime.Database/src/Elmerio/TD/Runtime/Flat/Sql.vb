' Exposes the database runtime as flat shared functions that take a handle or connection object
' and forward to that object's own method, returning its Boolean or Long result. Many operations
' come as overload families. The shorter forms fill in a Nothing context and False for
' useErrException and delegate to the longest form. That longest form checks for a Nothing handle,
' writes a Warning trace tagged "Sql" with the operation name, and returns False instead of
' calling through. ByRef arguments are passed straight on, so values the handle assigns reach the
' caller's variables. Error codes, the last statement text and long bind types are read through
' shared SqlHandle members rather than an instance.
Option Explicit On
Option Strict On

Imports Elmerio.TD.Runtime.Database
Imports System.Data.SqlClient
Imports Elmerio.TD.Runtime.SalSystem

Namespace Global.Elmerio.TD.Runtime.Flat
    ''' <summary>
    ''' Holds only Shared members. NotInheritable and the private constructor stop it from being
    ''' subclassed or created, so every call goes through the class name, as in Sql.Commit(h).
    ''' </summary>
    Public NotInheritable Class Sql

#Region " Constructors "

        ''' <summary>
        ''' Private so no code outside the class can create an instance with New; the class has no
        ''' fields to initialize.
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

#End Region

#Region " Global Section "

        Public Shared Function SqlWriteConnectionString(ByVal arg0 As String, _
                                                        ByVal arg1 As String, _
                                                        ByVal arg2 As String, _
                                                        ByVal arg3 As String) As Boolean
        End Function

        Public Shared Function SqlGetConnectionStrings(ByVal arg0 As String, _
                                                       ByVal arg1 As String, _
                                                       ByVal arg2 As String, _
                                                       ByVal arg3 As String) As Long
        End Function

        Public Shared Function SqlDeleteConnectionString(ByVal arg0 As String, _
                                                        ByVal arg1 As String, _
                                                        ByVal arg2 As String) As Boolean
        End Function

        ''' <summary>
        ''' Fills the three ByRef outputs from the handle's own statement error info. For a Nothing
        ''' handle it returns False without any trace, and the caller's variables keep whatever they
        ''' held before the call.
        ''' </summary>
        Public Shared Function SqlGetStatementErrorInfo(ByVal obj As SqlHandle, _
                                                        ByRef numErrorNumber As Long, _
                                                        ByRef strErrorDescription As String, _
                                                        ByRef strSqlState As String) As Boolean
            If obj Is Nothing Then
                Return False
            End If
            Return obj.SqlGetStatementErrorInfo(numErrorNumber, strErrorDescription, strSqlState)
        End Function

        Public Shared Function SqlListConnections(ByVal arg0 As String, _
                                                  ByVal arg1 As String, _
                                                  ByVal arg2 As String) As Long
        End Function

        ''' <summary>
        ''' Reports whether an ini file was found and passes its name back through the ByRef arg0,
        ''' overwriting the caller's value in every case.
        ''' </summary>
        Public Shared Function SqlFindIniFile(ByRef arg0 As String) As Boolean
            ' A new SqlIniCommon is created on each call, so this function keeps nothing between
            ' calls.
            arg0 = New SqlIniCommon().GetExistingIniFilename()
            ' Returns True only when a non-empty name came back. VB string comparison treats
            ' Nothing like an empty string, so a Nothing result also gives False.
            Return arg0 <> String.Empty
        End Function

        ''' <summary>
        ''' Passes the name and statement text to the handle unchanged and returns its result. The
        ''' handle is dereferenced directly, so a Nothing handle raises NullReferenceException here
        ''' instead of producing the usual False and trace.
        ''' </summary>
        Public Shared Function SqlStore(ByVal hSql As SqlHandle, _
                                        ByVal strName As String, _
                                        ByVal sqlStatement As String) As Boolean
            Return (hSql.SqlStore(strName, sqlStatement))
        End Function

        ''' <summary>
        ''' Forwards the stored-statement name plus the bind and into list strings as given, so
        ''' their format is whatever the handle's SqlRetrieve accepts. As with SqlStore, there is no
        ''' Nothing guard before the call.
        ''' </summary>
        Public Shared Function SqlRetrieve(ByVal hSql As SqlHandle, _
                                           ByVal strName As String, _
                                           ByVal strBindList As String, _
                                           ByVal strIntoList As String) As Boolean
            Return (hSql.SqlRetrieve(strName, strBindList, strIntoList))
        End Function

        ''' <summary>
        ''' A Nothing handle gives a Warning trace and False. Otherwise the handle receives itself,
        ''' the ByRef plan string and the SalDecimal length, and whatever it writes into strPlan
        ''' returns to the caller.
        ''' </summary>
        Public Shared Function SqlExecutionPlan(ByVal hSql As SqlHandle, _
                                                ByRef strPlan As String, _
                                                ByVal nLength As SalDecimal) As Boolean
            If hSql Is Nothing Then
                SalTrace.WriteLine("Sql", "ExecutionPlan", "SqlHandle is null", TraceLevel.Warning)
                Return False
            End If
            Return (hSql.SqlExecutionPlan(hSql, strPlan, nLength))
        End Function

        ''' <summary>
        ''' Returns the shared LastError value of the SqlHandle type. The namespace is spelled out
        ''' because VB names are case-insensitive, so the parameter sqlHandle would otherwise shadow
        ''' the type SqlHandle inside this method.
        ''' </summary>
        Public Shared Function SqlError(ByVal sqlHandle As SqlHandle) As Long
            Return Elmerio.TD.Runtime.Database.SqlHandle.LastError
        End Function

        ''' <summary>
        ''' The handle is needed for the Nothing check. The error number and text are then written
        ''' into the ByRef arguments by the shared SqlHandle.GetError.
        ''' </summary>
        Public Shared Function GetError(ByVal sqlHandle As SqlHandle, _
                                        ByRef ErrorNumber As SalLong, _
                                        ByRef ErrorText As String) As Boolean
            ' sqlhandle is the sqlHandle parameter, since VB ignores case in identifiers.
            If sqlhandle Is Nothing Then
                SalTrace.WriteLine("Sql", "GetError", "SqlHandle is null", TraceLevel.Warning)
                Return False
            End If

            ' Fully qualified for the same shadowing reason as in SqlError. Without the namespace,
            ' SqlHandle would resolve to the parameter, not the type.
            Return Elmerio.TD.Runtime.Database.SqlHandle.GetError(ErrorNumber, ErrorText)
        End Function

        ''' <summary>
        ''' An exception thrown by Rollback does not propagate: it becomes False plus an Error-level
        ''' trace with the full exception text. A Nothing session takes the same path, because the
        ''' NullReferenceException from the call is caught as an Exception.
        ''' </summary>
        Public Shared Function RollbackSession(ByVal sqlSession As SalConnection) As Boolean
            Try
                sqlSession.Rollback()
            Catch ex As Exception
                SalTrace.WriteLine("Sql", "RollbackSession", _
                                   "Error rolling back transaction " & ex.ToString, System.Diagnostics.TraceLevel.Error)
                Return False
            End Try
            ' Reached only when Rollback returned without throwing.
            Return True
        End Function

#End Region

#Region " Core Functions "

        ''' <summary>
        ''' Has a single overload with no useErrException flag. A Nothing handle gives False with a
        ''' Warning trace; otherwise the handle's Boolean result is returned as it is.
        ''' </summary>
        Public Shared Function CloseAllSPResultSets(ByVal obj As SqlHandle) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "CloseAllSPResultSets", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.CloseAllSPResultSets())
        End Function

        ''' <summary>
        ''' Supplies False for useErrException. Callers that need True must use the two-argument
        ''' overload.
        ''' </summary>
        Public Shared Function Commit(ByVal obj As SqlHandle) As Boolean
            Return (Sql.Commit(obj, False))
        End Function

        ''' <summary>
        ''' The Nothing check runs before the flag is looked at. So even with useErrException True,
        ''' a Nothing handle only produces a trace and False, with no call into the handle.
        ''' </summary>
        Public Shared Function Commit(ByVal obj As SqlHandle, _
                                      ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "Commit", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.Commit(useErrException))
        End Function

        ''' <summary>
        ''' Works on the connection object rather than a statement handle. Compare RollbackSession,
        ''' which has no Nothing check and instead reports failures from a Catch block.
        ''' </summary>
        Public Shared Function CommitSession(ByVal obj As SalConnection) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "CommitSession", "Object is null", TraceLevel.Warning)
                Return False
            End If

            Return (obj.CommitSession())
        End Function

        ''' <summary>
        ''' Sends a fixed False as the fourth argument to the handle. The connection string,
        ''' provider invariant name and SalLong provider value are passed on untouched.
        ''' </summary>
        Public Shared Function ConnectDotNet(ByVal obj As SqlHandle, _
                                             ByVal connectionString As String, _
                                             ByVal providerInvariant As String, _
                                             ByVal provider As SalLong) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "Connect", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.ConnectDotNet(connectionString, providerInvariant, provider, False))
        End Function

        ''' <summary>
        ''' Unlike the other overload families here, this form repeats the Nothing check instead of
        ''' having the shorter form delegate to it. When the guard changes, both ConnectDotNet
        ''' bodies must be edited together.
        ''' </summary>
        Public Shared Function ConnectDotNet(ByVal obj As SqlHandle, _
                                             ByVal connectionString As String, _
                                             ByVal providerInvariant As String, _
                                             ByVal provider As SalLong, _
                                             ByVal useErrorException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "Connect", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.ConnectDotNet(connectionString, providerInvariant, provider, useErrorException))
        End Function

        ''' <summary>
        ''' Delegates with useErrException False to the two-argument Connect, which holds the only
        ''' Nothing check for this family.
        ''' </summary>
        Public Shared Function Connect(ByVal obj As SqlHandle) As Boolean
            Return (Sql.Connect(obj, False))
        End Function

        ''' <summary>
        ''' Whether the connection opens is decided entirely by the handle's Connect; this wrapper
        ''' adds only the Nothing guard and trace.
        ''' </summary>
        Public Shared Function Connect(ByVal obj As SqlHandle, _
                                       ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "Connect", "Object is null", TraceLevel.Warning)
                Return False
            End If

            Return (obj.Connect(useErrException))
        End Function

        ''' <summary>
        ''' Four overloads cover every combination of an optional context and an optional flag. Each
        ''' passes Nothing for a missing context and False for a missing flag to the three-argument
        ''' form.
        ''' </summary>
        Public Shared Function ContextClear(ByVal obj As SqlHandle) As Boolean
            Return (Sql.ContextClear(obj, Nothing, False))
        End Function

        Public Shared Function ContextClear(ByVal obj As SqlHandle, _
                                            ByVal useErrException As Boolean) As Boolean
            Return (Sql.ContextClear(obj, Nothing, useErrException))
        End Function

        Public Shared Function ContextClear(ByVal obj As SqlHandle, _
                                            ByVal hContext As SalContext) As Boolean
            Return (Sql.ContextClear(obj, hContext, False))
        End Function

        ''' <summary>
        ''' Only obj is checked. hContext may be Nothing and is handed to the handle as given, as
        ''' the shorter overloads do when no context is supplied.
        ''' </summary>
        Public Shared Function ContextClear(ByVal obj As SqlHandle, _
                                            ByVal hContext As SalContext, _
                                            ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "ContextClear", "Object is null", TraceLevel.Warning)
                Return False
            End If

            Return (obj.ContextClear(hContext, useErrException))
        End Function

        ''' <summary>
        ''' Same overload layout as ContextClear: context defaults to Nothing and the flag to False,
        ''' all ending in the three-argument form.
        ''' </summary>
        Public Shared Function ContextSet(ByVal obj As SqlHandle) As Boolean
            Return (Sql.ContextSet(obj, Nothing, False))
        End Function

        Public Shared Function ContextSet(ByVal obj As SqlHandle, _
                                          ByVal useErrException As Boolean) As Boolean
            Return (Sql.ContextSet(obj, Nothing, useErrException))
        End Function

        Public Shared Function ContextSet(ByVal obj As SqlHandle, _
                                          ByVal hContext As SalContext) As Boolean
            Return (Sql.ContextSet(obj, hContext, False))
        End Function

        ''' <summary>
        ''' The one place in the ContextSet family where a Nothing handle is caught. A Nothing
        ''' context is not checked and goes to the handle as it is.
        ''' </summary>
        Public Shared Function ContextSet(ByVal obj As SqlHandle, _
                                          ByVal hContext As SalContext, _
                                          ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "ContextSet", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.ContextSet(hContext, useErrException))
        End Function

        ''' <summary>
        ''' Only the statement handle is checked; the SalConnection argument may be Nothing and is
        ''' forwarded unchanged. The connection comes first here and the handle second, so callers
        ''' must not swap them.
        ''' </summary>
        Public Shared Function CreateStatement(ByVal arg1 As SalConnection, ByVal obj As SqlHandle) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "CreateStatement", "Object is null", TraceLevel.Warning)
                Return False
            End If

            Return (obj.CreateStatement(arg1))
        End Function

        ''' <summary>
        ''' Uses False for the flag and relies on the two-argument Disconnect for the Nothing check.
        ''' </summary>
        Public Shared Function Disconnect(ByVal obj As SqlHandle) As Boolean
            Return (Sql.Disconnect(obj, False))
        End Function

        ''' <summary>
        ''' Returns the handle's own Disconnect result unchanged once the handle is known to exist.
        ''' </summary>
        Public Shared Function Disconnect(ByVal obj As SqlHandle, _
                                          ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "Disconnect", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.Disconnect(useErrException))
        End Function

        Public Shared Function DropStoredCmd(ByVal obj As SqlHandle, _
                                             ByVal cmd As String) As Boolean
        End Function

        ''' <summary>
        ''' CType gives Nothing the SalContext type. This makes explicit which parameter the Nothing
        ''' fills when the call is matched against the Execute overloads.
        ''' </summary>
        Public Shared Function Execute(ByVal obj As SqlHandle) As Boolean
            Return (Sql.Execute(obj, CType(Nothing, SalContext), False))
        End Function

        Public Shared Function Execute(ByVal obj As SqlHandle, _
                                       ByVal useErrException As Boolean) As Boolean
            Return (Sql.Execute(obj, CType(Nothing, SalContext), useErrException))
        End Function

        Public Shared Function Execute(ByVal obj As SqlHandle, _
                                       ByVal hContext As SalContext) As Boolean
            Return (Sql.Execute(obj, hContext, False))
        End Function

        ''' <summary>
        ''' Every Execute overload funnels here, so this is the only place that adds behaviour
        ''' around the handle's Execute.
        ''' </summary>
        Public Shared Function Execute(ByVal obj As SqlHandle, _
                                       ByVal hContext As SalContext, _
                                       ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "Execute", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.Execute(hContext, useErrException))
        End Function

        ''' <summary>
        ''' FetchNext has two parallel families, one with a SalDecimal output and one with a SalLong
        ''' output. The static type of the caller's ByRef variable decides which family a call, and
        ''' its delegating calls, bind to.
        ''' </summary>
        Public Shared Function FetchNext(ByVal obj As SqlHandle, _
                                         ByRef arg1 As SalDecimal) As Boolean
            Return (Sql.FetchNext(obj, arg1, CType(Nothing, SalContext), False))
        End Function

        Public Shared Function FetchNext(ByVal obj As SqlHandle, _
                                         ByRef arg1 As SalDecimal, _
                                         ByVal useErrException As Boolean) As Boolean
            Return (Sql.FetchNext(obj, arg1, CType(Nothing, SalContext), useErrException))
        End Function

        Public Shared Function FetchNext(ByVal obj As SqlHandle, _
                                         ByRef arg1 As SalDecimal, _
                                         ByVal hContext As SalContext) As Boolean
            Return (Sql.FetchNext(obj, arg1, hContext, False))
        End Function

        ''' <summary>
        ''' arg1 is passed ByRef through each layer, so the value the handle assigns reaches the
        ''' caller's variable. A Nothing handle leaves that variable unchanged.
        ''' </summary>
        Public Shared Function FetchNext(ByVal obj As SqlHandle, _
                                         ByRef arg1 As SalDecimal, _
                                         ByVal hContext As SalContext, _
                                         ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "FetchNext", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.FetchNext(arg1, hContext, useErrException))
        End Function

        ''' <summary>
        ''' SalLong counterpart of the SalDecimal family above, with the same defaults: no context
        ''' and useErrException False.
        ''' </summary>
        Public Shared Function FetchNext(ByVal obj As SqlHandle, _
                                         ByRef arg1 As SalLong) As Boolean
            Return (Sql.FetchNext(obj, arg1, CType(Nothing, SalContext), False))
        End Function

        Public Shared Function FetchNext(ByVal obj As SqlHandle, _
                                         ByRef arg1 As SalLong, _
                                         ByVal useErrException As Boolean) As Boolean
            Return (Sql.FetchNext(obj, arg1, CType(Nothing, SalContext), useErrException))
        End Function

        Public Shared Function FetchNext(ByVal obj As SqlHandle, _
                                         ByRef arg1 As SalLong, _
                                         ByVal hContext As SalContext) As Boolean
            Return (Sql.FetchNext(obj, arg1, hContext, False))
        End Function

        ''' <summary>
        ''' Ends the SalLong FetchNext chain with the same guard and the same trace name as the
        ''' SalDecimal chain, so the trace does not show which output type was used.
        ''' </summary>
        Public Shared Function FetchNext(ByVal obj As SqlHandle, _
                                         ByRef arg1 As SalLong, _
                                         ByVal hContext As SalContext, _
                                         ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "FetchNext", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.FetchNext(arg1, hContext, useErrException))
        End Function

        ''' <summary>
        ''' Mirrors FetchNext overload for overload. Only the handle method called and the trace
        ''' name differ.
        ''' </summary>
        Public Shared Function FetchPrevious(ByVal obj As SqlHandle, _
                                             ByRef arg1 As SalDecimal) As Boolean
            Return (Sql.FetchPrevious(obj, arg1, CType(Nothing, SalContext), False))
        End Function

        Public Shared Function FetchPrevious(ByVal obj As SqlHandle, _
                                             ByRef arg1 As SalDecimal, _
                                             ByVal useErrException As Boolean) As Boolean
            Return (Sql.FetchPrevious(obj, arg1, CType(Nothing, SalContext), useErrException))
        End Function

        Public Shared Function FetchPrevious(ByVal obj As SqlHandle, _
                                             ByRef arg1 As SalDecimal, _
                                             ByVal hContext As SalContext) As Boolean
            Return (Sql.FetchPrevious(obj, arg1, hContext, False))
        End Function

        ''' <summary>
        ''' Final SalDecimal FetchPrevious form. The context and flag from the shorter overloads
        ''' arrive here already defaulted.
        ''' </summary>
        Public Shared Function FetchPrevious(ByVal obj As SqlHandle, _
                                             ByRef arg1 As SalDecimal, _
                                             ByVal hContext As SalContext, _
                                             ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "FetchPrevious", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.FetchPrevious(arg1, hContext, useErrException))
        End Function

        Public Shared Function FetchPrevious(ByVal obj As SqlHandle, _
                                             ByRef arg1 As SalLong) As Boolean
            Return (Sql.FetchPrevious(obj, arg1, CType(Nothing, SalContext), False))
        End Function

        Public Shared Function FetchPrevious(ByVal obj As SqlHandle, _
                                             ByRef arg1 As SalLong, _
                                             ByVal useErrException As Boolean) As Boolean
            Return (Sql.FetchPrevious(obj, arg1, CType(Nothing, SalContext), useErrException))
        End Function

        Public Shared Function FetchPrevious(ByVal obj As SqlHandle, _
                                             ByRef arg1 As SalLong, _
                                             ByVal hContext As SalContext) As Boolean
            Return (Sql.FetchPrevious(obj, arg1, hContext, False))
        End Function

        ''' <summary>
        ''' Final SalLong FetchPrevious form. arg1 stays ByRef so the handle's assignment returns to
        ''' the caller.
        ''' </summary>
        Public Shared Function FetchPrevious(ByVal obj As SqlHandle, _
                                             ByRef arg1 As SalLong, _
                                             ByVal hContext As SalContext, _
                                             ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "FetchPrevious", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.FetchPrevious(arg1, hContext, useErrException))
        End Function

        ''' <summary>
        ''' arg1 is a by-value Long forwarded unchanged; only arg2 is ByRef. Like FetchNext, the
        ''' output type, SalDecimal or SalLong, picks the family.
        ''' </summary>
        Public Shared Function FetchRow(ByVal obj As SqlHandle, _
                                        ByVal arg1 As Long, _
                                        ByRef arg2 As SalDecimal) As Boolean
            Return (Sql.FetchRow(obj, arg1, arg2, CType(Nothing, SalContext), False))
        End Function

        Public Shared Function FetchRow(ByVal obj As SqlHandle, _
                                        ByVal arg1 As Long, _
                                        ByRef arg2 As SalDecimal, _
                                        ByVal useErrException As Boolean) As Boolean
            Return (Sql.FetchRow(obj, arg1, arg2, CType(Nothing, SalContext), useErrException))
        End Function

        Public Shared Function FetchRow(ByVal obj As SqlHandle, _
                                        ByVal arg1 As Long, _
                                        ByRef arg2 As SalDecimal, _
                                        ByVal hContext As SalContext) As Boolean
            Return (Sql.FetchRow(obj, arg1, arg2, hContext, False))
        End Function

        ''' <summary>
        ''' The row argument is not range-checked here. Any Long, including zero or negative,
        ''' reaches the handle's FetchRow as it is.
        ''' </summary>
        Public Shared Function FetchRow(ByVal obj As SqlHandle, _
                                        ByVal arg1 As Long, _
                                        ByRef arg2 As SalDecimal, _
                                        ByVal hContext As SalContext, _
                                        ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "FetchRow", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.FetchRow(arg1, arg2, hContext, useErrException))
        End Function

        Public Shared Function FetchRow(ByVal obj As SqlHandle, _
                                        ByVal arg1 As Long, _
                                        ByRef arg2 As SalLong) As Boolean
            Return (Sql.FetchRow(obj, arg1, arg2, CType(Nothing, SalContext), False))
        End Function

        Public Shared Function FetchRow(ByVal obj As SqlHandle, _
                                        ByVal arg1 As Long, _
                                        ByRef arg2 As SalLong, _
                                        ByVal useErrException As Boolean) As Boolean
            Return (Sql.FetchRow(obj, arg1, arg2, CType(Nothing, SalContext), useErrException))
        End Function

        Public Shared Function FetchRow(ByVal obj As SqlHandle, _
                                        ByVal arg1 As Long, _
                                        ByRef arg2 As SalLong, _
                                        ByVal hContext As SalContext) As Boolean
            Return (Sql.FetchRow(obj, arg1, arg2, hContext, False))
        End Function

        ''' <summary>
        ''' SalLong end of the FetchRow chain, with the same guard as the SalDecimal form above.
        ''' </summary>
        Public Shared Function FetchRow(ByVal obj As SqlHandle, _
                                        ByVal arg1 As Long, _
                                        ByRef arg2 As SalLong, _
                                        ByVal hContext As SalContext, _
                                        ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "FetchRow", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.FetchRow(arg1, arg2, hContext, useErrException))
        End Function

        Public Shared Function GetCmdOrRowsetPtr(ByVal obj As SqlHandle, _
                                                 ByVal val As Boolean, _
                                                 ByRef ptr As Long) As Boolean
        End Function

        Public Shared Function GetDSOrSessionPtr(ByVal obj As SqlHandle, _
                                                 ByVal val As Boolean, _
                                                 ByRef ptr As Long) As Boolean
        End Function

        ''' <summary>
        ''' arg1 is ByRef, so the command text the handle supplies lands in the caller's string. On
        ''' a Nothing handle the string is left as it was.
        ''' </summary>
        Public Shared Function GetCommandText(ByVal obj As SqlHandle, _
                                              ByRef arg1 As String) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "GetCommandText", "Object is null", TraceLevel.Warning)
                Return False
            End If

            Return (obj.GetCommandText(arg1))
        End Function

        Public Shared Function GetCursor(ByVal obj As SqlHandle) As Long
        End Function

        Public Shared Function GetErrorPosition(ByVal obj As SqlHandle, _
                                                ByRef pos As Long) As Boolean
        End Function

        ''' <summary>
        ''' Needs no handle argument. The text comes from the shared SqlHandle.GetLastStatement, not
        ''' from any particular handle instance.
        ''' </summary>
        Public Shared Function GetLastStatement() As String
            Return SqlHandle.GetLastStatement()
        End Function

        ''' <summary>
        ''' Delegates with the flag set to False; the SalDecimal output type selects this pair of
        ''' overloads.
        ''' </summary>
        Public Shared Function GetModifiedRows(ByVal obj As SqlHandle, _
                                               ByRef arg1 As SalDecimal) As Boolean
            Return (Sql.GetModifiedRows(obj, arg1, False))
        End Function

        ''' <summary>
        ''' The handle's count is written into the ByRef arg1. After a Nothing-handle return, arg1
        ''' keeps its previous value, so callers should check the Boolean before reading it.
        ''' </summary>
        Public Shared Function GetModifiedRows(ByVal obj As SqlHandle, _
                                               ByRef arg1 As SalDecimal, _
                                               ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "GetModifiedRows", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.GetModifiedRows(arg1, useErrException))
        End Function

        Public Shared Function GetModifiedRows(ByVal obj As SqlHandle, _
                                               ByRef arg1 As SalLong) As Boolean
            Return (Sql.GetModifiedRows(obj, arg1, False))
        End Function

        ''' <summary>
        ''' SalLong form of the same operation, with identical guard and trace text.
        ''' </summary>
        Public Shared Function GetModifiedRows(ByVal obj As SqlHandle, _
                                               ByRef arg1 As SalLong, _
                                               ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "GetModifiedRows", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.GetModifiedRows(arg1, useErrException))
        End Function

        ''' <summary>
        ''' Two-form family whose short form passes False for the flag.
        ''' </summary>
        Public Shared Function GetNextSPResultSet(ByVal obj As SqlHandle, _
                                                  ByVal intoList As String, _
                                                  ByRef bEndOfRS As Boolean) As Boolean
            Return (Sql.GetNextSPResultSet(obj, intoList, bEndOfRS, False))
        End Function

        ''' <summary>
        ''' Forwards to the handle's OdrGetNextResults, not a method with the same name. intoList is
        ''' passed by value and bEndOfRS is ByRef, so the handle's value for it returns to the
        ''' caller.
        ''' </summary>
        Public Shared Function GetNextSPResultSet(ByVal obj As SqlHandle, _
                                                  ByVal intoList As String, _
                                                  ByRef bEndOfRS As Boolean, _
                                                  ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "GetModifiedRows", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.OdrGetNextResults(intoList, bEndOfRS, useErrException))
        End Function

        ''' <summary>
        ''' The parameter selector arg1 is by value, while arg2 and arg3 are ByRef outputs;
        ''' SalDecimal here selects the decimal family.
        ''' </summary>
        Public Shared Function GetParameter(ByVal obj As SqlHandle, _
                                            ByVal arg1 As Long, _
                                            ByRef arg2 As SalDecimal, _
                                            ByRef arg3 As String) As Boolean
            Return (Sql.GetParameter(obj, arg1, arg2, arg3, False))
        End Function

        ''' <summary>
        ''' A Nothing handle leaves both arg2 and arg3 as the caller passed them.
        ''' </summary>
        Public Shared Function GetParameter(ByVal obj As SqlHandle, _
                                            ByVal arg1 As Long, _
                                            ByRef arg2 As SalDecimal, _
                                            ByRef arg3 As String, _
                                            ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "GetParameter", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.GetParameter(arg1, arg2, arg3, useErrException))
        End Function

        Public Shared Function GetParameter(ByVal obj As SqlHandle, _
                                            ByVal arg1 As Long, _
                                            ByRef arg2 As SalLong, _
                                            ByRef arg3 As String) As Boolean
            Return (Sql.GetParameter(obj, arg1, arg2, arg3, False))
        End Function

        ''' <summary>
        ''' SalLong counterpart. The string output arg3 has the same type in both families, so only
        ''' arg2's type tells them apart.
        ''' </summary>
        Public Shared Function GetParameter(ByVal obj As SqlHandle, _
                                            ByVal arg1 As Long, _
                                            ByRef arg2 As SalLong, _
                                            ByRef arg3 As String, _
                                            ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "GetParameter", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.GetParameter(arg1, arg2, arg3, useErrException))
        End Function

        ''' <summary>
        ''' Returns both kinds of value in one call: nCurrValue and sCurrValue are both ByRef, and
        ''' bNumber is passed through unchanged. There is no useErrException form of this function.
        ''' </summary>
        Public Shared Function GetParameterAll(ByVal obj As SqlHandle, _
                                               ByVal parameterToSet As Long, _
                                               ByRef nCurrValue As SalDecimal, _
                                               ByRef sCurrValue As String, _
                                               ByVal bNumber As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "GetParameterAll", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.GetParameterAll(parameterToSet, nCurrValue, sCurrValue, bNumber))
        End Function

        ''' <summary>
        ''' Short form passing False for the flag into the SalDecimal GetResultSetCount.
        ''' </summary>
        Public Shared Function GetResultSetCount(ByVal obj As SqlHandle, _
                                                 ByRef arg1 As SalDecimal) As Boolean
            Return (Sql.GetResultSetCount(obj, arg1, False))
        End Function

        ''' <summary>
        ''' The count comes back through arg1 only when the handle exists. Otherwise arg1 is
        ''' untouched and False is returned.
        ''' </summary>
        Public Shared Function GetResultSetCount(ByVal obj As SqlHandle, _
                                                 ByRef arg1 As SalDecimal, _
                                                 ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "GetResultSetCount", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.GetResultSetCount(arg1, useErrException))
        End Function

        Public Shared Function GetResultSetCount(ByVal obj As SqlHandle, _
                                                 ByRef arg1 As SalLong) As Boolean
            Return (Sql.GetResultSetCount(obj, arg1, False))
        End Function

        ''' <summary>
        ''' SalLong form, kept separate so callers holding either numeric type can receive the count
        ''' without a conversion.
        ''' </summary>
        Public Shared Function GetResultSetCount(ByVal obj As SqlHandle, _
                                                 ByRef arg1 As SalLong, _
                                                 ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "GetResultSetCount", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.GetResultSetCount(arg1, useErrException))
        End Function

        ''' <summary>
        ''' flag is ByRef; the handle sets it, and a Nothing handle leaves it unchanged.
        ''' </summary>
        Public Shared Function GetRollbackFlag(ByVal obj As SqlHandle, _
                                               ByRef flag As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "GetRollbackFlag", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.GetRollbackFlag(flag))
        End Function

        Public Shared Function OraPLSQLStringBindType(ByVal obj As SqlHandle, _
                                                      ByVal bindName As String, _
                                                      ByVal bindType As Long) As Boolean
        End Function

        ''' <summary>
        ''' arg1 is ByRef, so the SalConnection the handle supplies replaces the caller's variable.
        ''' That object can then go to the connection-level functions here, such as CommitSession,
        ''' RollbackSession and the session parameter calls.
        ''' </summary>
        Public Shared Function GetSessionHandle(ByVal obj As SqlHandle, _
                                                ByRef arg1 As SalConnection) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "GetSessionHandle", "Object is null", TraceLevel.Warning)
                Return False
            End If

            Return (obj.GetSessionHandle(arg1))
        End Function

        ''' <summary>
        ''' Checks the SalConnection rather than a statement handle. arg1 is by value, while arg2
        ''' and arg3 are ByRef outputs typed as plain Long and String, unlike the SalLong and
        ''' SalDecimal outputs of the handle-level getters.
        ''' </summary>
        Public Shared Function GetSessionParameter(ByVal obj As SalConnection, _
                                                   ByVal arg1 As Long, _
                                                   ByRef arg2 As Long, _
                                                   ByRef arg3 As String) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "GetSessionParameter", "Object is null", TraceLevel.Warning)
                Return False
            End If

            Return (obj.GetSessionParameter(arg1, arg2, arg3))
        End Function

        ''' <summary>
        ''' Follows the Execute layout: typed Nothing context and False flag, delegating to the
        ''' three-argument form.
        ''' </summary>
        Public Shared Function OraPLSQLExecute(ByVal obj As SqlHandle) As Boolean
            Return (Sql.OraPLSQLExecute(obj, CType(Nothing, SalContext), False))
        End Function

        Public Shared Function OraPLSQLExecute(ByVal obj As SqlHandle, _
                                               ByVal useErrException As Boolean) As Boolean
            Return (Sql.OraPLSQLExecute(obj, CType(Nothing, SalContext), useErrException))
        End Function

        Public Shared Function OraPLSQLExecute(ByVal obj As SqlHandle, _
                                               ByVal hContext As SalContext) As Boolean
            Return (Sql.OraPLSQLExecute(obj, hContext, False))
        End Function

        ''' <summary>
        ''' All four OraPLSQLExecute overloads reach the handle only through this body.
        ''' </summary>
        Public Shared Function OraPLSQLExecute(ByVal obj As SqlHandle, _
                                               ByVal hContext As SalContext, _
                                               ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "OraPLSQLExecute", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.OraPLSQLExecute(hContext, useErrException))
        End Function

        ''' <summary>
        ''' Single optional argument, the flag, which defaults to False.
        ''' </summary>
        Public Shared Function OraPLSQLPrepare(ByVal obj As SqlHandle, _
                                               ByVal arg1 As SqlStatement) As Boolean
            Return (Sql.OraPLSQLPrepare(obj, arg1, False))
        End Function

        ''' <summary>
        ''' The SqlStatement is forwarded without inspection; an empty or Nothing statement is left
        ''' to the handle.
        ''' </summary>
        Public Shared Function OraPLSQLPrepare(ByVal obj As SqlHandle, _
                                               ByVal arg1 As SqlStatement, _
                                               ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "OraPLSQLPrepare", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.OraPLSQLPrepare(arg1, useErrException))
        End Function

        ''' <summary>
        ''' The two three-argument overloads differ only in the third parameter's type, SalContext
        ''' or Boolean. VB picks between them by the static type of what the caller passes.
        ''' </summary>
        Public Shared Function PLSQLCommand(ByVal obj As SqlHandle, _
                                            ByVal arg1 As SqlStatement) As Boolean
            Return (Sql.PLSQLCommand(obj, arg1, CType(Nothing, SalContext), False))
        End Function

        Public Shared Function PLSQLCommand(ByVal obj As SqlHandle, _
                                            ByVal arg1 As SqlStatement, _
                                            ByVal hContext As SalContext) As Boolean
            Return (Sql.PLSQLCommand(obj, arg1, hContext, False))
        End Function

        Public Shared Function PLSQLCommand(ByVal obj As SqlHandle, _
                                            ByVal arg1 As SqlStatement, _
                                            ByVal useErrException As Boolean) As Boolean
            Return (Sql.PLSQLCommand(obj, arg1, CType(Nothing, SalContext), useErrException))
        End Function

        ''' <summary>
        ''' Adds a fixed True as the handle's fourth argument, which no overload here lets callers
        ''' change.
        ''' </summary>
        Public Shared Function PLSQLCommand(ByVal obj As SqlHandle, _
                                            ByVal arg1 As SqlStatement, _
                                            ByVal hContext As SalContext, _
                                            ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "PLSQLCommand", "Object is null", TraceLevel.Warning)
                Return False
            End If

            Return (obj.PLSQLCommand(arg1, hContext, useErrException, True))
        End Function

        ''' <summary>
        ''' Defaults the flag to False and delegates to the guarded two-argument Prepare.
        ''' </summary>
        Public Shared Function Prepare(ByVal obj As SqlHandle, _
                                       ByVal arg1 As SqlStatement) As Boolean
            Return (Sql.Prepare(obj, arg1, False))
        End Function

        Public Shared Function Prepare(ByVal obj As SqlHandle, _
                                       ByVal arg1 As SqlStatement, _
                                       ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "Prepare", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.Prepare(arg1, useErrException))
        End Function

        ''' <summary>
        ''' Same four-way overload layout as Execute, but each form also carries the SqlStatement.
        ''' </summary>
        Public Shared Function PrepareAndExecute(ByVal obj As SqlHandle, _
                                                 ByVal arg1 As SqlStatement) As Boolean
            Return (Sql.PrepareAndExecute(obj, arg1, CType(Nothing, SalContext), False))
        End Function

        Public Shared Function PrepareAndExecute(ByVal obj As SqlHandle, _
                                                 ByVal arg1 As SqlStatement, _
                                                 ByVal useErrException As Boolean) As Boolean
            Return (Sql.PrepareAndExecute(obj, arg1, CType(Nothing, SalContext), useErrException))
        End Function

        Public Shared Function PrepareAndExecute(ByVal obj As SqlHandle, _
                                                 ByVal arg1 As SqlStatement, _
                                                 ByVal hContext As SalContext) As Boolean
            Return (Sql.PrepareAndExecute(obj, arg1, hContext, False))
        End Function

        ''' <summary>
        ''' One call to the handle's PrepareAndExecute, not separate Prepare and Execute calls from
        ''' this class, so any work between the two steps belongs to the handle.
        ''' </summary>
        Public Shared Function PrepareAndExecute(ByVal obj As SqlHandle, _
                                                 ByVal arg1 As SqlStatement, _
                                                 ByVal hContext As SalContext, _
                                                 ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "PrepareAndExecute", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.PrepareAndExecute(arg1, hContext, useErrException))
        End Function

        ''' <summary>
        ''' arg2 is a by-value string forwarded unchanged with the statement.
        ''' </summary>
        Public Shared Function PrepareSP(ByVal obj As SqlHandle, _
                                         ByVal arg1 As SqlStatement, _
                                         ByVal arg2 As String) As Boolean
            Return (Sql.PrepareSP(obj, arg1, arg2, False))
        End Function

        Public Shared Function PrepareSP(ByVal obj As SqlHandle, _
                                         ByVal arg1 As SqlStatement, _
                                         ByVal arg2 As String, _
                                         ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "PrepareSP", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.PrepareSP(arg1, arg2, useErrException))
        End Function

        ''' <summary>
        ''' Single overload; arg1 is passed as a plain Long with no range check here.
        ''' </summary>
        Public Shared Function SetInMessage(ByVal obj As SqlHandle, _
                                            ByVal arg1 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "SetInMessage", "Object is null", TraceLevel.Warning)
                Return False
            End If

            Return (obj.SetInMessage(arg1))
        End Function

        ''' <summary>
        ''' Short form with the flag False. The isolation level string reaches the handle exactly as
        ''' written, with no validation in this class.
        ''' </summary>
        Public Shared Function SetIsolationLevel(ByVal obj As SqlHandle, _
                                                 ByVal arg1 As String) As Boolean
            Return (Sql.SetIsolationLevel(obj, arg1, False))
        End Function

        Public Shared Function SetIsolationLevel(ByVal obj As SqlHandle, _
                                                 ByVal arg1 As String, _
                                                 ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "SetIsolationLevel", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.SetIsolationLevel(arg1, useErrException))
        End Function

        ''' <summary>
        ''' The timeout value is forwarded unchanged, so zero or negative values are interpreted
        ''' only by the handle.
        ''' </summary>
        Public Shared Function SetLockTimeout(ByVal obj As SqlHandle, ByVal arg1 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "SetLockTimeout", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.SetLockTimeout(arg1))
        End Function

        ''' <summary>
        ''' Needs no handle: it calls the shared SqlHandle.SetLongBindDatatype with both Longs
        ''' unchanged.
        ''' </summary>
        Public Shared Function SetLongBindDatatype(ByVal oneBasedParam As Long, _
                                                   ByVal bindType As Long) As Boolean
            Return SqlHandle.SetLongBindDatatype(oneBasedParam, bindType)
        End Function

        ''' <summary>
        ''' Counterpart of SetInMessage, with the same single-overload guard.
        ''' </summary>
        Public Shared Function SetOutMessage(ByVal obj As SqlHandle, _
                                             ByVal arg1 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "SetOutMessage", "Object is null", TraceLevel.Warning)
                Return False
            End If

            Return (obj.SetOutMessage(arg1))
        End Function

        ''' <summary>
        ''' arg2 and arg3 are by value here, unlike GetParameter, whose matching arguments are ByRef
        ''' outputs.
        ''' </summary>
        Public Shared Function SetParameter(ByVal obj As SqlHandle, _
                                            ByVal arg1 As Long, _
                                            ByVal arg2 As Long, _
                                            ByVal arg3 As String) As Boolean
            Return (Sql.SetParameter(obj, arg1, arg2, arg3, False))
        End Function

        Public Shared Function SetParameter(ByVal obj As SqlHandle, _
                                            ByVal arg1 As Long, _
                                            ByVal arg2 As Long, _
                                            ByVal arg3 As String, _
                                            ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "SetParameter", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.SetParameter(arg1, arg2, arg3, useErrException))
        End Function

        ''' <summary>
        ''' Write-side counterpart of GetParameterAll, with both the number and the string supplied
        ''' by value alongside bNumber.
        ''' </summary>
        Public Shared Function SetParameterAll(ByVal obj As SqlHandle, _
                                               ByVal parameterToSet As Long, _
                                               ByVal newValueNum As Long, _
                                               ByVal newValueStr As String, _
                                               ByVal bNumber As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "SetParameterAll", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.SetParameterAll(parameterToSet, newValueNum, newValueStr, bNumber))
        End Function

        ''' <summary>
        ''' The Boolean arg1 is the value being set, while the optional second Boolean is the flag.
        ''' The two-argument form therefore always treats its Boolean as arg1.
        ''' </summary>
        Public Shared Function SetResultSet(ByVal obj As SqlHandle, _
                                            ByVal arg1 As Boolean) As Boolean
            Return (Sql.SetResultSet(obj, arg1, False))
        End Function

        Public Shared Function SetResultSet(ByVal obj As SqlHandle, _
                                            ByVal arg1 As Boolean, _
                                            ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "SetResultSet", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.SetResultSet(arg1, useErrException))
        End Function

        ''' <summary>
        ''' Connection-level counterpart of GetSessionParameter. All three arguments after the
        ''' connection are by value.
        ''' </summary>
        Public Shared Function SetSessionParameter(ByVal obj As SalConnection, _
                                                   ByVal arg1 As Long, _
                                                   ByVal arg2 As Long, _
                                                   ByVal arg3 As String) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "SetSessionParameter", "Object is null", TraceLevel.Warning)
                Return False
            End If

            Return (obj.SetSessionParameter(arg1, arg2, arg3))
        End Function

        ''' <summary>
        ''' Same context-and-flag defaults as Execute, ending in the three-argument VarSetup.
        ''' </summary>
        Public Shared Function VarSetup(ByVal obj As SqlHandle) As Boolean
            Return (Sql.VarSetup(obj, CType(Nothing, SalContext), False))
        End Function

        Public Shared Function VarSetup(ByVal obj As SqlHandle, _
                                        ByVal useErrException As Boolean) As Boolean
            Return (Sql.VarSetup(obj, CType(Nothing, SalContext), useErrException))
        End Function

        Public Shared Function VarSetup(ByVal obj As SqlHandle, _
                                        ByVal hContext As SalContext) As Boolean
            Return (Sql.VarSetup(obj, hContext, False))
        End Function

        ''' <summary>
        ''' The only VarSetup body that touches the handle, so a guard or trace change needs to be
        ''' made just here.
        ''' </summary>
        Public Shared Function VarSetup(ByVal obj As SqlHandle, _
                                        ByVal hContext As SalContext, _
                                        ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "VarSetup", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.VarSetup(hContext, useErrException))
        End Function

#End Region

#Region " Supplimental functions "

        ''' <summary>
        ''' Opens by cursor name with the flag False; the name is not checked for Nothing or empty
        ''' here.
        ''' </summary>
        Public Shared Function SqlOpen(ByVal obj As SqlHandle, ByVal cursorName As String) As Boolean
            Return (Sql.SqlOpen(obj, cursorName, False))
        End Function

        ''' <summary>
        ''' Guarded form that forwards the cursor name and flag to the handle's SqlOpen.
        ''' </summary>
        Public Shared Function SqlOpen(ByVal obj As SqlHandle, ByVal cursorName As String, _
                                       ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "SqlOpen", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.SqlOpen(cursorName, useErrException))
        End Function

        ''' <summary>
        ''' Closing counterpart of SqlOpen, taking the same cursor name argument.
        ''' </summary>
        Public Shared Function SqlClose(ByVal obj As SqlHandle, ByVal cursorName As String) As Boolean
            Return (Sql.SqlClose(obj, cursorName, False))
        End Function

        ''' <summary>
        ''' Same guard as SqlOpen's full form, then forwards the name and flag to the handle's
        ''' SqlClose.
        ''' </summary>
        Public Shared Function SqlClose(ByVal obj As SqlHandle, ByVal cursorName As String, _
                                        ByVal useErrException As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("Sql", "SqlOpen", "Object is null", TraceLevel.Warning)
                Return False
            End If
            Return (obj.SqlClose(cursorName, useErrException))
        End Function

#End Region

    End Class
End Namespace
