' Exposes tree and list operations for a drop-down tree by forwarding nearly every call to the
' VisDropDownTreeView member. Most forwards sit in a Try/Catch that logs the exception message
' through SalTrace at Error level and then returns a fixed fallback, such as 0, -1, False, Nothing
' or an empty string. Callers get that fallback instead of an exception, so a failure can look
' like a real result. Overloads taking a Long address items by number, and overloads taking a
' TreeNode address them by node; several TreeNode overloads read node properties directly instead
' of forwarding. Two private recursive helpers flatten the tree into a Collection and test whether
' a node lies under a collapsed ancestor.
#Region "  Imports  "

Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Telerik.Windows.Controls
Imports Elmerio.TD.Runtime.Windows.SalTreeViewItemExtensions
Imports System.Windows.Media
Imports System.Windows

#End Region

Namespace Windows

    Partial Public Class SalVisDropDownTreeView

        Inherits Elmerio.TD.Runtime.Wpf.Emulation.SizeablePanel

        Implements ISalTreeView

        Implements ISalList

        ''' <summary>
        ''' Returns the value stored on the node as reported by VisDropDownTreeView; on any
        ''' exception the message is traced and 0 comes back, so a stored value of 0 cannot be told
        ''' apart from a failed read.
        ''' </summary>
        Public Function GetItemValue(hItem As TreeNode) As Long
            Try
                Return VisDropDownTreeView.GetItemValue(hItem)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "GetItemValue", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return 0
            End Try

        End Function

        ''' <summary>
        ''' Passes the node and new value through unchanged; the Boolean comes from
        ''' VisDropDownTreeView, and an exception is turned into False after being traced.
        ''' </summary>
        Public Function SetItemValue(hItem As TreeNode, nValue As Long) As Boolean
            Try
                Return VisDropDownTreeView.SetItemValue(hItem, nValue)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "SetItemValue", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return False
            End Try

        End Function

        ''' <summary>
        ''' nLevel is handed over untouched, so any range checking on the outline level happens
        ''' inside VisDropDownTreeView; an exception yields False.
        ''' </summary>
        Public Function ShowOutline(nLevel As Long) As Boolean
            Try
                Return VisDropDownTreeView.ShowOutline(nLevel)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "ShowOutline", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Appends nodes to masterNodeCollection in depth-first pre-order: each node is added
        ''' before its children, and siblings keep their Items order. For roots A (children A1, A2)
        ''' and B, the order is A, A1, A2, B. The collection is never cleared, so pass an empty one
        ''' to get a fresh flat list. Recursion depth equals the tree depth.
        ''' </summary>
        Private Sub AddChildNodesToList(parentNode As TreeNode, masterNodeCollection As Collection)

            Dim node As TreeNode
            ' A Nothing parent means "start from the top", so the walk begins at
            ' VisDropDownTreeView.Items instead of a node's own Items.
            If parentNode Is Nothing Then
                'Parse through top level (root) nodes
                For Each node In VisDropDownTreeView.Items
                    masterNodeCollection.Add(node)
                    ' The recursive call is made only when GetNodeCount(False) reports children,
                    ' which saves a call for every leaf.
                    If node.GetNodeCount(False) > 0 Then
                        AddChildNodesToList(node, masterNodeCollection)
                    End If
                Next
            Else
                For Each node In parentNode.Items
                    masterNodeCollection.Add(node)
                    If node.GetNodeCount(False) > 0 Then
                        AddChildNodesToList(node, masterNodeCollection)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Only ancestors are checked; the node's own IsExpanded value is ignored, and a node with
        ''' no parent always returns False. Example: for grandchild G under collapsed child C under
        ''' expanded root R, this calls IsNodeParentCollapsed(C), which returns True.
        ''' </summary>
        Private Function IsNodeOnCollapsedBranch(aNode As TreeNode) As Boolean
            If aNode.ParentNode Is Nothing Then
                Return False
            Else
                Return IsNodeParentCollapsed(aNode.ParentNode)
            End If
        End Function

        ''' <summary>
        ''' Walks up the parent chain and stops at the first node whose IsExpanded is False,
        ''' returning True there. If every ancestor up to and including the root is expanded, the
        ''' walk ends at the parentless root and returns False. A collapsed root therefore marks all
        ''' of its descendants as being on a collapsed branch.
        ''' </summary>
        Private Function IsNodeParentCollapsed(aNode As TreeNode) As Boolean
            If aNode.IsExpanded = False Then
                Return True
            Else
                If aNode.ParentNode Is Nothing Then
                    'I should not be getting to a node with no parent becuase it would be a root and always realized
                    Return False
                Else
                    Return IsNodeParentCollapsed(aNode.ParentNode)
                End If
            End If
        End Function

        ''' <summary>
        ''' Searches through VisDropDownTreeView for a node carrying nValue, with hItem passed along
        ''' as given; a failed search that throws is traced and returns Nothing.
        ''' </summary>
        Public Function FindItemValue(hItem As TreeNode, nValue As Long) As TreeNode
            Try
                Return VisDropDownTreeView.FindItemValue(hItem, nValue)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "FindItemValue", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Moves the item at nIndex down through VisDropDownTreeView; the index is not validated
        ''' here, and an out-of-range failure that throws ends as False.
        ''' </summary>
        Public Function MoveDown(nIndex As Long) As Boolean
            Try
                Return VisDropDownTreeView.MoveDown(nIndex)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "MoveDown", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Mirror of MoveDown: the item at nIndex is moved up, and an exception gives False.
        ''' </summary>
        Public Function MoveUp(nIndex As Long) As Boolean
            Try
                Return VisDropDownTreeView.MoveUp(nIndex)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "MoveUp", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Has no Try/Catch, unlike most neighbours, so an exception raised while loading the byte
        ''' array reaches the caller instead of being traced.
        ''' </summary>
        Public Function LoadOutline(outline As Byte()) As Long
            Return VisDropDownTreeView.LoadOutline(outline)
        End Function

        ''' <summary>
        ''' outline is ByRef so VisDropDownTreeView can hand back a new array; like LoadOutline,
        ''' errors propagate to the caller.
        ''' </summary>
        Public Function SaveOutline(ByRef outline As Byte()) As Long
            Return VisDropDownTreeView.SaveOutline(outline)
        End Function

        ''' <summary>
        ''' Interface entry point for collapsing the item at nIndex; any exception is traced and
        ''' reported as False.
        ''' </summary>
        Public Function VisListCollapse(nIndex As Long) As Boolean Implements ISalTreeView.VisListCollapse
            Try
                Return VisDropDownTreeView.VisListCollapse(nIndex)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListCollapse", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return False
            End Try

        End Function

        ''' <summary>
        ''' On exception this returns -1 instead of 0, so callers can tell a failure apart from any
        ''' non-negative result.
        ''' </summary>
        Public Function VisListDeleteChild(nIndex As Long) As Long Implements ISalTreeView.VisListDeleteChild
            Try
                Return VisDropDownTreeView.VisListDeleteChild(nIndex)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListDeleteChild", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return -1
            End Try

        End Function

        ''' <summary>
        ''' Same -1 fallback as VisListDeleteChild; whatever count or status VisDropDownTreeView
        ''' returns is passed through as is.
        ''' </summary>
        Public Function VisListDeleteDescendents(nIndex As Long) As Long Implements ISalTreeView.VisListDeleteDescendents
            Try
                Return VisDropDownTreeView.VisListDeleteDescendents(nIndex)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListDeleteDescendents", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return -1
            End Try

        End Function

        ''' <summary>
        ''' Resolves both integer picture handles through SalResource.GetResource and then calls the
        ''' Object overload. Resolution happens before that overload's Try, so an exception from
        ''' GetResource is not caught here.
        ''' </summary>
        Public Function VisListDemote(nIndex As Long, hPicNormal As Integer, hpicSelect As Integer) As Boolean Implements ISalTreeView.VisListDemote
            Return VisListDemote(nIndex, SalResource.GetResource(hPicNormal), SalResource.GetResource(hpicSelect))
        End Function

        ''' <summary>
        ''' Hands the node index and both picture objects to VisDropDownTreeView; exceptions are
        ''' traced and reported as False.
        ''' </summary>
        Public Function VisListDemote(nIndex As Long, hPicNormal As Object, hpicSelect As Object) As Boolean
            Try
                Return VisDropDownTreeView.VisListDemote(nIndex, hPicNormal, hpicSelect)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListDemote", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return False
            End Try

        End Function

        ''' <summary>
        ''' hItems is ByRef so VisDropDownTreeView may replace the array as well as fill it; an
        ''' exception returns -1.
        ''' </summary>
        Public Function VisListEnumChildren(hItem As Long, ByRef hItems As SalArray(Of Long)) As Long
            Try
                Return VisDropDownTreeView.VisListEnumChildren(hItem, hItems)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListDemote", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return -1
            End Try

        End Function

        ''' <summary>
        ''' Same as the Long overload but keyed by node and filling a TreeNodeArray; -1 on
        ''' exception.
        ''' </summary>
        Public Function VisListEnumChildren(hItem As TreeNode, ByRef hItems As TreeNodeArray) As Long
            Try
                Return VisDropDownTreeView.VisListEnumChildren(hItem, hItems)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListEnumChildren", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' SalArray(Of TreeNode) variant of child enumeration; the array reference may be replaced
        ''' by the callee, and failures return -1.
        ''' </summary>
        Public Function VisListEnumChildren(hItem As TreeNode, ByRef hItems As SalArray(Of TreeNode)) As Long
            Try
                Return VisDropDownTreeView.VisListEnumChildren(hItem, hItems)

            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListEnumChildren", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return -1
            End Try

        End Function

        ''' <summary>
        ''' Unlike VisListEnumChildren, hItems is passed ByVal, so the callee can only fill the
        ''' array the caller supplies and cannot swap in a new one; the caller must pass an existing
        ''' instance.
        ''' </summary>
        Public Function VisListEnumDescendents(hItem As Long, hItems As SalArray(Of Long)) As Long
            Try
                Return VisDropDownTreeView.VisListEnumDescendents(hItem, hItems)

            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListEnumDescendents", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return -1
            End Try

        End Function

        ''' <summary>
        ''' TreeNodeArray variant of descendant enumeration, also ByVal, with -1 on exception.
        ''' </summary>
        Public Function VisListEnumDescendents(hItem As TreeNode, hItems As TreeNodeArray) As Long
            Try
                Return VisDropDownTreeView.VisListEnumDescendents(hItem, hItems)

            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListEnumDescendents", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return -1
            End Try

        End Function

        ''' <summary>
        ''' SalArray(Of TreeNode) variant; the same ByVal rule and -1 fallback apply.
        ''' </summary>
        Public Function VisListEnumDescendents(hItem As TreeNode, hItems As SalArray(Of TreeNode)) As Long
            Try
                Return VisDropDownTreeView.VisListEnumDescendents(hItem, hItems)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListEnumDescendents", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return -1
            End Try


        End Function

        ''' <summary>
        ''' Expands the item at nIndex; an exception is traced and returned as False.
        ''' </summary>
        Public Function VisListExpand(nIndex As Long) As Boolean Implements ISalTreeView.VisListExpand
            Try
                Return VisDropDownTreeView.VisListExpand(nIndex)

            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListExpand", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Expands the item at nIndex and its descendants as VisDropDownTreeView implements it; an
        ''' exception gives False.
        ''' </summary>
        Public Function VisListExpandDescendents(nIndex As Long) As Boolean Implements ISalTreeView.VisListExpandDescendents
            Try
                Return VisDropDownTreeView.VisListExpandDescendents(nIndex)

            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListExpandDescendents", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return False
            End Try

        End Function

        Public Function VisListFindItemValue(nValue As Long) As String Implements ISalTreeView.VisListFindItemValue
            SalTrace.WriteLine("SalTreeView", "VisListFindItemValue", "Function Not Implemented in SalTreeView", TraceLevel.[Error])
            Return String.Empty
        End Function

        ''' <summary>
        ''' Returns the node number for index nIdx from VisDropDownTreeView; 0 is the fallback when
        ''' an exception is traced.
        ''' </summary>
        Public Function VisListFindNodeNumber(nIdx As Long) As Long
            Try
                Return VisDropDownTreeView.VisListFindNodeNumber(nIdx)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListFindNode", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Node-returning counterpart of VisListFindNodeNumber; Nothing is returned on exception.
        ''' </summary>
        Public Function VisListFindNode(nIdx As Long) As TreeNode
            Try
                Return VisDropDownTreeView.VisListFindNode(nIdx)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListFindNode", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return Nothing
            End Try
        End Function

        Public Function VisListFreeChild(hItem As Long) As Boolean Implements ISalTreeView.VisListFreeChild
            Return True
        End Function

        Public Function VisListFreeChild(hItem As TreeNode) As Boolean
            Return True
        End Function

        Public Function VisListFreeDescendents(hItem As Long) As Boolean Implements ISalTreeView.VisListFreeDescendents
            Return True
        End Function

        Public Function VisListFreeDescendents(hItem As TreeNode) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Forwards without a Try/Catch, so an exception from the Long lookup reaches the caller.
        ''' </summary>
        Public Function VisListGetItemColor(hItem As Long) As Long Implements ISalTreeView.VisListGetItemColor
            Return VisDropDownTreeView.VisListGetItemColor(hItem)
        End Function

        ''' <summary>
        ''' Reads BackColor straight from the node and converts it with
        ''' SalWindows.DotNetColorToSalColor, passing KnownColor.Control as the second argument. A
        ''' Nothing node returns 0.
        ''' </summary>
        Public Function VisListGetItemColor(hItem As TreeNode) As Long
            If hItem IsNot Nothing Then
                Return SalWindows.DotNetColorToSalColor(hItem.BackColor, System.Drawing.KnownColor.Control)
            End If
            Return 0

        End Function

        ''' <summary>
        ''' sText, nValue and nItemFlags are outputs filled by VisDropDownTreeView. If it throws
        ''' partway through, they keep whatever state they had reached, and only the False return
        ''' signals the failure.
        ''' </summary>
        Public Function VisListGetItemData(hItem As Long, ByRef sText As String, ByRef nValue As SalLong, ByRef nItemFlags As SalLong) As Boolean
            Try
                Return VisDropDownTreeView.VisListGetItemData(hItem, sText, nValue, nItemFlags)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListGetItemData", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Node-based form of the same lookup, with the same output parameters and the same False
        ''' fallback.
        ''' </summary>
        Public Function VisListGetItemData(hItem As TreeNode, ByRef sText As String, ByRef nValue As SalLong, ByRef nItemFlags As SalLong) As Boolean
            Try
                Return VisDropDownTreeView.VisListGetItemData(hItem, sText, nValue, nItemFlags)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListGetItemData", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns -1 on exception, so a flags value of 0 stays distinct from a failed read.
        ''' </summary>
        Public Function VisListGetItemFlags(hItem As Long) As Long Implements ISalTreeView.VisListGetItemFlags
            Try
                Return VisDropDownTreeView.VisListGetItemFlags(hItem)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListGetItemFlags", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Node-based flags lookup, also returning -1 when an exception is traced.
        ''' </summary>
        Public Function VisListGetItemFlags(hItem As TreeNode) As Long
            Try
                Return VisDropDownTreeView.VisListGetItemFlags(hItem)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListGetItemFlags", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Font lookup by item number; an exception returns Nothing, the same result as a node that
        ''' has no font of its own.
        ''' </summary>
        Public Function VisListGetItemFont(hItem As Long) As System.Drawing.Font Implements ISalTreeView.VisListGetItemFont
            Try
                Return VisDropDownTreeView.VisListGetItemFont(hItem)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListGetItemFlags", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Reads NodeFont directly from the node without forwarding; a Nothing node also yields
        ''' Nothing.
        ''' </summary>
        Public Function VisListGetItemFont(hItem As TreeNode) As System.Drawing.Font
            If hItem IsNot Nothing Then
                Return hItem.NodeFont
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Converts an index into its TreeNode via VisDropDownTreeView; Nothing on exception.
        ''' </summary>
        Public Function VisListGetItemHandle(nIndex As Long) As TreeNode Implements ISalTreeView.VisListGetItemHandle
            Try
                Return VisDropDownTreeView.VisListGetItemHandle(nIndex)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListGetItemHandled", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Delegates the index lookup for nIndex; a traced exception returns 0.
        ''' </summary>
        Public Function VisListGetItemIndex(nIndex As Long) As Long Implements ISalTreeView.VisListGetItemIndex
            Try
                Return VisDropDownTreeView.VisListGetItemIndex(nIndex)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListGetItemHandled", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Reads Index straight from the node. Returning Nothing from a Long function produces 0,
        ''' so a Nothing node gives the same result as a node at index 0.
        ''' </summary>
        Public Function VisListGetItemIndex(hItem As TreeNode) As Long
            If hItem IsNot Nothing Then
                Return hItem.Index
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' hPicNormal and hPicSelect are ByRef outputs set by VisDropDownTreeView; the Boolean
        ''' signals success, and False is returned on exception.
        ''' </summary>
        Public Function VisListGetItemPicture(hItem As Long, ByRef hPicNormal As Object, ByRef hPicSelect As Object) As Boolean Implements ISalTreeView.VisListGetItemPicture
            Try
                Return VisDropDownTreeView.VisListGetItemPicture(hItem, hPicNormal, hPicSelect)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListGetItemPicture", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Node-based picture lookup with the same output parameters and the same False fallback.
        ''' </summary>
        Public Function VisListGetItemPicture(hItem As TreeNode, ByRef hPicNormal As Object, ByRef hPicSelect As Object) As Boolean
            Try
                Return VisDropDownTreeView.VisListGetItemPicture(hItem, hPicNormal, hPicSelect)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListGetItemPicture", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Text lookup by item number; an exception yields String.Empty, the same as an item whose
        ''' text is empty.
        ''' </summary>
        Public Function VisListGetItemText(hItem As Long) As String Implements ISalTreeView.VisListGetItemText
            Try
                Return VisDropDownTreeView.VisListGetItemText(hItem)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListGetItemPicture", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Reads Text directly from the node; a Nothing node returns String.Empty instead of
        ''' throwing.
        ''' </summary>
        Public Function VisListGetItemText(hItem As TreeNode) As String
            If hItem IsNot Nothing Then
                Return hItem.Text
            End If
            Return String.Empty
        End Function

        ''' <summary>
        ''' On exception False is returned, which converts to 0 for this Long result.
        ''' </summary>
        Public Function VisListGetLevel(hItem As Long) As Long Implements ISalTreeView.VisListGetLevel
            Try
                Return VisDropDownTreeView.VisListGetLevel(hItem)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListGetItemPicture", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reads Level from the node directly; for a Nothing node the Nothing return converts to 0,
        ''' the same as a node whose Level is 0.
        ''' </summary>
        Public Function VisListGetLevel(hItem As TreeNode) As Long
            If hItem IsNot Nothing Then
                Return hItem.Level
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Number-based sibling navigation through VisDropDownTreeView, with 0 as the fallback on
        ''' exception.
        ''' </summary>
        Public Function VisListGetNextSiblingNumber(hItem As Long) As Long Implements ISalTreeView.VisListGetNextSiblingNumber
            Try
                Return VisDropDownTreeView.VisListGetNextSiblingNumber(hItem)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListGetItemPicture", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Previous-sibling counterpart of VisListGetNextSiblingNumber, also returning 0 on
        ''' exception.
        ''' </summary>
        Public Function VisListGetPrevSiblingNumber(hItem As Long) As Long Implements ISalTreeView.VisListGetPrevSiblingNumber
            Try
                Return VisDropDownTreeView.VisListGetPrevSiblingNumber(hItem)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListGetItemPicture", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Returns the parent's number for item hItem; 0 is returned after a traced exception.
        ''' </summary>
        Public Function VisListGetParentNumber(hItem As Long) As Long Implements ISalTreeView.VisListGetParentNumber
            Try
                Return VisDropDownTreeView.VisListGetParentNumber(hItem)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListGetItemPicture", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Takes no argument and asks VisDropDownTreeView for the root's number; an exception gives
        ''' 0.
        ''' </summary>
        Public Function VisListGetRootNumber() As Long Implements ISalTreeView.VisListGetRootNumber
            Try
                Return VisDropDownTreeView.VisListGetRootNumber()
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListGetItemPicture", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Navigates locally through NextNode instead of through VisDropDownTreeView, with a guard
        ''' that returns Nothing for a Nothing input.
        ''' </summary>
        Public Function VisListGetNextSibling(hItem As TreeNode) As TreeNode
            If hItem Is Nothing Then
                Return Nothing
            End If
            Return hItem.NextNode
        End Function

        ''' <summary>
        ''' Unlike the sibling lookups, the parent lookup goes through VisDropDownTreeView and is
        ''' wrapped in Try/Catch, returning Nothing on exception.
        ''' </summary>
        Public Function VisListGetParent(hItem As TreeNode) As TreeNode
            Try
                Return VisDropDownTreeView.VisListGetParent(hItem)
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListGetParent", "Exception occurred:  " & ex.Message, TraceLevel.[Error])
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Local navigation through PrevNode; a Nothing node short-circuits to Nothing before the
        ''' property is read.
        ''' </summary>
        Public Function VisListGetPrevSibling(hItem As TreeNode) As TreeNode
            If hItem Is Nothing Then
                Return Nothing
            End If
            Return hItem.PrevNode
        End Function

    End Class

End Namespace
