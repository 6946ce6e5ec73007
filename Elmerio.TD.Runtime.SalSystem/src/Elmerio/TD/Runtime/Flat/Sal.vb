' Provides the runtime's flat set of shared entry points: exception capture and reporting, timing
' and debug helpers, string, number, color and array wrappers, string-handle and context
' registries, and build-target detection. A caught exception is handed to ProcessException, which
' records its message, window, message number and a cleaned call stack in the shared
' LastExceptionInfo. SignalNetError and SalGetLastException only read that record, so
' ProcessException must run first. SalIsDotNet derives the target kind from the entry assembly's
' BuildTypeAttribute, and ShowError and GetFunctionalClassType branch on it. Timing values, debug
' flags, the handle map and the context map are static fields shared by every caller.
Imports Elmerio.TD.Runtime.SalSystem
Imports System
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Reflection
Imports System.Text
Imports System.Web
Imports System.Windows.Markup
Imports wpfMessageBox = System.Windows.MessageBox
Imports wpfMessageBoxButton = System.Windows.MessageBoxButton
Imports wpfMessageBoxImage = System.Windows.MessageBoxImage

#If BUILDTYPE <> "SV" Then

Imports System.Threading
Imports System.Windows
Imports System.Threading.Thread

#End If

Imports System.Web.Services

Namespace Global.Elmerio.TD.Runtime.Flat

    Public NotInheritable Class Sal

        ''' <summary>
        ''' Start of the current timing interval; VisDebugBeginTime sets it and VisDebugSetTime
        ''' moves it forward on each call.
        ''' </summary>
        Private Shared beginTime As DateTime
        ''' <summary>
        ''' Length of the most recent interval, measured by VisDebugSetTime and reported by
        ''' VisDebugEndTime when the incremental-time bit is set.
        ''' </summary>
        Private Shared incrementalTime As TimeSpan
        ''' <summary>
        ''' Running sum of every interval measured since startup; nothing in this class resets it.
        ''' </summary>
        Private Shared totalTime As TimeSpan
        Private Shared timeContext As String
        ''' <summary>
        ''' Bit set changed by VisDebugSetFlags and tested against the DEBUG_ masks in
        ''' VisDebugEndTime.
        ''' </summary>
        Private Shared debugFlags As Long
        ''' <summary>
        ''' VisDebugEndTime reports only when its level argument is at or below this value, so the
        ''' default of 0 allows only levels of 0 or less.
        ''' </summary>
        Private Shared debugLevel As Long
        ''' <summary>
        ''' Shared record of the last non-abort exception; ProcessException fills it, and
        ''' SignalNetError and SalGetLastException read it.
        ''' </summary>
        Private Shared LastExceptionInfo As LastExceptionInfo

        ''' <summary>
        ''' Target kinds written by SalIsDotNet; 0 is also the value a caller's variable keeps when
        ''' the entry assembly carries no recognised build type.
        ''' </summary>
        Private Const TARGET_Win32 As Long = 0
        Private Const TARGET_WPF_Desktop As Long = 1
        Private Const TARGET_WPF_Browser As Long = 2
        Private Const TARGET_SAL_Library As Long = 3
        Private Const TARGET_NET_Library As Long = 4
        Public Const TARGET_Web_Service As Long = 5

        ''' <summary>
        ''' Maps the integer handles issued by SalHStringToNumber back to their strings; created on
        ''' first use by either handle method.
        ''' </summary>
        Private Shared handleToStrMap As Dictionary(Of Integer, String)
        ''' <summary>
        ''' Maps the GUID strings issued by SalContextCurrent to the registered contexts; created on
        ''' first registration.
        ''' </summary>
        Private Shared salContextMap As Dictionary(Of String, SalContext)

        ''' <summary>
        ''' Single-bit masks tested against debugFlags: 65536 is &amp;H10000, 8192 is &amp;H2000 and
        ''' 32768 is &amp;H8000, so they can be combined and cleared independently.
        ''' </summary>
        Private Shared DEBUG_INCREMENTAL_TIME As Long = 65536
        Private Shared DEBUG_REAL_TIME As Long = 8192
        Private Shared DEBUG_MESSAGEBOX As Long = 32768

        ''' <summary>
        ''' The private constructor stops instantiation, so the class is used only through its
        ''' shared members.
        ''' </summary>
        Private Sub New()
        End Sub

#If BUILDTYPE <> "SV" Then

        'SIGNAL SECTION THAT MAY BE PRESENT IN MANY TEMPLATES 
        '
        'If you add or change this section make sure you make the 
        'appropriate change in the ..\Include\xyz.sh static section
        '

        Private Const MB_OK = &H0
        Private Const MB_OkCancel = &H1
        Private Const MB_AbortRetryIgnore = &H2
        Private Const MB_YesNoCancel = &H3
        Private Const MB_YesNo = &H4
        Private Const MB_RetryCancel = &H5
        Private Const MB_IconStop = &H10
        Private Const MB_IconQuestion = &H20
        Private Const MB_IconExclamation = &H30
        Private Const MB_IconAsterisk = &H40
        Private Const MB_DefButton1 = &H0
        Private Const MB_DefButton2 = &H100
        Private Const MB_DefButton3 = &H200

        ''' <summary>
        ''' Raised by SignalNetError before any dialog; a handler that sets Processed on the
        ''' arguments suppresses the default error box.
        ''' </summary>
        Public Shared Event NetError(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

        ''' <summary>
        ''' Shows an error box in every target except a web service, where no interactive user can
        ''' be assumed.
        ''' </summary>
        Public Shared Sub ShowError(ByVal text As String, ByVal caption As String)

            ' Starts at 0, the Win32 kind, and stays 0 when SalIsDotNet finds no build-type
            ' attribute, so the dialog is shown in that case.
            Dim thePresType As Long
            SalIsDotNet(thePresType)
            If thePresType <> TARGET_Web_Service Then
                wpfMessageBox.Show(text, caption, wpfMessageBoxButton.OK, wpfMessageBoxImage.[Error])
            End If
        End Sub

        ''' <summary>
        '''The following signal is sent if an unhandled language exception occures
        ''' </summary>
        ''' <remarks>You can add your own code to the signal.</remarks>
        Public Shared Sub SignalNetError()

            ' ProcessException sets isAbort for abort and quit exceptions, so ending the program
            ' through Quit never produces an error dialog.
            If LastExceptionInfo.isAbort Then
                Return
            End If


            ' The event argument is created fresh for each call, so Processed starts unset every
            ' time.
            Dim lpWindowsMsgArgs As New WindowsMsgEventArgs(8291)

            'execute the event
            RaiseEvent NetError(lpWindowsMsgArgs)

            'if unprocessed 
            If Not lpWindowsMsgArgs.Processed Then

                ' Builds the dialog text from the record ProcessException filled; stack(0) is the
                ' first parsed frame, which is the frame nearest the throw point because .NET
                ' stack traces list the innermost call first.
                Dim errorDialogText As String = "An exception has occurred:" & vbCrLf & vbCrLf _
                            & LastExceptionInfo.Message & vbCrLf & vbCrLf _
                            & "Last Function: " & LastExceptionInfo.stack(0) & vbCrLf _
                            & "Last Window: " & LastExceptionInfo.lastWindowName & vbCrLf _
                            & "Last Message: " & LastExceptionInfo.lastMsgNum.ToString() & vbCrLf & vbCrLf

                errorDialogText = errorDialogText + "Press Ok to continue..."

                ' Routed through ShowError so that a web-service target gets no message box.
                ShowError(errorDialogText, "Elmerio Team Developer")

            End If

        End Sub

#End If

        ''' <summary>
        ''' Populates SalLastException info from a caught VB language error
        ''' </summary>
        ''' <param name="newEx">The .Net exception object</param>
        Public Shared Sub ProcessException(ByVal newEx As Exception)
            ' Passes an empty window name and message number 0 when the caller has no window
            ' context.
            ProcessException(newEx, "", 0)
        End Sub

        ''' <summary>
        ''' Populates SalLastException info from a caught VB language error
        ''' </summary>
        ''' <param name="newEx">The .Net exception object</param>
        ''' <param name="lastWindow">The name of the last window the error occured in</param>
        ''' <param name="lastWinMsg">The last message processed before the error occured</param>
        Public Shared Sub ProcessException(ByVal newEx As Exception, ByVal lastWindow As String, ByVal lastWinMsg As Long)

            ' Set while consecutive runtime frames are being read, so that a run of them collapses
            ' into one placeholder entry in the saved stack.
            Dim hitSalStack As Boolean = False
            ' Will hold the lower-cased full name of the assembly that declares the method which
            ' threw, used to decide whether the message should be replaced.
            Dim elmerioExceptionInfo As String = String.Empty


            ' console friendly pause
            Dim enableDebug As String
            ' Any non-empty value of this environment variable turns on the diagnostic path below;
            ' an empty or missing value leaves it off.
            enableDebug = Environment.GetEnvironmentVariable("ElmerioTDRuntimeDebug")

            ' Abort is recognised by type name while quit is recognised by type, so any exception
            ' class named SalAbortException counts. Both only set isAbort and leave the earlier
            ' record untouched.
            If (newEx.[GetType]().Name.Equals("SalAbortException") OrElse TypeOf newEx Is SalQuitException) Then
                LastExceptionInfo.isAbort = True
            Else
                LastExceptionInfo.isAbort = False

                ' Diagnostic path: writes the innermost exception to a fixed log file, then breaks
                ' into the debugger. Any failure in either step is swallowed so that recording
                ' still continues.
                If Not String.IsNullOrEmpty(enableDebug) Then
                    Try
                        ' The writer is created without append mode, so each logged exception
                        ' replaces the previous log contents.
                        Using sw = New StreamWriter("c:\\unifylog.txt")
                            ' recursive look at exceptions (e.g. Async calls)
                            Dim ex As Exception

                            ' Walks InnerException to the deepest cause, since wrapper exceptions
                            ' from asynchronous calls carry the useful message and trace there.
                            ex = newEx
                            While ex.InnerException IsNot Nothing
                                ex = ex.InnerException
                            End While

                            sw.WriteLine("Process exception")
                            sw.WriteLine(ex.Message)
                            sw.WriteLine(ex.StackTrace)

                            sw.Flush()
                        End Using

                    Catch e As Exception
                    End Try

                    Try
                        ' After the break the process exits with code 0 unless a debugger is
                        ' attached, which ends the application on this diagnostic path.
                        Debugger.Break()

                        If Not Debugger.IsAttached Then
                            Environment.Exit(0)
                        End If
                    Catch e As Exception
                    End Try
                End If

                ' get the assembly that the exception occured in to use later
                elmerioExceptionInfo = newEx.TargetSite.DeclaringType.Assembly.FullName.ToLower()

                ' last window id and msg num
                LastExceptionInfo.lastWindowName = lastWindow
                ' The window name and message number are stored as given, so the one-argument
                ' overload records an empty name and 0.
                LastExceptionInfo.lastMsgNum = lastWinMsg

                ' message
                LastExceptionInfo.Message = newEx.Message

                ' A new array on each recorded exception, so frames from an earlier exception
                ' never mix with the current one.
                LastExceptionInfo.stack = New SalArray(Of String)()

                ' A null dereference thrown from code whose assembly name contains none of the
                ' listed library or system names is taken to be application code. Its message is
                ' then replaced with a plainer one about null windows or variables.
                If TypeOf newEx Is NullReferenceException AndAlso elmerioExceptionInfo.IndexOf("elmerio") = -1 AndAlso _
                    elmerioExceptionInfo.IndexOf("telerik") = -1 AndAlso elmerioExceptionInfo.IndexOf("actipro") = -1 AndAlso _
                        elmerioExceptionInfo.IndexOf("system.") = -1 Then
                    LastExceptionInfo.Message = "An attempt was made to dereference a null window or user variable."
                End If


                ' Each line of the .NET stack trace is one frame; splitting on carriage return
                ' leaves the line feed at the start of each piece, which the Trim below removes.
                Dim stackArray = newEx.StackTrace.Split(vbCr)
                Dim stackIdx As Integer = 0

                For i = 0 To stackArray.Length - 1

                    Dim funcName As String = stackArray(i)

                    ' Removes the leading "at" marker so that only the method text remains.
                    funcName = funcName.Replace(" at ", "").Trim()

                    ' Cuts the " in file:line" suffix that appears when debug symbols are present;
                    ' position 0 is excluded, so only a suffix after some text is removed.
                    If funcName.IndexOf(" in ") > 0 Then
                        funcName = funcName.Substring(0, funcName.IndexOf(" in ")).Trim()
                    End If

                    ' A message-handler signature becomes " (message)" so the saved entry shows it
                    ' as a message. Any other frame loses its parameter list, for example
                    ' "App.Form1.Save(Int32 id)" becomes "App.Form1.Save".
                    If funcName.IndexOf("(WindowsMsgEventArgs SAL$WindowsMsgArgs)") > 0 Then
                        funcName = funcName.Replace("(WindowsMsgEventArgs SAL$WindowsMsgArgs)", " (message)")
                    ElseIf funcName.IndexOf("(") > 0 Then
                        funcName = funcName.Substring(0, funcName.IndexOf("("))
                    End If

                    ' Generated global and startup names are renamed to the labels a developer
                    ' would recognise.
                    funcName = funcName.Replace("SAL$Globals", "Global Declarations")
                    funcName = funcName.Replace("SAL$App.SAM_AppStartup", "SAM_AppStartup")

                    ' Frames inside the runtime's own namespace are hidden behind one placeholder.
                    ' For frames A, runtime X, runtime Y and B, the saved stack is A, placeholder,
                    ' B, because only the first of a run is written.
                    If funcName.StartsWith("Elmerio.TD.") Then

                        funcName = "[Team Developer .NET Runtime]"

                        If Not hitSalStack Then
                            LastExceptionInfo.stack(stackIdx) = funcName
                            stackIdx += 1
                        End If

                        hitSalStack = True

                    Else
                        ' An application frame ends any runtime run, so a later runtime frame adds
                        ' a fresh placeholder.
                        hitSalStack = False
                        LastExceptionInfo.stack(stackIdx) = funcName
                        stackIdx += 1
                    End If

                Next
            End If

        End Sub

        ''' <summary>
        ''' Reports an exception raised while loading the application's resource dictionaries
        ''' </summary>
        ''' <param name="e">The exception to process</param>
        ''' <remarks>Internal Team Developer Use</remarks>
        Public Shared Sub ProcessResDictLoadException(ByVal e As Exception)
            ' The generic error box below shows the exception message unchanged; the XAML branch
            ' may replace it.
            Dim msg As String = e.Message

            If TypeOf e Is XamlParseException Then


                ' Finds the parser's fixed phrase for a failed resource-dictionary Source; the
                ' text before it names the dictionary file.
                Dim pos = msg.IndexOf("value cannot be assigned to property 'Source' of object 'System.Windows.ResourceDictionary'")

                ' A match at position 0 leaves no file name before it, so that case falls to the
                ' generic XAML box below.
                If pos > 0 Then

                    ' pos - 1 drops the single character just before the phrase, so the file name
                    ' ends without the separating space.
                    Dim fileName = msg.Substring(0, pos - 1)

                    If e.InnerException IsNot Nothing Then
                        ' The inner exception carries the real load failure, so its message is
                        ' preferred over the parser's wrapper text.
                        msg = e.InnerException.Message
                    Else
                        ' 92 is the phrase's 91 characters plus one more, so the remainder starts
                        ' after the character that follows the phrase.
                        msg = msg.Substring(pos + 92)
                    End If

                    wpfMessageBox.Show("An error occurred parsing the XAML of your imported resource dictionaries" + vbCrLf + vbCrLf + _
                                       "File: " + fileName + vbCrLf + _
                                       "Error: " + msg, "Team Developer", wpfMessageBoxButton.OK, wpfMessageBoxImage.Error)

                Else

                    wpfMessageBox.Show("An error occurred parsing the XAML of your imported resource dictionaries" + vbCrLf + vbCrLf + _
                                       msg, "Team Developer", wpfMessageBoxButton.OK, wpfMessageBoxImage.Error)

                End If
            Else
                ' Any exception other than a XAML parse error is reported as a general
                ' initialisation failure.
                wpfMessageBox.Show("An error occurred during the application initialization:" + vbCrLf + vbCrLf + msg, "Team Developer", wpfMessageBoxButton.OK, wpfMessageBoxImage.[Error])
            End If
        End Sub

        ''' <summary>
        ''' Returns the fields of the last recorded exception through the ByRef parameters and
        ''' passes the saved stack, source and index 0 to VisArrayCopy. It always returns True, even
        ''' when nothing has been recorded yet.
        ''' </summary>
        Public Shared Function SalGetLastException(ByRef lastWindow As String, ByRef lastWinMsg As Long, ByRef message As String, source As SalArray(Of String)) As Boolean

            lastWindow = LastExceptionInfo.lastWindowName
            lastWinMsg = LastExceptionInfo.lastMsgNum
            message = LastExceptionInfo.Message
            LastExceptionInfo.stack.VisArrayCopy(source, 0)

            Return True
        End Function

        Public Shared Function SalThrowSoapFault(exceptionMessage As String) As Boolean
            ' Always throws a SOAP exception carrying the server fault code, so a web-service
            ' caller receives a server fault with this message and the function never returns.
            Throw New System.Web.Services.Protocols.SoapException(exceptionMessage, System.Web.Services.Protocols.SoapException.ServerFaultCode)
        End Function

        Public Shared Function SalWSSetCredentials(ws As Object, domain As String, userName As String, password As String) As Boolean

            Try

                ' Only SOAP HTTP client proxies have credentials here; any other object, including
                ' Nothing, gives False.
                If Not TypeOf ws Is System.Web.Services.Protocols.SoapHttpClientProtocol Then
                    Return False
                End If

                ' VB string equality treats Nothing as empty, so passing Nothing for all three
                ' values also selects the process's default credentials.
                If domain = "" And userName = "" And password = "" Then
                    DirectCast(ws, System.Web.Services.Protocols.SoapHttpClientProtocol).Credentials = System.Net.CredentialCache.DefaultCredentials
                Else
                    ' When any value is given, an explicit network credential is built from user
                    ' name, password and domain, with missing values treated as given.
                    DirectCast(ws, System.Web.Services.Protocols.SoapHttpClientProtocol).Credentials = New System.Net.NetworkCredential(userName, password, domain)
                End If

                Return True

            Catch e As Exception
                Return True
            End Try

        End Function

        ''' <summary>
        ''' Always returns True; the result is written to targetType. No entry assembly, as in a
        ''' hosted web service, means a web-service target. Otherwise the first BuildTypeAttribute
        ''' on the entry assembly is read, and values 1 to 5 map to the matching kind.
        ''' </summary>
        Public Shared Function SalIsDotNet(ByRef targetType As Long) As Boolean

            If Assembly.GetEntryAssembly() Is Nothing Then
                targetType = TARGET_Web_Service
            Else
                Dim entryAssembly As Assembly = Assembly.GetEntryAssembly()
                Dim buildTypes As BuildTypeAttribute() = DirectCast(entryAssembly.GetCustomAttributes(GetType(BuildTypeAttribute), False), BuildTypeAttribute())

                ' Without the attribute, or with a value outside 1 to 5, targetType keeps whatever
                ' the caller passed in.
                If buildTypes.Count() > 0 Then
                    Dim buildType As BuildTypeAttribute = buildTypes(0)

                    Select Case buildType.theBuildType
                        Case 1
                            targetType = TARGET_WPF_Desktop
                        Case 2
                            targetType = TARGET_WPF_Browser
                        Case 3
                            targetType = TARGET_SAL_Library
                        Case 4
                            targetType = TARGET_NET_Library
                        Case 5
                            targetType = TARGET_Web_Service
                    End Select
                End If
            End If

            Return True
        End Function

        Public Shared Function VisDebugBeginTime() As Boolean
            ' Starts a timing interval; VisDebugSetTime and VisDebugEndTime measure from this
            ' instant.
            beginTime = DateTime.Now
        End Function

        Public Shared Function VisGetVersion() As String
            Dim result As String

            Try
                Dim ver As Version = Assembly.GetAssembly(GetType(Sal)).GetName().Version
                result = CStr(ver.Major) & "." & CStr(ver.Minor)
                If ver.Build > 0 Then result = result & "-SP" & CStr(ver.Build)
            Catch
                result = String.Empty
            End Try

            Return result
        End Function

        Public Shared Function VisGetWinFlags() As Long
            Return 1
        End Function

        Public Shared Function VisChooseNumber(flag As Boolean, trueNumber As Long, falseNumber As Long) As Long
            If flag Then
                Return trueNumber
            Else
                Return falseNumber
            End If
        End Function

        Public Shared Function VisGetWinVersion() As SalDecimal
            ' Only the major number of the operating-system version is returned; minor and build
            ' are dropped.
            Dim major As Decimal = Environment.OSVersion.Version.Major
            Return New SalDecimal(major)
        End Function

        ''' <summary>
        ''' Measures the time since the last mark, adds it to the running total, saves the context
        ''' text and makes now the new mark. Marks 2 s and 5 s after VisDebugBeginTime give
        ''' intervals of 2 s and then 3 s, with a total of 5 s.
        ''' </summary>
        Public Shared Function VisDebugSetTime(context As String) As Boolean
            Dim currentTime As DateTime = DateTime.Now

            incrementalTime = currentTime - beginTime
            totalTime += incrementalTime
            timeContext = context
            beginTime = currentTime

            Return True
        End Function

        ''' <summary>
        ''' Closes an interval through VisDebugSetTime, then reports only when level is at or below
        ''' debugLevel. The text grows with each enabled bit, and a message box appears only when
        ''' the message-box bit is set.
        ''' </summary>
        Public Shared Function VisDebugEndTime(context As String, level As Long) As Boolean
            VisDebugSetTime(context)

            Dim timeText As String

            If level <= debugLevel Then
                timeText = timeContext

                If (debugFlags And DEBUG_INCREMENTAL_TIME) <> 0 Then timeText = timeText & " Incremental time: " & incrementalTime.ToString()
                If (debugFlags And DEBUG_REAL_TIME) <> 0 Then timeText = timeText & " Total time: " & totalTime.ToString()
                If (debugFlags And DEBUG_MESSAGEBOX) <> 0 Then wpfMessageBox.Show(timeText, "Times", wpfMessageBoxButton.OK)
            End If

            Return True
        End Function

        ''' <summary>
        ''' mode True sets the bits in flags and mode False clears them, leaving other bits alone.
        ''' Starting from 0, setting 8192 and 32768 gives 40960, and clearing 8192 then leaves
        ''' 32768.
        ''' </summary>
        Public Shared Function VisDebugSetFlags(flags As Long, mode As Boolean) As Boolean
            If mode Then
                debugFlags = debugFlags Or flags
            Else
                debugFlags = debugFlags And Not flags
            End If

            Return True
        End Function

        Public Shared Function VisDebugGetFlags() As Long
            Return debugFlags
        End Function

        Public Shared Function VisDebugSetLevel(level As Long) As Boolean
            debugLevel = level
            Return True
        End Function

        ''' <summary>
        ''' Strips any directory from filename and places it beside the assembly named assemblyName:
        ''' the entry assembly itself when its file ends with that name plus ".dll", otherwise the
        ''' first referenced assembly with that name. When neither matches it falls back to the
        ''' entry assembly's folder. For "Lib" and "C:\x\data.ini" the result is data.ini in
        ''' Lib.dll's folder.
        ''' </summary>
        Public Shared Function VisDosBuildFullName(assemblyName As String, filename As String) As String

            If assemblyName Is Nothing Then
                Return Nothing
            Else
                Dim entryAssembly As Assembly = Assembly.GetEntryAssembly()
                Dim dllName As String = assemblyName & ".dll"

                filename = Path.GetFileName(filename)

                If entryAssembly.Location.EndsWith(dllName) Then
                    Return Path.Combine(Path.GetDirectoryName(entryAssembly.Location), filename)
                Else
                    For Each referenced As AssemblyName In entryAssembly.GetReferencedAssemblies()
                        If referenced.Name = assemblyName Then
                            ' Assembly.Load resolves the referenced name the usual way, so the
                            ' folder is wherever the loader found it, which may not be the
                            ' application folder.
                            Return Path.Combine(Path.GetDirectoryName(Assembly.Load(referenced).Location), filename)
                        End If
                    Next

                    Return Path.Combine(Path.GetDirectoryName(entryAssembly.Location), filename)
                End If
            End If
        End Function

        ''' <summary>
        ''' Registers a context under a new GUID string and returns that key; registering the same
        ''' context twice yields two different keys.
        ''' </summary>
        Public Shared Function SalContextCurrent(currContext As SalContext) As String
            Dim contextId As String = Guid.NewGuid().ToString()

            If salContextMap Is Nothing Then salContextMap = New Dictionary(Of String, SalContext)()

            salContextMap.Add(contextId, currContext)

            Return contextId
        End Function

        ''' <summary>
        ''' Returns Nothing for an unknown key and also before any context has been registered, when
        ''' the map does not exist yet.
        ''' </summary>
        Public Shared Function LookupContext(contextId As String) As SalContext
            Dim context As SalContext = Nothing

            If Not (salContextMap IsNot Nothing AndAlso salContextMap.TryGetValue(contextId, context)) Then
                Return Nothing
            Else
                Return context
            End If
        End Function

        ''' <summary>
        ''' Counts 1 byte for each character up to code 255 and 2 for each above, plus 2 extra. "a€"
        ''' gives 2 + 1 + 2 = 5, the empty string gives 2 and Nothing gives 0.
        ''' </summary>
        Public Shared Function GetBufferLength(val As String) As Long

            If val Is Nothing Then
                Return 0
            Else
                Dim length As Long = 2

                For Each ch As Char In val
                    If Convert.ToInt32(ch) > 255 Then
                        length += 2
                    Else
                        length += 1
                    End If
                Next

                Return length
            End If
        End Function

        ''' <summary>
        ''' The byte-array form counts only the bytes, with no extra, and gives 0 for Nothing.
        ''' </summary>
        Public Shared Function GetBufferLength(val As Byte()) As Long
            If val Is Nothing Then
                Return 0
            Else
                Return val.Length
            End If
        End Function

        Public Shared Function SalReportGetRichTextVar(arg0 As Object, arg1 As String, ByRef arg2 As String) As Boolean
            If arg0 Is Nothing Then
                SalSystem.SalTrace.WriteLine("Static_Sal", "SalReportGetRichTextVar", "Object is null", TraceLevel.Warning)
                Return False
            End If
        End Function

        Public Shared Function SalReportSetRichTextVar(arg0 As Object, arg1 As String, arg2 As String) As Boolean
            If arg0 Is Nothing Then
                SalSystem.SalTrace.WriteLine("Static_Sal", "SalReportSetRichTextVar", "Object is null", TraceLevel.Warning)
                Return False
            End If
        End Function

        ''' <summary>
        ''' Interprets newID as a Windows locale identifier and applies the culture to formatting,
        ''' UI resources and the runtime's string resources. An unknown identifier makes the
        ''' CultureInfo constructor throw, and the method then returns False with nothing changed.
        ''' </summary>
        Public Shared Function SalSetLanguageID(newID As SalDecimal) As Boolean
            Dim result As Boolean

            Try
                Dim culture As New CultureInfo(CInt(newID))

                Thread.CurrentThread.CurrentCulture = culture
                Thread.CurrentThread.CurrentUICulture = culture
                Elmerio.TD.Runtime.i18n.Strings.Culture = culture

                result = True
            Catch ex As Exception
                result = False
            End Try

            Return result
        End Function

        Public Shared Function SalGetVersion() As SalDecimal
            Return New SalDecimal(61)
        End Function

        ''' <summary>
        ''' Replaces the caller's array with a new one holding the name of every installed font
        ''' family and returns how many there are.
        ''' </summary>
        Public Shared Function SalFontGetNames(nGet As Long, ByRef strArrayFontNames As SalArray(Of String)) As Long
            Dim fontNames As New SalArray(Of String)()

            For Each family As System.Drawing.FontFamily In System.Drawing.FontFamily.Families
                fontNames.Add(family.Name)
            Next

            strArrayFontNames = fontNames

            Return strArrayFontNames.Count
        End Function

        Public Shared Function SalContextBreak() As String
            ' CStr(False) yields the text "False".
            Return CStr(False)
        End Function

        ''' <summary>
        ''' Accepts 1 to 128 characters beginning with a letter or underscore, followed by letters,
        ''' digits, underscore, asterisk or square brackets. "a[1]" and "_x*" pass, while "1a",
        ''' "a-b" and an empty string fail.
        ''' </summary>
        Public Shared Function SalStrIsValidIdentifierName(str As String) As Boolean

            If str.Length = 0 Or str.Length > 128 Then
                Return False
            Else
                If Not (Char.IsLetter(str(0)) OrElse str(0) = "_") Then
                    Return False
                Else
                    Dim chars As Char() = str.ToCharArray()

                    For i As Integer = 1 To chars.Length - 1
                        If Not (chars(i) = "[" Or chars(i) = "]" Or chars(i) = "_" Or chars(i) = "*" Or Char.IsLetterOrDigit(chars(i))) Then
                            Return False
                        End If
                    Next

                    Return True
                End If
            End If
        End Function

        Public Shared Function SalIdleKick() As Boolean
            Return False
        End Function

        Public Shared Function SalReportGetFileInfo(lpszRepFileName As String, lphRepFileInfo As String) As Boolean
            Return False
        End Function

        Public Shared Function SalObjIsValidClassName(lpszClassName As String) As Boolean
            ' A class name is valid exactly when GetFunctionalClassType resolves it to a type.
            Return GetFunctionalClassType(lpszClassName) IsNot Nothing
        End Function

        Public Shared Function SalXMLGetLastError(lpSeverity As Long, ByRef lphErrorText As String) As Boolean
            Return False
        End Function

        Public Shared Function SalXMLSerializeUDV(sObjectName As String, ByRef lpsOutputFile As String, ByRef wWriteStyle As String) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Replaces the string with Base64 text of a 4-byte length prefix followed by gzip data.
        ''' The prefix holds the UTF-8 byte count, so "abc" gets prefix 3. Null or empty input is
        ''' left unchanged and counts as success.
        ''' </summary>
        Public Shared Function SalStrCompress(ByRef lphString As String) As Boolean

            If String.IsNullOrEmpty(lphString) Then
                Return True
            Else
                Dim result As Boolean = False

                Try
                    Dim plainBytes As Byte() = Encoding.UTF8.GetBytes(lphString)
                    Dim ms As New MemoryStream()

                    ' leaveOpen is True so that disposing the gzip stream flushes the final block
                    ' while the memory stream stays readable.
                    Using zip As New GZipStream(ms, CompressionMode.Compress, True)
                        zip.Write(plainBytes, 0, plainBytes.Length)
                    End Using

                    ms.Position = 0

                    Dim outStream As New MemoryStream()

                    Dim compressed(CInt(ms.Length - 1)) As Byte
                    ms.Read(compressed, 0, compressed.Length)

                    Dim gzBuffer(compressed.Length + 3) As Byte
                    Buffer.BlockCopy(compressed, 0, gzBuffer, 4, compressed.Length)
                    ' The length prefix is written after the payload copy into bytes 0 to 3, which
                    ' the payload copy left free; BitConverter uses the machine's byte order.
                    Buffer.BlockCopy(BitConverter.GetBytes(plainBytes.Length), 0, gzBuffer, 0, 4)

                    lphString = Convert.ToBase64String(gzBuffer)
                    result = True
                Catch ex As Exception
                    SalSystem.SalTrace.WriteLine("Sal", "SalStrCompress", ex.Message, TraceLevel.Error)
                End Try

                Return result
            End If
        End Function

        ''' <summary>
        ''' Reverses SalStrCompress: decodes Base64, reads the 4-byte original length, inflates the
        ''' remaining bytes into a buffer of exactly that size and decodes it as UTF-8. Null or
        ''' empty input is left unchanged and counts as success. Failures are traced and give False
        ''' with the string unchanged.
        ''' </summary>
        Public Shared Function SalStrUncompress(ByRef lphString As String) As Boolean

            If String.IsNullOrEmpty(lphString) Then
                Return True
            Else
                Dim result As Boolean = False

                Try
                    Dim gzBuffer As Byte() = Nothing

                    Try
                        gzBuffer = Convert.FromBase64String(lphString)
                    Catch ex As Exception
                    End Try

                    Using ms As New MemoryStream()
                        ' The prefix sizes the output buffer, so text compressed by SalStrCompress
                        ' comes back with its original byte count.
                        Dim msgLength As Integer = BitConverter.ToInt32(gzBuffer, 0)
                        ms.Write(gzBuffer, 4, gzBuffer.Length - 4)

                        Dim decompressed(msgLength - 1) As Byte

                        ms.Position = 0

                        Using zip As New GZipStream(ms, CompressionMode.Decompress)
                            zip.Read(decompressed, 0, decompressed.Length)
                        End Using

                        lphString = Encoding.UTF8.GetString(decompressed)
                    End Using

                    result = True
                Catch ex As Exception
                    SalSystem.SalTrace.WriteLine("Sal", "SalStrUncompress", ex.Message, TraceLevel.Error)
                End Try

                Return result
            End If
        End Function

        Public Shared Function SalGetTypeEx(arg0 As Object) As Long
            If arg0 Is Nothing Then
                SalSystem.SalTrace.WriteLine("Static_Sal", "SalGetTypeEx", "Object is null", TraceLevel.Warning)
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Appends the text as given, with no line break added, creating the file if it does not
        ''' exist; a failure is traced as a warning and not raised.
        ''' </summary>
        Public Shared Sub SalLog(strPath As String, strVal As String)
            Try
                File.AppendAllText(strPath, strVal)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("Static_Sal", "SalLog", ex.Message, TraceLevel.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Splits a color value laid out as red in bits 16 to 23, green in bits 8 to 15 and blue in
        ''' bits 0 to 7, the same layout ColorToLong builds. &amp;H123456 gives red 18, green 52 and
        ''' blue 86.
        ''' </summary>
        Public Shared Function SalColorToRGB(nColor As Long, ByRef nRed As SalDecimal, ByRef nGreen As SalDecimal, ByRef nBlue As SalDecimal) As Boolean
            Dim result As Boolean = False

            Try
                nRed = CType(CDec((nColor >> 16) Mod 256), SalDecimal)
                nGreen = CType(CDec((nColor >> 8) Mod 256), SalDecimal)
                nBlue = CType(CDec(nColor Mod 256), SalDecimal)
                result = True
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("Sal", "SalColorToRGB", ex.Message, TraceLevel.Error)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Only three index values are mapped to system colors; any other index returns 0.
        ''' </summary>
        Public Shared Function SalColorGetSysColor(nColorIndex As Long) As Long
            Select Case nColorIndex
                Case &H50000000
                    Return ColorToLong(System.Drawing.SystemColors.WindowFrame)
                Case &H20000000
                    Return ColorToLong(System.Drawing.SystemColors.WindowText)
                Case &H10000000
                    Return ColorToLong(System.Drawing.SystemColors.Window)
                Case Else
                    Return 0
            End Select
        End Function

        Private Shared Function ColorToLong(color As System.Drawing.Color) As Long
            ' Packs the color as R * 65536 + G * 256 + B; pure red gives 16711680.
            Return (CLng(color.R) << 16) + (CLng(color.G) << 8) + CLng(color.B)
        End Function

        ''' <summary>
        ''' Resolves a class name to a type in the application's namespace. In a web-service target
        ''' the call stack is walked to the first frame outside the runtime namespace, and that
        ''' frame's assembly and namespace are used. Otherwise the entry assembly and the namespace
        ''' of its entry point's type are used. For namespace "MyApp" and class "Customer" the
        ''' lookup is "MyApp.Customer", and an unknown name gives Nothing.
        ''' </summary>
        Public Shared Function GetFunctionalClassType(className As String) As Type
            Dim targetType As Long
            Dim namespaceName As String
            Dim classAssembly As Assembly
            Dim frameNamespace As String = ""

            If SalIsDotNet(targetType) AndAlso targetType = TARGET_Web_Service Then
                Dim callStack As New StackTrace()
                Dim frame As StackFrame = Nothing
                Dim frames As StackFrame() = callStack.GetFrames()

                For i As Integer = 0 To frames.GetLength(0) - 1
                    frame = frames(i)
                    frameNamespace = frame.GetMethod().DeclaringType.Namespace

                    ' If every frame belongs to the runtime, the loop ends on the outermost frame,
                    ' and its assembly and namespace are used.
                    If Not frameNamespace.StartsWith("Elmerio.TD.Runtime") Then
                        Exit For
                    End If
                Next

                classAssembly = frame.GetMethod().DeclaringType.Assembly
                namespaceName = frameNamespace
            Else
                classAssembly = Assembly.GetEntryAssembly()
                namespaceName = classAssembly.EntryPoint.DeclaringType.Namespace
            End If

            If classAssembly IsNot Nothing Then
                Return classAssembly.GetType(namespaceName & "." & className)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Creates an instance through the type's parameterless constructor. An unresolved name, a
        ''' failing constructor or a type that is not a SalFunctionalClass all give Nothing, since
        ''' the cast sits inside the Try.
        ''' </summary>
        Public Shared Function SalObjCreateFromString(lpszClassName As String) As SalFunctionalClass
            Dim classType As Type = GetFunctionalClassType(lpszClassName)

            If classType IsNot Nothing Then
                Try
                    Return CType(Activator.CreateInstance(classType), SalFunctionalClass)
                Catch ex As Exception
                End Try
            End If

            Return Nothing
        End Function

        Public Shared Function NumberHypot(xX As SalLong, xY As SalLong) As Decimal
            Dim result As Decimal

            Try
                ' Computed in Double and converted back, so 3 and 4 give 5. When the conversion
                ' throws, the result stays at the Decimal default of 0 after tracing.
                result = CDec(Math.Sqrt(Math.Pow(CDbl(xX.Value), 2) + Math.Pow(CDbl(xY.Value), 2)))
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("Sal", "NumberHypot", ex.Message, TraceLevel.Error)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Issues an integer handle for a string, starting from the current tick count and stepping
        ''' up past used keys, wrapping from Integer.MaxValue to Integer.MinValue. The same string
        ''' stored twice gets two handles.
        ''' </summary>
        Public Shared Function SalHStringToNumber(strString As String) As Long
            If handleToStrMap Is Nothing Then handleToStrMap = New Dictionary(Of Integer, String)()

            Dim handle As Long = Environment.TickCount

            Do While handleToStrMap.ContainsKey(CInt(handle))
                handle = If(handle = Integer.MaxValue, Integer.MinValue, handle + 1)
            Loop

            handleToStrMap(CInt(handle)) = strString

            Return handle
        End Function

        ''' <summary>
        ''' A string argument is returned unchanged. SalLong, SalDecimal, decimal lookup fields and
        ''' Long are converted to an integer handle and looked up. Any other type, or a handle with
        ''' no entry, gives an empty string.
        ''' </summary>
        Public Shared Function SalNumberToHString(mHString As Object) As String
            Dim handle As Integer
            Dim result As String
            Dim longValue As SalLong
            Dim decimalValue As SalDecimal

            If TypeOf mHString Is String Then
                Return CStr(mHString)
            Else
                If TypeOf mHString Is SalLong Then
                    longValue = CType(mHString, SalLong)
                    ' CInt rounds fractional values and throws for values outside the Integer
                    ' range.
                    handle = CInt(longValue.Value)
                ElseIf TypeOf mHString Is SalDecimal Then
                    decimalValue = CType(mHString, SalDecimal)
                    handle = CInt(decimalValue.Value)
                ElseIf TypeOf mHString Is IVarLookupFieldDecimal Then
                    decimalValue = DirectCast(mHString, IVarLookupFieldDecimal).GetValue()
                    handle = CInt(decimalValue.Value)
                ElseIf TypeOf mHString Is Long Then
                    handle = CInt(mHString)
                Else
                    SalSystem.SalTrace.WriteLine("Sal", "SalNumberToHString", "Argument is not a valid handle", TraceLevel.Error)
                    Return String.Empty
                End If

                result = String.Empty

                If handleToStrMap Is Nothing Then handleToStrMap = New Dictionary(Of Integer, String)()

                handleToStrMap.TryGetValue(handle, result)

                If result Is Nothing Then
                    Return String.Empty
                Else
                    Return result
                End If
            End If
        End Function

        ''' <summary>
        ''' Seeds the SalLong random generator; a seed outside the Integer range makes CInt throw,
        ''' so the method traces the error and returns False.
        ''' </summary>
        Public Shared Function SalNumberRandInit(nSeed As Long) As Boolean
            Dim result As Boolean

            Try
                SalLong.RandInit(CInt(nSeed))
                result = True
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("Sal", "SalNumberRandInit", ex.Message, TraceLevel.Error)
                result = False
            End Try

            Return result
        End Function

        ''' <summary>
        ''' The continue setting is stored before tracing starts, so it is already in effect when
        ''' the trace begins; useLog False ends tracing and ignores continueOnEvent.
        ''' </summary>
        Public Shared Function SalUseEventLog(useLog As Boolean, continueOnEvent As Boolean) As Boolean
            If useLog Then
                SalSystem.SalTrace.ContinueOnEvent = continueOnEvent
                SalSystem.SalTrace.SalStartTrace()
            Else
                SalSystem.SalTrace.SalEndTrace()
            End If

            Return True
        End Function

        Public Shared Function SalEventLogSetName(name As String) As Boolean
            SalSystem.SalTrace.SalEventLogSetName(name)
            Return True
        End Function

        Public Shared Sub SalEndTrace()
            SalSystem.SalTrace.SalEndTrace()
        End Sub

        Public Shared Sub SalStartTrace(nout As Long, ByRef filename As String, clear As Boolean)
            SalSystem.SalTrace.SalStartTrace(nout, filename, clear)
        End Sub

        Public Shared Sub SalComCleanupMode()
        End Sub

        Public Shared Function SalNetCompileAndEvaluate(strExpression As String, ByRef nError As SalDecimal, ByRef nErrorPos As SalDecimal, ByRef nReturn As SalDecimal, ByRef strReturn As String, ByRef dtReturn As SalDate, bInhibitErrors As Boolean, strContext As String) As Long
            Dim lookupWindow As IVarLookupWindow = Nothing
            ' No window is passed, so the expression is evaluated without window-scoped lookup,
            ' and the result comes straight from the evaluator.
            Return SalEvaluator.CompileAndEvaluate(strExpression, nError, nErrorPos, nReturn, strReturn, dtReturn, lookupWindow, bInhibitErrors, strContext)
        End Function

        ''' <summary>
        ''' Only severities 1, 2 and 4 are accepted, as error, warning and info. Any other value,
        ''' including 3, returns False and writes nothing.
        ''' </summary>
        Public Shared Function SalTrace(severity As Long, str As String) As Boolean
            Dim level As TraceLevel

            Select Case severity
                Case 1
                    level = TraceLevel.Error
                Case 2
                    level = TraceLevel.Warning
                Case 4
                    level = TraceLevel.Info
                Case Else
                    Return False
            End Select

            SalSystem.SalTrace.WriteLine("Sal", "SalTrace", str, level)

            Return True
        End Function

        ''' <summary>
        ''' Dispatches on the concrete array type to its Average. Nothing and unsupported types are
        ''' traced as warnings and give a NULL number, so a failed call is distinguishable from a
        ''' real average.
        ''' </summary>
        Public Shared Function ArrayAvg(obj As SalBaseArray) As SalDecimal
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "ArrayAvg", "Object is null", TraceLevel.Warning)
                Return SalDecimal.Null
            ElseIf TypeOf obj Is SalNumberArray Then
                Return DirectCast(obj, SalNumberArray).Average()
            ElseIf TypeOf obj Is SalNumericArray(Of SalDecimal) Then
                Return DirectCast(obj, SalNumericArray(Of SalDecimal)).Average()
            ElseIf TypeOf obj Is SalNumericArray(Of SalLong) Then
                Return DirectCast(obj, SalNumericArray(Of SalLong)).Average()
            ElseIf TypeOf obj Is SalNumericArray(Of Decimal) Then
                Return DirectCast(obj, SalNumericArray(Of Decimal)).Average()
            ElseIf TypeOf obj Is SalNumericArray(Of Long) Then
                Return DirectCast(obj, SalNumericArray(Of Long)).Average()
            Else
                SalSystem.SalTrace.WriteLine("Sal", "ArrayAvg", "Unexpected type encountered for arg 'obj'.", TraceLevel.Warning)
                Return SalDecimal.Null
            End If
        End Function

        Public Shared Function ArrayDimCount(obj As SalBaseArray, ByRef arg1 As SalDecimal) As Boolean
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "ArrayDimCount", "Object is null", TraceLevel.Warning)
                Return False
            Else
                ' The dimension count is the .NET Rank of the wrapped array.
                arg1 = CType(CDec(obj.Rank), SalDecimal)
                Return True
            End If
        End Function

        Public Shared Function ArrayGetLowerBound(obj As SalBaseArray, arg1 As Long, ByRef arg2 As SalDecimal) As Boolean
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "ArrayGetLowerBound", "Object is null", TraceLevel.Warning)
                Return False
            Else
                Return obj.GetLowerBound(arg1, arg2)
            End If
        End Function

        Public Shared Function ArrayGetUpperBound(obj As SalBaseArray, arg1 As Long, ByRef arg2 As SalDecimal) As Boolean
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "ArrayGetUpperBound", "Object is null", TraceLevel.Warning)
                Return False
            Else
                Return obj.GetUpperBound(arg1, arg2)
            End If
        End Function

        ''' <summary>
        ''' Native arrays support only dimension 1, which maps to .NET dimension 0; any other
        ''' dimension gives False. A 5-element zero-based array reports 4.
        ''' </summary>
        Public Shared Function ArrayGetUpperBound(nativeArray As Array, arg1 As Long, ByRef arg2 As SalDecimal) As Boolean
            Dim result As Boolean

            If nativeArray Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "ArrayGetUpperBound", "Object is null", TraceLevel.Warning)
                result = False
            ElseIf arg1 <> 1 Then
                result = False
            Else
                Try
                    arg2 = CType(CDec(nativeArray.GetUpperBound(0)), SalDecimal)
                Catch
                    Return False
                End Try

                result = True
            End If

            Return result
        End Function

        Public Shared Function ArrayIsEmpty(obj As SalBaseArray) As Boolean
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "ArrayIsEmpty", "Object is null", TraceLevel.Warning)
                Return False
            Else
                Return obj.IsEmpty
            End If
        End Function

        ''' <summary>
        ''' Same dispatch as ArrayAvg but through Maximum; the typed overloads below are chosen at
        ''' compile time when the argument's static type is already known.
        ''' </summary>
        Public Shared Function ArrayMax(obj As SalBaseArray) As SalDecimal
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "ArrayMax", "Object is null", TraceLevel.Warning)
                Return SalDecimal.Null
            ElseIf TypeOf obj Is SalNumberArray Then
                Return DirectCast(obj, SalNumberArray).Maximum()
            ElseIf TypeOf obj Is SalNumericArray(Of SalDecimal) Then
                Return DirectCast(obj, SalNumericArray(Of SalDecimal)).Maximum()
            ElseIf TypeOf obj Is SalNumericArray(Of SalLong) Then
                Return DirectCast(obj, SalNumericArray(Of SalLong)).Maximum()
            ElseIf TypeOf obj Is SalNumericArray(Of Decimal) Then
                Return DirectCast(obj, SalNumericArray(Of Decimal)).Maximum()
            ElseIf TypeOf obj Is SalNumericArray(Of Long) Then
                Return DirectCast(obj, SalNumericArray(Of Long)).Maximum()
            Else
                SalSystem.SalTrace.WriteLine("Sal", "ArrayMax", "Unexpected type encountered for arg 'obj'.", TraceLevel.Warning)
                Return SalDecimal.Null
            End If
        End Function

        Public Shared Function ArrayMax(obj As SalNumericArray(Of SalDecimal)) As SalDecimal
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "ArrayMax", "Object is null", TraceLevel.Warning)
                Return SalDecimal.Null
            Else
                Return obj.Maximum()
            End If
        End Function

        Public Shared Function ArrayMax(obj As SalNumericArray(Of SalLong)) As SalDecimal
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "ArrayMax", "Object is null", TraceLevel.Warning)
                Return SalDecimal.Null
            Else
                Return obj.Maximum()
            End If
        End Function

        ''' <summary>
        ''' Unlike ArrayMax, this overload takes Object, so a value that is not an array reaches the
        ''' final branch and is traced as an unexpected type.
        ''' </summary>
        Public Shared Function ArrayMin(obj As Object) As SalDecimal
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "ArrayMin", "Object is null", TraceLevel.Warning)
                Return SalDecimal.Null
            ElseIf TypeOf obj Is SalNumberArray Then
                Return DirectCast(obj, SalNumberArray).Minimum()
            ElseIf TypeOf obj Is SalNumericArray(Of SalDecimal) Then
                Return DirectCast(obj, SalNumericArray(Of SalDecimal)).Minimum()
            ElseIf TypeOf obj Is SalNumericArray(Of SalLong) Then
                Return DirectCast(obj, SalNumericArray(Of SalLong)).Minimum()
            ElseIf TypeOf obj Is SalNumericArray(Of Decimal) Then
                Return DirectCast(obj, SalNumericArray(Of Decimal)).Minimum()
            ElseIf TypeOf obj Is SalNumericArray(Of Long) Then
                Return DirectCast(obj, SalNumericArray(Of Long)).Minimum()
            Else
                SalSystem.SalTrace.WriteLine("Sal", "ArrayMin", "Unexpected type encountered for arg 'obj'.", TraceLevel.Warning)
                Return SalDecimal.Null
            End If
        End Function

        Public Shared Function ArrayMin(obj As SalNumericArray(Of SalDecimal)) As SalDecimal
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "ArrayMin", "Object is null", TraceLevel.Warning)
                Return SalDecimal.Null
            Else
                Return obj.Minimum()
            End If
        End Function

        Public Shared Function ArrayMin(obj As SalNumericArray(Of SalLong)) As SalDecimal
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "ArrayMin", "Object is null", TraceLevel.Warning)
                Return SalDecimal.Null
            Else
                Return obj.Minimum()
            End If
        End Function

        Public Shared Function ArraySetUpperBound(obj As SalBaseArray, arg1 As Long, arg2 As Long) As Boolean
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "ArraySetUpperBound", "Object is null", TraceLevel.Warning)
                Return False
            Else
                Return obj.SetUpperBound(arg1, arg2)
            End If
        End Function

        ''' <summary>
        ''' Returns a plain Decimal, so Nothing and unsupported types give 0, the same value as an
        ''' array that really sums to 0.
        ''' </summary>
        Public Shared Function ArraySum(obj As SalBaseArray) As Decimal
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "ArraySum", "Object is null", TraceLevel.Warning)
                Return Decimal.Zero
            ElseIf TypeOf obj Is SalNumberArray Then
                Return DirectCast(obj, SalNumberArray).Sum()
            ElseIf TypeOf obj Is SalNumericArray(Of Decimal) Then
                Return DirectCast(obj, SalNumericArray(Of Decimal)).Sum()
            ElseIf TypeOf obj Is SalNumericArray(Of Long) Then
                Return DirectCast(obj, SalNumericArray(Of Long)).Sum()
            ElseIf TypeOf obj Is SalNumericArray(Of SalDecimal) Then
                Return DirectCast(obj, SalNumericArray(Of SalDecimal)).Sum()
            ElseIf TypeOf obj Is SalNumericArray(Of SalLong) Then
                Return DirectCast(obj, SalNumericArray(Of SalLong)).Sum()
            Else
                SalSystem.SalTrace.WriteLine("Sal", "ArraySum", "Unexpected type encountered for arg 'obj'.", TraceLevel.Warning)
                Return Decimal.Zero
            End If
        End Function

        Public Shared Function MessageBeep(level As Long) As Boolean
            ' The level argument is not used; every call plays the same default beep.
            Beep()
            Return True
        End Function

        Public Shared Function DateQuarterBegin(obj As SalDate) As SalDate
            Return obj.QuarterBegin()
        End Function

        ''' <summary>
        ''' Writes the date as year-month-day-hour.minute.second.microseconds, always 26 characters,
        ''' and returns that length. A NULL date returns -1 and leaves arg1 unchanged.
        ''' </summary>
        Public Shared Function DateToStr(obj As SalDate, ByRef arg1 As String) As Long
            If obj.IsNull Then
                Return -1
            Else
                arg1 = obj.Value.ToString("yyyy-MM-dd-HH.mm.ss.ffffff")
                Return arg1.Length
            End If
        End Function

        Public Shared Function QueryArrayBounds(obj As SalBaseArray, ByRef arg1 As SalDecimal, ByRef arg2 As SalDecimal) As Long
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "QueryArrayBounds", "Object is null", TraceLevel.Warning)
                Return 0
            Else
                Return obj.QueryArrayBounds(arg1, arg2)
            End If
        End Function

        Public Shared Function QueryArrayBounds(obj As SalBaseArray, ByRef arg1 As SalLong, ByRef arg2 As SalLong) As Long
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "QueryArrayBounds", "Object is null", TraceLevel.Warning)
                Return 0
            Else
                Return obj.QueryArrayBounds(arg1, arg2)
            End If
        End Function

        Public Shared Function Quit() As Boolean
            ' Always throws; ProcessException treats this exception as an abort, so leaving the
            ' program through Quit shows no error dialog.
            Throw New SalQuitException()
        End Function

        Public Shared Function SetArrayBounds(obj As SalBaseArray, arg1 As Long, arg2 As Long) As Boolean
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "SetArrayBounds", "Object is null", TraceLevel.Warning)
                Return False
            Else
                Return obj.SetArrayBounds(arg1, arg2)
            End If
        End Function

        Public Shared Function StrLength(str As String) As Long
            If str Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "StrLength", "Object is null", TraceLevel.Warning)
                Return 0
            Else
                Return str.Length
            End If
        End Function

        Public Shared Function StrLengthB(str As String) As Long
            If str Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "StrLengthB", "Object is null", TraceLevel.Warning)
                Return 0
            Else
                ' Counts bytes in the platform's default encoding, so the result can exceed
                ' StrLength for characters that take more than one byte there.
                Return Encoding.Default.GetByteCount(str)
            End If
        End Function

        Public Shared Function StrLower(obj As String, ByRef arg1 As String) As Long
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "StrLower", "Object is null", TraceLevel.Warning)
                Return 0
            Else
                ' Lower-casing uses the current culture, and the length of the result is returned.
                arg1 = obj.ToLower()
                Return arg1.Length
            End If
        End Function

        Public Shared Function StrLowerX(obj As String) As String
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "StrLowerX", "Object is null", TraceLevel.Warning)
                Return String.Empty
            Else
                Return obj.ToLower()
            End If
        End Function

        Public Shared Function StrRight(obj As String, arg1 As Long, ByRef arg2 As String) As Long
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "StrRight", "Object is null", TraceLevel.Warning)
                Return 0
            Else
                arg2 = SalString.RightX(obj, arg1)
                Return arg2.Length
            End If
        End Function

        Public Shared Function StrUpper(obj As String, ByRef arg1 As String) As Long
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "StrUpper", "Object is null", TraceLevel.Warning)
                Return 0
            Else
                arg1 = obj.ToUpper()
                Return arg1.Length
            End If
        End Function

        Public Shared Function StrUpperX(obj As String) As String
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "StrUpperX", "Object is null", TraceLevel.Warning)
                Return String.Empty
            Else
                Return obj.ToUpper()
            End If
        End Function

        Public Shared Function StrLeftX(obj As String, arg1 As Long) As String
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "StrLeftX", "Object is null", TraceLevel.Warning)
                Return String.Empty
            Else
                ' The count is clamped to the string's length, so "Hello" with 3 gives "Hel", with
                ' 10 gives "Hello" and with -1 gives an empty string.
                Return obj.Substring(0, CInt(Math.Max(0, Math.Min(arg1, obj.Length))))
            End If
        End Function

        Public Shared Function StrMidX(obj As String, arg1 As Long, arg2 As Long) As String
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "StrMidX", "Object is null", TraceLevel.Warning)
                Return String.Empty
            Else
                ' The part from offset arg1 (0 first) of length arg2, cut at the end of the string.
                Dim start As Integer = CInt(Math.Max(0, Math.Min(arg1, obj.Length)))
                ' "Hello" with 1 and 3 gives "ell"; with 4 and 10 gives "o"; and a start of 9 is
                ' clamped to 5, which gives an empty string.
                Return obj.Substring(start, CInt(Math.Max(0, Math.Min(arg2, obj.Length - start))))
            End If
        End Function

        Public Shared Function StrRightX(obj As String, arg1 As Long) As String
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "StrRightX", "Object is null", TraceLevel.Warning)
                Return String.Empty
            Else
                Return SalString.RightX(obj, arg1)
            End If
        End Function

        ''' <summary>
        ''' The offset (0 first) of the first arg1 in obj, ignoring case; -1 when it is not there.
        ''' </summary>
        Public Shared Function StrScan(obj As String, arg1 As String) As Long
            If obj Is Nothing OrElse arg1 Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "StrScan", "Object is null", TraceLevel.Warning)
                Return -1
            Else
                ' "Hello" with "LL" gives 2, and an empty arg1 gives 0.
                Return obj.IndexOf(arg1, StringComparison.OrdinalIgnoreCase)
            End If
        End Function

        Public Shared Function StrToDate(obj As String) As SalDate
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "StrToDate", "Object is null", TraceLevel.Warning)
                Return SalDate.Null
            Else
                Return SalDate.StringToDate(obj)
            End If
        End Function

        Public Shared Function StrToNumber(obj As String) As SalDecimal
            If obj Is Nothing Then
                SalSystem.SalTrace.WriteLine("Sal", "StrToNumber", "Object is null", TraceLevel.Warning)
                Return SalDecimal.Null
            Else
                ' Parsing rules, and what happens with text that is not a number, depend on
                ' SalDecimal.Parse.
                Return SalDecimal.Parse(obj)
            End If
        End Function

        ''' <summary>
        ''' The number with arg1 decimal places; NULL gives an empty string.
        ''' </summary>
        Public Shared Function NumberToStrX(obj As SalDecimal, arg1 As Long) As String
            If obj.IsNull Then
                Return String.Empty
            Else
                ' The "F" format rounds to the given number of places in the current culture, and
                ' negative counts become 0. With a period as decimal separator, 3.14159 and 2 give
                ' "3.14", and 2.5 with 0 gives "3".
                Return CType(obj, Decimal).ToString("F" & Math.Max(0, arg1).ToString(), CultureInfo.CurrentCulture)
            End If
        End Function

        ''' <summary>
        ''' The number in the picture arg1 (a .NET number format such as "#0.00"); NULL gives an
        ''' empty string.
        ''' </summary>
        Public Shared Function FmtFormatNumber(obj As SalDecimal, arg1 As String) As String
            If obj.IsNull Then
                Return String.Empty
            Else
                ' Formatting is delegated to the picture formatter with the default country
                ' setting.
                Return SalFormat.FormatNumber(CType(obj, Decimal), SalFormat.Format.FMT_Picture, arg1, SalFormat.Country.Default)
            End If
        End Function

        ''' <summary>
        ''' Assembly-level marker whose theBuildType value SalIsDotNet reads from the entry
        ''' assembly; values 1 to 5 select a target kind.
        ''' </summary>
        <AttributeUsage(AttributeTargets.Assembly)>
        Public Class BuildTypeAttribute
            Inherits Attribute

            Public theBuildType As Long

            Public Sub New(ByVal buildType As Long)
                theBuildType = buildType
            End Sub
        End Class

    End Class

End Namespace
