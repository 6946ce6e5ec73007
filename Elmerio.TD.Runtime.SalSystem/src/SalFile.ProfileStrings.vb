Option Strict Off
Option Explicit On

Imports Elmerio.TD.Runtime.sql
Imports Elmerio.Windows.Persistence
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.Collection

Partial Public Class SalFile

    ''' <FullName>GetProfileString</FullName>
    ''' <summary>Retrieves from the specified section in an initialization file, the string associated with a name. </summary>
    ''' <param name="strSection">The section name in the initialization file.</param> 
    ''' <param name="strEntryToBeFound">The name of the name for which to return the corresponding string. </param>
    ''' <param name="strDefault">Specifies a default string if name cannot be found in the initialization file. </param>
    ''' <param name="strRetValue">Points to the buffer that receives the contents of name.</param>
    ''' <param name="strFileName">Specifies the file name. </param>
    ''' <returns>Returns the number of bytes copied into <i>strRetValue</i>.</returns>
    Public Shared Function GetProfileString(ByVal strSection As String, ByVal strEntryToBeFound As String, ByVal strDefault As String, ByRef strRetValue As String, ByVal strFileName As String) As Long
        Dim TheKey As Microsoft.Win32.RegistryKey
        Dim strPath As String

        ' An empty entry name returns 0 and leaves strRetValue unchanged.
        If strEntryToBeFound = String.Empty Then
            Return 0L
        End If

        ' A default made only of white space becomes "", so a miss then returns length 0.
        StripIfOnlyWhiteSpace(strDefault)

        ' The registry is used when no file name is given or when registry mode is on.
        If strFileName = String.Empty OrElse m_bUseRegistry Then
            'See if you're reading from an ini file or from the registry
            'Use the registry
            Try
                If m_bUseRegistry Then
                    strPath = "Software" 'first level of key hierarchy
                    If m_strCompanyName <> String.Empty Then
                        strPath = strPath & "\" & m_strCompanyName
                    End If

                    If strFileName <> String.Empty Then
                        strPath = strPath & "\" & strFileName 'second level
                    End If

                    ' Example: company "X", file "app.ini" and section "Main" give
                    ' "Software\X\app.ini\Main" under HKEY_CURRENT_USER. An empty company or
                    ' file name drops that level.
                    strPath = strPath & "\" & strSection 'third level
                Else
                    ' Outside registry mode this branch runs only with an empty file name, so
                    ' the section is opened directly under HKEY_CURRENT_USER.
                    strPath = strSection
                End If

                ' This is set before the key is opened so that a missing key or value leaves
                ' the default in place.
                strRetValue = strDefault
                ' The key is opened read-only. OpenSubKey returns Nothing for a missing key
                ' rather than throwing.
                TheKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strPath, False)

                If Not TheKey Is Nothing Then
                    'If requested key exists, get its value or default if it doesn't exist
                    Try
                        ' GetValue returns strDefault when the value name is missing. If CStr
                        ' cannot convert the stored value, the default set above is kept.
                        strRetValue = CStr(TheKey.GetValue(strEntryToBeFound, strDefault))
                    Catch e As Exception
                        'We will just return the default file value 
                    End Try
                    'ONLY Close if the key was opened, not created
                    TheKey.Close()
                End If

                ' The count is in characters, not bytes. It equals the default's length when
                ' the key or value is missing; only the handlers below return 0.
                Return strRetValue.Length
            Catch se As Security.SecurityException
                'The user does not have permissions to read from the key
                SalTrace.WriteLine("SalFile", "GetProfileString", "The user does not have RegistryPermission.SetInclude(read, currentKey) access.", TraceLevel.Warning)
                ' Every handler sets strRetValue to the default and returns 0, so a 0 result
                ' can mean an error or an empty value.
                strRetValue = strDefault
                Return 0L
            Catch appe As ArgumentNullException
                SalTrace.WriteLine("SalFile", "GetProfileString", "<name> is null.", TraceLevel.Warning)
                strRetValue = strDefault
                Return 0L
            Catch ae As ArgumentException
                SalTrace.WriteLine("SalFile", "GetProfileString", "The RegistryKey being manipulated does not exist OR the length of the specified subkey is longer than the maximum length allowed (255 characters).", TraceLevel.Warning)
                strRetValue = strDefault
                Return 0L
            Catch ioe As IO.IOException
                SalTrace.WriteLine("SalFile", "GetProfileString", "The RegistryKey being manipulated is closed (closed keys cannot be accessed).", TraceLevel.Warning)
                strRetValue = strDefault
                Return 0L
            End Try
        Else
            'Use an ini file
            Try
                Dim blnSectionFound As Boolean = False

                'Look in the windows 'windir' folder if no path was given
                If strFileName.IndexOf("\") = -1 Then
                    ' A name without a backslash is taken from the Windows folder, so
                    ' "app.ini" becomes "%windir%\app.ini". Any name containing a backslash is
                    ' opened as given.
                    strFileName = Environment.GetEnvironmentVariable("windir") & "\" & strFileName
                End If
                ' A missing directory raises DirectoryNotFoundException, which is an
                ' IOException, so it is handled below like other I/O errors and the default is
                ' returned.
                Dim TR As IO.TextReader = New IO.StreamReader(strFileName)
                Dim strCurrentLine As String

                ' Names are compared without regard to case by upper-casing both sides. The
                ' file itself is not changed.
                strSection = strSection.Trim.ToUpper
                strEntryToBeFound = strEntryToBeFound.Trim.ToUpper

                strRetValue = strDefault
                Do While TR.Peek <> -1
                    strCurrentLine = TR.ReadLine

                    'eliminate leading and trailing white spaces                        
                    strCurrentLine = strCurrentLine.Trim

                    'Skip empty lines
                    If Not strCurrentLine = String.Empty Then
                        'Skip comments
                        If strCurrentLine.Substring(0, 1) = ";" Then
                            'this is a comment
                        ElseIf strCurrentLine.Substring(0, 1) = "[" Then
                            'we found a section
                            If blnSectionFound Then
                                'we found the next section w/o the entry we were after
                                Exit Do
                            End If
                            ' All brackets are removed and the rest is trimmed, so "[ Main ]"
                            ' matches section "main".
                            strCurrentLine = strCurrentLine.Replace("[", "")
                            strCurrentLine = strCurrentLine.Replace("]", "")
                            strCurrentLine = strCurrentLine.Trim
                            If strCurrentLine.ToUpper = strSection Then
                                'this is the section we were looking for
                                blnSectionFound = True
                            End If
                        Else
                            ' Lines before the wanted section are ignored. The first matching
                            ' entry wins, and the search stops at the next section header.
                            If blnSectionFound Then
                                'Split the line into Keys and Values
                                Dim Keyvalue As String() = strCurrentLine.Split("=".ToCharArray(), 2)
                                If Keyvalue(0).Trim.ToUpper = strEntryToBeFound Then
                                    'We found the entry we were looking for, Return its value
                                    strRetValue = Keyvalue(1).Trim
                                    ' Quotes are removed only when the same kind encloses the
                                    ' whole value: "'x y'" becomes "x y", while "'x" is kept
                                    ' as it is.
                                    StripQuotes(strRetValue)
                                    Exit Do
                                End If
                            End If
                        End If
                    End If

                Loop
                TR.Close()
                ' Reaching the end of the file without the entry returns the default and its
                ' length.
                Return strRetValue.Length

            Catch fne As IO.FileNotFoundException 'no permissions will cause this exception too					
                'Exception returns a default value
                SalTrace.WriteLine("SalFile", "GetProfileString", "Could not find the following file:" & vbCrLf & strFileName, TraceLevel.Warning)
                strRetValue = strDefault
                Return 0L
            Catch ioe As IO.IOException
                'An I/O error occurs. 
                SalTrace.WriteLine("SalFile", "GetProfileString", ioe.Message, TraceLevel.Warning)
                strRetValue = strDefault
                Return 0L
            Catch oome As System.OutOfMemoryException
                'There is insufficient memory to allocate a buffer for the returned string.
                SalTrace.WriteLine("SalFile", "GetProfileString", "There is insufficient memory to allocate a buffer for the returned string.", TraceLevel.Warning)
                strRetValue = strDefault
                Return 0L
            Catch e As ArgumentOutOfRangeException
                SalTrace.WriteLine("SalFile", "GetProfileString", "The number of characters in the next line is larger than MaxValue " & "OR startIndex plus length indicates a position not within this instance " & "OR startIndex or length is less than zero.", TraceLevel.Warning)
                strRetValue = strDefault
                Return 0L
            End Try
        End If
    End Function

    ''' <remarks>changes byref parameter</remarks>
    Private Shared Sub StripQuotes(ByRef StringToStrip As String)
        If StringToStrip Is Nothing Then Exit Sub

        If (StringToStrip.StartsWith("'") AndAlso StringToStrip.EndsWith("'")) OrElse _
        (StringToStrip.StartsWith("""") AndAlso StringToStrip.EndsWith("""")) Then
            StringToStrip = StringToStrip.Remove(0, 1)
            StringToStrip = StringToStrip.Remove(StringToStrip.Length - 1, 1)
        End If
    End Sub

    ''' <remarks>chages by ref parameter</remarks>
    Private Shared Sub StripIfOnlyWhiteSpace(ByRef StringToStrip As String)
        Dim blnOnlyWhiteSpace As Boolean = True
        If StringToStrip Is Nothing Then Exit Sub

        For Each c As Char In StringToStrip
            If Not Char.IsWhiteSpace(c) Then
                blnOnlyWhiteSpace = False
                Exit For
            End If
        Next

        ' An empty string also counts as only white space. Nothing is returned unchanged.
        If blnOnlyWhiteSpace Then
            StringToStrip = ""
        End If
    End Sub
    ''' <FullName>GetProfileInt</FullName>
    ''' <summary>Retrieves the int value of the specified entry in the specified section of an initialization file.</summary>
    ''' <param name="strSection">The section name in the initialization file.</param> 
    ''' <param name="strEntryToBeFound">The name of the name for which to return the corresponding int. </param>
    ''' <param name="lngDefault">Specifies a default string if name cannot be found in the initialization file. </param>
    ''' <param name="strFileName">Specifies the file name. </param>
    ''' <returns>Returns the integer equivalent of the entry value or the default value if the entry does not exist or if errors occurred while getting the value.</returns>
    Public Overloads Shared Function GetProfileInt(ByVal strSection As String, ByVal strEntryToBeFound As String, ByVal lngDefault As Long, ByVal strFileName As String) As Long
        Dim TheKey As Microsoft.Win32.RegistryKey
        Dim strPath As String
        Dim Temp As Long

        ' Unlike GetProfileString, an empty section also returns the default.
        If strSection = String.Empty Or strEntryToBeFound = String.Empty Then
            Return lngDefault
        End If


        ' The key path follows the same rules as GetProfileString: Software, the company name,
        ' the file name, then the section in registry mode, otherwise the bare section.
        If strFileName = String.Empty OrElse m_bUseRegistry Then
            'See if you're reading from an ini file or from the registry
            'Use the registry
            Try
                If m_bUseRegistry Then
                    strPath = "Software" 'first level of key hierarchy
                    If m_strCompanyName <> String.Empty Then
                        strPath = strPath & "\" & m_strCompanyName
                    End If

                    If strFileName <> String.Empty Then
                        strPath = strPath & "\" & strFileName 'second level
                    End If

                    strPath = strPath & "\" & strSection 'third level
                Else
                    strPath = strSection
                End If


                TheKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strPath, False)

                If Not TheKey Is Nothing Then
                    'If requested key exists, get its value or default if it doesn't exist
                    Temp = 0
                    Try
                        ' GetValue returns lngDefault when the value name is missing. CLng
                        ' then converts a number stored either as text or as a DWORD.
                        Temp = CLng(TheKey.GetValue(strEntryToBeFound, lngDefault))
                    Catch e As Exception
                        'We will just return the default file value 
                    End Try
                    'ONLY Close if the key was opened, not created
                    TheKey.Close()
                    Return Temp
                End If

                ' A missing key gives the default.
                Return lngDefault

            Catch se As Security.SecurityException
                'The user does not have permissions to read from the key
                SalTrace.WriteLine("SalFile", "GetProfileInt", "The user does not have RegistryPermission.SetInclude(read, currentKey) access.", TraceLevel.Warning)

            Catch appe As ArgumentNullException
                SalTrace.WriteLine("SalFile", "GetProfileInt", "<name> is null.", TraceLevel.Warning)
            Catch ae As ArgumentException
                SalTrace.WriteLine("SalFile", "GetProfileInt", "The RegistryKey being manipulated does not exist OR the length of the specified subkey is longer than the maximum length allowed (255 characters).", TraceLevel.Warning)
            Catch ioe As IO.IOException
                SalTrace.WriteLine("SalFile", "GetProfileInt", "The RegistryKey being manipulated is closed (closed keys cannot be accessed).", TraceLevel.Warning)

            End Try
        Else
            'Use an ini file
            Try
                Dim strFilePath As String = strFileName

                Dim FI As New IO.FileInfo(strFilePath)
                ' If the name is not found as given, relative to the current directory, the
                ' PATH folders are tried in order and the first one holding the file is used.
                ' This method does not look in the Windows folder.
                If Not FI.Exists Then
                    'Search the system path if the file was not found
                    Dim aFiles() As String = Split(Environment.GetEnvironmentVariable("PATH"), ";")
                    For f As Integer = 0 To aFiles.GetUpperBound(0)
                        If (VisDosExist(aFiles(f) & "\" & strFileName)) Then
                            strFilePath = aFiles(f) & "\" & strFileName
                            Exit For
                        End If
                    Next
                End If

                ' If no folder held the file, opening the original name throws
                ' FileNotFoundException and the default is returned.
                Dim SR As IO.TextReader = New IO.StreamReader(strFilePath)
                Dim strCurrentLine As String
                Dim blnSectionFound As Boolean = False
                ' This stays the default when the section or entry is absent.
                Dim lngValueRet As Long = lngDefault

                strSection = strSection.Trim.ToUpper
                strEntryToBeFound = strEntryToBeFound.Trim.ToUpper
                Do While SR.Peek <> -1
                    strCurrentLine = SR.ReadLine

                    strCurrentLine = strCurrentLine.Trim


                    'Skip empty lines
                    If Not strCurrentLine = String.Empty Then
                        'Skip comments
                        If strCurrentLine.Substring(0, 1) = ";" Then
                            'This is a comment
                        ElseIf strCurrentLine.Substring(0, 1) = "[" Then
                            'We found a section
                            If blnSectionFound Then
                                'We found the next section w/o the entry we were after
                                Exit Do
                            End If
                            strCurrentLine = strCurrentLine.Replace("[", "")
                            strCurrentLine = strCurrentLine.Replace("]", "")
                            strCurrentLine = strCurrentLine.Trim
                            If strCurrentLine.ToUpper = strSection Then
                                'We have found the section we were looking for
                                blnSectionFound = True
                            End If
                        Else
                            If blnSectionFound Then
                                'Split the line into Keys and Values
                                Dim Keyvalue As String() = strCurrentLine.Split("=".ToCharArray(), 2)
                                If Keyvalue(0).Trim.ToUpper = strEntryToBeFound Then
                                    'We found the entry we were looking for, Return its value
                                    lngValueRet = CLng(Keyvalue(1).Trim)
                                    Exit Do
                                End If
                            End If
                        End If
                    End If

                Loop
                SR.Close()
                Return lngValueRet

            Catch fne As IO.FileNotFoundException 'no permissions
                'No error is generated
                SalTrace.WriteLine("SalFile", "GetProfileInt", "File Not Found Exception occurs.", TraceLevel.Warning)
                Return lngDefault

                'An I/O error occurs. 
            Catch ioe As IO.IOException
                SalTrace.WriteLine("SalFile", "GetProfileInt", "An I/O error occurs.", TraceLevel.Warning)
                Return lngDefault

            Catch oome As System.OutOfMemoryException
                SalTrace.WriteLine("SalFile", "GetProfileInt", "There is insufficient memory to allocate a buffer for the returned string.", TraceLevel.Warning)
                Return lngDefault

            Catch e As ArgumentOutOfRangeException
                SalTrace.WriteLine("SalFile", "GetProfileInt", "The number of characters in the next line is larger than MaxValue " & "OR startIndex plus length indicates a position not within this instance " & "OR startIndex or length is less than zero.", TraceLevel.Warning)
                Return lngDefault

            Catch ice As InvalidCastException
                SalTrace.WriteLine("SalFile", "GetProfileInt", "Invalid cast from String to Long", TraceLevel.Warning)
                Return lngDefault

            Catch ex As Exception
                ' Any other failure, such as a matching line with no "=", also ends with the
                ' default.
                SalTrace.WriteLine("SalFile", "GetProfileInt", "Unknown Exception occurred", TraceLevel.Warning)

                Return lngDefault
            End Try
        End If
    End Function

    ''' <FullName>SetRegistryString</FullName>
    ''' <summary>Set the value of the entry in the registry</summary>
    Public Shared Function SetRegistryString(ByVal strSection As String, ByVal strEntry As String, ByVal strNewValue As String) As Boolean
        'Check if maybe should have a test here to see if the specified entry
        'already has the specified value... because generally, you don't set
        'strings in the regisrty to their default values!
        Dim bSaveRegSetting As Boolean
        Dim strSaveRegCompName As String

        ' The current mode and company name are kept so they can be passed back to UseRegistry
        ' after the write.
        bSaveRegSetting = m_bUseRegistry
        strSaveRegCompName = m_strCompanyName

        UseRegistry(True, "elmerio")

        ' With an empty file name no file level is added to the key path.
        SetRegistryString = SetProfileString(strSection, strEntry, strNewValue, String.Empty)

        UseRegistry(bSaveRegSetting, strSaveRegCompName)
    End Function

    ''' <FullName>SetProfileString</FullName>
    ''' <summary>Adds values to the initialization file</summary>
    ''' <param name="strSection">The section name</param>
    ''' <param name="strEntry">The name </param>
    ''' <param name="strNewValue">Value to be inserted</param>
    ''' <param name="strFileName">File name</param>
    ''' <returns>Returns true if able to add data to INI file, else returns false.</returns>
    Public Shared Function SetProfileString(ByVal strSection As String, ByVal strEntry As String, ByVal strNewValue As String, ByVal strFileName As String) As Boolean
        Dim TheKey As Microsoft.Win32.RegistryKey
        Dim strPath As String

        ' An empty section or entry writes nothing and returns False.
        If strSection = String.Empty Or strEntry = String.Empty Then
            Return False
        End If

        If strFileName = String.Empty OrElse m_bUseRegistry Then
            'See if you're writing to an ini file or to the registry
            'Use the registry
            Try
                If m_bUseRegistry Then
                    strPath = "Software" 'first level of key hierarchy
                    If m_strCompanyName <> String.Empty Then
                        strPath = strPath & "\" & m_strCompanyName
                    End If

                    If strFileName <> String.Empty Then
                        strPath = strPath & "\" & strFileName 'second level
                    End If

                    strPath = strPath & "\" & strSection 'third level
                Else
                    strPath = strSection
                End If

                ' The key is opened writable. If it is missing, CreateSubKey creates it
                ' together with any missing parent keys.
                TheKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strPath, True)
                If TheKey Is Nothing Then
                    'It doesn't exist yet, so create it
                    TheKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(strPath)
                End If

                If Not TheKey Is Nothing Then
                    'The key may have been already created by another app
                    'If requested key exists, set its value
                    TheKey.SetValue(strEntry, strNewValue)
                    TheKey.Close()
                End If
                SetProfileString = True

            Catch se As Security.SecurityException
                'The user does not have permissions to access the key
                SalTrace.WriteLine("SalFile", "SetProfileString", "The user does not have RegistryPermission.SetInclude(create/open, currentKey) access.", TraceLevel.Warning)
                SetProfileString = False

            Catch appe As ArgumentNullException
                SalTrace.WriteLine("SalFile", "SetProfileString", "Either name or value are null.", TraceLevel.Warning)
                SetProfileString = False
            Catch ae As ArgumentException
                SalTrace.WriteLine("SalFile", "SetProfileString", "The length of the specified value is longer than the maximum length allowed (255 characters).", TraceLevel.Warning)
                SetProfileString = False
            Catch ioe As IO.IOException
                SalTrace.WriteLine("SalFile", "SetProfileString", "The RegistryKey being manipulated is closed (closed keys cannot be accessed).", TraceLevel.Warning)
                SetProfileString = False
            Catch UnAuth As System.UnauthorizedAccessException
                SalTrace.WriteLine("SalFile", "SetProfileString", "The RegistryKey being set is readonly, and cannot be written to (for example, it is a root-level node, or the key has not been opened with write-access).", TraceLevel.Warning)
                SetProfileString = False
            End Try
        Else
            'Use an ini file
            Dim FI As IO.FileInfo
            Try
                Dim SectionFound As Boolean = False
                Dim blnSectionFound As Boolean = False
                Dim TR As IO.TextReader
                Dim strCurrentVal As String = String.Empty
                Dim strBuild As String = String.Empty
                Dim strCurrentLine As String

                FI = New IO.FileInfo(strFileName)
                ' The empty file is created first so the reader below and GetProfileString can
                ' open it. An empty file then takes the append branch.
                If Not FI.Exists Then
                    'if the file doesn't exist create it
                    Dim FS As IO.FileStream = FI.Create
                    FS.Close()
                End If

                TR = New IO.StreamReader(strFileName)


                ' Upper-casing here also sets the spelling written to the file: new section
                ' headers and entry names come out in upper case.
                strSection = strSection.Trim.ToUpper
                strEntry = strEntry.Trim.ToUpper

                'at the end strCurrentVal will either be "entry not found" or the value of the entry
                GetProfileString(strSection, strEntry, "Entry not found", strCurrentVal, strFileName)

                ' "Entry not found" is the default passed to GetProfileString above, so this
                ' branch runs only when the entry was found in the section.
                If strCurrentVal <> "Entry not found" Then
                    'if we found the entry
                    'We need to scroll and modify that line 
                    While TR.Peek <> -1
                        strCurrentLine = TR.ReadLine
                        strCurrentLine = strCurrentLine.Trim
                        ' Once blnSectionFound is set, either the entry has been replaced or
                        ' the next section has begun. Every later line is copied without
                        ' change apart from trimming, and empty lines are copied as blank
                        ' lines.
                        If strCurrentLine = String.Empty OrElse blnSectionFound Then
                            'empty lines will be skipped
                            'Write everything out after the Key's Section is found
                            'And the key's value has been modified.  Nothing will change after here

                        ElseIf strCurrentLine.StartsWith(";") Then
                            'Skip comments
                            'All lines will be output since comments must come before the sections
                        ElseIf strCurrentLine.StartsWith("[") Then
                            'If the section was already found, and you reach this point
                            'you are now at the start of the next section.  Set Section Found
                            'to true so that nothing else is changed 
                            If SectionFound Then
                                blnSectionFound = True
                            Else
                                Dim strSectionName As String = strCurrentLine
                                strSectionName = strSectionName.Replace("[", "")
                                strSectionName = strSectionName.Replace("]", "")
                                strSectionName = strSectionName.Trim
                                If strSectionName.ToUpper = strSection Then
                                    'looking to see if this is the Key's section
                                    SectionFound = True
                                End If
                            End If
                        ElseIf SectionFound Then
                            'If this is the Key's section, split the current line into
                            'a Key and Value.  If this is the key's wanted value set
                            'the line to the new value
                            Dim KeyValue As String() = strCurrentLine.Split("=".ToCharArray(), 2)
                            If KeyValue(0).Trim.ToUpper = strEntry Then
                                ' The entry name was upper-cased above, so entry "Color" is
                                ' written back as "COLOR=red". The new value is written as
                                ' given, without quotes.
                                strCurrentLine = strEntry & "=" & strNewValue
                                blnSectionFound = True
                            End If
                        End If
                        ' Every line is written back trimmed and ended with CRLF, so
                        ' indentation and other line endings in the file are not kept.
                        strBuild += strCurrentLine & vbCrLf
                    End While
                    TR.Close()

                    ' The rebuilt text replaces the whole file.
                    Dim TW As IO.TextWriter = New IO.StreamWriter(strFileName)
                    TW.Write(strBuild)
                    TW.Close()
                    SetProfileString = True

                ElseIf strCurrentVal = "Entry not found" Then
                    'If entry was not already there, set it
                    TR.Close()

                    'Replacing Begin File Cstr with file open in update mode
                    Dim intFileNumber As Integer = FreeFile()
                    ' A check must be made to verify weather the co file to be written is empty or not.
                    ' If the file is empty then the default command is placed by the Reset Initialization wizard
                    'As the file is empty there is no section present in it.  
                    ' Therefore while writing you first need to check if the required section is present,
                    'if not then add the section first and the then write the command
                    FileOpen(intFileNumber, strFileName, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
                    ' The whole file is read into memory. UCString is only used for searching,
                    ' and the edits go into the original text, so existing lines keep their
                    ' case.
                    Dim strFileContents As String = InputString(intFileNumber, LOF(intFileNumber))
                    Dim UCString As String = strFileContents.ToUpper
                    FileClose(intFileNumber)

                    ' The header is searched as the exact text "[SECTION]" in the upper-cased
                    ' copy, so only that spelling, in any case, counts as an existing section
                    ' here.
                    If strFileContents = String.Empty OrElse _
                    UCString.IndexOf("[" & strSection & "]") < 0 Then
                        'If the section was not found 
                        'add the section name, entry name, value to the end of the string
                        If Not strFileContents.EndsWith(vbCrLf) Then
                            strFileContents += vbCrLf
                        End If
                        ' A missing section is appended with upper-cased names, so a file
                        ' holding "a=1" becomes "a=1", "[SEC]" and "KEY=val", each line ending
                        ' in CRLF. The break is added first so the new header never joins the
                        ' last line.
                        strFileContents = strFileContents & "[" & strSection & "]" & _
                        vbCrLf & strEntry & "=" & strNewValue & vbCrLf
                    Else
                        'If we found the section
                        'Get the starting position for the section
                        Dim iStartingPosOfSection As Integer = UCString.IndexOf( _
                        "[" & strSection & "]")

                        'Get the name of the Section name and the end of the section start
                        Dim strSecName As String = strFileContents.Substring(iStartingPosOfSection + 1, strSection.Length)

                        'Get the starting position of the ending section (which is the same
                        'place as the new section begin )
                        Dim iEndSecPos As Integer = strFileContents.IndexOf(vbNewLine & "[", iStartingPosOfSection + 1)
                        If iEndSecPos = -1 Then
                            'If this is the last section, insert the end into the end
                            If Not strFileContents.EndsWith(vbCrLf) Then
                                strFileContents += vbCrLf
                            End If
                            ' In the last section the entry goes at the very end, after making
                            ' sure the text ends with CRLF.
                            strFileContents = strFileContents & strEntry & "=" & strNewValue & vbCrLf
                        Else
                            ' The new entry goes in front of the line break that starts the
                            ' next section, so "[A]" CRLF "x=1" CRLF "[B]" becomes "[A]" CRLF
                            ' "x=1" CRLF "KEY=v" CRLF "[B]".
                            strFileContents = strFileContents.Substring(0, iEndSecPos) & _
                            vbCrLf & strEntry & "=" & strNewValue & strFileContents.Substring(iEndSecPos)
                        End If
                    End If

                    Dim TW As IO.TextWriter = New IO.StreamWriter(strFileName)
                    TW.Write(strFileContents)
                    TW.Close()
                    SetProfileString = True
                End If
            Catch fne As IO.FileNotFoundException 'No permission to access will cause this too
                SalTrace.WriteLine("SalFile", "SetProfileString", "File not found: " & strFileName, TraceLevel.Warning)
                SetProfileString = False

            Catch dnfe As IO.DirectoryNotFoundException
                SalTrace.WriteLine("SalFile", "SetProfileString", "Directory not found for file: " & strFileName, TraceLevel.Warning)
                SetProfileString = False

            Catch fle As IO.FileLoadException
                SalTrace.WriteLine("SalFile", "SetProfileString", "File load problem for file: " & strFileName, TraceLevel.Warning)
                SetProfileString = False

            Catch pte As IO.PathTooLongException
                SalTrace.WriteLine("SalFile", "SetProfileString", "Path too long for file: " & strFileName, TraceLevel.Warning)
                SetProfileString = False

            Catch e As IO.IOException
                SalTrace.WriteLine("SalFile", "SetProfileString", "File already open OR file name is invalid OR FileNumber does not exist OR File mode is invalid." & strFileName, TraceLevel.Warning)
                SetProfileString = False
            Catch e As ArgumentException
                Dim strMsg1 As String = "One of the following problems occured when trying to open "
                Dim strMsgP1 As String = "1. Invalid Access, Share, or Mode of file opening."
                Dim strMsgP2 As String = "2. ReadOnly file is opened for Output."
                SalTrace.WriteLine("SalFile", "SetProfileString", strMsg1 & strFileName & Chr(13) & strMsgP1 & vbCr & strMsgP2, TraceLevel.Warning)
                SetProfileString = False
            End Try
        End If
    End Function

End Class
