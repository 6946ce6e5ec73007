' Exception for database errors that folds a provider-specific exception, or a caller-supplied
' number and text, into one error number and message. Each provider constructor joins the
' provider's error list into multi-line text and takes the number of the last listed error. It
' then records the text in the shared SqlHandle.errorDescriptions collection, keyed by that
' number, and sets the handle's last known error. Failures while doing this are written to
' SalTrace rather than thrown, so the exception is still built with the provider's message even
' when those extra steps fail.
Imports System.Runtime.InteropServices
Imports Elmerio.TD.Runtime.SalSystem


<Serializable()> _
Public Class SalSqlException
    Inherits Exception

    ''' <summary>
    ''' Number of the last error in the provider's list, or the fallback code when the list is
    ''' empty; it stays 0 if neither sets it.
    ''' </summary>
    Private myErrorNum As Integer
    ''' <summary>
    ''' The handle given to the constructor; it may be Nothing, in which case no last-known error is
    ''' set.
    ''' </summary>
    Private myHandle As SqlHandle

    Public ReadOnly Property ErrorNum() As Integer
        Get
            Return myErrorNum
        End Get
    End Property

    Public ReadOnly Property ActiveHandle() As SqlHandle
        Get
            Return myHandle
        End Get
    End Property

    Public Sub New(ByVal curHandle As SqlHandle, ByVal ex As System.Data.OleDb.OleDbException)
        ' Message and inner exception are copied from the provider exception, so the provider
        ' exception itself is not the inner exception.
        MyBase.New(ex.Message, ex.InnerException)
        Try
            Dim txt As String = String.Empty
            ' Index of the last error, which is -1 when the Errors collection is empty.
            Dim count As Integer = ex.Errors.Count - 1
            If count > -1 Then 'the following removed the display for successful commands, such as commit, that have a message: Message: Statement(s) could not be executed.
                ' Errors are joined in list order, each followed by its native number in
                ' parentheses. Two errors "A" (10) and "B" (20) give "A (10)" and "B (20)" on
                ' separate lines, and ErrorNum becomes 20.
                For idx As Integer = 0 To count
                    If idx = 0 Then
                        txt &= ex.Errors(idx).Message & " (" & ex.Errors(idx).NativeError.ToString & ")"
                    Else
                        txt &= vbCrLf & ex.Errors(idx).Message & " (" & ex.Errors(idx).NativeError.ToString & ")"
                    End If
                Next
                myErrorNum = ex.Errors(count).NativeError
            Else
                ' With no listed errors, the exception's own Message and ErrorCode are used
                ' instead.
                txt = ex.Message
                myErrorNum = ex.ErrorCode
            End If
            Try
                ' An ArgumentException from Add, such as for a number that is already present, is
                ' ignored, so the text stored earlier for that number stays.
                SqlHandle.errorDescriptions.Add(txt, myErrorNum.ToString)
            Catch exArg As ArgumentException
                'do not add error message to collection
            End Try
            myHandle = curHandle
            If myHandle IsNot Nothing Then
                ' Runs only after the text and number are final, so the handle sees the same
                ' number that ErrorNum reports.
                myHandle.SetLastKnownError(myErrorNum)
            End If
        Catch exc As Exception
            ' Any other failure is traced at Error level. ErrorNum may then still be 0 and the
            ' handle may be left unchanged.
            SalTrace.WriteLine("SalSqlException", "New", exc.Message, TraceLevel.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same scheme as the OLE DB constructor, built from the ODBC error list and native error
    ''' codes.
    ''' </summary>
    Public Sub New(ByVal curHandle As SqlHandle, ByVal ex As System.Data.Odbc.OdbcException)
        MyBase.New(ex.Message, ex.InnerException)
        Try
            Dim txt As String = String.Empty
            Dim count As Integer = ex.Errors.Count - 1
            If count > -1 Then 'following removed the display for successful commands, such as commit, that have a message: Message: Statement(s) could not be executed.
                For idx As Integer = 0 To count
                    If idx = 0 Then
                        txt &= ex.Errors(idx).Message & " (" & ex.Errors(idx).NativeError.ToString & ")"
                    Else
                        txt &= vbCrLf & ex.Errors(idx).Message & " (" & ex.Errors(idx).NativeError.ToString & ")"
                    End If
                Next
                myErrorNum = ex.Errors(count).NativeError
            Else
                txt = ex.Message
                myErrorNum = ex.ErrorCode
            End If
            Try
                SqlHandle.errorDescriptions.Add(txt, myErrorNum.ToString)
            Catch exArg As ArgumentException
                'do not add error message to collection
            End Try
            myHandle = curHandle
            If myHandle IsNot Nothing Then
                myHandle.SetLastKnownError(myErrorNum)
            End If
        Catch exc As Exception
            SalTrace.WriteLine("SalSqlException", "New", exc.Message, TraceLevel.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Uses each error's Number in place of a native error. When the list is empty, the exception's
    ''' own Number is the fallback.
    ''' </summary>
    Public Sub New(ByVal curHandle As SqlHandle, ByVal ex As Oracle.DataAccess.Client.OracleException)
        MyBase.New(ex.Message, ex.InnerException)
        Try
            Dim txt As String = String.Empty
            Dim count As Integer = ex.Errors.Count - 1
            If count > -1 Then 'following removed the display for successful commands, such as commit, that have a message: Message: Statement(s) could not be executed.
                For idx As Integer = 0 To count
                    If idx = 0 Then
                        txt &= ex.Errors.Item(idx).Message & " (" & ex.Errors.Item(idx).Number.ToString & ")"
                    Else
                        txt &= vbCrLf & ex.Errors.Item(idx).Message & " (" & ex.Errors.Item(idx).Number.ToString & ")"
                    End If
                Next
                myErrorNum = ex.Errors.Item(count).Number
            Else
                txt = ex.Message
                myErrorNum = ex.Number
            End If
            Try
                SqlHandle.errorDescriptions.Add(txt, myErrorNum.ToString)
            Catch exArg As ArgumentException
                'do not add error message to collection
            End Try
            myHandle = curHandle
            If myHandle IsNot Nothing Then
                myHandle.SetLastKnownError(myErrorNum)
            End If
        Catch exc As Exception
            SalTrace.WriteLine("SalSqlException", "New", exc.Message, TraceLevel.Error)
        End Try
    End Sub


    <CLSCompliant(False)> _
    Public Sub New(ByVal curHandle As SqlHandle, ByVal sqlBaseEx As Elmerio.TD.Runtime.Wcf.Provider.RemoteDBException)

        ' The remote exception carries no error list, so its Message and ErrorCode are used
        ' directly.
        MyBase.New(sqlBaseEx.Message, sqlBaseEx.InnerException)
        Try
            Dim txt As String = sqlBaseEx.Message
            myErrorNum = sqlBaseEx.ErrorCode
            Try
                SqlHandle.errorDescriptions.Add(txt, myErrorNum.ToString)
            Catch exArg As ArgumentException
                'do not add error message to collection
            End Try
            myHandle = curHandle
            If myHandle IsNot Nothing Then
                myHandle.SetLastKnownError(myErrorNum)
            End If
        Catch exc As Exception
            SalTrace.WriteLine("SalSqlException", "New", exc.Message, TraceLevel.Error)
        End Try
    End Sub

    <CLSCompliant(False)> _
    Public Sub New(ByVal curHandle As SqlHandle, ByVal sqlBaseEx As Gupta.SQLBase.Data.SQLBaseException)

        ' As with the remote exception, a single message and ErrorCode are used with no list to
        ' join.
        MyBase.New(sqlBaseEx.Message, sqlBaseEx.InnerException)
        Try
            Dim txt As String = sqlBaseEx.Message
            myErrorNum = sqlBaseEx.ErrorCode
            Try
                SqlHandle.errorDescriptions.Add(txt, myErrorNum.ToString)
            Catch exArg As ArgumentException
                'do not add error message to collection
            End Try
            myHandle = curHandle
            If myHandle IsNot Nothing Then
                myHandle.SetLastKnownError(myErrorNum)
            End If
        Catch exc As Exception
            SalTrace.WriteLine("SalSqlException", "New", exc.Message, TraceLevel.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Uses each error's MessageNumber. With an empty list only the text falls back to Message, and
    ''' ErrorNum stays 0.
    ''' </summary>
    Public Sub New(ByVal curHandle As SqlHandle, ByVal ex As Sybase.Data.AseClient.AseException)
        MyBase.New(ex.Message, ex.InnerException)
        Try
            Dim txt As String = String.Empty
            Dim count As Integer = ex.Errors.Count - 1
            If count > -1 Then 'following removed the display for successful commands, such as commit, that have a message: Message: Statement(s) could not be executed.
                For idx As Integer = 0 To count
                    If idx = 0 Then
                        txt &= ex.Errors.Item(idx).Message & " (" & ex.Errors.Item(idx).MessageNumber.ToString & ")"
                    Else
                        txt &= vbCrLf & ex.Errors.Item(idx).Message & " (" & ex.Errors.Item(idx).MessageNumber.ToString & ")"
                    End If
                Next
                myErrorNum = ex.Errors.Item(count).MessageNumber
            Else
                txt = ex.Message
            End If
            Try
                SqlHandle.errorDescriptions.Add(txt, myErrorNum.ToString)
            Catch exArg As ArgumentException
                'do not add error message to collection
            End Try
            myHandle = curHandle
            If myHandle IsNot Nothing Then
                myHandle.SetLastKnownError(myErrorNum)
            End If
        Catch exc As Exception
            SalTrace.WriteLine("SalSqlException", "New", exc.Message, TraceLevel.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Uses each error's NativeError. As with the previous constructor, an empty list leaves
    ''' ErrorNum at 0.
    ''' </summary>
    Public Sub New(ByVal curHandle As SqlHandle, ByVal ex As IBM.Data.Informix.IfxException)
        MyBase.New(ex.Message, ex.InnerException)
        Try
            Dim txt As String = String.Empty
            Dim count As Integer = ex.Errors.Count - 1
            If count > -1 Then 'following removed the display for successful commands, such as commit, that have a message: Message: Statement(s) could not be executed.
                For idx As Integer = 0 To count
                    If idx = 0 Then
                        txt &= ex.Errors.Item(idx).Message & " (" & ex.Errors.Item(idx).NativeError.ToString & ")"
                    Else
                        txt &= vbCrLf & ex.Errors.Item(idx).Message & " (" & ex.Errors.Item(idx).NativeError.ToString & ")"
                    End If
                Next
                myErrorNum = ex.Errors.Item(count).NativeError
            Else
                txt = ex.Message
            End If
            Try
                SqlHandle.errorDescriptions.Add(txt, myErrorNum.ToString)
            Catch exArg As ArgumentException
                'do not add error message to collection
            End Try
            myHandle = curHandle
            If myHandle IsNot Nothing Then
                myHandle.SetLastKnownError(myErrorNum)
            End If
        Catch exc As Exception
            SalTrace.WriteLine("SalSqlException", "New", exc.Message, TraceLevel.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Number and text come straight from the caller; for example, errorNum 100 is stored under the
    ''' key "100". The handle is updated before the description is recorded, and this happens
    ''' outside the Try, so an exception from SetLastKnownError reaches the caller.
    ''' </summary>
    Public Sub New(ByVal curHandle As SqlHandle, ByVal errorNum As Integer, ByVal errorText As String)
        MyBase.New(errorText)
        myErrorNum = errorNum
        myHandle = curHandle
        If myHandle IsNot Nothing Then
            myHandle.SetLastKnownError(myErrorNum)
        End If

        Try
            SqlHandle.errorDescriptions.Add(errorText, myErrorNum.ToString)
        Catch exArg As ArgumentException
            'do not add error message to collection
        Catch exc As Exception
            ' Failures other than a rejected key are traced instead of thrown.
            SalTrace.WriteLine("SalSqlException", "New", exc.Message, TraceLevel.Error)
        End Try
    End Sub
End Class
