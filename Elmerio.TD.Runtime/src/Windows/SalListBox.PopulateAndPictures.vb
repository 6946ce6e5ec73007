' Implements the list-handling, file-listing, SQL-population and picture parts of the ISalList
' contract on a list box built on the WPF emulation ListBox, with items stored as VisRecord
' objects that carry text, an integer value and image indexes. Most members report failure through
' their return value (False, -1 or 0) and trace a message rather than throwing. Files fills the
' list from a directory and remembers it in m_FilesDir, which QueryFile later combines with the
' selected entry, so Files must run first for QueryFile to resolve names against that directory.
' Both SetTabs overloads share one lazily created StringFormat, and Populate rebuilds the list
' from fetched SQL rows, joining each row's columns with tabs.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Controls
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Systemm = Elmerio.TD.Runtime.SalSystem
Imports Namespace_DotSal = Elmerio.TD.Runtime

Namespace Windows

    Partial Public Class SalListBox
        Inherits Elmerio.TD.Runtime.Wpf.Emulation.ListBox
        Implements ISalDragDrop, ISalList, IMessageable

#Region "Member Variables"
        ''' <summary>
        ''' Last array given to the SalNumericArray overload of SetTabs, stored even when it is
        ''' empty.
        ''' </summary>
        Private m_TabsNumArray As Systemm.SalNumericArray(Of Systemm.SalDecimal)
        ''' <summary>
        ''' Tab stops shared by both SetTabs overloads; stays Nothing until SetTabs first receives a
        ''' non-empty array.
        ''' </summary>
        Private m_strfmtSetTabs As StringFormat
#End Region


        ''' <summary>
        ''' Finds, case-insensitively, the first item whose text starts with strTextToSelect,
        ''' searching after intIndexStart and wrapping to the top, then selects it and returns its
        ''' index, or -1. For example with five items and intIndexStart 2, indexes 3 and 4 are
        ''' tried, then 0 to 2. Only single-selection lists with intIndexStart of -1 or more are
        ''' searched; otherwise -1 comes back. An empty search text returns -1 without refreshing.
        ''' </summary>
        Public Function SelectString(ByVal intIndexStart As Long, ByVal strTextToSelect As String) As Long Implements ISalList.SelectString
            Dim lngToReturn As Long = -1
            Dim intStartThisSearch As Integer
            Dim nCount1 As Integer
            Dim nCount2 As Integer


            Try
                If strTextToSelect = String.Empty Then

                Else
                    Call Me.Refresh()

                    ' Raised around the code-driven SelectedIndex changes below and lowered again
                    ' on every exit, including both catch blocks.
                    m_bIndexChangedByCode = True

                    If intIndexStart > -2 Then
                        If m_bMultipleSelection = False Then

                            'Parameter intIndexStart not checked for out of bounds values when passed on
                            'to SalListGetStringIndex API. Since the original API accepts such values.
                            intStartThisSearch = CInt(intIndexStart)
                            ' A start at or beyond the end is treated as -1, so after the +1 below
                            ' the search begins at item 0; intIndexStart -1 gives the same start.
                            If intStartThisSearch >= Items.Count Then
                                intStartThisSearch = -1
                            End If

                            intStartThisSearch = intStartThisSearch + 1
                            ' Both sides are upper-cased, which makes the prefix test
                            ' case-insensitive.
                            strTextToSelect = strTextToSelect.ToUpper()
                            Dim LBItem As VisRecord
                            For nCount1 = intStartThisSearch To (Items.Count - 1)
                                LBItem = Me.Items(nCount1)
                                If (LBItem.Text.ToUpper.StartsWith(strTextToSelect)) Then
                                    lngToReturn = nCount1
                                    Me.SelectedIndex = nCount1
                                    Exit For
                                End If
                            Next

                            ' Wrap-around pass over the items up to and including the start index,
                            ' which the first loop skipped. With a start of -1 this pass is empty.
                            If lngToReturn = -1 Then
                                For nCount2 = 0 To intStartThisSearch - 1
                                    LBItem = Me.Items(nCount2)
                                    If (LBItem.Text.ToUpper.StartsWith(strTextToSelect)) Then
                                        lngToReturn = nCount2
                                        Me.SelectedIndex = nCount2
                                        Exit For
                                    End If
                                Next
                            End If

                            ' Last resort: match bracketed entries such as the directory names
                            ' Files adds, so "SRC" finds "[src]". This pass searches the whole
                            ' list from item 0.
                            If lngToReturn = -1 Then
                                strTextToSelect = "[" + strTextToSelect
                                For nCount2 = 0 To Me.Items.Count - 1
                                    LBItem = Me.Items(nCount2)
                                    If (LBItem.Text.ToUpper.StartsWith(strTextToSelect)) Then
                                        lngToReturn = nCount2
                                        Me.SelectedIndex = nCount2
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    End If

                    m_bIndexChangedByCode = False

                End If

                Return lngToReturn

            Catch ex1 As ArgumentOutOfRangeException
                Systemm.SalTrace.WriteLine("SalListBox", "SelectString", "The specified index was outside the range of valid values.", TraceLevel.Error)
                m_bIndexChangedByCode = False
                Return -1

            Catch ex2 As Exception
                Systemm.SalTrace.WriteLine("SalListBox", "SelectString", "Exception occured: " & ex2.Message, TraceLevel.Error)
                m_bIndexChangedByCode = False
                Return -1

            End Try
        End Function

        ''' <summary>
        ''' Returns True when intIndex is among the selected indices, otherwise False. An intIndex
        ''' outside Integer range makes CInt throw, and the general catch turns that into False as
        ''' well.
        ''' </summary>
        Public Function QueryState(ByVal intIndex As Long) As Boolean Implements ISalList.QueryState
            Dim toReturn As Boolean = False

            Try
                Call Me.Refresh()
                Dim snObj_currentValue As Integer

                For Each snObj_currentValue In Me.SelectedIndices
                    If (snObj_currentValue = CInt(intIndex)) Then
                        toReturn = True
                        Exit For
                    End If
                Next

                Return toReturn

            Catch ex1 As ArgumentOutOfRangeException
                Systemm.SalTrace.WriteLine("SalListBox", "QueryState", "The specified index was outside the range of valid values.", TraceLevel.Error)
                Return False

            Catch ex2 As Exception
                Systemm.SalTrace.WriteLine("SalListBox", "QueryState", "Exception occured: " & ex2.Message, TraceLevel.Error)
                Return False

            End Try

        End Function

        Public Function Clear() As Boolean Implements ISalList.Clear

            Try
                Me.Items.Clear()
                Return True
            Catch ex As Exception
                Systemm.SalTrace.WriteLine("SalListBox", "Clear", "Exception occured: " & ex.Message, TraceLevel.Error)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' -1 signals a failure, which keeps it apart from the 0 of an empty list.
        ''' </summary>
        Public Function QueryCount() As Long Implements ISalList.QueryCount

            Try
                Call Me.Refresh()
                Return CType(Me.Items.Count, Long)

            Catch ex As Exception
                Systemm.SalTrace.WriteLine("SalListBox", "QueryCount", "Exception occured: " & ex.Message, TraceLevel.Error)
                Return -1
            End Try


        End Function

        ''' <summary>
        ''' Returns True once Refresh has run; a failure in Refresh is traced and returns False.
        ''' </summary>
        Public Function Redraw(ByVal bRedraw As Boolean) As Boolean Implements ISalList.Redraw

            Try

                Me.Refresh()
                Return True

            Catch ex As Exception
                Systemm.SalTrace.WriteLine("SalListBox", "Redraw", "Exception occured: " & ex.Message, TraceLevel.Error)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Turns tab stops on, switches to variable owner drawing and writes each stop, multiplied
        ''' by 65, into the shared StringFormat. For example stops 1 and 2.5 become 65 and 162.5. An
        ''' empty array changes nothing and returns False; a traced failure also returns False.
        ''' </summary>
        Public Function SetTabs(ByVal arrTabStops As Systemm.SalDecimalArray) As Boolean Implements ISalList.SetTabs

            Dim bToReturn As Boolean = False
            Try
                If arrTabStops.Count > 0 Then
                    Me.UseTabStops = True
                    Me.DrawMode = DrawMode.OwnerDrawVariable
                    ' Created once and reused by both overloads, so a later call replaces the
                    ' stops in the same object.
                    If m_strfmtSetTabs Is Nothing Then
                        m_strfmtSetTabs = New StringFormat
                    End If
                    Dim maxIdx As Integer = arrTabStops.UpperBound(1)
                    Dim nCount As Integer
                    ' Sized maxIdx + 1, so it holds indexes 0 to maxIdx read by the loop below.
                    Dim values(maxIdx) As Single
                    For nCount = 0 To maxIdx
                        values(nCount) = (arrTabStops(nCount)).Value * 65
                    Next
                    ' In GDI+ each value of this array is a distance from the previous stop, and
                    ' the extra leading offset passed here is 0.
                    m_strfmtSetTabs.SetTabStops(0, values)
                    Me.Refresh()
                    bToReturn = True
                End If

            Catch ex As Exception
                Systemm.SalTrace.WriteLine(TypeName(Me), "SetTabs", "Exception occured: " & ex.Message)
            End Try
            Return bToReturn
        End Function

        ''' <summary>
        ''' Same conversion as the SalDecimalArray overload; this one also keeps the array in
        ''' m_TabsNumArray before any check, so an empty array is stored even though the call
        ''' returns False.
        ''' </summary>
        Public Function SetTabs(ByVal arrTabStops As Systemm.SalNumericArray(Of Systemm.SalDecimal)) As Boolean Implements ISalList.SetTabs

            Dim bToReturn As Boolean = False

            m_TabsNumArray = arrTabStops

            Try
                If arrTabStops.Count > 0 Then
                    Me.UseTabStops = True
                    Me.DrawMode = DrawMode.OwnerDrawVariable
                    If m_strfmtSetTabs Is Nothing Then
                        m_strfmtSetTabs = New StringFormat

                    End If
                    Dim maxIdx As Integer = arrTabStops.UpperBound(1)
                    Dim nCount As Integer
                    Dim values(maxIdx) As Single
                    For nCount = 0 To maxIdx
                        values(nCount) = (arrTabStops(nCount)).Value * 65
                    Next
                    m_strfmtSetTabs.SetTabStops(0, values)
                    Me.Refresh()
                    bToReturn = True
                End If

            Catch ex As Exception
                Systemm.SalTrace.WriteLine(TypeName(Me), "SetTabs", "Exception occured: " & ex.Message)
            End Try
            Return bToReturn
        End Function

        ' The directory that Files last listed; QueryFile resolves the bare names it added there.
        Private m_FilesDir As String

        ''' <summary>
        ''' Lists the directory named by strReceivePathName, choosing entries by the bits of
        ''' fileAttrs, writes its full path to path and m_FilesDir, and returns True, or False after
        ''' tracing an error. Entries come in this order: files, bracketed directories, "[..]", then
        ''' drives. When bit 16384 is set no files are listed.
        ''' </summary>
        Public Function Files(ByVal path As SalTextBoxString, ByRef strReceivePathName As String, ByVal fileAttrs As Long) As Boolean Implements ISalList.Files
            Dim record As VisRecord
            Try
                Dim folder As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(strReceivePathName)
                Dim fileList() As System.IO.FileInfo

                ' GetFiles runs before Clear, so a missing or unreadable directory leaves the
                ' previous list, path and m_FilesDir untouched. A missing directory throws
                ' DirectoryNotFoundException, which derives from IOException and so lands in the
                ' IOException catch.
                fileList = folder.GetFiles()

                path.Value = folder.FullName
                m_FilesDir = folder.FullName

                Clear()

                Dim nCount As Integer
                Dim isAdd As Boolean
                Dim fileListUpperBound As Integer

                'add to the list only files
                If ((fileAttrs And 16384L) = 0L) Then
                    fileListUpperBound = fileList.GetUpperBound(0)

                    ' Each file goes through the ElseIf chain, where the first matching branch
                    ' decides, and then the three checks below may still drop it. For example
                    ' fileAttrs 32 with a file whose attributes are 34 passes the first branch,
                    ' but the bit-2 check then removes it.
                    For nCount = 0 To fileListUpperBound
                        isAdd = False

                        If ((fileAttrs And 32L) = 32L) AndAlso ((fileList(nCount).Attributes And 32L) = 32L) Then
                            isAdd = True
                        ElseIf ((fileAttrs And 2L) = 2L) AndAlso ((fileList(nCount).Attributes And 2L) = 2L) Then
                            isAdd = True
                        ElseIf ((fileAttrs And 2L) = 0L) AndAlso ((fileList(nCount).Attributes And 2L) = 2L) Then
                            isAdd = False
                        ElseIf ((fileAttrs And 8192L) = 8192L) AndAlso ((fileList(nCount).Attributes And 8192L) = 8192L) Then
                            isAdd = True
                        ElseIf ((fileAttrs And 1L) = 1L) AndAlso ((fileList(nCount).Attributes And 1L) = 1L) Then
                            isAdd = True
                        ElseIf ((fileAttrs And 4L) = 4L) AndAlso ((fileList(nCount).Attributes And 4L) = 4L) Then
                            isAdd = True
                        ElseIf ((fileAttrs And 32768L) <> 32768L) AndAlso (fileList(nCount).Attributes = Nothing OrElse fileList(nCount).Attributes = IO.FileAttributes.Normal OrElse fileList(nCount).Attributes = IO.FileAttributes.Archive) Then
                            isAdd = True
                        ElseIf fileAttrs = 0 AndAlso ((fileList(nCount).Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly) Then
                            isAdd = True
                        End If

                        ' These overrides run after the chain: a file with bit 4 needs bit 4 in
                        ' the flags, bit 8192 in the flags demands it on the file, and a file with
                        ' bit 2 needs bit 2 in the flags.
                        If ((fileAttrs And 4L) = 0L) AndAlso ((fileList(nCount).Attributes And 4L) <> 0L) Then
                            isAdd = False
                        End If

                        If ((fileAttrs And 8192L) = 8192L) AndAlso ((fileList(nCount).Attributes And 8192L) = 0L) Then
                            isAdd = False
                        End If

                        If ((fileAttrs And 2L) = 0L) AndAlso ((fileList(nCount).Attributes And 2L) = 2L) Then
                            isAdd = False
                        End If

                        If isAdd Then
                            record = New VisRecord(Me, fileList(nCount).Name, 0, Me.UseTabStops)
                            Me.Items.Add(record)
                        End If

                    Next
                End If

                'add to the list only dirs
                If ((fileAttrs And 16L) = 16L) Then
                    Dim directories() As IO.DirectoryInfo = folder.GetDirectories()
                    Dim directoriesUpperBound As Integer = directories.GetUpperBound(0)

                    For nCount = 0 To directoriesUpperBound
                        isAdd = True
                        ' Directories are kept by default; only with bit 32768 set is a directory
                        ' with attribute bit 2 dropped, and then only when fileAttrs lacks bit 2.
                        If ((fileAttrs And 32768L) = 32768L) AndAlso ((directories(nCount).Attributes And 2L) = 2L) Then
                            If (Not ((fileAttrs And 2L) = 2L)) Then
                                isAdd = False
                            End If
                        End If

                        If isAdd Then
                            ' Directory names are wrapped in brackets, which QueryFile strips and
                            ' the last pass of SelectString matches.
                            record = New VisRecord(Me, "[" & directories(nCount).Name & "]", 0, Me.UseTabStops)
                            Me.Items.Add(record)
                        End If
                    Next

                    'add to the list this dir [..]
                    record = New VisRecord(Me, "[..]", 0, Me.UseTabStops)
                    ' The "[..]" entry follows the directories whenever bit 16 is set.
                    Me.Items.Add(record)

                End If

                'add to the list logical drives
                If ((fileAttrs And 16384L) = 16384L) Then

                    Dim allDrives() As String = System.Environment.GetLogicalDrives()
                    Dim allDrivesUpperBound As Integer = allDrives.GetUpperBound(0)

                    For nCount = 0 To allDrivesUpperBound
                        ' A drive such as "C:\" loses ":\" and becomes "[-C-]".
                        record = New VisRecord(Me, "[-" & allDrives(nCount).Replace(":\", "") & "-]", 0, Me.UseTabStops)
                        Me.Items.Add(record)
                    Next

                End If

                Return True

            Catch ex1 As System.IO.FileNotFoundException
                Systemm.SalTrace.WriteLine("SalListBox", "Files", "Target file does not exist.", TraceLevel.Error)
                Return False

            Catch ex2 As System.IO.IOException
                Systemm.SalTrace.WriteLine("SalListBox", "Files", "Pathname is invalid or contains wildcards.", TraceLevel.Error)
                Return False

            Catch ex3 As System.Security.SecurityException
                Systemm.SalTrace.WriteLine("SalListBox", "Files", "The caller does not have the required permission.", TraceLevel.Error)
                Return False

            Catch ex4 As ArgumentNullException
                Systemm.SalTrace.WriteLine("SalListBox", "Files", "FileName is a null reference.", TraceLevel.Error)
                Return False

            Catch ex5 As System.IndexOutOfRangeException
                Systemm.SalTrace.WriteLine("SalListBox", "Files", "Index Out Of Range Exception occured.", TraceLevel.Error)
                Return False

            Catch ex6 As Exception
                Systemm.SalTrace.WriteLine("SalListBox", "Files", "Exception occured: " & ex6.Message, TraceLevel.Error)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' With nothing selected the cast yields Nothing, reading Text throws, and the general
        ''' catch returns False with an empty strPath.
        ''' </summary>
        Public Function QueryFile(ByRef strPath As String) As Boolean Implements ISalList.QueryFile
            Dim toReturn As Boolean

            Try

                Dim visSelectedItem As VisRecord
                Dim selectedItem As String
                Dim fleinfo As System.IO.FileInfo
                Dim fileDir As String
                Dim resDir As System.IO.DirectoryInfo
                visSelectedItem = CType(Me.SelectedItem, VisRecord)
                selectedItem = visSelectedItem.Text

                ' Brackets added by Files are cut off both ends: "[src]" gives "src", "[..]" gives
                ' ".." and "[-C-]" gives "-C-".
                If selectedItem.StartsWith("[") Then
                    selectedItem = selectedItem.Substring(1, selectedItem.Length - 2)
                End If

                ' A bare name resolves against the directory that Files last listed, or the current
                ' directory when Files has not filled the list. strPath gets that directory and True
                ' only when it exists. Otherwise strPath gets the stripped text and the result is False.
                fleinfo = New System.IO.FileInfo(System.IO.Path.Combine(If(m_FilesDir, String.Empty), selectedItem))

                ' For example with m_FilesDir "D:\data" and item "a.txt" the combined path is
                ' "D:\data\a.txt", whose DirectoryName is "D:\data".
                fileDir = fleinfo.DirectoryName
                resDir = New System.IO.DirectoryInfo(fileDir)
                If (resDir.Exists) Then
                    strPath = fileDir
                    toReturn = True
                Else
                    strPath = selectedItem
                    toReturn = False
                End If

            Catch ex3 As System.Security.SecurityException
                Systemm.SalTrace.WriteLine("SalListBox", "QueryFile", "The caller does not have the required permission.", TraceLevel.Error)
                strPath = String.Empty
                Return False

            Catch ex4 As ArgumentNullException
                Systemm.SalTrace.WriteLine("SalListBox", "QueryFile", "FileName is a null reference.", TraceLevel.Error)
                strPath = String.Empty
                Return False

            Catch ex2 As Exception
                Systemm.SalTrace.WriteLine("SalListBox", "QueryFile", "Exception occured: " & ex2.Message, TraceLevel.Error)
                strPath = String.Empty
                Return False
            End Try

            Return toReturn
        End Function

        ''' <summary>
        ''' The shorter overloads forward to the four-argument form with a Nothing context,
        ''' useErrException False, or both.
        ''' </summary>
        Public Function Populate(ByVal dbHandle As Namespace_DotSal.Database.SqlHandle, ByVal query As Namespace_DotSal.Database.SqlStatement) As Boolean Implements ISalList.Populate
            Return Populate(dbHandle, query, Nothing, False)
        End Function

        Public Function Populate(ByVal dbHandle As Namespace_DotSal.Database.SqlHandle, ByVal query As Namespace_DotSal.Database.SqlStatement, ByVal useErrException As Boolean) As Boolean Implements ISalList.Populate
            Return Populate(dbHandle, query, Nothing, useErrException)
        End Function

        Public Function Populate(ByVal dbHandle As Namespace_DotSal.Database.SqlHandle, ByVal query As Namespace_DotSal.Database.SqlStatement, ByVal hContext As Systemm.SalContext) As Boolean Implements ISalList.Populate
            Return Populate(dbHandle, query, hContext, False)
        End Function

        ''' <summary>
        ''' Clears the list, runs the statement and adds one VisRecord per fetched row, with value 0
        ''' and the row's INTO values joined by tabs. Returns True after all rows are read, and
        ''' False when execution fails, a GetInto call fails or an exception is traced. An early
        ''' False keeps the rows already added.
        ''' </summary>
        Public Function Populate(ByVal dbHandle As Namespace_DotSal.Database.SqlHandle, ByVal query As Namespace_DotSal.Database.SqlStatement, ByVal hContext As Systemm.SalContext, ByVal useErrException As Boolean) As Boolean Implements ISalList.Populate
            Dim nFetchInd As Systemm.SalLong
            Dim nCount As Integer
            Dim stmt As Namespace_DotSal.Database.SqlStatement
            Dim numIntos As Integer
            Dim strInto As String = String.Empty
            Dim strRow As String = String.Empty
            Dim nValue As Integer
            Dim record As VisRecord

            Try
                Me.Items.Clear()

                ' A Nothing query falls back to the handle's current statement.
                If query Is Nothing Then
                    stmt = dbHandle.CurrentStatement
                Else
                    stmt = query
                End If

                If dbHandle.PrepareAndExecute(stmt, hContext, useErrException) Then
                    While dbHandle.FetchNext(nFetchInd, hContext, useErrException)
                        numIntos = stmt.NumIntos
                        For nCount = 1 To numIntos
                            If stmt.GetInto(nCount, strInto) Then
                                ' Each value is followed by a tab and the trailing one is cut
                                ' below, so values "Smith" and "42" give "Smith", a tab, then
                                ' "42".
                                strRow = strRow & strInto & vbTab
                            Else
                                Return False
                            End If
                        Next

                        If Mid(strRow, strRow.Length, 1) = vbTab Then
                            strRow = Mid(strRow, 1, strRow.Length - 1)
                        End If

                        nValue = 0
                        record = New VisRecord(Me, strRow, nValue, Me.UseTabStops)
                        Me.Items.Add(record)
                        ' Reset so the next row starts empty.
                        strRow = String.Empty
                    End While

                    ' When m_bSorted is set, Sorted is switched on and straight back off after
                    ' loading; the catch also switches it off, so an exception does not leave it
                    ' on.
                    If m_bSorted Then
                        Me.Sorted = True
                        Me.Sorted = False
                    End If

                    stmt = Nothing
                    Return True
                End If

                Return False

            Catch ex As Exception
                Me.Sorted = False
                Systemm.SalTrace.WriteLine("SalListBox", "Populate", "Exception occured: " & ex.Message, TraceLevel.Error)
                Return False
            End Try
        End Function

        Public Function VisListClearSelection() As Boolean Implements ISalList.VisListClearSelection
            ClearSelected()
            Return True
        End Function

        ''' <summary>
        ''' Deletes every selected item and returns how many. The bound is fixed when the loop
        ''' starts, and each pass deletes the current first entry of SelectedIndices rather than
        ''' using the loop counter. After a full loop over three selected items nCount is 3; with
        ''' none selected it stays 0.
        ''' </summary>
        Public Function VisListDeleteSelected() As Long Implements ISalList.VisListDeleteSelected
            Try
                Dim nCount As Integer = 0
                For nCount = 0 To Me.SelectedIndices.Count - 1
                    Me.Delete(Me.SelectedIndices(0))
                Next
                Return nCount
            Catch exp As Exception
                Systemm.SalTrace.WriteLine("SalListBox", "VisListDeleteSelected", "Exception occurred: " & exp.Message, TraceLevel.Error)
                Return -1
            End Try
        End Function

        Public Function VisListGetFlags(ByVal nIdx As Long) As Long Implements ISalList.VisListGetFlags
            Return -1
        End Function

        Public Function VisListInsertColor(ByVal nIdx As Long, ByVal newText As String, ByVal newColor As Long) As Long Implements ISalList.VisListInsertColor
            Return -1
        End Function

        Public Function VisListAddColor(ByVal newText As String, ByVal newColor As Long) As Long Implements ISalList.VisListAddColor
            Return -1
        End Function

        Public Function VisListAddPicture(ByVal sText As String, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer) As Long Implements ISalList.VisListAddPicture
            Return VisListAddPictureValue(sText, hPicNormal, hPicSelect, 0)
        End Function

        ''' <summary>
        ''' Adds through VisListAddValue, then sets the normal and selected image indexes on the
        ''' record at the index it returns.
        ''' </summary>
        Public Function VisListAddPictureValue(ByVal sText As String, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer, ByVal value As Long) As Long Implements ISalList.VisListAddPictureValue
            Dim index As Long = Me.VisListAddValue(sText, value)
            Dim lbitm As VisRecord = CType(Me.Items(CInt(index)), VisRecord)
            lbitm.ImageIndex = hPicNormal
            lbitm.SelectedImageIndex = hPicSelect
            Return index
        End Function

        ''' <summary>
        ''' An index out of range returns False and leaves hPicNormal and hPicSelect as they were.
        ''' </summary>
        Public Function VisListGetPicture(ByVal index As Long, ByRef hPicNormal As Integer, ByRef hPicSelect As Integer) As Boolean Implements ISalList.VisListGetPicture
            If (index < 0 OrElse index >= Me.Items.Count) Then
                'invalid index
                Return False
            End If
            Dim lbitm As VisRecord = CType(Me.Items(CInt(index)), VisRecord)
            hPicNormal = lbitm.ImageIndex
            hPicSelect = lbitm.SelectedImageIndex
            Return True
        End Function

        Public Function VisListInsertPicture(ByVal index As Long, ByVal sText As String, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer) As Long Implements ISalList.VisListInsertPicture
            Return Me.VisListInsertPictureValue(index, sText, hPicNormal, hPicSelect, 0)
        End Function

        ''' <summary>
        ''' Inserts through VisListInsertValue, then sets the pictures on whatever item sits at
        ''' index and returns index itself rather than a result of the insert.
        ''' </summary>
        Public Function VisListInsertPictureValue(ByVal index As Long, ByVal sText As String, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer, ByVal value As Long) As Long Implements ISalList.VisListInsertPictureValue
            Me.VisListInsertValue(index, sText, value)
            Dim lbitm As VisRecord = CType(Me.Items(CInt(index)), VisRecord)
            lbitm.ImageIndex = hPicNormal
            lbitm.SelectedImageIndex = hPicSelect
            Return index
        End Function

        ''' <summary>
        ''' Returns 1 after setting both image indexes, or 0 for an index outside 0 to Count - 1.
        ''' </summary>
        Public Function VisListSetPicture(ByVal index As Long, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer) As Long Implements ISalList.VisListSetPicture
            If (index < 0 OrElse index >= Me.Items.Count) Then
                'Invalid index
                Return 0
            End If
            Dim lbitm As VisRecord = CType(Me.Items(CInt(index)), VisRecord)
            lbitm.ImageIndex = hPicNormal
            lbitm.SelectedImageIndex = hPicSelect
            Return 1
        End Function

        ''' <summary>
        ''' Makes nIdx the top visible item; returns 1, or -1 for an out-of-range index or a
        ''' failure.
        ''' </summary>
        Public Function VisListScroll(ByVal nIdx As Long) As Long Implements ISalList.VisListScroll
            If (nIdx < 0 OrElse nIdx >= Me.Items.Count) Then
                Return -1
            End If
            Try
                Me.TopIndex = CInt(nIdx)
                Return 1
            Catch ex As Exception
                Systemm.SalTrace.WriteLine("SalListBox", "VisListScroll", "Exception occured: " & ex.Message, TraceLevel.Error)
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Replaces the item by removing it and inserting a new VisRecord at the same index with
        ''' the new text and the old IntValue. Image indexes set on the old record are not carried
        ''' over. Returns 0, or -1 for an out-of-range index or a failure.
        ''' </summary>
        Public Function VisListSetText(ByVal nIdx As Long, ByVal newText As String) As Long Implements ISalList.VisListSetText
            If (nIdx < 0 OrElse nIdx >= Me.Items.Count) Then
                Return -1
            End If
            Try
                Dim val As Long = CType(Me.Items(CInt(nIdx)), VisRecord).IntValue
                Me.Items.RemoveAt(CType(nIdx, Integer))
                Me.Items.Insert(CType(nIdx, Integer), New VisRecord(Me, newText, CInt(val), Me.UseTabStops))
                Return 0
            Catch ex As Exception
                Systemm.SalTrace.WriteLine("SalListBox", "VisListSetText", "Exception occured: " & ex.Message, TraceLevel.Error)
                Return -1
            End Try
        End Function

    End Class
End Namespace
