' Lets a tree view be driven by integer item handles and list-style calls on top of the emulated
' tree nodes. Items created or initialized here are registered in m_items by NodeNumber, so the
' Long and Integer overloads look up the node there and forward to the TreeNode overload. Per-node
' value and flags live beside the node in m_NodeExtension as SalTreeNode records, which each
' setter creates on first use. InitializeTreeItems fills m_items from the designer nodes and can
' wrap them in one root item. Pictures are appended to a shared ImageList whose slot 0 is a blank
' bitmap, and visible positions are found by walking NextVisibleNode from the first top-level
' item.
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalTreeView
    Inherits Wpf.Emulation.TreeView

#Region "Ctor"
#End Region

    ''' <summary>
    ''' Read by InitializeTreeItems; when True, the existing top-level nodes are moved under one new
    ''' root item.
    ''' </summary>
    Protected m_showRoot As Boolean
    ''' <summary>
    ''' Expanded state given to the root item, or to each top-level node when there is no root.
    ''' </summary>
    Private m_Expanded As Boolean

    ''' <summary>
    ''' Flag bit that DisableItem ORs into a node's SalTreeNode flags, so it combines with any flags
    ''' already set.
    ''' </summary>
    Public Const ITEM_IsDisabled As Long = 16777216

#Region "Properties"

    Public Property hItem As Wpf.Emulation.TreeNode
        Get
            Return m_hItem
        End Get
        Set(Value As Wpf.Emulation.TreeNode)
            m_hItem = Value
        End Set
    End Property

#End Region

#Region "Sal Functions"
#Region "Internal Functions"
    ''' <summary>
    ''' Registers the new item under its NodeNumber so handle-based overloads can reach it.
    ''' Assigning through the indexer replaces any entry with the same number rather than adding a
    ''' second one.
    ''' </summary>
    Protected Overridable Function CreateTreeItem(initEditable As Boolean) As SalTreeItem
        Dim item As New SalTreeItem(initEditable)

        m_items(item.NodeNumber) = item
        item.IsDynamic = True
        Return item
    End Function

    ''' <summary>
    ''' Does the same registration as the overridable overload, but sets the text itself and does
    ''' not call that overload, so a derived override does not run on this path.
    ''' </summary>
    Protected Function CreateTreeItem(text As String, initEditable As Boolean) As SalTreeItem
        Dim item As New SalTreeItem(initEditable)
        item.Text = text
        m_items(item.NodeNumber) = item
        item.IsDynamic = True
        Return item
    End Function

    ''' <summary>
    ''' Goes through the overridable overload, so a derived tree still sets up the item, and then
    ''' sets the text.
    ''' </summary>
    Protected Function CreateTreeItem(text As String) As SalTreeItem
        Dim item As SalTreeItem = CreateTreeItem(False)
        item.Text = text
        Return item
    End Function

    ''' <summary>
    ''' Registers the item and, by recursion, every descendant in m_items. initEditable is not read
    ''' here, and children are always passed True.
    ''' </summary>
    Protected Overridable Sub InitializeTreeItem(item As SalTreeItem, initEditable As Boolean)
        m_items(item.NodeNumber) = item

        For Each child As SalTreeItem In item.Nodes
            InitializeTreeItem(child, True)
        Next
    End Sub

    ''' <summary>
    ''' maps all nodes of nodes collection to items with numeric indices
    ''' </summary>
    Protected Overrides Sub InitializeTreeItems()
        ' Base setup runs first, before the nodes are registered and rearranged.
        MyBase.InitializeTreeItems()
        ' Snapshot of the top-level nodes, needed because Nodes is cleared below when a root item
        ' is added.
        Dim children As New List(Of SalTreeItem)
        For Each child As SalTreeItem In Nodes
            InitializeTreeItem(child, False)
            children.Add(child)
        Next
        If m_showRoot Then
            ' The root gets its own NodeNumber and is registered like any other item, so it also
            ' has a handle.
            Dim rootItem As New SalTreeItem
            m_items(rootItem.NodeNumber) = rootItem
            ' The caption falls back to the control's Name when Text is null or empty.
            If String.IsNullOrEmpty(Text) Then
                rootItem.Text = Name
            Else
                rootItem.Text = Text
            End If
            rootItem.Editable = False
            ' Clearing and re-adding under the root moves every original top-level node one level
            ' down, keeping their order from the snapshot.
            Nodes.Clear()
            Nodes.Add(rootItem)
            For Each child In children
                rootItem.Nodes.Add(child)
            Next
            rootItem.Expanded = m_Expanded
        Else
            For Each child As SalTreeItem In Nodes
                child.Expanded = m_Expanded
            Next
        End If
        ' Set only after all nodes are registered and placed.
        m_itemsInitialized = True
    End Sub

    Friend Function SaveExpandedItems(filename As String) As Boolean
        ' Saved under the fixed registry key "elmerio", with the file name as the value name. The
        ' result is SalFile's success flag.
        Dim expItems As String = MyBase.SaveExpandedItems()
        Return SalFile.SetRegistryString("elmerio", filename, expItems)

    End Function

    ''' <summary>
    ''' Reads the string that SaveExpandedItems stored under the same key and value name, and passes
    ''' it to the base class only when it is non-empty. True comes back whether or not a string was
    ''' found, and the registry call's result is not checked.
    ''' </summary>
    Friend Function RestoreExpandedItems(filename As String) As Boolean
        Dim expItems As String = String.Empty
        Dim retval As Long = SalFile.GetRegistryString("elmerio", filename, String.Empty, expItems)
        If (Not String.IsNullOrEmpty(expItems)) Then
            MyBase.RestoreExpandedItems(expItems)
            Return True
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns Nothing for an unknown handle, whereas the Long overloads below index m_items
    ''' directly.
    ''' </summary>
    Friend Function GetTreeItem(num As Integer) As SalTreeItem
        Dim item As SalTreeItem
        If (m_items.TryGetValue(num, item)) Then
            Return item
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Each picture given is appended to ImageList, and the node's index is set to the new last
    ''' slot. Starting from a fresh list holding only the blank, one call with both pictures gives
    ''' ImageIndex 1 and SelectedImageIndex 2. Every call appends again, even for the same picture
    ''' object, and a Nothing picture leaves that index unchanged.
    ''' </summary>
    Private Sub AddPics(ByRef curNode As Wpf.Emulation.TreeNode, hPicNormal As Object, hPicSelect As Object)
        If curNode Is Nothing Then Return

        If hPicNormal IsNot Nothing Then
            If ImageList Is Nothing Then
                InitializeImageList()
            End If
            CType(ImageList, ObservableCollection(Of Object)).Add(hPicNormal)
            curNode.ImageIndex = CType(ImageList, ObservableCollection(Of Object)).Count - 1
        End If

        If hPicSelect IsNot Nothing Then
            If ImageList Is Nothing Then
                InitializeImageList()
            End If
            CType(ImageList, ObservableCollection(Of Object)).Add(hPicSelect)
            curNode.SelectedImageIndex = CType(ImageList, ObservableCollection(Of Object)).Count - 1
        End If

    End Sub

    ''' <summary>
    ''' Replaces any existing list; slot 0 is the blank bitmap read as a resource beside
    ''' RootNamespaceType, so pictures added later start at index 1.
    ''' </summary>
    Protected Sub InitializeImageList()
        ImageList = New ObservableCollection(Of Object)()
        CType(ImageList, ObservableCollection(Of Object)).Add(New Bitmap(GetType(RootNamespaceType), "blank.bmp"))
    End Sub

    ''' <summary>
    ''' Depth-first pre-order: each child is written at index Count, so it lands at the end, and
    ''' then its subtree is written before the next sibling. For a start node with children B (which
    ''' has child C) and D, the order is B, C, D. The start node itself is not added.
    ''' </summary>
    Private Sub GetDescendents(hItem As Wpf.Emulation.TreeNode, hItems As TreeNodeArray)
        Dim curItem As Wpf.Emulation.TreeNode
        For Each curItem In hItem.Items
            hItems(hItems.Count) = curItem
            If curItem.Items.Count > 0 Then
                GetDescendents(curItem, hItems)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same walk as the TreeNodeArray overload, filling a generic SalArray instead.
    ''' </summary>
    Private Sub GetDescendents(hItem As Wpf.Emulation.TreeNode, hItems As SalArray(Of Wpf.Emulation.TreeNode))
        Dim curItem As Wpf.Emulation.TreeNode
        For Each curItem In hItem.Items
            hItems(hItems.Count) = curItem
            If curItem.Items.Count > 0 Then
                GetDescendents(curItem, hItems)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Counts the nodes reached by following NextVisibleNode from the first top-level item,
    ''' counting that item too, so the count follows what NextVisibleNode treats as visible. An
    ''' exception is traced, and the count reached so far is returned.
    ''' </summary>
    Private Function GetRemainingItemCount() As Long
        Dim retval As Long
        Try
            ' An empty tree gives 0 before Items(0) is read.
            If Items.Count = 0 Then
                Return 0
            End If
            Dim hTreeItem As Wpf.Emulation.TreeNode = CType(Items(0), Wpf.Emulation.TreeNode)
            If hTreeItem Is Nothing Then
                retval = 0
            ElseIf hTreeItem.NextVisibleNode Is Nothing Then
                retval = 1
            Else
                retval = 1
                While hTreeItem.NextVisibleNode IsNot Nothing
                    retval += 1
                    hTreeItem = hTreeItem.NextVisibleNode
                End While
            End If
        Catch ex As Exception
            SalTrace.WriteLine("SalTreeView", "GetRemainingItemCount", ex.Message, TraceLevel.Error)
        End Try
        Return retval
    End Function

    ''' <summary>
    ''' Maps a zero-based visible position to a node by taking nIdx steps along NextVisibleNode from
    ''' Items(0). Position 0 gives the first item and position 3 takes three steps. A negative
    ''' position, or one past the last visible node, gives Nothing.
    ''' </summary>
    Private Function FindNode(nIdx As Long) As Wpf.Emulation.TreeNode
        Dim curNode As Wpf.Emulation.TreeNode = Nothing
        If nIdx >= 0 Then
            curNode = CType(Items(0), Wpf.Emulation.TreeNode)
            For Idx As Long = 0 To nIdx
                If Idx = nIdx Then
                    Exit For
                End If
                curNode = curNode.NextVisibleNode
                If curNode Is Nothing Then
                    Exit For
                End If
            Next
        End If
        Return curNode
    End Function

    ''' <summary>
    ''' Inverse of FindNode: counts the steps from the first item until targetNode is reached, so
    ''' targetNode must be reachable along NextVisibleNode.
    ''' </summary>
    Protected Function FindNodeIdx(targetNode As Wpf.Emulation.TreeNode) As Long
        Dim curNode As Wpf.Emulation.TreeNode
        Dim retval As Long = 0
        curNode = CType(Items(0), Wpf.Emulation.TreeNode)
        Do While curNode IsNot targetNode
            curNode = curNode.NextVisibleNode
            retval += 1
        Loop
        Return retval
    End Function
#End Region

    ''' <summary>
    ''' Resolves the visible position with FindNode, sets that node's foreground through
    ''' SalColorToDotNetColor, and ORs ITEM_IsDisabled into a SalTreeNode record from
    ''' m_NodeExtension. Returns nIndex on success, and -1 when the position finds no node or when
    ''' an exception is traced.
    ''' </summary>
    Public Function DisableItem(nIndex As Long, nColor As Long) As Long
        Dim retval As Long = -1
        Try
            Dim curNode As Wpf.Emulation.TreeNode = FindNode(nIndex)
            If curNode IsNot Nothing Then
                curNode.ForeColor = SalWindows.SalColorToDotNetColor(nColor, 0)
                Dim curNodeInfo As SalTreeNode
                If Not m_NodeExtension.ContainsKey(hItem) Then
                    curNodeInfo = New SalTreeNode
                    m_NodeExtension.Add(hItem, curNodeInfo)
                Else
                    curNodeInfo = m_NodeExtension(hItem)
                End If
                curNodeInfo.AddItemFlags(ITEM_IsDisabled)
                retval = nIndex
            End If
        Catch ex As Exception
            SalTrace.WriteLine("SalTreeView", "DisableItem", ex.Message, TraceLevel.Warning)
        End Try
        Return retval
    End Function

    Public Function VisListLoadChildren(hItemParent As Long, hPicNormal As Object, hPicSelect As Object, sText As SalArray(Of String), nValue As SalNumericArray(Of SalLong), nItemFlags As SalNumericArray(Of SalLong)) As Long
        ' Looks up the parent handle in m_items and forwards to the generic-array overload.
        Return VisListLoadChildren(m_items(hItemParent), hPicNormal, hPicSelect, sText, nValue, nItemFlags)
    End Function

    ''' <summary>
    ''' Adds one child per entry of sText, under hItemParent or at the top level when it is Nothing.
    ''' Each child gets the pictures through AddPics, which appends them again for every child, and
    ''' a new SalTreeNode holding the value and flags at the same index. nValue and nItemFlags
    ''' therefore need at least sText.Count entries. Returns the number added, and the whole tree is
    ''' expanded at the end.
    ''' </summary>
    Public Function VisListLoadChildren(ByVal hItemParent As Wpf.Emulation.TreeNode, ByVal hPicNormal As Object, ByVal hPicSelect As Object,
            ByVal sText As StringArray, ByVal nValue As SalLongArray, ByVal nItemFlags As SalLongArray) As Long
        Dim retval As Integer = sText.Count
        For Idx As Int32 = 0 To retval - 1
            Dim newItem As SalTreeItem = CreateTreeItem(sText(Idx))
            Dim curNode As Wpf.Emulation.TreeNode
            If hItemParent Is Nothing Then
                Items.Add(newItem)

            Else
                hItemParent.Items.Add(newItem)
            End If
            curNode = newItem
            AddPics(curNode, hPicNormal, hPicSelect)
            ' AddPics takes the node ByRef, so the item is read back from curNode after the call.
            newItem = CType(curNode, SalTreeItem)
            Dim curSalTreeNode As New SalTreeNode
            curSalTreeNode.Value = nValue.Value(Idx)
            curSalTreeNode.ItemFlags = nItemFlags.Value(Idx)
            m_NodeExtension.Add(newItem, curSalTreeNode)
        Next
        ' A selected node whose Index is -1 gets SelectedImageIndex 1, the first slot after the
        ' blank bitmap.
        If SelectedNode IsNot Nothing AndAlso SelectedNode.Index = -1 Then
            SelectedNode.SelectedImageIndex = 1
        End If
        ExpandAll()
        Return retval
    End Function

    ''' <summary>
    ''' Same flow as the StringArray overload, but reads each value through the element's Value
    ''' property.
    ''' </summary>
    Public Function VisListLoadChildren(ByVal hItemParent As Wpf.Emulation.TreeNode, ByVal hPicNormal As Object, ByVal hPicSelect As Object,
            ByVal sText As SalArray(Of String), ByVal nValue As SalNumericArray(Of SalLong), ByVal nItemFlags As SalNumericArray(Of SalLong)) As Long
        Dim retval As Integer = sText.Count
        For Idx As Int32 = 0 To retval - 1
            Dim newItem As SalTreeItem = CreateTreeItem(sText(Idx))
            Dim curNode As Wpf.Emulation.TreeNode
            If hItemParent IsNot Nothing Then
                hItemParent.Items.Add(newItem)
            Else
                Items.Add(newItem)
            End If
            curNode = newItem
            AddPics(curNode, hPicNormal, hPicSelect)
            newItem = CType(curNode, SalTreeItem)
            Dim curSalTreeNode As New SalTreeNode
            curSalTreeNode.Value = nValue(Idx).Value
            curSalTreeNode.ItemFlags = nItemFlags(Idx).Value
            m_NodeExtension.Add(newItem, curSalTreeNode)
        Next
        If SelectedNode IsNot Nothing AndAlso SelectedNode.Index = -1 Then
            SelectedNode.SelectedImageIndex = 1
        End If
        ExpandAll()
        Return retval
    End Function



    Public Function VisListLoadOutLine(ByVal sBlob As String) As Long

    End Function

    Public Function VisListLoadSibling(ByVal hItemBefore As Long, ByVal hPicNormal As Object, ByVal hPicSelect As Object, ByVal sText As String, ByVal nValue As Long, ByVal nItemFlags As Long) As Long

    End Function

    Public Function VisListLoadSibling(ByVal hItemBefore As Wpf.Emulation.TreeNode, ByVal hPicNormal As Object, ByVal hPicSelect As Object, ByVal sText As String, ByVal nValue As Long, ByVal nItemFlags As Long) As Long

    End Function

    Public Function VisListPromote(ByVal nIndex As Long, ByVal hPicNormal As Integer, ByVal hpicSelect As Integer) As Boolean
        ' Turns the integer picture handles into objects through SalResource.GetResource, then
        ' forwards.
        Return VisListPromote(nIndex, SalResource.GetResource(hPicNormal), SalResource.GetResource(hpicSelect))
    End Function

    ''' <summary>
    ''' Acts only while VisListGetFocusIndx is set, and clears it. nIndex and both pictures are not
    ''' used. The selected node leaves its parent for the end of the grandparent's items. When the
    ''' parent is top-level, it is inserted into Items just after the parent: a parent at position 2
    ''' puts the node at 3. Returns True only when a node was moved.
    ''' </summary>
    Public Function VisListPromote(ByVal nIndex As Long, ByVal hPicNormal As Object, ByVal hpicSelect As Object) As Boolean
        If VisListGetFocusIndx Then
            VisListGetFocusIndx = False
            If SelectedNode.ParentNode IsNot Nothing Then
                Dim parentNode As Wpf.Emulation.TreeNode = CType(SelectedNode.Parent, Wpf.Emulation.TreeNode)
                Dim srcNode As Wpf.Emulation.TreeNode = SelectedNode
                parentNode.Items.Remove(srcNode)
                If parentNode.ParentNode IsNot Nothing Then
                    parentNode.ParentNode.Items.Add(srcNode)
                Else
                    Dim prevIdx As Int32 = parentNode.Index
                    prevIdx += 1
                    Items.Insert(prevIdx, srcNode)
                End If
                parentNode = Nothing
                srcNode = Nothing
                Return True
            End If
        End If
        Return False
    End Function

    Public Function VisListSetFlags(ByVal hItem As Long, ByVal nItemFlags As Long, ByVal bSet As Boolean) As Boolean
        ' Looks up the handle in m_items and forwards.
        Return VisListSetFlags(m_items(hItem), nItemFlags, bSet)
    End Function

    ''' <summary>
    ''' A Nothing node returns True. Setting ORs the bits into the stored flags, and clearing masks
    ''' them out with And Not: flags 5 with bit 4 cleared gives 1. The expand, collapse and select
    ''' actions run only when setting.
    ''' </summary>
    Public Function VisListSetFlags(ByVal hItem As Wpf.Emulation.TreeNode, ByVal nItemFlags As Long, ByVal bSet As Boolean) As Boolean
        If hItem Is Nothing Then Return True

        If Not m_NodeExtension.ContainsKey(hItem) Then
            Dim newSalTreeNode As New SalTreeNode
            m_NodeExtension.Add(hItem, newSalTreeNode)
        End If
        Dim curNodeInfo As SalTreeNode = m_NodeExtension(hItem)
        If bSet Then
            curNodeInfo.ItemFlags = curNodeInfo.ItemFlags Or nItemFlags
        Else
            curNodeInfo.ItemFlags = curNodeInfo.ItemFlags And (Not nItemFlags)
        End If
        ' Writing the record back keeps the stored entry current even if SalTreeNode is a
        ' structure, since the local would then be a copy.
        m_NodeExtension(hItem) = curNodeInfo

        If bSet Then
            If (nItemFlags And ITEM_CanPromote) <> 0 Then
                hItem.Expand()
            End If
            If (nItemFlags And ITEM_CanDemote) <> 0 Then
                hItem.Collapse()
            End If
            If (nItemFlags And ITEM_CanMoveUp) <> 0 Then
            End If
            If (nItemFlags And ITEM_CanMoveDown) <> 0 Then
            End If
            If (nItemFlags And ITEM_CanExpand) <> 0 Then
                hItem.ExpandAll()
            End If
            ' When CanExpand and CanCollapse are set together, this collapse runs after ExpandAll,
            ' so the node ends up collapsed.
            If (nItemFlags And ITEM_CanCollapse) <> 0 Then
                hItem.Collapse()
            End If
            If (nItemFlags And ITEM_IsSelected) <> 0 Then
                SelectedNode = hItem
            End If
        End If
        Return True
    End Function

    Public Function VisListSetIndent(ByVal nIndex As Long) As Boolean Implements ISalTreeView.VisListSetIndent
        ' Indent in pixels is nIndex times m_AverageFontWidth, rounded by CInt: 3 × 7 gives 21.
        Indent = CInt(nIndex * m_AverageFontWidth)

        Return True
    End Function

    Public Function VisListSetItemColor(ByVal hItem As Long, ByVal ncolor As Long) As Boolean
        Return VisListSetItemColor(m_items(hItem), ncolor)
    End Function

    Public Function VisListSetItemColor(ByVal hItem As Wpf.Emulation.TreeNode, ByVal ncolor As Long) As Boolean
        If (hItem Is Nothing) Then
            Return False
        End If
        ' The color value is converted by SalColorToDotNetColor; only the background changes.
        Dim curColor As Color = SalWindows.SalColorToDotNetColor(ncolor, 0)
        hItem.BackColor = curColor
        Return True
    End Function

    Public Function VisListSetItemData(ByVal hItem As Integer, ByVal sText As String, ByVal nValue As Long, ByVal nItemFlags As Long) As Long
        Return VisListSetItemData(m_items(hItem), sText, nValue, nItemFlags)
    End Function

    ''' <summary>
    ''' Replaces the text, the value and the whole flag set. Unlike VisListSetItemFlags, the flags
    ''' are not ORed and no expand or select action runs.
    ''' </summary>
    Public Function VisListSetItemData(ByVal hItem As Wpf.Emulation.TreeNode, ByVal sText As String, ByVal nValue As Long, ByVal nItemFlags As Long) As Long
        Dim retval As Long
        If (hItem Is Nothing) Then
            retval = 0
            Return retval
        End If
        hItem.Text = sText
        If Not m_NodeExtension.ContainsKey(hItem) Then
            Dim newSalTreeNode As New SalTreeNode
            m_NodeExtension.Add(hItem, newSalTreeNode)
        End If
        Dim curNodeInfo As SalTreeNode = m_NodeExtension(hItem)
        curNodeInfo.Value = nValue
        curNodeInfo.ItemFlags = nItemFlags
        m_NodeExtension(hItem) = curNodeInfo
        Return retval
    End Function

    Public Function VisListSetItemFlags(ByVal hItem As Long, ByVal nItemFlags As Long, ByVal bState As Boolean) As Boolean
        Return VisListSetItemFlags(m_items(hItem), nItemFlags, bState)
    End Function

    ''' <summary>
    ''' Same logic as VisListSetFlags, except that a Nothing node returns False.
    ''' </summary>
    Public Function VisListSetItemFlags(ByVal hItem As Wpf.Emulation.TreeNode, ByVal nItemFlags As Long, ByVal bState As Boolean) As Boolean
        If hItem Is Nothing Then
            Return False
        End If

        If Not m_NodeExtension.ContainsKey(hItem) Then
            Dim newSalTreeNode As New SalTreeNode
            m_NodeExtension.Add(hItem, newSalTreeNode)
        End If
        Dim curNodeInfo As SalTreeNode = m_NodeExtension(hItem)
        If bState Then
            curNodeInfo.ItemFlags = curNodeInfo.ItemFlags Or nItemFlags
        Else
            curNodeInfo.ItemFlags = curNodeInfo.ItemFlags And (Not nItemFlags)
        End If
        m_NodeExtension(hItem) = curNodeInfo

        If bState Then
            If (nItemFlags And ITEM_CanPromote) <> 0 Then
                hItem.Expand()
            End If
            If (nItemFlags And ITEM_CanDemote) <> 0 Then
                hItem.Collapse()
            End If
            If (nItemFlags And ITEM_CanMoveUp) <> 0 Then
            End If
            If (nItemFlags And ITEM_CanMoveDown) <> 0 Then
            End If
            If (nItemFlags And ITEM_CanExpand) <> 0 Then
                hItem.ExpandAll()
            End If
            If (nItemFlags And ITEM_CanCollapse) <> 0 Then
                hItem.Collapse()
            End If
            If (nItemFlags And ITEM_IsSelected) <> 0 Then
                SelectedNode = hItem
            End If
        End If
        Return True
    End Function

    Public Function VisListSetItemFont(ByVal hItem As Integer, ByVal nFont As Long) As Boolean
        ' The Integer and Long handle overloads both resolve through m_items and end in
        ' SetItemFont.
        Return VisListSetItemFont(m_items(hItem), nFont)
    End Function

    Public Function VisListSetItemFont(ByVal hItem As Long, ByVal nFont As Long) As Boolean
        Return VisListSetItemFont(m_items(hItem), nFont)
    End Function

    Public Function VisListSetItemFont(ByVal hItem As Wpf.Emulation.TreeNode, ByVal nFont As Long) As Boolean
        Return SetItemFont(hItem, nFont)
    End Function

    Public Function VisListSetItemPicture(ByVal hItem As Long, ByVal hPicNormal As Object, ByVal hPicSelect As Object) As Boolean
        Return VisListSetItemPicture(m_items(hItem), hPicNormal, hPicSelect)
    End Function

    ''' <summary>
    ''' Appends the pictures through AddPics, so the node's indexes point to new last entries in
    ''' ImageList.
    ''' </summary>
    Public Function VisListSetItemPicture(ByVal hItem As Wpf.Emulation.TreeNode, ByVal hPicNormal As Object, ByVal hPicSelect As Object) As Boolean

        If hItem Is Nothing Then
            Return False
        End If

        AddPics(hItem, hPicNormal, hPicSelect)

        Return True

    End Function

    Public Function VisListSetItemText(ByVal hItem As Long, ByVal sText As String) As Boolean
        Return VisListSetItemText(m_items(hItem), sText)
    End Function

    Public Function VisListSetItemText(ByVal hItem As Wpf.Emulation.TreeNode, ByVal sText As String) As Boolean
        If (hItem Is Nothing) Then
            Return False
        End If
        hItem.Text = sText
        Return True
    End Function

    Public Function VisListSetItemValue(ByVal hItem As Long, ByVal nValue As Long) As Boolean
        Return VisListSetItemValue(m_items(hItem), nValue)
    End Function

    ''' <summary>
    ''' Changes only the value; the stored flags are kept, and a record is created if none exists.
    ''' </summary>
    Public Function VisListSetItemValue(ByVal hItem As Wpf.Emulation.TreeNode, ByVal nValue As Long) As Boolean
        If hItem Is Nothing Then
            Return False
        End If

        If Not m_NodeExtension.ContainsKey(hItem) Then
            Dim newSalTreeNode As New SalTreeNode
            m_NodeExtension.Add(hItem, newSalTreeNode)
        End If
        Dim curNodeInfo As SalTreeNode = m_NodeExtension(hItem)
        curNodeInfo.Value = nValue
        m_NodeExtension(hItem) = curNodeInfo

        Return True
    End Function

    Public Function VisListShowOutline(ByVal nLevel As Long) As Boolean Implements ISalTreeView.VisListShowOutline
        ' Level 0 hides the control, 2 collapses every node, and any other level expands every
        ' node.
        Select Case nLevel
            Case 0
                Visible = False
            Case 2
                CollapseAll()
            Case Else
                ExpandAll()
        End Select
    End Function


    ''' <summary>
    ''' Handler signatures from here on all take one WindowsMsgEventArgs, so any of them can receive
    ''' the same message arguments.
    ''' </summary>
    Public Delegate Sub ActivateFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub AnyEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub AppExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub AppStartupEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub CaptionDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub ClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub CloseFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub ColumnSelectClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub ContextMenuClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub CornerClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub CornerDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub CountRowsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub CreateCompleteEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub CreateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub DestroyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub DoubleClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub DropDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub DropFilesEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub EndCellTabEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub FetchDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub FetchRowDoneEventHandler(ByVal WindowsMsgargs As WindowsMsgEventArgs)

    Public Delegate Sub FetchRowEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub FieldEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub HelpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

#End Region

End Class

End Namespace
