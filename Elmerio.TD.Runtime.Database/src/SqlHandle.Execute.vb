' Runs prepared SQL statements on the handle's connection and keeps their results in the handle's
' dataset, table and row fields for later fetching. Execute is the hub: it checks the connection
' and the prepared flag, clears earlier results, binds parameters on a first run, applies
' substitutions, then branches on the statement type through either the remote adapter or the
' local provider implementation. Procedure results go into myDataSet with a 1-based result-set
' counter that OdrGetNextResults advances and CloseAllSPResultSets moves to the end. The
' ExecuteProc, PrepareAndExecute, PLSQLCommand and Reexecute entry points prepare or rebind as
' needed and then call Execute, which signals error 201 if no statement is prepared.
Option Strict Off
Option Explicit On


Imports Elmerio.TD.Runtime.SalSystem

Imports System.Data.Common

Imports Elmerio.TD.Runtime

Partial Public Class SqlHandle

    '----------------------------------------------------------------------------
    ' Module Variables

    '-- Is query in auto-commit mode?

    '-- Are we executing a prepared query?

    '-- The current result set

    '-- The current row in the result set.

    '-- Holds the number of rows modified by updates, inserts, or deletes.

    '-- ID of the current connection.

    '-- Current row count

    '-- ID of the current database.

    '-- The current query.

    '-- The first results table.

    '-- The complete results set.

    '-- Are we preparing results?

    '------------------------------------------------------------------------
    ' Shared variables for all instances of SqlHandle

    '-- Holds a collection of global variables for substitution (customer request)

    '-- The last database error number.

    '----------------------------------------------------------------------------
    Public Function OdrGetNextResults(ByVal intos As String, ByRef endOfResults As Boolean, ByVal newContext As SalContext, ByVal useErrException As Boolean) As Boolean
        ' Both outputs start False; only a move onto a further table returns True, and a handle
        ' with no dataset returns False without setting endOfResults.
        OdrGetNextResults = False
        endOfResults = False

        Try
            If Not myDataSet Is Nothing Then
                ' The counter is 1-based and Execute leaves it at 1 with table 0 current; with 3
                ' tables, successive calls move it to 2 and 3, and the next call makes it 4, which
                ' is past the count and ends the results.
                myCurrentResultSet = myCurrentResultSet + 1

                ' Past the last table the function still returns False; callers tell the end from
                ' an error by endOfResults.
                If myCurrentResultSet > myDataSet.Tables.Count Then
                    endOfResults = True
                Else

                    ' With dynamic binding the into list is rebuilt for the new result set's
                    ' columns, and IntoWereRegen records that this happened.
                    If myCurStatement.UseDynamicBinding Then
                        myCurStatement.RegenIntos(intos)
                        myCurStatement.IntoWereRegen = True
                    End If
                    ' Converts the 1-based counter to the 0-based table index and puts the row
                    ' position back to -1, the same value Execute sets before any fetch.
                    myDataTable = myDataSet.Tables(myCurrentResultSet - 1)
                    myCurrentRow = -1

                    Return True
                End If
            End If
        Catch ex As Exception
            ' Errors are handed to HandleException with the statement text, the current result and
            ' the error state fields of this handle.
            HandleException(ex, useErrException, myCurStatement.SQLStatement, OdrGetNextResults, lastKnownError, errorEventOff, Me)
        End Try

        Return OdrGetNextResults

    End Function

    ''' <summary>
    ''' Drops the procedure's result sets that are still to be fetched, so that fetching ends and
    ''' OdrGetNextResults reports the end of the results.
    ''' </summary>
    Friend Function CloseAllSPResultSets() As Boolean
        ' Swapping in an empty table drops the rows of the current set that were still to be
        ' fetched.
        myDataTable = New DataTable
        ' Setting the counter to the table count means the next OdrGetNextResults raises it to
        ' count + 1 and reports the end; with 3 tables it goes 3 then 4. myDataSet must not be
        ' Nothing here.
        myCurrentResultSet = myDataSet.Tables.Count
        myCurrentRow = -1
        Return True
    End Function

    '----------------------------------------------------------------------------
    Public Function ExecuteProc(ByVal newStatement As SqlStatement) As Boolean
        ' Overloads fill in an empty into list, no context and no exception mode, then call the
        ' full form.
        Return ExecuteProc(newStatement, String.Empty, Nothing, False)
    End Function
    Public Function ExecuteProc(ByVal newStatement As SqlStatement, ByVal strIntoList As String) As Boolean
        Return ExecuteProc(newStatement, strIntoList, Nothing, False)
    End Function
    Public Function ExecuteProc(ByVal newStatement As SqlStatement, ByVal hContext As SalContext) As Boolean
        Return ExecuteProc(newStatement, String.Empty, hContext, False)
    End Function
    Public Function ExecuteProc(ByVal newStatement As SqlStatement, ByVal strIntoList As String, ByVal hContext As SalContext) As Boolean
        Return ExecuteProc(newStatement, strIntoList, hContext, False)
    End Function
    Public Function ExecuteProc(ByVal newStatement As SqlStatement, ByVal useErrException As Boolean) As Boolean
        Return ExecuteProc(newStatement, String.Empty, Nothing, useErrException)
    End Function
    Public Function ExecuteProc(ByVal newStatement As SqlStatement, ByVal strIntoList As String, ByVal useErrException As Boolean) As Boolean
        Return ExecuteProc(newStatement, strIntoList, Nothing, useErrException)
    End Function
    Public Function ExecuteProc(ByVal newStatement As SqlStatement, ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean
        Return ExecuteProc(newStatement, String.Empty, hContext, useErrException)
    End Function
    Public Function ExecuteProc(ByVal newStatement As SqlStatement, ByVal strIntoList As String, ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean
        ' A reference check: running the same statement object again skips preparation and reuses
        ' its setup, while a different object is prepared first, and a failed prepare returns
        ' False before anything runs.
        If newStatement IsNot myCurStatement Then
            If Not PrepareProc(newStatement, strIntoList, useErrException) Then
                Return False
            End If
        End If
        Return Execute(hContext, useErrException)
    End Function

    '----------------------------------------------------------------------------
    Public Function OdrExecuteProc(ByVal newStatement As SqlStatement) As Boolean
        Return OdrExecuteProc(newStatement, String.Empty, Nothing, False)
    End Function
    Public Function OdrExecuteProc(ByVal newStatement As SqlStatement, ByVal strIntoList As String) As Boolean
        Return OdrExecuteProc(newStatement, strIntoList, Nothing, False)
    End Function
    Public Function OdrExecuteProc(ByVal newStatement As SqlStatement, ByVal hContext As SalContext) As Boolean
        Return OdrExecuteProc(newStatement, String.Empty, hContext, False)
    End Function
    Public Function OdrExecuteProc(ByVal newStatement As SqlStatement, ByVal strIntoList As String, ByVal hContext As SalContext) As Boolean
        Return OdrExecuteProc(newStatement, strIntoList, hContext, False)
    End Function
    Public Function OdrExecuteProc(ByVal newStatement As SqlStatement, ByVal useErrException As Boolean) As Boolean
        Return OdrExecuteProc(newStatement, String.Empty, Nothing, useErrException)
    End Function
    Public Function OdrExecuteProc(ByVal newStatement As SqlStatement, ByVal strIntoList As String, ByVal useErrException As Boolean) As Boolean
        Return OdrExecuteProc(newStatement, strIntoList, Nothing, useErrException)
    End Function
    Public Function OdrExecuteProc(ByVal newStatement As SqlStatement, ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean
        Return OdrExecuteProc(newStatement, String.Empty, hContext, useErrException)
    End Function
    Public Function OdrExecuteProc(ByVal newStatement As SqlStatement, ByVal strIntoList As String, ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean
        If newStatement IsNot myCurStatement Then
            ' The procedure is prepared from its SQL text only, not from the statement object,
            ' then run by the shared Execute.
            If Not OdrPrepareProc(newStatement.SQLStatement, strIntoList, useErrException) Then
                Return False
            End If
        End If
        Return Execute(hContext, useErrException)
    End Function

    Public Function ExecuteProcEx(ByVal newStatement As SqlStatement, ByRef bRows As Boolean) As Boolean
        ' Overloads default the into list, context and exception mode, then call the full form.
        Return ExecuteProcEx(newStatement, String.Empty, bRows, Nothing, False)
    End Function
    Public Function ExecuteProcEx(ByVal newStatement As SqlStatement, ByVal strIntoList As String, ByRef bRows As Boolean) As Boolean
        Return ExecuteProcEx(newStatement, strIntoList, bRows, Nothing, False)
    End Function
    Public Function ExecuteProcEx(ByVal newStatement As SqlStatement, ByRef bRows As Boolean, ByVal useErrException As Boolean) As Boolean
        Return ExecuteProcEx(newStatement, String.Empty, bRows, Nothing, useErrException)
    End Function
    Public Function ExecuteProcEx(ByVal newStatement As SqlStatement, ByVal strIntoList As String, ByRef bRows As Boolean, ByVal useErrException As Boolean) As Boolean
        Return ExecuteProcEx(newStatement, strIntoList, bRows, Nothing, useErrException)
    End Function
    Public Function ExecuteProcEx(ByVal newStatement As SqlStatement, ByRef bRows As Boolean, ByVal hContext As SalContext) As Boolean
        Return ExecuteProcEx(newStatement, String.Empty, bRows, hContext, False)
    End Function
    Public Function ExecuteProcEx(ByVal newStatement As SqlStatement, ByVal strIntoList As String, ByRef bRows As Boolean, ByVal hContext As SalContext) As Boolean
        Return ExecuteProcEx(newStatement, strIntoList, bRows, hContext, False)
    End Function
    Public Function ExecuteProcEx(ByVal newStatement As SqlStatement, ByRef bRows As Boolean, ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean
        Return ExecuteProcEx(newStatement, String.Empty, bRows, hContext, useErrException)
    End Function
    Public Function ExecuteProcEx(ByVal newStatement As SqlStatement, ByVal strIntoList As String, ByRef bRows As Boolean, ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean

        Dim ok As Boolean = False
        Try
            ' The as-text flag is set only for this one call; the Finally block clears it even
            ' when execution throws, so later ExecuteProc calls on the same statement run
            ' normally.
            newStatement.ExecuteSPAsText = True
            ok = ExecuteProc(newStatement, strIntoList, hContext, useErrException)

        Catch ex As Exception
            ' Exceptions are traced and swallowed here, so ok stays False and the caller sees only
            ' the return value.
            SalTrace.WriteLine("SqlHandle", "ExecuteProcEx", ex.Message, System.Diagnostics.TraceLevel.Error)
        Finally
            newStatement.ExecuteSPAsText = False
        End Try

        ' bRows is worked out even when ok is False, from whichever table is current at that
        ' point.
        bRows = False
        If myDataTable IsNot Nothing Then
            If myDataTable.Rows.Count > 0 Then
                bRows = True
            End If
        End If

        Return ok

    End Function

    ''' <summary>
    ''' Keeps only the expression to the right of an assignment: "x := f(a)" splits into two parts
    ''' and gives "f(a)"; text with no ":=" or with more than one comes back unchanged.
    ''' </summary>
    Private Function PrepareOraFunction(stmt As String) As String

        Dim newStatement As String = stmt

        Dim statements As String() = Split(stmt, ":=")

        If statements.Length = 2 Then
            newStatement = statements(1).Trim
        End If

        Return newStatement

    End Function


    '----------------------------------------------------------------------------
    Public Function Execute() As Boolean
        ' Overloads default to no context and no exception mode.
        Return Execute(Nothing, False)
    End Function
    Public Function Execute(ByVal useErrException As Boolean) As Boolean
        Return Execute(Nothing, useErrException)
    End Function
    Public Function Execute(ByVal hContext As SalContext) As Boolean
        Return Execute(hContext, False)
    End Function

    '----------------------------------------------------------------------------
    Private Function ResetForODBCFunctionCall() As Boolean

        ' Rewrites the command text into the ODBC call escape form, using one "?" for every
        ' parameter after the first.
        Dim sqlText As String = myCurStatement.DbCommand.CommandText
        Dim NumParams As Integer = myCurStatement.NumParams
        Dim new_sqlText As String = "{? = Call " & sqlText
        Dim newp As IDataParameter
        For j As Integer = 0 To NumParams - 1
            newp = myCurStatement.DbCommand.Parameters(j)
            If newp.Direction = ParameterDirection.ReturnValue Then
                'ok 
            Else
                ' Trace with 3 parameters where parameter 0 is the return value: it is skipped, j
                ' = 1 adds "( ?" and " , ", and j = 2 adds "?" and " )", giving "{? = Call name( ?
                ' , ? ) }".
                If j = 1 Then
                    new_sqlText &= "( "
                End If
                new_sqlText &= "?"

                If j < (NumParams - 1) Then
                    new_sqlText &= " , " 'delimiter 
                Else
                    new_sqlText &= " )" 'end of list 
                End If
            End If

        Next 'convert the ODBC canonical format 
        ' Closes the escape sequence; the result replaces the command text in place.
        new_sqlText &= " }"
        myCurStatement.DbCommand.CommandText = new_sqlText
    End Function 'ResetForODBCFunctionCall 


    Public Function Execute(ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean

        Dim objBind As Boolean
        Dim deriveFlag As Boolean
        Dim stmtText As String = Nothing

        Dim errorVal As Integer

        ' When results are being prepared, this call only clears the flag and returns True without
        ' running anything; the next call executes normally.
        If m_PreparingResults Then
            m_PreparingResults = False
            Return True
        End If

        Try
            ' Reset first, so a failed run or a statement that modifies nothing reports 0 modified
            ' rows.
            numModifiedRows = 0

            '-- Check out the connection ...

            If Not CheckConnection() Then
                Return False
            End If

            '-- Check for readiness.

            If Not sqlIsPrepared Then
                ' Error 201 is signalled when no statement has been prepared; the message carries
                ' the statement text, or "Execute" if there is no statement.
                errorVal = 201

                SignalError(Me, errorVal, GetErrorTextX(errorVal), Nothing, errorVal, useErrException, If(myCurStatement Is Nothing, "Execute", myCurStatement.SQLStatement), Execute)

                Return False

            End If

            ' Results from the previous run are cleared, so fetches never see stale rows.
            myDataTable.Clear()
            myDataSet.Clear()
            myRowCount = 0

            '-- Put bindings in the query.

            'Only set the command paramater bindings if this is the first call to EXEC
            'Otherwise, we might reset the command value to the original bind value even
            '  if the user wants to change it.

            If Not myReExecutingFlag Then

                '-- Sets up the delegate for esql binds.
                If myCurStatement IsNot Nothing Then
                    ' DDL statements have no parameters, so derivation and binding are skipped for
                    ' them.
                    If Not myCurStatement.Type = SqlStatement.SQLType.DDL Then
                        ' Parameters are derived first, then the bind delegate is set up and the
                        ' binds applied; the get-parameter delegate is rebuilt last from the
                        ' objBind and deriveFlag values used by the earlier calls.
                        myCurStatement.DeriveParameters(deriveFlag)
                        myCurStatement.SetupBindDelegate(hContext, objBind)
                        myCurStatement.SetMyBinds()

                        ' Regenerate the bind list delegate to reflect the latest parameters
                        myCurStatement.SetupGetParamDelegate(objBind, deriveFlag)
                    End If
                End If

            End If

            '-- Replace any substitutions that may have been forced upon us

            stmtText = myCurStatement.SQLStatement
            ' The command text is rebuilt from SQLStatement only when a substitution list exists,
            ' so any earlier change to CommandText is overwritten on those runs.
            If substituteList IsNot Nothing Then
                ApplySubstitutions(stmtText)
                myCurStatement.DbCommand.CommandText = stmtText
            End If

            ' Marked as executed before the provider call, so the flag is True even when that call
            ' throws.
            myCurStatement.IsExecuted = True

            '-- Process the query.

            If SalConnection.UseRemoteConnections Then

                ' Remote path: every call goes through the remote provider's adapter and command
                ' objects.
                Select Case myCurStatement.Type
                    Case SqlStatement.SQLType.CursorDeclare

                        ' A cursor declaration reads its whole result into myDataTable at once,
                        ' and fetching then starts again from row -1.
                        Dim da As New Elmerio.TD.Runtime.Wcf.Provider.RemoteDataAdapter(myCurStatement.DbCommand)
                        da.Fill(myDataTable)
                        myCurrentRow = -1

                    Case SqlStatement.SQLType.Select, SqlStatement.SQLType.odrSelect
                        ' The connection holds a single data reader, so any open one is closed
                        ' before the new reader is stored on both the connection and the
                        ' statement.
                        If myConnection.DataReader IsNot Nothing Then myConnection.DataReader.Close()
                        ClearReader()
                        myConnection.DataReader = myCurStatement.DbCommand.ExecuteReader()
                        myCurStatement.CurrentDataReader = myConnection.DataReader

                    Case SqlStatement.SQLType.Insert, SqlStatement.SQLType.Update, SqlStatement.SQLType.DDL
                        ' Only DML sets HadDML; that flag decides whether a later COMMIT or
                        ' ROLLBACK statement does anything. Unlike the local path, nothing is
                        ' committed here.
                        If myCurStatement.Type <> SqlStatement.SQLType.DDL Then
                            myConnection.HadDML = True
                        End If
                        numModifiedRows = myCurStatement.DbCommand.ExecuteNonQuery()

                    Case SqlStatement.SQLType.Function
                        ' Output parameters are read back on every remote function call, with no
                        ' check of SupportsOutputParameters.
                        numModifiedRows = myCurStatement.DbCommand.ExecuteNonQuery()
                        myCurStatement.FireGetParameters()

                    Case SqlStatement.SQLType.Procedure
                        myConnection.HadDML = True
                        ' On SQL Server a batch starting with DECLARE is run as plain text. Other
                        ' databases fill the dataset only for the listed providers and otherwise
                        ' run without results, which leaves an empty table.
                        If myDatabase = "SQLSERVER" Then

                            Dim firstword As String = SqlStatement.GetFirstWord(myCurStatement.DbCommand.CommandText).ToUpper.Trim
                            If firstword = "DECLARE" Then
                                myCurStatement.DbCommand.CommandType = CommandType.Text
                            End If

                            Dim da As New Elmerio.TD.Runtime.Wcf.Provider.RemoteDataAdapter(myCurStatement.DbCommand)
                            da.Fill(myDataSet)
                        Else
                            If myDataProvider = ProviderType.SQLBase OrElse _
                               myDataProvider = ProviderType.DB2_OLEDB OrElse _
                               myDataProvider = ProviderType.SYBASE OrElse _
                               myDataProvider = ProviderType.INFORMIX Then

                                Dim da As New Elmerio.TD.Runtime.Wcf.Provider.RemoteDataAdapter(myCurStatement.DbCommand)
                                da.Fill(myDataSet)

                            Else
                                numModifiedRows = myCurStatement.DbCommand.ExecuteNonQuery()
                            End If
                        End If

                        ' The first table becomes current and the counter is set to 1 to match
                        ' OdrGetNextResults; no tables means an empty table.
                        If myDataSet.Tables.Count > 0 Then
                            myDataTable = myDataSet.Tables(0)
                        Else
                            myDataTable = New DataTable
                        End If

                        myCurrentResultSet = 1
                        myCurrentRow = -1

                        If myCurStatement.SupportsOutputParameters Then
                            myCurStatement.FireGetParameters()
                        End If

                    Case SqlStatement.SQLType.Transact
                        ' Commits or rolls back only without auto-commit and after DML. The whole
                        ' statement must equal COMMIT or ROLLBACK in upper case, so "COMMIT WORK"
                        ' does nothing, yet HadDML is still cleared.
                        If Not shouldAutoCommit AndAlso myConnection.HadDML Then
                            If myCurStatement.SQLStatement.ToUpper() = "COMMIT" Then
                                myConnection.Commit()
                            ElseIf myCurStatement.SQLStatement.ToUpper() = "ROLLBACK" Then
                                myConnection.Rollback()
                            End If
                            myConnection.HadDML = False
                        End If

                End Select
            Else

                ' Local path: adapters and provider settings come from the connection's database
                ' implementation.
                Select Case myCurStatement.Type

                    Case SqlStatement.SQLType.CursorDeclare

                        Dim dAdapt As DbDataAdapter = Nothing
                        dAdapt = myConnection.dbImplementation.GetDataAdapterFromCommand(myCurStatement.DbCommand)

                        ' The long fetch size is set on the command before Fill, so long columns
                        ' are read with the default size.
                        myConnection.dbImplementation.SetLongFetchSize(myCurStatement.DbCommand, ourDefaultOracleLongFetchSize)

                        dAdapt.Fill(myDataTable)
                        ' The adapter is disposed right after Fill; the rows stay in myDataTable.
                        dAdapt.Dispose()
                        dAdapt = Nothing

                        myCurrentRow = -1

                    Case SqlStatement.SQLType.odrSelect, SqlStatement.SQLType.Select
                        If myConnection.DataReader IsNot Nothing Then myConnection.DataReader.Close()
                        ClearReader()
                        myConnection.DataReader = myCurStatement.DbCommand.ExecuteReader()
                        myCurStatement.CurrentDataReader = myConnection.DataReader

                    Case SqlStatement.SQLType.Insert, SqlStatement.SQLType.Update, SqlStatement.SQLType.DDL
                        If myCurStatement.Type <> SqlStatement.SQLType.DDL Then
                            myConnection.HadDML = True
                        End If
                        numModifiedRows = myCurStatement.DbCommand.ExecuteNonQuery()

                        ' Commit when the connection auto-commits or the statement is a merge.
                        If myConnection.shouldAutoCommit OrElse myCurStatement.IsMerge Then
                            ' Without auto-commit, non-merge DML stays in the open transaction
                            ' until a Transact statement ends it.
                            myConnection.Commit()
                        End If

                    Case SqlStatement.SQLType.Function
                        numModifiedRows = myCurStatement.DbCommand.ExecuteNonQuery()
                        ' Unlike the remote path, output parameters are read only when the
                        ' statement supports them.
                        If myCurStatement.SupportsOutputParameters Then
                            myCurStatement.FireGetParameters()
                        End If

                    Case SqlStatement.SQLType.Procedure
                        ' Procedures fill myDataSet and set the result-set counter in
                        ' ExecuteProcedure.
                        ExecuteProcedure()

                    Case SqlStatement.SQLType.Transact
                        ' Same rule as the remote branch: an exact COMMIT or ROLLBACK statement
                        ' acts only without auto-commit after DML, and HadDML is cleared either
                        ' way.
                        If Not shouldAutoCommit AndAlso myConnection.HadDML Then
                            If myCurStatement.SQLStatement.ToUpper() = "COMMIT" Then
                                myConnection.Commit()
                            ElseIf myCurStatement.SQLStatement.ToUpper() = "ROLLBACK" Then
                                myConnection.Rollback()
                            End If
                            myConnection.HadDML = False
                        End If
                End Select
            End If


            ' Success clears the last error and the handle recorded with it.
            lastKnownError = 0
            handleWithError = Nothing

            Execute = True

        Catch ex As Exception
            ' Any failure in the steps above goes to HandleException with the statement text; the
            ' prepared flag is not changed here.
            HandleException(ex, useErrException, "Error executing:  " & myCurStatement.SQLStatement, Execute, lastKnownError, errorEventOff, Me)

        Finally
            '-- Reset the error event flag to no handle

            errorEventOff = False

        End Try

        ' Runs after success or failure. A command starting with the ROLLBACK verb rolls back the
        ' connection and clears sqlIsPrepared, so the next Execute needs a new prepare or it
        ' signals error 201.
        If IsRollbackCommand() Then
            If myConnection IsNot Nothing Then
                myConnection.Rollback()
                Me.sqlIsPrepared = False
            End If
        End If

        Return Execute
    End Function

    'Checks an Execute command to see if it starts with the ROLLBACK SQL verb.
    Private Function IsRollbackCommand() As Boolean

        ' Looks only at the trimmed, upper-cased command text; a missing statement, command or
        ' text returns False.
        Dim isExecuteRollback As Boolean = False
        If Me.CurrentStatement IsNot Nothing AndAlso Me.CurrentStatement.DbCommand IsNot Nothing Then
            If Not String.IsNullOrEmpty(Me.CurrentStatement.DbCommand.CommandText) Then
                Dim cmdTextUpper As String = Me.CurrentStatement.DbCommand.CommandText.Trim
                cmdTextUpper = cmdTextUpper.ToUpper
                If cmdTextUpper.StartsWith("ROLLBACK") Then
                    ' Text longer than the verb is cut at the first ASCII or Unicode whitespace
                    ' character, so "rollback work" gives first word "ROLLBACK" and counts, while
                    ' "SELECT 1" does not.
                    If cmdTextUpper.Length > "ROLLBACK".Length Then
                        Dim chars As Char() = {ControlChars.Tab, ControlChars.Lf, ControlChars.VerticalTab, ControlChars.FormFeed, ControlChars.Cr, " "c, _
                                               ChrW(&HA0), ChrW(&H2000), ChrW(&H2001), ChrW(&H2002), _
                                               ChrW(&H2003), ChrW(&H2004), ChrW(&H2005), ChrW(&H2006), _
                                               ChrW(&H2007), ChrW(&H2008), ChrW(&H2009), ChrW(&H200A), _
                                               ChrW(&H200B), ChrW(&H3000), ChrW(&HFEFF)}
                        Dim words As String() = cmdTextUpper.Split(chars)
                        cmdTextUpper = words(0)
                        If cmdTextUpper.StartsWith("ROLLBACK") Then
                            isExecuteRollback = True
                        End If
                    Else
                        ' The text is exactly ROLLBACK after trimming.
                        isExecuteRollback = True
                    End If


                End If
            End If
        End If

        Return isExecuteRollback

    End Function

    Private Sub ExecuteProcedure()

        ' Every procedure call counts as DML, so a later COMMIT or ROLLBACK statement takes
        ' effect.
        myConnection.HadDML = True

        ' On SQL Server a batch starting with DECLARE is switched to plain text before it runs.
        If myDatabase = "SQLSERVER" Then

            Dim firstword As String = SqlStatement.GetFirstWord(myCurStatement.DbCommand.CommandText).ToUpper.Trim
            If firstword = "DECLARE" Then
                myCurStatement.DbCommand.CommandType = CommandType.Text
            End If

        End If

        ' The provider's adapter fills myDataSet, and each result set the procedure returns
        ' becomes one table.
        Dim da As DataAdapter = myConnection.dbImplementation.GetDataAdapterFromCommand(myCurStatement.DbCommand)
        da.Fill(myDataSet)
        da.Dispose()

        If myDataSet.Tables.Count > 0 Then
            myDataTable = myDataSet.Tables(0)
        Else
            myDataTable = New DataTable
        End If

        ' Counter 1 means table 0 is current; OdrGetNextResults moves on from here and
        ' CloseAllSPResultSets jumps to the end.
        myCurrentResultSet = 1
        myCurrentRow = -1

        ' Output parameter values are copied back only when the statement supports them.
        If myCurStatement.SupportsOutputParameters Then
            myCurStatement.FireGetParameters()
        End If

    End Sub

    '----------------------------------------------------------------------------

    Public Function Reexecute(ByVal useErrException As Boolean, ByVal ParamArray newValues() As Object) As Boolean

        Const TAG As String = "Reexecute"
        Dim ok As Boolean = False
        Dim p As IDbDataParameter
        Dim i As Integer
        Dim numParams As Integer

        Try
            Try

                ' While this flag is set, Execute skips rebinding, so the values written below are
                ' not overwritten by the original binds; the Finally block clears it on every
                ' path.
                myReExecutingFlag = True

                ' With no new values the statement runs again with the parameter values it already
                ' holds.
                If (newValues.Length) > 0 Then
                    ' numParams is the last parameter index, so the values must match it exactly:
                    ' 3 parameters give index 2 and need 3 values; any other count throws and is
                    ' traced below.
                    numParams = myCurStatement.DbCommand.Parameters.Count - 1

                    If (newValues.GetUpperBound(0) <> numParams) Then
                        Throw New Exception("Invalid number of parameters passed to SqlHandle.Reexecute")
                    End If

                    For i = 0 To numParams

                        p = myCurStatement.DbCommand.Parameters(i)

                        ' Null Sal values are bound as DBNull, and set ones by their underlying
                        ' value.
                        If TypeOf newValues(i) Is SalLong Then
                            Dim val As SalLong = CType(newValues(i), SalLong)

                            If val.IsNull Then
                                p.Value = DBNull.Value
                            Else
                                p.Value = val.Value

                            End If
                        ElseIf TypeOf newValues(i) Is SalDecimal Then
                            Dim val As SalDecimal = CType(newValues(i), SalDecimal)

                            If val.IsNull Then
                                p.Value = DBNull.Value
                            Else
                                p.Value = val.Value

                            End If
                        ElseIf TypeOf newValues(i) Is SalDate Then
                            Dim val As SalDate = CType(newValues(i), SalDate)

                            If val.IsNull Then
                                p.Value = DBNull.Value
                            Else
                                p.Value = val.Value

                            End If
                        ElseIf (TypeOf newValues(i) Is Boolean) Then
                            ' Booleans are bound as 0 or 1, not as Boolean values.
                            If (Not CBool(newValues(i))) Then
                                p.Value = 0
                            Else
                                p.Value = 1
                            End If
                        ElseIf (TypeOf newValues(i) Is String) Then

                            ' A longer string grows the parameter size to fit; a shorter one
                            ' leaves the size unchanged.
                            If CStr(newValues(i)).Length > p.Size Then
                                p.Size = CStr(newValues(i)).Length
                            End If
                            p.Value = newValues(i)

                        Else
                            p.Value = newValues(i)
                        End If

                    Next
                    p = Nothing
                End If

                Try
                    ok = Execute(useErrException)
                Catch ex As Exception
                    ' Errors are rethrown to the outer handler, which traces them and returns
                    ' False.
                    Throw ex
                End Try


            Catch ex As Exception
                SalTrace.WriteLine("SqlHandle", TAG, ex.Message, System.Diagnostics.TraceLevel.Error)
            End Try

        Finally
            myReExecutingFlag = False
        End Try

        Return ok

    End Function

    '----------------------------------------------------------------------------

    Public Shared Function SetLongBindDatatype(ByVal oneBasedParam As Long, ByVal bindType As Long) As Boolean
        Try
            ' Works on the shared long-bind info for all handles; it returns False when that is
            ' not set up, or when the conversions or SetBind throw.
            If myLongBindInfo Is Nothing Then
                Return False
            Else
                myLongBindInfo.SetBind(CInt(oneBasedParam), CType(bindType, LongBindData.BindType))
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Public Function SqlStore(ByVal strName As String, ByVal sqlStatement As String) As Boolean

        ' Only SQLBase supports stored commands; every other provider returns False at once.
        If Not SqlProvider = ProviderType.SQLBase Then Return False

        Dim command As IDbCommand = myCurStatement.DbCommand
        If SalConnection.UseRemoteConnections Then
            Dim rc As Wcf.Provider.RemoteConnection = myConnection.Connection
            ' The remote path returns the remote connection's answer, while the local path returns
            ' True once the API call completes.
            Return rc.SqlStore(strName, sqlStatement)
        Else
            Dim api As New APIFunctions
            api.SqlStore(myCurStatement, strName, sqlStatement)
            Return True
        End If

    End Function

    Public Function SqlRetrieve(ByVal strName As String, ByVal strBindList As String, ByVal strIntoList As String) As Boolean
        If Not SqlProvider = ProviderType.SQLBase Then Return False


        ' The current command is cleared before the stored command is prepared.
        If CurrentStatement IsNot Nothing Then
            CurrentStatement.ClearCommand()
        End If

        Dim strSqlStatement As String = strName
        ' The bind list is wrapped in parentheses after the name, so name "Q1" with binds ":a,:b"
        ' gives "Q1 ( :a,:b ) ".
        If Not (strBindList = "") Then
            strSqlStatement = strSqlStatement & " ( " & strBindList & " ) "
        End If

        'Prepare the statement without intos
        Dim newstmt As New SqlStatement(True, strSqlStatement)
        newstmt.InvariantName = myConnection.InvariantName
        ' Prepared without an into list; both the statement text and the command text are then set
        ' back to the bare name.
        Dim retstatus As Boolean = Prepare(newstmt, False)
        If Not retstatus Then Return False
        newstmt.ResetSQLStatement(strName)
        newstmt.DbCommand.CommandText = strName


        ' Intos are applied to CurrentStatement as it stands after Prepare.
        CurrentStatement.ReplaceIntos(strIntoList)

        Return True

    End Function

    Public Function OraPLSQLExecute() As Boolean
        Return OraPLSQLExecute(Nothing, False)
    End Function
    Public Function OraPLSQLExecute(ByVal hContext As SalContext) As Boolean
        Return OraPLSQLExecute(hContext, False)
    End Function
    Public Function OraPLSQLExecute(ByVal useErrException As Boolean) As Boolean
        Return OraPLSQLExecute(Nothing, useErrException)
    End Function
    Public Function OraPLSQLExecute(ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean
        ' Only Oracle and ORAOLEDB databases run the statement; others return False without
        ' signalling an error.
        If myDatabase = "ORACLE" OrElse myDatabase = "ORAOLEDB" Then
            Return Execute(hContext, useErrException)
        Else
            Return False
        End If

    End Function

    Public Function PrepareAndExecute(ByVal newStatement As SqlStatement) As Boolean
        ' Overloads default to no context and no exception mode.
        Return PrepareAndExecute(newStatement, Nothing, False)
    End Function
    Public Function PrepareAndExecute(ByVal newStatement As SqlStatement, ByVal hContext As SalContext) As Boolean
        Return PrepareAndExecute(newStatement, hContext, False)
    End Function
    Public Function PrepareAndExecute(ByVal newStatement As SqlStatement, ByVal useErrException As Boolean) As Boolean
        Return PrepareAndExecute(newStatement, Nothing, useErrException)
    End Function
    Public Function PrepareAndExecute(ByVal newStatement As SqlStatement, ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean

        PrepareAndExecute = False

        ' Execute runs only when Prepare returns True and the prepared flag is set; on success the
        ' last error is cleared, and any failure returns the False set above.
        If Prepare(newStatement, useErrException) AndAlso sqlIsPrepared AndAlso Execute(hContext, useErrException) Then
            lastKnownError = 0
            handleWithError = Nothing
            Return True
        End If

    End Function


    Public Function PLSQLCommand(ByVal query As SqlStatement, ByVal hContext As SalContext, ByVal useErrException As Boolean, ByVal Execute As Boolean) As Boolean

        Dim retstat As Boolean = False
        Try
            If query Is Nothing Then Return False

            ' The flag is set on the statement before preparation, so procedure arguments are
            ' parsed during Prepare.
            query.ParseSPArgs = True
            ' The Boolean parameter named Execute, not the method, decides between
            ' prepare-and-execute and prepare only.
            If Execute Then
                retstat = PrepareAndExecute(query, hContext, useErrException)
            Else
                retstat = Prepare(query)
            End If
            Return retstat

        Catch ex As Exception
            ' Exceptions go to HandleException with the current statement's text; the result stays
            ' False.
            HandleException(ex, useErrException, "Error executing:  " & myCurStatement.SQLStatement, retstat, lastKnownError, errorEventOff, Me)
        End Try

        Return retstat

    End Function

#Region " Non-object methods "

    Public Shared Function Exists(ByVal query As SqlStatement, ByRef existsFlag As Boolean) As Boolean
        ' Overloads default to no context and no exception mode.
        Return Exists(query, existsFlag, Nothing, False)
    End Function
    Public Shared Function Exists(ByVal query As SqlStatement, ByRef existsFlag As Boolean, ByVal hContext As SalContext) As Boolean
        Return Exists(query, existsFlag, hContext, False)
    End Function

#End Region

End Class
