' Adds, inserts, finds, selects and reads the items of the list box, each held as a VisRecord that
' carries display text and an integer value. A SalTrace call logs each failure, which is then
' returned as -1, False or an empty string instead of being thrown. m_bSorted decides whether Add
' keeps the list ordered itself and whether VisListAddValue turns on the base Sorted switch for
' its one Add. On their normal paths, the other adding and inserting methods leave the base Sorted
' switch set to False. While items or selections change, m_bIndexChangedByCode is set to True, and
' most mutators clear it again in a Finally block. In multiple-selection mode, SetSelect tracks
' its state across calls through m_bAllItemsSelected and m_LastSelectedIndex.
Imports System.Runtime.InteropServices
Imports System.Windows.Interop
Imports System.Windows.Threading

Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.Windows


Imports VB = Microsoft.VisualBasic

Namespace Windows

Partial Public Class SalListBox
    Inherits Wpf.Emulation.ListBox
    Implements ISalDragDrop, ISalList, IMessageable



#Region " Fields "

    ' caches
    Private m_bSorted As Boolean
    ''' <summary>
    ''' Set to True when SetSelect(-1) selects every item in multiple-selection mode, so the next
    ''' SetSelect with a real index first clears all of those selections.
    ''' </summary>
    Private m_bAllItemsSelected As Boolean

#End Region

#Region " Methods"

    ''' <summary>
    ''' Appends a text/value pair and returns the position reported by Items.Add, or -1 after
    ''' logging if anything throws.
    ''' </summary>
    Public Function VisListAddValue(ByVal strTextToAdd As String, ByVal intValueToAdd As Long) As Long Implements ISalList.VisListAddValue
        Try

            Dim intIndex As Integer
            ' CInt throws OverflowException when the Long value does not fit in an Integer, and
            ' that exception lands in the SystemException handler below.
            Dim myItem As New VisRecord(Me, strTextToAdd, CInt(intValueToAdd), MyBase.UseTabStops)
            ' The base list sorts only for the duration of this one Add when the cached m_bSorted
            ' flag is on.
            If m_bSorted = True Then
                MyBase.Sorted = True
            End If

            MyBase.Refresh()

            intIndex = MyBase.Items.Add(myItem)

            ' Turned off again right after the Add, so later Insert calls place items at the exact
            ' positions asked for.
            MyBase.Sorted = False
            MyBase.Refresh()

            Return intIndex
        Catch ex As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("SalListBOx", "VisListAddValue", "Index was out of range.", TraceLevel.Error)
            Return -1L
        Catch ex As System.NullReferenceException
            SalTrace.WriteLine("SalListBOx", "VisListAddValue", "Null Reference Exception.", TraceLevel.Error)
            Return -1L
        Catch ex As System.SystemException
            ' ArgumentOutOfRangeException and NullReferenceException both derive from
            ' SystemException, so their handlers have to stay above this one or they would never
            ' be reached.
            SalTrace.WriteLine("SalListBOx", "VisListAddValue", "There is insufficient space available to add the new item to the list.", TraceLevel.Error)
            Return -1L
        Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "VisListAddValue", "Exception occured: " + ex.Message, TraceLevel.Error)
            Return -1L
        End Try

    End Function

    ''' <summary>
    ''' Replaces the whole list with the strings of the array and returns how many positions were
    ''' filled; each new item gets value 0 because it goes through Insert.
    ''' </summary>
    Public Function VisListArrayPopulate(ByVal sText As StringArray) As Long Implements ISalList.VisListArrayPopulate

        Dim intReturn As Long = -1
        Dim index As Integer

        ' Clear runs before the Try block, so the list is already empty even when reading sText
        ' throws afterwards.
        Clear()

        Try
            ' Insert reports a bad position by returning -1 rather than throwing, so one failed
            ' insert does not stop the loop.
            For index = 0 To sText.TrueLength - 1
                Insert(index, sText(index))
            Next
            ' A VB For loop leaves its counter one past the upper bound, so this is TrueLength:
            ' with 3 strings the loop runs 0, 1, 2 and returns 3, and with 0 strings it returns 0.
            intReturn = index
            Return intReturn

        Catch ex As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("VisListBox", "VisListArrayPopulate",
                    "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Error)
            Return -1L
        Catch ex As System.NullReferenceException
            SalTrace.WriteLine("VisListBox", "VisListArrayPopulate", "Null Reference Exception.", TraceLevel.Error)
            Return -1L
        Catch ex As Exception
            SalTrace.WriteLine("VisListBox", "VisListArrayPopulate", "Exception occured: " + ex.Message, TraceLevel.Error)
            Return -1L
        End Try
    End Function

    ''' <summary>
    ''' Same as the StringArray overload, but reads from a SalArray(Of String).
    ''' </summary>
    Public Function VisListArrayPopulate(ByVal sText As SalArray(Of String)) As Long Implements ISalList.VisListArrayPopulate

        Dim intReturn As Long = -1
        Dim index As Integer

        Clear()

        Try
            For index = 0 To sText.TrueLength - 1
                Insert(index, sText(index))
            Next
            intReturn = index
            Return intReturn

        Catch ex As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("VisListBox", "VisListArrayPopulate",
                    "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Error)
            Return -1L
        Catch ex As System.NullReferenceException
            SalTrace.WriteLine("VisListBox", "VisListArrayPopulate", "Null Reference Exception.", TraceLevel.Error)
            Return -1L
        Catch ex As Exception
            SalTrace.WriteLine("VisListBox", "VisListArrayPopulate", "Exception occured: " + ex.Message, TraceLevel.Error)
            Return -1L
        End Try
    End Function

    ''' <summary>
    ''' Positions 0 and up insert at that index, -1 appends, and anything below -1 is logged and
    ''' returns -1; m_bSorted is not consulted.
    ''' </summary>
    Public Function VisListInsertValue(ByVal indexToInsert As Long, ByVal strTextToInsert As String, ByVal intValueToInsert As Long) As Long Implements ISalList.VisListInsertValue
        Try
            Dim myItem As New VisRecord(Me, strTextToInsert, CInt(intValueToInsert), MyBase.UseTabStops)
            Dim myIndex As Integer

            MyBase.Sorted = False

            MyBase.Refresh()

            If (indexToInsert > -1L) Then
                ' An index past Count makes the collection throw, and the
                ' ArgumentOutOfRangeException handler then returns -1.
                MyBase.Items.Insert(CInt(indexToInsert), myItem)
                MyBase.Refresh()
                ' Returns the requested position unchanged, not a recomputed one.
                Return indexToInsert
            ElseIf indexToInsert = -1 Then
                myIndex = MyBase.Items.Add(myItem)
                MyBase.Refresh()
                Return myIndex
            Else
                SalTrace.WriteLine("SalListBox", "VisListInsertValue", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Error)
                Return -1L
            End If
        Catch ex As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("SalListBox", "VisListInsertValue", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Error)
            Return -1L
        Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "VisListInsertValue", "Exception occured: " + ex.Message, TraceLevel.Error)
            Return -1L
        End Try

    End Function

    ''' <summary>
    ''' Searches for ValueToFind starting just after StartIndex and wrapping round to the front,
    ''' returning the first matching position or -1.
    ''' </summary>
    Public Function VisListFindValue(ByVal StartIndex As Long, ByVal ValueToFind As Long) As Long Implements ISalList.VisListFindValue

        Try

            Dim m As Long
            Dim bFind As Boolean = False
            ' intCount holds the last valid index, not the number of items.
            Dim intCount As Long = MyBase.Items.Count - 1
            Dim intFoundIndex As Long = -1

            MyBase.Refresh()

            ' A start at or past the last item, or below -1, restarts at 0. Example with 5 items
            ' (last index 4): StartIndex 2 scans 3 and 4 and then wraps to 0..3, while StartIndex
            ' -1 or 4 scans 0..4.
            If StartIndex >= intCount OrElse StartIndex < -1 Then
                StartIndex = 0
            Else
                StartIndex = StartIndex + 1
            End If

            For m = StartIndex To intCount
                ' Every item must be a VisRecord; any other object raises InvalidCastException,
                ' which the generic handler turns into -1.
                If DirectCast(MyBase.Items.Item(CInt(m)), VisRecord).IntValue = CInt(ValueToFind) Then
                    bFind = True
                    intFoundIndex = m
                    Exit For
                End If
            Next

            If bFind = False Then
                ' The wrap-around runs up to and including the adjusted start, so that item can be
                ' checked twice. On an empty list this loop still reads item 0, so the call ends
                ' in a catch block that returns -1.
                For m = 0 To StartIndex
                    If DirectCast(MyBase.Items.Item(CInt(m)), VisRecord).IntValue = CInt(ValueToFind) Then
                        intFoundIndex = m
                        Exit For
                    End If
                Next
            End If

            Return intFoundIndex

        Catch ex As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("SalListBox", "VisListFindValue", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Error)
            Return -1L
        Catch ex As System.NullReferenceException
            SalTrace.WriteLine("SalListBOx", "VisListFindValue", "Null Reference Exception.", TraceLevel.Error)
            Return -1L
        Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "VisListFindValue", "Exception occured: " + ex.Message, TraceLevel.Error)
            Return -1L
        End Try

    End Function

    ''' <summary>
    ''' Returns the integer value stored with the item at index; since errors also return -1, a
    ''' stored value of -1 looks the same as a failure.
    ''' </summary>
    Public Function VisListGetValue(ByVal index As Long) As Long Implements ISalList.VisListGetValue
        Dim myItem As VisRecord

        Try

            MyBase.Refresh()

            myItem = CType(MyBase.Items.Item(CInt(index)), VisRecord)

            Return myItem.IntValue

        Catch ex As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("SalListBox", "VisListGetValue", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Error)
            Return -1L
        Catch ex As System.NullReferenceException
            SalTrace.WriteLine("SalListBOx", "VisListGetValue", "Null Reference Exception.", TraceLevel.Error)
            Return -1L
        Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "VisListGetValue", "Exception occured: " + ex.Message, TraceLevel.Error)
            Return -1L
        End Try

    End Function

    ''' <summary>
    ''' Adds text with value 0 and forces tab stops on; when m_bSorted is set, it finds the ordered
    ''' position itself instead of relying on the base Sorted switch.
    ''' </summary>
    Public Function Add(ByVal strAddToList As String) As Long Implements ISalList.Add

        Try

            Dim intInt As Integer
            Dim intIndex As Integer
            Dim myItem As VisRecord

            Try
                intInt = 0
                myItem = New VisRecord(Me, strAddToList, intInt, True)
                MyBase.UseTabStops = True
                ' The outer Finally clears this flag again on every exit, including the early
                ' Returns inside the loop.
                m_bIndexChangedByCode = True
                If m_bSorted = True Then
                    ' Linear scan for the first existing item that compares greater than or equal
                    ' to the new one; the new record goes in front of it, so an equal item ends up
                    ' after the newcomer. Example: with items A and C, where A compares below B
                    ' and C does not, adding B stops at index 1 and returns 1.
                    For intIndex = 0 To MyBase.Items.Count - 1
                        myItem = CType(MyBase.Items.Item(intIndex), VisRecord)
                        If myItem.CompareTo(New VisRecord(Me, strAddToList, 0, True)) >= 0 Then
                            MyBase.Items.Insert(intIndex, New VisRecord(Me, strAddToList, 0, True))
                            Return intIndex
                        End If
                    Next

                    ' No existing item compared at or above the new one, so it goes at the end.
                    intIndex = MyBase.Items.Add(New VisRecord(Me, strAddToList, 0, True))
                    Return intIndex
                Else
                    If m_bSorted = True Then
                        MyBase.Sorted = True
                    End If
                    MyBase.Refresh()
                    ' In the unsorted case the item is simply appended, and the index from
                    ' Items.Add is returned.
                    intIndex = MyBase.Items.Add(New VisRecord(Me, strAddToList, 0, True))
                    MyBase.Sorted = False
                    MyBase.Refresh()
                    m_bIndexChangedByCode = False
                    Return intIndex
                End If
            Catch ex As System.ArgumentOutOfRangeException
                SalTrace.WriteLine("SalListBOx", "Add", "Index was out of range.", TraceLevel.Error)
                Return -1L
            Catch ex As System.NullReferenceException
                SalTrace.WriteLine("SalListBOx", "Add", "Null Reference Exception.", TraceLevel.Error)
                Return -1L
            Catch ex As System.SystemException
                SalTrace.WriteLine("SalListBOx", "Add", "There is insufficient space available to add the new item to the list.", TraceLevel.Error)
                Return -1L
            Catch ex As Exception
                SalTrace.WriteLine("SalListBox", "Add", "Exception occured: " + ex.Message, TraceLevel.Error)
                Return -1L
            End Try

        Finally
            m_bIndexChangedByCode = False

        End Try

    End Function

    ''' <summary>
    ''' Inserts text with value 0 at a position from 0 to Count inclusive, or appends when given -1;
    ''' any other index returns -1 without a trace. Example: with 3 items, Insert(3, s) appends and
    ''' returns 3, while Insert(4, s) returns -1.
    ''' </summary>
    Public Function Insert(ByVal intIndex As Long, ByVal strInsert As String) As Long Implements ISalList.Insert

        Try

            Dim intInt As Integer
            Dim intNewIndex As Integer
            Dim myItem As VisRecord

            Try
                intInt = 0
                myItem = New VisRecord(Me, strInsert, intInt, MyBase.UseTabStops)

                MyBase.Sorted = False
                MyBase.Refresh()
                m_bIndexChangedByCode = True
                ' Allowing Count itself lets callers such as VisListArrayPopulate fill an empty
                ' list in order.
                If (intIndex >= 0L) And (intIndex <= MyBase.Items.Count) Then
                    MyBase.Items.Insert(CInt(intIndex), myItem)
                    Return intIndex
                ElseIf intIndex = -1 Then
                    intNewIndex = MyBase.Items.Add(myItem)
                    Return intNewIndex
                Else
                    Return -1L
                End If
            Catch ex As System.ArgumentOutOfRangeException
                SalTrace.WriteLine("SalListBox", "Insert", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Error)
                Return -1L
            Catch ex As Exception
                SalTrace.WriteLine("SalListBox", "Insert", "Exception occured: " + ex.Message, TraceLevel.Error)
                Return -1L
            End Try

        Finally
            ' Clears the flag on every path, including the early returns and the handled
            ' exceptions.
            m_bIndexChangedByCode = False

        End Try

    End Function

    ''' <summary>
    ''' Removes the item at intIndex and returns the number of items left, not a position: deleting
    ''' one of 3 items returns 2.
    ''' </summary>
    Public Function Delete(ByVal intIndex As Long) As Long Implements ISalList.Delete

        Try

            MyBase.Refresh()
            m_bIndexChangedByCode = True
            MyBase.Items.RemoveAt(CInt(intIndex))
            m_bIndexChangedByCode = False
            MyBase.Refresh()
            Return MyBase.Items.Count
        Catch ex As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("SalListBox", "Delete", "The index parameter is less than zero or greater than or equal to the value of the Count property of the ListBox.ObjectCollection class.", TraceLevel.Error)
            Return -1L
        Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "Delete", "Exception occured: " + ex.Message, TraceLevel.Error)
            Return -1L
        Finally
            m_bIndexChangedByCode = False

        End Try

    End Function

    ''' <summary>
    ''' Selects one item, or with -1 either clears the selection (single mode) or selects all items
    ''' (multiple mode); it returns False for the -1 clear and for errors.
    ''' </summary>
    Public Function SetSelect(ByVal intIndex As Long) As Boolean Implements ISalList.SetSelect

        Try
            Dim m As Integer
            Dim k As Integer
            Dim j As Integer
            MyBase.Refresh()
            m_bIndexChangedByCode = True
            ' In single-selection mode, selecting a new item is left to the base control, and -1
            ' deselects every item one by one.
            If m_bMultipleSelection = False Then
                If intIndex <> -1 Then
                    MyBase.SetSelected(CInt(intIndex), True)
                    m_bIndexChangedByCode = False
                    Return True
                ElseIf intIndex = -1 Then
                    For m = 0 To (MyBase.Items.Count - 1)
                        MyBase.SetSelected(m, False)
                    Next
                    m_bIndexChangedByCode = False
                    Return False
                End If
            Else
                If intIndex <> -1 Then
                    ' In multiple-selection mode this method keeps at most one item selected by
                    ' itself: an earlier select-all is cleared first, then the previously chosen
                    ' item is cleared.
                    If m_bAllItemsSelected = True Then
                        For k = 0 To (MyBase.Items.Count - 1)
                            MyBase.SetSelected(k, False)
                        Next
                        m_bAllItemsSelected = False
                    End If
                    ' -999 marks that no item has been chosen through this method yet;
                    ' m_LastSelectedIndex stores a position, so it refers to whatever item sits
                    ' there now.
                    If m_LastSelectedIndex <> -999 Then
                        MyBase.SetSelected(m_LastSelectedIndex, False)
                    End If
                    MyBase.SetSelected(CInt(intIndex), True)
                    m_LastSelectedIndex = CInt(intIndex)
                ElseIf intIndex = -1 Then
                    ' SetSelect(-1) in multiple mode selects every item and records that state for
                    ' the next call.
                    For j = 0 To (MyBase.Items.Count - 1)
                        MyBase.SetSelected(j, True)
                    Next
                    m_bAllItemsSelected = True
                End If
                m_bIndexChangedByCode = False
                Return True
            End If
        Catch ex As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("SalListBox", "SetSelect", "The specified index was outside the range of valid values.", TraceLevel.Error)
            m_bIndexChangedByCode = False
            Return False
        Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "SetSelect", "Exception occured: " + ex.Message, TraceLevel.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Only single-selection mode reports a position; in multiple-selection mode this always
    ''' returns -1.
    ''' </summary>
    Public Function QuerySelection() As Long Implements ISalList.QuerySelection

        Try
            MyBase.Refresh()
            If m_bMultipleSelection = False Then
                Return MyBase.SelectedIndex
            Else
                Return -1L
            End If
        Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "QuerySelection", "Exception occured: " + ex.Message, TraceLevel.Error)
            Return -1L
        End Try

    End Function

    ''' <summary>
    ''' Copies the item's text into strText and returns its length; on failure strText keeps its old
    ''' contents and -1 is returned.
    ''' </summary>
    Public Function QueryText(ByVal intIndex As Long, ByRef strText As String) As Long Implements ISalList.QueryText

        Try
            MyBase.Refresh()

            Dim item As VisRecord = DirectCast(MyBase.Items.Item(CInt(intIndex)), VisRecord)

            strText = item.Text
            Return strText.Length
        Catch ex As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("SalListBox", "SetMultiSelect", "The specified index was outside the range of valid values.", TraceLevel.Error)
            Return -1L
        Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "SetMultiSelect", "Exception occured: " + ex.Message, TraceLevel.Error)
            Return -1L
        End Try

    End Function

    ''' <summary>
    ''' Returns the item's text, or an empty string for an index outside 0..Count-1 or after a
    ''' handled exception.
    ''' </summary>
    Public Function QueryTextX(ByVal intIndex As Long) As String Implements ISalList.QueryTextX
        ' Assigning to the function name sets the fallback result that the paths with no Return
        ' hand back.
        QueryTextX = String.Empty

        Try
            MyBase.Refresh()
            If intIndex > -1 AndAlso intIndex < MyBase.Items.Count Then

                Dim item As VisRecord = DirectCast(MyBase.Items.Item(CInt(intIndex)), VisRecord)
                Return item.Text
            End If
        Catch ex As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("SalListBox", "SetMultiSelect", "The specified index was outside the range of valid values.", TraceLevel.Error)
        Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "SetMultiSelect", "Exception occured: " + ex.Message, TraceLevel.Error)
        End Try

    End Function

    ''' <summary>
    ''' Returns the length of the item's text, or -1 if the index is invalid or the item has no
    ''' text.
    ''' </summary>
    Public Function QueryTextLength(ByVal intIndex As Long) As Long Implements ISalList.QueryTextLength

        Try
            MyBase.Refresh()

            Dim item As VisRecord = DirectCast(MyBase.Items.Item(CInt(intIndex)), VisRecord)
            Return item.Text.Length()
        Catch ex As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("SalListBox", "QueryTextLength", "The specified index was outside the range of valid values.", TraceLevel.Error)
            Return -1L
        Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "QueryTextLength", "Exception occured: " + ex.Message, TraceLevel.Error)
            Return -1L
        End Try

    End Function

#End Region

End Class

End Namespace
