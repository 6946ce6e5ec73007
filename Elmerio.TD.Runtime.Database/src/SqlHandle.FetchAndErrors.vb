#Region " Imports "

Imports System.Diagnostics
Imports Elmerio.TD.Runtime.Flat
Imports Elmerio.TD.Runtime.SalSystem
Imports System.Windows.Forms
Imports System.Data
Imports Microsoft.VisualBasic.Collection
Imports System.IO
Imports System.Configuration
Imports Elmerio.TD.Runtime.Wcf

#End Region
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths

Partial Public Class SqlHandle

#Region " Public Methods "
#Region "  Server Cursor functions "
    '
    ' Determine if at least one row meets the specified criteria, but don't return it.
    '
    Public Shared Function Exists(ByVal query As SqlStatement, ByRef existsFlag As Boolean, _
    ByVal useErrException As Boolean) As Boolean
        Return Exists(query, existsFlag, Nothing, useErrException)
    End Function

    '
    ' Determine if at least one row meets the specified criteria, but don't return it.
    '
    Public Shared Function Exists(ByVal query As SqlStatement, ByRef existsFlag As Boolean, _
            ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean

        Dim curHandle As SqlHandle
        Dim fetchStatus As New SalLong

        Dim errorOccurred = False

        existsFlag = False

        Try
            curHandle = New SqlHandle
            If curHandle.Connect() = False Then Return False
            If curHandle.PrepareAndExecute(query, hContext, useErrException) = False Then Return False

            ' Leading whitespace is ignored, but the keyword must be followed by a space. For
            ' anything that is not a SELECT, existsFlag stays False even though the call returns
            ' True.
            If query.SQLStatement.TrimStart.StartsWith("SELECT ", StringComparison.OrdinalIgnoreCase) Then
                'If it isn't a select then always return true
                Call curHandle.FetchNext(fetchStatus, hContext, useErrException)
                ' Status 0 means the first row was read, and that row is the only evidence of a
                ' match.
                If fetchStatus.Value = FETCH_Ok Then existsFlag = True
            End If

            ' The handle is private to this call and is released before returning, so no cursor
            ' outlives Exists.
            curHandle.Disconnect()
            curHandle = Nothing
            Return True

        Catch ex As Exception
            HandleException(ex, useErrException, "Exists", errorOccurred, 0, _
             False, Nothing)
        Finally
            ' A call that fails releases its connection too.
            If curHandle IsNot Nothing Then curHandle.Disconnect()
        End Try

        Return errorOccurred

    End Function

    'Clean up the immediate handle
    Public Shared Function ClearImmediate() As Boolean
        Return ClearImmediate(False)
    End Function

    Public Shared Function ClearImmediate(ByVal useErrException As Boolean) As Boolean

        Dim returnStatus = False

        Try
            If immediateHandle Is Nothing Then
                returnStatus = True
            Else
                returnStatus = immediateHandle.Disconnect
            End If
        Catch ex As Exception
            HandleException(ex, useErrException, "ClearImmediate", returnStatus, 0, False, Nothing)
        End Try
        Return returnStatus
    End Function

    Public Shared Function Immediate(ByVal query As SqlStatement) As Boolean
        Return Immediate(query, Nothing, False, False)
    End Function

    Public Shared Function Immediate(ByVal query As SqlStatement, _
                                     ByVal hContext As SalContext) As Boolean
        Return Immediate(query, hContext, False, False)
    End Function

    Public Shared Function Immediate(ByVal query As SqlStatement, _
                                     ByVal useErrException As Boolean) As Boolean
        Return Immediate(query, Nothing, useErrException, False)
    End Function

    Public Shared Function Immediate(ByVal query As SqlStatement, _
                                     ByVal hContext As SalContext, _
                                     ByVal useErrException As Boolean) As Boolean
        Return Immediate(query, hContext, useErrException, False)
    End Function

    Public Shared Function Immediate(ByVal query As SqlStatement, _
                                     ByVal useErrException As Boolean, _
                                     ByVal transactionless As Boolean) As Boolean
        Return Immediate(query, Nothing, useErrException, transactionless)
    End Function


    ''' <summary>
    ''' Executes a statement using a static handle, then commits and disconnects it
    ''' </summary>
    ''' <param name="query">Sql statement to be executed </param>
    ''' <param name="hContext">Context coming down that should be merged into local into/outto </param>
    ''' <param name="useErrException">Should we use errexception on error</param>
    ''' <param name="transactionless">Should we run without transactions</param>
    ''' <returns>If success or failure</returns>
    Public Shared Function Immediate(ByVal query As SqlStatement, _
                                     ByVal hContext As SalContext, _
                                     ByVal useErrException As Boolean, _
                                     ByVal transactionless As Boolean) As Boolean


        Dim fetchStatus As New SalLong
        Dim errorOccurred = False

        Try


            ' Each call replaces the shared handle, so ClearImmediate only ever sees the handle
            ' from the most recent Immediate call.
            immediateHandle = New SqlHandle()


            If immediateHandle.Connect(False, True) = False Then Return False
            Call immediateHandle.SetParameter(DBP_TIMEOUT, 60, "")
            Call immediateHandle.SetParameter(DBP_PRESERVE, -1, "")
            ' Passing transactionless as True turns transactions off on the handle. Commit is
            ' still called in the Finally block.
            immediateHandle.UseTransactions = Not transactionless


            If immediateHandle.PrepareAndExecute(query, hContext, useErrException) = False Then Return False

            ' Only a statement that begins with "SELECT" followed by a space is fetched. A tab or
            ' line break after the keyword does not match, and nothing is fetched for it.
            If query.SQLStatement.TrimStart.StartsWith("SELECT ", StringComparison.OrdinalIgnoreCase) Then
                'If it isn't a select then always return true
                Call immediateHandle.FetchNext(fetchStatus, hContext, useErrException)
            End If


            Return True

        Catch ex As Exception
            HandleException(ex, useErrException, "Exists" & ex.Message, errorOccurred, 0, _
             False, Nothing)
        Finally
            immediateHandle.Commit()
            immediateHandle.Disconnect()
        End Try


        Return errorOccurred
    End Function

    Public Function FetchNext(ByRef fetchStatus As SalLong) As Boolean
        Return FetchNext(fetchStatus, Nothing, False)
    End Function

    Public Function FetchNext(ByRef fetchStatus As SalLong, ByVal hContext As SalContext) As Boolean
        Return FetchNext(fetchStatus, hContext, False)
    End Function

    Public Function FetchNext(ByRef fetchStatus As SalLong, ByVal useErrException As Boolean) As Boolean
        Return FetchNext(fetchStatus, Nothing, useErrException)
    End Function

    Public Function FetchNext(ByRef fetchStatus As SalLong, ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean

        Dim errorOccurred As Boolean
        Dim rowRead As Boolean
        '
        ' Added logic to setup INTO/OUTTO in case context is not being used
        ' Changed None to hContext in setup call from FetchNext 
        '
        ' REFERENCE - we will get a USON or an implicit SQL FETCH INTO call to
        ' channel results to the target variable.

        If myCurStatement Is Nothing Then
            Return False
        Else
            ' Grid queries deliver their rows through the data reader, so they get no INTO
            ' delegate. GridQueryMixed still gets one.
            If myCurStatement.Type <> SqlStatement.SQLType.GridQuery Then
                myCurStatement.SetupIntoDelegate(hContext)
            End If
        End If

        Try
            If (myCurStatement.Type = SqlStatement.SQLType.GridQuery OrElse myCurStatement.Type = SqlStatement.SQLType.GridQueryMixed) Then

                ' Grid queries read forward only through the connection's data reader. There is no
                ' row index, so FetchPrevious and FetchRow cannot serve them.
                If myConnection.DataReader Is Nothing = False Then
                    rowRead = myConnection.DataReader.Read()
                    If rowRead Then
                        fetchStatus.Value = FETCH_Ok
                        myRowCount += 1
                        Return True
                    Else
                        ' At the end, the reader is closed and cleared, so any later call reports
                        ' status 1 without touching the database.
                        myConnection.DataReader.Close()
                        myConnection.DataReader = Nothing
                        fetchStatus.Value = FETCH_EOF
                        Return False
                    End If
                Else
                    fetchStatus.Value = FETCH_EOF
                    Return False
                End If
            Else
                'Test for nothing datatable
                If myDataTable Is Nothing Then
                    Return False
                End If

                errorOccurred = False

                myCurrentRow += 1
                ' Past the end, the position is pinned to the last index. With 3 rows it stays at
                ' 2, so a following FetchPrevious returns row 1, not row 2. An empty table leaves
                ' the position at -1.
                If myCurrentRow >= myDataTable.Rows.Count Then
                    myCurrentRow = myDataTable.Rows.Count - 1
                    fetchStatus.Value = FETCH_EOF
                Else
                    myCurStatement.CurrentRow = myDataTable.Rows(myCurrentRow)
                    fetchStatus.Value = FETCH_Ok
                    ' The return value is True only when a row was positioned. It is False at the
                    ' end of the data and after a handled exception.
                    errorOccurred = True
                End If
            End If
        Catch ex As Exception
            HandleException(ex, useErrException, ex.Message, errorOccurred, lastKnownError, errorEventOff, Me)
        End Try

        Return errorOccurred

    End Function

    Public Function FetchNext(ByRef fetchStatus As SalDecimal) As Boolean
        Return FetchNext(fetchStatus, Nothing, False)
    End Function

    Public Function FetchNext(ByRef fetchStatus As SalDecimal, ByVal hContext As SalContext) As Boolean
        Return FetchNext(fetchStatus, hContext, False)
    End Function

    Public Function FetchNext(ByRef fetchStatus As SalDecimal, ByVal useErrException As Boolean) As Boolean
        Return FetchNext(fetchStatus, Nothing, useErrException)
    End Function

    Public Function FetchNext(ByRef fetchStatus As SalDecimal, ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean

        'Convert to a long data type, use it, copy the results
        Dim targetStatus As New SalLong(0)
        Dim returnValue = FetchNext(targetStatus, hContext, useErrException)
        'Copy results back
        fetchStatus.Value = targetStatus.Value
        Return returnValue

    End Function

    Public Function FetchPrevious(ByRef fetchStatus As SalLong) As Boolean
        Return FetchPrevious(fetchStatus, Nothing, False)
    End Function

    Public Function FetchPrevious(ByRef fetchStatus As SalLong, ByVal hContext As SalContext) As Boolean
        Return FetchPrevious(fetchStatus, hContext, False)
    End Function

    Public Function FetchPrevious(ByRef fetchStatus As SalLong, _
                                  ByVal useErrException As Boolean) As Boolean
        Return FetchPrevious(fetchStatus, Nothing, useErrException)
    End Function

    Public Function FetchPrevious(ByRef fetchStatus As SalLong, _
                                  ByVal hContext As SalContext, _
                                  ByVal useErrException As Boolean) As Boolean

        Dim errorOccurred As Boolean

        'Test for nothing datatable
        If myDataTable Is Nothing OrElse myCurStatement Is Nothing OrElse Not myConnection.ResultSetMode Then
            Return False
        End If

        myCurStatement.SetupIntoDelegate(hContext)
        errorOccurred = False

        Try
            myCurrentRow -= 1
            ' The position is pinned at 0 going backward, so a FetchNext after hitting the start
            ' returns row 1.
            If myCurrentRow < 0 Then
                myCurrentRow = 0
                fetchStatus.Value = FETCH_EOF
            Else
                myCurStatement.CurrentRow = myDataTable.Rows(myCurrentRow)
                fetchStatus.Value = FETCH_Ok
                errorOccurred = True
            End If
        Catch ex As Exception
            HandleException(ex, useErrException, Err.Description, errorOccurred, lastKnownError, errorEventOff, Me)
        End Try

        Return errorOccurred

    End Function

    Public Function FetchPrevious(ByRef fetchStatus As SalDecimal) As Boolean
        Return FetchPrevious(fetchStatus, Nothing, False)
    End Function

    Public Function FetchPrevious(ByRef fetchStatus As SalDecimal, ByVal hContext As SalContext) As Boolean
        Return FetchPrevious(fetchStatus, hContext, False)
    End Function

    Public Function FetchPrevious(ByRef fetchStatus As SalDecimal, _
                                  ByVal useErrException As Boolean) As Boolean
        Return FetchPrevious(fetchStatus, Nothing, useErrException)
    End Function

    Public Function FetchPrevious(ByRef fetchStatus As SalDecimal, _
                                  ByVal hContext As SalContext, _
                                  ByVal useErrException As Boolean) As Boolean

        'Convert to a long data type, use it, copy the results
        Dim targetStatus As New SalLong(0)
        Dim returnValue = FetchPrevious(targetStatus, hContext, useErrException)
        'Copy results back
        fetchStatus.Value = targetStatus.Value
        Return returnValue

    End Function

    Public Function FetchRow(ByVal rowNum As Long, ByRef fetchStatus As SalLong) As Boolean
        Return FetchRow(rowNum, fetchStatus, Nothing, False)
    End Function

    Public Function FetchRow(ByVal rowNum As Long, ByRef fetchStatus As SalLong, ByVal hContext As SalContext) As Boolean
        Return FetchRow(rowNum, fetchStatus, hContext, False)
    End Function

    Public Function FetchRow(ByVal rowNum As Long, _
                             ByRef fetchStatus As SalLong, _
                             ByVal useErrException As Boolean) As Boolean
        Return FetchRow(rowNum, fetchStatus, Nothing, useErrException)
    End Function

    Public Function FetchRow(ByVal rowNum As Long, _
                             ByRef fetchStatus As SalLong, _
                             ByVal hContext As SalContext, _
                             ByVal useErrException As Boolean) As Boolean


        ' Reposition for row
        ' REFERENCE - Total Extension guide Pg. 35
        Dim errorOccurred As Boolean

        'Test for nothing datatable
        If myDataTable Is Nothing OrElse myCurStatement Is Nothing OrElse Not myConnection.ResultSetMode Then
            Return False
        End If

        myCurStatement.SetupIntoDelegate(hContext)
        errorOccurred = False

        Try
            ' rowNum is a zero-based index into the buffered table. An out-of-range number leaves
            ' the current position unchanged and reports status 1.
            If rowNum < 0 OrElse rowNum >= myDataTable.Rows.Count Then
                fetchStatus.Value = FETCH_EOF
            Else
                myCurrentRow = rowNum
                myCurStatement.CurrentRow = myDataTable.Rows(myCurrentRow)
                fetchStatus.Value = FETCH_Ok
                errorOccurred = True
            End If
        Catch ex As Exception
            HandleException(ex, useErrException, Err.Description, errorOccurred, lastKnownError, errorEventOff, Me)
        End Try

        Return errorOccurred

    End Function

    Public Function FetchRow(ByVal rowNum As Long, ByRef fetchStatus As SalDecimal) As Boolean
        Return FetchRow(rowNum, fetchStatus, Nothing, False)
    End Function

    Public Function FetchRow(ByVal rowNum As Long, ByRef fetchStatus As SalDecimal, ByVal hContext As SalContext) As Boolean
        Return FetchRow(rowNum, fetchStatus, hContext, False)
    End Function

    Public Function FetchRow(ByVal rowNum As Long, _
                             ByRef fetchStatus As SalDecimal, _
                             ByVal useErrException As Boolean) As Boolean
        Return FetchRow(rowNum, fetchStatus, Nothing, useErrException)
    End Function

    Public Function FetchRow(ByVal rowNum As Long, _
                             ByRef fetchStatus As SalDecimal, _
                             ByVal hContext As SalContext, _
                             ByVal useErrException As Boolean) As Boolean

        'Convert to a long data type, use it, copy the results
        Dim targetStatus As New SalLong(0)
        Dim returnValue = FetchRow(rowNum, targetStatus, hContext, useErrException)
        'Copy results back
        fetchStatus.Value = targetStatus.Value
        Return returnValue

    End Function

    '
    ' This function searches the error.sql file to find the text for the
    ' given error number.
    '
    Public Shared Function ErrorText(ByVal errorNumber As Long, ByVal typeOfText As Long, _
                  ByRef textOfError As String, ByVal maxLen As Long, ByRef actualLength As SalLong) As Boolean

        Dim reason As String = String.Empty
        Dim remedy As String = String.Empty
        Dim returnValue As Boolean

        textOfError = ""
        actualLength.Value = 0

        Try

            If FetchErrorFromErrorDotSql(errorNumber, textOfError, reason, remedy) Then
                ' SQLERROR_Reason returns the reason and SQLERROR_Remedy the remedy. Any other
                ' value returns the message line.
                If typeOfText = SQLERROR_Reason Then
                    textOfError = reason
                ElseIf typeOfText = SQLERROR_Remedy Then
                    textOfError = remedy
                End If

            Else
                'See if we can find it in the collection
                '
                Try
                    ' Errors missing from the file fall back to the texts that SignalError stored
                    ' in memory. A missing key raises ArgumentException, which leaves the text
                    ' empty.
                    textOfError = CStr(errorDescriptions.Item(errorNumber.ToString))
                Catch ex As ArgumentException
                Catch ex As Exception
                    SalTrace.WriteLine("SqlHandle", "ErrorText", ex.Message, TraceLevel.Error)
                End Try
            End If
            ' True means the lookup ran, not that a text was found. An unknown error still returns
            ' True with an empty string.
            returnValue = True
        Catch
            returnValue = False
        End Try

        ' The result is cut to maxLen characters, and actualLength reports the length actually
        ' returned.
        If (textOfError.Length > maxLen) Then textOfError = Left(textOfError, maxLen)
        actualLength.Value = textOfError.Length

        Return returnValue

    End Function

    'The main part of it is squirreled away here
    Public Shared Function GetErrorText(ByVal errorNumber As Long, ByRef errorText As String) As Boolean

        Dim errorReason As String = String.Empty
        Dim errorRemedy As String = String.Empty

        errorText = ""
        Try

            If Not FetchErrorFromErrorDotSql(errorNumber, errorText, errorReason, errorRemedy) Then
                'See if we can find it in the collection
                Try
                    errorText = CStr(errorDescriptions.Item(errorNumber.ToString))
                Catch ex As ArgumentException
                    SalTrace.WriteLine("SqlHandle", "GetErrorText", ex.Message, TraceLevel.Info)
                Catch ex As Exception
                    SalTrace.WriteLine("SqlHandle", "GetErrorText", ex.Message, TraceLevel.Error)
                End Try
            End If
            Return True
        Catch
            Return False
        End Try
    End Function

    'Just gives the basic text, string
    Public Shared Function GetErrorTextX(ByVal errorNumber As Long) As String

        Dim errorReason As String = String.Empty
        Dim errorRemedy As String = String.Empty
        Dim errorText As String = ""

        Try
            ' Any failure, including an unknown error number, returns an empty string instead of
            ' throwing.
            If Not FetchErrorFromErrorDotSql(errorNumber, errorText, errorReason, errorRemedy) Then
                'See if we can find it in the collection
                errorText = CStr(errorDescriptions.Item(errorNumber.ToString))
            End If
        Catch
            errorText = ""
        End Try
        Return errorText
    End Function

    '
    ' Retrieve the last error and text
    '
    Public Shared Function GetError(ByRef ErrorNumber As SalLong, _
                                    ByRef ErrorText As String) As Boolean

        ErrorNumber.Value = lastKnownError

        Try
            ' This reads only the in-memory texts. An error that was never signalled gives an
            ' empty string.
            ErrorText = CStr(errorDescriptions.Item(ErrorNumber.ToString))
        Catch
            ErrorText = ""
        End Try

        Return True

    End Function

#End Region
#End Region

#Region " Public Shared Methods "

    Public Shared Sub SignalError(ByVal e As SalSqlException)
        'Added "" for statementString parameter
        Dim errCnt As Integer = 0
        Dim handled As Boolean
        ' The public entry never suppresses the event. The error-count output is thrown away.
        SignalError(e.ActiveHandle, e.ErrorNum, e.Message, Nothing, errCnt, False, "", handled)
    End Sub

    Friend Shared Sub SignalError(ByVal curHandle As SqlHandle, _
                                  ByRef errorNum As Integer, _
                                  ByVal errorText As String, _
                                  ByVal colErrors As System.Collections.ICollection, _
                                  ByRef lastErrorNum As Integer, _
                                  ByVal errorEventOff As Boolean, _
                                  ByVal sqlStmt As String, _
                                  ByRef returnStatus As Boolean)

        'We'll return this to indicate if we handled it or if SAL should
        'handle it.  True indicates that we've handled it, so SAL doesn't
        'need to.

        Try
            returnStatus = False

            'Older DB2 servers: extract the error from the message text & set it up as we should have
            If curHandle.SqlProvider = ProviderType.DB2_OLEDB AndAlso GetServerVersion(ProviderType.DB2_OLEDB) < "08" Then
                ' Older DB2 messages carry the real error number as the four characters right
                ' after the 9-character "[DB2] SQL" prefix, so "[DB2] SQL0204N ..." yields 204.
                ' Clearing colErrors afterwards makes the parsed number and plain text be stored
                ' below instead of the provider's error list.
                If errorText.StartsWith("[DB2] SQL") Then
                    'This is the 4 digit error number, care of SELECT OBJECT_CODE FROM FND_MESSAGES
                    Dim db2ErrorNumber As String = errorText.Substring(9, 4)
                    'We need to reset errorReason to suit and set the errornum
                    Try
                        errorNum = System.Convert.ToInt32(db2ErrorNumber)
                        colErrors = Nothing
                    Catch ex As Exception
                        'NOP this will just use the original error number which is hopefully non zero!
                    End Try
                End If
            ElseIf SalConnection.UseRemoteConnections Then
                ' Remote connections never pass provider error lists on, so only the plain message
                ' text is recorded.
                colErrors = Nothing
            End If


            '
            ' Set up a message dialog box based on the error number for lookup purposes
            '
            If colErrors IsNot Nothing AndAlso colErrors.Count > 0 Then
                Try
                    curHandle.myConnection.dbImplementation.BuildErrorInfo(curHandle, colErrors, errorDescriptions, errorNum, errorText)
                Catch ex As ArgumentException
                End Try
            Else
                Try
                    ' Collection.Add throws ArgumentException on a duplicate key. That exception
                    ' is ignored, so the first text stored for an error number is the one kept.
                    errorDescriptions.Add(errorText, errorNum.ToString, Nothing, Nothing)   'Using the .Add method puts it at the end; using the key as the ID
                Catch ex As ArgumentException
                End Try
            End If

            '
            ' Update the public error variable
            '
            lastErrorNum = errorNum

            If Not errorEventOff Then
                Dim args As New SqlErrorMsgEventArgs _
                        (8195, curHandle, errorNum, 0)

                '
                ' Notify any listeners
                '
                RaiseEvent SqlError(args)

                ' A listener that sets ReturnValue takes over. Its value is returned as handled or
                ' not, and no dialog is shown. With no listener, or one that leaves ReturnValue
                ' unset, the user sees the dialog and returnStatus stays False.
                If args.ReturnValue Is Nothing Then
                    Sal.ShowError("Error #: " & errorNum.ToString & _
                    vbCrLf & "Error Description: " & errorText & _
                    vbCrLf & "SQL: ", "SQL Error")
                Else
                    returnStatus = CBool(args.ReturnValue)
                End If
            End If

            ' This runs even when errorEventOff is set, so an error can close the application
            ' without any event or dialog.
            If SalTrace.ContinueOnEvent = False Then
                Application.Exit()
            End If

        Catch ex As Elmerio.TD.Runtime.Flat.SalQuitException
            Throw
        Catch ex As Exception
            SalTrace.WriteLine("SqlHandle", "SignalError", ex.Message, TraceLevel.Error)
        End Try

    End Sub

    '
    ' Extracts error information from the wParam and lParam parameters.
    ' Returns FALSE on failure.  When used in ErrorEvent proc, should
    ' always succeed.  wParam/lParam are longs.
    '
    Public Shared Function ExtractArgs(ByVal wParam As Object, ByVal lParam As Object, _
        ByRef hSql As SqlHandle, ByRef nError As SalDecimal, ByRef nPos As SalDecimal) As Boolean

        Dim tError As SalLong
        Dim tPos As SalLong

        Dim returnValue = ExtractArgs(wParam, lParam, hSql, tError, tPos)

        nError = tError
        nPos = tPos
        Return returnValue
    End Function

    ''' <summary>
    ''' Reads the arguments of a SQL error message: wParam is the handle, and lParam holds the
    ''' error number in its low word and the error position in its high word.
    ''' </summary>
    Public Shared Function ExtractArgs(ByVal wParam As Object, ByVal lParam As Object, _
        ByRef hSql As SqlHandle, ByRef nError As SalLong, ByRef nPos As SalLong) As Boolean

        Dim packed As Long = CLng(SalNumber.ToDecimal(lParam))
        hSql = TryCast(wParam, SqlHandle)
        nError = New SalLong(packed And &HFFFFL)
        nPos = New SalLong((packed >> 16) And &HFFFFL)
        Return hSql IsNot Nothing
    End Function

#Region " Private Shared Methods "

    '
    ' This function searches the error.sql file to find the text for the given
    ' error number.  It returns a True/False indicating whether the error is
    ' is in the error.sql file.  Once an error is found, the rest of the error
    ' message is searched for the reason and remedy.
    '
    Private Shared Function FetchErrorFromErrorDotSql(ByVal errorNum As Long, _
            ByRef errorText As String, _
            ByRef errorReason As String, _
            ByRef errorRemedy As String) As Boolean

        Dim keyField As String
        Dim errorFileHandle As Integer
        Dim buffer As String
        Dim searchString As String

        Dim foundError As Boolean
        Dim endOfFile As Boolean

        Dim reasonStart As Boolean
        Dim remedyStart As Boolean

        Try

            errorFileHandle = FreeFile()

            'We need to modify this as we have it in two places!
            searchString = Application.ExecutablePath
            ' InStrRev is 1-based, so the substring length keeps the trailing backslash. For
            ' example, "C:\App\run.exe" gives "C:\App\".
            searchString = searchString.Substring(0, InStrRev(searchString, "\"))

            searchString = searchString & "error.sql"
            Dim myFileInfo As New FileInfo(searchString)

            ' The error file is looked for next to the executable first, then in the directory
            ' from GetSqlbaseDirectory. If it is in neither place, the lookup reports "not found"
            ' without opening anything.
            If myFileInfo.Exists = False Then
                'We need to hardcode sqlbase now so do:
                Dim myFinder As New StuffFinder
                searchString = myFinder.GetSqlbaseDirectory & "\\error.sql"
                myFileInfo = New FileInfo(searchString)

                If myFileInfo.Exists = False Then
                    Return False
                End If

            End If

            Microsoft.VisualBasic.FileOpen(errorFileHandle, searchString, OpenMode.Input, OpenAccess.Read, OpenShare.Shared, -1)

            ' Error keys are five digits with leading zeros, taken from the last five characters:
            ' 42 becomes "00042", and 123456 becomes "23456".
            keyField = "00000" + errorNum.ToString
            keyField = keyField.Substring(keyField.Length - 5)

            buffer = LineInput(errorFileHandle)

            endOfFile = False
            foundError = False
            While endOfFile = False AndAlso foundError = False
                If EOF(errorFileHandle) = True Then
                    endOfFile = True
                Else
                    If buffer.StartsWith(keyField) Then
                        foundError = True
                        endOfFile = True
                    Else
                        buffer = LineInput(errorFileHandle)
                    End If
                End If
            End While

            If foundError = True Then
                ' The message text starts after the five-digit key and one separator character.
                errorText = buffer.Substring(6)
                reasonStart = False
                remedyStart = False

                buffer = LineInput(errorFileHandle)
                ' Continuation lines are read until the next line that starts with a digit, which
                ' is where the next error entry begins, or to the end of the file.
                While buffer = "" OrElse Char.IsDigit(buffer(0)) = False
                    If buffer <> "" Then
                        ' Both labels take 14 characters: six spaces plus "Reason: " or "Remedy:
                        ' ". Text after the label starts the field.
                        If buffer.StartsWith("      Reason: ") Then
                            reasonStart = True
                            errorReason = buffer.Substring(14)
                        ElseIf reasonStart Then
                            errorReason = errorReason & " " & buffer.Trim
                        ElseIf buffer.StartsWith("      Remedy: ") Then
                            remedyStart = True
                            errorRemedy = buffer.Substring(14)
                        ElseIf remedyStart Then
                            errorRemedy = errorRemedy & " " & buffer.Trim
                        End If
                    Else
                        'buffer contains a blank line
                        reasonStart = False
                        remedyStart = False
                    End If
                    If EOF(errorFileHandle) Then Exit While
                    buffer = LineInput(errorFileHandle)
                End While
            End If
            Microsoft.VisualBasic.FileClose(errorFileHandle)

            Return foundError
        Catch ex As FileNotFoundException
            ' A missing setting or the value "1" shows a dialog to the user. Any other value keeps
            ' only the trace entry.
            If ConfigurationManager.AppSettings("ErrorSQLFileWarning") Is Nothing OrElse ConfigurationManager.AppSettings("ErrorSQLFileWarning") = "1" Then Sal.ShowError("Unable to open error.sql", "FetchErrorFromErrorDotSql")
            SalTrace.WriteLine("SqlHandle", "FetchErrorFromErrorDotSql", "Unable to open error.sql file to retrieve error text.", TraceLevel.Info)
            Return False
        Catch ex As Exception
            SalTrace.WriteLine("SqlHandle", "FetchErrorFromErrorDotSql", ex.Message, TraceLevel.Error)
            Return False
        End Try

    End Function

#End Region
#End Region

#Region " Public Methods - Unsupported "

    Public Function SetIsolationLevel(ByVal newLevel As String) As Boolean
        Return SetIsolationLevel(newLevel, False)
    End Function

#End Region

End Class 'SqlHandle
