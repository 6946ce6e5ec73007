Imports System.IO

Partial Public Class SalFile


    ''' <summary>
    ''' Appends the text of one file, or of every file matching a wildcard pattern, to
    ''' sTargetFile. Returns the number of files appended, or -3 target without extension or
    ''' missing directory, -2 no source found, -5 access denied, -32 any other IO failure, -1
    ''' anything else.
    ''' </summary>
    Public Shared Function VisFileAppend(ByVal sSourceFile As String, ByVal sTargetFile As String) As Int64
        Dim lngRc As Int64 = 0
        Dim bWildCardFound As Boolean
        Dim bTargetIsFile As Boolean
        Dim individualFile As System.IO.FileInfo
        Dim targetFileInfo As System.IO.FileInfo
        Dim sSourceDirectory As String
        Dim sSourceFileNamePart As String
        Dim sTargetDirectory As String
        Dim sTargetFileNamePart As String
        Dim fileList() As System.IO.FileInfo
        Dim currentFile As System.IO.FileInfo
        Dim currentSourceDirectory As System.IO.DirectoryInfo

        Dim targetStreamWriterSingle As System.IO.StreamWriter
        Dim sourceStreamReaderSingle As System.IO.StreamReader
        Dim targetStreamWriter As System.IO.StreamWriter
        Dim sourceStreamReader As System.IO.StreamReader

        Try

            ' Checks if there is a Wild Card in the given sSourceFile
            bWildCardFound = (sSourceFile.Contains("*") OrElse sSourceFile.Contains("?"))

            ' Initialize variables
            sSourceDirectory = String.Empty
            sSourceFileNamePart = String.Empty
            sTargetDirectory = String.Empty
            sTargetFileNamePart = String.Empty
            bTargetIsFile = False

            targetFileInfo = New System.IO.FileInfo(sTargetFile)

            ' simplest possibility - a Directory name has been passed as target
            If targetFileInfo.Extension = String.Empty Then
                ' A target without extension is refused before any source is looked at:
                ' "C:\out" returns -3, "C:\out.txt" goes on.
                Return VTERR_PathNotFound
            End If


            If bWildCardFound = True Then
                ' Move/copy files. Take everything preceeding the wildcard character 
                ' to be a directory name.
                sSourceDirectory = sSourceFile.Substring(0, sSourceFile.LastIndexOf("\") + 1)
                ' The directory keeps its trailing backslash: "C:\data\*.txt" gives "C:\data\"
                ' and pattern "*.txt". With no backslash the directory part is empty,
                ' DirectoryInfo throws ArgumentException, and the result is -1.
                currentSourceDirectory = New DirectoryInfo(sSourceDirectory)

                If currentSourceDirectory.Exists = False Then
                    ' no point in going down this path...
                    lngRc = VTERR_PathNotFound
                    ' lngRc is set before the throw so the general handler returns -3 instead
                    ' of -1.
                    Throw New System.ApplicationException("Could not find directory '" & _
                                                          sSourceDirectory & _
                                                          "' preceding wildcard character")
                End If ' If currentSourceDirectory.Exists = False
                ' Take everything after the last backslash to be a search pattern.
                sSourceFileNamePart = sSourceFile.Substring(sSourceFile.LastIndexOf("\") + 1)

                ' GetFiles matches the pattern against files in this directory only, not in
                ' subdirectories.
                fileList = currentSourceDirectory.GetFiles(sSourceFileNamePart)
                If fileList.Length = 0 Then
                    lngRc = VTERR_FileNotFound
                    Throw New System.ApplicationException("No files found in directory '" & _
                                                          sSourceDirectory & _
                                                          "' that match file search criteria '" & _
                                                          sSourceFileNamePart & "'")
                End If

                For Each currentFile In fileList
                    ' Append mode creates the target if missing and keeps what earlier files
                    ' wrote; closing after each file puts every file's text on disk before the
                    ' next is read.
                    targetStreamWriterSingle = New StreamWriter(targetFileInfo.FullName, True)
                    sourceStreamReaderSingle = currentFile.OpenText()
                    ' WriteLine adds a line break after each source's content, so a source
                    ' that already ends with one leaves an empty line in the target.
                    targetStreamWriterSingle.WriteLine(sourceStreamReaderSingle.ReadToEnd())
                    sourceStreamReaderSingle.Close()
                    targetStreamWriterSingle.Close()
                    lngRc += 1
                Next ' currentFile
            Else
                individualFile = New FileInfo(sSourceFile)
                If individualFile.Exists = False Then
                    ' no point in going down this path...
                    lngRc = VTERR_FileNotFound
                    Throw New System.ApplicationException("Source file '" & _
                                                          sSourceFile & "' could not be found.")
                End If ' If individualFile.Exists = False

                targetStreamWriter = New StreamWriter(targetFileInfo.FullName, True)
                sourceStreamReader = individualFile.OpenText()
                targetStreamWriter.WriteLine(sourceStreamReader.ReadToEnd())
                sourceStreamReader.Close()
                targetStreamWriter.Close()
                lngRc = 1
            End If ' If / Else

        Catch exIO As DirectoryNotFoundException
            lngRc = VTERR_PathNotFound
            SalTrace.WriteLine("SalFile",
                               "VisFileAppend",
                               exIO.Message,
                               TraceLevel.Warning)
        Catch exUnAuth As UnauthorizedAccessException
            lngRc = VTERR_AccessDenied
            SalTrace.WriteLine("SalFile",
                               "VisFileAppend",
                               exUnAuth.Message,
                               TraceLevel.Warning)
        Catch exIO As IO.IOException
            ' DirectoryNotFoundException derives from IOException and is caught above, so only
            ' the remaining IO failures reach this handler; all of them, missing and locked
            ' files alike, are reported as -32.
            lngRc = VTERR_SharingViolation
            SalTrace.WriteLine("SalFile",
                               "VisFileAppend",
                               exIO.Message,
                               TraceLevel.Warning)
        Catch Ex As Exception
            ' The throws above set lngRc first, so a nonzero value is kept here: -2 or -3 from
            ' those checks, or the number of files already appended when a non-IO exception
            ' stops the loop part way.
            If lngRc = 0 Then
                lngRc = -1
            End If
            SalTrace.WriteLine("SalFile",
                               "VisFileAppend",
                               Ex.Message,
                               TraceLevel.Warning)
        End Try

        Return lngRc

    End Function


    ''' <summary>
    ''' Moves one file, or every file matching a wildcard in sOldFileName, by copying and then
    ''' deleting the source. The target may be a file name, a directory (no extension) or a
    ''' wildcard whose part from the last dot sets the new extension. Returns the number of
    ''' files moved, or -2 source missing or no match, -3 directory missing, -5 access denied,
    ''' -183 target exists, -1 other errors.
    ''' </summary>
    Public Shared Function VisFileRename(ByVal sOldFileName As String, ByVal sNewFileName As String) As Int64

        Dim lngRc As Int64 = 0
        Dim bOldWildCardFound As Boolean
        Dim bNewWildCardFound As Boolean
        Dim sSourceFile As String
        Dim sTargetFileName As String
        Dim bTargetIsFile As Boolean
        Dim individualFile As System.IO.FileInfo
        Dim sSourceDirectory As String ' complete directory to search in
        Dim sSourceFileNamePart As String ' search pattern
        Dim sTargetDirectory As String ' preceding directory
        Dim sTargetFileNamePart As String
        Dim fileList() As System.IO.FileInfo
        Dim currentFile As System.IO.FileInfo
        Dim currentSourceDirectory As System.IO.DirectoryInfo

        Try

            ' Checks if there is a Wild Card in the given sOldFileName
            ' and determines whether this is a batch operation or not.
            bOldWildCardFound = (sOldFileName.Contains("*") OrElse sOldFileName.Contains("?"))

            ' Checks if there is a Wild Card in the given sNewFileName
            ' and determines whether this is a batch operation or not.
            bNewWildCardFound = (sNewFileName.Contains("*") OrElse sNewFileName.Contains("?"))

            ' Initialize variables
            sSourceDirectory = String.Empty
            sSourceFileNamePart = String.Empty
            sTargetDirectory = String.Empty
            sTargetFileNamePart = String.Empty
            bTargetIsFile = False

            If bNewWildCardFound = True Then
                ' Move/copy files using wildcard. Take everything preceeding the wildcard character 
                ' to be a directory name.
                sTargetDirectory = sNewFileName.Substring(0, sNewFileName.LastIndexOf("\") + 1)
                ' The target part runs from the last dot, dot included: "C:\out\*.bak" gives
                ' directory "C:\out\" and part ".bak". A wildcard target with no dot makes
                ' Substring(-1) throw, which ends in -1.
                sTargetFileNamePart = sNewFileName.Substring(sNewFileName.LastIndexOf("."))
            Else
                ' no wildcard - see if we can interpret this target file name in any way
                Dim targetFileInfo As System.IO.FileInfo
                targetFileInfo = New System.IO.FileInfo(sNewFileName)

                If targetFileInfo.Extension = String.Empty Then
                    ' A target without extension is taken as a directory that must exist;
                    ' bTargetIsFile marks that case for the steps below.
                    bTargetIsFile = True

                    ' now determine if this directory exists before attempting any
                    ' operation
                    Dim currentTargetDirectory As System.IO.DirectoryInfo
                    currentTargetDirectory = New DirectoryInfo(sNewFileName)

                    If currentTargetDirectory.Exists = False Then
                        ' no point in going down this path...
                        lngRc = VTERR_PathNotFound
                        Throw New System.ApplicationException("Target directory '" & _
                                                              sNewFileName & _
                                                              "' could not be found.")
                    End If ' If currentTargetDirectory.Exists = False

                    ' now, if there is no last backslash, add it before carrying on
                    If sNewFileName.EndsWith("\") = False Then
                        ' The trailing backslash lets a source file name be appended directly:
                        ' "C:\out" becomes "C:\out\".
                        sNewFileName = sNewFileName & "\"
                    End If ' If sDirectory.EndsWith("\") = False
                End If ' If targetFileInfo.Extension = String.Empty
            End If ' If sNewFileName.Contains("*") OrElse sNewFileName.Contains("?")

            If bOldWildCardFound = True Then
                ' Move/copy files using wildcard. Take everything preceeding the wildcard character 
                ' to be a directory name.
                sSourceDirectory = sOldFileName.Substring(0, sOldFileName.LastIndexOf("\") + 1)
                currentSourceDirectory = New DirectoryInfo(sSourceDirectory)

                If currentSourceDirectory.Exists = False Then
                    ' no point in going down this path...
                    lngRc = VTERR_PathNotFound
                    Throw New System.ApplicationException("Could not find directory '" & _
                                                          sSourceDirectory & _
                                                          "' preceding wildcard character")
                End If ' If currentSourceDirectory.Exists = False
                ' Take everything after the last backslash to be a search pattern.
                sSourceFileNamePart = sOldFileName.Substring(sOldFileName.LastIndexOf("\") + 1)

                fileList = currentSourceDirectory.GetFiles(sSourceFileNamePart)
                If fileList.Length = 0 Then
                    lngRc = VTERR_FileNotFound
                    Throw New System.ApplicationException("No files found in directory '" & _
                                                          sSourceDirectory & _
                                                          "' that match file search criteria '" & _
                                                          sSourceFileNamePart & "'")
                End If

                For Each currentFile In fileList
                    If bNewWildCardFound = True Then
                        sSourceFileNamePart = currentFile.Name
                        ' Only the stem before the last dot is kept, so "a.b.txt" moved with
                        ' ".bak" becomes "a.b.bak", and a name without a dot is kept whole.
                        ' A wildcard in the target part, as in ".*", keeps the full source name.
                        If Not (sTargetFileNamePart.Contains("*") OrElse sTargetFileNamePart.Contains("?")) Then
                            sSourceFileNamePart = Path.GetFileNameWithoutExtension(sSourceFileNamePart) & sTargetFileNamePart
                        End If
                        ' Overwrite is True here, so existing targets are replaced; the
                        ' non-wildcard copies below pass no overwrite flag and stop with -183
                        ' when the name is taken.
                        currentFile.CopyTo(sTargetDirectory & _
                                            sSourceFileNamePart, True)
                        lngRc += 1
                        ' Copy then delete: lngRc already counts this file, so if Delete fails
                        ' the source and its copy both remain and the error code replaces the
                        ' count.
                        currentFile.Delete()
                    Else
                        If bTargetIsFile = True Then
                            currentFile.CopyTo(sNewFileName & currentFile.Name)
                        Else
                            ' With several matches every file is copied to the same name, so
                            ' the second copy finds it taken and the call ends with -183 after
                            ' the first file has been moved.
                            currentFile.CopyTo(sNewFileName)
                        End If ' If bTargetIsFile = True
                        lngRc += 1
                        ' now we can safely delete this file, which is right next in the list
                        currentFile.Delete()
                    End If ' If bNewWildCardFound = True
                Next ' currentFile
            Else
                ' Move/copy individual file
                individualFile = New FileInfo(sOldFileName)
                If individualFile.Exists = False Then
                    ' no point in going down this path...
                    lngRc = VTERR_FileNotFound
                    Throw New System.ApplicationException("Source file '" & _
                                                          sOldFileName & "' could not be found.")
                End If ' If individualFile.Exists = False
                ' if target file is a directory, then we need to 
                ' append a backslash if not existing yet and
                ' the filename of the source file to it
                ' dto, if the new file name has a wildcard at the end
                If bTargetIsFile = True Then
                    ' The source keeps its name in the target directory: "a.txt" into
                    ' "C:\out\" gives "C:\out\a.txt".
                    sNewFileName = sNewFileName & individualFile.Name
                ElseIf bNewWildCardFound Then
                    sSourceFileNamePart = individualFile.Name
                    ' A wildcard in the target part, as in ".*", keeps the full source name
                    ' and only changes the directory.
                    If (sTargetFileNamePart.Contains("*") OrElse sTargetFileNamePart.Contains("?")) Then
                        ' * or ? as filename extension? => Rename without changing its extension
                        sNewFileName = sTargetDirectory & sSourceFileNamePart
                    Else
                        ' strip extension from sourcefile and add target extension
                        sSourceFileNamePart = Path.GetFileNameWithoutExtension(sSourceFileNamePart)
                        sNewFileName = sTargetDirectory & sSourceFileNamePart & sTargetFileNamePart
                    End If
                End If

                ' Copied without overwrite, so an existing target gives -183 and the source
                ' stays in place; the source is deleted only after the copy succeeded.
                individualFile.CopyTo(sNewFileName)
                lngRc = 1
                individualFile.Delete()
            End If ' If bOldWildCardFound = True

        Catch exIO As DirectoryNotFoundException
            lngRc = VTERR_PathNotFound
            SalTrace.WriteLine("SalFile",
                               "VisFileRename",
                               exIO.Message,
                               TraceLevel.Warning)
        Catch exUnAuth As UnauthorizedAccessException
            lngRc = VTERR_AccessDenied
            SalTrace.WriteLine("SalFile",
                               "VisFileRename",
                               exUnAuth.Message,
                               TraceLevel.Warning)
        Catch exIO As IO.IOException
            ' The code is picked from the message text, so -183 comes only when the message
            ' ends exactly with "already exists."; any other IOException, including one worded
            ' differently, yields -1.
            If exIO.Message.EndsWith("already exists.") Then
                lngRc = VTERR_FileAlreadyExists
            Else
                lngRc = -1
            End If ' If exIO.Message.EndsWith("already exists.")
            SalTrace.WriteLine("SalFile",
                               "VisFileRename",
                               exIO.Message,
                               TraceLevel.Warning)
        Catch Ex As Exception
            ' As in VisFileAppend, a code set before a throw, or the number of files already
            ' moved, is kept; only a zero becomes -1.
            If lngRc = 0 Then
                lngRc = -1
            End If
            SalTrace.WriteLine("SalFile",
                               "VisFileRename",
                               Ex.Message,
                               TraceLevel.Warning)
        End Try

        Return lngRc

    End Function
    Public Shared Function VisFileWriteString(ByVal intFileNumber As Int32, _
                                              ByVal strLine As String) As Int64
        Try

            FilePut(intFileNumber, _
                    strLine)
            ' The line break is a second write, so a failure here leaves the text written
            ' without its terminator. Success returns 0, not a length.
            FilePut(intFileNumber, _
                    Environment.NewLine)
            Return 0

        Catch IOException As System.IO.IOException
            SalTrace.WriteLine("SalFile", _
                               "VisFileWriteString", _
                               "FileNumber does not exist or File mode is invalid.", _
                               TraceLevel.Warning)

            Return -1
        Catch ArgumentException As System.ArgumentException
            SalTrace.WriteLine("SalFile", _
                               "VisFileWriteString", _
                               "RecordNumber < 1 and not equal to -1.", _
                               TraceLevel.Warning)
            Return -1
        End Try
    End Function

    Public Shared Function VisFileWriteBinary(ByVal intFileNumber As Int32, _
                                              ByVal buffer() As Byte, _
                                              ByVal count As Int64) As Int64

        Try
            If buffer Is Nothing Then
                ' A Nothing buffer returns -1 without a trace entry.
                Return -1
            Else
                If count = buffer.Length Then
                    FilePut(intFileNumber, buffer)
                Else
                    ' FilePut() seems to always write the entire buffer and
                    ' not the actual desired amount of bytes.
                    ' So, we copy the desired amount of bytes into another
                    ' byte array and write it to the file.
                    Dim ActualBuffer(count - 1) As Byte
                    ' Only the first count bytes are copied; a count above buffer.Length makes
                    ' Array.Copy throw ArgumentException, which returns -1. A count of 0 gives
                    ' an empty array.
                    Array.Copy(buffer, ActualBuffer, count)
                    FilePut(intFileNumber, ActualBuffer)
                End If ' If number of requested bytes equals length of buffer
            End If ' If buffer Is Nothing

            ' The given count is returned, not a figure read back from the file.
            Return count

        Catch IOException As System.IO.IOException
            SalTrace.WriteLine("SalFile", _
                               "VisFileWriteBinary", _
                               "FileNumber does not exist or File mode is invalid.", _
                               TraceLevel.Warning)

            Return -1
        Catch ArgumentException As System.ArgumentException
            SalTrace.WriteLine("SalFile", _
                               "VisFileWriteBinary", _
                               "RecordNumber < 1 and not equal to -1.", _
                               TraceLevel.Warning)

            Return -1
        End Try
    End Function

    Public Shared Function VisFileReadBinary(ByVal intFileNumber As Int32, _
                                             ByRef buffer() As Byte, _
                                             ByVal count As Int64) As Int64
        Try

            ' Create a dummy buffer of "Count" length
            Dim dummyBuffer(count - 1) As Byte
            ' Going through a System.Array variable selects the FileGet overload for arrays
            ' and lets it be passed ByRef; the array length, count, sets how many bytes are
            ' requested.
            Dim arrBuffer As System.Array = dummyBuffer
            FileGet(intFileNumber, arrBuffer)
            buffer = CType(arrBuffer, Byte())

            ' The result is the array length, not a count of bytes taken from the file.
            Return buffer.Length

        Catch ex As Exception
            SalTrace.WriteLine("SalFile", _
                                "VisFileReadBinary", _
                                ex.Message, _
                                TraceLevel.Warning)
            Return -1
        End Try

    End Function

    Public Shared Function VisFileReadString(ByVal intFileNumber As Int32, _
                                             ByRef strLine As String) As Int64

        Try

            ' LineInput returns the line without its terminator; at end of file or on any
            ' error -1 is returned and strLine keeps its previous value.
            strLine = LineInput(intFileNumber)
            Return 0

        Catch Ex As Exception
            SalTrace.WriteLine("SalFile", _
                                "VisFileReadString", _
                                Ex.Message, _
                                TraceLevel.Warning)
            Return -1
        End Try

    End Function

    Public Shared Function VisFileWrite(ByVal intFileNumber As Int32, _
                                        ByVal strLine As String, _
                                        ByVal nSize As Int64) As Int64
        Try

            ' This only shortens: "ABCDEF" with nSize 4 writes "ABCD" and returns 4; with
            ' nSize 10 all six characters are written and 6 returned, without padding. A
            ' negative nSize makes Substring throw and returns -1.
            If nSize <= strLine.Length Then
                strLine = strLine.Substring(0, nSize)
            End If
            FilePut(intFileNumber, strLine)
            Return strLine.Length

        Catch exIO As IO.IOException
            SalTrace.WriteLine("SalFile", _
                        "VisFileWrite", _
                        exIO.Message, _
                        TraceLevel.Warning)
            ' IO failures return -5 here, unlike the -1 of the other handle functions.
            Return -5
        Catch Ex As Exception
            SalTrace.WriteLine("SalFile", _
                        "VisFileWrite", _
                        Ex.Message, _
                        TraceLevel.Warning)
            Return -1
        End Try

    End Function

    Public Shared Function VisFileGetSize(ByVal strFileName As String) As Int64
        Try
            Dim CurrentFile As New FileInfo(strFileName)
            If CurrentFile.Exists Then
                ' A zero-length file returns 0; a missing file or a directory path returns -1,
                ' as an exception does.
                Return CurrentFile.Length
            End If
            Return -1
        Catch ex As Exception
            SalTrace.WriteLine("SalFile", _
                        "VisFileGetSize", _
                        "An Exception occured.", _
                        TraceLevel.Warning)
            Return -1
        End Try
    End Function

#Region "VisDosGetDriveSize"

    Public Shared Function VisDosGetDriveSize(ByVal strDrive As String, ByRef lngTotalSpace As Int64, ByRef lngFreeSpace As Int64) As Int64
        Try
            If strDrive <> String.Empty Then
                ' DriveInfo accepts a drive letter such as "C" or "C:\"; an invalid name
                ' throws and returns -1.
                Dim DriveInfo As New System.IO.DriveInfo(strDrive)
                If Not DriveInfo Is Nothing Then
                    ' TotalFreeSpace counts all free bytes on the volume, including any beyond
                    ' the caller's quota. On failure the ByRef outputs keep their incoming
                    ' values.
                    lngTotalSpace = DriveInfo.TotalSize
                    lngFreeSpace = DriveInfo.TotalFreeSpace
                    Return 0
                End If
            End If
            Return -1
        Catch ex As Exception
            SalTrace.WriteLine("SalFile", _
                        "VisDosGetDriveSize", _
                        "An Exception occured.", _
                        TraceLevel.Warning)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' These overloads route the Sal wrapper types through the Int64 version and return its
    ''' code unchanged.
    ''' </summary>
    Public Shared Function VisDosGetDriveSize(ByVal strDrive As String, ByRef lngTotalSpace As SalLong, ByRef lngFreeSpace As SalDecimal) As Int64
        Dim nRet As Int64
        ' The Int64 local starts from the incoming value, so on failure that same value is
        ' assigned back.
        Dim nFreeSpace As Int64 = lngFreeSpace.Value
        nRet = VisDosGetDriveSize(strDrive, lngTotalSpace.Value, nFreeSpace)
        lngFreeSpace = nFreeSpace
        Return nRet
    End Function

    Public Shared Function VisDosGetDriveSize(ByVal strDrive As String, ByRef lngTotalSpace As SalLong, ByRef lngFreeSpace As SalLong) As Int64
        Dim nRet As Int64
        nRet = VisDosGetDriveSize(strDrive, lngTotalSpace.Value, lngFreeSpace.Value)
        Return nRet
    End Function

    Public Shared Function VisDosGetDriveSize(ByVal strDrive As String, ByRef lngTotalSpace As SalDecimal, ByRef lngFreeSpace As SalDecimal) As Int64
        Dim nRet As Int64
        Dim nTotalSpace As Int64 = lngTotalSpace.Value
        Dim nFreeSpace As Int64 = lngFreeSpace.Value
        nRet = VisDosGetDriveSize(strDrive, nTotalSpace, nFreeSpace)
        lngTotalSpace = nTotalSpace
        lngFreeSpace = nFreeSpace
        Return nRet
    End Function

    Public Shared Function VisDosGetDriveSize(ByVal strDrive As String, ByRef lngTotalSpace As SalDecimal, ByRef lngFreeSpace As SalLong) As Int64
        Dim nRet As Int64
        Dim nTotalSpace As Int64 = lngTotalSpace.Value
        nRet = VisDosGetDriveSize(strDrive, nTotalSpace, lngFreeSpace.Value)
        lngTotalSpace = nTotalSpace
        Return nRet
    End Function

#End Region

    ''' <summary>
    ''' Makes an entire path of subdirectories.
    ''' </summary>
    ''' <param name="strDir">Path string.</param>
    ''' <returns>0 for Success. -1 for Failed.</returns>
    ''' <remarks>Virtual DOS function VisDosMakePath(Win32) not documented.</remarks>
    Public Shared Function VisDosMakeAllDir(ByVal strDir As String) As Int64
        Try
            If strDir <> String.Empty Then
                ' A path with a colon is taken as absolute. An existing directory there
                ' returns -1, not 0; otherwise Create builds every missing level.
                If strDir.Contains(":") Then
                    Dim di As New System.IO.DirectoryInfo(
                            strDir)
                    strDir = strDir.Replace("\\", "\")
                    If Not di Is Nothing Then
                        If di.Exists Then
                            Return -1
                        Else
                            di.Create()
                            Return 0
                        End If
                    End If
                    Return -1
                Else
                    Dim di As System.IO.DirectoryInfo
                    ' Doubled backslashes collapse in one pass: "a\\b" becomes "a\b", while
                    ' four in a row become two.
                    strDir = strDir.Replace("\\", "\")

                    Dim nLenght As Int32

                    ' One trailing and one leading backslash are removed, so "\a\b\" becomes
                    ' "a\b".
                    If strDir.EndsWith("\") Then
                        nLenght = strDir.Length()
                        strDir = strDir.Remove(nLenght - 1)
                    End If

                    If strDir.StartsWith("\") Then
                        strDir = strDir.Remove(0, 1)
                    End If

                    Dim strBuf As String
                    Dim nDirLenght As Int32
                    Dim nIndex As Int32

                    strBuf = System.Environment.CurrentDirectory
                    nDirLenght = strBuf.Length()
                    nIndex = strBuf.IndexOf(":")

                    ' The relative path is rooted at the drive of the current directory, not
                    ' at the directory itself: with current directory "D:\work", "a\b" becomes
                    ' "D:\a\b".
                    strBuf = strBuf.Remove(nIndex + 1)

                    di = New System.IO.DirectoryInfo(strBuf + "\" + strDir)
                    ' Create does nothing for an existing directory, so this branch returns 0
                    ' even then, unlike the colon branch.
                    di.Create()

                    Return 0
                End If
            End If
            Return -1
        Catch ex As Exception
            SalTrace.WriteLine("SalFile", _
                        "VisDosMakeAllDir", _
                        "An Exception occured.", _
                        TraceLevel.Warning)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Create a temporary file name.
    ''' </summary>
    ''' <param name="strPrefix">Prefix (first 3 letters) - Currently not used</param>
    ''' <returns>Returns the name of new temporary file.</returns>
    ''' <remarks>Virtual DOS function VisFileCreateTemp(Win32) not documented.</remarks>
    Public Shared Function VisFileCreateTemp(ByVal strPrefix As String) As String
        Try
            ' GetTempFileName creates an empty file in the temp folder and returns its full
            ' path; strPrefix is not used and the caller owns deleting the file. An empty
            ' string means no file was created.
            Return System.IO.Path.GetTempFileName()
        Catch ex As Exception
            SalTrace.WriteLine("SalFile", _
                        "VisFileCreateTemp", _
                        "An Exception occured.", _
                        TraceLevel.Warning)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Get n number of read characters 
    ''' </summary>
    ''' <param name="intFileNumber">The number that identifies the file.</param>
    ''' <param name="strBuffer">Returned string buffer</param>
    ''' <param name="lngSize">Length of characters to read</param>
    ''' <returns>Returns the number of characters read; -1 on error.</returns>
    Public Shared Function VisFileRead(ByVal intFileNumber As Int32, _
                                       ByRef strBuffer As String, _
                                       ByVal lngSize As Int64) As Int64
        Try

            ' The string is pre-filled with lngSize spaces so FileGet has a string of the
            ' requested length to fill; lngSize 0 returns 0.
            Dim strDummy As String = Space(lngSize)
            FileGet(intFileNumber, strDummy)
            ' A longer string from FileGet is cut to lngSize; the return is the resulting
            ' length.
            If strDummy.Length > lngSize Then
                strBuffer = strDummy.Remove(lngSize)
            Else
                strBuffer = strDummy
            End If

            Return strBuffer.Length

        Catch IOException As System.IO.IOException
            SalTrace.WriteLine("SalFile", _
                               "VisFileRead", _
                               "FileNumber does not exist or File mode is invalid.", _
                               TraceLevel.Warning)

            Return -1
        Catch ArgumentException As System.ArgumentException
            SalTrace.WriteLine("SalFile", _
                               "VisFileRead", _
                               "lngSize < 1 and not equal to -1.", _
                               TraceLevel.Warning)

            Return -1

        End Try
    End Function
    Public Shared Function VisFileRead(ByVal intFileNumber As Int32, _
                                       ByRef strBuffer As String, _
                                       ByVal lngSize As SalLong) As Int64
        Return VisFileRead(intFileNumber, strBuffer, lngSize.Value)
    End Function
    Public Shared Function VisFileRead(ByVal intFileNumber As Int32, _
                                       ByRef strBuffer As String, _
                                       ByVal lngSize As SalDecimal) As Int64
        ' CLng rounds a fractional size to the nearest whole number, halves to even: 2.5 reads
        ' 2 characters and 3.5 reads 4.
        Return VisFileRead(intFileNumber, strBuffer, CLng(lngSize.Value))
    End Function

    ''' <summary>
    ''' Erases a file.
    ''' </summary>
    ''' <param name="strFileSpec">File name, which corresponds precisely 
    ''' to a file. You can use wildcards in strFileSpec.</param>
    ''' <returns>If successful, VisFileDelete returns the number of files 
    ''' deleted. On failure, VisFileDelete returns one of the following 
    ''' errors: 
    ''' -1   System error 
    ''' -2   File not found 
    ''' -3   Path not found 
    ''' </returns>
    ''' <remarks>Virtual DOS function VisFileDelete(Win32) not documented.</remarks>
    Public Shared Function VisFileDelete(ByVal strFileSpec As String) As Int64
        Try

            Dim nIndex As Int32
            If strFileSpec = String.Empty Then
                SalTrace.WriteLine("SalFile", _
                                   "VisFileDelete", _
                                   "File name is an empty string.", _
                                   TraceLevel.Warning)

                ' An empty spec returns -3 before any file system call.
                Return VTERR_PathNotFound
            End If

            If InStr(strFileSpec, "*") > 0 Or _
               InStr(strFileSpec, "?") > 0 Then
                Dim SpecBuff As String
                Dim FileBuff As String
                Dim DirBuff As String
                Dim FilesBuff() As FileInfo
                Dim CurrentDir As DirectoryInfo
                ' The wildcards are swapped for "x" only so FileInfo can parse the spec and
                ' give its directory; the pattern is the spec's file name part.
                ' "C:\tmp\*.log" parses as "C:\tmp\x.log", giving DirBuff "C:\tmp" and FileBuff
                ' "*.log". For a bare "*.log" the directory is the current one.
                SpecBuff = Replace(strFileSpec, "*", "x")
                SpecBuff = Replace(SpecBuff, "?", "x")
                Dim FileInfoBuff As New FileInfo(SpecBuff)
                DirBuff = FileInfoBuff.DirectoryName
                FileBuff = Path.GetFileName(strFileSpec)
                CurrentDir = New DirectoryInfo(DirBuff)
                FilesBuff = CurrentDir.GetFiles(FileBuff)
                If FilesBuff.GetLength(0) > 0 Then
                    For nIndex = 0 To FilesBuff.GetUpperBound(0)
                        Kill(FilesBuff(nIndex).FullName)
                    Next
                    ' When a For loop finishes, nIndex is one past the upper bound, so it
                    ' equals the number of files killed: three matches leave nIndex at 3.
                    Return nIndex
                ElseIf FilesBuff.GetLength(0) = 0 Then
                    ' No matching file returns -1.
                    Return -1
                End If
            Else
                Dim CurrentFile As New FileInfo(strFileSpec)
                ' FileInfo.Delete does not throw for a file that does not exist, so this
                ' branch returns 1 whether or not a file was there.
                CurrentFile.Delete()
                Return 1
            End If

        Catch SecEx As System.Security.SecurityException
            SalTrace.WriteLine("SalFile", _
                               "VisFileDelete", _
                               "The caller does not have the required permission.", _
                               TraceLevel.Warning)
            Return -1

        Catch UnAuthEx As UnauthorizedAccessException
            SalTrace.WriteLine("SalFile", _
                               "VisFileDelete", _
                               "Access to the path " & strFileSpec & " is denied.", _
                               TraceLevel.Warning)
            Return -1

        Catch PathTooLongEx As System.IO.PathTooLongException
            SalTrace.WriteLine("SalFile", _
                               "VisFileDelete", _
                               "The specified path, file name, or both are too long. After full qualification, each must contain fewer than 256 characters.", _
                               TraceLevel.Warning)
            Return -1

        Catch FileNotFoundEx As System.IO.FileNotFoundException
            ' FileNotFoundException derives from IOException, so this handler has to stay
            ' above the IOException one to return -2.
            SalTrace.WriteLine("SalFile", _
                               "VisFileDelete", _
                               "File not found.", _
                               TraceLevel.Warning)
            Return VTERR_FileNotFound

        Catch IOEx As System.IO.IOException
            ' DirectoryNotFoundException also lands here, for example a wildcard spec in a
            ' missing directory, and so returns -1.
            SalTrace.WriteLine("SalFile", _
                               "VisFileDelete", _
                               String.Empty, _
                               TraceLevel.Warning)
            Return -1

        Catch ArgNullEx As System.ArgumentNullException
            ' ArgumentNullException derives from ArgumentException and must stay above it to
            ' keep its -3.
            SalTrace.WriteLine("SalFile", _
                               "VisFileDelete", _
                               "FileName is a null reference.", _
                               TraceLevel.Warning)
            Return VTERR_PathNotFound

        Catch ArgEx As System.ArgumentException
            SalTrace.WriteLine("SalFile", _
                               "VisFileDelete", _
                               "Illegal characters in path.", _
                               TraceLevel.Warning)

            Return -1

        End Try
    End Function

End Class
