' Wraps a tree view so that callers address items by numeric node numbers instead of object
' references. Each number is looked up in the m_items map, and an unknown number is answered with
' 0, -1, an empty string or False. Insertion, deletion, moving, promotion and demotion change the
' visual Nodes collections and the map together, and DragDropItem chains DeleteItem on one tree
' with InsertItem on another. Pictures are appended to the shared ImageList, and items keep only
' indices into it. Drag-and-drop callbacks and tree notifications are turned into SAM_ messages
' through SalWindows. Incoming messages pass through FireNativeEvent to the public events and
' then, unless marked processed, through FireClassEvent to overridable hooks.
Imports System.ComponentModel
Imports System.Drawing

Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.Wpf.Emulation.Types
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
    Public Class SalTreeControl
        Inherits SalTreeView
        Implements ISalDragDrop, IMessageable

#Region "Private members"
        ''' <summary>
        ''' Index into ImageList of the default picture for new items, or -1 for none. The
        ''' NormalImage setter sets it, and CreateTreeItem, InitializeTreeItem and the title
        ''' overload of InsertItem copy it onto items.
        ''' </summary>
        Protected m_NormalImageIndex As Int32 = -1
        ''' <summary>
        ''' Same as m_NormalImageIndex, but for the picture shown while an item is selected; -1
        ''' means no default has been set.
        ''' </summary>
        Protected m_SelectedImageIndex As Int32 = -1

#Region "Drag and drop"
        ''' <summary>
        ''' Cursor OnGiveFeedback shows while the current effect allows copy or move. When it is
        ''' Nothing, the default drag cursors are used instead.
        ''' </summary>
        Protected m_DragCursor As System.Windows.Input.Cursor
        ''' <summary>
        ''' Cursor OnGiveFeedback shows when dropping is not allowed or drag and drop is disabled.
        ''' When it is Nothing, the default drag cursors are used instead.
        ''' </summary>
        Protected m_NoDragCursor As System.Windows.Input.Cursor

        ''' <summary>
        ''' Node under the pointer, taken from DropNode on drag enter, over and drop. GetDropItem
        ''' reports its number so message handlers can tell where the drop is aimed.
        ''' </summary>
        Protected m_DropItem As SalTreeItem
        ''' <summary>
        ''' Position of a left-button press that qualifies for an automatic drag, or InvalidPoint
        ''' when the press does not qualify. OnPreviewMouseMove measures the drag distance from
        ''' here.
        ''' </summary>
        Private m_startPoint As System.Windows.Point
        ''' <summary>
        ''' True only while DragDropStart runs from OnPreviewMouseMove, so mouse moves seen during
        ''' that call do not start a second drag.
        ''' </summary>
        Private m_isDragging As Boolean = False
        ''' <summary>
        ''' Maps an image path to the ImageList index it was loaded into. SetItemImage uses it so
        ''' that repeated calls with the same path reuse one entry instead of loading the file
        ''' again.
        ''' </summary>
        Private ReadOnly m_imageIndices As New Dictionary(Of String, Integer)
#End Region
#End Region

#Region "Public properties"
        ''' <summary>
        ''' Hot tracking starts off, and the control accepts drops so that the drag handlers below
        ''' are reached.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            TrackSelect = False
            AllowDrop = True
        End Sub

        ''' <summary>
        ''' Exposes the base HotTracking flag under this name; reads and writes go straight through.
        ''' </summary>
        Public Property TrackSelect() As Boolean
            Get
                Return MyBase.HotTracking
            End Get

            Set(ByVal Value As Boolean)
                MyBase.HotTracking = Value
            End Set
        End Property

        ''' <summary>
        ''' Exposes the base CheckBoxes flag under this name. Per-item checkbox visibility is set
        ''' separately through SetItemShowCheckbox.
        ''' </summary>
        Public Property HasCheckBox() As Boolean
            Get
                Return MyBase.CheckBoxes
            End Get
            Set(ByVal Value As Boolean)
                MyBase.CheckBoxes = Value
            End Set
        End Property

        ''' <summary>
        ''' Each assignment appends the picture to ImageList and points m_NormalImageIndex at the
        ''' new last entry, so earlier pictures stay in the list. For example, with three images
        ''' already loaded, the new one gets index 3. The list is created on first use.
        ''' </summary>
        <TypeConverter(GetType(Elmerio.TD.Runtime.Wpf.Emulation.ImageConverter))> _
        Public Property NormalImage() As Image
            Get
                If m_NormalImageIndex = -1 Then
                    Return Nothing
                Else
                    Return CType(Me.ImageList.Item(m_NormalImageIndex), Image)
                End If
            End Get
            Set(ByVal Value As Image)
                If ImageList Is Nothing Then InitializeImageList()
                ImageList.Add(Value)
                m_NormalImageIndex = Me.ImageList.Count - 1
            End Set
        End Property

        ''' <summary>
        ''' Works like NormalImage, but records the appended index in m_SelectedImageIndex.
        ''' Assigning again adds another entry rather than replacing the old one.
        ''' </summary>
        <TypeConverter(GetType(Elmerio.TD.Runtime.Wpf.Emulation.ImageConverter))> _
        Public Property SelectedImage() As Image
            Get
                If m_SelectedImageIndex = -1 Then
                    Return Nothing
                Else
                    Return CType(Me.ImageList.Item(m_SelectedImageIndex), Image)
                End If
            End Get
            Set(ByVal Value As Image)
                If ImageList Is Nothing Then InitializeImageList()
                ImageList.Add(Value)
                m_SelectedImageIndex = Me.ImageList.Count - 1
            End Set
        End Property

        ''' <summary>
        ''' Besides the control's own text, the setter renames the first top-level item when there
        ''' is one, so a single root shown by the tree carries the same caption.
        ''' </summary>
        Public Overrides Property [Text]() As [String]
            Get
                Return MyBase.Text
            End Get
            Set(ByVal Value As [String])
                MyBase.Text = Value
                If Me.Items.Count <> 0 Then
                    CType(Me.Items(0), SalTreeItem).Text = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' The getter returns the label being validated while OnAfterLabelEdit has stored it in
        ''' m_editValue, so SAM_Validate handlers see the new text before it is committed. The
        ''' setter selects the first item in m_items whose text equals the value. A value that
        ''' matches no item leaves the selection as it is.
        ''' </summary>
        Public Property Value() As [String]

            Get
                ' when in edit mode, the value is in m_editValue
                ' otherwise, in SelectedNode.Text
                Return If(m_editValue IsNot Nothing, m_editValue, SelectedNode.Text)
            End Get

            Set(ByVal Value As [String])
                ' Items are visited in the map's enumeration order, so when several items share a
                ' text, the one selected is the first met in that order, not necessarily the first
                ' on screen.
                For Each item As SalTreeItem In m_items.Values
                    If item.Text = Value Then
                        SelectedNode = item
                        Exit For
                    End If
                Next
            End Set
        End Property
#End Region

        ''' <summary>
        ''' With resetAll, both the visual items and the number map are emptied. Otherwise only
        ''' dynamic items go: dynamic top-level items are dropped from the map and the tree, and the
        ''' rest are asked to prune their own dynamic children. Returns True once either branch
        ''' completes.
        ''' </summary>
        Public Function Reset(ByVal resetAll As Boolean) As Boolean

            If resetAll Then
                Me.Items.Clear()
                m_items.Clear()
            Else
                ' The loop walks backwards so that removing a node does not shift the ones not yet
                ' visited. With nodes 0 to 2, removing node 2 leaves nodes 0 and 1 at their
                ' indices for the next passes.
                For index As Integer = Me.Nodes.Count - 1 To 0 Step -1
                    Dim item As SalTreeItem = CType(Me.Nodes(index), SalTreeItem)
                    If item.IsDynamic Then
                        m_items.Remove(item.NodeNumber)
                        Me.Nodes.Remove(item)
                    Else
                        item.RemoveDynamicNodes()
                    End If
                Next index
            End If

            Return True
        End Function

        ''' <summary>
        ''' Converts the bytes with SalPicture.BinaryToImage, appends the result to ImageList, and
        ''' gives the currently selected item that picture for both its normal and selected states.
        ''' Any exception thrown inside the Try, including one from the conversion, is reported as
        ''' False.
        ''' </summary>
        Public Function PicSetBinary(ByRef BinaryArray As Byte(), ByVal intFormat As Int64) As Boolean
            '** This is the item in container this Control
            Dim item As SalTreeItem = CType(Me.SelectedItem, SalTreeItem)

            If ImageList Is Nothing Then InitializeImageList()

            Try

                ' The new picture becomes the last entry, so Count - 1 right after the Add is its
                ' index.
                ImageList.Add(SalPicture.BinaryToImage(BinaryArray, intFormat, False))
                '** Set the ImageIndex for this TreeItem
                item.ImageIndex = ImageList.Count - 1
                item.SelectedImageIndex = ImageList.Count - 1


                Return True

            Catch exc As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Loads a picture named by strPicture and attaches it to the selected item. Format 1 reads
        ''' it as a bitmap. Format 2 reads it as an icon and falls back to a bitmap. Format 3 and
        ''' any other value leave img as Nothing, so the method returns False without touching the
        ''' item.
        ''' </summary>
        Public Function PicSetString(ByVal intFormat As Int64, ByVal strPicture As [String]) As Boolean
            '** This is the item in container this Control

            Dim iconPic As Icon = Nothing
            Dim item As SalTreeItem = CType(Me.SelectedItem, SalTreeItem)

            Dim img As Image = Nothing

            If ImageList Is Nothing Then InitializeImageList()

            Try

                ' Exceptions from format 1 reach the outer Catch and are traced. Format 2 handles
                ' its own exceptions, so for it a failed load shows up only as img being Nothing.
                Select Case intFormat
                    Case 1
                        Dim Bitmap As Bitmap
                        Bitmap = New Bitmap(strPicture)
                        img = Bitmap

                    Case 2
                        Dim bitG As Bitmap = Nothing
                        Try
                            ' ToBitmap produces a separate bitmap, so the icon itself can be
                            ' disposed in Finally while bitG remains usable.
                            iconPic = New Icon(strPicture)
                            bitG = iconPic.ToBitmap()
                        Catch ex As Exception
                            iconPic = Nothing
                            bitG = Nothing
                            'Maybe the picture was an image
                            Try
                                ' If the file is not an icon, it is retried as an ordinary bitmap.
                                ' A failure here is swallowed, leaving bitG as Nothing.
                                bitG = New Bitmap(strPicture)
                            Catch exc1 As Exception
                            End Try
                        Finally
                            If iconPic IsNot Nothing Then
                                iconPic.Dispose()
                            End If
                        End Try
                        img = bitG

                    Case 3
                        'Don't know what to do here...

                End Select


            Catch exc As Exception
                SalTrace.WriteLine("SalPicture", "PicGetDescription", "Exception occurred: " + exc.Message, System.Diagnostics.TraceLevel.[Error])
                Return False
            End Try

            ' Reached when format 3 or an unknown format was asked for, or when both format 2
            ' loads failed. No image is added in that case.
            If img Is Nothing Then
                Return False
            End If

            ' The picture is appended only after a successful load, so failed calls do not grow
            ' ImageList.
            ImageList.Add(img)

            '** Set the ImageIndex for this TreeItem
            item.ImageIndex = ImageList.Count - 1
            item.SelectedImageIndex = ImageList.Count - 1

            Return True

        End Function

        ''' <summary>
        ''' Chooses a loader from the file's extension and attaches the result to the selected item
        ''' for both normal and selected states. Extensions outside the two lists leave img as
        ''' Nothing and return False. A file that exists but cannot be decoded fails in the second
        ''' Try, is traced and returns False.
        ''' </summary>
        Public Function PicSetFile(ByVal strFileName As [String]) As Boolean

            Dim item As SalTreeItem = CType(Me.SelectedItem, SalTreeItem)
            Dim img As Image = Nothing
            Dim Bitmap As Bitmap = Nothing
            Dim theIcon As Icon

            Dim strExtension As [String]

            If ImageList Is Nothing Then InitializeImageList()

            '** Get the extension from the FileInfo object
            Try

                Dim f As New System.IO.FileInfo(strFileName)
                strExtension = f.Extension

            Catch exc As System.IO.FileNotFoundException

                SalTrace.WriteLine("SalPicture", "PicSetFile", "File not found: " + strFileName, System.Diagnostics.TraceLevel.[Error])
                Return False
            End Try

            '** Use the extension we got above to extract the part of the picture we need

            Try

                ' Upper-casing the extension lets ".png" and ".PNG" reach the same case.
                Select Case strExtension.ToUpper()

                    Case ".BMP", ".GIF", ".JPG", ".DIB", ".TIF", ".PNG", ".WMF"
                        Bitmap = New Bitmap(strFileName)
                        img = Bitmap
                    Case ".ICO"
                        ' Icons are converted with ToBitmap so that ImageList receives a bitmap
                        ' like the other branch.
                        theIcon = New Icon(strFileName)
                        Bitmap = theIcon.ToBitmap()
                        img = Bitmap

                End Select

            Catch exc As Exception
                SalTrace.WriteLine("SalPicture", "PicSetFile", "Exception occurred: " + exc.Message, System.Diagnostics.TraceLevel.[Error])
                Return False
            End Try

            If img Is Nothing Then
                Return False
            End If

            ImageList.Add(img)
            '** Set the ImageIndex for this TreeItem
            item.ImageIndex = ImageList.Count - 1
            item.SelectedImageIndex = ImageList.Count - 1

            Return True

        End Function

        ''' <summary>
        ''' Returns False only when the number is unknown. A known item is collapsed even if it is
        ''' already collapsed or has no children.
        ''' </summary>
        Public Function CollapseItem(ByVal itemNumber As Int64) As Boolean
            Dim item As SalTreeItem

            If m_items.TryGetValue(itemNumber, item) = False Then
                Return False
            End If

            item.Collapse()

            Return True
        End Function

        ''' <summary>
        ''' Detaches the item from its parent's Nodes, or from the top level, and drops its own
        ''' entry from m_items. The removed item is returned so that DragDropItem can insert it
        ''' elsewhere. A top-level item not found in Nodes returns Nothing and leaves the map
        ''' untouched.
        ''' </summary>
        Public Function DeleteItem(ByVal itemNumber As Int64) As SalTreeItem
            Dim item As SalTreeItem

            If m_items.TryGetValue(itemNumber, item) = False Then
                Return Nothing
            End If

            Dim parentNode As Wpf.Emulation.TreeNode = item.ParentNode

            If parentNode Is Nothing Then
                ' Needs to remove from item in self.
                If Me.Nodes.Contains(item) Then
                    Me.Nodes.Remove(item)
                    m_items.Remove(itemNumber)
                    Return item
                Else
                    Return Nothing
                End If

            Else
                ' For a child item, the map entry and the tree position are removed together, so
                ' the number stops resolving as soon as the item leaves the tree.
                m_items.Remove(itemNumber)
                parentNode.Nodes.Remove(item)
                Return item
            End If

        End Function

        ''' <summary>
        ''' Only starts label editing. The edited text is checked later in OnAfterLabelEdit through
        ''' SAM_Validate.
        ''' </summary>
        Public Function EditItem(ByVal itemNumber As Int64) As Boolean

            Dim item As SalTreeItem = Nothing

            If m_items.TryGetValue(itemNumber, item) = False Then
                Return False
            End If

            item.BeginEdit()

            Return True

        End Function

        ''' <summary>
        ''' True means the item actually changed from collapsed to expanded. An item that is already
        ''' expanded or has no children returns False without calling Expand.
        ''' </summary>
        Public Function ExpandItem(ByVal itemNumber As Int64) As Boolean
            Dim item As SalTreeItem

            If m_items.TryGetValue(itemNumber, item) = False Then
                Return False
            End If

            If Not (item.IsExpanded = False AndAlso item.HasItems) Then
                Return False
            End If

            item.Expand()

            Return True

        End Function

        ''' <summary>
        ''' Searches only the direct children of itemNumber, or the top-level nodes when itemNumber
        ''' is 0 and not in the map. Returns the first child whose text equals title, or 0. For
        ''' example, with children "A", "B", "B", a search for "B" returns the number of the first
        ''' "B". Deeper descendants are not searched.
        ''' </summary>
        Public Function FindItemByTitle(ByVal itemNumber As Int64, ByVal title As String) As Int64
            Dim item As SalTreeItem
            ' Zero is accepted even though it is not in the map; in that case item stays Nothing
            ' and the search falls back to the top level.
            If m_items.TryGetValue(itemNumber, item) = False AndAlso itemNumber <> 0 Then
                Return CType(0, Int64)
            End If

            Dim nodes As ICollection

            If item Is Nothing Then
                nodes = CType(Me.Nodes, ICollection)
            Else
                nodes = item.Nodes
            End If

            For Each node As SalTreeItem In nodes
                If node.Text = title Then
                    Return node.NodeNumber
                End If
            Next node

            Return CType(0, Int64)
        End Function

        ''' <summary>
        ''' Same scope rules as FindItemByTitle, but compares each direct child's ItemData with data
        ''' and returns the first match's number, or 0 when nothing matches.
        ''' </summary>
        Public Function FindItemByData(ByVal itemNumber As Int64, ByVal data As Int64) As Int64
            Dim item As SalTreeItem
            If m_items.TryGetValue(itemNumber, item) = False AndAlso itemNumber <> 0 Then
                Return CType(0, Int64)
            End If

            Dim nodes As ICollection
            If item Is Nothing Then
                nodes = CType(Me.Nodes, ICollection)
            Else
                nodes = item.Nodes
            End If

            For Each node As SalTreeItem In nodes
                If node.ItemData = data Then
                    Return CType(node.NodeNumber, Int64)
                End If
            Next node

            Return CType(0, Int64)
        End Function

        ''' <summary>
        ''' Returns the number of the first child of itemNumber, or 0. With m_showRoot set, 0
        ''' resolves to the single root node itself rather than to its first child. Without it, 0
        ''' means the first top-level node. A known number gives its first child, and an item
        ''' without children gives 0.
        ''' </summary>
        Public Function FirstItem(ByVal itemNumber As Int64) As Int64
            If itemNumber = 0 AndAlso m_showRoot Then
                If Me.Nodes.Count > 0 Then
                    Return CType(CType(Me.Nodes.Item(0), SalTreeItem).NodeNumber, Int64)
                Else
                    Return 0
                End If
            End If

            Dim item As SalTreeItem = Nothing

            If m_items.TryGetValue(itemNumber, item) = False Then
                If itemNumber = 0 Then
                    If Me.Nodes.Count = 0 Then
                        Return 0
                    End If
                    Return CType(CType(Me.Nodes.Item(0), SalTreeItem).NodeNumber, Int64)
                Else
                    Return 0
                End If
            End If

            Dim nodes As ICollection
            If item Is Nothing Then
                nodes = CType(Me.Nodes, ICollection)
            Else
                nodes = item.Nodes
            End If

            ' Zero is the "no item" answer used across these lookups, so an empty child list
            ' reports 0 rather than failing on nodes(0).
            If nodes.Count = 0 Then
                Return 0
            End If

            Return CType(CType(nodes(0), SalTreeItem).NodeNumber, Int64)

        End Function

        ''' <summary>
        ''' Meaningful after a drag has reached this control. It reports the node captured in the
        ''' last drag enter, over or drop, or 0 when the pointer was not over an item.
        ''' </summary>
        Public Function GetDropItem() As Int64

            If m_DropItem Is Nothing Then
                Return 0
            Else
                Return m_DropItem.NodeNumber
            End If

        End Function
        ''' <summary>
        ''' False covers both an unknown number and an unchecked item, so callers cannot tell the
        ''' two apart from the result alone.
        ''' </summary>
        Public Function GetItemChecked(ByVal itemNumber As Int64) As Boolean

            Dim item As SalTreeItem

            If m_items.TryGetValue(itemNumber, item) = False Then
                Return False
            End If

            Return item.Checked

        End Function

        ''' <summary>
        ''' Reports the per-item checkbox flag that SetItemShowCheckbox sets; unknown numbers give
        ''' False.
        ''' </summary>
        Public Function GetItemHasCheckbox(ByVal itemNumber As Int64) As Boolean

            Dim item As SalTreeItem

            If m_items.TryGetValue(itemNumber, item) = False Then
                Return False
            End If

            Return item.CheckBoxes

        End Function

        ''' <summary>
        ''' Top-level items and unknown numbers both give 0; otherwise the parent's node number is
        ''' returned. ItemParent below gives the same answers.
        ''' </summary>
        Public Function GetItemParent(ByVal itemNumber As Int64) As Int64

            Dim item As SalTreeItem
            If m_items.TryGetValue(itemNumber, item) = False Then
                Return 0
            End If

            If item.ParentNode Is Nothing Then
                Return 0
            End If

            Return CType(CType(item.ParentNode, SalTreeItem).NodeNumber, Int64)

        End Function

        ''' <summary>
        ''' An unknown number gives an empty string; otherwise the item's tooltip text is returned.
        ''' </summary>
        Public Function GetItemTooltip(ByVal itemNumber As Int64) As [String]

            Dim item As SalTreeItem

            If m_items.TryGetValue(itemNumber, item) = False Then
                Return [String].Empty
            End If

            Return item.ToolTipText

        End Function

        ''' <summary>
        ''' Unknown numbers give -1 here, unlike most lookups in this class, which use 0, so 0 stays
        ''' available as real item data.
        ''' </summary>
        Public Function GetItemData(ByVal itemNumber As Int64) As Int64

            Dim item As SalTreeItem

            If m_items.TryGetValue(itemNumber, item) = False Then
                Return -1
            End If

            Return CType(item.ItemData, Int64)

        End Function

        ''' <summary>
        ''' Delegates to ItemText, so 0 also returns the control's own text.
        ''' </summary>
        Public Function GetItemText(ByVal itemNumber As Int64) As [String]

            Return ItemText(itemNumber)

        End Function

        ''' <summary>
        ''' Reads SelectedNode, so 0 means nothing is selected.
        ''' </summary>
        Public Function GetSelectedItem() As Int64

            Dim item As SalTreeItem = CType(Me.SelectedNode, SalTreeItem)
            If item IsNot Nothing Then
                Return CType(item.NodeNumber, Int64)
            Else
                Return 0
            End If

        End Function
        ''' <summary>
        ''' Places an existing item and registers it under its node number. A parentIndex of 0 adds
        ''' it under the root when m_showRoot is set and a root exists, otherwise at the top level.
        ''' A known parent takes it at index when index is between 0 and Count - 1, and appends it
        ''' for any other index. An unknown parent puts it at the top level. For example, with three
        ''' children, index 1 makes it the second child, while index 3 or -1 appends it.
        ''' </summary>
        Public Function InsertItem(ByVal parentIndex As Int32, ByVal index As Int32, ByVal item As SalTreeItem) As Int64


            If parentIndex = 0 Then
                If m_showRoot AndAlso Me.Nodes.Count > 0 Then
                    ' Under a shown root, index is ignored and the item always goes after the
                    ' root's existing children.
                    CType(Me.Nodes.Item(0), SalTreeItem).Nodes.Add(item)
                Else
                    Me.Nodes.Add(item)
                End If
            ElseIf m_items.ContainsKey(parentIndex) Then
                Dim parentItem As SalTreeItem = m_items.Item(parentIndex)
                If index < 0 OrElse index >= parentItem.Nodes.Count Then
                    parentItem.Nodes.Add(item)
                Else
                    parentItem.Nodes.Insert(index, item)
                End If
            Else
                Me.Nodes.Add(item)
            End If

            ' An entry already held under this number is kept, so reinserting an item does not
            ' overwrite the map.
            If Not m_items.ContainsKey(item.NodeNumber) Then
                m_items(item.NodeNumber) = item
            End If

            Return CType(item.NodeNumber, Int64)
        End Function
        ''' <summary>
        ''' Builds a new item through CreateTreeItem, which also applies the default images, gives
        ''' it the title, and then follows the placement rules of the overload above. Returns the
        ''' new item's number.
        ''' </summary>
        Public Function InsertItem(ByVal parentIndex As Int32, ByVal index As Int32, ByVal title As [String]) As Int64

            ' Create the new TreeItem
            Dim item As SalTreeItem = CreateTreeItem(True)
            item.[Text] = title

            item.ImageIndex = m_NormalImageIndex
            item.SelectedImageIndex = m_SelectedImageIndex

            Return InsertItem(parentIndex, index, item)

        End Function
        ''' <summary>
        ''' Swaps an item with its previous sibling when up is True, or with its next sibling
        ''' otherwise. The sibling's index is taken before the item is removed. With [A, B, C],
        ''' moving C up finds B at 1, leaves [A, B], then inserts C at 1, giving [A, C, B]. Moving A
        ''' down finds B at 1, leaves [B, C], then gives [B, A, C].
        ''' </summary>
        Public Function MoveItem(ByVal index As Int32, ByVal up As Boolean) As Boolean
            If m_items.ContainsKey(index) Then
                Dim item As SalTreeItem = m_items.Item(index)
                Dim swap As SalTreeItem

                If up Then
                    swap = CType(item.PrevNode, SalTreeItem)
                Else
                    swap = CType(item.NextNode, SalTreeItem)
                End If

                ' No neighbour in the requested direction means the item is already first or last,
                ' and nothing moves.
                If swap Is Nothing Then
                    Return False
                End If

                ' A top-level item's parent is the tree itself, whose Nodes hold its siblings.
                Dim siblings As System.Windows.Controls.ItemCollection = If(TypeOf swap.Parent Is SalTreeItem, CType(swap.Parent, SalTreeItem).Nodes, Me.Nodes)
                Dim nodeIndex As Int32 = siblings.IndexOf(swap)
                siblings.Remove(item)
                siblings.Insert(nodeIndex, item)

                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Lifts an item one level, placing it right after its former parent. For example, A &gt; B
        ''' &gt; C becomes A &gt; [B, C]. Top-level items cannot move up. When m_showRoot is set and
        ''' the parent has no Parent, the item stays put so it cannot become a sibling of the root.
        ''' </summary>
        Public Function PromoteItem(ByVal index As Int32) As Boolean

            If m_items.ContainsKey(index) Then
                Dim item As SalTreeItem = m_items.Item(index)

                If Not (TypeOf (item.Parent) Is SalTreeItem) Then
                    Return False
                End If

                Dim parent As SalTreeItem = CType(item.Parent, SalTreeItem)

                If (parent.Parent Is Nothing) And m_showRoot Then
                    Return False
                End If

                ' When the parent is not itself a SalTreeItem, the parent sits at the top level,
                ' so the item lands in the tree's own Nodes right after it.
                If Not (TypeOf (parent.Parent) Is SalTreeItem) Then
                    Dim nodeIndex As Int32 = Me.Nodes.IndexOf(parent)

                    parent.Nodes.Remove(item)
                    ' The parent's index is read before the removal; since the item is removed
                    ' from the parent's children rather than from this list, the +1 still points
                    ' just after the parent.
                    Me.Nodes.Insert(nodeIndex + 1, item)
                Else
                    Dim grandpa As SalTreeItem = CType(parent.Parent, SalTreeItem)
                    Dim nodeIndex As Int32 = grandpa.Nodes.IndexOf(parent)
                    parent.Nodes.Remove(item)
                    grandpa.Nodes.Insert(nodeIndex + 1, item)
                End If

                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Makes the item the first child of its previous sibling and expands that sibling so the
        ''' moved item stays visible. [A, B] with B demoted becomes A &gt; [B, then A's earlier
        ''' children]. The first item among its siblings has no sibling to go under and returns
        ''' False.
        ''' </summary>
        Public Function DemoteItem(ByVal index As Int32) As Boolean

            If m_items.ContainsKey(index) Then

                Dim item As SalTreeItem = m_items.Item(index)
                Dim sibling As SalTreeItem = CType(item.PrevNode, SalTreeItem)

                If sibling Is Nothing Then
                    Return False
                End If

                If Not (TypeOf (item.Parent) Is SalTreeItem) Then

                    ' A top-level item is removed from the tree that owns it, found through
                    ' item.TreeView. When that is not available, False is returned before anything
                    ' moves.
                    Dim tree As SalTreeControl = CType(item.TreeView, SalTreeControl)

                    If tree Is Nothing Then
                        Return False
                    End If

                    tree.Nodes.Remove(item)
                    sibling.Nodes.Insert(0, item)
                    sibling.Expand()

                Else

                    Dim grandpa As SalTreeItem = CType(item.Parent, SalTreeItem)

                    grandpa.Nodes.Remove(item)
                    sibling.Nodes.Insert(0, item)
                    sibling.Expand()
                End If



                Return True

            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Counts direct children only. Zero, when it is not in the map, counts the top-level
        ''' nodes; any other unknown number gives 0.
        ''' </summary>
        Public Function ItemCount(ByVal itemNumber As Int64) As Int64

            Dim parent As SalTreeItem
            If m_items.TryGetValue(itemNumber, parent) = False Then

                If itemNumber = 0 Then
                    Return Me.Nodes.Count
                Else
                    Return CType(0, Int64)
                End If
            End If

            If parent Is Nothing Then
                Return Me.Nodes.Count
            End If

            Return parent.Nodes.Count

        End Function

        ''' <summary>
        ''' Hit-tests the point, taken in this control's coordinates, and climbs the visual tree
        ''' from the element hit until a SalTreeItem is found. Returns that item's number as Int32,
        ''' or -1 when the point is not over an item, which differs from the 0 used elsewhere.
        ''' </summary>
        Public Function ItemFromPoint(ByVal x_coord As Int32, ByVal y_coord As Int32) As [Int32]

            Dim hitPoint As System.Windows.Point = New System.Windows.Point(x_coord, y_coord)
            Dim parent As System.Windows.DependencyObject = CType(Me.InputHitTest(hitPoint), System.Windows.DependencyObject)

            ' Checking for Nothing in the condition stops the climb at the top of the visual tree
            ' when no item encloses the point.
            While parent IsNot Nothing And Not TypeOf parent Is SalTreeItem
                parent = System.Windows.Media.VisualTreeHelper.GetParent(parent)
            End While

            If parent IsNot Nothing Then
                Dim item As SalTreeItem = CType(parent, SalTreeItem)

                Return CInt(item.NodeNumber)
            End If

            Return -1

        End Function
        ''' <summary>
        ''' Zero stands for the top level and counts as expanded; other unknown numbers give False.
        ''' </summary>
        Public Function ItemIsExpanded(ByVal itemNumber As Int64) As Boolean

            Dim item As SalTreeItem

            If m_items.TryGetValue(itemNumber, item) = False Then

                Return itemNumber = 0

            End If

            Return item.IsExpanded

        End Function

        Public Function ItemParent(ByVal itemNumber As Int64) As Int64

            Dim item As SalTreeItem
            If m_items.TryGetValue(itemNumber, item) = False Then
                Return CType(0, Int64)
            End If

            If item.ParentNode Is Nothing Then
                Return CType(0, Int64)
            End If

            Return CType(CType(item.ParentNode, SalTreeItem).NodeNumber, Int64)

        End Function

        ''' <summary>
        ''' Unknown numbers give False; otherwise the item's IsSelected state is returned.
        ''' </summary>
        Public Function ItemIsSelected(ByVal itemNumber As Int64) As Boolean

            Dim item As SalTreeItem

            If m_items.TryGetValue(itemNumber, item) = False Then
                Return False
            End If

            Return item.IsSelected

        End Function

        ''' <summary>
        ''' Zero returns the control's own text, matching the Text property that also renames the
        ''' first item; other unknown numbers give an empty string.
        ''' </summary>
        Public Function ItemText(ByVal itemNumber As Int64) As [String]

            Dim item As SalTreeItem

            If m_items.TryGetValue(itemNumber, item) = False Then
                If itemNumber = 0 Then
                    Return Me.Text
                End If
                Return [String].Empty
            End If

            Return item.Text

        End Function

        ''' <summary>
        ''' Returns the following sibling's number, or 0 for the last child or an unknown number.
        ''' Only siblings are walked, not descendants.
        ''' </summary>
        Public Function NextItem(ByVal itemNumber As Int64) As Int64
            Dim item As SalTreeItem
            If m_items.TryGetValue(itemNumber, item) = False Then
                Return CType(0, Int64)
            End If

            Dim nextNode As SalTreeItem = CType(item.NextNode, SalTreeItem)

            If nextNode Is Nothing Then
                Return CType(0, Int64)
            End If

            Return nextNode.NodeNumber
        End Function

        ''' <summary>
        ''' Mirror of NextItem using the preceding sibling; the first child gives 0.
        ''' </summary>
        Public Function PrevItem(ByVal itemNumber As Int64) As Int64
            Dim item As SalTreeItem
            If m_items.TryGetValue(itemNumber, item) = False Then
                Return CType(0, Int64)
            End If

            Dim prevNode As SalTreeItem = CType(item.PrevNode, SalTreeItem)

            If prevNode Is Nothing Then
                Return CType(0, Int64)
            End If

            Return prevNode.NodeNumber
        End Function
        ''' <summary>
        ''' Fails when the item shows no checkbox, so a check state cannot be set on an item whose
        ''' box is hidden.
        ''' </summary>
        Public Function SetItemChecked(ByVal itemNumber As Int64, ByVal [checked] As Boolean) As Boolean

            Dim item As SalTreeItem
            If m_items.TryGetValue(itemNumber, item) AndAlso item.CheckBoxes Then
                item.Checked = [checked]
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Turns the checkbox of a single item on or off; this must be on before SetItemChecked
        ''' succeeds.
        ''' </summary>
        Public Function SetItemShowCheckbox(ByVal itemNumber As Int64, ByVal [checked] As Boolean) As Boolean

            Dim item As SalTreeItem
            If m_items.TryGetValue(itemNumber, item) Then
                item.CheckBoxes = [checked]
                Return True
            End If
            Return False

        End Function

        ''' <summary>
        ''' Returns the previous data value so the caller can restore it. An unknown number also
        ''' gives 0, which matches a previous value of 0.
        ''' </summary>
        Public Function SetItemData(ByVal itemNumber As Int64, ByVal value As Int64) As Int64

            Dim item As SalTreeItem
            If m_items.TryGetValue(itemNumber, item) = False Then
                Return CType(0, Int64)
            End If

            Dim ret As Int64 = item.ItemData
            item.ItemData = value

            Return ret

        End Function

        ''' <summary>
        ''' Unpacks three bits of value into the three SetFontFlags arguments: bit 2 goes to the
        ''' first, bit 8 to the second and bit 4 to the third. For example, 6 passes (True, False,
        ''' True), and 8 passes (False, True, False).
        ''' </summary>
        Public Function SetItemFontEnh(ByVal itemNumber As Int64, ByVal value As Int64) As Boolean
            Dim item As SalTreeItem = Nothing

            If m_items.TryGetValue(itemNumber, item) = False Then
                Return False
            End If

            item.SetFontFlags(((value And 2) <> 0), ((value And 8) <> 0), ((value And 4) <> 0))

            Return True

        End Function

        ''' <summary>
        ''' Enabling and disabling also switches label editing, so a disabled item cannot be
        ''' renamed. Calling SetItemEditable afterwards can change that again.
        ''' </summary>
        Public Function EnableItem(ByVal itemNumber As Int64, ByVal value As Boolean) As Boolean
            Dim item As SalTreeItem = Nothing

            If m_items.TryGetValue(itemNumber, item) = False Then
                Return False
            End If

            item.Enabled = value
            item.Editable = value

            Return True

        End Function

        Public Function SetItemEditable(ByVal itemNumber As Int64, ByVal value As Boolean) As Boolean
            Dim item As SalTreeItem = Nothing

            If m_items.TryGetValue(itemNumber, item) = False Then
                Return False
            End If

            item.Editable = value

            Return True

        End Function

        ''' <summary>
        ''' The Sal colour value is converted by SalWindows.SalColorToDotNetColor before being set
        ''' as the item's foreground.
        ''' </summary>
        Public Function SetItemTextColor(ByVal itemNumber As Int64, ByVal salColor As Int64) As Boolean

            Dim item As SalTreeItem

            If m_items.TryGetValue(itemNumber, item) = False Then
                Return False
            End If

            item.ForeColor = SalWindows.SalColorToDotNetColor(salColor, 0)

            Return True
        End Function

        ''' <summary>
        ''' Loads the picture at path once, caches its ImageList index in m_imageIndices, and
        ''' assigns that index to the item's normal or selected image. Later calls with the same
        ''' path skip loading. A picture that cannot be found or loaded returns False, and nothing
        ''' is cached or changed.
        ''' </summary>
        Public Function SetItemImage(ByVal itemNumber As Int64, ByVal selected As Boolean, ByVal path As [String]) As Boolean
            Dim item As SalTreeItem
            If m_items.TryGetValue(itemNumber, item) = False Then
                Return False
            End If

            If ImageList Is Nothing Then InitializeImageList()

            Dim imageIndex As Int32
            ' Only a non-empty path not yet in the cache takes the loading branch; a cached path
            ' gets its index from TryGetValue.
            If (path <> "") AndAlso m_imageIndices.TryGetValue(path, imageIndex) = False Then

                Dim img As Image

                Try
                    img = FindImageWithPath(path)
                    If img IsNot Nothing Then
                        ImageList.Add(img)
                        imageIndex = ImageList.Count - 1
                        m_imageIndices(path) = imageIndex

                    Else
                        Return False
                    End If
                Catch ex As Exception
                    Return False
                End Try

            End If

            If selected Then
                item.SelectedImageIndex = imageIndex
            Else
                item.ImageIndex = imageIndex
            End If

            Return True

        End Function

        ''' <summary>
        ''' Tries imagePath as given first. If that fails, it tries each directory listed in the
        ''' PATH environment variable joined with imagePath and returns the first one that exists
        ''' and loads. Returns Nothing when no candidate works.
        ''' </summary>
        Private Function FindImageWithPath(ByVal imagePath As String) As System.Drawing.Image
            Dim myImage As System.Drawing.Image
            Dim myBitmap As Bitmap
            Dim imagePathA As String()
            Try

                myBitmap = New Bitmap(imagePath)
                myImage = myBitmap

            Catch
                imagePathA = System.Environment.GetEnvironmentVariable("PATH").Split(";"c)

                For Each aPath As String In imagePathA
                    If System.IO.File.Exists(System.IO.Path.Combine(aPath, imagePath)) Then
                        Try
                            myBitmap = New Bitmap(System.IO.Path.Combine(aPath, imagePath))
                            myImage = myBitmap
                            Return myImage
                        Catch
                            ' A file that exists but is not a valid image does not end the search;
                            ' the next PATH directory is tried.
                            Continue For
                        End Try
                    End If
                Next
                myImage = Nothing
            End Try
            Return myImage
        End Function

        ''' <summary>
        ''' Appends the given picture on every call without caching, so repeated calls with the same
        ''' image add new ImageList entries.
        ''' </summary>
        Public Function SetItemImageFromResource(ByVal itemNumber As Int64, ByVal selected As Boolean, ByVal img As System.Drawing.Image) As Boolean
            Dim item As SalTreeItem

            If m_items.TryGetValue(itemNumber, item) = False Then
                Return False
            End If

            If ImageList Is Nothing Then InitializeImageList()

            ImageList.Add(img)

            Dim imageIndex As Integer = ImageList.Count - 1

            If selected Then
                item.SelectedImageIndex = imageIndex
            Else
                item.ImageIndex = imageIndex
            End If

            Return True

        End Function

        Public Function SetItemTooltip(ByVal itemNumber As Int64, ByVal tip As [String]) As Boolean

            Dim item As SalTreeItem
            If m_items.TryGetValue(itemNumber, item) = False Then
                Return False
            End If

            item.ToolTipText = tip

            Return True
        End Function

        ''' <summary>
        ''' Selecting through SelectedNode goes through the control's normal selection path instead
        ''' of setting the item's flag directly.
        ''' </summary>
        Public Function SetSelectedItem(ByVal itemNumber As Int64) As Boolean

            Dim item As SalTreeItem
            If m_items.TryGetValue(itemNumber, item) = False Then
                Return False
            End If

            Me.SelectedNode = item
            Return True
        End Function

        ''' <summary>
        ''' Moves an item, possibly between two trees. With flag 2 it becomes the next sibling of
        ''' dstIdx. With any other flag it becomes the first child of dstIdx, because popInAfter
        ''' stays 0. With flag 2 a destination that is unknown or top-level returns False before the
        ''' item is taken out of the source tree, so the item stays where it was.
        ''' </summary>
        Public Shared Function DragDropItem(ByVal srcTree As SalTreeControl, ByVal srcIdx As Int64, ByVal dstTree As SalTreeControl, _
          ByVal dstIdx As Int64, ByVal flag As Int64) As Boolean
            ' Dragging an item onto itself in the same tree is refused before anything is removed.
            If srcTree.Equals(dstTree) AndAlso srcIdx = dstIdx Then
                ' nothing to do very useful...
                Return False
            End If
            If flag = 2 AndAlso Not (dstTree.m_items.ContainsKey(dstIdx) AndAlso dstTree.m_items(dstIdx).ParentNode IsNot Nothing) Then
                Return False
            End If

            ' Removing first detaches the item from the source tree and its map; an unknown source
            ' number stops here with False.
            Dim item As SalTreeItem = srcTree.DeleteItem(srcIdx)
            Dim popInAfter As Integer = 0

            If item Is Nothing Then
                Return False
            End If

            ' Adjust index if we move this guy to sameLevel
            If flag = 2 Then
                Dim dstItem As SalTreeItem
                If dstTree.m_items.TryGetValue(dstIdx, dstItem) = False Then
                    Return False
                End If

                Dim toNode As SalTreeItem = CType(dstItem.ParentNode, SalTreeItem)
                If toNode Is Nothing Then
                    Return False
                End If

                ' The item goes right after dstItem among dstItem's parent's children. If the
                ' parent has [X, D, Y] and D is the target, the index is 2, giving [X, D, item,
                ' Y]. When D is last, the index equals Count and InsertItem appends.
                popInAfter = toNode.Nodes.IndexOf(dstItem) + 1
                dstIdx = CType(toNode.NodeNumber, Int64)
            End If

            ' Without flag 2, popInAfter is 0 and dstIdx is used as the parent, so a known
            ' destination receives the item as its first child. An unknown destination falls under
            ' InsertItem's top-level rules.
            dstTree.InsertItem(CType(dstIdx, Int32), popInAfter, item)
            Return True
        End Function

        ''' <summary>
        ''' Every new item starts with the control's default image indices; when none have been set,
        ''' these are -1.
        ''' </summary>
        Protected Overrides Function CreateTreeItem(ByVal initEditable As Boolean) As SalTreeItem
            Dim treeItem As SalTreeItem = MyBase.CreateTreeItem(True)

            treeItem.ImageIndex = m_NormalImageIndex
            treeItem.SelectedImageIndex = m_SelectedImageIndex

            Return treeItem
        End Function
        ''' <summary>
        ''' Unlike CreateTreeItem, this copies the defaults only when they are set, leaving the
        ''' base's indices in place when they are -1.
        ''' </summary>
        Protected Overrides Sub InitializeTreeItem(ByVal item As SalTreeItem, ByVal initEditable As Boolean)
            MyBase.InitializeTreeItem(item, initEditable)

            If m_NormalImageIndex <> -1 Then
                item.ImageIndex = m_NormalImageIndex
            End If

            If m_SelectedImageIndex <> -1 Then
                item.SelectedImageIndex = m_SelectedImageIndex
            End If


        End Sub

#Region "Event"

        ''' <summary>
        ''' These events are raised from FireNativeEvent when the matching SAM_ message arrives;
        ''' handlers may mark the message processed to skip the class hooks.
        ''' </summary>
        Public Event Clicked(ByVal MsgEventArgs As WindowsMsgEventArgs)
        Public Event ItemSelected(ByVal MsgEventArgs As WindowsMsgEventArgs)
        Public Event ItemExpanded(ByVal MsgEventArgs As WindowsMsgEventArgs)
        Public Event ItemCollapsed(ByVal MsgEventArgs As WindowsMsgEventArgs)

#Region "Drag and drop"
        Public Event DragDropped(ByVal MsgEventArgs As WindowsMsgEventArgs)
        Public Event DragCanAutoStart(ByVal MsgEventArgs As WindowsMsgEventArgs)
        Public Event DragStart(ByVal MsgEventArgs As WindowsMsgEventArgs)

        Public Event DragEnd(ByVal MsgEventArgs As WindowsMsgEventArgs)

        Public Event DragNotify(ByVal MsgEventArgs As WindowsMsgEventArgs)

        Public Event DragExit(ByVal MsgEventArgs As WindowsMsgEventArgs)
        Public Event DragMove(ByVal MsgEventArgs As WindowsMsgEventArgs)
#End Region

#Region "Additional events"
        ''' <summary>
        ''' Raised for SAM_Validate, which OnAfterLabelEdit sends after a label edit.
        ''' </summary>
        Public Event Validate(ByVal MsgEventArgs As WindowsMsgEventArgs)
#End Region
        ''' <summary>
        ''' Raised by FireUserEvent before OnUserEvent is tried.
        ''' </summary>
        Public Event UserEvent(ByVal MsgEventArgs As WindowsMsgEventArgs)

#End Region
#Region "Drag and Drop"
        ''' <summary>
        ''' The drop target is captured into m_DropItem before DropNode is cleared, so handlers of
        ''' the later messages can read it through GetDropItem. The order is: SAM_DragEnd to the
        ''' source, then SAM_DropFiles for a file list or SAM_DragDrop for anything else to this
        ''' control, then SAM_DragNotify back to the source, and finally DragDropDone.
        ''' </summary>
        Public Overrides Sub OnDragDrop(ByVal arg As Wpf.Emulation.DragEventArgs)
            MyBase.OnDragDrop(arg)

            Dim dragSite As ISalWindow = SalWindows.GetDragSource()
            SalWindows.ClearAutoDragTimer()

            m_DropItem = CType(Me.DropNode, SalTreeItem)
            Me.DropNode = Nothing
            Me.Cursor = m_NormalCursor

            SalWindows.SetDropSite(Me, arg.X, arg.Y)

            SalWindows.SendMsg(dragSite, SalWindows.SAM_DragEnd, Nothing, Nothing)

            ' "FileDrop" is the standard clipboard format name for a list of dropped files.
            If arg.Data.GetDataPresent("FileDrop") Then
                SalWindows.SendMsg(Me, SalWindows.SAM_DropFiles, dragSite, Nothing)
            Else
                SalWindows.SendMsg(Me, SalWindows.SAM_DragDrop, dragSite, Nothing)
            End If

            SalWindows.SendMsg(dragSite, SalWindows.SAM_DragNotify, Me, SalWindows.SAM_DragDrop)
            SalWindows.DragDropDone()

        End Sub

        ''' <summary>
        ''' Records the hovered node and the drop site before sending SAM_DragEnter here and
        ''' SAM_DragNotify to the source. When drag and drop is disabled, the effect is forced to
        ''' None after both messages have been sent.
        ''' </summary>
        Public Overrides Sub OnDragEnter(ByVal arg As Wpf.Emulation.DragEventArgs)
            MyBase.OnDragEnter(arg)

            Dim dragSource As ISalWindow = SalWindows.GetDragSource()

            m_DropItem = CType(Me.DropNode, SalTreeItem)

            SalWindows.SetDropSite(Me, arg.X, arg.Y)

            SalWindows.InitializeDragAction(arg, True)

            SalWindows.SendMsg(Me, SalWindows.SAM_DragEnter, dragSource, Nothing)
            SalWindows.SendMsg(dragSource, SalWindows.SAM_DragNotify, Me, SalWindows.SAM_DragEnter)

            If (Not SalWindows.GetDragDropEnabled()) Then
                arg.Effect = System.Windows.DragDropEffects.None
            End If

        End Sub

        ''' <summary>
        ''' Sends SAM_DragExit here and SAM_DragNotify to the source, then puts back the normal
        ''' cursor that OnGiveFeedback may have replaced.
        ''' </summary>
        Public Overrides Sub OnDragLeave(ByVal arg As Wpf.Emulation.DragEventArgs)
            MyBase.OnDragLeave(arg)

            Dim dragSource As ISalWindow = SalWindows.GetDragSource()

            SalWindows.SendMsg(Me, SalWindows.SAM_DragExit, dragSource, Nothing)
            SalWindows.SendMsg(dragSource, SalWindows.SAM_DragNotify, Me, SalWindows.SAM_DragExit)

            Me.Cursor = m_NormalCursor

            If (Not SalWindows.GetDragDropEnabled()) Then
                arg.Effect = System.Windows.DragDropEffects.None
            End If

        End Sub

        ''' <summary>
        ''' Called for each pointer move inside the control. It refreshes the hovered node and drop
        ''' site, then sends SAM_DragMove here and SAM_DragNotify to the source.
        ''' </summary>
        Public Overrides Sub OnDragOver(ByVal arg As Wpf.Emulation.DragEventArgs)
            MyBase.OnDragOver(arg)

            Dim dragSource As ISalWindow = SalWindows.GetDragSource()

            m_DropItem = CType(Me.DropNode, SalTreeItem)
            SalWindows.SetDropSite(Me, arg.X, arg.Y)

            SalWindows.InitializeDragAction(arg, True)

            SalWindows.SendMsg(Me, SalWindows.SAM_DragMove, dragSource, Nothing)
            SalWindows.SendMsg(dragSource, SalWindows.SAM_DragNotify, Me, SalWindows.SAM_DragMove)

            If (Not SalWindows.GetDragDropEnabled()) Then
                arg.Effect = System.Windows.DragDropEffects.None
            End If

        End Sub

        ''' <summary>
        ''' The drag source is set, and SAM_DragStart sent, only when no source is registered yet,
        ''' so a drag already under way keeps its original source.
        ''' </summary>
        Public Overrides Sub OnDragStart(ByVal arg As Wpf.Emulation.DragEventArgs)

            MyBase.OnDragStart(arg)

            'Set the drag source if it hasn't been set
            If SalWindows.dragSource Is Nothing Then
                SalWindows.SetDragSource(Me, arg.X, arg.Y)
                SalWindows.SendMsg(Me, SalWindows.SAM_DragStart, arg.X, arg.Y)
            End If
        End Sub

        ''' <summary>
        ''' Chooses m_DragCursor while the effect includes copy or move. An effect of Copy together
        ''' with Scroll still qualifies, while None does not. Otherwise, or when drag and drop is
        ''' disabled, m_NoDragCursor is chosen. If the chosen cursor is Nothing, the default cursors
        ''' are used.
        ''' </summary>
        Public Overrides Sub OnGiveFeedback(ByVal arg As Wpf.Emulation.GiveFeedbackEventArgs)

            Dim stdCursor1 As System.Windows.Input.Cursor = Nothing

            If SalWindows.GetDragDropEnabled() Then
                'Utilizzare cursore "Drag Drop Copy" solo quando gli effetti si riferiscono a droppingOK, droppingNOK, aborting.
                If (arg.Effect And (System.Windows.DragDropEffects.Copy Or System.Windows.DragDropEffects.Move)) <> System.Windows.DragDropEffects.None Then
                    stdCursor1 = m_DragCursor
                Else
                    stdCursor1 = m_NoDragCursor
                End If
            Else
                stdCursor1 = m_NoDragCursor
            End If

            If stdCursor1 Is Nothing Then
                arg.UseDefaultCursors = True
            Else
                arg.UseDefaultCursors = False
                Me.Cursor = stdCursor1
            End If

        End Sub

        ''' <summary>
        ''' Once drag and drop has been stopped through SalWindows, the next query cancels the drag.
        ''' </summary>
        Public Overrides Sub OnQueryContinueDrag(ByVal arg As Wpf.Emulation.QueryContinueDragEventArgs)
            MyBase.OnQueryContinueDrag(arg)

            If SalWindows.GetDragDropStopped() Then
                arg.Action = System.Windows.DragAction.Cancel
            End If

        End Sub

        ''' <summary>
        ''' The collapsed node's number is passed as the message's first parameter so handlers can
        ''' identify it.
        ''' </summary>
        Public Overrides Sub OnAfterCollapse(ByVal e As Wpf.Emulation.TreeViewEventArgs)
            MyBase.OnAfterCollapse(e)
            SalWindows.SendMsg(Me, SalWindows.SAM_ItemCollapsed, CType(e.Node, SalTreeItem).NodeNumber, Nothing)
        End Sub

        ''' <summary>
        ''' Holds the edited label only while SAM_Validate is being sent; the Value getter reads it
        ''' during that time.
        ''' </summary>
        Private m_editValue As String
        ''' <summary>
        ''' Exposes the new label through Value, sends SAM_Validate with the node number, and
        ''' cancels the edit unless the handler returns 1. For example, 1 keeps the text and 0
        ''' restores the old label. A Nothing result leaves the edit as it is. m_editValue is then
        ''' cleared so Value reads the selected node again.
        ''' </summary>
        Public Overrides Sub OnAfterLabelEdit(ByVal e As Wpf.Emulation.NodeLabelEditEventArgs)
            MyBase.OnAfterLabelEdit(e)
            m_editValue = e.Label
            Dim result As Object = SalWindows.SendMsg(Me, SalWindows.SAM_Validate, CType(e.Node, SalTreeItem).NodeNumber, Nothing)
            If result IsNot Nothing Then
                ' validation event returns an integer.
                ' if the integer is '1', it means everything is OK
                ' otherwise, cancel the edit
                Dim num As Int64 = CType(result, Int64)
                e.CancelEdit = num <> 1
            End If
            m_editValue = Nothing
        End Sub

        ''' <summary>
        ''' The expanded node's number is passed as the message's first parameter.
        ''' </summary>
        Public Overrides Sub OnAfterExpand(ByVal e As Wpf.Emulation.TreeViewEventArgs)
            MyBase.OnAfterExpand(e)
            SalWindows.SendMsg(Me, SalWindows.SAM_ItemExpanded, CType(e.Node, SalTreeItem).NodeNumber, Nothing)
        End Sub

        ''' <summary>
        ''' A press qualifies for an automatic drag only when SAM_CanAutoStart answers true for the
        ''' press position and the pressed element lies inside a TreeViewItem. Otherwise
        ''' m_startPoint is set to InvalidPoint and moves are ignored.
        ''' </summary>
        Protected Overrides Sub OnPreviewMouseLeftButtonDown(ByVal e As System.Windows.Input.MouseButtonEventArgs)
            MyBase.OnPreviewMouseLeftButtonDown(e)
            Dim treeItemPosition As System.Windows.Point = e.GetPosition(Me)
            If SalMsgUtils.ToBool(SalWindows.SendMsg(Me, SalWindows.SAM_CanAutoStart, treeItemPosition.X, treeItemPosition.Y)) AndAlso Form.HasAncestorOfType(e.OriginalSource, GetType(System.Windows.Controls.TreeViewItem)) Then
                m_startPoint = treeItemPosition
            Else
                m_startPoint = InvalidPoint
            End If
        End Sub

        Protected Overrides Sub OnPreviewMouseMove(ByVal e As System.Windows.Input.MouseEventArgs)
            MyBase.OnPreviewMouseMove(e)
            ' Moves are ignored when no drag may start, when the left button is up, or while a
            ' drag started here is still running.
            If m_startPoint = InvalidPoint OrElse Not e.LeftButton = System.Windows.Input.MouseButtonState.Pressed OrElse m_isDragging Then
                Return
            End If
            Dim currentPosition As System.Windows.Point = e.GetPosition(Me)
            ' Either axis exceeding the system minimum drag distance starts the drag. If the
            ' horizontal minimum were 4, a press at (10,10) followed by a move to (15,10) would
            ' start one.
            If Math.Abs(currentPosition.X - m_startPoint.X) > System.Windows.SystemParameters.MinimumHorizontalDragDistance OrElse _
                    Math.Abs(currentPosition.Y - m_startPoint.Y) > System.Windows.SystemParameters.MinimumVerticalDragDistance Then
                ' The flag is raised only for the duration of the DragDropStart call, which
                ' receives the original press position rather than the current one.
                m_isDragging = True
                SalWindows.DragDropStart(Me, CLng(m_startPoint.X), CLng(m_startPoint.Y))
                m_isDragging = False
            End If
        End Sub

#End Region

#Region "IMessageable implementation"

        ''' <summary>
        ''' Maps each known message to its public event, and passes unknown ones to the base.
        ''' Afterwards, if no handler marked the message processed, FireClassEvent runs the matching
        ''' overridable hook. SAM_Click and SAM_Validate have events here but no class hook, so
        ''' their class handling falls through to the base.
        ''' </summary>
        Friend Overloads Sub FireNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs)

            Select Case MsgEventArgs.Message
                Case SalWindows.SAM_Click
                    RaiseEvent Clicked(MsgEventArgs)

                Case SalWindows.SAM_ItemSelected
                    RaiseEvent ItemSelected(MsgEventArgs)

                Case SalWindows.SAM_ItemExpanded
                    RaiseEvent ItemExpanded(MsgEventArgs)

                Case SalWindows.SAM_ItemCollapsed
                    RaiseEvent ItemCollapsed(MsgEventArgs)

                Case SalWindows.SAM_DragDrop
                    RaiseEvent DragDropped(MsgEventArgs)

                Case SalWindows.SAM_CanAutoStart
                    RaiseEvent DragCanAutoStart(MsgEventArgs)

                Case SalWindows.SAM_DragStart
                    RaiseEvent DragStart(MsgEventArgs)

                Case SalWindows.SAM_DragEnd
                    RaiseEvent DragEnd(MsgEventArgs)

                Case SalWindows.SAM_DragNotify
                    RaiseEvent DragNotify(MsgEventArgs)

                Case SalWindows.SAM_DragExit
                    RaiseEvent DragExit(MsgEventArgs)

                Case SalWindows.SAM_DragMove
                    RaiseEvent DragMove(MsgEventArgs)

                Case SalWindows.SAM_Validate
                    RaiseEvent Validate(MsgEventArgs)

                Case Else
                    MyBase.FireNativeEvent(MsgEventArgs)
            End Select

            If MsgEventArgs.Processed = False Then
                FireClassEvent(MsgEventArgs)
            End If

        End Sub


        ''' <summary>
        ''' Interface entry point that forwards to the overload above.
        ''' </summary>
        Private Sub IMessageable_FireNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) _
            Implements IMessageable.FireNativeEvent

            FireNativeEvent(MsgEventArgs)
        End Sub

        ''' <summary>
        ''' Default hooks for tree and drag messages; each does nothing here and is meant for
        ''' subclasses to override. SAM_DragStart goes to OnDragStart1. Messages not listed go to
        ''' the base implementation.
        ''' </summary>
        Friend Overloads Sub FireClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs)
            Select Case MsgEventArgs.Message
                Case SalWindows.SAM_ItemSelected
                    OnItemSelected(MsgEventArgs)

                Case SalWindows.SAM_ItemExpanded
                    OnItemExpanded(MsgEventArgs)

                Case SalWindows.SAM_ItemCollapsed
                    OnItemCollapsed(MsgEventArgs)

                Case SalWindows.SAM_DragDrop
                    OnDragDropped(MsgEventArgs)

                Case SalWindows.SAM_CanAutoStart
                    OnDragCanAutoStart(MsgEventArgs)

                Case SalWindows.SAM_DragStart
                    OnDragStart1(MsgEventArgs)

                Case SalWindows.SAM_DragEnd
                    OnDragEnd(MsgEventArgs)

                Case SalWindows.SAM_DragNotify
                    OnDragNotify(MsgEventArgs)

                Case SalWindows.SAM_DragExit
                    OnDragExit(MsgEventArgs)

                Case SalWindows.SAM_DragMove
                    OnDragMove(MsgEventArgs)

                Case Else
                    MyBase.FireClassEvent(MsgEventArgs)
            End Select
        End Sub

        ''' <summary>
        ''' Interface entry point that forwards to FireClassEvent.
        ''' </summary>
        Private Sub IMessageable_FireClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) _
            Implements IMessageable.FireClassEvent

            FireClassEvent(MsgEventArgs)
        End Sub

        ''' <summary>
        ''' UserEvent handlers get the first chance; OnUserEvent runs only when none of them marked
        ''' the message processed.
        ''' </summary>
        Protected Sub FireUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs)

            RaiseEvent UserEvent(MsgEventArgs)

            If MsgEventArgs.Processed = False Then
                OnUserEvent(MsgEventArgs)
            End If
        End Sub

        ''' <summary>
        ''' Interface entry point that forwards to FireUserEvent.
        ''' </summary>
        Private Sub IMessageable_FireUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) _
            Implements IMessageable.FireUserEvent

            FireUserEvent(MsgEventArgs)
        End Sub

        ''' <summary>
        ''' Empty class-level hooks reached through FireClassEvent when no event handler processed
        ''' the message; subclasses override the ones they need.
        ''' </summary>
        Protected Overridable Sub OnItemSelected(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
            'Do nothing
        End Sub

        Protected Overridable Sub OnItemExpanded(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
            'Do nothing
        End Sub

        Protected Overridable Sub OnItemCollapsed(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
            'Do nothing
        End Sub


        Protected Overridable Sub OnDragDropped(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
            'Do nothing
        End Sub

        Protected Overridable Sub OnDragCanAutoStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
            'Do nothing
        End Sub

        Protected Overridable Sub OnDragStart1(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
            'Do nothing
        End Sub

        Protected Overridable Sub OnDragEnd(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
            'Do nothing
        End Sub

        Protected Overridable Sub OnDragNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
            'Do nothing
        End Sub

        Protected Overridable Sub OnDragExit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
            'Do nothing
        End Sub

        Protected Overridable Sub OnDragMove(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
            'Do nothing
        End Sub

#End Region

#Region "Interface ISalDragDrop"

        ''' <summary>
        ''' Supplies Value as the dragged data, so it is the label being validated during
        ''' OnAfterLabelEdit and the selected item's text otherwise.
        ''' </summary>
        Public Function GetDragDropValue() As [Object] Implements ISalDragDrop.GetDragDropValue
            Return Me.Value
        End Function
        ''' <summary>
        ''' Accepts Nothing, a WinForms data object carrying a string, or a plain string, and writes
        ''' it to Text, which also renames the first top-level item. Objects of any other type are
        ''' ignored.
        ''' </summary>
        Public Sub SetDragDropValue(ByVal obj As [Object]) Implements ISalDragDrop.SetDragDropValue

            If obj Is Nothing Then
                Me.Text = [String].Empty
            ElseIf TypeOf obj Is System.Windows.Forms.IDataObject Then
                Dim dataObj As System.Windows.Forms.IDataObject = CType(obj, System.Windows.Forms.IDataObject)
                Me.Text = dataObj.GetData(GetType([String]))
            ElseIf TypeOf obj Is [String] Then
                Me.Text = CType(obj, [String])
            End If
        End Sub

#End Region

    End Class
End Namespace
