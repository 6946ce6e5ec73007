Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32
Imports System.Configuration
Imports System.Diagnostics

Public Class StuffFinder

    ''' <summary>
    ''' GetReleaseTDDirectory makes this end with a backslash, or leaves it empty when neither
    ''' source gives a value.
    ''' </summary>
    Private m_TDReleaseDir As String = GetReleaseTDDirectory()

    ''' <summary>
    ''' Tries binsql116 inside the installation directory, then a binsql116 folder next to it,
    ''' before falling back to the release search. For 'C:\TD\', these are 'C:\TD\binsql116' and
    ''' 'C:\binsql116'.
    ''' </summary>
    Private Function GetDebugSqlbaseDirectory() As String
        If Not String.IsNullOrEmpty(m_TDReleaseDir) Then
            Dim strSQLBaseDir As String = "binsql116"
            Dim tdSqlbaseDir As String = String.Empty
            tdSqlbaseDir = MakePath(m_TDReleaseDir, strSQLBaseDir)

            If CheckSqlbase116Directory(tdSqlbaseDir) Then
                Return tdSqlbaseDir
            End If

            tdSqlbaseDir = MakePath(m_TDReleaseDir, "..\" & strSQLBaseDir)
            If CheckSqlbase116Directory(tdSqlbaseDir) Then
                Return tdSqlbaseDir
            End If
        End If

        Return GetReleaseSqlbaseDirectory()
    End Function

    ''' <summary>
    ''' Tries, in order: sqlbase beside the entry assembly, Sqlbase inside the installation
    ''' directory, Sqlbase in its parent, then the SQLBASE environment variable. Returns an empty
    ''' string when none passes the version check.
    ''' </summary>
    Private Function GetReleaseSqlbaseDirectory() As String
        Dim entryAssembly As Assembly = Assembly.GetEntryAssembly
        If Not entryAssembly Is Nothing Then
            Dim tdSqlbaseDir As String

            tdSqlbaseDir = MakePath(Path.GetDirectoryName(entryAssembly.Location), "sqlbase")

            If CheckSqlbase116Directory(tdSqlbaseDir) Then
                Return tdSqlbaseDir
            End If
        End If

        If Not String.IsNullOrEmpty(m_TDReleaseDir) Then
            If CheckSqlbase116Directory(MakePath(m_TDReleaseDir, "Sqlbase")) Then
                ' Plain concatenation gives the same path that MakePath built for the check,
                ' because m_TDReleaseDir ends with a backslash whenever it is non-empty.
                Return m_TDReleaseDir & "Sqlbase"
            Else
                ' Trailing backslashes are removed first so GetParent goes up exactly one level.
                ' For example, 'C:\TD\' becomes 'C:\TD', its parent is 'C:\', and the candidate is
                ' 'C:\Sqlbase'.
                Dim sqlbaseDirFromTDParent As String = Path.Combine(Directory.GetParent(m_TDReleaseDir.TrimEnd("\"c)).FullName, "Sqlbase")
                If CheckSqlbase116Directory(sqlbaseDirFromTDParent) Then
                    Return sqlbaseDirFromTDParent
                End If
            End If
        End If

        Dim sqlbaseDirEnv As String = Environment.GetEnvironmentVariable("SQLBASE")
        Dim sqlbaseEnvExists As Boolean = Not String.IsNullOrEmpty(sqlbaseDirEnv) AndAlso CheckSqlbase116Directory(sqlbaseDirEnv)
        If sqlbaseEnvExists Then
            Return sqlbaseDirEnv
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Accepts the file when its major version is above 11, or is 11 with a minor version of 6 or
    ''' more.
    ''' </summary>
    Private Function CheckSqlbase116Directory(ByVal dir As String) As Boolean
        Dim fileName As String = Path.Combine(dir, "sqlbapw.dll")
        If File.Exists(fileName) Then
            Dim info As FileVersionInfo = FileVersionInfo.GetVersionInfo(fileName)
            Return info.FileMajorPart > 11 OrElse (info.FileMajorPart = 11 AndAlso info.FileMinorPart >= 6)
        End If

        Return False
    End Function

    ''' <summary>
    ''' Follows the same joining rules as SqlIniParser.MakePath. Here it builds the binsql116 and
    ''' sqlbase candidates.
    ''' </summary>
    Private Function MakePath(ByVal root As String, ByVal branch As String) As String
        If 0 = root.CompareTo(String.Empty) Then
            Return String.Empty
        End If

        Dim result As String = root
        If branch.StartsWith("..\") Then
            If result.EndsWith("\") Then
                result = result.Substring(0, result.Length - 1)
            End If

            result = result.Substring(0, result.LastIndexOf("\"))
            result += branch.Substring("..".Length)
        Else
            If Not result.EndsWith("\") Then
                result += "\"
            End If
            result += branch
        End If

        Return result
    End Function

    ''' <summary>
    ''' A configured TDSqlIniFile is used only if that file exists. The registry IniFilePath
    ''' fallback is returned as stored, without checking that the file exists. An empty result means
    ''' neither source is set.
    ''' </summary>
    Public Function GetIniFilePath() As String
        Dim retVal As String = String.Empty
        Dim iniFilePath As String = ConfigurationManager.AppSettings("TDSqlIniFile")
        If Not String.IsNullOrEmpty(iniFilePath) AndAlso File.Exists(iniFilePath) Then
            retVal = iniFilePath
        Else
            Dim keyStr As String = "Software\\Elmerio\\SQLWindows 6.1\\Settings"
            Using subKey As RegistryKey = Registry.CurrentUser.OpenSubKey(keyStr)

                If Not subKey Is Nothing Then
                    Dim iniPath As Object = subKey.GetValue("IniFilePath")
                    If Not iniPath Is Nothing Then
                        retVal = iniPath.ToString()
                    End If
                End If
            End Using
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' The app setting is used only when its directory exists. A non-empty result is trimmed and
    ''' given a trailing backslash, so ' C:\TD ' becomes 'C:\TD\'. The Sqlbase concatenation in
    ''' GetReleaseSqlbaseDirectory depends on that trailing backslash.
    ''' </summary>
    Public Function GetReleaseTDDirectory() As String
        Dim retVal As String = String.Empty
        Dim tdInstallationDir As String = ConfigurationManager.AppSettings("TDInstallationDir")
        If (Not String.IsNullOrEmpty(tdInstallationDir) AndAlso Directory.Exists(tdInstallationDir)) Then

            retVal = tdInstallationDir
        Else
            Dim keyStr As String = "Software\\Elmerio\\SQLWindows 6.1\\"

            Using subKey As RegistryKey = Registry.CurrentUser.OpenSubKey(keyStr)

                If Not subKey Is Nothing Then
                    Dim workDir As Object = subKey.GetValue("WorkDir")
                    If Not workDir Is Nothing Then
                        retVal = workDir.ToString()
                    End If
                End If
            End Using
        End If

        If Not String.IsNullOrEmpty(retVal) Then
            retVal = retVal.Trim()
            If Not retVal.EndsWith("\") Then
                retVal += "\"
            End If
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Always uses the release search order; GetDebugSqlbaseDirectory is not used here.
    ''' </summary>
    Public Function GetSqlbaseDirectory() As String
        Dim retVal As String = String.Empty
        retVal = GetReleaseSqlbaseDirectory()
        Return retVal
    End Function
End Class
