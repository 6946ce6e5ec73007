' Adapts a tree view to the list-style and outline calls of the SAL runtime, where a node is
' addressed either by a numeric index (resolved through FindNode and FindNodeIdx) or by its node
' handle. Per-node data that the tree itself does not hold, a numeric value and a set of item
' flags, lives in the m_NodeExtension dictionary keyed by node, and VisListSetValue creates an
' entry the first time a value is stored. The flag queries combine those stored bits with live
' node state such as selection, expansion, siblings and parent, using the ITEM_ constants. Promote
' and Demote move existing nodes between item collections by detaching them first, while the
' insert and add calls build new SalTreeItem objects. Many index-based calls return -1 when no
' node matches or when an exception is caught and written to SalTrace.
Imports System.Windows.Controls
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.Automation
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows

    Partial Public Class SalTreeView
        Inherits Wpf.Emulation.TreeView
        Implements ISalTreeView, ISalList, IMessageable

        ''' <summary>
        ''' Each ITEM_ constant is a distinct power of two, so several can be OR'ed into one Long
        ''' flag word and tested independently; callers decode the results of VisListGetFlags,
        ''' GetItemFlags and GetItemData against these values.
        ''' </summary>
        Public Const ITEM_IsSelected As Long = 67108864
        Public Const ITEM_IsParent As Long = 1073741824
        ''' <summary>
        ''' Needs the L suffix because the value is one past the largest Integer, so as an untyped
        ''' literal it would not fit the Integer type.
        ''' </summary>
        Public Const ITEM_IsExpanded As Long = 2147483648L
        Public Const ITEM_CanPromote As Long = 65536
        Public Const ITEM_CanDemote As Long = 131072
        Public Const ITEM_CanMoveUp As Long = 262144
        Public Const ITEM_CanMoveDown As Long = 524288
        Public Const ITEM_CanExpand As Long = 1048576
        Public Const ITEM_CanCollapse As Long = 2097152

        ''' <summary>
        ''' Remembers the last value passed to SetOutlineRedraw; False means layout is currently
        ''' suspended.
        ''' </summary>
        Private m_blnSetOutlineRedraw As Boolean

#Region "ISalList implementation"

        ''' <summary>
        ''' Returns -1 when the index matches no node or an exception is logged, and 0 for a node
        ''' that exists but has never had a value stored by VisListSetValue.
        ''' </summary>
        Public Function VisListGetValue(ByVal nIdx As Long) As Long Implements ISalList.VisListGetValue
            Try
                Dim anode As Wpf.Emulation.TreeNode
                anode = FindNode(nIdx)
                If anode Is Nothing Then Return -1
                If (m_NodeExtension.ContainsKey(anode)) Then
                    Return m_NodeExtension(anode).Value
                Else
                    Return 0
                End If
            Catch ex As Exception
                SalTrace.WriteLine("SalTreeView", "VisListGetValue", ex.Message, TraceLevel.Error)
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Only clears the selected node and always reports success; it does not touch the
        ''' ITEM_IsSelected bits kept in m_NodeExtension.
        ''' </summary>
        Public Function VisListClearSelection() As Boolean Implements ISalList.VisListClearSelection
            Me.SelectedNode = Nothing
            Return True
        End Function


        Public Function VisListDeleteSelected() As Long Implements ISalList.VisListDeleteSelected

        End Function

        ''' <summary>
        ''' Builds the flags from the tree's structure rather than from stored flags. A missing
        ''' node, or one hidden under a collapsed ancestor, gives -1.
        ''' </summary>
        Public Function VisListGetFlags(ByVal nIdx As Long) As Long Implements ISalList.VisListGetFlags
            Dim nRet As Long = 0
            Dim hItem As Wpf.Emulation.TreeNode = FindNode(nIdx)
            If hItem Is Nothing OrElse IsNodeOnCollapsedBranch(hItem) Then
                Return -1
            End If
            If (hItem.IsSelected) Then
                nRet = nRet Or ITEM_IsSelected
            End If
            ' Example: an expanded node with children, a previous sibling and a parent yields
            ' IsParent, IsExpanded, CanCollapse, CanMoveUp, CanDemote and CanPromote OR'ed
            ' together.
            If (hItem.GetNodeCount(False) > 0) Then
                nRet = nRet Or ITEM_IsParent
                If (hItem.IsExpanded) Then
                    nRet = nRet Or ITEM_IsExpanded
                    nRet = nRet Or ITEM_CanCollapse
                Else
                    nRet = nRet Or ITEM_CanExpand
                End If
            End If
            ' CanDemote depends on a previous sibling because Demote moves a node under that
            ' sibling. CanPromote below depends on a parent because Promote moves a node up beside
            ' its parent.
            If (hItem.PrevNode IsNot Nothing) Then
                nRet = nRet Or ITEM_CanMoveUp
                nRet = nRet Or ITEM_CanDemote
            End If
            If (hItem.NextNode IsNot Nothing) Then
                nRet = nRet Or ITEM_CanMoveDown
            End If
            If (hItem.Parent IsNot Nothing) Then
                nRet = nRet Or ITEM_CanPromote
            End If
            Return nRet
        End Function

        ''' <summary>
        ''' Negative indexes are rejected before any item is created. The new item takes the place
        ''' of the node currently at nIdx, so that node and its later siblings shift down within the
        ''' same collection.
        ''' </summary>
        Public Function VisListInsertColor(ByVal nIdx As Long, ByVal newText As String, ByVal newColor As Long) As Long Implements ISalList.VisListInsertColor
            If (nIdx < 0) Then Return -1
            Dim aNode As Wpf.Emulation.TreeNode
            Try
                Dim aSalTreeItem As SalTreeItem = CreateTreeItem(newText)
                ' SAL colour values are converted to .NET colours, with COLOR_IndexWindowText
                ' passed to SalColorToDotNetColor alongside the value.
                aSalTreeItem.ForeColor = SalWindows.SalColorToDotNetColor(newColor, SalWindows.COLOR_IndexWindowText)
                aNode = FindNode(nIdx)
                If aNode IsNot Nothing Then
                    ' The insert uses the existing node's own collection and position, so the new
                    ' item becomes a sibling of that node at the same level rather than a
                    ' top-level entry.
                    If aNode.Parent IsNot Nothing Then
                        aNode.ParentNode.Items.Insert(aNode.Index, aSalTreeItem)
                    Else
                        Me.Items.Insert(aNode.Index, aSalTreeItem)
                    End If
                Else
                    ' An index one past the last node, as counted by GetNodeCount(True), appends
                    ' at the top level. For example, with 3 nodes, nIdx = 3 appends, and any other
                    ' unmatched index returns -1.
                    If nIdx = Me.GetNodeCount(True) Then
                        Me.Items.Add(aSalTreeItem)
                    Else
                        Return -1
                    End If
                End If
                Return nIdx
            Catch ex As Exception
                SalTrace.WriteLine("VisListBox", "VisListInsertColor", ex.Message, TraceLevel.Error)
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Always appends at the top level and returns the new item's index as FindNodeIdx computes
        ''' it, which need not equal the top-level count when earlier items have children.
        ''' </summary>
        Public Function VisListAddColor(ByVal newText As String, ByVal newColor As Long) As Long Implements ISalList.VisListAddColor
            Try
                Dim aSalTreeItem As SalTreeItem = CreateTreeItem(newText)
                aSalTreeItem.ForeColor = SalWindows.SalColorToDotNetColor(newColor, SalWindows.COLOR_IndexWindowText)
                Me.Items.Add(aSalTreeItem)
                Return FindNodeIdx(aSalTreeItem)
            Catch ex As Exception
                SalTrace.WriteLine("VisListBox", "VisAddInsertColor", ex.Message, TraceLevel.Error)
                Return -1
            End Try
        End Function

        Public Function VisListAddPicture(ByVal sText As String, ByVal hPicNormal As System.Int32, ByVal hPicSelect As System.Int32) As Long Implements ISalList.VisListAddPicture
            Return Nothing
        End Function

        Public Function VisListAddPictureValue(ByVal sText As String, ByVal hPicNormal As System.Int32, ByVal hPicSelect As System.Int32, ByVal value As Long) As Long Implements ISalList.VisListAddPictureValue
            Return Nothing
        End Function

        Public Function VisListGetPicture(ByVal index As Long, ByRef hPicNormal As System.Int32, ByRef hPicSelect As System.Int32) As Boolean Implements ISalList.VisListGetPicture
            Return Nothing
        End Function

        Public Function VisListInsertPicture(ByVal index As Long, ByVal sText As String, ByVal hPicNormal As System.Int32, ByVal hPicSelect As System.Int32) As Long Implements ISalList.VisListInsertPicture
            Return Nothing
        End Function

        Public Function VisListInsertPictureValue(ByVal index As Long, ByVal sText As String, ByVal hPicNormal As System.Int32, ByVal hPicSelect As System.Int32, ByVal value As Long) As Long Implements ISalList.VisListInsertPictureValue
            Return Nothing
        End Function

        Public Function VisListSetPicture(ByVal index As Long, ByVal hPicNormal As System.Int32, ByVal hPicSelect As System.Int32) As Long Implements ISalList.VisListSetPicture
            Return Nothing
        End Function


        ''' <summary>
        ''' Scrolls by sending WM_VSCROLL to the control's window, where wParam 1 is the standard
        ''' line-down request and 0 the line-up request.
        ''' </summary>
        Public Function VisListScroll(ByVal nIdx As Long) As Long Implements ISalList.VisListScroll
            Try
                Dim anode As Wpf.Emulation.TreeNode
                anode = FindNode(nIdx)
                If anode Is Nothing Then Return -1
                If (anode.IsVisible) Then
                    nIdx = 0
                    ' The loop condition depends only on the node, which does not change inside
                    ' the loop, so a top-level node sends no messages and a nested node sends
                    ' exactly 20.
                    While nIdx < 20 And anode.ParentNode IsNot Nothing
                        DLLPrep.SendMessage(Me.hwnd, SalWindows.WM_VSCROLL, 1, 0)
                        nIdx += 1
                    End While
                Else
                    ' A node hidden under a collapsed ancestor cannot be scrolled into view, so
                    ' the call returns 0 without sending anything.
                    If Me.IsNodeOnCollapsedBranch(anode) Then Return 0
                    Dim item As Long
                    item = FindNodeIdx(CType(Me.Items(0), Wpf.Emulation.TreeNode))
                    If item = -1 Then Return -1
                    ' The scroll direction is chosen by comparing the index of the first top-level
                    ' item with nIdx: a target after that item scrolls down, otherwise up.
                    If item < nIdx Then
                        nIdx = 0
                        While nIdx < 20 And anode.ParentNode IsNot Nothing
                            DLLPrep.SendMessage(Me.hwnd, SalWindows.WM_VSCROLL, 1, 0)
                            nIdx += 1
                        End While
                    Else
                        nIdx = 0
                        While nIdx < 20 And anode.ParentNode IsNot Nothing
                            DLLPrep.SendMessage(Me.hwnd, SalWindows.WM_VSCROLL, 0, 0)
                            nIdx += 1
                        End While
                    End If
                    Return 1
                End If
            Catch ex As Exception
                SalTrace.WriteLine("VisListBox", "VisListScroll", ex.Message, TraceLevel.Error)
                Return -1
            End Try
        End Function

        Public Function VisListSetText(ByVal nIdx As Long, ByVal newText As String) As Long Implements ISalList.VisListSetText
            Dim aTreeViewItem As Wpf.Emulation.TreeNode
            Try

                aTreeViewItem = FindNode(nIdx)
                If aTreeViewItem Is Nothing Then Return -1
                aTreeViewItem.Text = newText
                Return 0
            Catch ex As Exception
                SalTrace.WriteLine("SalTreeView", "VisListSetText", ex.Message, TraceLevel.Error)
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Creates the extension entry on first use, so the stored value persists for later calls
        ''' to VisListGetValue, GetItemData and GetFlags.
        ''' </summary>
        Public Function VisListSetValue(ByVal nIdx As Long, ByVal newValue As Long) As Long Implements ISalList.VisListSetValue
            Try
                Dim hItem As Wpf.Emulation.TreeNode = FindNode(nIdx)
                If hItem Is Nothing Then Return -1
                Dim sn As SalTreeNode
                If Not (m_NodeExtension.ContainsKey(hItem)) Then
                    sn = New SalTreeNode
                    m_NodeExtension.Add(hItem, sn)
                Else
                    sn = m_NodeExtension(hItem)
                End If
                sn.Value = newValue
                ' Writing the entry back keeps the new value even if SalTreeNode has value
                ' semantics and sn is a copy.
                m_NodeExtension(hItem) = sn
                Return 1
            Catch ex As Exception
                SalTrace.WriteLine("SalTreeView", "VisListSetValue", ex.Message, TraceLevel.Error)
                Return -1
            End Try
        End Function

        Public Function VisListGetDropDownState() As Boolean Implements ISalList.VisListGetDropDownState
            Return False
        End Function


#End Region

        ''' <summary>
        ''' Pairs SuspendLayout and ResumeLayout, so a call with False should later be matched by a
        ''' call with True to let the tree lay out again.
        ''' </summary>
        Public Function SetOutlineRedraw(ByVal newRedrawFlag As Boolean) As Boolean
            m_blnSetOutlineRedraw = newRedrawFlag
            If (m_blnSetOutlineRedraw) Then
                Me.ResumeLayout()
            Else
                Me.SuspendLayout()
            End If
            Return True
        End Function

        ''' <summary>
        ''' On an exception the function leaves without a Return, so VB gives it the default value
        ''' False.
        ''' </summary>
        Public Function Collapse(ByVal nIndex As Long) As Boolean
            Try
                Dim anode As Wpf.Emulation.TreeNode = FindNode(nIndex)
                If anode IsNot Nothing Then
                    anode.Collapse()
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                SalTrace.WriteLine("SalTreeView", "Collapse", ex.Message, TraceLevel.Error)
            End Try
        End Function

        ''' <summary>
        ''' Removes the node together with its whole subtree and reports the count from
        ''' GetRemainingItemCount, or -1 if no node matches.
        ''' </summary>
        Public Function DeleteChild(ByVal nIndex As Long) As Long
            Try
                Dim atnode As Wpf.Emulation.TreeNode = FindNode(nIndex)
                If atnode IsNot Nothing Then
                    atnode.Remove()
                    Return GetRemainingItemCount()
                Else
                    Return -1
                End If
            Catch ex As Exception
                SalTrace.WriteLine("SalTreeView", "DeleteChild", ex.Message, TraceLevel.Error)
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Clears only the children. The node itself stays in the tree, unlike DeleteChild, which
        ''' removes the node.
        ''' </summary>
        Public Function DeleteDescendents(ByVal myNode As Wpf.Emulation.TreeNode) As Long
            Try
                If myNode IsNot Nothing Then
                    myNode.Items.Clear()
                    Return GetRemainingItemCount()
                Else
                    Return -1
                End If
            Catch ex As Exception
                SalTrace.WriteLine("SalTreeView", "DeleteDescendents", ex.Message, TraceLevel.Error)
                Return -1
            End Try
        End Function

        Public Function DeleteDescendents(ByVal nIndex As Long) As Long
            Try
                Dim myNode As Wpf.Emulation.TreeNode = FindNode(nIndex)
                If myNode IsNot Nothing Then
                    myNode.Items.Clear()
                    Return GetRemainingItemCount()
                Else
                    Return -1
                End If
            Catch ex As Exception
                SalTrace.WriteLine("SalTreeView", "DeleteDescendents", ex.Message, TraceLevel.Error)
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Moves the node to become the last child of its previous sibling. For example, top-level
        ''' A then B becomes A with B as its last child. A node with no previous sibling, or a
        ''' missing node, gives False.
        ''' </summary>
        Public Function Demote(ByVal nIndex As Long, ByVal hPicNormal As Object, ByVal hpicSelect As Object) As Boolean
            Try
                Dim aSalTreeNodeChild As Wpf.Emulation.TreeNode = FindNode(nIndex)
                Dim aSalTreeNodeSibling As Wpf.Emulation.TreeNode = aSalTreeNodeChild.PrevNode
                If (aSalTreeNodeSibling IsNot Nothing) Then
                    ' The node is detached before it is added to the sibling, so it sits in only
                    ' one item collection at a time.
                    aSalTreeNodeChild.Remove()
                    aSalTreeNodeSibling.Items.Add(aSalTreeNodeChild)
                    ' The new parent is expanded so the demoted node stays visible.
                    If (Not (aSalTreeNodeSibling.IsExpanded)) Then
                        aSalTreeNodeSibling.Expand()
                    End If
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                SalTrace.WriteLine("SalTreeView", "Demote", ex.Message, TraceLevel.Error)
            End Try
        End Function

        ''' <summary>
        ''' Moves a node one level up to the position directly after its former parent. For example,
        ''' A &gt; B &gt; C becomes A &gt; (B, C). A top-level node gives False, and a missing node
        ''' fails inside the Try and also gives False.
        ''' </summary>
        Public Function Promote(ByVal nIndex As Long, ByVal hPicNormal As Object, ByVal hpicSelect As Object) As Boolean
            Try
                Dim myNode As Wpf.Emulation.TreeNode = FindNode(nIndex)
                Dim parentNode As Wpf.Emulation.TreeNode = CType(myNode.Parent, Wpf.Emulation.TreeNode)
                If (parentNode IsNot Nothing) Then
                    parentNode.Items.Remove(myNode)
                    ' parentNode.Index is read after the removal, but the removal only changed the
                    ' parent's children, so the parent's own position is unchanged. A parent with
                    ' no ParentNode is top-level, so the node goes into the control's own Items.
                    If (parentNode.ParentNode Is Nothing) Then
                        Me.Items.Insert(parentNode.Index + 1, myNode)
                    Else
                        parentNode.ParentNode.Items.Insert(parentNode.Index + 1, myNode)
                    End If
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                SalTrace.WriteLine("SalTreeView", "Promote", ex.Message, TraceLevel.Error)
            End Try
        End Function

        ''' <summary>
        ''' Copies the direct children of hItem, or the top-level items when hItem is Nothing, into
        ''' hItems and returns their count. An empty tree returns 0 without resizing the array.
        ''' </summary>
        Public Function EnumChildren(ByVal hItem As Wpf.Emulation.TreeNode, ByVal hItems As TreeNodeArray) As Long
            Dim nIdx As Integer
            Dim nCount As Long = 0
            Dim col As ItemCollection = Nothing
            If (hItem IsNot Nothing) Then
                nCount = hItem.GetNodeCount(False)
                ' Array bounds are set before the copy loop so each index from 0 to the child
                ' count minus 1 can be assigned.
                hItems.SetArrayBounds(0, nCount)
                col = hItem.Items
            Else
                If (Me.Items.Count > 0) Then
                    nCount = Me.Items.Count
                    hItems.SetArrayBounds(0, nCount)
                    col = Me.Items
                Else
                    Return 0
                End If
            End If
            If col.Count > 0 Then
                For nIdx = 0 To col.Count - 1
                    hItems(nIdx) = col(nIdx)
                Next
            Else
            End If
            col = Nothing
            Return nCount
        End Function

        ''' <summary>
        ''' Does the same as the TreeNodeArray overload for the generic SalArray type.
        ''' </summary>
        Public Function EnumChildren(ByVal hItem As Wpf.Emulation.TreeNode, ByVal hItems As SalArray(Of Wpf.Emulation.TreeNode)) As Long
            Dim nCount As Integer
            Dim col As ItemCollection
            If (hItem IsNot Nothing) Then
                nCount = hItem.GetNodeCount(False)
                hItems.SetArrayBounds(0, nCount)
                col = hItem.Items
            Else
                If (Me.Items.Count > 0) Then
                    nCount = Me.Items.Count
                    hItems.SetArrayBounds(0, nCount)
                    col = Me.Items
                Else
                    Return 0
                End If
            End If
            If col.Count > 0 Then
                For nIdx As Integer = 0 To col.Count - 1
                    hItems(nIdx) = col(nIdx)
                Next
            Else
            End If
            col = Nothing
            Return nCount
        End Function

        ''' <summary>
        ''' Clears hItems and then fills it through GetDescendents. hItem is dereferenced directly,
        ''' so unlike the SalArray overload this one needs a node.
        ''' </summary>
        Public Function EnumDescendents(ByVal hItem As Wpf.Emulation.TreeNode, ByVal hItems As TreeNodeArray) As Long
            hItems.Clear()
            If hItem.Items.Count > 0 Then
                GetDescendents(hItem, hItems)
                Return hItems.Count
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' With a node, this collects that node's descendants. With Nothing, it walks every
        ''' top-level item and writes each one before its own descendants.
        ''' </summary>
        Public Function EnumDescendents(ByVal hItem As Wpf.Emulation.TreeNode, ByVal hItems As SalArray(Of Wpf.Emulation.TreeNode)) As Long
            Dim tnChild As Wpf.Emulation.TreeNode
            hItems.Clear()
            If Not (hItem Is Nothing) Then
                If (hItem.Items.Count > 0) Then
                    GetDescendents(hItem, hItems)
                    Return hItems.Count
                Else
                    Return 0
                End If
            Else
                If (MyBase.Items.Count > 0) Then
                    For Each tnChild In MyBase.Items
                        ' Assigning at index hItems.Count writes to the slot just after the last
                        ' filled one, which keeps the items in walk order.
                        hItems(hItems.Count) = tnChild
                        If (tnChild.Items.Count > 0) Then
                            GetDescendents(tnChild, hItems)
                        End If
                    Next
                    Return hItems.Count
                Else
                    Return 0
                End If
            End If
        End Function

        ''' <summary>
        ''' Succeeds only for a node that has children, since there is nothing to expand otherwise.
        ''' </summary>
        Public Function Expand(ByVal nIndex As Long) As Boolean
            Dim hItem As Wpf.Emulation.TreeNode = FindNode(nIndex)
            If hItem IsNot Nothing Then
                If hItem.Items.Count > 0 Then
                    hItem.Expand()
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Expands the node and every level below it through ExpandAll, and succeeds for any
        ''' existing node, with or without children.
        ''' </summary>
        Public Function ExpandDescendents(ByVal nIndex As Long) As Boolean
            Dim hItem As Wpf.Emulation.TreeNode = FindNode(nIndex)
            If hItem IsNot Nothing Then
                hItem.ExpandAll()
                Return True
            Else
                Return False
            End If
        End Function

        Public Function FreeChild(ByVal hItem As Wpf.Emulation.TreeNode) As Boolean
            SalTrace.WriteLine("SalTreeView", "FreeChild", "Function not currently implemented.", TraceLevel.Warning)
            Return False
        End Function

        Public Function FreeDescendents(ByVal hItem As Wpf.Emulation.TreeNode) As Boolean
            SalTrace.WriteLine("SalTreeView", "FreeDescendents", "Function not currently implemented.", TraceLevel.Warning)
            Return False
        End Function

        ''' <summary>
        ''' Converts the node's BackColor to a SAL colour. GetItemColor below does exactly the same,
        ''' and a Nothing handle gives 0.
        ''' </summary>
        Public Function GetItemColor2(ByVal hItem As Wpf.Emulation.TreeNode) As Long
            If hItem IsNot Nothing Then
                Return SalWindows.DotNetColorToSalColor(hItem.BackColor, SalWindows.COLOR_IndexWindow)
            Else
                Return 0
            End If
        End Function

        Public Function GetItemColor(ByVal hItem As Wpf.Emulation.TreeNode) As Long
            If hItem IsNot Nothing Then
                Return SalWindows.DotNetColorToSalColor(hItem.BackColor, SalWindows.COLOR_IndexWindow)
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' sText, nValue and nItemFlags are outputs. The stored value and flags are filled in only
        ''' when the node has an extension entry, and the live selected and expanded bits are then
        ''' added by arithmetic. The result is True only when the node's text is not empty.
        ''' </summary>
        Public Function GetItemData(ByVal hItem As Wpf.Emulation.TreeNode, ByRef sText As String, ByRef nValue As SalLong, ByRef nItemFlags As SalLong) As Boolean
            If hItem Is Nothing Then : Return False
            Else
                sText = hItem.Text
                If (m_NodeExtension.ContainsKey(hItem)) Then
                    nValue.Value = m_NodeExtension(hItem).Value
                    nItemFlags.Value = m_NodeExtension(hItem).ItemFlags
                End If
                If hItem.IsSelected Then : nItemFlags.Value = nItemFlags.Value + ITEM_IsSelected : End If
                If hItem.IsExpanded Then : nItemFlags.Value = nItemFlags.Value + ITEM_IsExpanded : End If
                sText = hItem.Text
                If sText = String.Empty Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

        ''' <summary>
        ''' Merges the stored flags with the live selected and expanded state using Or. A Nothing
        ''' handle gives 0, whereas GetFlags gives -1.
        ''' </summary>
        Public Function GetItemFlags(ByVal hItem As Wpf.Emulation.TreeNode) As Long
            If hItem Is Nothing Then
                Return 0
            Else
                Dim nSelect As Long
                If (m_NodeExtension.ContainsKey(hItem)) Then
                    nSelect = m_NodeExtension(hItem).ItemFlags
                End If

                If (hItem.IsSelected) Then
                    nSelect = nSelect Or ITEM_IsSelected
                End If

                If (hItem.IsExpanded) Then
                    nSelect = nSelect Or ITEM_IsExpanded
                End If
                Return nSelect
            End If
        End Function

        ''' <summary>
        ''' Returns only the stored extension flags, with no live state. A node without an entry
        ''' gives 0.
        ''' </summary>
        Public Function GetFlags(ByVal hItem As Wpf.Emulation.TreeNode) As Long
            If hItem Is Nothing Then
                Return -1
            Else
                If (m_NodeExtension.ContainsKey(hItem)) Then
                    Return m_NodeExtension(hItem).ItemFlags
                Else
                    Return 0
                End If
            End If
        End Function

        Public Function GetItemFont(ByVal hItem As Wpf.Emulation.TreeNode) As System.Drawing.Font
            If hItem IsNot Nothing Then
                Return hItem.NodeFont
            Else
                Return Nothing
            End If
        End Function

        Public Function GetItemHandle(ByVal nIndex As Long) As Wpf.Emulation.TreeNode
            Return FindNode(nIndex)
        End Function

        ''' <summary>
        ''' Walks the visible nodes from the first top-level item. For example, nIndex = 2 advances
        ''' twice and stops on the third visible node. The result is that node's NodeNumber, and a
        ''' negative index, too few visible nodes or a node that is not a SalTreeItem leave the
        ''' default 0.
        ''' </summary>
        Public Function GetItemHandleAsNumber(ByVal nIndex As Long) As Long
            If nIndex >= 0 Then
                Dim hItem As Wpf.Emulation.TreeNode = Me.Items(0)
                For idx As Integer = 0 To nIndex
                    If idx = nIndex Then : Exit For : End If
                    hItem = hItem.NextVisibleNode
                    If hItem Is Nothing Then : Exit For
                    Else
                    End If
                Next
                If (hItem IsNot Nothing AndAlso TypeOf hItem Is SalTreeItem) Then
                    Return CType(hItem, SalTreeItem).NodeNumber
                Else
                End If
            End If
        End Function

        Public Function GetItemText2(ByVal hItem As Wpf.Emulation.TreeNode) As String
            If hItem IsNot Nothing Then
                Return hItem.Text
            Else
                Return String.Empty
            End If
        End Function

        Public Function GetItemText(ByVal hItem As Wpf.Emulation.TreeNode) As String
            If hItem IsNot Nothing Then
                Return hItem.Text
            Else
                Return String.Empty
            End If
        End Function

        Public Function GetItemIndex(ByVal hItem As Wpf.Emulation.TreeNode) As Long
            If hItem IsNot Nothing Then
                Return FindNodeIdx(hItem)
            Else
            End If
        End Function

        ''' <summary>
        ''' Returns False for a Nothing handle (the 0 converts to False) or when no ImageList is
        ''' attached. An image index outside the list is caught, logged and reported as False.
        ''' </summary>
        Public Function GetItemPicture(ByVal hItem As Wpf.Emulation.TreeNode, ByRef hPicNormal As Object, ByRef hPicSelect As Object) As Boolean
            If (hItem Is Nothing) Then
                Return 0
            End If
            If Me.ImageList Is Nothing Then
                Return False
            End If
            Try
                hPicNormal = Me.ImageList.Item(hItem.ImageIndex)
                hPicSelect = Me.ImageList.Item(hItem.SelectedImageIndex)
                Return True
            Catch ex As Exception
                SalTrace.WriteLine("SalTreeView", "GetItemPicture", ex.Message, TraceLevel.Error)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' GetLevel2 and GetLevel return the node's Level. A Nothing handle falls through without a
        ''' Return, giving the default 0.
        ''' </summary>
        Public Function GetLevel2(ByVal hItem As Wpf.Emulation.TreeNode) As Long
            If hItem IsNot Nothing Then
                Return hItem.Level
            Else
            End If
        End Function

        Public Function GetLevel(ByVal hItem As Wpf.Emulation.TreeNode) As Long
            If hItem IsNot Nothing Then
                Return hItem.Level
            Else
            End If
        End Function

        Public Function GetNextSibling(ByVal hItem As Wpf.Emulation.TreeNode) As Wpf.Emulation.TreeNode
            If hItem Is Nothing Then : Return Nothing
            Else
                Return hItem.NextNode
            End If
        End Function

        Public Function GetParent(ByVal hItem As Wpf.Emulation.TreeNode) As Wpf.Emulation.TreeNode
            If hItem Is Nothing Then : Return Nothing
            Else
                ' A top-level node returns Nothing, whether or not it has descendants.
                If (hItem.Parent IsNot Nothing) Then
                    Return hItem.Parent
                Else
                    ' When there is no parent, the descendant count only decides between two
                    ' branches, and both return Nothing.
                    Dim nCount As Integer = hItem.GetNodeCount(True)
                    If (nCount > 0) Then
                        Return Nothing
                    Else
                        Return hItem.Parent
                    End If
                End If
            End If
        End Function

        Public Function GetPrevSibling(ByVal hItem As Wpf.Emulation.TreeNode) As Wpf.Emulation.TreeNode
            If hItem Is Nothing Then : Return Nothing
            Else
                Return hItem.PrevNode
            End If
        End Function

        Public Function GetRoot() As Wpf.Emulation.TreeNode
            If MyBase.GetNodeCount(True) > 0 Then
                Return MyBase.Items(0).Parent
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Returns the NodeNumber of the first top-level item when it is a SalTreeItem, and 0 for
        ''' an empty tree or any other node type.
        ''' </summary>
        Public Function GetRootAsNumber() As Long
            If MyBase.GetNodeCount(True) > 0 Then
                Dim hItem As Wpf.Emulation.TreeNode = CType(MyBase.Items(0), Wpf.Emulation.TreeNode)
                If TypeOf hItem Is SalTreeItem Then
                    Return CType(hItem, SalTreeItem).NodeNumber
                Else
                    Return 0
                End If
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Shared helper that finds the owning control from a node. CType throws
        ''' InvalidCastException if the node belongs to a tree that is not a SalTreeView.
        ''' </summary>
        Public Shared Function GetTreeView(ByVal ndTreeNode As TreeNode) As SalTreeView
            If ndTreeNode IsNot Nothing Then
                Return CType(ndTreeNode.TreeView, SalTreeView)
            Else
                Return Nothing
            End If
        End Function

    End Class

End Namespace
