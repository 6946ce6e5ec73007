Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Security

Imports Elmerio.TD.Runtime.Database
Imports Elmerio.TD.Runtime.Windows.Form.VisualBasic
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation


Namespace Windows
Partial Public Class SalTreeView
    Inherits Elmerio.TD.Runtime.Wpf.Emulation.TreeView
    Implements ISalTreeView, ISalList, IMessageable


    Private m_lblMyLabel As Elmerio.TD.Runtime.Wpf.Emulation.Label
    Private m_NodeExtension As Dictionary(Of Elmerio.TD.Runtime.Wpf.Emulation.TreeNode, SalTreeNode)
    Private m_labelName As String

    Public Function GetControlLabelText(ByRef strText As String, ByVal Length As Long) As Long Implements ISalControl.GetControlLabelText
        ' The tree's own Text is used when no label is attached. The result is 1 in both cases.
        If (Not (m_lblMyLabel) Is Nothing) Then
            strText = m_lblMyLabel.Text
            Length = m_lblMyLabel.Text.Length
        Else
            strText = Me.Text
            Length = Me.Text.Length
        End If

        Return 1
    End Function

    Public Function SetControlLabelText(ByVal strText As String) As Boolean Implements ISalControl.SetControlLabelText
        ' When a label exists, its text is changed in place of the tree's, mirroring
        ' GetControlLabelText.
        If Not (m_lblMyLabel Is Nothing) Then
            m_lblMyLabel.Text = strText
        Else
            Me.Text = strText
        End If

        Return True
    End Function

    Public Function HideControlAndLabel() As Boolean Implements ISalControl.HideControlAndLabel
        ' The label and the tree are hidden together, so the label does not stay visible beside a
        ' hidden tree.
        If Not (m_lblMyLabel Is Nothing) Then
            m_lblMyLabel.Visible = False
        End If

        Me.Visible = False
        Return True

    End Function


    Public Sub InitializeLabel() Implements ISalControl.InitializeLabel
        If Not String.IsNullOrEmpty(m_labelName) Then
            ' The first sibling in the parent's controls whose name matches and which is a Label
            ' is taken; a matching control of another type is skipped. With no stored name nothing
            ' is searched, and any current label stays.
            For Each oControl As Elmerio.TD.Runtime.Wpf.Emulation.IControl In Me.ParentControl.Controls
                If oControl.Name = m_labelName AndAlso TypeOf oControl Is Elmerio.TD.Runtime.Wpf.Emulation.Label Then
                    Me.Label = DirectCast(oControl, Elmerio.TD.Runtime.Wpf.Emulation.Label)
                    Exit For
                End If
            Next
        End If
    End Sub

    Public Function ShowControlAndLabel() As Boolean Implements ISalControl.ShowControlAndLabel
        ' Showing is symmetric with HideControlAndLabel: the label, when present, becomes visible
        ' with the tree.
        If Not (m_lblMyLabel Is Nothing) Then
            m_lblMyLabel.Visible = True
        End If

        Me.Visible = True
        Return True
    End Function

    Public Function GetWindowLabel() As ISalWindow Implements ISalControl.GetWindowLabel
        ' The label is returned as a window only when statics are treated as windows and it
        ' implements ISalWindow; otherwise the result is Nothing.
        If SalManagedForm.bStaticsAsWindows AndAlso TypeOf Me.Label Is ISalWindow Then
            Return CType(Me.Label, ISalWindow)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Cut and the Can_ queries always report False for this control.
    ''' </summary>
    Public Function C_u_t() As Boolean Implements ISalControl.C_u_t
        Return False
    End Function


    Public Function Can_Cut() As Boolean Implements ISalControl.Can_Cut
        Return False
    End Function

    Public Function Can_Paste() As Boolean Implements ISalControl.Can_Paste
        Return False
    End Function


    Public Function Can_Undo() As Boolean Implements ISalControl.Can_Undo
        Return False
    End Function

    Public Function Cleared() As Boolean Implements ISalControl.Cleared
        Return False
    End Function

    Public Function Copied() As Boolean Implements ISalControl.Copied

    End Function

    Public Function Undone() As Boolean Implements ISalControl.Undone

    End Function

    Public Function Pasted() As Boolean Implements ISalControl.Pasted

    End Function


    Public Function DropFilesAcceptFiles(ByVal bAccept As Boolean) As Boolean Implements ISalControl.DropFilesAcceptFiles
        ' Accepting dropped files maps directly to AllowDrop, and the result is always True.
        Me.AllowDrop = bAccept
        Return True
    End Function

    ' <summary>
    ' This method always returns zero.
    ' </summary>
    Public Function VisListGetIndexFromPoint(ByVal pointX As Long, ByVal pointY As Long) As Long Implements ISalList.VisListGetIndexFromPoint
    End Function

    Public Function SetMultiSelect(ByVal intIndex As Long, ByVal blnSelect As Boolean) As Boolean Implements ISalList.SetMultiSelect

    End Function


    Public Function GetMultiSelect(ByVal selectedArray As SalLongArray) As Boolean Implements ISalList.GetMultiSelect

    End Function

    Public Function GetMultiSelect(ByVal selectedArray As SalNumericArray(Of SalLong)) As Boolean Implements ISalList.GetMultiSelect

    End Function

    Public Function GetMultiSelect(ByVal selectedArray As SalDecimalArray) As Boolean Implements ISalList.GetMultiSelect

    End Function


    Public Function GetMultiSelect(ByVal selectedArray As SalNumericArray(Of SalDecimal)) As Boolean Implements ISalList.GetMultiSelect

    End Function

    Public Function QueryMultiCount() As Long Implements ISalList.QueryMultiCount

    End Function

    Public Function VisListFindString(ByVal startIndex As Long, ByVal textToFind As String) As Long Implements ISalList.VisListFindString

    End Function

    Public Function VisListGetText(ByVal listItemIndex As Long) As String Implements ISalList.VisListGetText
        ' Any index yields an empty string and an error-level trace.
        SalTrace.WriteLine("SalTreeView", "VisListGetText", "Function Not Implemented For SalTreeView", TraceLevel.Error)
        Return String.Empty
    End Function

    Public Function VisListGetFocusIndex() As Long Implements ISalList.VisListGetFocusIndex
        Try
            Dim selectedItem As TreeNode = Me.SelectedNode
            Dim selectedIdx As Long = Me.FindNodeIdx(selectedItem)
            ' VisListPromote acts on the focus item only after the program asked for it here.
            Me.VisListGetFocusIndx = True
            Return selectedIdx
        Catch exc As Exception
            ' Any exception while resolving the selected node is traced and reported as -1.
            SalTrace.WriteLine("SalTreeView", "VisListGetFocusIndex", exc.Message, TraceLevel.Error)
            Return -1
        End Try

    End Function

    Public Function VisListSetFocusIndex(ByVal listItemIndex As Long) As Long Implements ISalList.VisListSetFocusIndex
        VisListSetFocusIndex = -1
        Try
            ' The flag is raised only around the programmatic selection and is always cleared in
            ' Finally, even if FindNode throws. The result is 0 when a node was found and
            ' selected, and -1 otherwise.
            m_bChangedByCode = True
            Dim findItem As TreeNode = Me.FindNode(listItemIndex)
            If Not findItem Is Nothing Then
                Me.SelectedNode = findItem
                VisListSetFocusIndex = 0
            End If

        Catch exc As Exception
            SalTrace.WriteLine("SalTreeView", "VisListSetFocusIndex", exc.Message, TraceLevel.Error)
        Finally
            m_bChangedByCode = False
        End Try

    End Function

    ''' <summary>
    ''' Populates a VisListBox with an array of values.
    ''' </summary>
    ''' <param name="sText">the array.</param>
    ''' <returns>If the population was successful, the method returns the zero-based index of the last item (not the count of items) that was inserted. If it is not successful, the method returns -1.</returns>
    Public Function VisListArrayPopulate(ByVal sText As SalArray(Of String)) As Long Implements ISalList.VisListArrayPopulate

        Dim listIndex As Long = -1
        Try
            Dim i As Integer
            For i = 0 To sText.TrueLength - 1
                Me.Insert(i, sText(i))
            Next
            listIndex = i - 1
            Return listIndex
        Catch exc As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("VisListBox", "VisListArrayPopulate", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Warning)
            Return -1
        Catch err As System.NullReferenceException
            SalTrace.WriteLine("VisListBox", "VisListArrayPopulate", "Null Reference Exception.", TraceLevel.Warning)
            Return -1
        End Try
    End Function


    Public Function VisListArrayPopulate(ByVal sText As StringArray) As Long Implements ISalList.VisListArrayPopulate
        Dim listIndex As Long = -1
        Try
            Dim i As Integer
            For i = 0 To sText.TrueLength - 1
                Me.Insert(i, sText(i))
            Next
            listIndex = i - 1
            Return listIndex
        Catch exc As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("VisListBox", "VisListArrayPopulate", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Warning)
            Return -1
        Catch err As System.NullReferenceException
            SalTrace.WriteLine("VisListBox", "VisListArrayPopulate", "Null Reference Exception.", TraceLevel.Warning)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Adds a string to the hierarchy represented by the list box as a top-level item.
    ''' </summary>
    ''' <param name="strValue">the value to be added.</param>
    ''' <returns>If the value is successfully added, the method returns the one-based index of the newly added item. If not, it returns -1.</returns>
    Public Function Add(ByVal strValue As String) As Long Implements ISalList.Add
        Try
            Me.Items.Add(Me.CreateTreeItem(strValue))
            ' The count after adding equals the one-based position of the new top-level item: with
            ' 3 items, the new one yields 4.
            Return Me.Items.Count
        Catch exc As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("SalTreeView", "Add", "Index was out of range.", TraceLevel.Warning)
            Return -1
        Catch err As System.NullReferenceException
            SalTrace.WriteLine("SalTreeView", "Add", "Null Reference Exception.", TraceLevel.Warning)
            Return -1
        Catch expSys As System.SystemException
            SalTrace.WriteLine("SalTreeView", "Add", "There is insufficient space available to add the new item to the list.", TraceLevel.Warning)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Removes all items from a list box.
    ''' </summary>
    ''' <returns>If the operation was completed successfully, the method returns TRUE, otherwise it returns FALSE.</returns>
    Public Function Clear() As Boolean Implements ISalList.Clear
        Try
            Me.Items.Clear()
            Return True
        Catch
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Deletes an item from the ItemCollection.
    ''' </summary>
    ''' <param name="intIndex">the index of the item to be deleted</param>
    ''' <returns>If the delete operation was successful, the method returns a long value representing the zero-indexed number of remaining items in the ListBox.ObjectCollection . Otherwise, -1 is returned.</returns>
    Public Function Delete(ByVal intIndex As Long) As Long Implements ISalList.Delete
        Try
            Me.Items.RemoveAt(intIndex)
            ' This returns the top-level count left after removal: deleting one of 5 items gives
            ' 4. Children of other nodes are never reached by this index.
            Return Me.Items.Count
        Catch excpArgumentOOR As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("SalTreeView", "Delete", "The index parameter is less than zero or greater than or equal to the value of the Count propertyof the ListBox.ObjectCollection class.", TraceLevel.Warning)
            Return -1

        End Try
    End Function


    Public Function Files(ByVal path As SalTextBoxString, ByRef strPathName As String, ByVal fileAttr As Long) As Boolean Implements ISalList.Files

    End Function


    ''' <summary>
    ''' Inserts an item into the ItemCollection.
    ''' </summary>
    ''' <param name="intIndex">the index of where the item is inserted</param>
    ''' <param name="strAdd">the string to be added</param>
    ''' <returns>If the insert operation was successful, the method returns a long value representing the zero-indexed position of the newly inserted item. If not, the method returns -1.</returns>
    Public Function Insert(ByVal intIndex As Long, ByVal strAdd As String) As Long Implements ISalList.Insert
        Try
            'This class only works for EBTree (SPECIFY_SORT is false)
            'Sorted property prevents unsuccessfull adds for EBTree and prevents Add exception when the treeview is populated

            'If the value of index is equal to the number of items in the 
            'ItemCollection, then newItem is appended to the end of the collection.
            If MyBase.Sorted = False Then
                ' An index equal to Count appends. An index of -1 also appends, and then the index
                ' from Items.Add is returned.
                If intIndex >= 0 And intIndex <= Me.Items.Count Then
                    Me.Items.Insert(intIndex, Me.CreateTreeItem(strAdd))
                    Return intIndex
                ElseIf intIndex = -1 Then
                    Return Me.Items.Add(Me.CreateTreeItem(strAdd))
                Else
                    Return -1
                End If
            Else
                ' In a sorted tree the requested position is ignored and the item is appended.
                Return Me.Items.Add(Me.CreateTreeItem(strAdd))
            End If
        Catch excpArgumentOOR As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("SalListBox", "Insert", "The index was greater than the count of items in the collection OR  the index was less than zero.", TraceLevel.Warning)
            Return -1

        End Try
    End Function


    ''' <summary>
    ''' The overloads pass no context and no error exceptions for the arguments they omit.
    ''' </summary>
    Public Function Populate(ByVal dbHandle As SqlHandle, ByVal query As SqlStatement) As Boolean Implements ISalList.Populate
        Return Me.Populate(dbHandle, query, Nothing, False)
    End Function

    Public Function Populate(ByVal dbHandle As SqlHandle, ByVal query As SqlStatement, ByVal hContext As SalContext) As Boolean Implements ISalList.Populate
        Return Me.Populate(dbHandle, query, hContext, False)
    End Function

    Public Function Populate(ByVal dbHandle As SqlHandle, ByVal query As SqlStatement, ByVal useErrException As Boolean) As Boolean Implements ISalList.Populate
        Return Me.Populate(dbHandle, query, Nothing, useErrException)
    End Function

    ''' <summary>
    ''' The tree is cleared before the query runs. A failed prepare, fetch or INTO read therefore
    ''' leaves it empty or holding only the rows added so far. Each fetched row becomes one
    ''' top-level node. Any exception is traced and reported as False rather than thrown.
    ''' </summary>
    Public Function Populate(ByVal dbHandle As SqlHandle, ByVal query As SqlStatement, ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean Implements ISalList.Populate
        Dim nRowID As SalLong
        Dim statement As SqlStatement
        Dim nINTOs As Integer
        Dim nCount As Integer
        Dim strValue As String = String.Empty
        Dim strAll As String = String.Empty

        Try
            Me.Items.Clear()

            ' Without an explicit statement, the handle's current statement is prepared and
            ' executed again.
            If query Is Nothing Then
                statement = dbHandle.CurrentStatement
            Else
                statement = query
            End If

            If dbHandle.PrepareAndExecute(statement, hContext, useErrException) Then

                Do While dbHandle.FetchNext(nRowID, hContext, useErrException)
                    nINTOs = statement.NumIntos
                    ' INTO positions are one-based, 1 through NumIntos.
                    For nCount = 1 To nINTOs

                        If statement.GetInto(nCount, strValue) = True Then
                            strAll = strAll & strValue & Chr(9)
                        Else
                            ' A failed read ends the whole fill at once, and rows already added
                            ' stay in the tree.
                            Return False
                        End If
                    Next

                    ' Only the final tab is dropped, so columns are separated but not terminated:
                    ' a row of "A", "B" and "C" becomes A, tab, B, tab, C. When NumIntos is 0 the
                    ' string is empty, Mid gets a start of 0 and raises, and the catch returns
                    ' False.
                    If Mid(strAll, strAll.Length, 1) = Chr(9) Then
                        strAll = Mid(strAll, 1, strAll.Length - 1)
                    End If

                    Me.Items.Add(Me.CreateTreeItem(strAll))
                    strAll = String.Empty
                Loop
                statement = Nothing
                Return True
            End If
            Return False
        Catch exc As System.Exception
            SalTrace.WriteLine("SalTreeView", "Populate", "Exception occurred.", TraceLevel.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gets the number of items in the TreeView.
    ''' </summary>
    ''' <returns>The function returns the current number of items when the tree is completely expanded, including non-visible items.</returns>
    Public Function QueryCount() As Long Implements ISalList.QueryCount
        Try
            Dim count As Long = 0
            ' The total depends on the current expand state, not on how many nodes exist. An item
            ' that is not a TreeNode makes the cast fail and the result -1.
            Me.CountShownNodes(Me.Items, count)
            Return count
        Catch exc As Exception
            Return -1
        End Try
    End Function


    ''' <summary>
    ''' Every node visited is counted, but the walk descends only into expanded nodes with children,
    ''' so a collapsed subtree counts as one. Two roots, the first expanded with 3 children and the
    ''' second collapsed with 5, give 5.
    ''' </summary>
    Private Sub CountShownNodes(ByVal nodeGroup As System.Windows.Controls.ItemCollection, ByRef lngCount As Long)
        If nodeGroup.Count > 0 Then
            For Each mainNode As TreeNode In nodeGroup
                lngCount += 1
                If mainNode.IsExpanded AndAlso mainNode.Items.Count > 0 Then
                    Me.CountShownNodes(mainNode.Items, lngCount)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the path of the currently selected item (only the first item if multiple items are selected)
    ''' In our case, it returns the full path name of the node currently selected.
    ''' </summary>
    ''' <param name="strPath">the path of the selected item.</param>
    ''' <returns>boolean if the item is a file or a folder.</returns>
    Public Function QueryFile(ByRef strPath As String) As Boolean Implements ISalList.QueryFile

        Try
            Dim nodeSelected As TreeNode = MyBase.SelectedNode
            ' The node's text, with every "TreeNode: " removed, is taken as a file path. If its
            ' directory exists, that directory and True come back; otherwise the text itself and
            ' False. "C:\data\a.txt" with C:\data present gives "C:\data". With no selection the
            ' null node raises, and the general catch returns an empty path and False.
            Dim path As String = nodeSelected.ToString()
            path = Replace(path, "TreeNode: ", "")

            Dim nodeFile As FileInfo = New FileInfo(path)
            Dim dirPath As String = nodeFile.DirectoryName
            Dim nodeDir As DirectoryInfo = New DirectoryInfo(dirPath)

            If nodeDir.Exists Then
                strPath = dirPath
                Return True
            Else
                strPath = path
                Return False
            End If
        Catch excp As System.Security.SecurityException
            SalTrace.WriteLine("SalListBox", "QueryFile", "The caller does not have the required permission.", TraceLevel.Warning)
            strPath = String.Empty
            Return False
        Catch err As System.ArgumentNullException
            SalTrace.WriteLine("SalListBox", "QueryFile", "FileName is a null reference.", TraceLevel.Warning)
            strPath = String.Empty
            Return False
        Catch exc As Exception
            SalTrace.WriteLine("SalListBox", "QueryFile", "Exception occured.", TraceLevel.Warning)
            strPath = String.Empty
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Returns the index of the only selected item.
    ''' </summary>
    ''' <returns>the index of the only selected item. If more than one item is selected, the method returns -1.</returns>
    Public Function QuerySelection() As Long Implements ISalList.QuerySelection
        Try
            If Not MyBase.SelectedNode Is Nothing Then
                Return MyBase.SelectedNode.Index
            Else
                Return -1
            End If
        Catch exc As Exception
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Returns the selection state of the item at the specified index in the TreeView.
    ''' </summary>
    ''' <param name="intIndex">the zero-based index.</param>
    ''' <returns>If the item is selected, the method returns TRUE. If not, then it returns FALSE.</returns>
    Public Function QueryState(ByVal intIndex As Long) As Boolean Implements ISalList.QueryState
        Try
            ' Only top-level items are checked. An index outside 0 to Count - 1 returns False
            ' without a trace.
            If intIndex > -1 And intIndex < Me.Items.Count Then
                Return Me.Items(intIndex).IsSelected
            End If
        Catch excpIndexOR As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("SalListBox", "QueryState", "The specified index was outside the range of valid values.", TraceLevel.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the length and contents of a TreeView item.
    ''' Please note: TreeView item indexes start from 0.
    ''' </summary>
    ''' <param name="intIndex">the index of the TreeView item.</param>
    ''' <param name="strText">the contents of the item</param>
    ''' <returns>the length (in characters) of the item in the specified index of the list</returns>
    Public Function QueryText(ByVal intIndex As Long, ByRef strText As String) As Long Implements ISalList.QueryText
        Try
            ' Only top-level items are indexed. The "TreeNode: " text is removed wherever it
            ' occurs, and the length is measured after removal. An out-of-range index gives -1 and
            ' leaves strText unchanged. Other exceptions, such as one from a non-TreeNode item,
            ' propagate.
            Dim nItem As TreeNode = Me.Items.Item(intIndex)
            strText = nItem.ToString()
            strText = Replace(strText, "TreeNode: ", "")
            nItem = Nothing
            Return strText.Length
        Catch excpIndexOR As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("SalListBox", "QueryText", "The specified index was outside the range of valid values.", TraceLevel.Warning)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Determines the length of an item in the list, given the index.
    ''' </summary>
    ''' <param name="intIndex">the index of the TreeView item.</param>
    ''' <returns>the length of the item in the specified index of the list</returns>
    Public Function QueryTextLength(ByVal intIndex As Long) As Long Implements ISalList.QueryTextLength
        Try
            ' This uses the same lookup and text cleanup as QueryText, so both report the same
            ' length for an index.
            Dim nItem As TreeNode = Me.Items.Item(intIndex)
            Dim strItem As String = nItem.ToString()
            strItem = Replace(strItem, "TreeNode: ", "")
            nItem = Nothing
            Return strItem.Length
        Catch excpIndexOR As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("SalListBox", "QueryTextLength", "The specified index was outside the range of valid values.", TraceLevel.Warning)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Obtains the contents of the specified item.
    ''' Please note: TreeView item index start from 0.
    ''' </summary>
    ''' <param name="intIndex">the index of the TreeView item.</param>
    ''' <returns>the contents of the item</returns>
    Public Function QueryTextX(ByVal intIndex As Long) As String Implements ISalList.QueryTextX
        Dim strReturn As String = String.Empty
        Try
            ' The text is the same as from QueryText, but an out-of-range index gives an empty
            ' string rather than -1.
            Dim nItem As TreeNode = Me.Items.Item(intIndex)
            strReturn = nItem.ToString()
            strReturn = Replace(strReturn, "TreeNode: ", "")
            nItem = Nothing
            Return strReturn
        Catch excpIndexOR As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("SalListBox", "QueryTextX", "The specified index was outside the range of valid values.", TraceLevel.Warning)
            Return String.Empty
        End Try
    End Function

    Public Function Redraw(ByVal bRedraw As Boolean) As Boolean Implements ISalList.Redraw
        Try
            If bRedraw = True Then
                MyBase.EndUpdate()
            Else
                MyBase.BeginUpdate()
            End If

            Return True
        Catch exc As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Sets the selection state of a TreeView item.
    ''' </summary>
    ''' <param name="intIndex">the index of the TreeView item.</param>
    ''' <returns>TRUE if successful.</returns>
    Public Function SetSelect(ByVal intIndex As Long) As Boolean Implements ISalList.SetSelect
        Try
            If Me.Items.Count > 0 Then
                If intIndex <> -1 Then
                    Dim nItem As TreeNode = Me.Items.Item(intIndex)
                    Me.SelectedNode = nItem
                    nItem = Nothing
                ElseIf intIndex = -1 Then
                    MyBase.Select(False, False)
                End If

                Return True
            Else
                Return False
            End If
        Catch excpIndexOR As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("SalListBox", "SetSelect", "The specified index was outside the range of valid values.", TraceLevel.Warning)
            Return False
        End Try
    End Function


    Public Function SetTabs(ByVal nArrayTabStops As SalDecimalArray) As Boolean Implements ISalList.SetTabs

    End Function

    Public Function SetTabs(ByVal nArrayTabStops As SalNumericArray(Of SalDecimal)) As Boolean Implements ISalList.SetTabs

    End Function



    Public Function SelectString(ByVal intIndexStart As Long, ByVal strText As String) As Long Implements ISalList.SelectString

    End Function
    ''' <summary>
    ''' Adds a value-text pair to a VisListBox.
    ''' </summary>
    ''' <param name="strTextToAdd">the string to be added to the Items Collection of the VisListBox control.</param>
    ''' <param name="intValueToAdd">the value that is associated with the text string identified by strTextToAdd.</param>
    ''' <returns>if successful, the method returns the zero-based index of the newly added string. Otherwise, -1 is returned.</returns>
    Public Function VisListAddValue(ByVal strTextToAdd As String, ByVal intValueToAdd As Long) As Long Implements ISalList.VisListAddValue
        Try
            Dim nodeToAdd As TreeNode = Me.CreateTreeItem(strTextToAdd)

            ' Add the value in the extension.
            Dim nodeExt As SalTreeNode
            nodeExt = New SalTreeNode()
            nodeExt.Value = intValueToAdd
            ' Values are keyed by the node object itself, so lookup works only while FindNode
            ' returns this same instance. Each call creates a fresh node, so the key is never
            ' already present.
            Me.m_NodeExtension.Add(nodeToAdd, nodeExt)

            ' This returns the zero-based index, unlike Add, which returns the new count.
            Dim index As Long = Me.Items.Add(nodeToAdd)
            Return index
        Catch exc As System.ArgumentOutOfRangeException
            SalTrace.WriteLine("SalTreeView", "VisListAddValue", "Index was out of range.", TraceLevel.Warning)
            Return -1
        Catch err As System.NullReferenceException
            SalTrace.WriteLine("SalTreeView", "VisListAddValue", "Null Reference Exception.", TraceLevel.Warning)
            Return -1
        Catch expSys As System.SystemException
            SalTrace.WriteLine("SalListBOx", "VisListAddValue", "There is insufficient space available to add the new item to the list.", TraceLevel.Warning)
            Return -1
        End Try

    End Function

    Public Function VisListInsertValue(ByVal intIndexToInsert As Long, ByVal strTextToInsert As String, ByVal intValueToInsert As Long) As Long Implements ISalList.VisListInsertValue

    End Function

    ''' <summary>
    ''' Locates the next TreeView item index whose value matches the value of intValueToFind.
    ''' </summary>
    ''' <param name="intStartIndex">the zero-based index value.</param>
    ''' <param name="intValueToFind">the Long value to locate in the TreeView.</param>
    ''' <returns>If a match is found, the method returns a value that is greater than or equal to intStartIndex specifying where the value was found. If a match is not found, the method returns the index value of -1.</returns>
    Public Function VisListFindValue(ByVal intStartIndex As Long, ByVal intValueToFind As Long) As Long Implements ISalList.VisListFindValue
        ' The scan moves forward one index at a time through FindNode until it returns Nothing,
        ' and returns the first match at or after the start. Nodes added by Add, Insert or
        ' Populate have no extension entry and never match. A start beyond Integer range overflows
        ' in CInt and yields -1. With value 7 stored at indices 0 and 2, a start of 1 returns 2.
        Try
            Dim startIndex As Integer = CInt(intStartIndex)
            Dim item As TreeNode = Me.FindNode(startIndex)

            While Not item Is Nothing
                If Me.m_NodeExtension.ContainsKey(item) Then
                    Dim nodeExt As SalTreeNode = Me.m_NodeExtension.Item(item)
                    If nodeExt.Value = intValueToFind Then
                        Return startIndex
                    End If
                End If

                startIndex = startIndex + 1
                item = Me.FindNode(startIndex)
            End While

            Return -1
        Catch exc As Exception
            Return -1
        End Try
    End Function

End Class
End Namespace
