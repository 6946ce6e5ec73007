' Implements the ISalList operations for a list box whose entries are VisListItem objects, each
' built according to mBehaviorType: picture, checkbox, radio button or plain. The insert and add
' calls choose the item constructor from that behavior. VisListFindValue and VisListGetValue read
' a Long back from each item's Tag, and the query calls read an item's Text or selection state by
' index. Selection is applied per behavior: SetSelect on a checkbox list leaves only the target
' checked, and SelectString on a radio list swaps icons taken from m_ArrayListLarge while
' remembering the last index in m_LastSelectedRadioItemIndex. Files replaces the contents with
' file, directory or drive names chosen by an attribute flag, and each method catches the
' exceptions it expects, logs a warning through SalTrace and returns -1, False or an empty string.
Imports System
Imports System.IO
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class VisListBox
    Inherits Wpf.Emulation.ListBox
    Implements ISalList, IMessageable

    ''' <summary>
    ''' SelectString reads entry 0 as the image for the matched radio item and entry 1 as the image
    ''' that clears the previous one, so the list must hold at least two Image objects before that
    ''' call.
    ''' </summary>
    Private m_ArrayListLarge As System.Collections.ArrayList
    ''' <summary>
    ''' Index of the radio item whose icon SelectString last set; INITIAL_INDEX_VALUE means there is
    ''' none yet.
    ''' </summary>
    Private m_LastSelectedRadioItemIndex As Integer
    ''' <summary>
    ''' Tab stops stored by the SetTabs overload that takes SalNumericArray; the other overload
    ''' writes m_TabsArray, and neither overload clears the field of the other.
    ''' </summary>
    Private m_TabsNumArray As SalNumericArray(Of SalDecimal)
    Private m_TabsArray As SalDecimalArray
    ' The directory that Files last listed; QueryFile resolves the bare names it added there.
    Private m_FilesDir As String


    Public Const LBS_ShowNoSelect As Long = &H2000&
    Public Const LBS_ShowSelectBkgd As Long = &H8000&

    ''' <summary>
    ''' Sentinel for m_LastSelectedRadioItemIndex; because it is negative, it can never equal a real
    ''' item index.
    ''' </summary>
    Private Const INITIAL_INDEX_VALUE As Integer = -999

#Region "Visual Listbox Functions"

    ' ========================================================================
    ' [VISTA - GUI - Database] Access - Function - Insert/Modify
    ' ========================================================================
    Public Function VisListInsertValue(ByVal indexToInsert As Long, ByVal strTextToInsert As String, ByVal intValueToInsert As Long) As Long Implements ISalList.VisListInsertValue
        Try
            ' An index of -1 appends, and any smaller index returns -1 without creating an item.
            ' An index beyond the end makes Insert throw ArgumentOutOfRangeException, which the
            ' Catch below turns into -1.
            If indexToInsert >= -1 Then
                Dim item As VisListItem
                ' The item kind follows mBehaviorType; Add and Insert repeat the same four-way
                ' choice, so a change to one branch must be made in all three methods.
                If mBehaviorType = VisListType.Picture Then
                    item = New VisListItem(strTextToInsert, Nothing, Nothing)
                ElseIf mBehaviorType = VisListType.Checkbox Then
                    item = New VisListItem(strTextToInsert, True)
                ElseIf mBehaviorType = VisListType.Radiobutton Then
                    item = New VisListItem(strTextToInsert, False)
                Else
                    item = New VisListItem(strTextToInsert, Drawing.Color.Transparent)
                End If

                ' Stores the caller's number on the new item. VisListFindValue and VisListGetValue
                ' later read numbers back through each item's Tag.
                item.Value = intValueToInsert

                If indexToInsert > -1 Then
                    Me.Items.Insert(CType(indexToInsert, Integer), item)
                    ' Returns the position that IndexOf reports once the item is in place, rather
                    ' than echoing indexToInsert.
                    Return Me.Items.IndexOf(item)
                Else
                    ' For -1, the item goes to the end and the return value of Add is used as the
                    ' new index.
                    Return Me.Items.Add(item)
                End If
            ElseIf indexToInsert < -1 Then
                Return -1
            End If
        Catch exceptionObject As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("VisListBox", "VisListInsertValue", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Warning)
            Return -1
        End Try
    End Function

    Public Function VisListFindValue(ByVal StartIndex As Long, ByVal ValueToFind As Long) As Long Implements ISalList.VisListFindValue
        Try
            Dim theItem As Wpf.Emulation.ListViewItem
            Dim itemFound As Boolean = False
            Dim returnListIndex As Long
            Dim FindLoopIndex As Long
            Dim EndIndex As Long
            ' On an empty list this is -1, so every StartIndex is reset to 0. The first loop then
            ' does nothing, and the wrap loop reads Items(0), whose ArgumentOutOfRangeException
            ' makes the call return -1.
            Dim MaxListIndex As Long = Me.Items.Count - 1
            returnListIndex = -1

            Me.Refresh()
            ' The search begins just after StartIndex and wraps. With five items and StartIndex 2,
            ' it scans 3 to 4 and then 0 to 3; StartIndex -1 becomes 0 through the increment,
            ' while values below -1 or at or past the last index are reset to 0.
            If StartIndex >= MaxListIndex Or StartIndex < -1 Then
                StartIndex = 0
            Else
                StartIndex = StartIndex + 1
            End If

            For FindLoopIndex = StartIndex To MaxListIndex
                theItem = CType(Me.Items(CType(FindLoopIndex, Integer)), Wpf.Emulation.ListViewItem)
                ' Each item's Tag is converted to Long and compared with ValueToFind, and the
                ' first match in scan order wins.
                If CType(theItem.Tag, Long) = ValueToFind Then
                    itemFound = True
                    returnListIndex = FindLoopIndex
                    Exit For
                End If
            Next

            ' The wrap pass runs from 0 up to the adjusted StartIndex, so every item is checked at
            ' least once and the item just after the original start is checked twice.
            If Not itemFound Then
                EndIndex = StartIndex
                For FindLoopIndex = 0 To EndIndex
                    theItem = CType(Me.Items(CType(FindLoopIndex, Integer)), Wpf.Emulation.ListViewItem)
                    If CType(theItem.Tag, Long) = ValueToFind Then
                        returnListIndex = FindLoopIndex
                        Exit For
                    End If
                Next
            End If

            Return returnListIndex

        Catch exceptionObject As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("VisListBox", "VisListFindValue", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Warning)
            Return -1
        Catch exceptionObject As System.NullReferenceException
            SalTrace.WriteLine("VisListBox", "VisListFindValue", "Null Reference Exception.", TraceLevel.Warning)
            Return -1
        End Try
    End Function

    Public Function VisListGetValue(ByVal index As Long) As Long Implements ISalList.VisListGetValue
        Try
            Me.Refresh()
            Dim item As Wpf.Emulation.ListViewItem
            ' A bad index returns -1, which is also what an item storing -1 returns, so callers
            ' cannot tell the two apart.
            item = CType(Me.Items.Item(CType(index, Integer)), Wpf.Emulation.ListViewItem)
            Return CType(item.Tag, Long)
        Catch exceptionObject As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("VisListBox", "VisListGetValue", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Warning)
            Return -1
        Catch exceptionObject As System.NullReferenceException
            SalTrace.WriteLine("VisListBox", "VisListGetValue", "Null Reference Exception.", TraceLevel.Warning)
            Return -1
        End Try
    End Function

#End Region

    ' ========================================================================
    ' [VISTA - GUI - Database] Access - Function - Insert/Modify
    ' ========================================================================
    Public Function Add(ByVal strAddToList As String) As Long Implements ISalList.Add
        Try
            Dim item As VisListItem
            If mBehaviorType = VisListType.Picture Then
                item = New VisListItem(strAddToList, Nothing, Nothing)
            ElseIf mBehaviorType = VisListType.Checkbox Then
                item = New VisListItem(strAddToList, True)
            ElseIf mBehaviorType = VisListType.Radiobutton Then
                item = New VisListItem(strAddToList, False)
            Else
                item = New VisListItem(strAddToList, Drawing.Color.Transparent)
            End If
            ' The return value of Items.Add is the position of the appended item.
            Return Items.Add(item)

        Catch exceptionObject As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("VisListBox", "Add", "Index was out of range.", TraceLevel.Warning)
            Return -1
        Catch exceptionObject As System.NullReferenceException
            SalTrace.WriteLine("VisListBox", "Add", "Null Reference Exception.", TraceLevel.Warning)
            Return -1
        Catch exceptionObject As System.SystemException         'OutOfMemoryException
            SalTrace.WriteLine("VisListBox", "Add", "There is insufficient space available to add the new item to the list.", TraceLevel.Warning)
            Return -1
        End Try
    End Function

    ' ========================================================================
    ' [VISTA - GUI - Database] Access - Function - Insert/Modify
    ' ========================================================================
    Public Function Insert(ByVal indexToInsert As Long, ByVal strInsert As String) As Long Implements ISalList.Insert
        Try
            ' The index rules match VisListInsertValue: -1 appends, anything below -1 returns -1,
            ' and an index past the end is caught and returns -1. No number is stored on the item.
            If indexToInsert >= -1 Then
                Dim item As VisListItem
                If mBehaviorType = VisListType.Picture Then
                    item = New VisListItem(strInsert, Nothing, Nothing)
                ElseIf mBehaviorType = VisListType.Checkbox Then
                    item = New VisListItem(strInsert, True)
                ElseIf mBehaviorType = VisListType.Radiobutton Then
                    item = New VisListItem(strInsert, False)
                Else
                    item = New VisListItem(strInsert, Drawing.Color.Transparent)
                End If

                If indexToInsert > -1 Then
                    Me.Items.Insert(CType(indexToInsert, Integer), item)
                    Return Me.Items.IndexOf(item)
                Else
                    ' Unlike VisListInsertValue, the append branch asks IndexOf for the position
                    ' instead of using the return value of Add.
                    Me.Items.Add(item)
                    Return Me.Items.IndexOf(item)
                End If
            ElseIf indexToInsert < -1 Then
                Return -1
            End If
        Catch exceptionObject As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("VisListBox", "Insert", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Warning)
            Return -1
        End Try
    End Function

    ' ========================================================================
    ' [VISTA - GUI - Database] Access - Function - Insert/Modify
    ' ========================================================================
    Public Function Delete(ByVal intIndex As Long) As Long Implements ISalList.Delete
        Try
            Me.Items.RemoveAt(CType(intIndex, Integer))
            ' Returns the count left after removal, so deleting index 1 from three items returns
            ' 2. A bad index returns -1 and leaves the list unchanged.
            Return Me.Items.Count
        Catch exceptionObject As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("VisListBox", "Delete", "The index parameter is less than zero or greater than or equal to the value of the Count property of the ListBox.ObjectCollection class.", TraceLevel.Warning)
            Return -1
        End Try
    End Function

    ' ========================================================================
    ' [VISTA - GUI - Database] Access - Function - Insert/Modify
    ' ========================================================================
    Public Function SetSelect(ByVal intIndex As Long) As Boolean Implements ISalList.SetSelect
        Try
            ' An out-of-range index skips every branch, so the function returns its default value,
            ' False, without touching any item.
            If intIndex >= 0 And intIndex < Me.Items.Count Then
                ' For a checkbox list, the loop makes the target the only checked item; for
                ' example, selecting index 2 of four leaves items 0, 1 and 3 unchecked.
                If mBehaviorType = VisListType.Checkbox Then
                    Dim i As Integer
                    Dim theItem As VisListItem
                    For i = 0 To Me.Items.Count - 1
                        ' If an entry is not a VisListItem, this cast throws, and the general
                        ' Catch turns that into False.
                        theItem = CType(Me.Items(i), VisListItem)
                        If i = intIndex Then
                            theItem.SetChecked(True)
                        Else
                            theItem.SetChecked(False)
                        End If
                    Next
                ElseIf mBehaviorType = VisListType.Radiobutton Then
                    ' A radio list checks only the target, and the other items keep their current
                    ' checked state here.
                    Dim theItem As VisListItem
                    theItem = CType(Items(CType(intIndex, Integer)), VisListItem)
                    theItem.SetChecked(True)
                ElseIf mBehaviorType = VisListType.Picture Then
                    Me.SelectedIndex = CType(intIndex, Integer)
                End If
                ' A behavior type outside the three branches changes nothing, yet the call still
                ' returns True.
                SetSelect = True
            End If
        Catch exceptionObject As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("VisListBox", "SetSelect", "The specified index was outside the range of valid values.", TraceLevel.Warning)
            Return False
        Catch e As Exception
            SalTrace.WriteLine("VisListBox", "SetSelect", "Exception occurred:  " & e.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function

    ' ========================================================================
    ' [VISTA - GUI - Database] Access - Function - Query
    ' ========================================================================
    Public Function QuerySelection() As Long Implements ISalList.QuerySelection
        Try
            ' A multiple-selection list has no single selected index, so it reports -1; otherwise
            ' SelectedIndex is returned as is.
            If Me.SelectionMode = Global.System.Windows.Controls.SelectionMode.Multiple Then
                Return -1
            Else
                Return Me.SelectedIndex
            End If
        Catch e As Exception
            SalTrace.WriteLine("VisListBox", "QuerySelection", "Exception occurred:  " & e.Message, TraceLevel.Warning)
            Return -1
        End Try
    End Function

    ' ========================================================================
    ' [VISTA - GUI - Database] Access - Function - Query
    ' ========================================================================
    Public Function QueryText(ByVal intIndex As Long, ByRef strText As String) As Long Implements ISalList.QueryText
        Try
            Dim theItem As VisListItem
            ' On a bad index, the Catch returns -1 before strText is assigned, so the caller's
            ' string keeps its old value.
            theItem = CType(Me.Items(CType(intIndex, Integer)), VisListItem)
            strText = theItem.Text

            ' Returns the length of the text just copied into strText; for example, an item
            ' reading Hello returns 5.
            Return strText.Length
        Catch exceptionObject As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("VisListBox", "QueryText", "The specified index was outside the range of valid values.", TraceLevel.Warning)
            Return -1
        End Try
    End Function

    ' ========================================================================
    ' [VISTA - GUI - Database] Access - Function - Query
    ' ========================================================================
    Public Function QueryTextX(ByVal intIndex As Long) As String Implements ISalList.QueryTextX
        Try
            Dim theItem As VisListItem
            theItem = CType(Me.Items(CType(intIndex, Integer)), VisListItem)
            Return theItem.Text
        Catch exceptionObject As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("VisListBox", "QueryTextX", "The specified index was outside the range of valid values.", TraceLevel.Warning)
            ' A bad index gives String.Empty, which callers cannot tell apart from an item whose
            ' text is empty.
            Return String.Empty
        End Try
    End Function

    ' ========================================================================
    ' [VISTA - GUI - Database] Access - Function - Query
    ' ========================================================================
    Public Function QueryTextLength(ByVal intIndex As Long) As Long Implements ISalList.QueryTextLength
        Try
            Dim theItem As VisListItem
            Dim str As String
            theItem = CType(Me.Items(CType(intIndex, Integer)), VisListItem)
            str = theItem.Text
            ' A bad index returns -1, so it stays distinct from an item with empty text, which
            ' returns 0.
            Return CType(str.Length, Long)
        Catch exceptionObject As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("VisListBox", "QueryTextLength", "The specified index was outside the range of valid values.", TraceLevel.Warning)
            Return -1
        End Try
    End Function

    ' ========================================================================
    ' [VISTA - GUI - Database] Access - Function - Query
    ' ========================================================================
    Public Function SelectString(ByVal intIndexStart As Long, ByVal strTextToFind As String) As Long Implements ISalList.SelectString
        Try
            Dim i As Integer
            Dim booFound As Boolean
            Dim theRadioItem As Wpf.Emulation.ListViewItem
            ' Both icons are read before any other check. If m_ArrayListLarge holds fewer than two
            ' entries, the ArrayList indexer throws ArgumentOutOfRangeException and the call
            ' returns -1, even for a text that exists.
            Dim theStaticIcon As System.Drawing.Image = CType(m_ArrayListLarge(0), System.Drawing.Image)
            Dim theStaticIconClear As System.Drawing.Image = CType(m_ArrayListLarge(1), System.Drawing.Image)

            Me.Refresh()

            ' A multiple-selection list is refused with -1 before any item is changed.
            If Me.SelectionMode = Global.System.Windows.Controls.SelectionMode.Multiple Then
                Return -1
            End If

            ' Scans from item 0 and stops at the first item whose whole Text equals strTextToFind.
            ' That item is marked Selected and its index is returned.
            For i = 0 To Me.Items.Count - 1
                If CType(Me.Items(i), Wpf.Emulation.ListViewItem).Text = strTextToFind Then
                    booFound = True
                    CType(Me.Items(i), Wpf.Emulation.ListViewItem).Selected = True
                    SelectString = i
                    ' For a radio list, the previously tracked item gets the clear image and the
                    ' match gets the set image. The match's index is then remembered for the next
                    ' call.
                    If mBehaviorType = VisListType.Radiobutton Then
                        ' The sentinel check skips the first call, and the Count guard skips a
                        ' remembered index that no longer exists because items were deleted.
                        If m_LastSelectedRadioItemIndex <> INITIAL_INDEX_VALUE AndAlso m_LastSelectedRadioItemIndex < Me.Items.Count Then
                            theRadioItem = CType(Me.Items(m_LastSelectedRadioItemIndex), Wpf.Emulation.ListViewItem)
                            ' Assigning into ImageList at ImageIndex replaces the image in the
                            ' item's current slot rather than changing which slot the item uses.
                            theRadioItem.ImageList(theRadioItem.ImageIndex) = theStaticIconClear
                        End If
                        theRadioItem = CType(Me.Items(CType(SelectString, Integer)), Wpf.Emulation.ListViewItem)
                        theRadioItem.ImageList(theRadioItem.ImageIndex) = theStaticIcon
                        m_LastSelectedRadioItemIndex = CType(SelectString, Integer)
                    End If
                    Return SelectString
                End If
            Next

            ' Reached only when no item matched, because a match returns from inside the loop.
            If Not booFound Then
                Return -1
            End If
        Catch exceptionObject As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("VisListBox", "SelectString", "The specified index was outside the range of valid values.", TraceLevel.Warning)
            Return -1
        End Try
    End Function

    ' ========================================================================
    ' [VISTA - GUI - Database] Access - Function - Query
    ' ========================================================================
    Public Function QueryState(ByVal intIndex As Long) As Boolean Implements ISalList.QueryState
        Try
            Dim theItem As VisListItem
            theItem = CType(Me.Items(CType(intIndex, Integer)), VisListItem)

            ' Reports the item's IsSelected flag. A bad index also returns False, the same answer
            ' as for an unselected item.
            If theItem.IsSelected Then
                Return True
            Else
                Return False
            End If
        Catch exceptionObject As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("VisListBox", "QueryState", "The specified index was outside the range of valid values.", TraceLevel.Warning)
            Return False
        End Try
    End Function

    ' ========================================================================
    ' [VISTA - GUI - Database] Access - Function - Insert/Modify
    ' ========================================================================
    Public Function Clear() As Boolean Implements ISalList.Clear
        Try
            Me.Items.Clear()
            ' Assigning True through the function name lets the Try block finish normally with
            ' that result.
            Clear = True
        Catch e As Exception
            SalTrace.WriteLine("VisListBox", "Clear", "Exception occurred:  " & e.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function

    ' ========================================================================
    ' [VISTA - GUI - Database] Access - Function - Insert/Modify
    ' ========================================================================
    Public Function SetTabs(ByVal arrTabStops As SalDecimalArray) As Boolean Implements ISalList.SetTabs
        Try
            ' An empty array is refused, and the previously stored tab stops stay in place. A
            ' Nothing array throws on Count, and the general Catch returns False.
            If arrTabStops.Count = 0 Then
                Return False
            End If
            m_TabsArray = arrTabStops
            SetTabs = True
        Catch e As Exception
            SalTrace.WriteLine("VisListBox", "SetTabs", "Exception occurred:  " & e.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function

    ' ========================================================================
    ' [VISTA - GUI - Database] Access - Function - Insert/Modify
    ' ========================================================================
    Public Function SetTabs(ByVal arrTabStops As SalNumericArray(Of SalDecimal)) As Boolean Implements ISalList.SetTabs
        Try
            If arrTabStops.Count = 0 Then
                Return False
            End If
            ' This overload fills m_TabsNumArray only and leaves m_TabsArray as it was.
            m_TabsNumArray = arrTabStops
            SetTabs = True
        Catch e As Exception
            SalTrace.WriteLine("VisListBox", "SetTabs", "Exception occurred:  " & e.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function

    ' ========================================================================
    ' [VISTA - GUI - Database] Access - Function - Insert/Modify
    ' ========================================================================
    Public Function Files(ByVal path As SalTextBoxString, ByRef strReceivePathName As String, ByVal fileAttrs As Long) As Boolean Implements ISalList.Files

        Try
            Dim dir As DirectoryInfo = New DirectoryInfo(path.Value)
            ' GetFiles runs before any state changes. If the directory is missing or unreadable,
            ' the list, strReceivePathName and m_FilesDir all keep their previous contents.
            Dim out As FileInfo() = dir.GetFiles()
            ' strReceivePathName gets the path text exactly as passed, while m_FilesDir gets the
            ' resolved full path; a relative name is resolved against the current directory.
            strReceivePathName = path.Value
            m_FilesDir = dir.FullName
            Dim i As Integer
            Dim myAttr As FileAttribute

            ' Clearing happens only after the directory was read, and it comes before the flag is
            ' examined.
            Me.Items.Clear()

            ' Each case also accepts its file attribute flag combined with FA_Exclusive. Only
            ' these exact values match, so other combinations of bits fall to Case Else.
            Select Case fileAttrs
                Case SalFile.FA_Archive, SalFile.FA_Exclusive Or SalFile.FA_Archive
                    ' The Archive, Hidden, ReadOnly and System cases add the bare file Name when
                    ' the matching attribute bit is set. For an empty directory, GetUpperBound
                    ' returns -1, so the loop is skipped and True is still returned.
                    For i = 0 To out.GetUpperBound(0)
                        myAttr = FileSystem.GetAttr(out(i).FullName)
                        If (myAttr And FileAttribute.Archive) = FileAttribute.Archive Then
                            Me.Items.Add(out(i).Name)
                        End If
                    Next i
                    Return True
                Case SalFile.FA_Directory, SalFile.FA_Exclusive Or SalFile.FA_Directory
                    ' Directory mode ignores the file array and lists each subdirectory by its
                    ' full path, unlike the file modes, which add bare names.
                    Dim theDirectories() As DirectoryInfo = dir.GetDirectories
                    For i = 0 To theDirectories.GetUpperBound(0)
                        Me.Items.Add(theDirectories(i).FullName)
                    Next i
                    Return True
                Case SalFile.FA_Drive, SalFile.FA_Exclusive Or SalFile.FA_Drive
                    ' Drive mode lists every logical drive string, and path only has to be a
                    ' readable directory so that GetFiles above succeeds.
                    Dim theDrives() As String = Environment.GetLogicalDrives
                    For i = 0 To theDrives.GetUpperBound(0)
                        Me.Items.Add(theDrives(i))
                    Next i
                    Return True
                ' FA_Exclusive on its own adds nothing and still reports success.
                Case SalFile.FA_Exclusive
                    SalTrace.WriteLine("VisListBox", "Files", "Flag FA_Exclusive should be used only with other file attribute flags.", TraceLevel.Warning)
                    Return True
                Case SalFile.FA_Hidden, SalFile.FA_Exclusive Or SalFile.FA_Hidden
                    For i = 0 To out.GetUpperBound(0)
                        myAttr = FileSystem.GetAttr(out(i).FullName)
                        If (myAttr And FileAttribute.Hidden) = FileAttribute.Hidden Then
                            Me.Items.Add(out(i).Name)
                        End If
                    Next i
                    Return True
                Case SalFile.FA_Queued, SalFile.FA_Exclusive Or SalFile.FA_Queued
                    SalTrace.WriteLine("VisListBox", "Files", "Flag FA_Queued is not currently implemented.", TraceLevel.Warning)
                    Return True
                Case SalFile.FA_ReadOnly, SalFile.FA_Exclusive Or SalFile.FA_ReadOnly
                    For i = 0 To out.GetUpperBound(0)
                        myAttr = FileSystem.GetAttr(out(i).FullName)
                        If (myAttr And FileAttribute.ReadOnly) = FileAttribute.ReadOnly Then
                            Me.Items.Add(out(i).Name)
                        End If
                    Next i
                    Return True
                Case SalFile.FA_Standard
                    For i = 0 To out.GetUpperBound(0)
                        myAttr = FileSystem.GetAttr(out(i).FullName)
                        ' With no flags, a file is listed only when its attributes include neither
                        ' the Hidden nor the System bit.
                        If (myAttr And (FileAttribute.Hidden Or FileAttribute.System)) = 0 Then
                            Me.Items.Add(out(i).Name)
                        End If
                    Next i
                    Return True
                Case SalFile.FA_System, SalFile.FA_Exclusive Or SalFile.FA_System
                    For i = 0 To out.GetUpperBound(0)
                        myAttr = FileSystem.GetAttr(out(i).FullName)
                        If (myAttr And FileAttribute.System) = FileAttribute.System Then
                            Me.Items.Add(out(i).Name)
                        End If
                    Next i
                    Return True
                Case Else
                    ' An unmatched flag value returns False, and the list is left empty because it
                    ' was already cleared.
                    Return False
            End Select
        Catch exceptionObject As System.IO.FileNotFoundException
            ' FileNotFoundException derives from IOException, so it must stay above that Catch. A
            ' missing directory raises DirectoryNotFoundException, which is also an IOException
            ' and is reported by the next Catch.
            SalTrace.WriteLine("VisListBox", "Files", "Target file does not exist.", TraceLevel.Warning)
            Return False
        Catch exceptionObject As System.IO.IOException
            SalTrace.WriteLine("VisListBox", "Files", "Pathname is invalid or contains wildcards.", TraceLevel.Warning)
            Return False
        Catch exceptionObject As System.Security.SecurityException
            SalTrace.WriteLine("VisListBox", "Files", "The caller does not have the required permission.", TraceLevel.Warning)
            Return False
        Catch exceptionObject As System.UnauthorizedAccessException
            SalTrace.WriteLine("VisListBox", "Files", "The caller does not have the required permission.", TraceLevel.Warning)
            Return False
        Catch exceptionObject As System.ArgumentNullException
            ' ArgumentNullException is a subclass of ArgumentException, so it must stay above that
            ' Catch to keep its own message. A Nothing path.Value reaches here from the
            ' DirectoryInfo constructor.
            SalTrace.WriteLine("VisListBox", "Files", "FileName is a null reference.", TraceLevel.Warning)
            Return False
        Catch exceptionObject As System.ArgumentException
            SalTrace.WriteLine("VisListBox", "Files", "Pathname is empty or contains invalid characters.", TraceLevel.Warning)
            Return False
        Catch exceptionObject As System.IndexOutOfRangeException
            SalTrace.WriteLine("VisListBox", "Files", "Index Out Of Range Exception occurred.", TraceLevel.Warning)
            Return False
        End Try
    End Function

End Class
End Namespace
