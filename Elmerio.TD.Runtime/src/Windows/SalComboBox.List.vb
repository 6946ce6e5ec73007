' Implements the list half of a combo box that emulates SAL list calls on top of the base Items
' collection, where each entry is a VisComboRecord holding display text and a data value of 0.
' Most methods catch every exception, log it through SalTrace and answer with -1, False or an
' empty string instead of throwing, so callers must check return values. Selection changes made
' from code are wrapped in m_bIndexChangedByCode, a flag shared with the rest of the class. Files
' fills the list from a directory and records it in m_FilesDir, which QueryFile later reads, so
' QueryFile only resolves names against a listing after Files has run. The Populate overloads all
' funnel into the four-argument form that fills the list from SQL rows.
Option Strict Off
Option Explicit On

Imports System.Windows

Imports System.IO
Imports System.Security
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Database

Namespace Windows

    Partial Public Class SalComboBox
        Inherits Elmerio.TD.Runtime.Wpf.Emulation.ComboBox
        Implements ISalList, ISalField, IMessageable, Elmerio.TD.Runtime.SalSystem.IVarLookupFieldString, ISalDragDrop

#Region " ISalList Implementation"
        ' Special case for ComboBox, to change selected item without raising an event

        ' Are the items in the list sorted

        Private m_TabsArray As SalDecimalArray
        ''' <summary>
        ''' Tab stops kept by the two SetTabs overloads, one field per argument type; an empty array
        ''' leaves the previous value in place.
        ''' </summary>
        Private m_TabsNumArray As SalNumericArray(Of SalDecimal)
        ' The directory that Files last listed; QueryFile resolves the bare names it added there.
        Private m_FilesDir As String

#Region " Methods "

#Region " Data Access "

        ''' <summary>
        ''' Accepts positions 0 through Count, where Count appends, and -1, which appends through
        ''' Items.Add; any other index returns -1. Example with 3 items: Insert(3, s) returns 3,
        ''' Insert(-1, s) returns the index Add reports, and Insert(5, s) returns -1 with nothing
        ''' added.
        ''' </summary>
        Public Function [Insert](ByVal intIndex As Long, ByVal strInsert As String) As Long Implements ISalList.Insert
            Try
                ' Check if there is an input mask on the list field if so enforce the mask.
                If (m_strMask <> String.Empty) Then
                    SalFormat.ApplyMask(strInsert, m_strMask)
                End If

                ' Obv hardcoded to 0 as we are using column 2 for data and column 1 for index
                Dim intData As Integer
                ' Every record built here carries data value 0.
                intData = 0
                Dim cbr As New VisComboRecord(Me, strInsert, intData)

                Me.Refresh()
                ' The upper bound is inclusive because inserting at Count is a valid append.
                If (intIndex >= 0 And intIndex <= Me.Items.Count) Then
                    Me.Items.Insert(intIndex, cbr)
                    Return intIndex
                ElseIf intIndex = -1 Then
                    Return Me.Items.Add(cbr)
                End If

                Return -1
            Catch oEx As ArgumentOutOfRangeException
                SalTrace.WriteLine("SalComboBox", "Insert", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Error)
                Return -1
            Catch oEx As ArgumentNullException
                SalTrace.WriteLine("SalComboBox", "Insert", "The argument was a null reference.", TraceLevel.Error)
                Return -1
            Catch oEx As Exception
                SalTrace.WriteLine("SalComboBox", "Insert", "Exception occured: " + oEx.Message, TraceLevel.Error)
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Returns the number of items left rather than the removed index, for example 3 after
        ''' deleting one of 4; a bad index makes RemoveAt throw, which is logged and turned into -1.
        ''' </summary>
        Public Function [Delete](ByVal intIndex As Long) As Long Implements ISalList.Delete
            Try
                Me.Refresh()
                Me.Items.RemoveAt(intIndex)

                Return Me.Items.Count
            Catch oEx As Exception
                SalTrace.WriteLine("SalComboBox", "Delete", "Exception occured: " + oEx.Message, TraceLevel.Error)
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Accepts -1 through Count-1. -1 clears the selection and returns False, a real index
        ''' selects it and returns True, and any other index skips the assignment and falls to the
        ''' end of the function, which returns the default False.
        ''' </summary>
        Public Function [SetSelect](ByVal intIndex As Long) As Boolean Implements ISalList.SetSelect
            Try
                Me.Refresh()
                If (intIndex > -2) And (intIndex < Me.Items.Count) Then

                    ' Mark this as code activated
                    m_bIndexChangedByCode = True
                    ' The flag is raised only around this assignment and is reset in the Catch as
                    ' well, so an exception cannot leave later user selections looking
                    ' code-driven.
                    Me.SelectedIndex = intIndex
                    m_bIndexChangedByCode = False

                    If intIndex > -1 Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Catch oEx As Exception
                SalTrace.WriteLine("SalComboBox", "SetSelect", "Exception occured: " + oEx.Message, TraceLevel.Error)
                Me.m_bIndexChangedByCode = False
                Return False
            End Try

        End Function

        Public Function [QuerySelection]() As Long Implements ISalList.QuerySelection
            Try
                Me.Refresh()
                Return Me.SelectedIndex
            Catch oEx As Exception
                SalTrace.WriteLine("SalComboBox", "QuerySelection", "Exception occured: " + oEx.Message, TraceLevel.Error)
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Returns the text length and passes the text back through strText; for an out-of-range
        ''' index it returns -1 and leaves strText as the caller supplied it.
        ''' </summary>
        Public Function [QueryText](ByVal intIndex As Long, ByRef strText As String) As Long Implements ISalList.QueryText
            Try
                If intIndex < 0 OrElse intIndex >= Me.Items.Count Then
                    Return -1
                End If

                Me.Refresh()
                ' DirectCast assumes every item is a VisComboRecord; any other item type throws,
                ' and the Catch turns that into -1.
                Dim cbr As VisComboRecord = DirectCast(Me.Items.Item(intIndex), VisComboRecord)
                strText = cbr.Text
                Return strText.Length
            Catch oEx As Exception
                SalTrace.WriteLine("SalComboBox", "QueryText", "Exception occured: " + oEx.Message, TraceLevel.Error)
                Return -1
            End Try
        End Function
        ''' <summary>
        ''' Same lookup as QueryText, but the text is the return value and an empty string stands
        ''' for both an out-of-range index and an error.
        ''' </summary>
        Public Function [QueryTextX](ByVal intIndex As Long) As String Implements ISalList.QueryTextX
            Dim strText As String = String.Empty
            Try
                Me.Refresh()
                If intIndex > -1 AndAlso intIndex < Me.Items.Count Then
                    Dim cbr As VisComboRecord = DirectCast(Me.Items.Item(intIndex), VisComboRecord)
                    strText = cbr.Text
                End If
            Catch oEx As Exception
                SalTrace.WriteLine("SalComboBox", "QueryTextX", "Exception occured: " + oEx.Message, TraceLevel.Error)
            End Try

            Return strText
        End Function


        ''' <summary>
        ''' Returns -1 for an index outside 0 through Count-1, otherwise the length of the record
        ''' text.
        ''' </summary>
        Public Function [QueryTextLength](ByVal intIndex As Long) As Long Implements ISalList.QueryTextLength
            Try
                If intIndex < 0 OrElse intIndex >= Me.Items.Count Then
                    Return -1
                End If

                Me.Refresh()
                Dim cbr As VisComboRecord = DirectCast(Me.Items.Item(intIndex), VisComboRecord)
                Return cbr.Text.Length
            Catch oEx As Exception
                SalTrace.WriteLine("SalComboBox", "QueryTextLength", "Exception occured: " + oEx.Message, TraceLevel.Error)
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Case-insensitive prefix search that starts after intIndexStart, wraps around to the top,
        ''' and then retries with a leading "[" so bracketed entries such as the directory names
        ''' added by Files can match. Returns the matched index, which is also selected, or -1; an
        ''' empty search text returns -1 at once.
        ''' </summary>
        Public Function [SelectString](ByVal intIndexStart As Long, ByVal strTextToSelect As String) As Long Implements ISalList.SelectString
            Dim intSelect As Long = -1
            Try
                If strTextToSelect = String.Empty Then
                    Return intSelect
                End If

                ' A start of -2 or lower skips all searching, so the result is -1 and only the
                ' empty-text reset below can apply.
                If intIndexStart > -2 Then
                    Dim intIndexStart2 As Integer = intIndexStart

                    ' A start at or past the end is reset so the scan begins at 0. Example with 5
                    ' items and start 2: the first loop scans 3 to 4, the wrap loop scans 0 to 2;
                    ' start -1 scans 0 to 4 and the wrap loop runs zero times.
                    If intIndexStart2 >= Me.Items.Count Then
                        intIndexStart2 = -1
                    End If
                    intIndexStart2 = intIndexStart2 + 1
                    Me.Refresh()

                    ' Put to uppercase
                    strTextToSelect = strTextToSelect.ToUpper()

                    ' Only the search text is uppercased here; each record's text is uppercased
                    ' during the comparison, giving a case-insensitive match.
                    Dim iUpperVal As Integer = Me.Items.Count - 1

                    For i As Integer = intIndexStart2 To iUpperVal
                        Dim rec As VisComboRecord = DirectCast(Me.Items.Item(i), VisComboRecord)

                        If rec.Text.ToUpper.StartsWith(strTextToSelect) = True Then
                            intSelect = i

                            ' Mark this as code activated
                            m_bIndexChangedByCode = True
                            Me.SelectedIndex = i
                            m_bIndexChangedByCode = False
                            Exit For
                        End If
                    Next

                    If intSelect = -1 Then
                        ' The wrap pass ends at the start position itself, so the item at
                        ' intIndexStart is examined last.
                        Dim iFalseUpperBound As Integer = intIndexStart2 - 1

                        For i As Integer = 0 To iFalseUpperBound
                            Dim rec As VisComboRecord = DirectCast(Me.Items.Item(i), VisComboRecord)

                            If rec.Text.ToUpper.StartsWith(strTextToSelect) = True Then
                                intSelect = i

                                ' Mark this as code activated
                                m_bIndexChangedByCode = True
                                Me.SelectedIndex = i
                                m_bIndexChangedByCode = False
                                Exit For
                            End If
                        Next
                    End If

                    'Sal says it ignores the [] so if still not found look through brackets.
                    If intSelect = -1 Then

                        ' Third pass scans the whole list from 0 and matches text that begins with
                        ' "[" followed by the search text, so searching "DOCS" finds an entry
                        ' "[DOCS]".
                        Dim strWithBrackets As String = "[" + strTextToSelect

                        For i As Integer = 0 To Me.Items.Count - 1
                            Dim rec As VisComboRecord = DirectCast(Me.Items.Item(i), VisComboRecord)

                            If rec.Text.ToUpper.StartsWith(strWithBrackets) = True Then
                                intSelect = i

                                ' Mark this as code activated
                                m_bIndexChangedByCode = True
                                Me.SelectedIndex = i
                                m_bIndexChangedByCode = False
                                Exit For
                            End If
                        Next
                    End If
                End If

                ' Chek against something selected and selected index to avoid assigning
                ' string.empty to the combobox all the time.
                If intSelect = -1 AndAlso Me.SelectedIndex = -1 Then
                    ' Only runs when nothing matched and nothing is selected, so an existing
                    ' selection's text stays as it is.
                    Me.Text = String.Empty
                End If

                Return intSelect
            Catch oEx As Exception
                SalTrace.WriteLine("SalComboBox", "SelectString", "Exception occured: " + oEx.Message, TraceLevel.Error)
                Me.m_bIndexChangedByCode = False
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' True only when intIndex is the current selection; an index outside 0 through Count-1
        ''' falls to the end of the function and returns the default False.
        ''' </summary>
        Public Function [QueryState](ByVal intIndex As Long) As Boolean Implements ISalList.QueryState
            Try
                Me.Refresh()
                Dim iSelected As Integer = Me.SelectedIndex
                ' And evaluates both comparisons here, which is harmless because neither has side
                ' effects.
                If intIndex > -1 And intIndex < Me.Items.Count Then
                    If iSelected = intIndex Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Catch oEx As Exception
                SalTrace.WriteLine("SalComboBox", "QueryState", "Exception occured: " + oEx.Message, TraceLevel.Error)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Empties the items and the edit text together; SelectedIndex is not set explicitly.
        ''' </summary>
        Public Function [Clear]() As Boolean Implements ISalList.Clear
            Try
                Me.Items.Clear()
                ' MyBase.Text writes the base property directly, bypassing any Text override in
                ' this class.
                MyBase.Text = String.Empty

                Return True
            Catch oEx As Exception
                SalTrace.WriteLine("SalComboBox", "Clear", "Exception occured: " + oEx.Message, TraceLevel.Error)
                Return False
            End Try
        End Function

        Public Function [SetTabs](ByVal arrTabStops As SalDecimalArray) As Boolean Implements ISalList.SetTabs
            Try
                ' In SAL, if the size < 1 no fields are considered tab
                ' stops (including first field).
                If arrTabStops.Count = 0 Then
                    ' An empty array is rejected and the previously stored tab stops remain in
                    ' effect; a Nothing array throws on Count and is also answered with False.
                    Return False
                End If

                Me.m_TabsArray = arrTabStops
                Return True
            Catch oEx As Exception
                SalTrace.WriteLine("SalComboBox", "SetTabs", "Exception occured: " + oEx.Message, TraceLevel.Error)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Same rule as the SalDecimalArray overload, but stores into the separate numeric-array
        ''' field.
        ''' </summary>
        Public Function [SetTabs](ByVal arrTabStops As SalNumericArray(Of SalDecimal)) As Boolean Implements ISalList.SetTabs
            Try
                ' In SAL, if the size < 1 no fields are considered tab
                ' stops (including first field).
                If arrTabStops.Count = 0 Then
                    Return False
                End If

                Me.m_TabsNumArray = arrTabStops
                Return True
            Catch oEx As Exception
                SalTrace.WriteLine("SalComboBox", "SetTabs", "Exception occured: " + oEx.Message, TraceLevel.Error)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Lists the directory named by strReceivePathName, writes its full path into path and
        ''' m_FilesDir, and refills the list with file names filtered by the fileAttrs bits, then
        ''' optionally bracketed subdirectories and bracketed drive names. The same numbers test
        ''' both fileAttrs and each file's Attributes.
        ''' </summary>
        Public Function [Files](ByVal path As SalTextBoxString, ByRef strReceivePathName As String, ByVal fileAttrs As Long) As Boolean Implements ISalList.Files
            Try
                ' GetFiles runs before Clear, so a directory that cannot be read fails into a
                ' Catch with the old list contents still in place.
                Dim dirInfo As New DirectoryInfo(strReceivePathName)
                Dim arrFiles As FileInfo() = dirInfo.GetFiles()

                path.Value = dirInfo.FullName
                m_FilesDir = dirInfo.FullName

                ' Clear also empties the edit text before the new listing is added.
                Me.Clear()

                ' When bit 16384 is set in fileAttrs, no files are listed at all, only drives and,
                ' if requested, directories.
                If (fileAttrs And 16384) = 0 Then
                    For i As Integer = 0 To arrFiles.GetUpperBound(0)
                        Dim bValid As Boolean
                        bValid = False

                        ' The ElseIf chain picks the first matching rule: a file qualifies if it
                        ' carries a bit the caller asked for (32, 2, 8192, 1 or 4). The
                        ' post-filters below can still exclude it.
                        If (fileAttrs And 32) = 32 AndAlso ((arrFiles(i).Attributes And 32) = 32) Then
                            bValid = True
                        ElseIf (fileAttrs And 2) = 2 AndAlso ((arrFiles(i).Attributes And 2) = 2) Then
                            ' Matches with at least the hidden criteria
                            bValid = True
                        ElseIf (fileAttrs And 2) = 0 AndAlso ((arrFiles(i).Attributes And 2) = 2) Then

                            'In SAL, hidden files are not retrieved if the fileAttrs parameter
                            ' does not specify the TF_HIDDEN flag
                            bValid = False
                        ElseIf (fileAttrs And 8192) = 8192 AndAlso ((arrFiles(i).Attributes And 8192) = 8192) Then
                            bValid = True
                        ElseIf (fileAttrs And 1) = 1 AndAlso ((arrFiles(i).Attributes And 1) = 1) Then
                            ' Returns as readonly file with any extra attributes
                            bValid = True
                        ElseIf (fileAttrs And 4) = 4 AndAlso ((arrFiles(i).Attributes And 4) = 4) Then
                            bValid = True
                        ElseIf (fileAttrs And 32768) <> 32768 AndAlso (arrFiles(i).Attributes = 0 OrElse arrFiles(i).Attributes = FileAttributes.Normal OrElse arrFiles(i).Attributes = FileAttributes.Archive) Then
                            bValid = True
                        ElseIf fileAttrs = 0 AndAlso ((arrFiles(i).Attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly) Then
                            bValid = True
                        End If

                        ' Post-filters override the chain: requesting bit 8192 limits the listing
                        ' to files that have it, and a file with bit 4 is dropped unless 4 is
                        ' requested.
                        If (fileAttrs And 8192) = 8192 AndAlso ((arrFiles(i).Attributes And 8192) = 0) Then
                            bValid = False
                        End If

                        If (fileAttrs And 4) = 0 AndAlso ((arrFiles(i).Attributes And 4) <> 0) Then
                            bValid = False
                        End If

                        ' In SAL, hidden files are not retrieved if the fileAttrs parameter
                        ' does not specify the TF_HIDDEN flag
                        If (fileAttrs And 2) = 0 AndAlso ((arrFiles(i).Attributes And 2) = 2) Then
                            bValid = False
                        End If

                        If bValid Then
                            Dim rec As New VisComboRecord(Me, arrFiles(i).Name, 0)
                            Me.Items.Add(rec)
                        End If
                    Next
                End If

                ' Bit 16 adds each subdirectory as "[name]", skipping directories with the hidden
                ' bit 2, and then always appends "[..]", even when the listed directory is a drive
                ' root.
                If (fileAttrs And 16) = 16 Then
                    Dim arrDirs As DirectoryInfo() = dirInfo.GetDirectories()
                    For i As Integer = 0 To arrDirs.GetUpperBound(0)
                        If (arrDirs(i).Attributes And 2) = 0 Then
                            Dim rec As New VisComboRecord(Me, "[" + arrDirs(i).Name + "]", 0)
                            Me.Items.Add(rec)
                        End If
                    Next

                    Dim recUp As New VisComboRecord(Me, "[..]", 0)
                    Me.Items.Add(recUp)
                End If

                If (fileAttrs And 16384) = 16384 Then
                    Dim arrDrives As String() = Environment.GetLogicalDrives()
                    For i As Integer = 0 To arrDrives.GetUpperBound(0)
                        ' Each drive root is shown in "[-X-]" form, so "C:\" becomes "[-C-]".
                        Dim rec As New VisComboRecord(Me, "[-" + arrDrives(i).Replace(":\", "") + "-]", 0)
                        Me.Items.Add(rec)
                    Next
                End If

                Return True
            Catch oEx As FileNotFoundException
                SalTrace.WriteLine("SalListBox", "Files", "Target file does not exist.", TraceLevel.Error)
                Return False
            Catch oEx As IOException
                SalTrace.WriteLine("SalListBox", "Files", "Pathname is invalid or contains wildcards.", TraceLevel.Error)
                Return False
            Catch oEx As SecurityException
                SalTrace.WriteLine("SalListBox", "Files", "The caller does not have the required permission.", TraceLevel.Error)
                Return False
            Catch oEx As UnauthorizedAccessException
                SalTrace.WriteLine("SalListBox", "Files", "The caller does not have the required permission.", TraceLevel.Error)
                Return False
            Catch oEx As ArgumentNullException
                SalTrace.WriteLine("SalListBox", "Files", "FileName is a null reference.", TraceLevel.Error)
                Return False
            Catch oEx As ArgumentException
                SalTrace.WriteLine("SalListBox", "Files", "Pathname is empty or contains invalid characters.", TraceLevel.Error)
                Return False
            Catch oEx As IndexOutOfRangeException
                SalTrace.WriteLine("SalListBox", "Files", "Index Out Of Range Exception occured.", TraceLevel.Error)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Combines the selected entry's text with m_FilesDir and returns True with that file's
        ''' parent directory when the directory exists; otherwise strPath receives the bare entry
        ''' text and the result is False.
        ''' </summary>
        Public Function QueryFile(ByRef strPath As String) As Boolean Implements ISalList.QueryFile
            Try
                ' With nothing selected, rec is Nothing and reading Text throws; the general Catch
                ' then sets strPath to an empty string.
                Dim rec As VisComboRecord = DirectCast(Me.SelectedItem, VisComboRecord)
                Dim sFile As String = rec.Text
                ' A relative entry text is resolved against the directory that Files last listed,
                ' or against the process's current directory when Files has not filled the list.
                Dim fileInfo As New FileInfo(System.IO.Path.Combine(If(m_FilesDir, String.Empty), sFile))
                ' For a plain file name this is m_FilesDir itself; if the entry text is a rooted
                ' path, Path.Combine ignores m_FilesDir and the entry's own folder is used.
                Dim sDir As String = fileInfo.DirectoryName
                Dim dirInfo As New DirectoryInfo(sDir)
                If dirInfo.Exists Then
                    strPath = sDir
                    Return True
                End If

                strPath = sFile

                Return False
            Catch oEx As SecurityException
                SalTrace.WriteLine("SalComboBox", "QueryFile", "The caller does not have the required permission.", TraceLevel.Error)
                strPath = String.Empty
                Return False
            Catch oEx As ArgumentNullException
                SalTrace.WriteLine("SalComboBox", "QueryFile", "FileName is a null reference.", TraceLevel.Error)
                strPath = String.Empty
                Return False
            Catch oEx As Exception
                SalTrace.WriteLine("SalComboBox", "QueryFile", "Exception occured: " + oEx.Message, TraceLevel.Error)
                strPath = String.Empty
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Defaults to no context and no error exception; see the four-argument overload.
        ''' </summary>
        Public Function Populate(ByVal dbHandle As SqlHandle, ByVal query As SqlStatement) As Boolean Implements ISalList.Populate
            Return Populate(dbHandle, query, Nothing, False)
        End Function

        Public Function Populate(ByVal dbHandle As SqlHandle, ByVal query As SqlStatement, ByVal hContext As SalContext) As Boolean Implements ISalList.Populate
            Return Populate(dbHandle, query, hContext, False)
        End Function

        Public Function Populate(ByVal dbHandle As SqlHandle, ByVal query As SqlStatement, ByVal useErrException As Boolean) As Boolean Implements ISalList.Populate
            Return Populate(dbHandle, query, Nothing, useErrException)
        End Function

        ''' <summary>
        ''' Clears the list, runs the statement on dbHandle, and adds one record per fetched row,
        ''' joining that row's into-values with tab characters. Returns True after all rows are
        ''' fetched, and False if execution fails, an into-value cannot be read, or an exception
        ''' occurs.
        ''' </summary>
        Public Function Populate(ByVal dbHandle As SqlHandle, ByVal query As SqlStatement, ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean Implements ISalList.Populate
            Dim nFetchResult As SalLong
            Dim strCurrRow As String = String.Empty
            Dim strToInsert As String = String.Empty

            Try
                ' Items are cleared before execution, so a failed query leaves the list empty, not
                ' as it was.
                Me.Items.Clear()

                Dim selStatement As SqlStatement
                If query Is Nothing Then
                    ' A Nothing query reuses the handle's current statement.
                    selStatement = dbHandle.CurrentStatement
                Else
                    selStatement = query
                End If

                If dbHandle.PrepareAndExecute(selStatement, hContext, useErrException) Then
                    While dbHandle.FetchNext(nFetchResult, hContext, useErrException)
                        Dim intNumIntos As Integer = selStatement.NumIntos

                        For intCol As Integer = 1 To intNumIntos
                            If selStatement.GetInto(intCol, strCurrRow) Then
                                strToInsert = strToInsert + strCurrRow + vbTab
                            Else
                                ' Returning here leaves the rows already added in the list and
                                ' skips the sort step.
                                Return False
                            End If
                        Next

                        ' Drops only the single trailing tab, so a row "A","B" becomes "A" & vbTab
                        ' & "B"; a row with no into-values stays empty because Mid of an empty
                        ' string returns an empty string.
                        If Mid(strToInsert, strToInsert.Length, 1) = vbTab Then
                            strToInsert = Mid(strToInsert, 1, strToInsert.Length - 1)
                        End If

                        Dim intData As Integer
                        intData = 0
                        Dim cbr As New VisComboRecord(Me, strToInsert, intData)
                        Me.Items.Add(cbr)

                        strToInsert = String.Empty
                    End While

                    If m_bSorted Then
                        ' Sorted is switched on and straight back off, so the base is left
                        ' unsorted for later inserts; the Catch resets it to False for the same
                        ' reason.
                        MyBase.Sorted = True
                        MyBase.Sorted = False
                    End If

                    selStatement = Nothing
                    Return True
                End If

                Return False
            Catch oEx As Exception
                MyBase.Sorted = False
                SalTrace.WriteLine("SalComboBox", "Populate", "Exception occured: " + oEx.Message, TraceLevel.Error)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns the item count, or -1 if reading it throws.
        ''' </summary>
        Public Function QueryCount() As Long Implements ISalList.QueryCount
            Try
                Me.Refresh()
                Return Me.Items.Count
            Catch oEx As Exception
                SalTrace.WriteLine("SalComboBox", "QueryCount", "Exception occured: " + oEx.Message, TraceLevel.Error)
                Return -1
            End Try
        End Function

#End Region

        ''' <summary>
        ''' bRedraw is not consulted; the call always refreshes and reports True unless Refresh
        ''' throws.
        ''' </summary>
        Public Function Redraw(ByVal bRedraw As Boolean) As Boolean Implements ISalList.Redraw
            Try
                Me.Refresh()
                Return True
            Catch oEx As Exception
                SalTrace.WriteLine("SalComboBox", "Redraw", "Exception occured: " + oEx.Message, TraceLevel.Error)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Clears the selection directly without setting m_bIndexChangedByCode and always returns
        ''' True.
        ''' </summary>
        Public Function VisListClearSelection() As Boolean Implements ISalList.VisListClearSelection
            Me.SelectedIndex = -1

            Return True
        End Function

        Public Function VisListDeleteSelected() As Long Implements ISalList.VisListDeleteSelected
            Try
                ' With nothing selected, SelectedIndex is -1, RemoveAt throws inside Delete, and
                ' -1 comes back; on success the remaining item count is returned.
                Dim iRet As Long = Me.Delete(Me.SelectedIndex)

                If iRet < 0 Then
                    Return -1
                Else
                    Return iRet
                End If
            Catch oEx As Exception
                SalTrace.WriteLine("SalComboBox", "VisListDeleteSelected", "Exception occured: " + oEx.Message, TraceLevel.Error)
            End Try
        End Function


        ''' <summary>
        ''' Returns -1 for every index.
        ''' </summary>
        Public Function VisListGetFlags(ByVal nIdx As Long) As Long Implements ISalList.VisListGetFlags
            Return -1
        End Function

        Public Function VisListAddPicture(ByVal sText As String, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer) As Long Implements ISalList.VisListAddPicture
            Return VisListAddPictureValue(sText, hPicNormal, hPicSelect, 0)
        End Function
        ''' <summary>
        ''' Relies on VisListAddValue returning the new record's position to locate it and attach
        ''' both image indices; the returned value is that same position.
        ''' </summary>
        Public Function VisListAddPictureValue(ByVal sText As String, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer, ByVal value As Long) As Long Implements ISalList.VisListAddPictureValue
            Dim lIndex As Long = VisListAddValue(sText, value)
            Dim cbr As VisComboRecord = DirectCast(Me.Items.Item(lIndex), VisComboRecord)
            cbr.ImageIndex = hPicNormal
            cbr.SelectedImageIndex = hPicSelect

            Return lIndex
        End Function

        ''' <summary>
        ''' Returns False and leaves both output arguments unchanged for an index outside 0 through
        ''' Count-1.
        ''' </summary>
        Public Function VisListGetPicture(ByVal index As Long, ByRef hPicNormal As Integer, ByRef hPicSelect As Integer) As Boolean Implements ISalList.VisListGetPicture
            If index < 0 Or index >= Me.Items.Count Then
                Return False
            End If

            Dim cbr As VisComboRecord = DirectCast(Me.Items.Item(index), VisComboRecord)
            hPicNormal = cbr.ImageIndex
            hPicSelect = cbr.SelectedImageIndex
            Return True
        End Function

        Public Function VisListInsertPicture(ByVal index As Long, ByVal sText As String, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer) As Long Implements ISalList.VisListInsertPicture
            Return VisListInsertPictureValue(index, sText, hPicNormal, hPicSelect, 0)
        End Function
        Public Function VisListInsertPictureValue(ByVal index As Long, ByVal sText As String, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer, ByVal value As Long) As Long Implements ISalList.VisListInsertPictureValue
            VisListInsertValue(index, sText, value)
            ' An index of -1 is treated as an append, so the images go onto the last record.
            ' Example: with 4 items, inserting at -1 updates the record at 3.
            Dim lPos As Long = If(index = -1, Me.Items.Count - 1, index)
            Dim cbr As VisComboRecord = DirectCast(Me.Items.Item(lPos), VisComboRecord)
            cbr.ImageIndex = hPicNormal
            cbr.SelectedImageIndex = hPicSelect
            ' Returns the requested index, not the computed position, so an append reports -1.
            Return index
        End Function

#End Region

#End Region

    End Class
End Namespace
