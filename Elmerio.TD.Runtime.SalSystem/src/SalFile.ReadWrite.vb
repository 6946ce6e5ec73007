' Provides SalFile's file-number based reading, writing, character, line, seek and copy routines
' on top of the Visual Basic FileSystem calls FileGet, FilePut, Seek, Loc, LOF and EOF. The text
' routines first look up the open file number in the shared fileEncoding dictionary. A missing
' entry means the platform default encoding, or plain FilePut strings when writing. In Read,
' Write, GetChar and PutChar, an entry holding Nothing means one raw byte per character, while
' GetStr and PutStr fall back to the default path for it; any other entry is used to encode or
' decode. The byte-level Read and Write are the building blocks that GetChar, PutChar, PutStr and
' the encoded branch of Write call, and most failures are traced through SalTrace and turned into
' return codes instead of exceptions.
#Region " Imports "

Imports System.Collections.Generic
Imports System.IO
Imports System.Security

Imports Elmerio.TD.Runtime.NumberDate
Imports Elmerio.TD.Runtime.IO
Imports System.Text

#End Region

Partial Public Class SalFile

#Region " Constants "

#End Region

#Region " Variables "

    'SalFile read/write encoding

    'Encoding for UTF-8 and UTF-16.

#End Region

#Region " Methods "

    ''' <summary>
    ''' Collects every remaining byte, one FileGet call at a time, until EOF reports the end, so the
    ''' result holds the rest of the file from the current position; an empty array comes back when
    ''' already at the end. On an IOException or ArgumentException it traces a warning and returns
    ''' Nothing rather than a partial array.
    ''' </summary>
    Public Shared Function ReadBytes(ByVal intFileNumber As Integer) As Byte()

        Try

            Dim listBytes As New List(Of Byte)

            Dim by As Byte
            While FileSystem.EOF(intFileNumber) = False

                FileGet(intFileNumber, by)
                listBytes.Add(by)

            End While

            Return listBytes.ToArray

        Catch ex As System.IO.IOException

            SalTrace.WriteLine("SalFile", "Read", "FileNumber does not exist or File mode is invalid.", TraceLevel.Warning)

            Return Nothing

        Catch ex As ArgumentException

            SalTrace.WriteLine("SalFile", "Read", "RecordNumber < 1 and not equal to -1.", TraceLevel.Warning)
            Return Nothing

        End Try

    End Function

    ''' <MetaDataID>{832a76d1-623d-4841-902d-cd5770ef0414}</MetaDataID>
    Public Shared Function Read(ByVal intFileNumber As Integer, ByRef strBuffer As String, ByVal lngBufferSize As Long) As Long

        ' lngBufferSize counts characters for UTF-16, doubled to bytes below, and bytes otherwise.
        ' The read is capped at the bytes left, and the return value is the byte count, not the
        ' character count: asking for 5 UTF-16 characters with 40 bytes left reads 10 bytes and
        ' returns 10. Errors trace a warning and return 0 with strBuffer unchanged.
        Try

            'Get encoding
            Dim Encoder As Encoding = Nothing
            ' A missing entry falls back to the default encoding, while an entry that exists but
            ' holds Nothing leaves Encoder as Nothing and selects the byte-per-character branch
            ' further down.
            If fileEncoding.TryGetValue(intFileNumber, Encoder) = False Then
                Encoder = System.Text.Encoding.Default
            End If

            ' This is a reference comparison against the shared UTF16_Encoding instance, so only
            ' that exact object triggers the doubling.
            If Encoder Is UTF16_Encoding Then
                lngBufferSize *= 2
            End If

            ' LOF minus Loc is taken as the number of bytes still unread, and Math.Min below keeps
            ' the loop from running past the end of the file.
            Dim lngLOF As Long = FileSystem.LOF(intFileNumber) - FileSystem.Loc(intFileNumber)

            Dim bufferLen As Integer = CInt(Math.Min(lngBufferSize, lngLOF))
            Dim lstBytes As New List(Of Byte)(bufferLen)

            Dim by As Byte = Nothing
            Do While (bufferLen > 0)

                FileGet(intFileNumber, by)
                lstBytes.Add(by)

                bufferLen -= 1

            Loop

            ' Maps each byte straight to the character with the same code, 0 to 255, so the string
            ' length equals the byte count.
            If Encoder Is Nothing Then

                Dim sb As New System.Text.StringBuilder

                For i As Integer = 0 To lstBytes.Count - 1
                    sb.Append(Convert.ToChar(lstBytes(i)))
                Next i

                strBuffer = sb.ToString

            Else
                strBuffer = Encoder.GetString(lstBytes.ToArray)
            End If

            Return lstBytes.Count

        Catch ex As System.IO.IOException

            SalTrace.WriteLine("SalFile", "Read", "FileNumber does not exist or File mode is invalid.", TraceLevel.Warning)
            Return 0

        Catch ex As ArgumentException

            SalTrace.WriteLine("SalFile", "Read", "RecordNumber < 1 and not equal to -1.", TraceLevel.Warning)
            Return 0

        End Try

    End Function

    ''' <summary>
    ''' Uses the same capped byte loop as the string overload but hands back the raw bytes; bBuffer
    ''' is replaced by an array of exactly the bytes read, so near the end it can be shorter than
    ''' requested. Returns that length, or -1 after tracing an IOException or ArgumentException,
    ''' leaving bBuffer as it was.
    ''' </summary>
    Public Shared Function Read(ByVal intFileNumber As Integer, ByRef bBuffer As Byte(), ByVal lngBufferSize As Long) As Long

        Try

            Dim lngLOF As Long = FileSystem.LOF(intFileNumber) - FileSystem.Loc(intFileNumber)

            Dim bufferLen As Integer = CInt(Math.Min(lngBufferSize, lngLOF))
            Dim lstBytes As New List(Of Byte)(bufferLen)

            Dim by As Byte
            Do While (bufferLen > 0)

                FileGet(intFileNumber, by)
                lstBytes.Add(by)
                bufferLen -= 1

            Loop

            bBuffer = lstBytes.ToArray

            Read = bBuffer.Length

        Catch ex As System.IO.IOException

            SalTrace.WriteLine("SalFile", "Read", "FileNumber does not exist or File mode is invalid.", TraceLevel.Warning)
            Read = -1

        Catch ex As ArgumentException

            SalTrace.WriteLine("SalFile", "Read", "RecordNumber < 1 and not equal to -1.", TraceLevel.Warning)
            Read = -1

        End Try

    End Function

    ''' <MetaDataID>{8d7fc394-6c6e-4271-bbc7-14d03c3320e2}</MetaDataID>
    Public Shared Function Write(ByVal intFileNumber As Integer, ByVal strBuffer As String, ByVal lngBufferLength As Long) As Long

        ' Writes at most lngBufferLength characters and returns that character count, not the
        ' number of bytes produced: "hello" with length 3 writes "hel" and returns 3 whatever the
        ' encoding. A negative length makes Substring throw an ArgumentOutOfRangeException, which
        ' the ArgumentException handler turns into 0.
        Try

            Dim Encoder As Encoding = Nothing

            If strBuffer.Length > lngBufferLength Then
                strBuffer = strBuffer.Substring(0, CInt(lngBufferLength))
            End If
            ' With no entry, the string goes out through FilePut unchanged, so the runtime's own
            ' string handling applies instead of an Encoding.
            If fileEncoding.TryGetValue(intFileNumber, Encoder) = False Then
                FilePut(intFileNumber, strBuffer)
            Else

                ' In raw byte mode, CByte throws an OverflowException for any character above
                ' U+00FF before anything is written, and that exception lands in the
                ' SystemException handler, which returns 0.
                If Encoder Is Nothing Then

                    Dim bytes(strBuffer.Length - 1) As Byte
                    For i As Integer = 0 To strBuffer.Length - 1
                        bytes(i) = CByte(AscW(strBuffer(i)))
                    Next i

                    FilePut(intFileNumber, bytes)

                Else
                    Dim bytes() As Byte = Encoder.GetBytes(strBuffer)
                    ' Delegates to the byte overload, which has no handler of its own, so its I/O
                    ' exceptions are caught here.
                    Write(intFileNumber, bytes, bytes.Length)
                End If
            End If

            Write = strBuffer.Length

        Catch ex As System.IO.IOException

            SalTrace.WriteLine("SalFile", "Write", "FileNumber does not exist or File mode is invalid.", TraceLevel.Warning)
            Write = 0

        Catch ex As ArgumentException

            SalTrace.WriteLine("SalFile", "Write", "RecordNumber < 1 and not equal to -1.", TraceLevel.Warning)
            Write = 0

        Catch ex As SystemException

            ' This handler must stay after the IOException and ArgumentException handlers because
            ' both derive from SystemException and the first matching Catch wins; it also receives
            ' the OverflowException from raw byte mode.
            SalTrace.WriteLine("SalFile", "Write", "Out of string space.", TraceLevel.Warning)
            Write = 0

        End Try

    End Function

    ''' <summary>
    ''' Writes bytes one at a time up to the smaller of lngBufferLength and the array length, then
    ''' returns how many were written; a length of 0 writes nothing and returns 0. There is no
    ''' exception handling here, so callers receive FilePut failures directly.
    ''' </summary>
    Public Shared Function Write(ByVal intFileNumber As Integer, ByVal bytes() As Byte, ByVal lngBufferLength As Long) As Long

        Dim limit As Integer = CInt(Math.Min(lngBufferLength, bytes.Length)) - 1

        For intCount As Integer = 0 To limit
            FilePut(intFileNumber, bytes(intCount))
        Next

        Write = limit + 1

    End Function

    ''' <summary>
    ''' Reads one character at the current position and returns its code, or 0 at end of file or on
    ''' error. Decoding reads a fixed probe of bytes and decodes it; for UTF-8 and double-byte
    ''' encodings it then seeks back so that only the bytes of the first character count as
    ''' consumed.
    ''' </summary>
    Public Shared Function GetChar(ByVal intFileNumber As Integer) As Long

        Try

            If FileSystem.EOF(intFileNumber) = True Then
                Return 0
            End If

            Dim textEncoding As Encoding = Nothing
            If fileEncoding.TryGetValue(intFileNumber, textEncoding) = False Then
                textEncoding = System.Text.Encoding.Default
            Else
                ' Raw byte mode returns the byte value itself, without any decoding.
                If textEncoding Is Nothing Then
                    Dim [char] As Byte
                    FileGet(intFileNumber, [char])
                    Return [char]
                End If
            End If

            ' Seek returns the 1-based position of the next byte, and that is the base for
            ' repositioning after the probe.
            Dim startPos As Long = FileSystem.Seek(intFileNumber)
            Dim bytes() As Byte = Nothing
            Dim useSeek As Boolean = False

            ' UTF8 caracters variable between 1 and 3 bytes.
            If textEncoding Is UTF8_Encoding Then
                Read(intFileNumber, bytes, 3)
                useSeek = True

                ' UTF16 caracters variable between 2 and 4 bytes. We assume 2 bytes.
            ElseIf textEncoding Is UTF16_Encoding Then

                'UTF16,no support for surrogates!
                Read(intFileNumber, bytes, 2)

            Else

                'Fixed length characters. One byte per character.
                If textEncoding.IsSingleByte = True Then
                    ' For single-byte encodings the probe is exactly one character, so no
                    ' repositioning is needed.
                    Read(intFileNumber, bytes, 1)
                Else
                    'Two bytes per character.
                    Read(intFileNumber, bytes, 2)
                    ' Other multi-byte encodings may use a single byte for some characters, so the
                    ' second probed byte can belong to the next character and is given back
                    ' through the seek.
                    useSeek = True
                End If

            End If

            Dim chars() As Char = textEncoding.GetChars(bytes)

            ' Example: at position 11 with UTF-8 bytes C3 A9 41 ('é' then 'A'), the probe reads
            ' all three, GetByteCount reports 2 for 'é', and Seek moves to 13, so the next call
            ' starts at 'A'.
            If useSeek = True Then
                startPos += textEncoding.GetByteCount(chars, 0, 1)
                FileSystem.Seek(intFileNumber, startPos)
            End If

            ' Only the first decoded character is returned; for UTF-16 the two-byte probe is
            ' exactly one code unit, so the position already sits after it.
            Return AscW(chars(0))

        Catch ex As EndOfStreamException

            ' End of stream counts as no character and returns 0 without tracing.
            Return 0

        Catch ex As System.IO.IOException

            SalTrace.WriteLine("SalFile", "GetChar", "FileNumber does not exist or File mode is invalid.", TraceLevel.Warning)
            Return 0

        Catch ex As ArgumentException

            SalTrace.WriteLine("SalFile", "GetChar", "RecordNumber < 1 and not equal to -1.", TraceLevel.Warning)
            Return 0

        End Try

    End Function

    ''' <summary>
    ''' Writes one character code and returns 1 on success or 0 on failure. Raw byte mode writes
    ''' only the low 8 bits, so 0x141 writes 0x41, and it reports 1 only when the code is at least 0
    ''' and below OF_Parse; the byte is written either way.
    ''' </summary>
    Public Shared Function PutChar(ByVal intFileNumber As Integer, ByVal lngChar As Long) As Integer

        Try

            Dim textEncoding As Encoding = Nothing
            If fileEncoding.TryGetValue(intFileNumber, textEncoding) = False Then
                textEncoding = System.Text.Encoding.Default
            ElseIf textEncoding Is Nothing Then
                FilePut(intFileNumber, CByte(lngChar And &HFF))
                Return If(lngChar >= 0 AndAlso lngChar < OF_Parse, 1, 0)
            End If

            ' Only the first array element is encoded; ChrW throws an ArgumentException for codes
            ' outside its range, which the handler below turns into 0.
            Dim sbChar(1) As Char
            sbChar(0) = ChrW(CInt(lngChar))

            Dim bytes() As Byte = textEncoding.GetBytes(sbChar, 0, 1)
            ' The encoded bytes go through the byte Write, so UTF-8 may write two or three bytes
            ' for one character.
            Write(intFileNumber, bytes, bytes.Length)

            Return 1

        Catch ex As System.IO.IOException

            SalTrace.WriteLine("SalFile", "PutChar", "FileNumber does not exist or File mode is invalid.", TraceLevel.Warning)
            Return 0

        Catch ex As ArgumentException

            SalTrace.WriteLine("SalFile", "PutChar", "RecordNumber < 1 and not equal to -1.", TraceLevel.Warning)
            Return 0

        End Try

    End Function

    ''' <summary>
    ''' Boolean form of PutChar: True only when PutChar reports exactly one character written.
    ''' </summary>
    Public Shared Function PutC(ByVal intFileNumber As Integer, ByVal lngChar As Long) As Boolean
        Return PutChar(intFileNumber, lngChar) = 1
    End Function

    ''' <summary>
    ''' Returns Loc for the file number, or -1 when it throws any exception; the handler jumps to
    ''' Catch_handler, where -1 is set outside the Try block.
    ''' </summary>
    Public Shared Function Tell(ByVal intFileNumber As Integer) As Long

        Try
            Tell = Loc(intFileNumber)

        Catch ex As Exception
            SalTrace.WriteLine("SalFile", "Tell", "Error occured", TraceLevel.Error)
            GoTo Catch_handler
        End Try

        ' Leaving here on success keeps the position from being overwritten by -1 below.
        Exit Function

Catch_handler:

        Tell = -1

    End Function

    ''' <summary>
    ''' Moves the position by lngBytes relative to the start, the current position or the end,
    ''' chosen by FILE_SeekBegin, FILE_SeekCurrent or FILE_SeekEnd. VB Seek positions are 1-based,
    ''' so a zero-based offset n from the start becomes n + 1. An initialPosition matching none of
    ''' the three cases falls out of the Select and returns False. Only IOException is caught; any
    ''' other exception from Seek reaches the caller.
    ''' </summary>
    Public Shared Function SeekPosition(ByVal intFileNumber As Integer, ByVal lngBytes As Long, ByVal initialPosition As Long) As Boolean

        Dim lngTemp As Long

        Try
            Select Case initialPosition
                Case FILE_SeekBegin

                    If lngBytes < 0 Then
                        Return False
                    ElseIf lngBytes = 0 Then

                        Seek(intFileNumber, 1)
                        Return True

                    ElseIf lngBytes > 0 Then

                        Seek(intFileNumber, lngBytes + 1)
                        Return True

                    End If

                Case FILE_SeekCurrent

                    ' lngTemp is already 1-based, so the offset is added directly: at position 11
                    ' with lngBytes -4, the new position is 7.
                    lngTemp = Seek(intFileNumber)
                    If lngTemp + lngBytes > 0 Then

                        Seek(intFileNumber, lngTemp + lngBytes)
                        Return True

                    ElseIf lngTemp + lngBytes = 0 Then

                        ' A sum of exactly 0 leaves the position unchanged and still reports True,
                        ' while any sum below 0 is rejected.
                        Seek(intFileNumber, lngTemp)
                        Return True
                    Else
                        Return False
                    End If

                Case FILE_SeekEnd

                    ' LOF + 1 is the 1-based position just past the last byte, so with a 100-byte
                    ' file and lngBytes -10 the target is 91, the first of the last 10 bytes; no
                    ' range check is made here.
                    Seek(intFileNumber, LOF(intFileNumber) + 1 + lngBytes)
                    Return True

            End Select

        Catch ex As System.IO.IOException

            SalTrace.WriteLine("SalFile", "SeekPosition", "Specified FileNumber does not exist or File Mode is invalid.", TraceLevel.Warning)
            Return False

        End Try

    End Function

    ''' <MetaDataID>{4562f595-c062-4316-b02b-d70461232de0}</MetaDataID>
    Public Shared Function GetStr(ByVal intFileNumber As Integer, ByRef strBuffer As String, ByVal lngBufferSize As Long) As Boolean

        ' Reads one line from the current position, drops its CR LF terminator and decodes the
        ' rest. It returns False for a zero size or when already at end of file; otherwise it
        ' returns True, even for an empty line. The EOF check applies only when lngBufferSize is
        ' not -1, which stands for the file length. A CR or LF that does not form a CR LF pair is
        ' kept as data.
        Try

            If lngBufferSize = -1 Then
                lngBufferSize = FileSystem.LOF(intFileNumber)
            ElseIf lngBufferSize = 0 OrElse FileSystem.EOF(intFileNumber) = True Then
                strBuffer = String.Empty
                Return False
            End If

            'Get encoding
            Dim textEncoding As Encoding = Nothing
            ' Unlike Read and GetChar, an entry holding Nothing is decoded here with the default
            ' encoding rather than byte by byte.
            If fileEncoding.TryGetValue(intFileNumber, textEncoding) = False OrElse textEncoding Is Nothing Then
                textEncoding = System.Text.Encoding.Default
            End If

            If textEncoding Is UTF16_Encoding Then
                lngBufferSize *= 2
            End If

            ' The list starts with room for at least 2048 bytes; lngBufferSize does not cap how
            ' many bytes the loop gathers, since the loop stops only at a CR LF pair or at the end
            ' of the file.
            Dim dataBuffer As New List(Of Byte)(Math.Max(2048, CInt(lngBufferSize)))
            Dim lngLOF As Long = LOF(intFileNumber)
            ' lngLength tracks the bytes not yet logically consumed. It can lag behind the real
            ' file position because whole 8-byte blocks are read, and the Seek after the loop uses
            ' it to place the cursor right after the line break.
            Dim lngLength As Long = lngLOF - Loc(intFileNumber)
            Dim [byteRead] As Byte = Nothing
            Dim pendingCR As Boolean = False

            While lngLength > 0

                ' With at least 8 bytes left, a Long is read as one block; the first file byte
                ' lands in the lowest 8 bits, so masking with &HFF and shifting right by 8 walks
                ' the bytes in file order.
                If lngLength >= 8 Then

                    Dim lng As Long
                    FileGet(intFileNumber, lng)

                    'Got a char from the file.
                    If pendingCR = True Then
                        'The last byte of the previous block was a Carriage Return.
                        pendingCR = False

                        ' A CR ended the previous block, and if this block starts with LF the pair
                        ' is the line end, so only that one byte is counted as consumed before
                        ' leaving.
                        If (lng And &HFF) = &HA Then
                            lngLength -= 1

                            Exit While
                        Else
                            'Chrw byte 13: The last char was not a Unix line break, re-add the
                            'Carriage Return.
                            dataBuffer.Add(13)

                        End If

                    End If

                    ' Each pass checks the current low byte and the one after it for CR (0x0D)
                    ' followed by LF (0x0A), so a pair anywhere inside the block is found,
                    ' including bytes 6 and 7 on the seventh pass; the arithmetic shift only fills
                    ' bits that are never inspected.
                    For i As Integer = 1 To 7
                        'Peek at next char to check for a Win32 newline.
                        If (lng And &HFFFF) = &HA0D Then
                            'Win32 newline, skip both bytes, most likely line feed is 0x0A.
                            lngLength -= 2

                            Exit While
                        End If

                        'Store byte
                        dataBuffer.Add(CByte(lng And &HFF))

                        lng = lng >> 8
                        lngLength -= 1

                    Next

                    'Handle last byte:
                    [byteRead] = CByte(lng And &HFF)
                    lngLength -= 1

                    ' The eighth byte has no successor inside the block, so a CR here is held back
                    ' in pendingCR until the next block or byte shows whether LF follows.
                    If [byteRead] = 13 Then
                        'Carriage Return
                        pendingCR = True

                    Else
                        'Byte read, add to buffer.
                        dataBuffer.Add([byteRead])

                    End If

                Else

                    ' With fewer than 8 bytes left, bytes are read singly and a CR is paired
                    ' directly with the byte after it.
                    FileGet(intFileNumber, [byteRead])
                    lngLength -= 1

                    If pendingCR = True Then
                        pendingCR = False
                        If [byteRead] = 10 Then
                            Exit While
                        Else
                            dataBuffer.Add(13)

                        End If
                    ElseIf [byteRead] = 13 AndAlso lngLength > 0 Then

                        ' A CR with at least one more byte after it reads its partner now; if that
                        ' partner is not LF, both are kept, the partner by the Add after this
                        ' block. A CR that is the file's very last byte is stored as ordinary
                        ' data.
                        FileGet(intFileNumber, [byteRead])
                        lngLength -= 1

                        If [byteRead] = 10 Then
                            'Win32 newline
                            Exit While
                        Else
                            dataBuffer.Add(13)

                        End If
                    End If

                    dataBuffer.Add([byteRead])

                End If


            End While

            ' Decodes all collected bytes in one call, so multi-byte characters split across
            ' 8-byte blocks are joined correctly.
            strBuffer = textEncoding.GetString(dataBuffer.ToArray)

            ' Repositioning is needed only when the loop stopped at a line break before the end.
            ' Example: for a 20-byte file read from the start holding "ABC" CR LF, the block finds
            ' CR LF on the fourth pass, lngLength ends at 15, and Seek moves to 20 - 15 + 1 = 6,
            ' the byte after the LF.
            If lngLength > 0 Then
                'Move cursor to the end of the string read.
                Seek(intFileNumber, (lngLOF - lngLength) + 1)
            End If

            Return True

        Catch ex As System.ArgumentException

            SalTrace.WriteLine("SalFile", "GetStr", "RecordNumber < 1 and not equal to -1.", TraceLevel.Warning)
            Return False

        Catch ex As EndOfStreamException

            ' This handler must precede the IOException handler because EndOfStreamException
            ' derives from IOException.
            SalTrace.WriteLine("SalFile", "GetStr", "End of file reached.", TraceLevel.Warning)
            Return False

        Catch ex As System.IO.IOException

            SalTrace.WriteLine("SalFile", "GetStr", "FileNumber does not exist or File mode is invalid.", TraceLevel.Warning)
            Return False

        End Try

    End Function

    ''' <MetaDataID>{3de09913-61c9-4294-96db-1c38ab2fbe8f}</MetaDataID>
    Public Shared Function PutStr(ByVal intFileNumber As Integer, ByVal strBuffer As String) As Boolean

        ' Writes strBuffer followed by a CR LF line end and returns True, or returns False after
        ' tracing an I/O or argument error. With a non-Nothing encoding the text is encoded and
        ' written as bytes; otherwise both the text and the line end go through FilePut.
        Try

            'Get encoding
            Dim textEncoding As Encoding = Nothing
            If fileEncoding.TryGetValue(intFileNumber, textEncoding) = True AndAlso textEncoding IsNot Nothing Then

                Dim data() As Byte = textEncoding.GetBytes(strBuffer)
                Write(intFileNumber, data, data.Length)

                ' UTF-16 needs the line end encoded as four bytes to match the text, while other
                ' encodings hand the CR LF to FilePut as a string.
                If textEncoding Is UTF16_Encoding Then

                    'Add newline to file (UTF16).
                    Dim newln() As Byte = textEncoding.GetBytes(vbCrLf)
                    Write(intFileNumber, newln, newln.Length)

                Else
                    FilePut(intFileNumber, vbCrLf)
                End If

            Else
                FilePut(intFileNumber, strBuffer)
                FilePut(intFileNumber, vbCrLf)
            End If

            Return True

        Catch ex As System.IO.IOException

            SalTrace.WriteLine("SalFile", "PutStr", "FileNumber does not exist or File mode is invalid.", TraceLevel.Warning)
            Return False

        Catch ex As ArgumentException

            SalTrace.WriteLine("SalFile", "PutStr", "RecordNumber < 1 and not equal to -1.", TraceLevel.Warning)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Copies strSourcePath to strDestPath and returns FILE_CopyOK or one of the FILE_Copy error
    ''' codes. A read-only destination is rejected before the source is checked, a missing
    ''' destination skips that check through the empty first branch, and a missing source returns
    ''' FILE_CopySrc. Exceptions from FileInfo and CopyTo are mapped to codes by type.
    ''' </summary>
    Public Shared Function Copy(ByVal strSourcePath As String, ByVal strDestPath As String, ByVal blnOverWrite As Boolean) As Long

        Try

            Dim sourceFile As New FileInfo(strSourcePath)
            Dim destFile As New FileInfo(strDestPath)

            'Check for file existence.
            If destFile.Exists = False Then
            ElseIf (destFile.Attributes And FileAttributes.ReadOnly) <> 0 Then

                SalTrace.WriteLine("SalFile", "Copy", "The destination file is ReadOnly.", TraceLevel.Warning)
                Return FILE_CopyDest
            End If

            If sourceFile.Exists = True Then

                sourceFile.CopyTo(strDestPath, blnOverWrite)

                Copy = FILE_CopyOK 'normal return value

            Else

                SalTrace.WriteLine("SalFile", "Copy", "The source file does not exist OR cannot be opened.", TraceLevel.Warning)
                Copy = FILE_CopySrc

            End If

        Catch ex As System.Security.SecurityException

            SalTrace.WriteLine("SalFile", "Copy", "The caller does not have the required permission.", TraceLevel.Warning)
            Copy = FILE_CopySrc

        Catch ex As System.UnauthorizedAccessException

            SalTrace.WriteLine("SalFile", "Copy", "A directory path is passed in, or the file is being moved to a different drive.", TraceLevel.Warning)
            Copy = FILE_CopySrc

        Catch ex As System.IO.PathTooLongException

            ' PathTooLongException derives from IOException, so it must be caught before the
            ' general IOException handler below.
            SalTrace.WriteLine("SalFile", "Copy", "The specified path, file name, or both are too long. After full qualification, each must contain fewer than 256 characters.", TraceLevel.Warning)
            Copy = FILE_CopyRead

        Catch ex As ArgumentNullException

            ' This handler is placed before ArgumentException because ArgumentNullException
            ' derives from it; a null source path also raises it in the FileInfo constructor and
            ' is reported as FILE_CopyDest.
            SalTrace.WriteLine("SalFile", "Copy", "destFileName is a null reference.", TraceLevel.Warning)
            Copy = FILE_CopyDest

        Catch ex As System.ArgumentException

            SalTrace.WriteLine("SalFile", "Copy", "destFileName is empty, or contains only white spaces, or invalid characters.", TraceLevel.Warning)
            Copy = FILE_CopyDest

        Catch ex As System.IO.IOException

            ' Any other IOException, including a destination that exists while blnOverWrite is
            ' False, maps to FILE_CopyExist.
            SalTrace.WriteLine("SalFile", "Copy", "An error occurs, or the destination file already exists and overwrite is false.", TraceLevel.Warning)
            Copy = FILE_CopyExist

        Catch ex As System.NotSupportedException

            SalTrace.WriteLine("SalFile", "Copy", "destFileName contains a colon (:) in the middle of the string.", TraceLevel.Warning)
            Copy = FILE_CopyWrite

        End Try

    End Function

    ''' <summary>
    ''' Sets a timestamp on a file or directory from a SalDate and returns True on success. A null
    ''' SalDate returns False without touching the file system, and any exception is traced at error
    ''' level and also returns False.
    ''' </summary>
    Public Shared Function SetDateTime(ByVal strFileName As String, ByVal dtDateTime As SalDate) As Boolean

        Try

            Dim targetFile As New FileInfo(strFileName)
            If dtDateTime.IsNull = True Then
                Return False
            End If

            ' For a directory the last access time is set, while for a file the last write time is
            ' set.
            If (targetFile.Attributes And FileAttributes.Directory) = FileAttributes.Directory Then

                Dim targetDir As New DirectoryInfo(strFileName)
                targetDir.LastAccessTime = dtDateTime.Value
                Return True

            Else
                targetFile.LastWriteTime = dtDateTime.Value
                Return True
            End If

        Catch ex As Exception
            SalTrace.WriteLine("SalFile", "SetDateTime", ex.Message, TraceLevel.Error)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Returns the process working directory through strCurrDirectory; only IOException and
    ''' SecurityException become False, so other exceptions propagate.
    ''' </summary>
    Public Shared Function GetCurrentDirectory(ByRef strCurrDirectory As String) As Boolean

        Try

            strCurrDirectory = Environment.CurrentDirectory
            GetCurrentDirectory = True

        Catch ex As IOException

            SalTrace.WriteLine("SalFile", "GetCurrentDirectory", "An I/O error occurred.", TraceLevel.Warning)
            GetCurrentDirectory = False

        Catch ex As Security.SecurityException

            SalTrace.WriteLine("SalFile", "GetCurrentDirectory", "The caller does not have the appropriate permission.", TraceLevel.Warning)
            GetCurrentDirectory = False

        End Try

    End Function

    ''' <summary>
    ''' Changes the process working directory, which affects every relative path resolved later in
    ''' the process, including those in Copy and SetDateTime. The handlers run from most to least
    ''' specific: ArgumentNullException before ArgumentException, and DirectoryNotFoundException
    ''' before IOException, since each derives from the later one.
    ''' </summary>
    Public Shared Function SetCurrentDirectory(ByVal strPath As String) As Boolean

        Try

            Environment.CurrentDirectory = strPath
            SetCurrentDirectory = True

        Catch ex As ArgumentNullException

            SalTrace.WriteLine("SalFile", "SetCurrentDirectory", "Attempted to set to a null reference.", TraceLevel.Warning)
            SetCurrentDirectory = False

        Catch ex As ArgumentException

            SalTrace.WriteLine("SalFile", "SetCurrentDirectory", "Attempted to set to an empty string.", TraceLevel.Warning)
            SetCurrentDirectory = False

        Catch ex As DirectoryNotFoundException

            SalTrace.WriteLine("SalFile", "SetCurrentDirectory", "Attempted to set a path that cannot be found.", TraceLevel.Warning)
            SetCurrentDirectory = False

        Catch ex As IOException

            SalTrace.WriteLine("SalFile", "SetCurrentDirectory", "An I/O error occurred.", TraceLevel.Warning)
            SetCurrentDirectory = False

        Catch ex As Security.SecurityException

            SalTrace.WriteLine("SalFile", "SetCurrentDirectory", "The caller does not have the appropriate permission.", TraceLevel.Warning)
            SetCurrentDirectory = False

        End Try

    End Function

#End Region

End Class
