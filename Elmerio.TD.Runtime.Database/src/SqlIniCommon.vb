' Helpers for reading sql.ini: they recognize section headers and comment lines and choose which
' sql.ini file to use. The overload without arguments gets its fallback path from
' StuffFinder.GetIniFilePath and passes it to the other overload.
Imports System.Text.RegularExpressions
#If DevartProviders = "False" Then
Imports Microsoft.Win32
#End If
Imports System.IO
Imports System.Reflection

Friend Class SqlIniCommon
    ''' <summary>
    ''' The pattern is not anchored, so brackets anywhere in the line count. For example, '[
    ''' Win32Client ]' gives 'Win32Client', while '[My Section]' fails because the name may not
    ''' contain whitespace. sectionName is left unchanged when there is no match.
    ''' </summary>
    Public Function IsSection(ByVal line As String, ByRef sectionName As String) As Boolean
        Dim regex As New Regex("\[\s*(\S+)\s*\]")
        Dim match As Match = regex.Match(line)
        If match.Success Then
            sectionName = match.Groups(1).Value
            Return True
        Else
            Return False
        End If
    End Function

    Public Function GetExistingIniFilename() As String
        ' find existing ini file
        Dim stuffFinder As New StuffFinder()
        Return GetExistingIniFilename(stuffFinder.GetIniFilePath())
    End Function

    ''' <summary>
    ''' Looks first for sql.ini beside the entry assembly, then for sql.ini in each PATH directory
    ''' whose path does not contain SYBASE in any letter case. After that it returns tdIniFilePath
    ''' without checking that it exists, or an empty string if that is empty too.
    ''' </summary>
    Public Function GetExistingIniFilename(ByVal tdIniFilePath As String) As String
        Dim entryAssembly As Assembly = Assembly.GetEntryAssembly
        If Not entryAssembly Is Nothing Then
            Dim path1 As String = Path.Combine(Path.GetDirectoryName(entryAssembly.Location), "sql.ini")
            If File.Exists(path1) Then
                Return path1
            End If
        End If

        Dim pathVar As String = Environment.GetEnvironmentVariable("PATH")
        Dim paths() As String = pathVar.Split(New Char() {";"c})

        For Each pathEntry As String In paths
            If Not pathEntry.ToUpper.Contains("SYBASE") Then
                Dim fullPath As String = Path.Combine(pathEntry, "sql.ini")
                If File.Exists(fullPath) Then
                    Return fullPath
                End If
            End If
        Next

        If Not String.IsNullOrEmpty(tdIniFilePath) Then
            Return tdIniFilePath
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Only a semicolon in the first character counts, so callers must trim the line first.
    ''' </summary>
    Public Function IsComment(ByVal line As String) As Boolean

        Return line.StartsWith(";")
    End Function
End Class
