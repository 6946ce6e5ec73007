Imports Gupta.SQLBase.Data
Imports Elmerio.TD.Runtime.SalSystem

Partial Public Class SqlHandle

    Private m_stateFlag As Boolean

    ''' <summary>
    ''' Set the isolation level of transactions for the current session (also called
    '''  lock mode in Elmerio).
    ''' </summary>
    ''' <param name="newLevel">New isolation level to set.  Values can be CS for 
    '''   Cursor Stability, RL for Release Locks, or RR for Repeatable Read.  In
    '''   SQLBase, the only value acceptable is RR.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function SetIsolationLevel(ByVal newLevel As String, ByVal useErrException As Boolean) As Boolean
        Dim bRet As Boolean = False
        Dim ex As Exception

        Try
            Dim isoLevel As System.Data.IsolationLevel

            Select Case newLevel
                Case "CS"
                    isoLevel = IsolationLevel.ReadCommitted
                Case "RL"
                    isoLevel = IsolationLevel.ReadUncommitted
                Case "RR"
                    isoLevel = IsolationLevel.RepeatableRead
                Case Else
                    ' Any code other than CS, RL or RR returns False at once, without
                    ' signalling an error.
                    Return False
            End Select
            bRet = SetIsolationLevel(isoLevel)

        Catch ex
            HandleException(ex, useErrException, ex.Message, bRet)
        End Try

        Return bRet

    End Function

    ' overload function
    ''' <summary>
    ''' Set the isolation level of transactions for the current session (also called
    '''  lock mode in Elmerio).
    ''' </summary>
    ''' <param name="newLevel">New isolation level to set. See System.Data.IsolationLevel
    ''' for possible values.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function SetIsolationLevel(ByVal newLevel As IsolationLevel) As Boolean
        Return SetIsolationLevel(newLevel, False)
    End Function

    Public Function SetIsolationLevel(ByVal newLevel As IsolationLevel, ByVal useErrException As Boolean) As Boolean
        Dim bRet As Boolean = False

        Try
            ' The value is recorded on the SalConnection type for later connections, and on the
            ' handle's own connection, if any, for its next transaction.
            SalConnection.IsolationLevelSetByUser = newLevel
            If myConnection IsNot Nothing Then myConnection.IsolationLevel = newLevel
            bRet = True

        Catch ex As Exception
            HandleException(ex, useErrException, ex.Message, bRet, lastKnownError, errorEventOff, Me)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Set the lock timeout limit for the current session.
    ''' </summary>
    ''' <param name="lngSeconds">Lock timeout limit in seconds.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    ''' <remarks>Currently only implemented for SQL Server.</remarks>
    Public Function SetLockTimeout(ByVal lngSeconds As Long) As Boolean
        Return SetLockTimeout(lngSeconds, False)
    End Function

    Public Function SetLockTimeout(ByVal lngSeconds As Long, ByVal useErrException As Boolean) As Boolean
        Dim bRet As Boolean
        Dim dbName As String
        Dim objCmd As IDbCommand = Nothing

        Try
            ' Do a different operation, based on the database type
            dbName = Me.myDatabase

            ' Only an exact match on "SQLSERVER" takes this path. Every other database name is
            ' traced and returns False without contacting the server.
            If dbName = "SQLSERVER" Then
                ' NOTE: SQL Server measures in miliseconds, not seconds!
                lngSeconds = lngSeconds * 1000

                ' Commit any open transaction that exists
                Commit()

                ' Set the timeout value:
                If myDataProvider = ProviderType.SQLServer_OLEDB Then
                    objCmd = myConnection.Connection.CreateCommand
                    objCmd.Connection = myConnection.Connection
                    objCmd.CommandType = CommandType.Text
                    objCmd.CommandText = "Set LOCK_TIMEOUT " & lngSeconds.ToString
                    objCmd.ExecuteNonQuery()
                ElseIf myDataProvider = ProviderType.ODBC Then
                    objCmd = myConnection.Connection.CreateCommand
                    objCmd.Connection = myConnection.Connection
                    objCmd.CommandType = CommandType.Text
                    objCmd.CommandText = "Set LOCK_TIMEOUT " & lngSeconds.ToString
                    objCmd.ExecuteNonQuery()
                End If
                bRet = True
            Else
                SalTrace.WriteLine("SqlHandle", "SetLockTimeout", "Function not implemented for " & myDatabase, TraceLevel.Warning)
                Return False
            End If

        Catch ex As Exception
            HandleException(ex, useErrException, ex.Message, bRet, lastKnownError, errorEventOff, Me)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Gets the value of a connection characteristic.
    ''' </summary>
    ''' <param name="parameterToGet">ID of the characteristic.  Built-in
    ''' characteristics can be obtained in the Elmerio.TD.Runtime.Database.DbConstants
    ''' class.  </param>
    ''' <param name="paramValueNum">Numeric value of characteristic returned.</param>
    ''' <param name="paramValueStr">String value of characteristic returned.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function GetParameter(ByVal parameterToGet As Long, ByRef paramValueNum As SalLong, ByRef paramValueStr As String) As Boolean
        Return GetParameter(parameterToGet, paramValueNum, paramValueStr, False)
    End Function

    Public Function GetParameter(ByVal parameterToGet As Long,
                                 ByRef paramValueNum As SalLong,
                                 ByRef paramValueStr As String,
                                 ByVal useErrException As Boolean) As Boolean

        Dim bRet As Boolean = False
        Dim exSys As System.SystemException
        Dim ex As System.Exception

        Try
            Select Case parameterToGet
            ' Supported parameters
                Case DBP_PRESERVE
                    ' Unsupported codes fall through with bRet False and both outputs
                    ' untouched. paramValueStr is never written by any code.
                    paramValueNum.Value = If(Me.shouldPreserveRecordset, 1, 0)
                    bRet = True

                Case DBP_AUTOCOMMIT
                    paramValueNum.Value = If(Me.shouldAutoCommit, 1, 0)
                    bRet = True

                Case DBP_BRAND
                    paramValueNum.Value = GetBrandParameter()
                    bRet = True

                Case DBP_TIMEOUT
                    paramValueNum.Value = myTimeout
                    bRet = True

                Case Else
                    ' Unsupported parameter
            End Select

        Catch exSys
            HandleSystemException(exSys)

        Catch ex
            ' With useErrException set, the error is raised as SalSqlException and the
            ' SignalError and trace steps below are skipped. Inside a Catch block, Err holds
            ' the caught exception.
            If useErrException Then
                Throw New SalSqlException(Me, Err.Number, Err.Description)
            End If
            SignalError(Me, Err.Number, Err.Description, Nothing, lastKnownError,
                        errorEventOff, myCurStatement.SQLStatement, bRet)
            SalTrace.WriteLine("SqlHandle", "GetParameter", ex.Message, TraceLevel.Error)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Reads session parameter DBP_BRAND from the connection and ignores the string result. The Long is
    ''' narrowed to Integer on return.
    ''' </summary>
    Protected Function GetBrandParameter() As Integer
        Dim vendor As Long = 0
        Dim sessionString As String = String.Empty

        myConnection.GetSessionParameter(DBP_BRAND, vendor, sessionString)

        Return vendor
    End Function

    ''' <summary>
    ''' Overload of GetParameter that operates on SalDecimal numeric parameters.
    ''' </summary>
    ''' <param name="parameterToGet">ID of the characteristic.  Built-in
    ''' characteristics can be obtained in the Elmerio.TD.Runtime.Database.DbConstants
    ''' class.</param>
    ''' <param name="paramValueNum">Numeric value of characteristic returned.</param>
    ''' <param name="paramValueStr">String value of characteristic returned.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetParameter(ByVal parameterToGet As Long,
                                 ByRef paramValueNum As SalDecimal,
                                 ByRef paramValueStr As String) As Boolean
        Return GetParameter(parameterToGet, paramValueNum, paramValueStr, False)
    End Function

    Public Function GetParameter(ByVal parameterToGet As Long,
                                 ByRef paramValueNum As SalDecimal,
                                 ByRef paramValueStr As String,
                                 ByVal useErrException As Boolean) As Boolean
        Dim paramValueLng As SalLong = New SalLong(0)
        Dim bRet As Boolean

        ' The SalLong result is copied back on every normal return, so paramValueNum becomes 0
        ' when the code is unsupported.
        bRet = GetParameter(parameterToGet, paramValueLng, paramValueStr)
        paramValueNum.Value = paramValueLng.Value

        Return bRet
    End Function

    ''' <summary>
    ''' Sets the value of a connection characteristic.
    ''' </summary>
    ''' <param name="parameterToSet">ID of the characteristic.  Built-in
    ''' characteristics can be obtained in the Elmerio.TD.Runtime.Database.DbConstants
    ''' class.  </param>
    ''' <param name="newValueNum">New numeric value of characteristic.</param>
    ''' <param name="newValueStr">New string value of characteristic.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function SetParameter(ByVal parameterToSet As Long, ByVal newValueNum As Long, ByVal newValueStr As String) As Boolean
        Return SetParameter(parameterToSet, newValueNum, newValueStr, False)
    End Function

    Public Function SetParameter(ByVal parameterToSet As Long, ByVal newValueNum As Long, ByVal newValueStr As String, ByVal useErrException As Boolean) As Boolean
        Dim bRet As Boolean = False
        Dim errStr As String

        Try
            Select Case parameterToSet
                ' Supported parameters
                Case DBP_PRESERVE
                    ' Any non-zero value turns the flag on, so 2 and -1 both mean True.
                    If newValueNum = 0 Then
                        Me.shouldPreserveRecordset = False
                    Else
                        Me.shouldPreserveRecordset = True
                    End If

                    bRet = True

                Case DBP_AUTOCOMMIT
                    ' Same rule as DBP_PRESERVE: zero turns autocommit off and any other value turns
                    ' it on.
                    If newValueNum = 0 Then
                        Me.shouldAutoCommit = False
                    Else
                        Me.shouldAutoCommit = True
                    End If
                    If myConnection IsNot Nothing Then myConnection.shouldAutoCommit = Me.shouldAutoCommit

                    bRet = True

                Case DBP_TIMEOUT
                    ' Accepts 0 through 31999 only. For example 45 is stored, while -1 or
                    ' 32000 leave myTimeout unchanged and return False.
                    If Not ((newValueNum < 0) OrElse (newValueNum >= 32000)) Then
                        Me.myTimeout = newValueNum
                        ' myTimeout keeps the new value even when there is no current command.
                        ' True is returned only when the value could also be applied to an
                        ' existing DbCommand.
                        If myCurStatement IsNot Nothing Then
                            If myCurStatement.DbCommand IsNot Nothing Then
                                myCurStatement.DbCommand.CommandTimeout = myTimeout
                                bRet = True
                            End If
                        End If
                    End If

                Case DBP_ROLLBACKONTIMEOUT
                    errStr = String.Empty
                    If myDataProvider = ProviderType.SQLBase Then
                        ' Numeric mode, so the value must fit an unsigned 32-bit integer (0 to
                        ' 4294967295). The empty string argument is ignored in this mode.
                        If Not SQLBaseSetLowLevelParam(3007, newValueNum, String.Empty, errStr, True) Then
                            SalTrace.WriteLine("SqlHandle", "SetParameter", errStr, TraceLevel.[Error])
                        End If
                    Else
                        SalTrace.WriteLine("SqlHandle", "SetParameter", "DBP_ROLLBACKONTIMEOUT only supported for SQLBase.", TraceLevel.[Error])
                    End If

                Case DBP_LOCKWAITTIMEOUT
                    SetLockTimeout(newValueNum, useErrException)

                Case Else
                    SalTrace.WriteLine("SqlHandle", "SetParameter", "The parameter with value: " & parameterToSet & " is not currently supported.", TraceLevel.[Error])
            End Select

        Catch ex As Exception
            HandleException(ex, useErrException, ex.Message, bRet, lastKnownError, errorEventOff, Me)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Returns any parameter of the SqlHandle. This is only valid for SQLBase and may have unpredictable affects on the driver.
    ''' </summary>
    ''' <param name="parameterToSet">>The integer code of the parameter record to return.</param>
    ''' <param name="nCurrValue">The current value as a number for the record in question.</param>
    ''' <param name="sCurrValue">The current value as a string for the record in question.</param>
    ''' <param name="bNumber">Indicates that the value is numeric and not string data.</param>
    ''' <returns>Status code TRUE if call succeeds.</returns>
    ''' <remarks>This function is only applicable to SQLBase. There is a good chance that changing values in this
    ''' function or changing values in Other locations will have unpredictable affects.
    ''' </remarks>
    Public Function GetParameterAll(ByVal parameterToSet As Long,
                                    ByRef nCurrValue As SalDecimal,
                                    ByRef sCurrValue As String,
                                    ByVal bNumber As Boolean) As Boolean
        Return GetParameterAll(parameterToSet, nCurrValue, sCurrValue, bNumber, False)
    End Function

    Public Function GetParameterAll(ByVal parameterToSet As Long,
                                    ByRef nCurrValue As SalDecimal,
                                    ByRef sCurrValue As String,
                                    ByVal bNumber As Boolean,
                                    ByVal useErrException As Boolean) As Boolean
        Dim bRet As Boolean
        Dim sErr As String = String.Empty
        Dim bIsOK As Boolean = False
        Dim nCurr As SalLong = 0

        ' nCurrValue is always overwritten. Because nCurr starts at 0, a failed lookup yields
        ' 0.
        bRet = GetParameterAll(parameterToSet, nCurr, sCurrValue, bNumber, useErrException)
        nCurrValue = nCurr

        Return bRet
    End Function

    Public Function GetParameterAll(ByVal parameterToSet As Long, ByRef nCurrValue As SalLong, ByRef sCurrValue As String, ByVal bNumber As Boolean) As Boolean
        Return GetParameterAll(parameterToSet, nCurrValue, sCurrValue, bNumber, False)
    End Function

    Public Function GetParameterAll(ByVal parameterToSet As Long,
                                    ByRef nCurrValue As SalLong,
                                    ByRef sCurrValue As String,
                                    ByVal bNumber As Boolean,
                                    ByVal useErrException As Boolean) As Boolean
        Dim sErr As String = String.Empty
        Dim bIsOK As Boolean = False

        Try
            ' A handle that is not connected is only traced and returns False, and the outputs
            ' are left untouched.
            If Me.IsConnected Then
                If myDataProvider = ProviderType.SQLBase Then
                    If Not SQLBaseGetLowLevelParam(parameterToSet,
                                                  nCurrValue, sCurrValue, sErr,
                                                  bNumber) Then
                        SalTrace.WriteLine("SqlHandle",
                                           "GetParameterAll", sErr,
                                           TraceLevel.Error)
                    Else
                        bIsOK = True
                    End If
                Else
                    SalTrace.WriteLine("SqlHandle",
                                       "GetParameterAll",
                                       "GetParameterAll only supported for SQLBase.", TraceLevel.Error)
                    Return False
                End If
            Else
                SalTrace.WriteLine("SqlHandle", "GetParameterAll", "Cannot get parameter because SqlHandle is not connected.", TraceLevel.Error)
            End If
            Return bIsOK

        Catch ex As Exception
            ' If HandleException returns instead of throwing, the function ends without a
            ' Return and so yields False.
            HandleException(ex, useErrException, ex.Message, bIsOK, lastKnownError, errorEventOff, Me)
        End Try
    End Function

    Private Function SQLBaseGetLowLevelParam(ByVal parameterToGet As Long,
                                             ByRef nCurrValue As SalLong,
                                             ByRef sCurrValue As String,
                                             ByRef errStr As String,
                                             ByVal bNumber As Boolean) As Boolean
        Dim cmd As SQLBaseCommand = Nothing
        Dim bDisposable As Boolean
        Dim paramBuf() As Byte
        Dim retLen As Integer

        Try
            ' Set cmd as SQLBaseCommand
            ' Assume if either are bad that we should create a new one.Keeps the code shorter.
            If Me.myCurStatement Is Nothing OrElse
               Me.myCurStatement.DbCommand Is Nothing Then

                ' If conn(ection) is good then try to create one.
                If Not Me.myConnection Is Nothing Then
                    Try
                        ' This temporary command belongs to this call, and bDisposable marks
                        ' it for disposal in the Finally block. A command borrowed from
                        ' myCurStatement is never disposed here.
                        cmd = New SQLBaseCommand
                        bDisposable = True
                        cmd.Connection = myConnection.Connection
                    Catch ex As Exception
                        errStr = "Unable to create a SQLBaseCommand or assign it a Connect:  " & ex.Message
                        Return False
                    End Try
                Else
                    ' No connection means no parameter setting!
                    errStr = "No database connection for this SQLHandle."
                    Return False
                End If
            Else
                ' A current command of any other type is rejected. It is not replaced by a
                ' temporary SQLBaseCommand.
                If TypeOf Me.myCurStatement.DbCommand Is SQLBaseCommand Then
                    cmd = Me.myCurStatement.DbCommand
                Else
                    errStr = "Wrong type of Command object."
                    Return False
                End If
            End If

            Try
                ' Define an appropriate buffer (4 bytes for numbers, >= 128 bytes for strings)
                If bNumber Then
                    ' A numeric value comes back in 4 bytes. A string may use at most 128
                    ' bytes.
                    paramBuf = New Byte(3) {0, 0, 0, 0}
                Else
                    paramBuf = New Byte(127) {}
                    Array.Clear(paramBuf, 0, 128)
                End If
                cmd.GetSQLBaseParameter(parameterToGet, paramBuf, retLen)
            Catch ex As Exception
                errStr = "SetSQLBaseParameter call failed:  " & ex.Message
                Return False
            End Try

            If Not bNumber Then
                Dim sBuf() As Byte

                ' Convert to string (SQLBase stores string buffers as null terminated strings of bytes!)
                sBuf = New Byte(retLen - 1) {}
                Try
                    ' If the driver reports more than 128 bytes, Array.Copy throws and the
                    ' call fails. A reported length of 0 gives an empty string.
                    Array.Copy(paramBuf, sBuf, retLen)
                    ' On .NET Framework, Encoding.Default is the system ANSI code page. The
                    ' set path uses the same encoding, so a string written there reads back
                    ' the same here.
                    Dim enc As System.Text.Encoding = System.Text.Encoding.Default
                    sCurrValue = enc.GetString(sBuf)
                Catch ex As Exception
                    errStr = "Binary decoding of parameter string failed: " & ex.Message
                    Return False
                End Try
            Else
                ' Value is a number - return a 32 bit unsigned integer.
                Try
                    ' Use bitconverter to decode the binary buffer as as 32-bit integer.
                    Dim lBits As UInt32 = BitConverter.ToUInt32(paramBuf, 0)
                    nCurrValue = lBits
                Catch ex As Exception
                    errStr = "Binary decoding of numeric parameter failed: " & ex.Message
                    Return False
                End Try
            End If
            Return True

        Finally
            ' This runs on every exit, including the early Returns. bDisposable is set right
            ' after construction, so a command whose Connection assignment throws is still
            ' disposed.
            If bDisposable Then
                cmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sets the value of a SQL Base connection characteristic.
    ''' </summary>
    ''' <param name="parameterToSet">The characteristic to modify. Built-in
    ''' characteristics can be obtained in the Elmerio.TD.Runtime.Database.DbConstants
    ''' class.</param>
    ''' <param name="newValueNum">Numeric value of characteristic.</param>
    ''' <param name="newValueStr">String value of characteristic.</param>
    ''' <param name="bNumber">Indicates that the value is numeric and not string data.</param>
    ''' <returns>Status code TRUE if call succeeds.</returns>
    ''' <remarks>Not available for any provider other than SQLBase. This function
    ''' may have unpredictable affects on the SQLBase driver.
    ''' </remarks>
    Public Function SetParameterAll(ByVal parameterToSet As Long, ByVal newValueNum As Long, ByVal newValueStr As String, ByVal bNumber As Boolean) As Boolean
        Return SetParameterAll(parameterToSet, newValueNum, newValueStr, bNumber, False)
    End Function

    Public Function SetParameterAll(ByVal parameterToSet As Long, ByVal newValueNum As Long,
                                    ByVal newValueStr As String, ByVal bNumber As Boolean,
                                    ByVal useErrException As Boolean) As Boolean
        Dim sErr As String = ""
        Dim bIsOK As Boolean = False

        Try
            ' A handle that is not connected is only traced and returns False. Nothing is sent
            ' to the driver.
            If Me.IsConnected Then
                If myDataProvider = ProviderType.SQLBase Then
                    If Not SQLBaseSetLowLevelParam(parameterToSet, newValueNum, newValueStr, sErr, bNumber) Then
                        SalTrace.WriteLine("SqlHandle", "SetParameterAll", sErr, TraceLevel.Error)
                    Else
                        bIsOK = True
                    End If
                Else
                    SalTrace.WriteLine("SqlHandle", "SetParameterAll", "SetParameterAll only supported for SQLBase.", TraceLevel.Error)
                    Return False
                End If
            Else
                SalTrace.WriteLine("SqlHandle", "SetParameterAll", "Cannot set parameter because SqlHandle is not connected.", TraceLevel.Error)
            End If

        Catch ex As Exception
            HandleException(ex, useErrException, ex.Message, bIsOK, lastKnownError, errorEventOff, Me)
        End Try

        Return bIsOK
    End Function

    Private Function SQLBaseSetLowLevelParam(ByVal parameterToSet As Long,
                                             ByVal newValueNum As Long,
                                             ByVal newValueStr As String,
                                             ByRef errStr As String,
                                             ByVal bNumber As Boolean) As Boolean
        Dim cmd As SQLBaseCommand = Nothing
        Dim bDisposable As Boolean

        Try
            ' Set cmd as SQLBaseCommand
            ' Assume if either are bad that we should create a new one.
            If Me.myCurStatement Is Nothing OrElse
               Me.myCurStatement.DbCommand Is Nothing Then

                ' If conn(ection) is good then try to create one.
                If Not Me.myConnection Is Nothing Then
                    Try
                        cmd = New SQLBaseCommand
                        bDisposable = True
                        cmd.Connection = myConnection.Connection
                    Catch ex As Exception
                        errStr = "Unable to create a SQLBaseCommand or assign it a Connect:  " & ex.Message
                        Return False
                    End Try
                Else
                    ' No connection means no parameter setting!
                    errStr = "No database connection for this SQLHandle."
                    Return False
                End If
            Else
                If TypeOf Me.myCurStatement.DbCommand Is SQLBaseCommand Then
                    cmd = Me.myCurStatement.DbCommand
                Else
                    errStr = "Wrong type of Command object."
                    Return False
                End If
            End If

            ' Properly convert from real types to binary types (strings are null terminated).
            Dim paramBuf() As Byte
            Dim lLen As Integer

            If Not bNumber Then
                Try
                    Dim enc As System.Text.Encoding = System.Text.Encoding.Default
                    ' A Nothing string makes GetBytes throw, so the call fails with an error
                    ' message. lLen is the encoded byte count, so "ABC" gives 3.
                    paramBuf = enc.GetBytes(newValueStr)
                    lLen = paramBuf.Length
                Catch ex As Exception
                    errStr = "Binary encoding of parameter string failed: " & ex.Message
                    Return False
                End Try
            Else
                Try
                    ' Use bitconverter to create an appropriate buffer
                    Dim lBits As UInt32 = CUInt(newValueNum)
                    paramBuf = BitConverter.GetBytes(lBits)
                    lLen = 4
                Catch ex As Exception
                    errStr = "Binary encoding of numeric parameter failed: " & ex.Message
                    Return False
                End Try
            End If

            If paramBuf Is Nothing Then
                errStr = "The parameter cannot be converted to binary."
                Return False
            End If

            ' Set the SQLBase parameter using the command object
            Try
                cmd.SetSQLBaseParameter(parameterToSet, paramBuf, lLen)
                Return True
            Catch ex As Exception
                errStr = "SetSQLBaseParameter call failed:  " & ex.Message
                Return False
            End Try

        Finally
            If bDisposable Then
                cmd.Dispose()
            End If
        End Try
    End Function

    Private Function MakeSQLBaseUINTAsBoolParam(ByVal inParam As Long) As Byte()
        ' Any non-zero value becomes 1, so 5 and -1 both produce the same 4-byte buffer as 1.
        If inParam = 0 Then
            ' False
            Return MakeSQLBaseUINTAsParam(0)
        Else
            ' Non-Zero
            Return MakeSQLBaseUINTAsParam(1)
        End If
    End Function

    Private Function MakeSQLBaseUINTAsParam(ByVal inParam As Long) As Byte()
        Try
            ' Returns Nothing for values outside 0 to 4294967295, so callers must check the
            ' result before use.
            Dim lBits As UInt32 = CUInt(inParam)
            Return BitConverter.GetBytes(lBits)
        Catch ex As Exception
            ' Return NULL on error
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets the result set mode for the session. If false (the default), then no
    ''' result set is produced when sending a Select command with SqlExecute.
    ''' </summary>
    ''' <param name="newMode">True if result set should be returned.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    ''' <remarks>While results sets on SELECT statements are turned off, the result set
    ''' can be accessed using SqlFetch()</remarks>
    Public Function SetResultSet(ByVal newMode As Boolean) As Boolean
        Return SetResultSet(newMode, False)
    End Function

    Public Function SetResultSet(ByVal newMode As Boolean, ByVal useErrException As Boolean) As Boolean
        ' useErrException is not used. The call returns False only when the handle has no
        ' connection.
        If Not Me.myConnection Is Nothing Then
            Me.myConnection.ResultSetMode = newMode
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sets the inbound message buffer size for the current session.  This is typically used
    ''' when an inbound message is used that is set to a specified size and callbacks are not
    ''' used.
    ''' </summary>
    ''' <param name="nSize">Size of inbound message size, in bytes.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function SetInMessage(ByVal nSize As Long) As Boolean
        Return SetInMessage(nSize, False)
    End Function

    Public Function SetInMessage(ByVal nSize As Long, ByVal useErrException As Boolean) As Boolean
        Dim bRet As Boolean = False
        Dim ex As Exception

        Try
            Select Case (myDataProvider)
                Case ProviderType.SQLBase
                    If Me.myConnection IsNot Nothing AndAlso Me.myConnection.Connection IsNot Nothing Then
                        m_prevInMessageString = GetInMessageFromConnectionString()
                        With Me.myConnection.Connection
                            ' m_prevInMessageString includes its trailing ";", so the whole
                            ' old entry is replaced. For example, "DB=X;IMS=4096;" with nSize
                            ' 8192 becomes "DB=X;IMS=8192;". The append branch relies on the
                            ' existing string already ending in ";".
                            If m_prevInMessageString = String.Empty Then
                                ' Not there, append the IMS=<size> command to the end.
                                .ConnectionString &= "IMS=" & nSize.ToString() & ";"
                            Else
                                ' Replace it
                                .ConnectionString = .ConnectionString.Replace(m_prevInMessageString, "IMS=" & nSize.ToString() & ";")
                            End If
                        End With
                        m_bInMessageSet = True
                    End If

                Case Else
                    SalTrace.WriteLine("SqlHandle", "SetInMessage", "This function cannot be implemented with the current data provider.", TraceLevel.Warning)
            End Select
            ' True is also returned for other providers and when there is no connection. Only
            ' an exception gives False.
            bRet = True

        Catch ex
            HandleException(ex, useErrException, ex.Message, bRet, lastKnownError, errorEventOff, Me)
        End Try

        Return bRet
    End Function

    Private Function GetInMessageFromConnectionString() As String
        Dim sRetVal As String = String.Empty
        Dim strings() As String
        Dim connStr As String
        connStr = Me.myConnection.Connection.ConnectionString
        strings = connStr.Split(New Char() {";"c})    ' split by ";" and remove them
        For Each str As String In strings
            ' StartsWith is case-sensitive and does not skip leading spaces. An entry written
            ' as "ims=" or " IMS=" is therefore not found, and a second IMS entry gets
            ' appended.
            If str.StartsWith("IMS=") Then
                sRetVal = str & ";"
                Exit For
            End If
        Next
        Return sRetVal
    End Function

    ''' <summary>
    ''' Sets the outbound message buffer slightly larger for the current session.  This is typically used
    ''' when an outbound message is used that is set to a specified size and callbacks are not
    ''' used.
    ''' </summary>
    ''' <param name="nSize">Size of outbound message size, in bytes.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function SetOutMessage(ByVal nSize As Long) As Boolean
        Return SetOutMessage(nSize, False)
    End Function

    Public Function SetOutMessage(ByVal nSize As Long, ByVal useErrException As Boolean) As Boolean
        Dim bRet As Boolean = False
        Dim ex As Exception

        Try
            Select Case (myDataProvider)
                Case ProviderType.SQLBase
                    If Me.myConnection IsNot Nothing AndAlso Me.myConnection.Connection IsNot Nothing Then
                        m_prevOutMessageString = GetOutMessageFromConnectionString()
                        With Me.myConnection.Connection
                            ' As with IMS, "DB=X;OMS=1024;" with nSize 2048 becomes
                            ' "DB=X;OMS=2048;". The append branch relies on the existing
                            ' string already ending in ";".
                            If m_prevOutMessageString = String.Empty Then
                                ' Not there, append the OMS=<size> command to the end
                                .ConnectionString &= "OMS=" & nSize.ToString() & ";"
                            Else
                                ' Replace it
                                .ConnectionString = .ConnectionString.Replace(m_prevOutMessageString, "OMS=" & nSize.ToString() & ";")
                            End If
                            m_bOutMessageSet = True
                        End With
                    End If

                Case Else
                    SalTrace.WriteLine("SqlHandle", "SetOutMessage", "This function cannot be implemented with the current data provider.", TraceLevel.Warning)
            End Select

        Catch ex
            HandleException(ex, useErrException, myCurStatement.SQLStatement, bRet, lastKnownError, errorEventOff, Me)
            SalTrace.WriteLine("SqlHandle", "SetOutMessage", ex.Message, TraceLevel.Error)
        End Try

        Return True
    End Function

    Private Function GetOutMessageFromConnectionString() As String
        Dim sRetVal As String = String.Empty
        Dim strings() As String
        Dim connStr As String

        connStr = Me.myConnection.Connection.ConnectionString
        strings = connStr.Split(New Char() {";"c})    ' split by ";" and remove them
        For Each str As String In strings
            ' Matching follows the same rules as the IMS lookup: it is case-sensitive and does
            ' not skip spaces. The returned entry has ";" added so the caller's Replace
            ' removes the whole old entry.
            If str.StartsWith("OMS=") Then
                sRetVal = str & ";"
                Exit For
            End If
        Next
        Return sRetVal
    End Function

    Public Function GetSessionHandle(ByRef connection As SalConnection) As Boolean
        ' Only a session handle hands out its connection. On False the ByRef argument is left
        ' as passed in.
        If Me.myConnection.IsSessionHandle Then
            connection = Me.myConnection
            Return True
        Else
            ' Called from the wrong handle, return false
            Return False
        End If
    End Function

    ' Session handle only
    Public Function GetCommandText(ByRef strText As String) As Boolean
        ' strText keeps its value when False is returned, which happens for a non-session
        ' handle or when there is no current statement.
        If Me.myConnection.IsSessionHandle Then
            If myCurStatement IsNot Nothing Then
                strText = myCurStatement.SQLStatement
                Return True
            End If
        End If
        Return False
    End Function

    ' Return the last reported error
    Public Function SqlGetStatementErrorInfo(ByRef numErrorNumber As Long,
                                             ByRef strErrorDescription As String,
                                             ByRef strSqlState As String) As Boolean
        ' lastKnownError is shared by all handles, so with several sessions in use the number
        ' may come from another handle. The SQL state is never filled and is always an empty
        ' string.
        numErrorNumber = lastKnownError : strSqlState = ""
        GetErrorText(numErrorNumber, strErrorDescription)
        ' False means GetErrorText supplied no text. The description is then set to an empty
        ' string, so callers never receive Nothing.
        If strErrorDescription Is Nothing Then
            strErrorDescription = ""
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Executes the prepared statement, whose results are then fetched; the cursor name is not kept.
    ''' </summary>
    Public Function SqlOpen(ByVal cursorName As String, ByVal useErrException As Boolean) As Boolean
        Return Execute(useErrException)
    End Function

    ''' <summary>
    ''' Drops the results that SqlOpen gave, so the next fetch reports the end of the data.
    ''' </summary>
    Public Function SqlClose(ByVal cursorName As String, ByVal useErrException As Boolean) As Boolean
        Return CloseAllSPResultSets()
    End Function

    Public Shared Function DirectoryByName(ByVal strServerName As String, ByRef strDatabases As SalArray(Of String)) As Boolean
        ' Shared, so it needs no connected handle. A new APIFunctions instance is created on
        ' each call.
        Dim api As New APIFunctions
        Return api.DirectoryByName(strServerName, strDatabases)
    End Function

    ''' <summary>
    ''' Commit a transaction.
    ''' </summary>
    ''' <returns>true if successful, false otherwise</returns>
    ''' <remarks>This function replaces SqlCommit, SqlRollback, SqlAutoCommit,
    ''' and SqlPreserveCursors.</remarks>
    Public Function Commit() As Boolean
        Return Commit(False)
    End Function

    Public Function Commit(ByVal useErrException As Boolean) As Boolean
        Dim bRet As Boolean = False
        Dim ex As Exception

        Try
            ' A handle with no connection is treated as a successful commit.
            If Me.myConnection Is Nothing Then
                Return True
            End If

            ' HadDML is cleared only after Commit succeeds. If Commit throws, the flag keeps
            ' its value.
            Me.myConnection.Commit()
            Me.myConnection.HadDML = False

            ' With preserving off, cached result rows are discarded after every commit,
            ' including the one SetLockTimeout performs.
            If Not Me.shouldPreserveRecordset Then
                Me.myDataTable.Clear()
            End If
            bRet = True

        Catch ex
            HandleException(ex, useErrException, If(Me.myCurStatement Is Nothing, "Commit", Me.myCurStatement.SQLStatement), bRet, lastKnownError, errorEventOff, Me)
        End Try

        Return bRet
    End Function

    Public Function GetResultSetCount(ByRef rowCount As SalLong) As Boolean
        Return GetResultSetCount(rowCount, False)
    End Function

    ''' <summary>
    ''' Whether the transaction of this handle's connection was rolled back and no new one has
    ''' begun. False without a connection.
    ''' </summary>
    Public Function GetRollbackFlag(ByRef flag As Boolean) As Boolean
        If myConnection Is Nothing Then Return False
        flag = myConnection.RolledBack
        Return True
    End Function
End Class
