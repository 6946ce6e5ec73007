' Wraps Visual Basic file-number I/O and System.IO in functions that return Long status codes
' instead of throwing. VisFileOpen opens or tests files by style flags, and VisFileClose closes
' them. VisFileCopy and VisFileExpand copy single files or wildcard matches, and
' VisProfileEnumStrings lists key names from one section of an INI-style file. Success gives
' VTERR_Ok or a count, failure gives -1 or a negative VTERR_ code, and caught exceptions are
' written through SalTrace. The shared deleteOnClose table links a number opened with the
' OF_Delete bit to its path until VisFileClose deletes it, so open and close must use the same
' number. VisFileExpand calls IsCompressedFile to choose between running expand.exe and a plain
' copy.
Imports System.IO
Imports System.Text
Imports System.Security.Permissions
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports Elmerio.TD.Runtime.Utilities
Imports System.Text.Encoding
Imports Elmerio.TD.Runtime.NumberDate


Partial Public Class SalFile

  ''' <summary>
  ''' VisFileCopy and VisFileExpand return PathNotFound, FileNotFound, AccessDenied and
  ''' SharingViolation from this set; success is zero and every failure is negative, so callers can
  ''' tell a code from a copy count by its sign.
  ''' </summary>
  Public Const VTERR_Ok As Long = 0
  Public Const VTERR_FileNotFound As Long = -2
  Public Const VTERR_PathNotFound As Long = -3
  Public Const VTERR_TooManyFiles As Long = -4
  Public Const VTERR_AccessDenied As Long = -5
  Public Const VTERR_InvalidHandle As Long = -6
  Public Const VTERR_NoMemory As Long = -8
  Public Const VTERR_InvalidData As Long = -13
  Public Const VTERR_InvalidDrive As Long = -15
  Public Const VTERR_NoMoreFiles As Long = -18
  Public Const VTERR_EndOfFile As Long = -18
  Public Const VTERR_WriteProtected As Long = -19
  Public Const VTERR_DriveNotReady As Long = -21
  Public Const VTERR_WriteFault As Long = -29
  Public Const VTERR_ReadFault As Long = -30
  Public Const VTERR_SharingViolation As Long = -32
  Public Const VTERR_LockViolation As Long = -33
  Public Const VTERR_DiskFull As Long = -39
  Public Const VTERR_BadNetPath As Long = -53
  Public Const VTERR_NetworkBusy As Long = -54
  Public Const VTERR_NetNameDeleted As Long = -64
  Public Const VTERR_NetworkAccessDenied As Long = -65
  Public Const VTERR_BadNetName As Long = -67
  Public Const VTERR_InvalidParameter As Long = -87
  Public Const VTERR_NetWriteFault As Long = -88
  Public Const VTERR_FileAlreadyExists As Long = -183
  Public Const VTERR_NetworkUnreachable As Long = -1231

  '//////////////////////////////////////////////////////////////////////
  '// Open File Styles
  '//////////////////////////////////////////////////////////////////////
  Public Const OF_Verify As Long = &H400
  ''' <summary>
  ''' Style flags are bits combined with Or, but VisFileOpen matches several of them as whole
  ''' values, so adding any extra bit sends a call to its Case Else branch.
  ''' </summary>
  Public Const OF_Prompt As Long = &H2000
  Public Const OF_Cancel As Long = &H800
  Public Const OF_Append As Long = &H3
  Public Const OF_Binary As Long = &H10000
  Public Const OF_Create As Long = &H1000
  Public Const OF_Delete As Long = &H200
  Public Const OF_Exist As Long = &H4000
  Public Const OF_Parse As Long = &H100
  ''' <summary>
  ''' OF_Read, OF_Share_Compat and OF_Text are zero, so an And test against them is always false; a
  ''' style value of 0 reaches the Case Else branch of VisFileOpen.
  ''' </summary>
  Public Const OF_Read As Long = &H0
  Public Const OF_ReadAppend As Long = &H4
  Public Const OF_ReadWrite As Long = &H2
  Public Const OF_Reopen As Long = &H8000
  Public Const OF_Share_Compat As Long = &H0
  ''' <summary>
  ''' The share values share one bit field: Deny_Read (&amp;H30) contains both the Exclusive
  ''' (&amp;H10) and Deny_Write (&amp;H20) bits.
  ''' </summary>
  Public Const OF_Share_Deny_None As Long = &H40
  Public Const OF_Share_Deny_Read As Long = &H30
  Public Const OF_Share_Deny_Write As Long = &H20
  Public Const OF_Share_Exclusive As Long = &H10
  '// For text files
  Public Const OF_Text As Long = &H0
  Public Const OF_Write As Long = &H1
  '// Unicode files (UTF-8, UTF-16, etc.)
  Public Const OF_UTF8 As Long = &H40000
  Public Const OF_UTF16 As Long = &H20000

  Public Const ENC_ANSI As Long = &H0
  Public Const ENC_OEMCP As Long = &H1
  Public Const ENC_MACCP As Long = &H2
  Public Const ENC_UTF7 As Long = &HFDE8
  Public Const ENC_UTF8 As Long = &HFDE9

  '//////////////////////////////////////////////////////////////////////
  '// VisCopyFile 
  '//////////////////////////////////////////////////////////////////////
  Public Const FILE_CopyOK As Long = &H0
  Public Const FILE_CopySrc As Long = &H1
  Public Const FILE_CopyDest As Long = &H2
  Public Const FILE_CopyExist As Long = &H3
  Public Const FILE_CopyRead As Long = &H4
  Public Const FILE_CopyWrite As Long = &H5

  '//////////////////////////////////////////////////////////////////////
  '// VisFileSeek 
  '//////////////////////////////////////////////////////////////////////
  Public Const FILE_SeekBegin As Long = &H0
  ''' <summary>
  ''' VisFileOpen passes FILE_SeekEnd with offset 0 to SeekPosition to place an appended file at its
  ''' end.
  ''' </summary>
  Public Const FILE_SeekCurrent As Long = &H1
  Public Const FILE_SeekEnd As Long = &H2

  '//////////////////////////////////////////////////////////////////////
  '// File Attributes
  '//////////////////////////////////////////////////////////////////////
  Public Const FA_Archive As Long = &H20
  ''' <summary>
  ''' The lower attribute values equal the same-named members of System.IO.FileAttributes (ReadOnly
  ''' 1, Hidden 2, System 4, Directory 16, Archive 32).
  ''' </summary>
  Public Const FA_Directory As Long = &H10
  Public Const FA_Hidden As Long = &H2
  Public Const FA_ReadOnly As Long = &H1
  Public Const FA_Standard As Long = &H0
  Public Const FA_System As Long = &H4
  Public Const FA_Queued As Long = &H2000
  Public Const FA_Drive As Long = &H4000
  Public Const FA_Exclusive As Long = &H8000

  '//////////////////////////////////////////////////////////////////////
  '//  Drive Types
  '//////////////////////////////////////////////////////////////////////
  Public Const DRIVE_UNKNOWN As Long = 0
  ''' <summary>
  ''' These follow the numbering of the Win32 GetDriveType results.
  ''' </summary>
  Public Const DRIVE_NO_ROOT_DIR As Long = 1
  Public Const DRIVE_REMOVABLE As Long = 2
  Public Const DRIVE_FIXED As Long = 3
  Public Const DRIVE_REMOTE As Long = 4
  Public Const DRIVE_CDROM As Long = 5
  Public Const DRIVE_RAMDISK As Long = 6

  Private Const MAX_DRIVE_LEN As Long = 2
  '//////////////////////////////////////////////////////////////////////
  '//  Token Definitions
  '//////////////////////////////////////////////////////////////////////
  Public Const COLON As String = ":"
  Private Const SEMICOLON As String = ";"
  Private Const QUESTION_MARK As String = "?"
  Private Const STAR As String = "*"
  Private Const APOSTROPHE As String = "'"
  Private Const BLANK As String = " "

  '//////////////////////////////////////////////////////////////////////
  '//  File Type Constants for VisFileType
  '//////////////////////////////////////////////////////////////////////
  Public Const FILETYPE_Program As Long = 1
  Public Const FILETYPE_Document As Long = 2
  Public Const FILETYPE_System As Long = 3
  Public Const FILETYPE_Other As Long = 4

  '//////////////////////////////////////////////////////////////////////
  '//  Data
  '//////////////////////////////////////////////////////////////////////
  Private lngCurrPosition As Long
  Private Shared m_strLastFileOpened As String

  '// Registry settings
  Private Shared m_bUseRegistry As Boolean = False
  Private Shared m_strCompanyName As String = String.Empty

  ''' <summary>
  ''' Turns registry mode on or off for the profile functions; companyName is the key below
  ''' HKEY_CURRENT_USER\Software that they then use.
  ''' </summary>
  Public Shared Sub UseRegistry(ByVal bUseRegistry As Boolean, ByVal companyName As String)
    ' Both fields are Shared, so the setting is process-wide and applies to every later call on
    ' any thread.
    m_bUseRegistry = bUseRegistry
    m_strCompanyName = companyName
  End Sub

  Private Shared isOpen As New Hashtable

  'Store open file encoding, in the case that different encodings
  'are required on a per-file basis.
  Public Shared UTF8_Encoding As New UTF8Encoding(True)
  ''' <summary>
  ''' UTF8Encoding(True) returns a byte-order mark from GetPreamble, and UnicodeEncoding() is
  ''' little-endian with a mark; both are public writable fields.
  ''' </summary>
  Public Shared UTF16_Encoding As New UnicodeEncoding()
  Private Shared fileEncoding As IDictionary(Of Integer, Encoding) = New Dictionary(Of Integer, Encoding)
  ''' <summary>
  ''' Maps a file number to a path; it is filled only by the non-append Case Else branch of
  ''' VisFileOpen and read and emptied by VisFileClose.
  ''' </summary>
  Private Shared deleteOnClose As New Hashtable

  ''' <summary>
  ''' With the constructor private, callers reach the class only through its Shared members.
  ''' </summary>
  Private Sub New()
  End Sub

  ''' <summary>
  ''' The flags are checked in a set order: a conflicting pair first, then OF_Parse, then an exact
  ''' match on the whole value. For example, OF_Write Or OF_Share_Deny_None (&amp;H41) matches no
  ''' named case and is decoded by GetOpenMode, GetOpenAccess and GetOpenShare. The result is
  ''' VTERR_Ok or -1, and intFileNumber is the number to pass to VisFileClose.
  ''' </summary>
  Public Shared Function VisFileOpen(ByRef intFileNumber As Integer, ByVal strFileName As String, ByVal intStyleFlags As Long) As Long

    ' This object is built before the Try, so an exception from the FileInfo constructor for an
    ' empty or malformed name reaches the caller instead of becoming -1.
    Dim fi As New FileInfo(strFileName)
    Dim oAccess As OpenAccess
    Dim oMode As OpenMode
    Dim oShare As OpenShare

    ' Any two of Exist, Create and Delete together are refused before a file number is taken. For
    ' example, OF_Exist Or OF_Create (&H5000) returns -1 at once.
    If ((intStyleFlags And OF_Exist) <> 0 AndAlso (intStyleFlags And OF_Create) <> 0) _
      OrElse ((intStyleFlags And OF_Exist) <> 0 AndAlso (intStyleFlags And OF_Delete) <> 0) _
      OrElse ((intStyleFlags And OF_Delete) <> 0 AndAlso (intStyleFlags And OF_Create) <> 0) Then
      VisFileOpen = -1
    ElseIf (intStyleFlags And OF_Parse) <> 0 Then
      intFileNumber = 0
      VisFileOpen = VTERR_Ok
    Else
      Try
        ' FreeFile only reports the next unused number, so on the test, delete and refused paths
        ' intFileNumber holds a number that was never opened.
        intFileNumber = FreeFile()
        Select Case intStyleFlags
          Case OF_Exist
            ' This only tests for the file; nothing is opened, so there is nothing to close.
            If fi.Exists Then
              VisFileOpen = VTERR_Ok
            Else
              VisFileOpen = -1
            End If
          Case OF_Delete
            ' Kill accepts wildcards, so a pattern can delete several files; a name that matches
            ' nothing raises FileNotFoundException, which the handler below turns into -1.
            Kill(strFileName)
            VisFileOpen = VTERR_Ok
          ' Deleting first gives an empty file, and Binary mode opens it for both reading and
          ' writing whatever access bits were given.
          Case OF_Create, OF_Create Or OF_Write, OF_Create Or OF_ReadWrite
            If fi.Exists Then Kill(strFileName)
            FileOpen(intFileNumber, strFileName, OpenMode.Binary)
            VisFileOpen = VTERR_Ok
          ' OF_Append is &H3, the Write and ReadWrite bits together. Binary mode is used so the
          ' position can be moved to the end.
          Case OF_Append, OF_ReadAppend
            FileOpen(intFileNumber, strFileName, OpenMode.Binary)
            ' An empty file is already positioned at its end, so no seek is needed.
            If LOF(intFileNumber) = 0 Then
              VisFileOpen = VTERR_Ok
            ElseIf SeekPosition(intFileNumber, 0, FILE_SeekEnd) Then
              VisFileOpen = VTERR_Ok
            Else
              FileClose(intFileNumber)
              VisFileOpen = -1
            End If
          ' Reopen, Verify, Prompt and Cancel are refused, and the number from FreeFile stays
          ' unopened.
          Case OF_Reopen
            VisFileOpen = -1
          Case OF_Verify, OF_Prompt, OF_Cancel
            VisFileOpen = -1
          Case Else
            oMode = GetOpenMode(intStyleFlags)
            oAccess = GetOpenAccess(intStyleFlags)
            oShare = GetOpenShare(intStyleFlags)
            ' An Append mode from the decoder takes the same Binary-and-seek path as Case
            ' OF_Append, so the decoded access and share values are not applied.
            If oMode = OpenMode.Append Then
              FileOpen(intFileNumber, strFileName, OpenMode.Binary)
              If LOF(intFileNumber) = 0 Then
                VisFileOpen = VTERR_Ok
              ElseIf SeekPosition(intFileNumber, 0, FILE_SeekEnd) Then
                VisFileOpen = VTERR_Ok
              Else
                FileClose(intFileNumber)
                VisFileOpen = -1
              End If
            Else
              FileOpen(intFileNumber, strFileName, oMode, oAccess, oShare)
              ' A file is registered only after FileOpen succeeds. For example, OF_Write Or
              ' OF_Delete (&H201) misses the exact OF_Delete case, comes here, and the file is
              ' deleted when VisFileClose closes the number.
              If (intStyleFlags And OF_Delete) <> 0 Then deleteOnClose.Add(intFileNumber, strFileName)
              VisFileOpen = VTERR_Ok
            End If
        End Select
      Catch ex As FileNotFoundException
        ' FileNotFound, DirectoryNotFound, FileLoad and PathTooLong exceptions all derive from
        ' IOException, so these handlers must stay ahead of the IOException one or their messages
        ' would never be written.
        SalTrace.WriteLine("SalFile", "VisFileOpen", "File not found: " + strFileName, TraceLevel.Warning)
        VisFileOpen = -1
      Catch ex As DirectoryNotFoundException
        SalTrace.WriteLine("SalFile", "VisFileOpen", "Directory not found for file: " + strFileName, TraceLevel.Warning)
        VisFileOpen = -1
      Catch ex As FileLoadException
        SalTrace.WriteLine("SalFile", "VisFileOpen", "File load problem for file: " + strFileName, TraceLevel.Warning)
        VisFileOpen = -1
      Catch ex As PathTooLongException
        SalTrace.WriteLine("SalFile", "VisFileOpen", "Path too long for file: " + strFileName, TraceLevel.Warning)
        VisFileOpen = -1
      Catch ex As IOException
        SalTrace.WriteLine("SalFile", "VisFileOpen", "File already open or file name is invalid: " + strFileName, TraceLevel.Warning)
        VisFileOpen = -1
      Catch ex As ArgumentException
        ' The exception is not inspected, so the message lists every likely cause. Exceptions
        ' outside these types, such as UnauthorizedAccessException, are not caught and reach the
        ' caller.
        Dim strHeader As String = "One of the following problems occured when trying to open "
        Dim strReason1 As String = "1. Invalid Access, Share, or Mode of file opening."
        Dim strReason2 As String = "2. WriteOnly file is opened for Input."
        Dim strReason3 As String = "3. ReadOnly file is opened for Output."
        Dim strReason4 As String = "4. ReadOnly file is opened for Append."
        Dim strReason5 As String = "5. Record length is negative (and not equal to -1)."
        SalTrace.WriteLine("SalFile", "VisFileOpen", strHeader & strFileName & vbCr & strReason1 & vbCr & strReason2 & vbCr & strReason3 & vbCr & strReason4 & vbCr & strReason5, TraceLevel.Warning)
        VisFileOpen = -1
      End Try
    End If

  End Function

  ''' <summary>
  ''' Finds the first header that matches sSection and passes each key name in that section to
  ''' sStrings.Add, returning how many were added or -1. For example, section "opts" over the lines
  ''' "[Opts]", "A=1", ";B=2", "=3", "C" and "[Next]" adds only "A" and returns 1. sStrings is not
  ''' cleared first.
  ''' </summary>
  Public Shared Function VisProfileEnumStrings(sFileName As String, sSection As String, sStrings As SalArray(Of String)) As Long

    Const FAIL As Long = -1
    Dim sProfileFile As String
    Dim oStream As StreamReader
    Dim sLine As String
    Dim bIsSection As Boolean
    Dim oMatch As Match
    Dim lCount As Integer

    VisProfileEnumStrings = FAIL
    lCount = 0
    ' Null or empty arguments return -1 before any file is located or read.
    If sFileName Is Nothing Or sSection Is Nothing Or sStrings Is Nothing Then Exit Function
    If sFileName = String.Empty Or sSection = String.Empty Then Exit Function

    ' A zero-length result from VisFileFind is treated as not found.
    sProfileFile = VisFileFind(sFileName)
    If sProfileFile.Length = 0 Then Exit Function

    oStream = Nothing
    Try
      ' StreamReader detects the encoding from a byte-order mark and reads UTF-8 otherwise.
      oStream = New StreamReader(sProfileFile)
      sLine = Nothing
      bIsSection = False
      Do
        sLine = oStream.ReadLine()
        If sLine Is Nothing Then Exit Do
        sLine = sLine.Trim()
        If sLine.StartsWith("[") Then
          ' The section name is escaped so its characters match literally, spaces inside the
          ' brackets are allowed, and case is ignored, so "[ opts ]" matches "Opts". The pattern
          ' has no anchors, so text after the closing bracket is also accepted.
          oMatch = Regex.Match(sLine, "\[\s*" + Regex.Escape(sSection) + "\s*\]", RegexOptions.IgnoreCase)
          If oMatch.Success Then
            bIsSection = True
            Do
              sLine = oStream.ReadLine()
              If sLine Is Nothing Then Exit Do
              sLine = sLine.Trim()
              ' Stop if we find a new section
              If sLine.StartsWith("[") Then
                ' The next header ends the section. Because the outer loop also stops after this,
                ' a later repeat of the same section is never read.
                Exit Do
              ElseIf Not sLine.StartsWith(";") Then
                ' Add the value if not a comment
                If sLine.Contains("=") Then
                  ' The line is split at every "=", but only the part before the first one is
                  ' kept, so "A=b=c" yields "A". Split always returns at least one element.
                  Dim values() As String = sLine.Split("="c)
                  If values.Length > 0 Then
                    Dim sTentative As String = values(0).Trim()
                    If sTentative <> String.Empty Then
                      sStrings.Add(sTentative)
                      lCount += 1
                    End If
                  End If
                End If
              End If
            Loop Until sLine Is Nothing
            ' bIsSection is always True at this point, so the outer loop ends after the first
            ' matching section.
            If bIsSection Then Exit Do
          End If
        End If
      Loop Until sLine Is Nothing
    Catch ex As Exception
      ' A read error returns -1, but any names already added stay in sStrings.
      Return FAIL
    Finally
      ' Finally closes the reader on every path, including the early Return in the Catch.
      If oStream IsNot Nothing Then
        oStream.Close()
      End If
    End Try

    Return lCount

  End Function

#Region "Close"

  ''' <summary>
  ''' Returns VTERR_Ok or -1. A number registered by VisFileOpen with the OF_Delete bit also has its
  ''' file deleted and its entry removed.
  ''' </summary>
  Public Shared Function VisFileClose(ByVal intFileNumber As Integer) As Long

    Try
      '//////////////////////////////////////////////////////////////////////
      '//
      '//    Purpose: Closes the passed file
      '//
      '//////////////////////////////////////////////////////////////////////
      FileClose(intFileNumber)
      ' The file is closed before this so its handle is released; deleting a file that is still
      ' open would fail with a sharing error.
      If deleteOnClose.ContainsKey(intFileNumber) Then
        Dim strFileName As String = CStr(deleteOnClose(intFileNumber))
        ' If Delete throws an IOException, the Remove below is skipped, the entry stays and -1 is
        ' returned. An UnauthorizedAccessException from Delete is not caught.
        File.Delete(strFileName)
        deleteOnClose.Remove(intFileNumber)
      End If
      Return VTERR_Ok
    Catch ex As System.IO.IOException
      SalTrace.WriteLine("SalFile", "VisFileClose", "Specified FileNumber does not exist.", TraceLevel.Warning)
      Return -1
    End Try

  End Function

  ''' <summary>
  ''' Copies one file or every wildcard match and returns the number copied or a negative code;
  ''' existing targets are overwritten. A target with a wildcard gives a folder plus a new
  ''' extension, a target with no extension must be an existing folder, and any other target is a
  ''' file path.
  ''' </summary>
  Public Shared Function VisFileCopy(ByVal sSourceFile As String, ByVal sTargetFile As String) As Long

    Dim wasTargetDir As Boolean
    Dim sourceFiles As Boolean
    Dim targetFiles As Boolean
    Dim sourceDir As String
    Dim sourceFile As String
    Dim targetDir As String
    Dim targetFile As String
    Dim file As System.IO.FileInfo
    Dim lFile As Long = 0

    Try
      sourceFiles = sSourceFile.Contains("*") Or sSourceFile.Contains("?")
      targetFiles = sTargetFile.Contains("*") Or sTargetFile.Contains("?")
      sourceDir = String.Empty
      sourceFile = String.Empty
      targetDir = String.Empty
      targetFile = String.Empty
      wasTargetDir = False


      'On Windows the default current directory is the current path
      'of the process. For these cases, use current environment path
      '(which should be the same) but add the slash
      If sSourceFile.IndexOf("\") = (-1) Then
        ' A bare name is taken from the current directory. This also gives the wildcard branch a
        ' backslash to split on: "*.txt" becomes "C:\work\*.txt", so sourceDir is "C:\work\".
        sSourceFile = Environment.CurrentDirectory + "\" + sSourceFile
      End If
      If targetFiles Then
        ' Both parts are cut at the last separator and the last dot, so "D:\out\*.bak" gives
        ' targetDir "D:\out\" and targetFile ".bak". A pattern with no dot makes Substring throw,
        ' and the general handler returns -1.
        targetDir = sTargetFile.Substring(0, sTargetFile.LastIndexOf("\") + 1)
        targetFile = sTargetFile.Substring(sTargetFile.LastIndexOf("."))
      Else
        Dim fileInfo As New FileInfo(sTargetFile)
        ' Any target without an extension is taken as a folder, so "D:\out" becomes "D:\out\", and
        ' it must already exist.
        If fileInfo.Extension = String.Empty Then
          wasTargetDir = True
          Dim dirInfo As New DirectoryInfo(sTargetFile)
          If Not dirInfo.Exists Then
            lFile = VTERR_PathNotFound
            ' lFile is set before the throw so that the general handler keeps this code instead of
            ' replacing it with -1.
            Throw New ApplicationException("Target directory '" + sTargetFile + "' could not be found.")
          End If
          If Not sTargetFile.EndsWith("\") Then
            sTargetFile += "\"
          End If
        End If
      End If

      If sourceFiles Then
        ' Only the folder before the last separator must exist; GetFiles matches the pattern in
        ' that folder alone, not in subfolders.
        sourceDir = sSourceFile.Substring(0, sSourceFile.LastIndexOf("\") + 1)
        Dim di As New DirectoryInfo(sourceDir)
        If Not di.Exists Then
          lFile = VTERR_PathNotFound
          Throw New ApplicationException("Could not find directory '" + sourceDir + "' preceding wildcard character")
        End If
        sourceFile = sSourceFile.Substring(sSourceFile.LastIndexOf("\") + 1)
        Dim files() As System.IO.FileInfo = di.GetFiles(sourceFile)
        If files.Length = 0 Then
          lFile = VTERR_FileNotFound
          Throw New ApplicationException("No files found in directory '" + sourceDir + "' that match file search criteria '" + sourceFile + "'")
        End If
        ' Each copy adds one to lFile. If an exception ends the loop early, files already copied
        ' stay on disk and lFile becomes the handler's code.
        For Each file In files
          If targetFiles Then
            sourceFile = file.Name
            ' Each copy keeps the source base name and takes the target extension. For example,
            ' "a.txt" copied to "*.bak" becomes "a.bak". A wildcard extension, as in "*.*", keeps
            ' the source name unchanged.
            If targetFile.Contains("*") Or targetFile.Contains("?") Then
              file.CopyTo(targetDir + sourceFile, True)
            Else
              sourceFile = Path.GetFileNameWithoutExtension(sourceFile)
              file.CopyTo(targetDir + sourceFile + targetFile, True)
            End If
            lFile += 1
          Else
            If wasTargetDir Then
              ' With a folder target each match keeps its own name. With a file target, each match
              ' is copied over that same path in turn, so it ends holding the last one, and the
              ' count still includes every match.
              Dim newFile As String = sTargetFile + file.Name
              file.CopyTo(newFile, True)
            Else
              file.CopyTo(sTargetFile, True)
            End If
            lFile += 1
          End If
        Next
      Else
        file = New System.IO.FileInfo(sSourceFile)
        If Not file.Exists Then
          lFile = VTERR_FileNotFound
          Throw New ApplicationException("Source file '" + sSourceFile + "' could not be found.")
        End If
        If wasTargetDir Then
          ' A folder target keeps the source file's name.
          sTargetFile += file.Name
        ElseIf targetFiles Then
          sourceFile = file.Name
          If targetFile.Contains("*") Or targetFile.Contains("?") Then
            'We are dealing with the ? and * wildcards
            sTargetFile = targetDir + sourceFile
          Else
            sourceFile = Path.GetFileNameWithoutExtension(sourceFile)
            sTargetFile = targetDir + sourceFile + targetFile
          End If
        End If
        file.CopyTo(sTargetFile, True)
        lFile = 1
      End If
    Catch ex As System.IO.DirectoryNotFoundException
      ' DirectoryNotFoundException derives from IOException, so it must be caught first. Every
      ' other IOException is reported as SharingViolation whatever its cause.
      lFile = VTERR_PathNotFound
      SalTrace.WriteLine("SalFile", "VisFileCopy", ex.Message, TraceLevel.Warning)
    Catch ex1 As System.UnauthorizedAccessException
      lFile = VTERR_AccessDenied
      SalTrace.WriteLine("SalFile", "VisFileCopy", ex1.Message, TraceLevel.Warning)
    Catch ex2 As System.IO.IOException
      lFile = VTERR_SharingViolation
      SalTrace.WriteLine("SalFile", "VisFileCopy", ex2.Message, TraceLevel.Warning)
    Catch ex3 As System.Exception
      ' Codes set before an ApplicationException survive here, and other failures become -1. A
      ' positive count is also left as it is, so a failure after some copies returns that count.
      If lFile = VTERR_Ok Then
        lFile = -1
      End If
      SalTrace.WriteLine("SalFile", "VisFileCopy", ex3.Message, TraceLevel.Warning)
    End Try

    Return lFile

  End Function


  ''' <summary>
  ''' Basically performs same task as expand.exe
  ''' </summary>
  Public Shared Function VisFileExpand(ByVal sSourceFile As String, ByVal sTargetFile As String) As Long

    ' Resolves source and target exactly as VisFileCopy does, except that a bare source name is
    ' not given the current directory. A bare wildcard pattern therefore leaves sourceDir empty,
    ' DirectoryInfo rejects it, and the result is -1. Files that IsCompressedFile accepts go
    ' through expand.exe, and all others are copied.
    Dim wasTargetDir As Boolean
    Dim sourceFiles As Boolean
    Dim targetFiles As Boolean
    Dim sourceDir As String
    Dim sourceFile As String
    Dim targetDir As String
    Dim targetFile As String
    Dim file As System.IO.FileInfo
    Dim lFile As Long = 0

    Try
      sourceFiles = sSourceFile.Contains("*") Or sSourceFile.Contains("?")
      targetFiles = sTargetFile.Contains("*") Or sTargetFile.Contains("?")
      sourceDir = String.Empty
      sourceFile = String.Empty
      targetDir = String.Empty
      targetFile = String.Empty
      wasTargetDir = False

      If targetFiles Then
        targetDir = sTargetFile.Substring(0, sTargetFile.LastIndexOf("\") + 1)
        targetFile = sTargetFile.Substring(sTargetFile.LastIndexOf("."))
      Else
        Dim fileInfo As New FileInfo(sTargetFile)
        If fileInfo.Extension = String.Empty Then
          wasTargetDir = True
          Dim dirInfo As New DirectoryInfo(sTargetFile)
          If Not dirInfo.Exists Then
            lFile = VTERR_PathNotFound
            Throw New ApplicationException("Target directory '" + sTargetFile + "' could not be found.")
          End If
          If Not sTargetFile.EndsWith("\") Then
            sTargetFile += "\"
          End If
        End If
      End If

      If sourceFiles Then
        sourceDir = sSourceFile.Substring(0, sSourceFile.LastIndexOf("\") + 1)
        Dim di As New DirectoryInfo(sourceDir)
        If Not di.Exists Then
          lFile = VTERR_PathNotFound
          Throw New ApplicationException("Could not find directory '" + sourceDir + "' preceding wildcard character")
        End If
        sourceFile = sSourceFile.Substring(sSourceFile.LastIndexOf("\") + 1)
        Dim files() As System.IO.FileInfo = di.GetFiles(sourceFile)
        If files.Length = 0 Then
          lFile = VTERR_FileNotFound
          Throw New ApplicationException("No files found in directory '" + sourceDir + "' that match file search criteria '" + sourceFile + "'")
        End If
        For Each file In files
          ' With a wildcard target, matches are copied without checking whether they are
          ' compressed.
          If targetFiles Then
            sourceFile = file.Name
            ' As in VisFileCopy, a wildcard extension, as in "*.*", keeps the source name.
            If Not (targetFile.Contains("*") Or targetFile.Contains("?")) Then
              sourceFile = Path.GetFileNameWithoutExtension(sourceFile) + targetFile
            End If
            file.CopyTo(targetDir + sourceFile, True)
            lFile += 1
          Else
            ' This rebuilds the match's full path for the signature check and for expand.exe.
            Dim sSourceFullName As String = file.DirectoryName & "\" & file.Name
            ' Each match is opened once to read its signature before expand.exe or a copy runs.
            Dim isCompressed As Boolean = IsCompressedFile(sSourceFullName)
            If wasTargetDir Then
              Dim newFile As String = sTargetFile + file.Name
              If isCompressed Then
                ' A failed expand.exe run throws, and the general handler maps it to -1 unless a
                ' count is already stored.
                Expand(sSourceFullName, newFile)
              Else
                file.CopyTo(newFile, True)
              End If
            Else
              If isCompressed Then
                Expand(sSourceFullName, sTargetFile)
              Else
                file.CopyTo(sTargetFile, True)
              End If
            End If
            lFile += 1
          End If
        Next
      Else
        file = New System.IO.FileInfo(sSourceFile)
        If Not file.Exists Then
          lFile = VTERR_FileNotFound
          Throw New ApplicationException("Source file '" + sSourceFile + "' could not be found.")
        End If
        ' The signature is read from the source path before the target name is worked out.
        Dim isCompressed As Boolean = IsCompressedFile(sSourceFile)
        If wasTargetDir Then
          sTargetFile += file.Name
        ElseIf targetFiles Then
          sourceFile = file.Name
          If targetFile.Contains("*") Or targetFile.Contains("?") Then
            'We are dealing with the ? and * wildcards
            sTargetFile = targetDir + sourceFile
          Else
            sourceFile = Path.GetFileNameWithoutExtension(sourceFile)
            sTargetFile = targetDir + sourceFile + targetFile
          End If
        End If
        If isCompressed Then
          Expand(sSourceFile, sTargetFile)
        Else
          file.CopyTo(sTargetFile, True)
        End If
        lFile = 1
      End If
    Catch ex As System.IO.DirectoryNotFoundException
      lFile = VTERR_PathNotFound
      SalTrace.WriteLine("SalFile", "VisFileCopy", ex.Message, TraceLevel.Warning)
    Catch ex1 As System.UnauthorizedAccessException
      lFile = VTERR_AccessDenied
      SalTrace.WriteLine("SalFile", "VisFileCopy", ex1.Message, TraceLevel.Warning)
    Catch ex2 As System.IO.IOException
      lFile = VTERR_SharingViolation
      SalTrace.WriteLine("SalFile", "VisFileCopy", ex2.Message, TraceLevel.Warning)
    Catch ex3 As System.Exception
      ' As in VisFileCopy, preset codes and partial counts pass through, and other failures become
      ' -1.
      If lFile = VTERR_Ok Then
        lFile = -1
      End If
      SalTrace.WriteLine("SalFile", "VisFileCopy", ex3.Message, TraceLevel.Warning)
    End Try

    Return lFile

  End Function

  ''' <summary>
  ''' Starts the program directly, not through the shell, and blocks the calling thread with no
  ''' timeout until it exits. Any non-zero exit code raises an Exception for the caller to handle.
  ''' </summary>
  Private Shared Sub LoadAppAndWait(strAppName As String, args As String)
    Dim p As ProcessStartInfo = New ProcessStartInfo(strAppName)
    p.Arguments = args
    p.UseShellExecute = False
    p.WindowStyle = ProcessWindowStyle.Hidden

    Dim proc As Process = Process.Start(p)
    proc.WaitForExit()
    If Not proc.HasExited OrElse proc.ExitCode <> 0 Then
      Throw New Exception(strAppName & " failed")
    End If
  End Sub

  Private Shared Sub Expand(src As String, dst As String)
    ' Each path is wrapped in double quotes, written as doubled quotes in the literal, so a path
    ' containing spaces stays one argument, as in "C:\a b\x.cab" "D:\out\x.cab".
    LoadAppAndWait("expand.exe", """" & src & """ """ & dst & """")
  End Sub

  Private Shared Function IsCompressedFile(path As String) As Boolean
    ' expand.exe takes a cabinet (MSCF) or a file made by compress.exe (SZDD); both begin with
    ' their signature.
    Dim signature(3) As Byte
    ' Using closes the stream before expand.exe opens the same file. A failure to open throws to
    ' the caller, whose handlers map it to a code.
    Using stream As New FileStream(path, FileMode.Open, FileAccess.Read)
      stream.Read(signature, 0, 4)
    End Using
    ' A file shorter than four bytes leaves its unread positions as zero bytes, so it never
    ' matches either signature.
    Dim text As String = Encoding.ASCII.GetString(signature)
    Return text = "MSCF" OrElse text = "SZDD"
  End Function


#End Region


End Class
