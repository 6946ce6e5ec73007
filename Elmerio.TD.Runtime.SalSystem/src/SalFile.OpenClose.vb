Imports System.IO
Imports System.Text

Partial Public Class SalFile

    Public Shared Function GetDrive() As String
        Try
            Dim Drive As String
            Drive = Path.GetPathRoot(Directory.GetCurrentDirectory())
            ' GetPathRoot gives, for example, "C:\", which is returned as "C:".
            If (Drive.EndsWith("\")) Then
                Drive = Drive.Substring(0, Drive.Length - 1)
            End If
            Return Drive
        Catch ex As IOException
            SalTrace.WriteLine("SalFile", "GetDrive", "An I/O error occurred.", TraceLevel.Warning)
            Return String.Empty
        Catch ex As Security.SecurityException
            SalTrace.WriteLine("SalFile", "GetDrive", "The caller does not have the appropriate permission.", TraceLevel.Warning)
            Return String.Empty
        End Try
    End Function

    Public Shared Function SetDrive(ByVal strDriveLetter As String) As Boolean
        Try
            ' Only the first character is used, so "D:\Data" sets the current directory to "D:". A
            ' first character that does not match leaves the If without a Return, and the function
            ' returns False.
            If (Mid(strDriveLetter, 1, 1) Like "[a-z,A-Z]") Then
                Environment.CurrentDirectory = Mid(strDriveLetter, 1, 1) + ":"
                Return True
            End If
        Catch ex As ArgumentNullException
            SalTrace.WriteLine("SalFile", "SetDrive", "Attempted to set to a null reference.", TraceLevel.Warning)
            Return False
            'If the caller attempts to set the current directory to an empty string 
            'If the caller attempts to set the current directory to an invalid path.
        Catch ex As ArgumentException
            SalTrace.WriteLine("SalFile", "SetDrive", "Attempted to set to an empty string.", TraceLevel.Warning)
            Return False
        Catch ex As IO.DirectoryNotFoundException
            SalTrace.WriteLine("SalFile", "SetDrive", "Attempted to set a path that cannot be found.", TraceLevel.Warning)
            Return False
        Catch ex As IOException
            SalTrace.WriteLine("SalFile", "SetDrive", "An I/O error occurred.", TraceLevel.Warning)
            Return False
        Catch ex As Security.SecurityException
            SalTrace.WriteLine("SalFile", "SetDrive", "The caller does not have the appropriate permission.", TraceLevel.Warning)
            Return False
        End Try
    End Function

    Public Shared Function RemoveDirectory(ByVal strDir As String) As Boolean
        Try
            Dim DirInfo As DirectoryInfo = New DirectoryInfo(strDir)
            ' Without the recursive flag only an empty directory is removed. A non-empty one
            ' raises IOException, which returns False without a trace entry.
            DirInfo.Delete()
            Return True
        Catch ex As ArgumentNullException
            SalTrace.WriteLine("SalFile", "RemoveDirectory", "Path is a null reference .", TraceLevel.Warning)
            Return False
        Catch ex As ArgumentException
            SalTrace.WriteLine("SalFile", "RemoveDirectory", "Path contains invalid characters such as double quotes, <, >, or |.", TraceLevel.Warning)
            Return False
        Catch ex As IO.DirectoryNotFoundException
            SalTrace.WriteLine("SalFile", "RemoveDirectory", "The path is not found.", TraceLevel.Warning)
            Return False
        Catch ex As Security.SecurityException
            SalTrace.WriteLine("SalFile", "RemoveDirectory", "The caller does not have the appropriate permission.", TraceLevel.Warning)
            Return False
        Catch ex As IO.PathTooLongException
            SalTrace.WriteLine("SalFile", "RemoveDirectory", "The specified path, file name, or both are too long. After full qualification, each must contain fewer than 256 characters.", TraceLevel.Warning)
            Return False
        Catch ex As IOException
            Return False
        End Try
    End Function

    Public Shared Function CreateDirectory(ByVal strDir As String) As Boolean
        Try
            Dim DirInfo As DirectoryInfo = New DirectoryInfo(strDir)
            ' False also means the directory already existed, not only that creation failed.
            If (Not DirInfo.Exists) Then
                DirInfo.Create()
                Return True
            End If
            Return False
        Catch ex As ArgumentNullException
            SalTrace.WriteLine("SalFile", "CreateDirectory", "Path is a null reference .", TraceLevel.Warning)
            Return False
        Catch ex As ArgumentException
            SalTrace.WriteLine("SalFile", "CreateDirectory", "Path contains invalid characters such as double quotes, <, >, or |.", TraceLevel.Warning)
            Return False
        Catch ex As IO.DirectoryNotFoundException
            SalTrace.WriteLine("SalFile", "CreateDirectory", "The path is not found.", TraceLevel.Warning)
            Return False
        Catch ex As Security.SecurityException
            SalTrace.WriteLine("SalFile", "CreateDirectory", "The caller does not have the appropriate permission.", TraceLevel.Warning)
            Return False
        Catch ex As IO.PathTooLongException
            SalTrace.WriteLine("SalFile", "CreateDirectory", "The specified path, file name, or both are too long. After full qualification, each must contain fewer than 256 characters.", TraceLevel.Warning)
            Return False
        Catch ex As NotSupportedException
            SalTrace.WriteLine("SalFile", "CreateDirectory", "The specified path, is invalid.", TraceLevel.Warning)
            Return False
        End Try
    End Function

    Private Shared Function GetOpenMode(ByVal intStyleFlags As Long) As OpenMode
        Select Case True
            ' The append bits are tested before OF_Binary, so OF_Binary combined with OF_Append or
            ' OF_ReadAppend still opens for append. Every other combination, including no flags,
            ' opens in Binary mode.
            Case (intStyleFlags And OF_Append) = OF_Append
                Return OpenMode.Append
            Case (intStyleFlags And OF_ReadAppend) = OF_ReadAppend
                Return OpenMode.Append
            Case (intStyleFlags And OF_Binary) = OF_Binary
                Return OpenMode.Binary
            Case (intStyleFlags And OF_Write) = OF_Write
                Return OpenMode.Binary
            Case Else
                Return OpenMode.Binary
        End Select
    End Function


    Private Shared Function GetOpenAccess(ByVal intStyleFlags As Long) As OpenAccess
        Select Case True
            ' The first matching case wins, so any flags with bit 2 set give ReadWrite; for
            ' example 3 yields ReadWrite, not Write.
            Case (intStyleFlags And OF_ReadWrite) = OF_ReadWrite
                Return OpenAccess.ReadWrite
            Case (intStyleFlags And OF_Write) = OF_Write
                Return OpenAccess.Write
            Case (intStyleFlags And OF_Append) = OF_Append
                Return OpenAccess.Write
            Case (intStyleFlags And OF_ReadAppend) = OF_ReadAppend
                Return OpenAccess.ReadWrite
            ' OF_Read is 0, so create with no write bits asks to read the new file: it opens
            ' ReadWrite, because a file opened for Read alone can't be created.
            Case (intStyleFlags And OF_Create) = OF_Create And (intStyleFlags And OF_Read) = OF_Read
                Return OpenAccess.ReadWrite
            Case (intStyleFlags And OF_Create) = OF_Create
                Return OpenAccess.Write
            Case Else
                Return OpenAccess.Read
        End Select
    End Function

    Private Shared Function GetOpenShare(ByVal intStyleFlags As Long) As OpenShare
        Select Case True
            ' Tested first, so any flags containing &H40 give Shared whatever other share bits are
            ' set.
            Case (intStyleFlags And OF_Share_Deny_None) = OF_Share_Deny_None
                Return OpenShare.Shared
            ' The masks overlap: OF_Share_Deny_Read (&H30) contains OF_Share_Deny_Write (&H20), so
            ' it must be tested before that case or it would yield LockWrite. The first matching
            ' case wins throughout.
            Case (intStyleFlags And OF_Share_Deny_Read) = OF_Share_Deny_Read
                Return OpenShare.LockRead
            Case (intStyleFlags And OF_Share_Deny_Write) = OF_Share_Deny_Write
                Return OpenShare.LockWrite
            Case (intStyleFlags And OF_Share_Exclusive) = OF_Share_Exclusive
                Return OpenShare.LockReadWrite
            Case Else
                Return OpenShare.Shared
        End Select
    End Function

    Public Shared Function Open(ByRef intFileNumber As Integer, ByVal strFileName As String, ByVal intStyleFlags As Long) As Boolean
        ' OF_Reopen is refused here; of the public entry points, only OpenExt passes it on.
        If ((intStyleFlags And OF_Reopen) <> 0) Then Return False
        Return OpenInternal(intFileNumber, strFileName, intStyleFlags, 0)
    End Function

    ' The following routine implements the SALfile function OpenCP.
    ' Its behavior is identical to that of the function Open, except that the user can 
    ' choose among several code pages for file encoding. 
    ' If the encoding of the opened file is UTF-8 or UTF-16, the code page is not relevant.
    ' If the encoding is ANSI, the code page selects an ordered list of chars for the second half of the extended ASCII table. 
    ' see MS documentation at
    ' https://docs.microsoft.com/en-us/windows/win32/intl/code-page-identifiers
    ' The function MS Encoding.GetEncoding takes as an argument the number of a code page
    ' In this implementation:
    ' if lCodePage = 1, it is translated into the OEM code page that matches the current system default ANSI code page
    ' if lCodePage = 2, it is translated into 10000
    ' any other value is used as a specific code page
    ' *******************************************************************

    Public Shared Function OpenCP(ByRef intFileNumber As Integer, ByVal strFileName As String, ByVal intStyleFlags As Long, ByVal lCodePage As Long) As Boolean
        If ((intStyleFlags And OF_Reopen) <> 0) Then Return False
        ' Code page 1 maps the system ANSI code page to its OEM counterpart; for example 1252
        ' gives 850 and 1251 gives 866. An unlisted ANSI page gives 0, which selects no code page,
        ' so the encoding then comes from the file's BOM if any.
        If (lCodePage = ENC_OEMCP) Then
            Select Case Encoding.Default.CodePage
                Case 1250 : lCodePage = 852
                Case 1251 : lCodePage = 866
                Case 1252 : lCodePage = 850
                Case 1253 : lCodePage = 737
                Case 1254 : lCodePage = 857
                Case 1255 : lCodePage = 862
                Case 1256 : lCodePage = 720
                Case 1257 : lCodePage = 775
                Case Else : lCodePage = 0
            End Select
        ElseIf (lCodePage = ENC_MACCP) Then
            lCodePage = 10000
        Else
            ' lCodePage must be specific code page
        End If
        ' CInt throws OverflowException for a value outside the Integer range. This call is
        ' outside OpenInternal's handlers, so that exception reaches the caller.
        Return OpenInternal(intFileNumber, strFileName, intStyleFlags, CInt(lCodePage))
    End Function


    Private Shared Function OpenInternal(ByRef intFileNumber As Integer, ByVal strFileName As String, ByVal intStyleFlags As Long, ByVal nCodePage As Integer) As Boolean
        Dim OpenMode As OpenMode
        Dim OpenAccess As OpenAccess
        Dim OpenShare As OpenShare
        Dim OpenInfo As FileInfo
        Dim Length, Position As Long
        Dim encoding As Encoding = Nothing
        Dim BytesRead As Byte()
        Dim preamble As Byte() = Nothing
        Dim CreateOption As Boolean = False

        Try
            OpenInfo = New FileInfo(strFileName)
            ' This is recorded before any check, so even an existence test or a failed open
            ' updates the name that OpenExt reuses.
            m_strLastFileOpened = OpenInfo.FullName

            ' These cases match only when the flags equal the value exactly; combined with other
            ' bits they fall through. OF_Exist only tests existence and leaves intFileNumber
            ' unchanged.
            Select Case intStyleFlags
                Case OF_Exist
                    If (OpenInfo.Exists) Then
                        Return True
                    Else
                        Return False
                    End If
                ' The number must already be registered in isOpen. The stored name is opened again
                ' under a newly allocated number with flags 0, which means Binary, Read and
                ' Shared.
                Case OF_Reopen
                    If (Not isOpen.ContainsKey(intFileNumber)) Then Return False
                    strFileName = CStr(isOpen(intFileNumber))
                    intStyleFlags = 0L
            End Select

            ' OF_Parse returns before a file number is allocated; the caller receives 0.
            If ((intStyleFlags And OF_Parse) <> 0) Then
                intFileNumber = 0
                Return True
            End If

            ' Otherwise we use a free file number: 
            intFileNumber = FreeFile()

            ' intFileNumber already holds a fresh FreeFile number here, even though a delete opens
            ' nothing. A missing file makes Kill throw, and the handlers below turn that into
            ' False.
            If ((intStyleFlags And OF_Delete) = OF_Delete) Then
                Kill(strFileName)
                Return True
            End If

            ' Removing the old file makes the new one start empty, so a preamble written below
            ' lands at byte 0.
            If ((intStyleFlags And OF_Create) = OF_Create) Then
                ' An existing file is deleted first:
                If (OpenInfo.Exists) Then Kill(strFileName)
                CreateOption = True
            End If

            ' Extract encoding info from intStyleFlags and assign it to file  
            ' OF_Binary indicates that nothing must be written
            If ((intStyleFlags And OF_Binary) = OF_Binary) Then
                ' Precedence is OF_Binary, then OF_UTF8, then OF_UTF16, then the code page; only
                ' the first match applies. A code page that GetEncoding rejects leaves encoding
                ' Nothing, the same as no code page.
                fileEncoding(intFileNumber) = Nothing
            ElseIf ((intStyleFlags And OF_UTF8) = OF_UTF8) Then
                encoding = UTF8_Encoding
            ElseIf ((intStyleFlags And OF_UTF16) = OF_UTF16) Then
                encoding = UTF16_Encoding
            Else
                If (nCodePage > 0) Then
                    Try
                        encoding = Encoding.GetEncoding(nCodePage)
                    Catch ex As Exception
                        ' If nCodePage is faulty (doesn't correspond to any code page), set encoding to nothing.
                        encoding = Nothing
                    End Try
                End If
            End If

            If Not encoding Is Nothing Then
                fileEncoding(intFileNumber) = encoding
                preamble = encoding.GetPreamble()
                ' An empty preamble becomes Nothing so later steps test only for Nothing.
                ' Single-byte code-page encodings have no preamble, so they take the detection
                ' branch below, where a BOM in the file replaces the stored encoding.
                If (preamble.Length = 0) Then preamble = Nothing
            End If

            Select Case intStyleFlags
                Case OF_Parse
                    FileOpen(intFileNumber, strFileName, OpenMode.Input)
                    FileClose(intFileNumber)
                    Return True
                Case OF_Delete
                    Kill(strFileName)
                    Return True
                Case OF_Reopen
                    Return False
            End Select

            ' A missing file fails unless OF_Create was given. OF_Prompt reports it in a message
            ' box instead of the trace, and intFileNumber keeps the allocated number.
            If (Not CreateOption) Then
                If (Not OpenInfo.Exists) Then
                    If ((intStyleFlags And OF_Prompt) = OF_Prompt) Then
                        System.Windows.Forms.MessageBox.Show("Cannot find " & strFileName, "File Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                    Else
                        SalTrace.WriteLine("SalFile", "Open", "Cannot find " & strFileName, TraceLevel.Warning)
                    End If
                    Return False
                End If
            End If

            OpenMode = GetOpenMode(intStyleFlags)
            OpenAccess = GetOpenAccess(intStyleFlags)
            OpenShare = GetOpenShare(intStyleFlags)

            ' Append files are opened in Binary mode and repositioned by SeekPosition. This branch
            ' returns before the preamble code, so no BOM is written or detected for them.
            If (OpenMode = OpenMode.Append) Then
                FileOpen(intFileNumber, strFileName, OpenMode.Binary, OpenAccess, OpenShare)
                isOpen.Add(intFileNumber, strFileName)
                If (LOF(intFileNumber) = 0) Then
                    Return True
                End If
                If (SeekPosition(intFileNumber, 0, 2)) Then
                    Return True
                Else
                    ' On a failed seek the file is closed and unregistered so the number is not
                    ' left open.
                    FileClose(intFileNumber)
                    isOpen.Remove(intFileNumber)
                    Return False
                End If
            Else
                FileOpen(intFileNumber, strFileName, OpenMode, OpenAccess, OpenShare)
                isOpen.Add(intFileNumber, strFileName)
            End If

            If (CreateOption) Then
                ' write preamble if any:
                If (preamble IsNot Nothing) Then Write(intFileNumber, preamble, preamble.Length)
            Else
                ' Detect encoding from preamble and assign it to file; then jump to start of text part:
                If (preamble Is Nothing) Then
                    ' User didn't specify encoding; therefore, we use the preamble to detect it. 
                    ' Valid inputs are: FF FE (UTF-16 LE), EF BB BF (UTF-8) and others (ANSI) - but they have no preamble
                    BytesRead = New Byte(4) {}
                    ' Seek positions are 1-based: position 1 is the start and position 3 is the
                    ' byte after the 2-byte FF FE mark. After all 3 bytes of EF BB BF are read the
                    ' position is already 4, just past the UTF-8 mark, so no seek is needed.
                    Length = Read(intFileNumber, BytesRead, 3)
                    If (Length > 1 AndAlso (BytesRead(0) = &HFF AndAlso BytesRead(1) = &HFE)) Then
                        fileEncoding(intFileNumber) = UTF16_Encoding
                        Seek(intFileNumber, 3)
                    ElseIf (Length = 3 AndAlso (BytesRead(0) = &HEF AndAlso BytesRead(1) = &HBB AndAlso BytesRead(2) = &HBF)) Then
                        fileEncoding(intFileNumber) = UTF8_Encoding
                    ElseIf (Length > 0) Then
                        ' With no recognized mark, rewind so the first bytes are read as text.
                        ' With Length 0 nothing was read and no rewind is needed.
                        Seek(intFileNumber, 1)
                    End If
                ElseIf (encoding Is UTF16_Encoding) AndAlso (LOF(intFileNumber) > 2) Then
                    ' If encoding is UTF16 and length of file is > 2, the preamble is skipped
                    Seek(intFileNumber, 3)
                Else
                    ' Skip the UTF-8 preamble if present, otherwise go back to the start of the file
                    BytesRead = New Byte(4) {}
                    Length = Read(intFileNumber, BytesRead, 3)
                    ' For example, a file starting 41 42 43 reads 3 bytes that are not EF BB BF,
                    ' so it rewinds to position 1.
                    If Not ((Length = 3) AndAlso (BytesRead(0) = &HEF) AndAlso (BytesRead(1) = &HBB) AndAlso (BytesRead(2) = &HBF)) Then
                        Seek(intFileNumber, 1)
                    End If
                End If
            End If

            Return True
        Catch ex As FileNotFoundException
            SalTrace.WriteLine("SalFile", "Open", "File not found: " & strFileName, TraceLevel.Warning)
            Return False
        Catch ex As IO.DirectoryNotFoundException
            SalTrace.WriteLine("SalFile", "Open", "Directory not found for file: " & strFileName, TraceLevel.Warning)
            Return False
        Catch ex As IO.FileLoadException
            SalTrace.WriteLine("SalFile", "Open", "File load problem for file: " & strFileName, TraceLevel.Warning)
            Return False
        Catch ex As IO.PathTooLongException
            SalTrace.WriteLine("SalFile", "Open", "Path too long for file: " & strFileName, TraceLevel.Warning)
            Return False
        Catch ex As IO.IOException
            SalTrace.WriteLine("SalFile", "Open", "File already open or file name is invalid: " & strFileName, TraceLevel.Warning)
            Return False
        Catch ex As UnauthorizedAccessException
            SalTrace.WriteLine("SalFile", "Open", "Unauthorized access: " & strFileName, TraceLevel.Warning)
            Return False
        Catch ex As ArgumentException
            Dim Msg As String
            Dim Msg1 As String
            Dim Msg2 As String
            Dim Msg3 As String
            Dim Msg4 As String
            Dim Msg5 As String
            Msg = "One of the following problems occured when trying to open "
            Msg1 = "1. Invalid Access, Share, or Mode of file opening."
            Msg2 = "2. WriteOnly file is opened for Input."
            Msg3 = "3. ReadOnly file is opened for Output."
            Msg4 = "4. ReadOnly file is opened for Append."
            Msg5 = "5. Record length is negative (and not equal to -1)."
            SalTrace.WriteLine("SalFile", "Open", Msg + strFileName + vbCr + Msg1 + vbCr + Msg2 + vbCr + Msg3 + vbCr + Msg4 + vbCr + Msg5, TraceLevel.Warning)


            Return False
        Catch ex As Exception
            SalTrace.WriteLine("SalFile", "Open", "Unhandled exception " & ex.Message & ": " & strFileName, TraceLevel.Warning)
            Return False
        End Try
    End Function

    Public Shared Function OpenExt(ByRef intFileNumber As Integer, ByVal strFileName As String, ByVal intStyleFlags As Long, ByRef strReopen As String) As Boolean
        ' Only an empty name with OF_Reopen reuses the last opened full path and reports it in
        ' strReopen. The flag is then cleared so the file opens with the remaining flags. A
        ' non-empty name passes the flags on unchanged.
        If (strFileName = String.Empty AndAlso (intStyleFlags And OF_Reopen) = OF_Reopen) Then
            strFileName = m_strLastFileOpened
            strReopen = m_strLastFileOpened
            intStyleFlags = intStyleFlags And Not OF_Reopen
        End If
        Return OpenInternal(intFileNumber, strFileName, intStyleFlags, 0)
    End Function

    Public Shared Function Close(ByVal intFileNumber As Integer) As Boolean
        Try
            ' Only numbers registered by this class are closed; any other number returns False
            ' without calling FileClose.
            If isOpen.ContainsKey(intFileNumber) Then
                FileClose(intFileNumber)
                isOpen.Remove(intFileNumber)
                fileEncoding.Remove(intFileNumber)
                Return True
            End If
            Return False
        Catch ex As IOException
            SalTrace.WriteLine("SalFile", "Close", "Specified FileNumber does not exist.", TraceLevel.Warning)
            Return False
        End Try
    End Function

    Public Shared Function GetRegistryString(ByVal strSection As String, ByVal strEntryToBeFound As String, ByVal strDefault As String, ByRef strRetValue As String) As Long
        Dim bVal As Boolean
        Dim name As String
        Dim ReturnValue As Long
        ' The current registry mode and company name are saved so they can be restored after the
        ' forced registry lookup.
        bVal = m_bUseRegistry
        name = m_strCompanyName

        ' Force the use of registry which is what we want here.

        UseRegistry(True, "elmerio")

        ReturnValue = GetProfileString(strSection, strEntryToBeFound, strDefault, strRetValue, String.Empty)
        UseRegistry(bVal, name)
        Return ReturnValue
    End Function

End Class
