' Connects the list box's cursor, label, tab-order, focus, search and multi-selection calls to the
' underlying emulated list box, and most calls report failure through return values after tracing
' the error. The three cursor setters each end by sending one cursor into one of three slots: the
' window cursor, the drag cursor or the no-drop cursor. CursorClear empties the drag and no-drop
' slots. The label routines act on m_lblMyLabel, which InitializeLabel can fill by matching
' m_labelName among the parent's controls. m_bMultipleSelection chooses the branch in the focus
' and selection calls, while GetMultiSelect checks SelectionMode instead.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation

Namespace Windows
Partial Public Class SalListBox
    Inherits Elmerio.TD.Runtime.Wpf.Emulation.ListBox
    Implements ISalDragDrop
    Implements ISalList
    Implements IMessageable


#Region "Private Variables"
    ''' <summary>
    ''' Chooses the multi-selection branches of VisListSetFocusIndex, VisListGetFocusIndex,
    ''' QueryMultiCount and SetMultiSelect; the GetMultiSelect overloads ignore it and test
    ''' SelectionMode instead.
    ''' </summary>
    Private m_bMultipleSelection As Boolean
    ''' <summary>
    ''' Associated label window; every label routine in this class checks it for Nothing and then
    ''' does nothing to a label, though most still report success.
    ''' </summary>
    Private m_lblMyLabel As Elmerio.TD.Runtime.Wpf.Emulation.Label
    ''' <summary>
    ''' Backing store for IsEdited; nothing in this class sets it apart from the property setter.
    ''' </summary>
    Private m_bEdited As Boolean
    ''' <summary>
    ''' Drag cursor slot, filled by the cursor setters with CURSOR_DragDrop and emptied by
    ''' CursorClear.
    ''' </summary>
    Private m_DragCursor As Cursor
    ''' <summary>
    ''' Cursor slot for a drop that is not allowed, filled with CURSOR_DisableDrop and emptied by
    ''' CursorClear.
    ''' </summary>
    Private m_NoDragCursor As Cursor
    ''' <summary>
    ''' Name of the label control to look up in InitializeLabel; when null or empty, no lookup
    ''' happens.
    ''' </summary>
    Private m_labelName As String
#End Region


#Region "Public Sub Routines"

#Region "IListBox Members"
    ''' <summary>
    ''' Sets the cursor for the given state.
    ''' </summary>
    ''' <param name="curResource">The cursor to use.</param>
    ''' <param name="lngType">The state in which to use the new cursor. </param>
    ''' <returns>TRUE on success.</returns>
    Public Function CursorSet(ByVal curResource As Cursor, ByVal lngType As Long) As Boolean
        ' Stays False unless lngType matches one of the three known cursor kinds, so a null cursor
        ' and an unknown kind both give False.
        Dim bRet As Boolean = False
        If curResource Is Nothing Then
            SalSystem.SalTrace.WriteLine("SalListBox", "CursorSet", "Argument 'curResource As Cursor' is null", TraceLevel.Error)
        Else
            Select Case lngType
                Case SalWindows.CURSOR_Window
                    ' For the window kind, the cursor is applied at once and also kept in
                    ' m_NormalCursor; the drag kinds are only stored for later use.
                    Me.Cursor = curResource
                    m_NormalCursor = curResource
                    bRet = True
                Case SalWindows.CURSOR_DragDrop
                    m_DragCursor = curResource
                    bRet = True
                Case SalWindows.CURSOR_DisableDrop
                    m_NoDragCursor = curResource
                    bRet = True
                Case Else
                    SalSystem.SalTrace.WriteLine("SalTextBox", "CursorSet", "Incorrect value given for second argument 'lngType'", TraceLevel.Warning)
            End Select
        End If
        Return bRet
    End Function

    Public Function CursorClear(ByVal lngType As Long) As Boolean Implements ISalControl.CursorClear
        ' Clearing CURSOR_Window leaves the cursor untouched and returns False; only the two drag
        ' slots can be emptied, and that returns True.
        Dim bRet As Boolean = False
        Select Case lngType
            Case SalWindows.CURSOR_Window
                Exit Select
            Case SalWindows.CURSOR_DragDrop
                m_DragCursor = Nothing
                bRet = True
            Case SalWindows.CURSOR_DisableDrop
                m_NoDragCursor = Nothing
                bRet = True
            Case Else
                SalSystem.SalTrace.WriteLine("SalTextBox", "CursorClear", "Incorrect value given for argument 'lngType'", TraceLevel.Warning)
        End Select
        Return bRet
    End Function


    ''' <summary>
    ''' Sets the cursor to a file that is stored on disk.
    ''' </summary>
    ''' <param name="sFile">Specifies a .cur cursor file. </param>
    ''' <param name="lngType">The state in which to use the new cursor. </param>
    ''' <returns>TRUE on success.</returns>
    ''' <remarks></remarks>
    Public Function CursorSetFile(ByVal sFile As String, ByVal lngType As Long) As Boolean _
    Implements ISalControl.CursorSetFile
        Dim bRet As Boolean = False
        ' Null and empty paths are both refused before any file access, so Cursor is never
        ' constructed with an empty name.
        If sFile Is Nothing OrElse sFile = String.Empty Then
            SalSystem.SalTrace.WriteLine("SalListBox", "CursorSetFile", "Argument 'sFile As String' is null", TraceLevel.Error)
            Return bRet
        End If

        Dim resource As Cursor = Nothing
        ' A missing or unreadable file makes the Cursor constructor throw; the exception is traced
        ' and resource stays Nothing, so the method returns False.
        Try
            resource = New Cursor(sFile)
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalListBox", "CursorSetFile", "Exception occured: " & ex.Message, TraceLevel.Error)
        End Try
        ' Only a loaded cursor reaches the Select, which uses the same three-way assignment as the
        ' Cursor overload of CursorSet.
        If resource IsNot Nothing Then
            Select Case lngType
                Case SalWindows.CURSOR_Window
                    Me.Cursor = resource
                    m_NormalCursor = resource
                    bRet = True
                Case SalWindows.CURSOR_DragDrop
                    m_DragCursor = resource
                    bRet = True
                Case SalWindows.CURSOR_DisableDrop
                    m_NoDragCursor = resource
                    bRet = True
                Case Else
                    SalSystem.SalTrace.WriteLine("SalTextBox", "CursorSetFile", "Incorrect value given for argument 'lngType'", TraceLevel.Warning)
            End Select
        End If
        Return bRet
    End Function

    ''' <summary>
    ''' Sets the cursor from the bytes of a cursor file.
    ''' </summary>
    ''' <param name="bytes">The content of a cursor file.</param>
    ''' <param name="lngType">The state in which to use the new cursor. </param>
    ''' <returns>TRUE on success.</returns>
    Public Function CursorSet(ByVal bytes As Byte(), ByVal lngType As Long) As Boolean
        ' The byte array is read as the full content of a cursor file through a MemoryStream.
        ' Bytes that do not form a valid cursor throw in the constructor and give False.
        Dim bRet As Boolean = False
        Dim resource As Cursor = Nothing
        Dim stream As Stream
        If bytes Is Nothing Then
            SalSystem.SalTrace.WriteLine("SalPicture", "CursorSetFile", "Argument 'byte array is null", TraceLevel.Error)
        Else
            Try
                ' The stream is handed to the Cursor constructor and not closed here.
                stream = New MemoryStream(bytes)
                resource = New Cursor(stream)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalPicture", "CursorSetFile", ex.Message, TraceLevel.Error)
                resource = Nothing
            End Try
            If resource IsNot Nothing Then
                Select Case lngType
                    Case SalWindows.CURSOR_Window
                        Me.Cursor = resource
                        m_NormalCursor = resource
                        bRet = True
                    Case SalWindows.CURSOR_DragDrop
                        m_DragCursor = resource
                        bRet = True
                    Case SalWindows.CURSOR_DisableDrop
                        m_NoDragCursor = resource
                        bRet = True
                    Case Else
                        SalSystem.SalTrace.WriteLine("SalTextBox", "CursorSetFile", "Incorrect value given for argument 'lngType'", TraceLevel.Warning)
                End Select
            End If
        End If
        Return bRet
    End Function


#End Region

    ''' <summary>
    ''' Returns True without changing items or selection.
    ''' </summary>
    Public Function ClearField() As Boolean Implements ISalControl.ClearField
        Return True
    End Function

    Public Property IsEdited() As Boolean Implements ISalControl.IsEdited
        Get
            Return m_bEdited
        End Get
        Set(ByVal Value As Boolean)
            m_bEdited = Value
        End Set
    End Property


    ''' <summary>
    ''' Sets the focus to a specified item and scrolls the item into view.
    ''' </summary>
    ''' <param name="listItemIndex">The index of the item to bring into view.</param>
    ''' <returns>-1 if the index is out of range or on error, 0 for a multiple-selection list,
    ''' otherwise the item index of the item with the focus.</returns>
    ''' <remarks></remarks>
    Public Function VisListSetFocusIndex(ByVal listItemIndex As Long) As Long Implements ISalList.VisListSetFocusIndex
        ' Checks the index before any UI work. For a list of 5 items, only 0 to 4 go on; 5 or -1
        ' returns -1 at once.
        If listItemIndex < 0 OrElse listItemIndex >= Me.Items.Count Then
            Return -1
        End If
        Try
            ' The multi-selection path scrolls the item to the top and records it as the focus
            ' index without selecting it. The result is 0 there, not the index.
            Me.Refresh()
            If Me.m_bMultipleSelection Then
                Me.TopIndex = CInt(listItemIndex)
                Me.m_intFocusIndex = CInt(listItemIndex)
                Return 0
            Else
                ' In single selection, focusing means selecting. The result is read back from
                ' SelectedIndex, so it is whatever the control accepted.
                Me.SelectedIndex = CInt(listItemIndex)
                Me.m_intFocusIndex = Me.SelectedIndex
                Return Me.SelectedIndex
            End If
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalListBox", "VisListSetFocusIndex", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns the item index of the item whose caret has the focus.
    ''' </summary>
    ''' <returns>The item index of the item that currently has the caret.</returns>
    Public Function VisListGetFocusIndex() As Long Implements ISalList.VisListGetFocusIndex
        ' For a multi-selection list, the index stored by VisListSetFocusIndex is returned. When
        ' the stored value equals -999, the method falls back to SelectedIndex.
        Try
            Me.Refresh()
            If Me.m_bMultipleSelection Then
                If Me.m_intFocusIndex <> -999 Then
                    Return Me.m_intFocusIndex
                Else
                    Return Me.SelectedIndex
                End If
            Else
                Return Me.SelectedIndex
            End If
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalListBox", "VisListGetFocusIndex", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

#End Region

#Region "ISalList Members"
    ''' <summary>
    ''' Gives -1 for a single-selection list so callers can tell it apart from a multi-selection
    ''' list with 0 items selected.
    ''' </summary>
    Public Function QueryMultiCount() As Long Implements ISalList.QueryMultiCount
        Try
            If Not Me.m_bMultipleSelection Then
                Return -1
            Else
                Return Me.SelectedIndices.Count
            End If
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalListBox", "GetMultiSelect", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Case-insensitive whole-text search that starts after startIndex and wraps around to the
    ''' beginning. Returns the first matching index, or -1 when there is no match, the list is empty
    ''' or an exception is traced.
    ''' </summary>
    Public Function VisListFindString(ByVal startIndex As Long, ByVal textToFind As String) As Long Implements ISalList.VisListFindString
        Dim returnValue As Long = -1
        Try
            If Me.Items.Count > 0 Then
                Dim bFound As Boolean = False
                Dim MaxNumber As Long = Me.Items.Count - 1
                Dim i As Long
                Me.Refresh()
                ' Both the search text and each item's ToString are upper-cased before comparing,
                ' so "abc" matches "ABC" but not "abcd". A null textToFind throws here, is traced
                ' and gives -1.
                textToFind = textToFind.ToUpper()
                ' An out-of-range start restarts at 0, and any other start moves one past itself.
                ' With 5 items (MaxNumber 4): startIndex 2 searches 3..4 and then wraps to 0..3.
                ' Passing -1 searches 0..4 then 0..0. Passing 4 or more, or less than -1, starts
                ' again at 0.
                If startIndex >= MaxNumber OrElse startIndex < -1 Then
                    startIndex = 0
                Else
                    startIndex += 1
                End If
                For i = startIndex To MaxNumber
                    If Me.Items.Item(CInt(i)).ToString().ToUpper() = textToFind Then
                        bFound = True
                        returnValue = i
                        Exit For
                    End If
                Next i
                If Not bFound Then
                    ' The wrap-around pass runs from 0 up to and including startIndex, so the item
                    ' at the adjusted start is checked a second time.
                    For i = 0 To startIndex
                        If Me.Items.Item(CInt(i)).ToString().ToUpper() = textToFind Then
                            returnValue = i
                            Exit For
                        End If
                    Next i
                End If
            End If
        Catch ex As ArgumentOutOfRangeException
            SalSystem.SalTrace.WriteLine("SalListBox", "VisListFindString", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Error)
        Catch ex As NullReferenceException
            SalSystem.SalTrace.WriteLine("SalListBox", "VisListFindString", "Null Reference Exception.", TraceLevel.Error)
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalListBox", "VisListFindString", "Exception occured: " & ex.Message, TraceLevel.Error)
        End Try
        Return returnValue
    End Function

    Public Function VisListGetText(ByVal listItemIndex As Long) As String Implements ISalList.VisListGetText
        Try
            Me.Refresh()
            ' A negative index returns an empty string without calling QueryTextX. An index past
            ' the end is handled by the ArgumentOutOfRangeException branch, which also returns an
            ' empty string.
            If listItemIndex >= 0 Then
                Return Me.QueryTextX(listItemIndex)
            Else
                Return String.Empty
            End If
        Catch ex As ArgumentOutOfRangeException
            SalSystem.SalTrace.WriteLine("SalListBox", "VisListGetText", "The specified index was outside the range of valid values.", TraceLevel.Error)
            Return String.Empty
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalListBox", "VisListGetText", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return String.Empty
        End Try
    End Function


#End Region

#Region "ISalControl Interface Members"

    ''' <summary>
    ''' Places this control in the tab order in the position of the supplied control.
    ''' </summary>
    ''' <param name="insertAfterControl">The control whose tab position is exchanged with this control.</param>
    ''' <returns>TRUE on success.</returns>
    Public Function VisWinSetTabOrder(ByVal insertAfterControl As ISalControl) As Boolean _
    Implements ISalControl.VisWinSetTabOrder

        Try
            ' Passing Nothing takes this control out of the tab order and still counts as success.
            If insertAfterControl IsNot Nothing Then
                Dim myControlTabIndex As Integer
                ' DirectCast throws InvalidCastException when the argument does not implement
                ' IControl; the catch traces it and returns False.
                Dim relatedControl As Elmerio.TD.Runtime.Wpf.Emulation.IControl = DirectCast(insertAfterControl, _
                                                                                        Elmerio.TD.Runtime.Wpf.Emulation.IControl)
                relatedControl.TabStop = True
                Me.TabStop = True
                ' The two tab indices are swapped, only when this control comes first, not
                ' shifted. If this control has 2 and the other has 5, afterwards this control has
                ' 5 and the other has 2. Both controls are made tab stops first.
                myControlTabIndex = Me.TabIndex
                Dim relatedControltabIndex As Integer = relatedControl.TabIndex
                Dim tempTabIndex As Integer = myControlTabIndex
                If myControlTabIndex < relatedControltabIndex Then
                    Me.TabIndex = relatedControltabIndex
                    relatedControl.TabIndex = tempTabIndex
                End If
                ' Returns True even when no swap happened because this control already had the
                ' higher or equal tab index.
                Return True
            Else
                Me.TabStop = False
                Return True
            End If
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalListBox", "VisWinSetTabOrder", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gets the window label text.
    ''' </summary>
    ''' <param name="strText">The variable to hold the text.</param>
    ''' <param name="intLength">The length of the variable.</param>
    ''' <returns>The number of visible characters in the label or 0 on error.</returns>
    Public Function GetControlLabelText(ByRef strText As String, ByVal intLength As Long) As Long _
    Implements ISalControl.GetControlLabelText
        ' The full label length is read first so that the requested length can be compared with it
        ' below.
        Dim labelLength As Long = 0
        If m_lblMyLabel IsNot Nothing Then labelLength = m_lblMyLabel.Text.Length
        Try
            If m_lblMyLabel Is Nothing Then
                strText = String.Empty
                Return 0
            ElseIf intLength < labelLength Then
                strText = m_lblMyLabel.Text.Substring(0, CInt(intLength))
            ElseIf intLength >= labelLength Then
                strText = m_lblMyLabel.Text
            End If
            Return strText.Length
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalListBox", "GetControlLabelText", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Sets the label text.
    ''' </summary>
    ''' <param name="strText">The text to set.</param>
    ''' <returns>TRUE on success.</returns>
    Public Function SetControlLabelText(ByVal strText As String) As Boolean _
    Implements ISalControl.SetControlLabelText
        Try
            ' With no label attached, the text is dropped and the call still returns True.
            If m_lblMyLabel IsNot Nothing Then
                m_lblMyLabel.Text = strText
            End If
            Return True
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalListBox", "SetControlLabelText", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Hides the control and its label window.
    ''' </summary>
    ''' <returns>TRUE on success.</returns>
    Public Function HideControlAndLabel() As Boolean _
    Implements ISalControl.HideControlAndLabel
        Try
            ' A control that is already hidden returns False and its label is left as it is; only
            ' a visible control hides both and returns True.
            If Me.Visible Then
                Me.Hide()
                If m_lblMyLabel IsNot Nothing Then
                    m_lblMyLabel.Visible = False
                End If
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalListBox", "HideControlAndLabel", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Search in the ParentControls for a label-contol with the same name as the window-control.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitializeLabel() Implements ISalControl.InitializeLabel
        ' Takes the first control in the parent's collection that has the wanted name and is a
        ' Label. A same-named control of another type is skipped, and when nothing matches, Label
        ' keeps its previous value.
        If (Not String.IsNullOrEmpty(m_labelName)) Then
            For Each ctl As Elmerio.TD.Runtime.Wpf.Emulation.IControl In Me.ParentControl.Controls
                If ctl.Name = m_labelName AndAlso TypeOf ctl Is Elmerio.TD.Runtime.Wpf.Emulation.Label Then
                    Me.Label = DirectCast(ctl, Elmerio.TD.Runtime.Wpf.Emulation.Label)
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Shows the control and makes its label window visible.
    ''' </summary>
    ''' <returns>TRUE on success.</returns>
    Public Function ShowControlAndLabel() As Boolean _
    Implements ISalControl.ShowControlAndLabel
        Try
            ' Shows the control every time, with no check of the current visibility like the one
            ' in HideControlAndLabel, so repeated calls still return True.
            Me.Show()
            If m_lblMyLabel IsNot Nothing Then
                m_lblMyLabel.Visible = True
            End If
            Return True
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalListBox", "ShowControlAndLabel", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Disables the control and associated label and paints them in a disabled state.
    ''' </summary>
    ''' <returns>TRUE on success.</returns>
    Public Function DisableControlAndLabel() As Boolean _
    Implements ISalControl.DisableControlAndLabel
        Try
            ' The label is disabled only when one is attached; without one, the call still reports
            ' success after disabling the list.
            Me.Enabled = False
            If m_lblMyLabel IsNot Nothing Then
                m_lblMyLabel.Enabled = False
            End If
            Return True
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalListBox", "DisableControlAndLabel", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Enables the control and associated label.
    ''' </summary>
    ''' <returns>TRUE on success.</returns>
    Public Function EnableControlAndLabel() As Boolean _
    Implements ISalControl.EnableControlAndLabel
        Try
            Me.Enabled = True
            If m_lblMyLabel IsNot Nothing Then
                m_lblMyLabel.Enabled = True
            End If
            Return True
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalListBox", "EnableControlAndLabel", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Gets the window handle of the label control, if one exists.
    ''' </summary>
    ''' <returns>An ISalWindow for the label control or NULL if none exists.</returns>
    Public Function GetWindowLabel() As ISalWindow Implements ISalControl.GetWindowLabel
        ' The label is exposed only when SalManagedForm.bStaticsAsWindows is set and the label
        ' itself implements ISalWindow; otherwise callers get Nothing.
        If SalManagedForm.bStaticsAsWindows AndAlso TypeOf Me.Label Is ISalWindow Then
            Return DirectCast(Me.Label, ISalWindow)
        Else
            Return Nothing
        End If
    End Function
#End Region

    Public Function DropFilesAcceptFiles(ByVal bAccept As Boolean) As Boolean _
    Implements ISalControl.DropFilesAcceptFiles

        ' Only toggles AllowDrop, with no file-drop handling here, and always reports success.
        Me.AllowDrop = bAccept

        Return True
    End Function


#Region "SAL COMMANDS"

    ''' <summary>
    ''' Return Nothing converts to False for a Boolean, so this and the other command queries below
    ''' each report False.
    ''' </summary>
    Public Function Can_Cut() As Boolean Implements ISalControl.Can_Cut
        Return Nothing
    End Function

    Public Function Can_Paste() As Boolean Implements ISalControl.Can_Paste
        Return Nothing
    End Function

    Public Function Can_Undo() As Boolean Implements ISalControl.Can_Undo
        Return Nothing
    End Function

    Public Function Cleared() As Boolean Implements ISalControl.Cleared
        Return Nothing
    End Function

    Public Function Copied() As Boolean Implements ISalControl.Copied
        Return Nothing
    End Function

    Public Function C_u_t() As Boolean Implements ISalControl.C_u_t
        Return Nothing
    End Function

    Public Function Pasted() As Boolean Implements ISalControl.Pasted
        Return Nothing
    End Function

    Public Function Undone() As Boolean Implements ISalControl.Undone
        Return Nothing
    End Function

#End Region

#Region "Multiple Selection"

    Public Function VisListGetIndexFromPoint(ByVal pointX As Long, ByVal pointY As Long) As Long Implements ISalList.VisListGetIndexFromPoint
    End Function

    Public Function SetMultiSelect(ByVal intIndex As Long, ByVal blnSelect As Boolean) As Boolean _
    Implements ISalList.SetMultiSelect
        ' Stays False for single-selection lists and for an index below -1, which matches neither
        ' branch.
        Dim returnValue As Boolean = False
        Try
            If Me.m_bMultipleSelection Then
                ' The flag is raised for the selection changes and lowered afterwards on the
                ' normal path and in both catch blocks, so it does not stay set after this call
                ' returns.
                Me.m_bIndexChangedByCode = True
                ' A non-negative index selects or deselects that one item. An index past the end
                ' throws ArgumentOutOfRangeException, is traced and returns False.
                If intIndex > -1 Then
                    If blnSelect Then
                        Me.SetSelected(CInt(intIndex), True)
                    Else
                        Me.SetSelected(CInt(intIndex), False)
                    End If
                    returnValue = True
                ElseIf intIndex = -1 Then
                    If blnSelect Then
                        Dim index As Long
                        For index = 0 To Me.Items.Count - 1
                            Me.SetSelected(CInt(index), True)
                        Next
                    Else
                        Me.ClearSelected()
                    End If
                    returnValue = True
                End If
                Me.m_bIndexChangedByCode = False
            Else
                returnValue = False
            End If
        Catch ex As ArgumentOutOfRangeException
            SalSystem.SalTrace.WriteLine("SalListBox", "SetMultiSelect", "The specified index was outside the range of valid values.", TraceLevel.Error)
            Me.m_bIndexChangedByCode = False
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalListBox", "SetMultiSelect", "Exception occured: " & ex.Message, TraceLevel.Error)
            Me.m_bIndexChangedByCode = False
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Fills selectedArray from position 0 with the selected indices in SelectedIndices order,
    ''' after clearing it. Returns True only when at least one index was written. For any mode other
    ''' than Multiple, the array is left untouched and the result is False.
    ''' </summary>
    Public Function GetMultiSelect(ByVal selectedArray As SalLongArray) As Boolean Implements ISalList.GetMultiSelect
        Dim index As Integer = 0
        Dim value As Object
        Try
            If Me.SelectionMode = SelectionMode.Multiple Then
                selectedArray.Clear()

                For Each value In Me.SelectedIndices
                    ' Each entry in SelectedIndices arrives as Object and is converted with CLng.
                    ' An entry that cannot convert throws, and the exception is traced with a
                    ' False result.
                    selectedArray.Value(index) = CLng(value)
                    index += 1
                Next
                If selectedArray.Count = 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalListBox", "GetMultiSelect", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same filling as the SalLongArray overload, but each index is wrapped in a new SalLong before
    ''' being stored.
    ''' </summary>
    Public Function GetMultiSelect(ByVal selectedArray As SalNumericArray(Of SalLong)) As Boolean _
    Implements ISalList.GetMultiSelect
        Dim index As Integer = 0
        Dim value As Object
        Try
            If Me.SelectionMode = SelectionMode.Multiple Then
                selectedArray.Clear()

                For Each value In Me.SelectedIndices
                    ' Elements are written by position through the default indexer; with indices 1
                    ' and 4 selected, slots 0 and 1 receive 1 and 4.
                    selectedArray(CInt(index)) = New SalLong(CLng(value))
                    index += 1
                Next
                If selectedArray.Count = 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalListBox", "GetMultiSelect", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Decimal variant of the same filling; indices are converted with CDec and stored through
    ''' Value.
    ''' </summary>
    Public Function GetMultiSelect(ByVal selectedArray As SalDecimalArray) As Boolean Implements ISalList.GetMultiSelect
        Dim index As Integer = 0
        Dim value As Object
        Try
            If Me.SelectionMode = SelectionMode.Multiple Then
                selectedArray.Clear()

                For Each value In Me.SelectedIndices
                    selectedArray.Value(index) = CDec(value)
                    index += 1
                Next
                If selectedArray.Count = 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalListBox", "GetMultiSelect", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same as the other overloads, with each index stored as a new SalDecimal in a generic numeric
    ''' array.
    ''' </summary>
    Public Function GetMultiSelect(ByVal selectedArray As SalNumericArray(Of SalDecimal)) As Boolean _
    Implements ISalList.GetMultiSelect
        Dim index As Integer = 0
        Dim value As Object
        Try
            If Me.SelectionMode = SelectionMode.Multiple Then
                ' Clearing comes before any check of the selection, so in Multiple mode a call
                ' with nothing selected still empties the caller's array and then returns False.
                selectedArray.Clear()

                For Each value In Me.SelectedIndices
                    selectedArray(CInt(index)) = New SalDecimal(CDec(value))
                    index += 1
                Next
                If selectedArray.Count = 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalListBox", "GetMultiSelect", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

#End Region

End Class
End Namespace
