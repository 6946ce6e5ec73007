Imports System
Imports System.Diagnostics
Imports System.Drawing
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Wpf.Common
Imports Elmerio.TD.Runtime.Wpf.Emulation

Imports DWin = System.Windows
Imports DColor = System.Drawing.Color
Imports DPic = System.Drawing.Image

Namespace Windows

    Partial Public Class SalTreeView
        Inherits TreeView
        Implements ISalTreeView, ISalList, IMessageable

        ''' <summary>
        ''' Average character width that SetIndent multiplies by, so an indent given in characters
        ''' becomes a pixel indent.
        ''' </summary>
        Private m_AverageFontWidth As Integer
        ''' <summary>
        ''' Items keyed by their numeric identifier; the Long overloads of LoadChild and SetItemText
        ''' find items here instead of taking node references.
        ''' </summary>
        Protected m_items As IDictionary(Of Long, SalTreeItem)

        ''' <summary>
        ''' Appends one item as the last child of hItemParent, or at root level when hItemParent is
        ''' Nothing, then stores its value and flags in m_NodeExtension under the new item.
        ''' GetItemValue, SetFlags and SaveOutline later read them from there.
        ''' </summary>
        Public Function LoadChild(ByVal hItemParent As TreeNode, ByVal hPicNormal As Object, ByVal hPicSelect As Object, _
                                                         ByVal sText As String, ByVal nValue As Long, ByVal nItemFlags As Long) As TreeNode

            Dim treeItem As SalTreeItem = CreateTreeItem(sText, False)

            ' A Nothing parent means the item goes into the control's own root collection.
            If IsNothing(hItemParent) Then
                Items.Add(treeItem)
            Else
                hItemParent.Items.Add(treeItem)
            End If

            ' Pictures are passed through as objects here; the Long overload below sets image
            ' indices directly instead.
            AddPics(treeItem, hPicNormal, hPicSelect)

            ' The value and flags live beside the visual node rather than on it, so every creation
            ' path must add this entry or later lookups return defaults.
            Dim nodeData As New SalTreeNode()
            nodeData.Value = nValue
            nodeData.ItemFlags = nItemFlags

            ' Add a SalTreeNode for each node to the NodeExtensions
            m_NodeExtension.Add(treeItem, nodeData)

            Return treeItem

        End Function

        ''' <summary>
        ''' Numeric variant of LoadChild, where items are identified by number and pictures are
        ''' image-list indices. A parent number that is not a key in m_items, for whatever reason,
        ''' makes the new item top-level with no error.
        ''' </summary>
        Public Function LoadChild(ByVal hItemParent As Long, ByVal hPicNormal As Long, ByVal hPicSelect As Long, ByVal sText As String, ByVal nValue As Long, ByVal nItemFlags As Long) As Long

            Dim treeItem As SalTreeItem = CreateTreeItem(sText, False)
            Dim parentItem As SalTreeItem

            ' Explicit lookup so that an unknown number falls back to Nothing rather than throwing
            ' from the dictionary indexer.
            If m_items.ContainsKey(hItemParent) Then
                parentItem = m_items(hItemParent)
            Else
                parentItem = Nothing
            End If

            If IsNothing(parentItem) Then
                Items.Add(treeItem)
            Else
                parentItem.Items.Add(treeItem)
            End If

            ' The picture handles are used as image indices as they are, with no check that the
            ' image list holds that many images.
            treeItem.ImageIndex = hPicNormal
            treeItem.SelectedImageIndex = hPicSelect

            Dim nodeData As New SalTreeNode()
            nodeData.Value = nValue
            nodeData.ItemFlags = nItemFlags

            ' Add a SalTreeNode for each node to the NodeExtensions
            m_NodeExtension.Add(treeItem, nodeData)

            ' Returns the item's number rather than the item, so callers of this overload keep
            ' working with numbers throughout.
            Return treeItem.NodeNumber

        End Function

        ''' <summary>
        ''' Adds one child under the same parent for every entry in sText, all sharing the same
        ''' pictures. Value and flags come from the same index of the parallel arrays, so nValue and
        ''' nItemFlags need at least sText.Count entries. An empty sText adds nothing, still expands
        ''' the tree and returns 0.
        ''' </summary>
        Public Function LoadChildren(ByVal hItemParent As TreeNode, ByVal hPicNormal As Object, ByVal hPicSelect As Object, _
                                                                         ByVal sText As Elmerio.TD.Runtime.SalSystem.StringArray, _
                                                                         ByVal nValue As Elmerio.TD.Runtime.SalSystem.SalLongArray, _
                                                                         ByVal nItemFlags As Elmerio.TD.Runtime.SalSystem.SalLongArray) As Long


            ' The number of strings alone drives the loop and is also the return value.
            Dim nbNodesLast As Integer = sText.Count
            Dim node As Integer

            For node = 0 To nbNodesLast - 1

                Dim treeItem As SalTreeItem = CreateTreeItem(sText(node), False)

                If IsNothing(hItemParent) Then
                    Items.Add(treeItem)
                Else
                    hItemParent.Items.Add(treeItem)
                End If

                AddPics(treeItem, hPicNormal, hPicSelect)

                Dim nodeData As New SalTreeNode()
                ' The element is read through the array's Value indexer; LoadChildren's other
                ' overload unwraps SalLong elements instead.
                nodeData.Value = nValue.Value(node)
                nodeData.ItemFlags = nItemFlags.Value(node)

                ' Add a SalTreeNode for each node to the NodeExtensions
                m_NodeExtension.Add(treeItem, nodeData)

            Next node


            ' This runs only when there is a selected node whose Index is -1. That node's selected
            ' image is then set to index 1.
            If Not SelectedNode Is Nothing AndAlso SelectedNode.Index = -1 Then
                ' Make first item 1 (repeat first item)
                SelectedNode.SelectedImageIndex = 1
            End If
            ' Expand all tree nodes
            ExpandAll()

            ' This is the count of items added by this call, not the total in the tree.
            Return nbNodesLast

        End Function

        ''' <summary>
        ''' Same algorithm as the StringArray overload, but over generic Sal arrays, so each value
        ''' and flag element is a SalLong that must be unwrapped.
        ''' </summary>
        Public Function LoadChildren(ByVal hItemParent As TreeNode, ByVal hPicNormal As Object, ByVal hPicSelect As Object, _
                                                         ByVal sText As Elmerio.TD.Runtime.SalSystem.SalArray(Of String), _
                                                         ByVal nValue As Elmerio.TD.Runtime.SalSystem.SalNumericArray(Of Elmerio.TD.Runtime.SalSystem.SalLong), _
                                                         ByVal nItemFlags As Elmerio.TD.Runtime.SalSystem.SalNumericArray(Of Elmerio.TD.Runtime.SalSystem.SalLong)) As Long


            Dim nbNodesLast As Integer = sText.Count
            Dim node As Integer

            For node = 0 To nbNodesLast - 1

                Dim treeItem As SalTreeItem = CreateTreeItem(sText(node), False)

                If IsNothing(hItemParent) Then
                    Items.Add(treeItem)
                Else
                    hItemParent.Items.Add(treeItem)
                End If

                AddPics(treeItem, hPicNormal, hPicSelect)

                Dim nodeData As New SalTreeNode()
                ' Each element is a SalLong; its Value holds the plain number stored in the node
                ' data.
                nodeData.Value = nValue(node).Value
                nodeData.ItemFlags = nItemFlags(node).Value

                ' Add a SalTreeNode for each node to the NodeExtensions
                m_NodeExtension.Add(treeItem, nodeData)

            Next node


            If Not SelectedNode Is Nothing AndAlso SelectedNode.Index = -1 Then
                ' Make first item 1 (repeat first item)
                SelectedNode.SelectedImageIndex = 1
            End If
            ' Expand all tree nodes
            ExpandAll()

            Return nbNodesLast

        End Function


        ''' <summary>
        ''' Inserts a new item directly after hItemBefore among its siblings and records its value
        ''' and flags. A Nothing anchor creates nothing and returns Nothing.
        ''' </summary>
        Public Function LoadSibling(ByVal hItemBefore As TreeNode, ByVal hPicNormal As Object, ByVal hPicSelect As Object, _
                                                         ByVal sText As String, ByVal nValue As Long, ByVal nItemFlags As Long) As TreeNode

            If Not IsNothing(hItemBefore) Then

                Dim treeItem As SalTreeItem = CreateTreeItem(sText, False)

                ' A node with no parent is at root level, so the insert goes into the control's
                ' own collection.
                If IsNothing(hItemBefore.Parent) Then

                    ' For an anchor already in the root list, Index is below Count, so the insert
                    ' goes to Index + 1. For example, Count 3 and Index 2 gives position 3, which
                    ' appends at the end.
                    If Items.Count >= hItemBefore.Index Then
                        Items.Insert(hItemBefore.Index + 1, treeItem)
                    Else
                        Items.Add(treeItem)
                    End If
                Else
                    ' The test adds the parent's own Index to its child count. For example, a
                    ' parent at index 0 with 3 children and an anchor at index 2 gives 0 + 3 > 2,
                    ' so the item goes in at 3, the end of that child list. When the test fails,
                    ' the item is appended.
                    If hItemBefore.ParentNode.Index + hItemBefore.ParentNode.Items.Count > hItemBefore.Index Then
                        hItemBefore.ParentNode.Items.Insert(hItemBefore.Index + 1, treeItem)
                    Else
                        hItemBefore.ParentNode.Items.Add(treeItem)
                    End If
                End If

                ' Pictures are applied after the item is placed in the tree.
                AddPics(treeItem, hPicNormal, hPicSelect)

                Dim nodeData As New SalTreeNode()
                nodeData.Value = nValue
                nodeData.ItemFlags = nItemFlags

                ' Add a SalTreeNode for each node to the NodeExtensions
                m_NodeExtension.Add(treeItem, nodeData)

                Return treeItem
            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' Writes every node, depth-first with each parent before its children, as consecutive
        ''' BinaryFormatter records of TreeNodeData into one byte array, which LoadOutline can read
        ''' back. Returns 1 on success. On any exception it traces and returns 0, leaving outline
        ''' unchanged.
        ''' </summary>
        Public Overridable Function SaveOutline(ByRef outline() As Byte) As Long

            Dim result As Long = 0

            Dim memStream As MemoryStream
            Dim byter As BinaryFormatter

            Dim curNode As TreeNode
            Try

                ' One formatter and one output stream are shared by the whole recursive walk.
                byter = New BinaryFormatter
                memStream = New MemoryStream

                ' Only root items are visited here; ConvertTreeNodesToMemoryStream recurses into
                ' their descendants.
                For Each curNode In Items
                    ConvertTreeNodesToMemoryStream(curNode, memStream, byter)
                Next

                ' outline is assigned only after all nodes are written, so a failure part-way
                ' never hands partial bytes to the caller.
                outline = memStream.ToArray
                result = 1
            Catch ex As Exception
                SalTrace.WriteLine("SalTreeView", "SaveOutline", ex.Message, TraceLevel.Error)
            End Try

            Return result

        End Function

        ''' <summary>
        ''' Serializes one node and then, recursively, its children in order. The result is a
        ''' pre-order sequence in which each record is followed by its whole subtree.
        ''' </summary>
        Private Sub ConvertTreeNodesToMemoryStream(ByVal curNode As TreeNode, _
                                                   ByVal memStream As MemoryStream, _
                                                   ByVal byter As BinaryFormatter)
            Dim nodeImageNormal As DPic = Nothing
            Dim nodeImageSelect As DPic = Nothing

            ' Without an image list, both images stay Nothing. An index of -1 likewise means no
            ' image for that state.
            If Not ImageList Is Nothing Then
                If curNode.ImageIndex > -1 Then
                    nodeImageNormal = CType(ImageList(curNode.ImageIndex), DPic)
                End If
                If curNode.SelectedImageIndex > -1 Then
                    nodeImageSelect = CType(ImageList(curNode.SelectedImageIndex), DPic)
                End If
            End If
            Dim nodeExtentions As SalTreeNode
            Dim flags As Long = 0
            Dim value As Long = 0
            ' A node with no entry in m_NodeExtension is saved with flags 0 and value 0.
            If m_NodeExtension.ContainsKey(curNode) Then
                nodeExtentions = m_NodeExtension.Item(curNode)
                flags = nodeExtentions.ItemFlags
                nodeExtentions = m_NodeExtension.Item(curNode)
                value = nodeExtentions.Value
            End If

            ' LoadOutline reads Level, IsExpanded, IsSelected, colours, Checked, Tag and Text back
            ' from this record to rebuild the node.
            Dim newNode As TreeNodeData = New TreeNodeData(curNode, nodeImageNormal, _
                                               nodeImageSelect, _
                                               flags, value)

            ' Each record is serialized into its own stream and then copied onto the end of
            ' memStream. Records therefore follow one another with no length prefix or separator
            ' between them.
            Dim objStream As MemoryStream = New MemoryStream
            byter.Serialize(objStream, newNode)
            objStream.WriteTo(memStream)

            ' Serialize child nodes
            If curNode.Items.Count > 0 Then

                Dim childNode As TreeNode
                ' Children are written after their parent and in their current order. LoadOutline
                ' depends on this to reattach each node by its Level.
                For Each childNode In curNode.Items
                    ConvertTreeNodesToMemoryStream(childNode, memStream, byter)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Clears the tree and rebuilds it from bytes produced by SaveOutline. Bytes are
        ''' accumulated, and deserialization is attempted each time a byte equal to 11 arrives.
        ''' Returns 0 on success and -1 if any exception reaches the outer handler, in which case
        ''' the tree may already be partly rebuilt.
        ''' </summary>
        Public Overridable Function LoadOutline(ByVal outline() As Byte) As Long

            Dim node As TreeNode
            Dim nodeInfo As TreeNodeData
            Dim result As Long = -1
            Try
                ' Clear tree
                Items.Clear()

                ' Index n holds the most recent node loaded at level n. For example, levels
                ' 0,1,1,0,1 for A,B,C,D,E give A at root, B and C under A, D at root, and E under
                ' D.
                Dim parentCollection As List(Of TreeNode) = New List(Of TreeNode)
                ' Expansion and selection wait until every node is attached, so each node already
                ' has its children when it is expanded.
                Dim nodesToExpand As New List(Of TreeNode)
                Dim nodeToSelect As TreeNode = Nothing

                Dim byter As New BinaryFormatter
                Dim sendStream As New MemoryStream

                For Each onebyte As Byte In outline
                    ' Compares the byte's decimal text with "11", which matches only the byte
                    ' value 11.
                    If (StrComp(onebyte.ToString, "11") = 0) Then

                        sendStream.WriteByte(onebyte)

                        ' The buffer is rewound so the formatter reads from its first byte.
                        sendStream.Seek(0, SeekOrigin.Begin)

                        Dim nodeObject As Object
                        nodeObject = Nothing
                        Try
                            nodeObject = byter.Deserialize(sendStream)
                        Catch ex As SerializationException
                            ' A SerializationException leaves nodeObject as Nothing. The stream
                            ' position returns to the end so the following bytes extend the same
                            ' buffer, and another attempt is made at the next byte 11. Other
                            ' exception types reach the outer handler.
                            sendStream.Seek(0, SeekOrigin.End)
                        End Try
                        If (TypeOf (nodeObject) Is TreeNodeData) Then

                            nodeInfo = CType(nodeObject, TreeNodeData)
                            ' This overload creates the item without text; Text is copied from the
                            ' record a few lines later.
                            node = CreateTreeItem(False)
                            node.BackColor = nodeInfo.BackColor
                            node.Checked = nodeInfo.Checked
                            node.ForeColor = nodeInfo.ForeColor
                            node.Tag = nodeInfo.Tag
                            node.Text = nodeInfo.Text
                            AddPics(node, nodeInfo.ImageNormal, nodeInfo.ImageSelected)

                            ' Assign TreeNode Value and Flags
                            Dim nodeData As New SalTreeNode()
                            nodeData.Value = nodeInfo.Value
                            nodeData.ItemFlags = nodeInfo.ItemFlags

                            ' Add a SalTreeNode for each node to the NodeExtensions
                            m_NodeExtension.Add(node, nodeData)

                            ' A level equal to the list's length is the first node at a new depth
                            ' and is appended. A level below that replaces the earlier node at
                            ' that depth. A level that skips a depth throws, which is caught below
                            ' and returns -1.
                            If nodeInfo.Level = parentCollection.Count Then
                                parentCollection.Add(node)
                            Else
                                parentCollection(nodeInfo.Level) = node
                            End If

                            ' In pre-order, the last node seen at Level - 1 is this node's parent.
                            If nodeInfo.Level > 0 Then
                                parentCollection.Item(nodeInfo.Level - 1).Items.Add(node)
                            Else
                                Items.Add(node)
                            End If

                            If nodeInfo.IsExpanded Then
                                nodesToExpand.Add(node)
                            End If

                            If nodeInfo.IsSelected Then
                                nodeToSelect = node
                            End If

                            ' Each successfully read record starts a fresh buffer for the next
                            ' one.
                            sendStream = New MemoryStream()
                        End If
                    Else
                        ' Any other byte value is only added to the current buffer.
                        sendStream.WriteByte(onebyte)
                    End If
                Next

                For Each node In nodesToExpand
                    node.Expand()
                Next
                If Not nodeToSelect Is Nothing Then
                    ' Select saved node
                    SelectedNode = nodeToSelect
                End If
                ' CLng(False) is 0, so success returns 0, while the initial -1 remains on failure.
                result = CLng(False)

            Catch ex As Exception
                SalTrace.WriteLine("SalTreeView", "LoadOutline", ex.Message, TraceLevel.Error)

            End Try
            Return result

        End Function

        ''' <summary>
        ''' Sets state of one or more flags for the specified item
        ''' </summary>
        Public Function SetFlags(ByVal hItem As TreeNode, ByVal nItemFlags As Long, ByVal bSet As Boolean) As Boolean

            ' A Nothing item counts as success with nothing changed, unlike SetItemFlags, which
            ' returns False.
            If IsNothing(hItem) Then

                ' Nothing to set
                Return True

            End If

            ' A node missing from the map first gets an entry holding nodeExt as declared. The
            ' updated value is stored back under hItem after the flags change.
            Dim nodeExt As SalTreeNode = Nothing

            If Not m_NodeExtension.ContainsKey(hItem) Then
                ' Should not happen but just to be safe?
                m_NodeExtension.Add(hItem, nodeExt)
            Else
                nodeExt = m_NodeExtension(hItem)
            End If

            ' Setting ORs bits in, and clearing ANDs with the complement. For example, flags 5
            ' with nItemFlags 4 becomes 5 when setting and 1 when clearing.
            If bSet = True Then
                ' Set flags
                nodeExt.ItemFlags = nodeExt.ItemFlags Or nItemFlags
            Else
                ' Unset flags
                nodeExt.ItemFlags = nodeExt.ItemFlags And Not nItemFlags
            End If

            m_NodeExtension.Item(hItem) = nodeExt

            ' Only setting a flag has visual side effects; clearing one changes the stored bits
            ' and nothing else.
            If bSet Then

                ' Add check to see if We need to expand the Item
                If (nItemFlags And ITEM_CanExpand) <> 0 Then
                    ' ExpandAll on the item expands its whole subtree, not just one level.
                    hItem.ExpandAll()
                End If

                ' Add check to see if We need to collapse the Item
                If (nItemFlags And ITEM_CanCollapse) <> 0 Then
                    ' If one call sets both the expand and collapse bits, the expand runs first,
                    ' so the item ends up collapsed.
                    hItem.Collapse()
                End If

                ' Add check to see if We need to select the Item
                If (nItemFlags And ITEM_IsSelected) <> 0 Then
                    ' Setting the selected bit also moves the control's selection to this item.
                    SelectedNode = hItem
                End If

            End If

            Return True

        End Function


        Public Function SetIndent(ByVal nIndent As Long) As Boolean
            ' For example, nIndent 4 with an average width of 7 gives an Indent of 28. The product
            ' is converted with CInt.
            Indent = CInt(nIndent * m_AverageFontWidth)
            Return True
        End Function

        Public Function SetItemColor2(ByVal hItem As TreeNode, ByVal ncolor As Long) As Boolean
            ' Delegates to the Shared SetItemColor, so both names behave identically.
            Return SetItemColor(hItem, ncolor)
        End Function

        ''' <summary>
        ''' Shared so that it can be called without a tree instance. It converts the numeric colour
        ''' through SalColorToDotNetColor and returns False only for a Nothing item.
        ''' </summary>
        Public Shared Function SetItemColor(ByVal hItem As TreeNode, ByVal ncolor As Long) As Boolean
            If IsNothing(hItem) Then
                Return False
            End If
            Dim col As System.Drawing.Color
            col = SalWindows.SalColorToDotNetColor(ncolor, 0)
            hItem.ForeColor = col
            Return True
        End Function


        ''' <summary>
        ''' Replaces the stored flags and value outright rather than combining bits, and sets the
        ''' caption. Unlike SetFlags, it never expands, collapses or selects. Returns the item's
        ''' handle as a 64-bit number, or 0 for a Nothing item.
        ''' </summary>
        Public Function SetItemData(ByVal hItem As TreeNode, ByVal sText As String, ByVal nValue As Long, ByVal nItemFlags As Long) As Long

            If IsNothing(hItem) Then

                Return 0

            End If

            Dim nodeExt As SalTreeNode = Nothing

            ' A node missing from the map first gets an entry so that the write-back below has a
            ' key.
            If Not m_NodeExtension.ContainsKey(hItem) Then
                m_NodeExtension.Add(hItem, nodeExt)
            Else
                nodeExt = m_NodeExtension.Item(hItem)
            End If

            ' Add TreeNode data
            nodeExt.ItemFlags = nItemFlags
            nodeExt.Value = nValue

            ' Set caption of the tree node
            hItem.Text = sText

            ' Stores the updated data back under the node so later lookups see the new flags and
            ' value.
            m_NodeExtension(hItem) = nodeExt

            Return hItem.Handle.ToInt64

        End Function

        ''' <summary>
        ''' Same flag logic and side effects as SetFlags, but a Nothing item returns False here
        ''' instead of True.
        ''' </summary>
        Public Function SetItemFlags(ByVal hItem As TreeNode, ByVal nItemFlags As Long, ByVal bState As Boolean) As Boolean

            If IsNothing(hItem) Then
                Return False
            End If

            ' Get node extension if it exists.
            Dim nodeExt As SalTreeNode = Nothing
            If Not m_NodeExtension.ContainsKey(hItem) Then
                ' Should not happen but just to be safe?
                m_NodeExtension.Add(hItem, nodeExt)
            Else
                nodeExt = m_NodeExtension.Item(hItem)
            End If

            ' Set / remove flags from node
            If bState = True Then
                ' The new bits are ORed onto the existing flags; the else branch clears only the
                ' bits given in nItemFlags.
                nodeExt.ItemFlags = nodeExt.ItemFlags Or nItemFlags
            Else
                nodeExt.ItemFlags = nodeExt.ItemFlags And Not nItemFlags
            End If
            m_NodeExtension.Item(hItem) = nodeExt

            ' The expand, collapse and select side effects happen only when flags are being set.
            If bState = True Then

                ' Add check to see if We need to expand the Item
                If (ITEM_CanExpand And nItemFlags) <> 0 Then
                    hItem.ExpandAll()
                End If

                ' Add check to see if We need to collapse the Item
                If (ITEM_CanCollapse And nItemFlags) <> 0 Then
                    hItem.Collapse()
                End If

                ' Add check to see if We need to select the Item
                If (ITEM_IsSelected And nItemFlags) <> 0 Then
                    SelectedNode = hItem
                End If

            End If

            Return True

        End Function

        ''' <summary>
        ''' The font object is cast to Font, so any other object type throws InvalidCastException to
        ''' the caller.
        ''' </summary>
        Public Function SetItemFont(ByVal hItem As TreeNode, ByVal nFont As Object) As Boolean

            If IsNothing(hItem) Then
                Return False
            End If
            hItem.NodeFont = CType(nFont, Font)

            Return True
        End Function


        ''' <summary>
        ''' Shared, so that the drop-down tree's shared SetItemFont sets its nodes' fonts here too.
        ''' </summary>
        Public Shared Function SetItemFont(ByVal hItem As TreeNode, ByVal nFont As Long) As Boolean

            ' A Nothing item returns False before any font is built.
            If IsNothing(hItem) Then
                Return False
            End If

            ' Each constant replaces the node's whole style with a single style, so setting bold
            ' and then italic leaves italic only. FONT_EnhDefault and FONT_EnhNormal both give
            ' Regular. Any other value leaves the Select without a Return, so the function yields
            ' False.
            Select Case nFont
                Case SalWindows.FONT_EnhBold
                    hItem.NodeFont = StyledFont(hItem.NodeFont, System.Drawing.FontStyle.Bold)
                    Return True
                Case SalWindows.FONT_EnhDefault
                    hItem.NodeFont = StyledFont(hItem.NodeFont, System.Drawing.FontStyle.Regular)
                    Return True
                Case SalWindows.FONT_EnhItalic
                    hItem.NodeFont = StyledFont(hItem.NodeFont, System.Drawing.FontStyle.Italic)
                    Return True
                Case SalWindows.FONT_EnhNormal
                    hItem.NodeFont = StyledFont(hItem.NodeFont, System.Drawing.FontStyle.Regular)
                    Return True
                Case SalWindows.FONT_EnhStrikeOut
                    hItem.NodeFont = StyledFont(hItem.NodeFont, System.Drawing.FontStyle.Strikeout)
                    Return True
                Case SalWindows.FONT_EnhUnderline
                    hItem.NodeFont = StyledFont(hItem.NodeFont, System.Drawing.FontStyle.Underline)
                    Return True
            End Select

        End Function

        ''' <summary>
        ''' A node with no font of its own is based on the system default font, and the new font
        ''' keeps the base font's family and size.
        ''' </summary>
        Private Shared Function StyledFont(ByVal baseFont As Font, ByVal style As System.Drawing.FontStyle) As Font
            Return New Font(If(baseFont, System.Drawing.SystemFonts.DefaultFont), style)
        End Function

        ''' <summary>
        ''' Returns False only for a Nothing item; otherwise the pictures are handed to AddPics.
        ''' </summary>
        Public Function SetItemPicture(ByVal hItem As TreeNode, ByVal hPicNormal As Object, ByVal hPicSelect As Object) As Boolean
            If IsNothing(hItem) Then
                Return False
            End If

            AddPics(hItem, hPicNormal, hPicSelect)
            Return True
        End Function

        ''' <summary>
        ''' Returns 1 when FindNode's result is accepted by SetItemPicture, 0 when SetItemPicture
        ''' returns False (for a Nothing node), and -1 when an exception is traced as a warning.
        ''' </summary>
        Public Function SetPicture(ByVal nIndex As Long, ByVal hPicNormal As Object, ByVal hPicSelect As Object) As Long
            Try
                Dim hitem As TreeNode = FindNode(nIndex)

                If SetItemPicture(hitem, hPicNormal, hPicSelect) = True Then
                    Return 1
                Else
                    Return 0
                End If

            Catch ex As Exception
                SalTrace.WriteLine("SalTreeView", "SetPicture", ex.Message, TraceLevel.Warning)
                Return -1
            End Try

        End Function

        ''' <summary>
        ''' Changes the displayed text of an item
        ''' </summary>
        Public Function SetItemText2(ByVal hItem As TreeNode, ByVal sText As String) As Boolean
            ' Identical in behaviour to SetItemText with a node argument.
            If IsNothing(hItem) Then
                Return False
            End If

            hItem.Text = sText
            Return True
        End Function

        Public Function SetItemText(ByVal hItem As TreeNode, ByVal sText As String) As Boolean
            If IsNothing(hItem) Then
                Return False
            End If
            hItem.Text = sText
            Return True
        End Function
        ''' <summary>
        ''' Looks the item up by number in m_items and returns False when the number is not
        ''' registered there.
        ''' </summary>
        Public Function SetItemText(ByVal itemNumber As Long, ByVal sText As String) As Boolean

            Dim item As SalTreeItem = Nothing
            If Not m_items.TryGetValue(itemNumber, item) Then
                Return False
            End If
            item.Text = sText
            Return True
        End Function

        ''' <summary>
        ''' Gets the value of an item
        ''' </summary>
        Public Function GetItemValue(ByVal hItem As TreeNode) As Long

            ' Returns 0 for a Nothing item, for a node without an entry in m_NodeExtension (by
            ' falling off the end), and after any exception. A 0 result therefore cannot tell
            ' these cases apart from a stored value of 0.
            Try
                If IsNothing(hItem) Then
                    SalTrace.WriteLine("SalTreeView", "GetItemValue", "Null Treenode", TraceLevel.Warning)
                    Return 0
                Else
                    If m_NodeExtension.ContainsKey(hItem) Then

                        Dim nodeData As SalTreeNode = m_NodeExtension(hItem)

                        Return nodeData.Value
                    End If
                End If
            Catch ex As Exception
                SalTrace.WriteLine("SalTreeView", "GetItemValue", ex.Message, TraceLevel.Error)
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Sets the value of an item
        ''' </summary>
        Public Function SetItemValue(ByVal hItem As TreeNode, ByVal nValue As Long) As Boolean

            ' Returns False only for a Nothing item.
            If IsNothing(hItem) Then
                Return False
            End If

            ' Unlike SetFlags and SetItemData, this never creates a missing entry, yet it still
            ' returns True when nothing was stored.
            If (m_NodeExtension.ContainsKey(hItem)) Then
                Dim nodeData As SalTreeNode = m_NodeExtension(hItem)
                nodeData.Value = nValue
                m_NodeExtension(hItem) = nodeData
            End If

            Return True
        End Function

        ''' <summary>
        ''' Shows the outline of a tree e.g. show the first level, second level etc...
        ''' </summary>
        Public Function ShowOutline(ByVal nLevel As Long) As Boolean
            ' 32767 expands everything, and a negative level collapses everything. Otherwise the
            ' tree is collapsed and re-expanded so that nodes up to nLevel are visible. For
            ' example, nLevel 2 expands the roots and their children, showing levels 0 to 2, while
            ' nLevel 0 leaves everything collapsed.
            Dim firstLevelNode As TreeNode
            Dim bResult As Boolean = False

            Try
                Select Case nLevel
                    Case 32767 ' Expand everything...
                        ExpandAll()

                    Case Is < 0

                        ' In the old Sail TreeView List control (See Forge) it was selected
                        ' that for the negative values the first level of the control will
                        ' be disbaled, though in the .NET version no such thing happens
                        ' as the first level nodes cannot be collapsed.
                        ' What might be done in here is to give expected behaviour for the nLevel
                        ' if nLevel is negative collapse all nodes...

                        SalTrace.WriteLine("SalTreeView", "ShowOutline", ".NET TreeView control cannot hide first level nodes.", TraceLevel.Warning)

                        CollapseAll()

                    Case Else

                        ' First collapse all nodes in the Tree
                        CollapseAll()

                        ' Loop through all first Level nodes
                        firstLevelNode = CType(Items(0), TreeNode)

                        ' Walks the root siblings through NextNode. Since roots are at level 0,
                        ' the Level test ends the loop at once only when nLevel is 0.
                        Do Until firstLevelNode Is Nothing OrElse firstLevelNode.Level >= nLevel

                            ' Open nodes at first level
                            ExpandNodes(firstLevelNode, nLevel)
                            firstLevelNode = firstLevelNode.NextNode

                        Loop
                End Select

                ' bResult becomes True only when no exception was raised in the chosen branch.
                bResult = True

            Catch ex As Exception
                SalTrace.WriteLine("SalTreeView", "ShowOutline", ex.Message, TraceLevel.Error)
            End Try

            Return bResult

        End Function

        ''' <summary>
        ''' Expands curNode and recurses only while the next level is still below nLevel, and skips
        ''' nodes that have no children. Errors are traced per call, so one failing branch does not
        ''' stop its siblings.
        ''' </summary>
        Private Sub ExpandNodes(ByRef curNode As TreeNode, ByVal nLevel As Long)
            Dim subNode As TreeNode
            Try

                If Not curNode Is Nothing AndAlso curNode.Level < nLevel AndAlso curNode.Items.Count > 0 Then
                    curNode.Expand()
                    If curNode.Level + 1 < nLevel Then
                        For Each subNode In curNode.Items
                            ExpandNodes(subNode, nLevel)
                        Next
                    End If
                End If
            Catch ex As Exception
                SalTrace.WriteLine("SalTreeView", "ExpandNodes", ex.Message, TraceLevel.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Flattens the tree into masterNodeCollection in pre-order, starting at the roots when
        ''' parentNode is Nothing. Each node is appended with no key, before or after position.
        ''' </summary>
        Private Sub AddChildNodesToList(ByVal parentNode As TreeNode, ByVal masterNodeCollection As Collection)

            Dim curNode As TreeNode

            If parentNode Is Nothing Then
                For Each curNode In Items
                    masterNodeCollection.Add(curNode, vbNullString, vbNullString, vbNullString)
                    ' GetNodeCount(False) counts only direct children, so recursion happens only
                    ' for nodes that have children.
                    If curNode.GetNodeCount(False) > 0 Then
                        AddChildNodesToList(curNode, masterNodeCollection)
                    End If
                Next
            Else
                For Each curNode In parentNode.Items
                    masterNodeCollection.Add(curNode, vbNullString, vbNullString, vbNullString)
                    If curNode.GetNodeCount(False) > 0 Then
                        AddChildNodesToList(curNode, masterNodeCollection)
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Returns True when any ancestor of aNode is collapsed, and False for a root node. For
        ''' example, with A expanded containing B collapsed containing C, C is on a collapsed
        ''' branch.
        ''' </summary>
        Private Function IsNodeOnCollapsedBranch(ByVal aNode As TreeNode) As Boolean
            If aNode.Parent Is Nothing Then
                Return False
            Else
                Return IsNodeParentCollapsed(CType(aNode.Parent, TreeNode))
            End If
        End Function


        ''' <summary>
        ''' Checks the given node first and then walks upward through its ancestors. The first
        ''' collapsed one gives True, and reaching the root while every node is expanded gives
        ''' False.
        ''' </summary>
        Private Function IsNodeParentCollapsed(ByVal aNode As TreeNode) As Boolean

            If Not aNode.IsExpanded Then
                Return True
            Else
                If Not aNode.Parent Is Nothing Then

                    Return IsNodeParentCollapsed(CType(aNode.Parent, TreeNode))
                Else
                    Return False
                End If
            End If

        End Function


    End Class

End Namespace
