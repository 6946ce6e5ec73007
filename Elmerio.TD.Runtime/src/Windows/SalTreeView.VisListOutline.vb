' Implements the outline part of the VisList tree API over the emulated TreeView: finding nodes by
' value or flat index, swapping siblings, listing children and descendants, reading a node's data,
' colour, font, pictures and relatives, and loading new nodes. Many members come in pairs: a
' Long-handle overload looks the node up in m_items and forwards to a TreeNode overload that does
' the work. Handle results come back through SalTreeItem.NodeNumber, with -1 when there is no
' node. Each node's value and flags are kept in m_NodeExtension, which VisListLoadChild fills and
' FindItemValue, VisListGetItemData and VisListGetItemFlags read; the last two also merge in the
' node's live selected and expanded state. Where exceptions are caught (value lookup, moves,
' picture reads), they are written to SalTrace and a neutral result is returned.
Imports System
Imports System.Windows
Imports System.Windows.Resources


Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Windows


Namespace Windows

    ''' <summary>
    ''' This is a wrapper class around a TreeView control.
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class SalTreeView
        Inherits TreeView
        Implements ISalTreeView
        Implements ISalList
        Implements IMessageable


#Region " Fields "

#End Region

#Region " Methods "


        ''' <summary>
        ''' Checks only the given node against nValue, using its m_NodeExtension entry; children are
        ''' not searched. Returns hItem on a match, and Nothing for a mismatch, a node without an
        ''' entry, a null node (traced as a warning) or any exception (traced as an error).
        ''' </summary>
        Public Function FindItemValue(hItem As TreeNode, nValue As Long) As TreeNode
            Dim Result As TreeNode = Nothing
            Dim node As SalTreeNode

            Try
                If (hItem Is Nothing) = False Then
                    If m_NodeExtension.ContainsKey(hItem) Then
                        node = m_NodeExtension(hItem)
                        If nValue = node.Value Then
                            Result = hItem
                        End If
                    End If
                Else
                    SalTrace.WriteLine("SalTreeView", "FindItemValue", "Null Treenode", System.Diagnostics.TraceLevel.Warning)
                End If
            Catch ex As Exception
                SalTrace.WriteLine("SalTreeView", "FindItemValue", ex.Message, System.Diagnostics.TraceLevel.Error)
            End Try
            Return Result
        End Function
        ''' <summary>
        ''' Swaps the node that FindNode returns for nIndex with its next sibling, inside the
        ''' parent's Items or the top-level Items. Returns False when no node is found, when it is
        ''' already the last sibling, or when an exception is traced.
        ''' </summary>
        Public Function MoveDown(nIndex As Long) As Boolean
            Dim bSucess As Boolean = False
            Dim nSelectedNode As Integer = -1
            Dim selNode As TreeNode = SelectedNode
            Try
                Dim item As TreeNode = FindNode(nIndex)
                If item IsNot Nothing Then
                    Dim node As TreeNode = item.NextNode
                    If node IsNot Nothing Then
                        ' The selection is recorded as a position before the items are taken out
                        ' and reinserted. It is set again to the same item once the swap is
                        ' done.
                        If SelectedNode IsNot Nothing Then
                            nSelectedNode = CInt(FindNodeIdx(SelectedNode))
                        End If
                        ' Example: item at idx 2, next sibling at 3. The higher index is removed
                        ' first so that item stays at 2, then RemoveAt(2), Insert(2, node) and
                        ' Insert(3, item) leave the former next sibling at 2 and item at 3.
                        Dim idx As Integer = item.Index
                        If item.Parent IsNot Nothing Then
                            Dim parent As TreeNode = DirectCast(item.Parent, TreeNode)
                            parent.Items.RemoveAt(idx + 1)
                            parent.Items.RemoveAt(idx)
                            parent.Items.Insert(idx, node)
                            parent.Items.Insert(idx + 1, item)
                        Else
                            Items.RemoveAt(idx + 1)
                            Items.RemoveAt(idx)
                            Items.Insert(idx, node)
                            Items.Insert(idx + 1, item)
                        End If
                        bSucess = True
                    End If
                End If
                ' The selection is restored from the node reference captured in selNode before the
                ' swap; nSelectedNode only marks that a selection existed and its value is not
                ' used for the restore.
                If nSelectedNode <> -1 Then
                    SelectedNode = selNode
                End If
            Catch ex As Exception
                SalTrace.WriteLine("SalTreeView", "MoveDown", ex.Message, System.Diagnostics.TraceLevel.Error)
            End Try
            Return bSucess
        End Function

        ''' <summary>
        ''' Mirror of MoveDown: swaps the node at nIndex with its previous sibling, returning False
        ''' when it is not found, is already the first sibling, or an exception is traced.
        ''' </summary>
        Public Function MoveUp(nIndex As Long) As Boolean
            Dim bSuccess As Boolean
            Dim nSelectedNode As Integer = -1
            Dim selNode As TreeNode = SelectedNode
            bSuccess = False
            Try
                Dim item As TreeNode = FindNode(nIndex)
                If item IsNot Nothing Then
                    Dim node As TreeNode = item.PrevNode
                    If node IsNot Nothing Then
                        If SelectedNode IsNot Nothing Then
                            nSelectedNode = CInt(FindNodeIdx(SelectedNode))
                        End If
                        Dim idx As Integer = item.Index
                        If item.Parent IsNot Nothing Then
                            Dim parent As TreeNode = DirectCast(item.Parent, TreeNode)
                            ' Example: item at idx 3, previous sibling at 2. Removing index 3
                            ' first keeps the sibling at 2; after RemoveAt(2), item is inserted at
                            ' 2 and the sibling at 3, reversing their order.
                            parent.Items.RemoveAt(idx)
                            parent.Items.RemoveAt(idx - 1)
                            parent.Items.Insert(idx - 1, item)
                            parent.Items.Insert(idx, node)
                        Else
                            Items.RemoveAt(idx)
                            Items.RemoveAt(idx - 1)
                            Items.Insert(idx - 1, item)
                            Items.Insert(idx, node)
                        End If
                        bSuccess = True
                    End If
                End If
                ' As in MoveDown, the node captured before the swap is selected again.
                If nSelectedNode <> -1 Then
                    SelectedNode = selNode
                End If
            Catch ex As Exception
                SalTrace.WriteLine("SalTreeView", "MoveUp", ex.Message, System.Diagnostics.TraceLevel.Error)
            End Try
            Return bSuccess
        End Function


#Region " This 'Vis List' Interface "

        ''' <summary>
        ''' This and the following index-based members pass nIndex unchanged to the same-named
        ''' helpers of this class and return their result.
        ''' </summary>
        Public Function VisListCollapse(nIndex As Long) As Boolean Implements ISalTreeView.VisListCollapse
            Return Collapse(nIndex)
        End Function

        Public Function VisListDeleteChild(nIndex As Long) As Long Implements ISalTreeView.VisListDeleteChild
            Return DeleteChild(nIndex)
        End Function

        Public Function VisListDeleteDescendents(nIndex As Long) As Long Implements ISalTreeView.VisListDeleteDescendents
            Return DeleteDescendents(nIndex)
        End Function

        ''' <summary>
        ''' Resolves both picture handles through SalResource.GetResource and passes the resulting
        ''' objects to the Object overload, which hands them to Demote.
        ''' </summary>
        Public Function VisListDemote(nIndex As Long, hPicNormal As Integer, hpicSelect As Integer) As Boolean Implements ISalTreeView.VisListDemote
            Return VisListDemote(nIndex, SalResource.GetResource(hPicNormal), SalResource.GetResource(hpicSelect))
        End Function
        Public Function VisListDemote(nIndex As Long, hPicNormal As Object, hpicSelect As Object) As Boolean
            Return Demote(nIndex, hPicNormal, hpicSelect)
        End Function

        ''' <summary>
        ''' Handle form of child listing: looks the parent up in m_items, returns 0 if none is
        ''' found, lists its direct children into a temporary TreeNode array and copies each child's
        ''' NodeNumber into hItems at the same position. Each child must be a SalTreeItem, or
        ''' DirectCast throws. The result is the direct-child count.
        ''' </summary>
        Public Function VisListEnumChildren(hItem As Long, ByRef hItems As SalArray(Of Long)) As Long
            Dim node As SalTreeItem = m_items(hItem)
            If node Is Nothing Then
                Return 0
            End If
            Dim nodes As New SalArray(Of TreeNode)
            Dim tn As Long = VisListEnumChildren(node, nodes)
            For index As Integer = 0 To node.GetNodeCount(False) - 1
                hItems(index) = DirectCast(nodes(index), SalTreeItem).NodeNumber
            Next
            Return tn
        End Function
        ''' <summary>
        ''' Fills hItems with the direct children of hItem in display order, after setting its
        ''' bounds from 0 to the direct-child count, and returns that count. hItem must not be
        ''' Nothing.
        ''' </summary>
        Public Function VisListEnumChildren(hItem As TreeNode, ByRef hItems As TreeNodeArray) As Long
            hItems.SetArrayBounds(0, hItem.GetNodeCount(False))
            Dim NodeCount As Integer = hItem.GetNodeCount(False)
            With hItem.Items


                If .Count > 0 Then

                    For index As Integer = 0 To .Count - 1
                        hItems(index) = DirectCast(.Item(index), TreeNode)
                    Next

                End If
            End With
            Return hItem.GetNodeCount(False)
        End Function
        ''' <summary>
        ''' Same as the TreeNodeArray overload, for a generic SalArray of TreeNode; the handle
        ''' overload above calls this one.
        ''' </summary>
        Public Function VisListEnumChildren(hItem As TreeNode, ByRef hItems As SalArray(Of TreeNode)) As Long
            hItems.SetArrayBounds(0, hItem.GetNodeCount(False))
            Dim NodeCount As Integer = hItem.GetNodeCount(False)
            With hItem.Items


                If .Count > 0 Then

                    For index As Integer = 0 To .Count - 1
                        hItems(index) = DirectCast(.Item(index), TreeNode)
                    Next

                End If
            End With
            Return hItem.GetNodeCount(False)

        End Function

        ''' <summary>
        ''' Handle form of descendant listing: same lookup and 0 result as VisListEnumChildren, but
        ''' copies the NodeNumber of every descendant at any depth, in the order the TreeNode
        ''' overload produces.
        ''' </summary>
        Public Function VisListEnumDescendents(hItem As Long, hItems As SalArray(Of Long)) As Long
            Dim node As SalTreeItem = m_items(hItem)
            If node Is Nothing Then
                Return 0
            End If
            Dim nodes As New SalArray(Of TreeNode)
            Dim tn As Long = VisListEnumDescendents(node, nodes)
            For index As Integer = 0 To node.GetNodeCount(True) - 1
                hItems(index) = DirectCast(nodes(index), SalTreeItem).NodeNumber
            Next
            Return tn
        End Function
        ''' <summary>
        ''' Lists every descendant of hItem, not hItem itself, depth first: each node comes before
        ''' its own children, and siblings stay in order. Example: hItem has children B and D, and B
        ''' has child C; hItems receives B, C, D. The nested loops handle the first four levels and
        ''' AddDeeperDescendents handles anything below them.
        ''' </summary>
        Public Function VisListEnumDescendents(hItem As TreeNode, hItems As TreeNodeArray) As Long
            Dim nCounter As Integer
            ' The bounds come from the recursive node count, the number of slots the walk below
            ' fills.
            hItems.SetArrayBounds(0, hItem.GetNodeCount(True))
            Dim NodeCount As Integer = hItem.GetNodeCount(True)
            Dim IdxOfItem As Integer
            Dim IdxOfChildItem As Integer
            Dim IdxOfChildOfChildItem As Integer
            Dim IdxOfLastItem As Integer
            Dim childItem As TreeNode
            Dim childOfChildItem As TreeNode
            Dim childOfChildOfChildItem As TreeNode
            Dim lastOfLast As TreeNode
            Dim ItemsOfItem As System.Windows.Controls.ItemCollection = hItem.Items
            nCounter = 0
            Dim ItemsFirstChild As System.Windows.Controls.ItemCollection
            Dim ItemsSecondChild As System.Windows.Controls.ItemCollection
            Dim ItemsThirdChild As System.Windows.Controls.ItemCollection
            IdxOfItem = 0
            ' Each For Each loop keeps a matching position counter and reads the item at that
            ' position, so the node stored is the one the loop variable holds.
            For Each childItem In ItemsOfItem
                If ItemsOfItem.Item(IdxOfItem) IsNot Nothing Then
                    ItemsFirstChild = childItem.Items

                    hItems(nCounter) = DirectCast(ItemsOfItem.Item(IdxOfItem), TreeNode)
                    IdxOfItem += 1
                    nCounter += 1

                    IdxOfChildItem = 0
                    For Each childOfChildItem In ItemsFirstChild
                        If ItemsFirstChild.Item(IdxOfChildItem) IsNot Nothing Then
                            ItemsSecondChild = childOfChildItem.Items
                            hItems(nCounter) = DirectCast(ItemsFirstChild.Item(IdxOfChildItem), TreeNode)
                            IdxOfChildItem += 1
                            nCounter += 1
                            IdxOfChildOfChildItem = 0
                            For Each childOfChildOfChildItem In ItemsSecondChild
                                If ItemsSecondChild.Item(IdxOfChildOfChildItem) IsNot Nothing Then
                                    ItemsThirdChild = childOfChildOfChildItem.Items
                                    hItems(nCounter) = DirectCast(ItemsSecondChild.Item(IdxOfChildOfChildItem), TreeNode)
                                    IdxOfChildOfChildItem += 1
                                    nCounter += 1
                                    IdxOfLastItem = 0
                                    ' Fourth-level nodes are written here, and the recursive
                                    ' helper appends each one's subtree right after it, so nodes
                                    ' stay ahead of their descendants.
                                    For Each lastOfLast In ItemsThirdChild
                                        hItems(nCounter) = DirectCast(ItemsThirdChild.Item(IdxOfLastItem), TreeNode)
                                        IdxOfLastItem += 1
                                        nCounter += 1
                                        AddDeeperDescendents(lastOfLast, hItems, nCounter)
                                    Next
                                End If
                            Next
                        End If
                    Next


                End If
            Next
            childItem = Nothing
            childOfChildItem = Nothing
            childOfChildOfChildItem = Nothing
            lastOfLast = Nothing
            ItemsOfItem = Nothing
            ItemsFirstChild = Nothing
            ItemsSecondChild = Nothing
            ItemsThirdChild = Nothing
            ItemsSecondChild = Nothing
            ' The result is read from the array's Count rather than from nCounter.
            Return hItems.Count
        End Function

        ''' <summary>
        ''' Appends every descendant of hItem depth first into hItems, starting at position
        ''' nCounter. nCounter is ByRef, so each call leaves it one past the last slot written, and
        ''' the caller and later sibling calls continue from there. Taking SalBaseArray lets both
        ''' descendant overloads share this helper.
        ''' </summary>
        Private Sub AddDeeperDescendents(hItem As TreeNode, hItems As SalBaseArray, ByRef nCounter As Integer)
            For Each child As TreeNode In hItem.Items
                hItems.SetValue(child, nCounter)
                nCounter += 1
                AddDeeperDescendents(child, hItems, nCounter)
            Next
        End Sub


        ''' <summary>
        ''' Generic SalArray counterpart of the TreeNodeArray overload, with the same walk and
        ''' ordering; the handle form above calls this one.
        ''' </summary>
        Public Function VisListEnumDescendents(hItem As TreeNode, hItems As SalArray(Of TreeNode)) As Long
            Dim nCounter As Integer
            hItems.SetArrayBounds(0, hItem.GetNodeCount(True))
            Dim NodeCount As Integer = hItem.GetNodeCount(True)
            Dim IdxOfItem As Integer
            Dim IdxOfChildItem As Integer
            Dim IdxOfChildOfChildItem As Integer
            Dim IdxOfLastItem As Integer
            Dim childItem As TreeNode
            Dim childOfChildItem As TreeNode
            Dim childOfChildOfChildItem As TreeNode
            Dim lastOfLast As TreeNode
            Dim ItemsOfItem As System.Windows.Controls.ItemCollection = hItem.Items
            nCounter = 0
            Dim ItemsFirstChild As System.Windows.Controls.ItemCollection
            Dim ItemsSecondChild As System.Windows.Controls.ItemCollection
            Dim ItemsThirdChild As System.Windows.Controls.ItemCollection
            IdxOfItem = 0
            For Each childItem In ItemsOfItem
                If ItemsOfItem.Item(IdxOfItem) IsNot Nothing Then
                    ItemsFirstChild = childItem.Items

                    hItems(nCounter) = DirectCast(ItemsOfItem.Item(IdxOfItem), TreeNode)
                    IdxOfItem += 1
                    nCounter += 1

                    IdxOfChildItem = 0
                    For Each childOfChildItem In ItemsFirstChild
                        If ItemsFirstChild.Item(IdxOfChildItem) IsNot Nothing Then
                            ItemsSecondChild = childOfChildItem.Items
                            hItems(nCounter) = DirectCast(ItemsFirstChild.Item(IdxOfChildItem), TreeNode)
                            IdxOfChildItem += 1
                            nCounter += 1
                            IdxOfChildOfChildItem = 0
                            For Each childOfChildOfChildItem In ItemsSecondChild
                                If ItemsSecondChild.Item(IdxOfChildOfChildItem) IsNot Nothing Then
                                    ItemsThirdChild = childOfChildOfChildItem.Items
                                    hItems(nCounter) = DirectCast(ItemsSecondChild.Item(IdxOfChildOfChildItem), TreeNode)
                                    IdxOfChildOfChildItem += 1
                                    nCounter += 1
                                    IdxOfLastItem = 0
                                    For Each lastOfLast In ItemsThirdChild
                                        hItems(nCounter) = DirectCast(ItemsThirdChild.Item(IdxOfLastItem), TreeNode)
                                        IdxOfLastItem += 1
                                        nCounter += 1
                                        AddDeeperDescendents(lastOfLast, hItems, nCounter)
                                    Next
                                End If
                            Next
                        End If
                    Next


                End If
            Next
            childItem = Nothing
            childOfChildItem = Nothing
            childOfChildOfChildItem = Nothing
            lastOfLast = Nothing
            ItemsOfItem = Nothing
            ItemsFirstChild = Nothing
            ItemsSecondChild = Nothing
            ItemsThirdChild = Nothing
            ItemsSecondChild = Nothing
            Return hItems.Count
        End Function

        Public Function VisListExpand(nIndex As Long) As Boolean Implements ISalTreeView.VisListExpand
            Return Expand(nIndex)
        End Function

        Public Function VisListExpandDescendents(nIndex As Long) As Boolean Implements ISalTreeView.VisListExpandDescendents
            Return ExpandDescendents(nIndex)
        End Function

        ''' <summary>
        ''' Every call writes an error trace and returns String.Empty, whatever nValue is.
        ''' </summary>
        Public Function VisListFindItemValue(nValue As Long) As String Implements ISalTreeView.VisListFindItemValue
            SalTrace.WriteLine("SalTreeView", "VisListFindItemValue", "Function Not Implemented in SalTreeView", System.Diagnostics.TraceLevel.Error)
            Return String.Empty
        End Function

        ''' <summary>
        ''' Turns a flat index into a handle: -1 when VisListFindNode finds nothing, otherwise the
        ''' node's SalTreeItem NodeNumber.
        ''' </summary>
        Public Function VisListFindNodeNumber(nIdx As Long) As Long
            Dim tni As SalTreeItem = DirectCast(VisListFindNode(nIdx), SalTreeItem)
            If tni Is Nothing Then
                Return -1
            End If
            Return tni.NodeNumber
        End Function
        ''' <summary>
        ''' Each call builds a new list with AddChildNodesToList starting from Nothing, then picks
        ''' entry nIdx. A VB Collection is 1-based, so nIdx 0 reads Item(1). A negative index, or
        ''' one at or past the count, gives Nothing.
        ''' </summary>
        Public Function VisListFindNode(nIdx As Long) As TreeNode
            Dim mc As New Collection
            Dim tni As TreeNode
            AddChildNodesToList(Nothing, mc)
            If (nIdx >= 0) AndAlso (nIdx < mc.Count) Then
                tni = DirectCast(mc.Item(nIdx + 1), TreeNode)
            Else
                tni = Nothing
            End If
            mc = Nothing
            Return tni
        End Function

        ''' <summary>
        ''' Both VisListFreeChild overloads release nothing and return True for any argument.
        ''' </summary>
        Public Function VisListFreeChild(hItem As Long) As Boolean Implements ISalTreeView.VisListFreeChild
            VisListFreeChild = True
        End Function
        Public Function VisListFreeChild(hItem As TreeNode) As Boolean
            VisListFreeChild = True
        End Function

        ''' <summary>
        ''' Returns False when m_items has no item for the handle; otherwise forwards to
        ''' VisListFreeChild, which returns True.
        ''' </summary>
        Public Function VisListFreeDescendents(hItem As Long) As Boolean Implements ISalTreeView.VisListFreeDescendents
            Dim tni As SalTreeItem = m_items(hItem)
            If tni Is Nothing Then
                Return False
            End If
            Return VisListFreeChild(tni)
        End Function
        ''' <summary>
        ''' Returns True without acting on the node.
        ''' </summary>
        Public Function VisListFreeDescendents(hItem As TreeNode) As Boolean
            VisListFreeDescendents = True
        End Function


        Public Function VisListGetItemColor(hItem As Long) As Long Implements ISalTreeView.VisListGetItemColor
            Return VisListGetItemColor(CType(m_items(hItem), TreeNode))
        End Function
        ''' <summary>
        ''' Converts the node's BackColor to a SAL colour through SalWindows.DotNetColorToSalColor,
        ''' passing COLOR_IndexWindow; a null node yields 0.
        ''' </summary>
        Public Function VisListGetItemColor(hItem As TreeNode) As Long
            If (hItem IsNot Nothing) Then
                Return SalWindows.DotNetColorToSalColor(hItem.BackColor, SalWindows.COLOR_IndexWindow)
            End If
            Return 0
        End Function
        ''' <summary>
        ''' Adapter for callers holding SalDecimal values: copies them into SalLong locals, calls
        ''' the SalLong overload, then copies the results back into the ByRef arguments.
        ''' </summary>
        Public Function VisListGetItemData(hItem As TreeNode, ByRef sText As String, ByRef nValue As SalDecimal, ByRef nItemFlags As SalDecimal) As Boolean
            Dim lValue As SalLong = nValue
            Dim lItemFlags As SalLong = nItemFlags
            VisListGetItemData = VisListGetItemData(hItem, sText, lValue, lItemFlags)
            nValue = lValue
            nItemFlags = lItemFlags
        End Function

        Public Function VisListGetItemData(hItem As Long, ByRef sText As String, ByRef nValue As SalLong, ByRef nItemFlags As SalLong) As Boolean
            Return VisListGetItemData(DirectCast(m_items(hItem), TreeNode), sText, nValue, nItemFlags)
        End Function


        ''' <summary>
        ''' Returns False only for a null node. Otherwise sText is always set. Value and flags come
        ''' from m_NodeExtension when an entry exists; if there is none, they keep whatever the
        ''' caller passed in. The live selected and expanded states are then ORed into the flags.
        ''' </summary>
        Public Function VisListGetItemData(hItem As TreeNode, ByRef sText As String, ByRef nValue As SalLong, ByRef nItemFlags As SalLong) As Boolean
            If hItem Is Nothing Then Return False
            sText = hItem.Text
            Dim node As SalTreeNode
            If (m_NodeExtension.ContainsKey(hItem)) Then
                nValue.Value = m_NodeExtension(hItem).Value
                nItemFlags.Value = m_NodeExtension(hItem).ItemFlags
            End If

            ' Example: a node with stored flags 0 that is selected and expanded reports
            ' ITEM_IsSelected Or ITEM_IsExpanded; the stored entry itself is left unchanged.
            If (hItem.IsSelected) Then
                nItemFlags.Value = nItemFlags.Value Or ITEM_IsSelected
            End If

            If (hItem.IsExpanded) Then
                nItemFlags.Value = nItemFlags.Value Or ITEM_IsExpanded
            End If

            Return True
        End Function
        Public Function VisListGetItemFlags(hItem As Long) As Long Implements ISalTreeView.VisListGetItemFlags
            Return VisListGetItemFlags(DirectCast(m_items(hItem), TreeNode))
        End Function

        ''' <summary>
        ''' Same flag merge as VisListGetItemData, but it starts from 0 when the node has no
        ''' m_NodeExtension entry and returns 0 for a null node.
        ''' </summary>
        Public Function VisListGetItemFlags(hItem As TreeNode) As Long
            Dim itemFlag As Long
            Dim node As SalTreeNode

            If hItem Is Nothing Then
                Return 0
            End If

            If (m_NodeExtension.ContainsKey(hItem)) Then

                node = m_NodeExtension(hItem)
                itemFlag = node.ItemFlags
            End If

            If (hItem.IsSelected) Then
                itemFlag = itemFlag Or ITEM_IsSelected
            End If

            If (hItem.IsExpanded) Then
                itemFlag = itemFlag Or ITEM_IsExpanded
            End If

            Return itemFlag
        End Function

        Public Function VisListGetItemFont(hItem As Long) As System.Drawing.Font Implements ISalTreeView.VisListGetItemFont
            Return VisListGetItemFont(DirectCast(m_items(hItem), TreeNode))
        End Function
        ''' <summary>
        ''' Returns the node's NodeFont, or Nothing for a null node.
        ''' </summary>
        Public Function VisListGetItemFont(hItem As TreeNode) As System.Drawing.Font
            If (hItem IsNot Nothing) Then
                Return hItem.NodeFont
            End If
            Return Nothing
        End Function
        Public Function VisListGetItemHandle(nIndex As Long) As TreeNode Implements ISalTreeView.VisListGetItemHandle
            Return GetItemHandle(nIndex)
        End Function


        Public Function VisListGetItemIndex(hItem As Long) As Long Implements ISalTreeView.VisListGetItemIndex
            Return VisListGetItemIndex(DirectCast(m_items(hItem), TreeNode))
        End Function
        ''' <summary>
        ''' Returns the node's Index, its position among its siblings as MoveUp and MoveDown use it.
        ''' A null node also yields 0, the same value as a first child.
        ''' </summary>
        Public Function VisListGetItemIndex(hItem As TreeNode) As Long
            If (hItem IsNot Nothing) Then
                Return hItem.Index
            End If
            Return 0
        End Function
        Public Function VisListGetItemPicture(hItem As Long, ByRef hPicNormal As Object, ByRef hPicSelect As Object) As Boolean Implements ISalTreeView.VisListGetItemPicture
            Return VisListGetItemPicture(DirectCast(m_items(hItem), TreeNode), hPicNormal, hPicSelect)
        End Function

        ''' <summary>
        ''' Reads the normal and selected pictures from ImageList using the node's ImageIndex and
        ''' SelectedImageIndex. An index of -1 leaves the matching ByRef argument as the caller
        ''' passed it. Returns False for a null node, or after tracing when the lookup throws.
        ''' </summary>
        Public Function VisListGetItemPicture(hItem As TreeNode, ByRef hPicNormal As Object, ByRef hPicSelect As Object) As Boolean
            If hItem Is Nothing Then
                Return False
            End If
            Try
                If hItem.ImageIndex > -1 Then
                    hPicNormal = ImageList.Item(hItem.ImageIndex)
                End If
                If hItem.SelectedImageIndex > -1 Then
                    hPicSelect = ImageList.Item(hItem.SelectedImageIndex)
                End If
                Return True
            Catch ex As Exception

                SalTrace.WriteLine("SalTreeView", "VisListGetItemPicture", ex.Message, System.Diagnostics.TraceLevel.Error)
                Return False
            End Try
        End Function
        Public Function VisListGetItemText(hItem As Long) As String Implements ISalTreeView.VisListGetItemText
            Return VisListGetItemText(DirectCast(m_items(hItem), TreeNode))
        End Function
        ''' <summary>
        ''' A null node yields String.Empty.
        ''' </summary>
        Public Function VisListGetItemText(hItem As TreeNode) As String
            If (hItem IsNot Nothing) Then
                Return hItem.Text
            End If
            Return String.Empty
        End Function

        Public Function VisListGetLevel(hItem As Long) As Long Implements ISalTreeView.VisListGetLevel
            Return VisListGetLevel(DirectCast(m_items(hItem), TreeNode))
        End Function
        ''' <summary>
        ''' A null node yields 0.
        ''' </summary>
        Public Function VisListGetLevel(hItem As TreeNode) As Long
            If (hItem IsNot Nothing) Then
                Return hItem.Level
            End If
            Return 0
        End Function
        ''' <summary>
        ''' Looks the handle up in m_items, takes its NextNode and returns that node's NodeNumber,
        ''' or -1 when there is no next sibling.
        ''' </summary>
        Public Function VisListGetNextSiblingNumber(hItem As Long) As Long Implements ISalTreeView.VisListGetNextSiblingNumber
            Dim tni As SalTreeItem = DirectCast(VisListGetNextSibling(m_items(hItem)), SalTreeItem)
            If tni Is Nothing Then Return -1
            Return tni.NodeNumber
        End Function
        Public Function VisListGetNextSibling(hItem As TreeNode) As TreeNode
            If hItem Is Nothing Then Return Nothing
            Return hItem.NextNode
        End Function

        ''' <summary>
        ''' Same pattern for the parent: -1 when VisListGetParent returns Nothing, which includes
        ''' every top-level node.
        ''' </summary>
        Public Function VisListGetParentNumber(hItem As Long) As Long Implements ISalTreeView.VisListGetParentNumber
            Dim tni As SalTreeItem = DirectCast(VisListGetParent(m_items(hItem)), SalTreeItem)
            If tni Is Nothing Then
                Return -1
            End If
            Return tni.NodeNumber
        End Function

        ''' <summary>
        ''' A node inside another node returns that node. A top-level node has no Parent, so each
        ''' path through the Else branch gives Nothing.
        ''' </summary>
        Public Function VisListGetParent(hItem As TreeNode) As TreeNode
            If hItem Is Nothing Then Return Nothing
            If hItem.Parent IsNot Nothing Then
                Return DirectCast(hItem.Parent, TreeNode)
            Else
                Dim nodeCount As Integer = hItem.GetNodeCount(True)
                If nodeCount > 0 Then

                    Return Nothing

                End If
                Return DirectCast(hItem.Parent, TreeNode)
            End If
        End Function

        ''' <summary>
        ''' Same pattern as the next-sibling form, using PrevNode; -1 when the node is already
        ''' first.
        ''' </summary>
        Public Function VisListGetPrevSiblingNumber(hItem As Long) As Long Implements ISalTreeView.VisListGetPrevSiblingNumber
            Dim tni As SalTreeItem = DirectCast(VisListGetPrevSibling(m_items(hItem)), SalTreeItem)
            If tni Is Nothing Then
                Return -1
            End If
            Return tni.NodeNumber
        End Function

        Public Function VisListGetPrevSibling(hItem As TreeNode) As TreeNode
            If hItem Is Nothing Then
                Return Nothing
            End If
            Return hItem.PrevNode
        End Function

        ''' <summary>
        ''' -1 when the tree is empty.
        ''' </summary>
        Public Function VisListGetRootNumber() As Long Implements ISalTreeView.VisListGetRootNumber
            Dim tni As SalTreeItem = DirectCast(VisListGetRoot(), SalTreeItem)
            If tni Is Nothing Then
                Return -1
            End If
            Return tni.NodeNumber
        End Function
        ''' <summary>
        ''' Returns the first top-level item. When there are several top-level items, only the first
        ''' is returned; an empty tree gives Nothing.
        ''' </summary>
        Public Function VisListGetRoot() As TreeNode
            If Items.Count > 0 Then
                Return DirectCast(Items.Item(0), TreeNode)
            End If
            Return Nothing
        End Function

        Public Function VisListGetTreeView(ndTreeNode As TreeNode) As SalTreeView
            Return GetTreeView(ndTreeNode)

        End Function


        ''' <summary>
        ''' Handle form of VisListLoadChild: the parent is looked up in m_items, and the NodeNumber
        ''' of the new node is returned, which requires that node to be a SalTreeItem.
        ''' </summary>
        Public Function VisListLoadChildNumber(hItemParent As Long, hPicNormal As Object, hPicSelect As Object, sText As String, nValue As Long, nItemFlags As Long) As Long
            Return DirectCast(VisListLoadChild(m_items(hItemParent), hPicNormal, hPicSelect, sText, nValue, nItemFlags), SalTreeItem).NodeNumber
        End Function
        ''' <summary>
        ''' Creates a node with CreateTreeItem and appends it as the last child of hItemParent, or
        ''' as the last top-level item when hItemParent is Nothing. Pictures are then applied
        ''' through AddPics, and a SalTreeNode holding nValue and nItemFlags is registered in
        ''' m_NodeExtension. FindItemValue, VisListGetItemData and VisListGetItemFlags read that
        ''' entry back.
        ''' </summary>
        Public Function VisListLoadChild(hItemParent As TreeNode, hPicNormal As Object, hPicSelect As Object,
                                           sText As String, nValue As Long, nItemFlags As Long) As TreeNode
            Dim tni As SalTreeItem

            tni = CreateTreeItem(sText)
            If hItemParent Is Nothing Then
                Items.Add(tni)
            Else
                hItemParent.Items.Add(tni)
            End If
            AddPics(tni, hPicNormal, hPicSelect)

            Dim node As New SalTreeNode
            node.Value = nValue
            node.ItemFlags = nItemFlags
            ' The key is the new node object itself, so each loaded node gets its own entry.
            m_NodeExtension.Add(tni, node)
            Return tni
        End Function
        ''' <summary>
        ''' Handle form of VisListLoadChildren: resolves the parent through m_items and passes the
        ''' pictures and arrays on to the TreeNode overload.
        ''' </summary>
        Public Function VisListLoadChildren(hItemParent As Long, hPicNormal As Object, hPicSelect As Object,
                                                sText As StringArray, nValue As SalLongArray, nItemFlags As SalLongArray) As Long
            Return VisListLoadChildren(DirectCast(m_items(hItemParent), TreeNode), hPicNormal, hPicSelect, sText, nValue, nItemFlags)

        End Function
#End Region


#End Region

#Region " Properties "


#End Region


    End Class ' SalTreeView

End Namespace
