' Gives the runtime's Vis* file, directory, drive and profile helpers their .NET implementations,
' built on System.IO, the environment and the Windows registry. The enumeration methods share one
' pattern: a spec holding "*" or "?" is split at its last backslash into a folder and a pattern,
' and the matching names are written from index 0 into a caller-supplied array, with the match
' count returned. VisDosEnumDirInfo and VisDosEnumFileInfo first fill the name array this way,
' then rebuild each full path from the spec's folder part to read sizes, creation times and
' attributes into parallel arrays. Most methods catch every exception, trace it through SalTrace,
' and return -1, False or an empty string rather than throwing.
Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports Elmerio.TD.Runtime.NumberDate

Partial Public Class SalFile

    ''' <summary>
    ''' Checks run in a fixed order and the first match wins, so a hidden ".exe" is reported as
    ''' FILETYPE_Program, not FILETYPE_System. Any exception is traced and turned into -1.
    ''' </summary>
    Public Shared Function VisFileGetType(ByVal sFile As String) As Long
        Try

            Dim fInfo As New FileInfo(sFile)

            ' A missing path with no extension may still be a folder: "C:\data" that exists as a
            ' directory gives FILETYPE_Other, and otherwise VTERR_PathNotFound. A missing path
            ' that has an extension, including a folder named "a.b", gives VTERR_FileNotFound.
            If Not fInfo.Exists Then
                If fInfo.Extension = String.Empty Then
                    'test if directory only
                    Dim dInfo As New DirectoryInfo(sFile)
                    If dInfo.Exists Then
                        Return FILETYPE_Other
                    Else
                        Return VTERR_PathNotFound
                    End If
                Else
                    Return VTERR_FileNotFound
                End If
            Else
                ' Lower-cased so that ".EXE" and ".exe" match the literals below and the registry
                ' lookup.
                Dim fileType As String = fInfo.Extension.ToLower()

                If fileType = String.Empty OrElse Not fileType.StartsWith(".") Then
                    Return FILETYPE_Other
                End If

                If fileType = ".exe" OrElse fileType = ".bat" OrElse fileType = ".com" OrElse fileType = ".pif" Then
                    Return FILETYPE_Program
                End If

                ' Only extensions not already recognised as programs reach the registry lookup.
                If IsAssociatedWithAProgram(fileType) Then
                    Return FILETYPE_Document
                End If

                If (fInfo.Attributes And FileAttributes.System) = FileAttributes.System OrElse (fInfo.Attributes And FileAttributes.Hidden) = FileAttributes.Hidden Then
                    Return FILETYPE_System
                End If

                Return FILETYPE_Other

            End If

        Catch e As Exception
            SalTrace.WriteLine("SalFile", "VisFileGetType", e.Message, TraceLevel.[Error])
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' Follows the registry chain HKCR\.ext, then its default value as a class name, then
    ''' HKCR\class\shell, then an "open" subkey in any letter case, then "command". The result is
    ''' True when that command line contains ".exe". For example, ".txt" mapping to a class whose
    ''' open command is C:\Tools\viewer.exe "%1" gives True.
    ''' </summary>
    Private Shared Function IsAssociatedWithAProgram(ByVal ext As String) As Boolean

        Dim isAssociated As Boolean = False

        Try

            Dim regClassesRoot As RegistryKey = Registry.ClassesRoot
            Dim regFileType As RegistryKey = regClassesRoot.OpenSubKey(ext)

            If regFileType IsNot Nothing Then

                ' If the extension key has no default value, GetValue returns Nothing and ToString
                ' throws. The Catch below then logs a warning, and the method returns False.
                Dim fileAssociation As String = regFileType.GetValue(String.Empty, Nothing, RegistryValueOptions.DoNotExpandEnvironmentNames).ToString()
                regFileType = regClassesRoot.OpenSubKey(fileAssociation)

                If regFileType IsNot Nothing Then

                    regFileType = regFileType.OpenSubKey("shell", False)

                    If regFileType IsNot Nothing Then

                        Dim strings As String() = regFileType.GetSubKeyNames()

                        For Each s As String In strings

                            ' Only the "open" verb counts. Other shell verbs such as "edit" or
                            ' "print" are ignored even when they name an executable.
                            If s.ToLower() = "open" Then

                                Dim regFileCommand As RegistryKey = regFileType.OpenSubKey(s)

                                If regFileCommand IsNot Nothing Then
                                    regFileCommand = regFileCommand.OpenSubKey("command")

                                    If regFileCommand IsNot Nothing Then

                                        Dim commandLine As String = regFileCommand.GetValue(String.Empty, String.Empty, RegistryValueOptions.DoNotExpandEnvironmentNames).ToString()

                                        If commandLine IsNot Nothing AndAlso commandLine <> String.Empty Then
                                            If commandLine.ToLower().Contains(".exe") Then
                                                isAssociated = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        Catch e As Exception
            ' Registry access failures are logged as warnings and leave the result False, so
            ' VisFileGetType falls through to its attribute checks.
            SalTrace.WriteLine("SalFile", "IsAssociatedWithAProgram", e.Message, TraceLevel.Warning)
        End Try

        Return isAssociated

    End Function
    ''' <summary>
    ''' Returns the number of names written, or 0 when nothing matches. A zero nAttributes means
    ''' "any attributes, but skip hidden and system entries". A nonzero mask keeps only entries that
    ''' have every requested bit set.
    ''' </summary>
    Public Shared Function VisDosEnumFiles(ByVal sFile As String, ByVal nAttributes As Long, ByVal saFiles As StringArray) As Long
        Try

            Dim i As Integer = -1
            Dim dInfo As DirectoryInfo
            Dim info As FileInfo
            Dim infos As FileInfo()
            Dim dir As String
            Dim file As String

            saFiles.Clear()

            If (sFile.Contains("*") OrElse sFile.Contains("?")) Then

                ' "C:\data\*.txt" splits into dir "C:\data\" and pattern "*.txt". Without a
                ' backslash, dir is empty and the whole spec becomes the pattern.
                dir = sFile.Substring(0, sFile.LastIndexOf("\") + 1)
                file = sFile.Substring(sFile.LastIndexOf("\") + 1)

                dInfo = New DirectoryInfo(dir)
                infos = dInfo.GetFiles(file)

                For Each info In infos

                    If nAttributes = 0 Then
                        If (info.Attributes And FileAttributes.Hidden) <> 0 OrElse (info.Attributes And FileAttributes.System) <> 0 Then Continue For
                    End If

                    ' All requested bits must be present. With nAttributes = ReadOnly (1), a file
                    ' with ReadOnly and Archive (0x21) passes because 0x21 And 1 = 1, while an
                    ' Archive-only file (0x20) fails.
                    If (info.Attributes And nAttributes) = nAttributes Then
                        i += 1
                        ' The array is grown one slot at a time, just before index i is written.
                        If saFiles.Length <= i Then
                            saFiles.SetUpperBound(1, i)
                        End If
                        saFiles(i) = info.Name
                    End If

                Next
            Else
                ' Without a wildcard, the spec names one file. The result is then 1 if its
                ' attributes pass the same filter, and 0 otherwise.
                info = New FileInfo(sFile)

                ' Hidden or system files are excluded here only when no attribute mask was given,
                ' matching the rule in the wildcard loop.
                If nAttributes = 0 AndAlso ((info.Attributes And FileAttributes.Hidden) <> 0 OrElse (info.Attributes And FileAttributes.System) <> 0) Then
                    Return 0
                End If

                If (info.Attributes And nAttributes) = nAttributes Then
                    i = 0
                    If saFiles.Length = i Then
                        saFiles.SetUpperBound(1, i)
                    End If
                    saFiles(i) = info.Name
                End If

            End If

            Return i + 1

        Catch e As FileNotFoundException
            SalTrace.WriteLine("SalFile", "VisDosEnumFiles", e.Message, TraceLevel.Warning)
            Return VTERR_FileNotFound
        Catch e As Exception
            SalTrace.WriteLine("SalFile", "VisDosEnumFiles", e.Message, TraceLevel.Warning)
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' Same filtering and counting as the StringArray overload, writing into a SalArray(Of String).
    ''' VisDosEnumDirInfo and VisDosEnumFileInfo depend on this array type.
    ''' </summary>
    Public Shared Function VisDosEnumFiles(ByVal sFile As String, ByVal nAttributes As Long, ByVal saFiles As SalArray(Of String)) As Long
        Try

            Dim i As Integer = -1
            Dim dInfo As DirectoryInfo
            Dim info As FileInfo
            Dim infos As FileInfo()
            Dim dir As String
            Dim file As String

            saFiles.Clear()

            If (sFile.Contains("*") OrElse sFile.Contains("?")) Then

                dir = sFile.Substring(0, sFile.LastIndexOf("\") + 1)
                file = sFile.Substring(sFile.LastIndexOf("\") + 1)

                dInfo = New DirectoryInfo(dir)
                infos = dInfo.GetFiles(file)

                For Each info In infos

                    If nAttributes = 0 Then
                        If (info.Attributes And FileAttributes.Hidden) <> 0 OrElse (info.Attributes And FileAttributes.System) <> 0 Then Continue For
                    End If

                    If (info.Attributes And nAttributes) = nAttributes Then
                        i += 1
                        If saFiles.Length <= i Then
                            saFiles.SetUpperBound(1, i)
                        End If
                        saFiles(i) = info.Name
                    End If

                Next
            Else
                info = New FileInfo(sFile)

                If nAttributes = 0 AndAlso ((info.Attributes And FileAttributes.Hidden) <> 0 OrElse (info.Attributes And FileAttributes.System) <> 0) Then
                    Return 0
                End If

                If (info.Attributes And nAttributes) = nAttributes Then
                    i = 0
                    If saFiles.Length = i Then
                        saFiles.SetUpperBound(1, i)
                    End If
                    saFiles(i) = info.Name
                End If

            End If

            Return i + 1

        Catch e As FileNotFoundException
            SalTrace.WriteLine("SalFile", "VisDosEnumFiles", e.Message, TraceLevel.Warning)
            Return VTERR_FileNotFound
        Catch e As Exception
            SalTrace.WriteLine("SalFile", "VisDosEnumFiles", e.Message, TraceLevel.Warning)
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' Variant without the hidden/system exclusion. A zero nAttributes passes every entry, because
    ''' x And 0 = 0 always holds. VisDosEnumFileInfo relies on this so that its listing includes
    ''' hidden and system files.
    ''' </summary>
    Private Shared Function VisDosEnumAllFiles(ByVal sFile As String, ByVal nAttributes As Long, ByVal saFiles As SalArray(Of String)) As Long
        Try

            Dim i As Integer = -1
            Dim dInfo As DirectoryInfo
            Dim info As FileInfo
            Dim infos As FileInfo()
            Dim dir As String
            Dim file As String

            saFiles.Clear()

            If (sFile.Contains("*") OrElse sFile.Contains("?")) Then

                dir = sFile.Substring(0, sFile.LastIndexOf("\") + 1)
                file = sFile.Substring(sFile.LastIndexOf("\") + 1)

                dInfo = New DirectoryInfo(dir)
                infos = dInfo.GetFiles(file)

                For Each info In infos

                    If (info.Attributes And nAttributes) = nAttributes Then
                        i += 1
                        If saFiles.Length <= i Then
                            saFiles.SetUpperBound(1, i)
                        End If
                        saFiles(i) = info.Name
                    End If

                Next
            Else
                info = New FileInfo(sFile)

                If (info.Attributes And nAttributes) = nAttributes Then
                    i = 0
                    If saFiles.Length = i Then
                        saFiles.SetUpperBound(1, i)
                    End If
                    saFiles(i) = info.Name
                End If

            End If

            Return i + 1

        Catch e As FileNotFoundException
            SalTrace.WriteLine("SalFile", "VisDosEnumFiles", e.Message, TraceLevel.Warning)
            Return VTERR_FileNotFound
        Catch e As Exception
            SalTrace.WriteLine("SalFile", "VisDosEnumFiles", e.Message, TraceLevel.Warning)
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' With a wildcard, the pattern after the last backslash selects subfolders: "C:\data\a*" lists
    ''' those of "C:\data\" whose names begin with "a". Without a wildcard, the last segment of the
    ''' spec is returned as the only name, with a count of 1.
    ''' </summary>
    Public Shared Function VisDosEnumDirs(ByVal sDirSpec As String, ByVal saDir As StringArray) As Long
        Try

            Dim i As Integer = -1
            Dim info As DirectoryInfo
            Dim infos As DirectoryInfo()
            Dim dInfo As DirectoryInfo
            Dim dir As String

            saDir.Clear()

            If (sDirSpec.Contains("*") OrElse sDirSpec.Contains("?")) Then

                ' dir keeps its trailing backslash, so the substring after dir.Length is exactly
                ' the pattern. "C:\data\a*" gives dir "C:\data\" and pattern "a*".
                dir = sDirSpec.Substring(0, sDirSpec.LastIndexOf("\") + 1)

                dInfo = New DirectoryInfo(dir)
                infos = dInfo.GetDirectories(sDirSpec.Substring(dir.Length))

                For Each info In infos
                    i += 1
                    If saDir.Length <= i Then
                        saDir.SetUpperBound(1, i)
                    End If
                    saDir(i) = info.Name
                Next
            Else
                ' No existence check is made here: the last path segment is returned even if no
                ' such folder exists.
                info = New DirectoryInfo(sDirSpec)
                i = 0
                If saDir.Length = i Then
                    saDir.SetUpperBound(1, i)
                End If
                saDir(i) = info.Name
            End If

            Return i + 1

        Catch e As FileNotFoundException
            SalTrace.WriteLine("SalFile", "VisDosEnumDirs", e.Message, TraceLevel.Warning)
            Return VTERR_FileNotFound
        Catch e As Exception
            SalTrace.WriteLine("SalFile", "VisDosEnumDirs", e.Message, TraceLevel.Warning)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Fills the array with the drive names, such as "C:\", and returns their count.
    ''' </summary>
    Public Shared Function VisDosEnumDrives(ByVal drives As SalArray(Of String)) As Long
        ' Environment.GetLogicalDrives returns root names such as "C:\". The array is cleared
        ' first, so its count equals the number of drives.
        Dim logicalDrives() As String = Environment.GetLogicalDrives()
        drives.Clear()
        For Each d As String In logicalDrives
            drives.Add(d)
        Next
        Return drives.Count
    End Function

    ''' <summary>
    ''' Fills saDir through the SalArray overload of VisDosEnumDirs, then uses the same index i for
    ''' the parallel times and attributes arrays. A failed enumeration returning -1 skips the loop
    ''' and is passed back unchanged.
    ''' </summary>
    Public Shared Function VisDosEnumDirInfo(ByVal sDirSpec As String, ByVal saDir As SalArray(Of String), ByVal times As SalArray(Of SalDate), ByVal attributes As SalNumericArray(Of SalDecimal)) As Long
        Try

            Dim count As Long = VisDosEnumDirs(sDirSpec, saDir)
            ' This is the same folder prefix VisDosEnumDirs used. Combining it with each returned
            ' name rebuilds the full path, e.g. "C:\data\" + "archive".
            Dim dir As String = sDirSpec.Substring(0, sDirSpec.LastIndexOf("\") + 1)

            For i As Integer = 0 To CInt(count) - 1

                Dim dInfo As New DirectoryInfo(Path.Combine(dir, saDir(i)))

                times(i) = New SalDate(dInfo.CreationTime)
                ' The FileAttributes flags are stored as their integer value, e.g.
                ' Directory|Hidden gives 18.
                attributes(i) = New SalDecimal(CInt(dInfo.Attributes))
            Next

            Return count

        Catch e As Exception
            SalTrace.WriteLine("SalFile", "VisDosEnumDirInfo", e.Message, TraceLevel.Warning)
            Return -1
        End Try

    End Function
    Public Shared Function VisDosEnumNetConnections(ByVal sDirSpec As SalArray(Of String), ByVal saDir As SalArray(Of String)) As Long
        Try

            Return 0

        Catch e As Exception
            SalTrace.WriteLine("SalFile", "VisDosEnumDirs", e.Message, TraceLevel.Warning)
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' Entries are written from index 0 in PATH order. Empty entries, such as the one after a
    ''' trailing ";", are kept and counted. If the variable is not set, GetEnvironmentVariable
    ''' returns Nothing, and the failed Split is caught and returns -1.
    ''' </summary>
    Public Shared Function VisDosEnumPath(ByVal saDir As SalArray(Of String)) As Long
        Try

            'get each part of the path
            Dim parts() As String = Environment.GetEnvironmentVariable("Path").Split(";"c)

            For i = 0 To parts.Length - 1
                saDir(i) = parts(i)
            Next

            Return parts.Length

        Catch e As Exception
            SalTrace.WriteLine("SalFile", "VisDosEnumDirs", e.Message, TraceLevel.Warning)
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' True only for an existing folder with at least one subfolder. A folder that holds only files
    ''' gives False, as does any access error.
    ''' </summary>
    Public Shared Function VisDosIsParent(ByVal sDirSpec As String) As Boolean
        Try

            Dim dInfo As New DirectoryInfo(sDirSpec)

            If dInfo.Exists AndAlso dInfo.GetDirectories().Length <> 0 Then
                Return True
            Else
                Return False
            End If

        Catch e As Exception
            SalTrace.WriteLine("SalFile", "VisDosIsParent", e.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function
    Public Shared Function VisDosGetCurDir(ByVal drive As String) As String
        Try

            Return Environment.CurrentDirectory

        Catch e As Exception
            SalTrace.WriteLine("SalFile", "VisDosGetCurDir", e.Message, TraceLevel.Warning)
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' DriveInfo accepts a letter such as "C" or a root such as "C:\". An invalid drive or
    ''' unreadable label gives an empty string.
    ''' </summary>
    Public Shared Function VisDosGetVolumeLabel(ByVal drive As String) As String
        Try

            Dim info As New DriveInfo(drive)
            Return info.VolumeLabel

        Catch e As Exception
            SalTrace.WriteLine("SalFile", "VisDosGetCurDir", e.Message, TraceLevel.Warning)
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Returns 0 once the label is set, or -1 on any failure such as an invalid drive or
    ''' insufficient rights.
    ''' </summary>
    Public Shared Function VisDosSetVolumeLabel(ByVal drive As String, ByVal label As String) As Long
        Try

            Dim info As New DriveInfo(drive)
            info.VolumeLabel = label
            Return 0

        Catch e As Exception
            SalTrace.WriteLine("SalFile", "VisDosGetCurDir", e.Message, TraceLevel.Warning)
            Return -1
        End Try
    End Function

    Public Shared Function VisDosMakePath(ByVal drive As String, ByVal dir As String, ByVal name As String, ByVal ext As String) As String
        Return VisDosMakeFullPath(drive, dir, name, ext)
    End Function
    ''' <summary>
    ''' Joins the four parts, adding a backslash after dir and a dot before ext only when missing.
    ''' "C:", "\data", "report", "txt" gives "C:\data\report.txt". An empty ext yields a trailing
    ''' dot, as in "report.". There is no Try block, so a Nothing dir or ext throws to the caller.
    ''' </summary>
    Public Shared Function VisDosMakeFullPath(ByVal drive As String, ByVal dir As String, ByVal name As String, ByVal ext As String) As String
        Dim buffer As New StringBuilder
        buffer.Append(drive).Append(dir)
        If Not dir.EndsWith("\") Then
            buffer.Append("\")
        End If
        buffer.Append(name)
        If Not ext.StartsWith(".") Then
            buffer.Append(".")
        End If
        buffer.Append(ext)
        Return buffer.ToString()
    End Function

    Public Shared Function VisDosNetConnect(ByVal drive As String, ByVal user As String, ByVal password As String) As Long
        'no implementation
        Return -1
    End Function
    Public Shared Function VisDosNetDisconnect(ByVal drive As String, ByVal force As Boolean) As Long
        'no implementation
        Return -1
    End Function
    Public Shared Function VisDosGetNetName(ByVal drive As String) As String
        Try

            Return drive

        Catch e As Exception
            SalTrace.WriteLine("SalFile", "VisDosGetNetName", e.Message, TraceLevel.Warning)
            Return String.Empty
        End Try

    End Function

    Public Shared Function VisDosGetVersion() As SalDecimal
        ' Encodes the runtime (CLR) version as major + minor/100: version 4.0 gives 4, and minor 5
        ' gives 4.05.
        Dim version As Decimal = New Decimal(Environment.Version.Major) + (New Decimal(Environment.Version.Minor) / 100)
        Return New SalDecimal(version)
    End Function
    Public Shared Function VisDosGetDriveType(ByVal drive As String) As Long
        Try

            Dim info As New DriveInfo(drive)

            ' Each .NET DriveType value is translated to the matching DRIVE_ constant. An unlisted
            ' value falls through as its raw enum number.
            Select Case info.DriveType
                Case DriveType.CDRom
                    Return DRIVE_CDROM
                Case DriveType.Fixed
                    Return DRIVE_FIXED
                Case DriveType.Network
                    Return DRIVE_REMOTE
                Case DriveType.NoRootDirectory
                    Return DRIVE_NO_ROOT_DIR
                Case DriveType.Ram
                    Return DRIVE_RAMDISK
                Case DriveType.Removable
                    Return DRIVE_REMOVABLE
                Case DriveType.Unknown
                    Return DRIVE_UNKNOWN
                Case Else
                    Return info.DriveType
            End Select

        Catch e As Exception
            SalTrace.WriteLine("SalFile", "VisDosGetCurDir", e.Message, TraceLevel.Warning)
            Return -1
        End Try

    End Function
    Public Shared Function VisDosGetFlags() As Long
        'no implementation
        Return -1
    End Function
    Public Shared Function VisDosSetFlags(ByVal flag As Long, ByVal byvalvalue As Boolean) As Long
        'no implementation
        Return -1
    End Function
    ''' <summary>
    ''' Uses VisDosEnumAllFiles, so a zero nattr lists hidden and system files too, unlike
    ''' VisDosEnumFiles. The sizes, times and attributes arrays are filled at the same indices as
    ''' names.
    ''' </summary>
    Public Shared Function VisDosEnumFileInfo(ByVal sDirSpec As String, ByVal nattr As Long, ByVal names As SalArray(Of String), ByVal sizes As SalNumericArray(Of SalDecimal), ByVal times As SalArray(Of SalDate), ByVal attributes As SalNumericArray(Of SalDecimal)) As Long
        Try

            Dim count As Long = VisDosEnumAllFiles(sDirSpec, nattr, names)
            Dim dir As String = sDirSpec.Substring(0, sDirSpec.LastIndexOf("\") + 1)
            Dim file As String
            Dim fInfo As FileInfo

            For i As Integer = 0 To CInt(count) - 1

                file = names(i)
                ' Plain concatenation works because dir is either empty or ends in a backslash.
                fInfo = New FileInfo(dir & file)

                ' Length is the file size in bytes. The time recorded is the creation time, not
                ' the last write time.
                sizes(i) = New SalDecimal(fInfo.Length)
                times(i) = New SalDate(fInfo.CreationTime)
                attributes(i) = New SalDecimal(CInt(fInfo.Attributes))
            Next

            Return count

        Catch e As Exception
            SalTrace.WriteLine("SalFile", "VisDosEnumDirInfo", e.Message, TraceLevel.Warning)
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' SalArray(Of String) twin of the StringArray VisDosEnumDirs above, with the same wildcard
    ''' split and counting. VisDosEnumDirInfo calls this overload.
    ''' </summary>
    Public Shared Function VisDosEnumDirs(ByVal sDirSpec As String, ByVal saDir As SalArray(Of String)) As Long
        Try

            Dim i As Integer = -1
            Dim info As DirectoryInfo
            Dim infos As DirectoryInfo()
            Dim dInfo As DirectoryInfo
            Dim dir As String

            saDir.Clear()

            If (sDirSpec.Contains("*") OrElse sDirSpec.Contains("?")) Then

                dir = sDirSpec.Substring(0, sDirSpec.LastIndexOf("\") + 1)

                dInfo = New DirectoryInfo(dir)
                infos = dInfo.GetDirectories(sDirSpec.Substring(dir.Length))

                For Each info In infos
                    i += 1
                    If saDir.Length <= i Then
                        saDir.SetUpperBound(1, i)
                    End If
                    saDir(i) = info.Name
                Next
            Else
                info = New DirectoryInfo(sDirSpec)
                i = 0
                If saDir.Length = i Then
                    saDir.SetUpperBound(1, i)
                End If
                saDir(i) = info.Name
            End If

            Return i + 1

        Catch e As FileNotFoundException
            SalTrace.WriteLine("SalFile", "VisDosEnumDirs", e.Message, TraceLevel.Warning)
            Return VTERR_FileNotFound
        Catch e As Exception
            SalTrace.WriteLine("SalFile", "VisDosEnumDirs", e.Message, TraceLevel.Warning)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Deletes one entry, or a whole section's entries, from an INI-style file by copying kept
    ''' lines into a buffer and rewriting the file. It returns True whether or not a match was
    ''' found. It returns False when the file cannot be located or an exception occurs, since a
    ''' Function left without Return yields its default value.
    ''' </summary>
    Public Shared Function VisProfileDelete(ByVal sFileName As String, ByVal sSection As String, ByVal sEntry As String) As Boolean
        Dim fFileReader As TextReader = Nothing
        Dim fFileWriter As TextWriter = Nothing

        Try
            'find the file
            Dim fi As New FileInfo(sFileName)
            If Not fi.Exists Then
                ' A name that does not exist as given is resolved through VisFileFind before
                ' giving up.
                sFileName = VisFileFind(sFileName)
                fi = New FileInfo(sFileName)
                If Not fi.Exists Then
                    Return False
                End If
            End If

            'determine the deletion protocol
            If sSection = String.Empty Then Return True

            Dim haveAdequateSection, isSectionOnly, success As Boolean
            Dim fileBuffer As String = String.Empty
            Dim line As String

            ' An empty entry name switches to section mode: the matching header and every
            ' non-blank, non-comment line inside that section are dropped.
            isSectionOnly = (sEntry = String.Empty)

            Dim entryFound As Boolean = False
            'sections and entries are compared the same way as in the other Profile functions
            sSection = sSection.Trim().ToUpper()
            sEntry = sEntry.Trim().ToUpper()
            'Read the file one line at a time.
            fFileReader = New StreamReader(sFileName)
            ' success freezes matching once the work is done, either after the entry is found or
            ' when the next header follows the target section. From then on every line is copied
            ' unchanged.
            Do While fFileReader.Peek() <> -1
                line = fFileReader.ReadLine()

                'cleanup line
                line = line.Trim()

                ' Comment lines and blank lines are never marked for deletion, so they survive
                ' even inside a deleted section.
                If Not success Then
                    If line <> String.Empty Then
                        If line.StartsWith(";") Then
                            ' skip 
                        ElseIf line.StartsWith("[") Then

                            ' Reaching another header after the target section ends the search.
                            ' That header is kept because entryFound is still False for it.
                            If haveAdequateSection Then 'we are leaving the section we want, exit the loop
                                success = True
                            Else 'ok, cleanup line...
                                Dim workLine As String = line

                                workLine = workLine.Replace("[", "").Replace("]", "").Trim()

                                'is this is the right section ?
                                If workLine.ToUpper() = sSection Then
                                    haveAdequateSection = True

                                    'If we have found the section and are only testing for the section then
                                    'we need to mark that we have found and successfully deleted what we are
                                    'after
                                    If isSectionOnly Then
                                        entryFound = True
                                    End If
                                End If

                            End If
                        Else
                            If haveAdequateSection Then
                                If isSectionOnly Then

                                    entryFound = True

                                Else
                                    ' Splitting with a limit of 2 keeps values that contain "="
                                    ' intact. Deleting "key" from section "App" drops "Key=a=b",
                                    ' because only "KEY" is compared.
                                    Dim sNameValue() As String = line.Split("=".ToCharArray, 2)
                                    If sNameValue(0).Trim.ToUpper = sEntry Then
                                        ' we have found the entry
                                        entryFound = True
                                        success = True
                                    End If

                                End If
                            End If

                        End If
                    End If
                End If

                'lines that are not deleted are written back
                If Not entryFound Then
                    ' Every kept line is written back trimmed and ended with CRLF, so indentation
                    ' and original line endings are not preserved.
                    fileBuffer &= line & ControlChars.CrLf
                Else
                    ' entryFound marks only the current line. Resetting it lets later lines in
                    ' section mode be tested one by one.
                    entryFound = False
                End If
            Loop
            fFileReader.Close()


            'write it back
            fFileWriter = New StreamWriter(sFileName)
            fFileWriter.Write(fileBuffer)
            fFileWriter.Close()

            Return True

        Catch ex As Exception
            ' Either stream may still be open when an exception occurs, so both are closed before
            ' the failure is traced.
            If Not fFileReader Is Nothing Then
                fFileReader.Close()
            End If
            If Not fFileWriter Is Nothing Then
                fFileWriter.Close()
            End If
            SalTrace.WriteLine("SalFile", "VisProfileDelete", ex.Message, TraceLevel.[Error])
        End Try

    End Function


End Class
