' Builds the SqlBase client sections of a sql.ini in memory, in a SortedList keyed by upper-case
' section name. Each value is an ArrayList whose first entry is the bracketed header line.
' LoadSectionsFromOldIniFile fills the list from an existing file, and AddClientRuntimeDir adds a
' CLIENTRUNTIMEDIR line for the directory StuffFinder finds. Loading must come first: a section
' already in the list when the file is read is reported as a duplicate and replaced. Because
' SortedList orders by key, sections end up sorted by name rather than in file order.
Imports System.IO
Imports System.Windows.Forms

Public Class SqlIniParser
#If DevartProviders = "True" Then
    ''' <summary>
    ''' These names are treated as SqlBase client sections; IsSqlBaseSection matches them ignoring
    ''' case.
    ''' </summary>
    Private sectionNames() As String = {"Win32Client", "Win32Client.apipe", "Win32Client.dll", "Win32Client.ws32", "DbDefault"}
#Else
    Private sectionNames() As String = {"Win32Client", "Win32Client.apipe", "Win32Client.dll", "Win32Client.ws32", "DbDefault"}
#End If
    Dim m_TDReleaseDir As String = String.Empty
    Dim m_TDIniFilePath As String = String.Empty
    ''' <summary>
    ''' Returns True only when sqlbapw.dll in dir has file version 11.6 or later. For example, 11.5
    ''' fails while 11.6 and 12.0 pass; a missing file gives False.
    ''' </summary>
    Private Function CheckDirectory(ByVal dir As String) As Boolean
        Dim fileName As String = Path.Combine(dir, "sqlbapw.dll")
        If File.Exists(fileName) Then
            Dim info As FileVersionInfo = FileVersionInfo.GetVersionInfo(fileName)
            Return info.FileMajorPart > 11 OrElse (info.FileMajorPart = 11 AndAlso info.FileMinorPart >= 6)
        End If

        Return False

    End Function

    ''' <summary>
    ''' Joins root and branch with a single backslash, or, for a branch starting with ..\, replaces
    ''' the last folder of root. For example, 'C:\TD\' with '..\binsql116' goes to 'C:\TD', then
    ''' 'C:', then 'C:\binsql116', while 'C:\TD' with 'sqlbase' becomes 'C:\TD\sqlbase'. An empty
    ''' root gives an empty string.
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

    Private Function GetNewIniFileName() As String
        ' GetTempPath ends with a directory separator, so plain concatenation gives a valid file
        ' path.
        Return Path.GetTempPath() + "Sqlbase.net.ini"
    End Function

    ''' <summary>
    ''' When StuffFinder finds no qualifying SqlBase directory, no runtime line is written; instead
    ''' the remote-connection flag is copied from SalConnection.CanUseRemoteConnections.
    ''' </summary>
    Private Sub AddClientRuntimeDir(ByRef sections As SortedList)
        Dim stuffFinder As New StuffFinder()
        Dim sqlbaseDirectory As String = stuffFinder.GetSqlbaseDirectory()

        If sqlbaseDirectory = String.Empty Then
            SalConnection.UseRemoteConnections = SalConnection.CanUseRemoteConnections
        Else ' add the client runtime dir line to the [Win32Client] section
            Dim tdLine As String = "CLIENTRUNTIMEDIR=" + """" + sqlbaseDirectory + """"

            ' find the [Win32Client] section
            Dim arrList As ArrayList = Nothing
            ' The key is upper case to match the keys LoadSectionsFromOldIniFile uses. A missing
            ' section gets a new list that starts with its header line, like every other section
            ' list.
            If (sections.ContainsKey("WIN32CLIENT")) Then
                arrList = DirectCast(sections("WIN32CLIENT"), ArrayList)
            Else
                arrList = New ArrayList
                arrList.Add("[WIN32CLIENT]")
                sections.Add("WIN32CLIENT", arrList)
            End If

            arrList.Add(tdLine)
        End If
    End Sub

    Private Function IsSqlBaseSection(ByVal sectionName As String) As Boolean
        For Each section As String In sectionNames
            If String.Compare(sectionName, section, True) = 0 Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Empty lines and comments are dropped. In [Win32Client.dll], only lines naming SQLWS32 or
    ''' SQLAPIPE are kept. In [Win32Client], CLIENTRUNTIMEDIR lines are dropped so the line
    ''' AddClientRuntimeDir adds is the only one. All other lines are kept, and section names are
    ''' compared ignoring case.
    ''' </summary>
    Private Function ShouldAddLine(ByVal line As String, ByVal section As String) As Boolean
        Dim common As New SqlIniCommon

        If line = String.Empty Or common.IsComment(line) Then
            Return False
        End If

        If String.Compare("Win32Client.dll", section, True) = 0 Then
            If line.ToUpper().Contains("SQLWS32") Or line.ToUpper().Contains("SQLAPIPE") Then
                Return True
            Else
                Return False
            End If
        ElseIf String.Compare("Win32Client", section, True) = 0 And line.ToUpper().StartsWith("CLIENTRUNTIMEDIR") Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Each line is trimmed before it is tested. A recognized header starts a new list. An
    ''' unrecognized header stops collection until the next recognized one, and lines before any
    ''' header are skipped.
    ''' </summary>
    Private Sub LoadSectionsFromOldIniFile(ByVal oldIniFile As String, ByRef sections As SortedList)
        Dim sr As StreamReader = File.OpenText(oldIniFile)
        Dim sectionName As String = String.Empty
        Dim currentSection As New ArrayList
        Dim prevSection As ArrayList = Nothing
        Dim inSqlBaseSection As Boolean = False
        Dim common As New SqlIniCommon
        While sr.Peek >= 0 ' read file line by line
            Dim line As String = sr.ReadLine()
            line = line.Trim()
            If Not common.IsComment(line) AndAlso common.IsSection(line, sectionName) Then
                inSqlBaseSection = IsSqlBaseSection(sectionName)
                If inSqlBaseSection Then
                    Dim key As String = sectionName.ToUpper()
                    If sections.ContainsKey(key) Then
                        ' For a repeated recognized section, a dialog warns and the earlier list
                        ' is discarded, so the last occurrence in the file is the one kept.
                        MessageBox.Show("Warning -- duplicate sql.ini file section [" + sectionName + "].  Using the last (bottom) section encountered.  To prevent this warning, ensure that your sql.ini file contains no duplicate sections.", "Warning", MessageBoxButtons.OK, MessageBoxIcon.None)
                        sections.Remove(key)
                    End If

                    currentSection = New ArrayList
                    currentSection.Add("[" + sectionName + "]") ' put section name into the arraylist, it will be line for "from A to B section"
                    sections.Add(key, currentSection)
                End If ' if we are in SqlBaseSection
            Else ' now we deal with normal lines
                If inSqlBaseSection And sections.Count > 0 Then
                    Dim arrList As ArrayList = DirectCast(CType(sections.Values, IEnumerable).Cast(Of Object)().ElementAtOrDefault(sections.Count - 1), ArrayList)
                    prevSection = arrList
                    ' sectionName still holds the last matched header, because IsSection leaves it
                    ' unchanged for non-header lines.
                    If ShouldAddLine(line, sectionName) Then
                        currentSection.Add(line)
                    End If
                End If
            End If 'line is comment or section
        End While
        sr.Close()
    End Sub

End Class
