' Shared helpers on SalFile that work with DOS-style paths: they split a file spec into drive,
' directory, base name and extension, test whether a file, directory or wildcard pattern exists,
' locate a file by searching fixed folders and then PATH, and read or change file attributes.
' VisFileFind calls VisDosExist for each candidate folder it tries. The seek and date wrappers
' turn the Boolean results of SeekPosition and SetDateTime into numeric codes. Errors are caught
' and reported through SalTrace, and the caller gets an empty or failure value instead of an
' exception.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Security
Imports System.ArgumentException
Imports System.ArgumentNullException
Imports System.UnauthorizedAccessException
Imports System.NotSupportedException
Imports System.Security.SecurityException
Imports System.IO.DirectoryNotFoundException
Imports System.IO.FileNotFoundException
Imports System.IO.IOException
Imports System.IO.PathTooLongException

Partial Public Class SalFile

#Region "File Manipulation Functions"

  ''' <summary>
  ''' Fills the four ByRef parts by testing the spec against a series of shape checks, each based on
  ''' which of ':', '.' and '\' occur and in what order. The first branch that matches sets the
  ''' parts and returns True. The outputs are preset so that a spec matching no branch keeps the
  ''' whole input in sBase and returns False. Any exception clears all four parts and also gives
  ''' False.
  ''' </summary>
  Public Shared Function VisDosSplitPath(ByVal sFileSpec As String, ByRef sDrive As String, ByRef sDir As String, ByRef sBase As String, ByRef sExt As String) As [Boolean]
    sDrive = String.Empty
    sDir = String.Empty
    sBase = sFileSpec
    sExt = String.Empty
    Try
      Dim iEndOf3rdArg As Integer, iStack As Integer, temp As Integer
      Dim sDriveLabel As String, strTemp As String, aTempArray() As String, aDriveArray() As String
      Dim iPos As Integer, sBaseExt As String
      Dim sTempBase As String, iEndOf2ndArg As Integer, sTemp2 As String

      sTemp2 = String.Empty
      ' Empty input, a lone separator and a lone "." are handled first: "\" or "/" becomes the
      ' directory, and "." becomes the extension.
      If sFileSpec = String.Empty Then
        sDrive = String.Empty
        sDir = String.Empty
        sBase = String.Empty
        sExt = String.Empty
        Return True
      ElseIf sFileSpec = "\" Or sFileSpec = "/" Then
        sDrive = String.Empty
        sDir = sFileSpec
        sBase = String.Empty
        sExt = String.Empty
        Return True
      ElseIf sFileSpec = "." Then
        sDrive = String.Empty
        sDir = String.Empty
        sBase = String.Empty
        sExt = sFileSpec
        Return True
      End If

      ' No dot and no backslash: a one-letter part before ':' is a drive, so "C:file" gives drive
      ' "C:" and base "file". A longer prefix such as "ab:x" keeps the whole spec as the base.
      If InStr(sFileSpec, ".") = 0 And InStr(sFileSpec, "\") = 0 Then
        If InStr(sFileSpec, ":") > 0 Then
          aDriveArray = Split(sFileSpec, ":")
          If aDriveArray(0).Length = 1 And aDriveArray(0) Like "[A-Za-z]" Then
            sDrive = aDriveArray(0) & ":"
            sBase = aDriveArray(1)
            sDir = String.Empty
            sExt = String.Empty
          ElseIf aDriveArray(0).Length > 1 Then
            sBase = sFileSpec
            sDrive = String.Empty
            sDir = String.Empty
            sExt = String.Empty
          End If
          Return True
        End If
      End If

      ' A name with no drive or folder takes its extension from the text after the last dot. For
      ' "a.b.txt", Split gives three parts, so sExt is ".txt" and sBase is the remaining "a.b".
      ' ".txt" gives an empty base, and "name." gives base "name" with extension ".".
      If InStr(sFileSpec, ":") = 0 And InStr(sFileSpec, "\") = 0 Then
        If InStr(sFileSpec, ".") > 0 Then
          aTempArray = Split(sFileSpec, ".", -1, Microsoft.VisualBasic.CompareMethod.Binary)
          iStack = aTempArray.GetUpperBound(0)
          If iStack = 1 Then
            If aTempArray(0) = String.Empty And aTempArray(1) <> String.Empty Then
              sBase = String.Empty
              sExt = "." & aTempArray(1)
            ElseIf aTempArray(0) <> String.Empty And aTempArray(1) = String.Empty Then
              sBase = aTempArray(0)
              sExt = "."
            ElseIf aTempArray(0) <> String.Empty And aTempArray(1) <> String.Empty Then
              sBase = aTempArray(0)
              sExt = "." & aTempArray(1)
            End If
          ElseIf iStack > 1 Then
            sExt = "." & aTempArray(iStack)
            sBase = Left(sFileSpec, sFileSpec.Length - sExt.Length)
          End If
          Return True
        End If
      End If

      ' A folder path without a dot or drive: a trailing '\' makes the whole spec the directory.
      ' Otherwise the text after the last '\' is the base, so "dir\sub\file" gives dir "dir\sub\"
      ' and base "file".
      If InStr(sFileSpec, ":") = 0 And InStr(sFileSpec, ".") = 0 Then
        If InStr(sFileSpec, "\") > 0 Then
          If Right(sFileSpec, 1) = "\" Then
            sDir = sFileSpec
            sBase = String.Empty
            sDrive = String.Empty
            sExt = String.Empty
          Else
            iPos = InStrRev(sFileSpec, "\")
            sBase = Right(sFileSpec, sFileSpec.Length - iPos)
            sDir = Left(sFileSpec, iPos)
            sDrive = String.Empty
            sExt = String.Empty
          End If
          Return True
        End If
      End If

      ' Colon before the first dot: only a spec that starts with a letter followed by ':' is split
      ' here. Anything else jumps to the backslash check below.
      iEndOf2ndArg = InStr(sFileSpec, ":")
      iEndOf3rdArg = InStr(sFileSpec, ".")
      If iEndOf2ndArg > 0 And iEndOf3rdArg > 0 And iEndOf2ndArg < iEndOf3rdArg Then
        sDriveLabel = Left(sFileSpec, 1)
        strTemp = Mid(sFileSpec, 2, 1)
        If (sDriveLabel Like "[A-Za-z]") And (strTemp = ":") Then
          sDrive = sDriveLabel & ":"
          ' The drive is removed before the rest is split, so for "C:\dir\f.txt" sBaseExt is
          ' "\dir\f.txt", giving extension ".txt", base "f" and dir "\dir\" without the drive. The
          ' position of the last '\' found in sTempBase is also valid in sBaseExt, because both
          ' share the same prefix.
          sBaseExt = Mid(sFileSpec, 3)
          aTempArray = Split(sBaseExt, ".", -1, Microsoft.VisualBasic.CompareMethod.Binary)
          iStack = aTempArray.GetUpperBound(0)
          sExt = "." & aTempArray(iStack)
          If InStr(sBaseExt, "\") = 0 Then
            sBase = Left(sBaseExt, sBaseExt.Length - sExt.Length)
            sDir = String.Empty
          ElseIf InStr(sBaseExt, "\") > 0 Then
            sTempBase = Left(sBaseExt, sBaseExt.Length - sExt.Length)
            iPos = InStrRev(sTempBase, "\")
            sBase = Right(sTempBase, sTempBase.Length - iPos)
            sDir = Left(sBaseExt, iPos)
          End If
        Else
          GoTo SplitPathAtBackslash
        End If
        Return True
      End If
SplitPathAtBackslash:
      ' Backslash before the first dot: the extension comes from the last dot, the base lies
      ' between the last '\' and that extension, and the directory runs up to and including the
      ' last '\'. For "dir\a.b.c" this gives dir "dir\", base "a.b" and extension ".c".
      iEndOf3rdArg = InStr(sFileSpec, ".")
      temp = InStr(sFileSpec, "\")
      If temp > 0 And iEndOf3rdArg > 0 And temp < iEndOf3rdArg Then
        If InStr(sFileSpec, ":") = 0 Then
          aTempArray = Split(sFileSpec, ".", -1, Microsoft.VisualBasic.CompareMethod.Binary)
          iStack = aTempArray.GetUpperBound(0)
          sExt = "." & aTempArray(iStack)
          sTempBase = Left(sFileSpec, sFileSpec.Length - sExt.Length)
          iPos = InStrRev(sFileSpec, "\")
          sBase = Right(sTempBase, sTempBase.Length - iPos)
          sDir = Left(sFileSpec, iPos)
          iEndOf2ndArg = InStr(sFileSpec, ":")
        ElseIf iEndOf2ndArg > 0 And iEndOf2ndArg < temp And temp < iEndOf3rdArg Then
          sDriveLabel = Left(sFileSpec, 1)
          strTemp = Mid(sFileSpec, 2, 1)
          If (sDriveLabel Like "[A-Za-z]") And (strTemp = ":") Then
            sDrive = sDriveLabel & ":"
          End If
        End If
        Return True
      End If

      ' Drive, then a folder path without any dot: after the "X:" prefix, the rest is split at its
      ' last '\' as in the folder-only case. So "C:\dir\file" gives drive "C:", dir "\dir\" and
      ' base "file". A spec whose first two characters are not a letter and ':' goes to the False
      ' result.
      iEndOf2ndArg = InStr(sFileSpec, ":")
      temp = InStr(sFileSpec, "\")
      If temp > 0 And iEndOf2ndArg > 0 And iEndOf2ndArg < temp Then
        If InStr(sFileSpec, ".") = 0 Then
          sDriveLabel = Left(sFileSpec, 1)
          strTemp = Mid(sFileSpec, 2, 1)
          If (sDriveLabel Like "[A-Za-z]") And (strTemp = ":") Then
            sDrive = sDriveLabel & ":"
          Else
            GoTo SplitPathAtlastField
          End If
          sTemp2 = Mid(sFileSpec, 3)
          sExt = String.Empty
          If Right(sTemp2, 1) = "\" Then
            sDir = sTemp2
            sBase = String.Empty
          ElseIf Right(sTemp2, 1) <> "\" Then
            iPos = InStrRev(sTemp2, "\")
            sBase = Right(sTemp2, sTemp2.Length - iPos)
            sDir = Left(sTemp2, iPos)
          End If
          iEndOf3rdArg = InStr(sTemp2, ".")
        ElseIf iEndOf3rdArg > 0 And iEndOf2ndArg < temp And temp < iEndOf3rdArg Then
          sTempBase = Left(sTemp2, sTemp2.Length - sExt.Length)
          iPos = InStrRev(sTempBase, "\")
          sBase = Right(sTempBase, sTempBase.Length - iPos)
          sDir = Replace(sTemp2, sBase & sExt, String.Empty, 1, -1, Microsoft.VisualBasic.CompareMethod.Binary)
        End If
        Return True
      End If
' Reached when no shape above matched, or through the jump from the drive test. The preset parts,
' with the whole spec in sBase, are left as they are.
SplitPathAtlastField:
      Return False
    Catch ex As Exception
      SalTrace.WriteLine("SalFile", "VisDosSplitPath", "Exception occured.", System.Diagnostics.TraceLevel.Warning)
      sDrive = String.Empty
      sDir = String.Empty
      sBase = String.Empty
      sExt = String.Empty
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Returns True when the spec names an existing file or directory, or when a spec containing '*'
  ''' or '?' matches at least one file. Each listed exception is traced and gives False.
  ''' </summary>
  Public Shared Function VisDosExist(ByVal strFileSpec As String) As [Boolean]
    Try
      Dim dir As DirectoryInfo
      Dim directoryName As String, fi As FileInfo
      Dim wildCardPattern As String, filesStats() As FileInfo

      If strFileSpec = String.Empty Then
        VisDosExist = False
      ElseIf strFileSpec <> String.Empty Then
        ' The wildcards are replaced by 'x' only so that FileInfo can derive the folder part. The
        ' original file-name part, wildcards included, is then passed to GetFiles as the pattern.
        ' For "C:\data\*.txt" the folder is "C:\data" and the pattern is "*.txt". GetFiles lists
        ' only files, so a directory that matches the pattern does not count.
        If InStr(strFileSpec, "*") > 0 Or InStr(strFileSpec, "?") > 0 Then
          Dim sTemp As String
          sTemp = Replace(strFileSpec, "*", "x")
          sTemp = Replace(sTemp, "?", "x")
          fi = New FileInfo(sTemp)
          directoryName = fi.DirectoryName
          wildCardPattern = Path.GetFileName(strFileSpec)
          dir = New DirectoryInfo(directoryName)
          filesStats = dir.GetFiles(wildCardPattern)
          If filesStats.GetLength(0) = 0 Then
            Return False
          Else
            Return True
          End If
        Else
          ' Without wildcards, the spec is tried first as a file and then as a directory.
          Dim rslt As New System.IO.FileInfo(strFileSpec)
          If rslt.Exists Then
            Return True
          Else
            Dim rslt2 As New System.IO.DirectoryInfo(strFileSpec)
            If rslt2.Exists Then
              Return True
            Else
              Return False
            End If
          End If
        End If
      ElseIf Environment.CurrentDirectory <> String.Empty Then
        Return True
      End If

    Catch se As System.Security.SecurityException
      SalTrace.WriteLine("SalFile", "VisDosExist", "The caller does not have the required permission.", System.Diagnostics.TraceLevel.Warning)
      VisDosExist = False
    Catch uae As System.UnauthorizedAccessException
      SalTrace.WriteLine("SalFile", "VisDosExist", "Access to the path " & strFileSpec & " is denied.", System.Diagnostics.TraceLevel.Warning)
      VisDosExist = False
    Catch pte As System.IO.PathTooLongException
      SalTrace.WriteLine("SalFile", "VisDosExist", "The specified path, file name, or both are too long. After full qualification, each must contain fewer than 256 characters.", System.Diagnostics.TraceLevel.Warning)
      VisDosExist = False
    Catch ane As ArgumentNullException
      SalTrace.WriteLine("SalFile", "VisDosExist", "FileName is a null reference.", System.Diagnostics.TraceLevel.Warning)
      VisDosExist = False
    Catch ae As ArgumentException
      SalTrace.WriteLine("SalFile", "VisDosExist", "Illegal characters in path.", System.Diagnostics.TraceLevel.Warning)
      VisDosExist = False
    Catch fnfe As System.IO.FileNotFoundException
      SalTrace.WriteLine("SalFile", "VisDosExist", "File not found.", System.Diagnostics.TraceLevel.Warning)
      VisDosExist = False
    Catch ioe As System.IO.IOException
      SalTrace.WriteLine("SalFile", "VisDosExist", "", System.Diagnostics.TraceLevel.Warning)
      VisDosExist = False
    Catch nse As System.NotSupportedException
      SalTrace.WriteLine("SalFile", "VisDosExist", "Not Supported Exception occured.", System.Diagnostics.TraceLevel.Warning)
      VisDosExist = False
    End Try
  End Function

  ''' <summary>
  ''' Returns the named variable's value, or an empty string when the variable is not set or the
  ''' lookup throws.
  ''' </summary>
  Public Shared Function VisDosGetEnvString(ByVal sKeyName As String) As String
    Dim envResult As String
    Try
      envResult = Environment.GetEnvironmentVariable(sKeyName)
      If Not (envResult Is Nothing) Then
        Return envResult
      Else
        Return String.Empty
      End If
    Catch ane As ArgumentNullException
      SalTrace.WriteLine("SalFile", "VisDosGetEnvString", "Variable is a null reference.", System.Diagnostics.TraceLevel.Warning)
      Return String.Empty
    Catch se As System.Security.SecurityException
      SalTrace.WriteLine("SalFile", "VisDosGetEnvString", "The caller does not have EnvironmentPermission with Read access.", System.Diagnostics.TraceLevel.Warning)
      Return String.Empty
    End Try
  End Function

  ''' <summary>
  ''' Delegates the move to SeekPosition. When that reports success, returns the open file's current
  ''' position from Loc; a failed seek gives -1.
  ''' </summary>
  Public Shared Function VisFileSeek(ByVal intFileNumber As Integer, ByVal lngBytes As Long, ByVal initialPosition As Long) As Long
    If SeekPosition(intFileNumber, lngBytes, initialPosition) Then
      Return Microsoft.VisualBasic.Loc(intFileNumber)
    Else
      Return -1
    End If
  End Function

  ''' <summary>
  ''' Maps the Boolean result of SetDateTime to 1 for success and -1 for failure.
  ''' </summary>
  Public Shared Function VisFileSetDateTime(ByVal strFileName As String, ByVal dtDateTime As SalDate) As Long
    If SetDateTime(strFileName, dtDateTime) Then
      Return 1
    Else
      Return -1
    End If
  End Function

  ''' <summary>
  ''' Resolves a name to a usable path. An existing file or directory given directly is returned in
  ''' a resolved form. Otherwise the bare file name is tried, in order, in the current directory,
  ''' the system directory, the system directory with "\SYSTEM32" removed, and each PATH entry. The
  ''' first hit wins, and no hit gives an empty string.
  ''' </summary>
  Public Shared Function VisFileFind(ByVal sFullFileName As String) As String
    Dim sPathTemp As String

    Try

      Dim fi As New FileInfo(sFullFileName)
      Dim sFileName As String = fi.Name
      Dim dir As New DirectoryInfo(sFullFileName)
      ' sTempPath always equals the input, because it is cut back out of sWholeName. A spec that
      ' already contains its own folder is returned as given. A relative name whose file sits in
      ' the current directory gets that folder as a prefix, so "a.txt" in "C:\work" gives
      ' "C:\work\a.txt". Any other spec is returned unchanged.
      If fi.Exists AndAlso (dir.Parent Is Nothing OrElse (dir.Parent IsNot Nothing AndAlso dir.Parent.Exists)) Then
        Dim sDirName As String = fi.DirectoryName & "\"
        Dim sWholeName As String = sDirName & sFullFileName
        Dim sTempPath As String = Right(sWholeName, sWholeName.Length - sDirName.Length)
        If InStr(sTempPath, sDirName) > 0 Then
          Return sFullFileName
        ElseIf fi.DirectoryName = Environment.CurrentDirectory Then
          Return sWholeName
        Else
          Return sTempPath
        End If
      ElseIf dir.Exists And sFullFileName.ToUpper & "\" <> dir.Root.Name.ToUpper Then
        Return sFullFileName
      ElseIf dir.Exists And sFullFileName.ToUpper & "\" = dir.Root.Name.ToUpper Then
        Return Environment.CurrentDirectory
      Else
        'otherwise, search for file in environment directory and in path
        sPathTemp = Environment.CurrentDirectory
        If VisDosExist(sPathTemp & "\" & sFileName) = True Then
          Return sPathTemp & "\" & sFileName
        Else
          'search the installation directory
          sPathTemp = Environment.SystemDirectory
          If VisDosExist(sPathTemp & "\" & sFileName) = True Then
            Return sPathTemp & "\" & sFileName
          Else
            'check one level up; e.g., backend\bin\system32 -> backend\bin because of
            'the Sal runtime
            sPathTemp = Environment.SystemDirectory
            ' Replace runs on the upper-cased path, so this candidate folder is upper case:
            ' "C:\Windows\System32" becomes "C:\WINDOWS".
            sPathTemp = Replace(sPathTemp.ToUpper, "\SYSTEM32", String.Empty)
            If VisDosExist(sPathTemp & "\" & sFileName) = True Then
              Return sPathTemp & "\" & sFileName
            Else
              'if not in the installation directory then search the PATH
              Dim asPathNames() As String, N As Integer
              ' PATH entries are tried in their listed order, each joined to the bare file name
              ' with a '\'.
              asPathNames = Split(Environment.GetEnvironmentVariable("PATH"), ";")
              For N = 0 To asPathNames.GetUpperBound(0)
                If VisDosExist(asPathNames(N) & "\" & sFileName) = True Then
                  Return asPathNames(N) & "\" & sFileName
                End If
              Next
              'if not found then return empty string
              Return String.Empty
            End If
          End If
        End If
      End If

    Catch se As System.Security.SecurityException
      SalTrace.WriteLine("SalFile", "VisFileFind", "The caller does not have the required permission.", System.Diagnostics.TraceLevel.Warning)
      Return String.Empty
    Catch ane As ArgumentNullException
      SalTrace.WriteLine("SalFile", "VisFileFind", "SearchPattern is a null reference.", System.Diagnostics.TraceLevel.Warning)
      Return String.Empty
    Catch ae As ArgumentException
      SalTrace.WriteLine("SalFile", "VisFileFind", "Illegal characters in path.", System.Diagnostics.TraceLevel.Warning)
      Return String.Empty
    Catch dne As DirectoryNotFoundException
      SalTrace.WriteLine("SalFile", "VisFileFind", "The directory does not exist.", System.Diagnostics.TraceLevel.Warning)
      Return String.Empty
    Catch ioe As IOException
      SalTrace.WriteLine("SalFile", "VisFileFind", "An I/O error occurs.", System.Diagnostics.TraceLevel.Warning)
      Return String.Empty
    Catch nse As NotSupportedException
      SalTrace.WriteLine("SalFile", "VisFileFind", "The given path's format is not supported.", System.Diagnostics.TraceLevel.Warning)
      Return String.Empty
    End Try
  End Function

  ''' <summary>
  ''' Turns the given attribute bits on or off for one existing file or directory, or for every file
  ''' matching a '*' pattern. Returns how many entries were processed, and a path that matches
  ''' nothing gives 0. Only '*' marks a pattern, so a spec with just '?' goes to the plain existence
  ''' check.
  ''' </summary>
  Public Shared Function VisFileSetAttribute(ByVal sPath As String, ByVal bitsToSet As Long, ByVal onOrOff As Boolean) As Long
    Try
      Dim attrs As Long, asFile() As String, sFile As String
      asFile = Nothing
      If sPath.IndexOf("*") <> -1 Then
        If sPath.IndexOf("\") <> -1 Then
          ' The path is cut at the last "\": "C:\data\*.txt" gives folder "C:\data\" and pattern
          ' "*.txt". A pattern without any "\" leaves asFile as Nothing and returns 0.
          sFile = sPath.Substring(sPath.LastIndexOf("\") + 1)
          sPath = sPath.Substring(0, sPath.LastIndexOf("\") + 1)
          asFile = Directory.GetFiles(sPath, sFile)
        End If
      Else
        If File.Exists(sPath) OrElse Directory.Exists(sPath) Then
          ReDim asFile(0)
          asFile(0) = sPath
        End If
      End If
      Dim N As Integer
      If Not asFile Is Nothing Then
        For N = 0 To asFile.GetUpperBound(0)
          ' The current attributes are read first so that bits outside bitsToSet are kept. With
          ' attrs 1 and bitsToSet 2, setting gives 3; with attrs 3, clearing gives 1.
          attrs = File.GetAttributes(asFile(N))
          If onOrOff Then
            File.SetAttributes(asFile(N), attrs Or bitsToSet)
          Else
            File.SetAttributes(asFile(N), attrs And Not bitsToSet)
          End If
        Next
        ' The count covers every matched entry, including those whose bits were already in the
        ' requested state.
        Return asFile.Length
      Else
        Return 0
      End If
    Catch e As Exception
      SalTrace.WriteLine("SalFile", "VisFileSetAttribute", e.Message, System.Diagnostics.TraceLevel.Error)
    End Try
  End Function

  ''' <summary>
  ''' Returns the file's attribute flags as a number, or VTERR_FileNotFound when no file exists at
  ''' the path. A directory path also gives VTERR_FileNotFound, because only File.Exists is checked.
  ''' </summary>
  Public Shared Function VisFileGetAttribute(ByVal sFile As String) As Long
    Try
      If File.Exists(sFile) Then
        Return File.GetAttributes(sFile)
      Else
        Return VTERR_FileNotFound
      End If
    Catch e As Exception
      SalTrace.WriteLine("SalFile", "VisFileGetAttribute", e.Message, System.Diagnostics.TraceLevel.Error)
    End Try
  End Function

#End Region

End Class
