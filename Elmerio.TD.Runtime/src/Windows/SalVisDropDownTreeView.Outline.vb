' Exposes tree-view operations on this drop-down panel. Most members pass their arguments
' unchanged to the inner VisDropDownTreeView and turn any exception into a SalTrace entry at Error
' level under this class name and the method name. The failure value depends on the result type:
' False for Boolean, -1 for Long, Nothing for nodes and fonts. Shared members work on the node
' itself or call SalTreeView's shared helpers, so they need no panel instance. Index-based lookups
' go through this class's FindNode and FindNodeIdx. No call order is required between members.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Imports Elmerio.TD.Runtime.Wpf.Emulation

Namespace Windows
Partial Public Class SalVisDropDownTreeView
    Inherits SizeablePanel
    Implements ISalTreeView, ISalList

    '********************************************************************************
    '*  ISalTreeView Members
    '********************************************************************************

    Public Function Demote(nIndex As Long, hPicNormal As Object, hpicSelect As Object) As Boolean
        ' The catch below is the pattern used by every forwarding member in this class: the
        ' exception message goes to the trace and the caller sees only the failure value, so a
        ' genuine False from the inner tree and a thrown exception look the same unless the trace
        ' is read.
        Try
            Return VisDropDownTreeView.Demote(nIndex, hPicNormal, hpicSelect)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "Demote", e.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Mirrors Demote: the index and the picture pair go to the inner tree unchanged, and False
    ''' also stands for a caught exception.
    ''' </summary>
    Public Function Promote(nIndex As Long, hPicNormal As Object, hpicSelect As Object) As Boolean
        Try
            Return VisDropDownTreeView.Promote(nIndex, hPicNormal, hpicSelect)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "Promote", e.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The inner tree's Long result is returned as is. -1 comes from the catch here, so a caller
    ''' should test for a negative value rather than only for zero.
    ''' </summary>
    Public Function EnumChildren(hItem As TreeNode, hItems As TreeNodeArray) As Long
        Try
            Return VisDropDownTreeView.EnumChildren(hItem, hItems)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "EnumChildren", e.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Overload for the generic SalArray. Which overload runs depends on the static type of hItems;
    ''' the failure value is the same -1.
    ''' </summary>
    Public Function EnumChildren(hItem As TreeNode, hItems As SalSystem.SalArray(Of TreeNode)) As Long
        Try
            Return VisDropDownTreeView.EnumChildren(hItem, hItems)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "EnumChildren", e.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function


    ''' <summary>
    ''' Same shape as EnumChildren, with the same -1 result when the inner tree throws.
    ''' </summary>
    Public Function EnumDescendents(hItem As TreeNode, hItems As TreeNodeArray) As Long
        Try
            Return VisDropDownTreeView.EnumDescendents(hItem, hItems)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "EnumDescendents", e.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function


    ''' <summary>
    ''' Generic-array twin of the EnumDescendents above, chosen by the static type of hItems.
    ''' </summary>
    Public Function EnumDescendents(hItem As TreeNode, hItems As SalSystem.SalArray(Of TreeNode)) As Long
        Try
            Return VisDropDownTreeView.EnumDescendents(hItem, hItems)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "EnumDescendents", e.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' The node is given by numeric index, not by handle. Resolving the index is left entirely to
    ''' the inner tree.
    ''' </summary>
    Public Function Expand(nIndex As Long) As Boolean
        Try
            Return VisDropDownTreeView.Expand(nIndex)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "Expand", e.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same as Expand, but calls the inner tree's descendant variant. False also covers a caught
    ''' exception.
    ''' </summary>
    Public Function ExpandDescendents(nIndex As Long) As Boolean
        Try
            Return VisDropDownTreeView.ExpandDescendents(nIndex)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "ExpandDescendents", e.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    Public Function FreeChild(hItem As TreeNode) As Boolean
        SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "FreeChild", "Function not currently implemented.", TraceLevel.Warning)
        Return False
    End Function

    Public Function FreeDescendents(hItem As TreeNode) As Boolean
        SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "FreeDescendents", "Function not currently implemented.", TraceLevel.Warning)
        Return False
    End Function

    ''' <summary>
    ''' Instance variant that asks the inner tree. The shared GetItemColor below converts the node's
    ''' BackColor itself.
    ''' </summary>
    Public Function GetItemColor2(hItem As TreeNode) As Long
        Try
            Return VisDropDownTreeView.GetItemColor2(hItem)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "GetItemColor2", e.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Shared, so it works on any node without a panel instance. BackColor is converted with
    ''' COLOR_IndexWindow as the second argument. A Nothing node gives 0 and a thrown exception
    ''' gives -1, so the two outcomes stay apart.
    ''' </summary>
    Public Shared Function GetItemColor(hItem As TreeNode) As Long
        Try
            If hItem IsNot Nothing Then
                Return SalWindows.DotNetColorToSalColor(hItem.BackColor, SalWindows.COLOR_IndexWindow)
            Else
                Return 0
            End If
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "GetItemColor", e.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function


    ''' <summary>
    ''' The catch path returns False without resetting sText, nValue or nItemFlags. Callers should
    ''' read those ByRef outputs only after a True result.
    ''' </summary>
    Public Function GetItemData(hItem As TreeNode, ByRef sText As String, ByRef nValue As SalSystem.SalLong, ByRef nItemFlags As SalSystem.SalLong) As Boolean
        Try
            Return VisDropDownTreeView.GetItemData(hItem, sText, nValue, nItemFlags)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "GetItemData", e.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' On a caught exception -1 comes back. With a Long of -1 every bit is set, so a caller testing
    ''' flags with And would see every flag as present; check the result first.
    ''' </summary>
    Public Function GetItemFlags(hItem As TreeNode) As Long
        Try
            Return VisDropDownTreeView.GetItemFlags(hItem)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "GetItemFlags", e.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Forwards to the inner tree's GetFlags, a separate inner method from the one behind
    ''' GetItemFlags, with the same -1 failure value.
    ''' </summary>
    Public Function GetFlags(hItem As TreeNode) As Long
        Try
            Return VisDropDownTreeView.GetFlags(hItem)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "GetFlags", e.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Returns the node's own NodeFont object. Nothing is returned both for a Nothing node and when
    ''' reading the font throws.
    ''' </summary>
    Public Shared Function GetItemFont(hItem As TreeNode) As System.Drawing.Font
        Try
            If hItem IsNot Nothing Then
                Return hItem.NodeFont
            Else
                Return Nothing
            End If
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "GetItemFont", e.Message, TraceLevel.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Has no Try block, so any exception from FindNode reaches the caller, unlike most members
    ''' here.
    ''' </summary>
    Public Function GetItemHandle(nIndex As Long) As TreeNode
        Return FindNode(nIndex)
    End Function


    ''' <summary>
    ''' Same body as the shared GetItemText. Nothing yields String.Empty, so an empty result cannot
    ''' tell a missing node from a node whose text is empty.
    ''' </summary>
    Public Function GetItemText2(hItem As TreeNode) As String
        If hItem IsNot Nothing Then
            Return hItem.Text
        Else
            Return String.Empty
        End If
    End Function
    ''' <summary>
    ''' Shared twin of GetItemText2 with no exception handling, since it only reads Text.
    ''' </summary>
    Public Shared Function GetItemText(hItem As TreeNode) As String
        If hItem IsNot Nothing Then
            Return hItem.Text
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' For a Nothing node the If is skipped and control reaches End Function, so the Long default 0
    ''' is returned. Only an exception from FindNodeIdx gives -1.
    ''' </summary>
    Public Function GetItemIndex(hItem As TreeNode) As Long
        Try
            If hItem IsNot Nothing Then
                Return Me.FindNodeIdx(hItem)
            End If
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "GetItemIndex", e.Message, TraceLevel.Error)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' As with GetItemData, hPicNormal and hPicSelect are only meaningful after a True result; the
    ''' catch does not clear them.
    ''' </summary>
    Public Function GetItemPicture(hItem As TreeNode, ByRef hPicNormal As Object, ByRef hPicSelect As Object) As Boolean
        Try
            Return VisDropDownTreeView.GetItemPicture(hItem, hPicNormal, hPicSelect)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "GetItemPicture", e.Message, TraceLevel.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads Level from the node instead of asking the inner tree. A Nothing node falls through to
    ''' End Function and returns 0.
    ''' </summary>
    Public Function GetLevel2(hItem As TreeNode) As Long
        Try
            If hItem IsNot Nothing Then
                Return hItem.Level
            End If
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "GetLevel2", e.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Shared twin of GetLevel2, with the same 0 result for Nothing and -1 only on an exception.
    ''' </summary>
    Public Shared Function GetLevel(hItem As TreeNode) As Long
        Try
            If hItem IsNot Nothing Then
                Return hItem.Level
            End If
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "GetLevel", e.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function


    ''' <summary>
    ''' Reads NextNode from the node itself without consulting the inner tree. A Nothing argument
    ''' gives Nothing.
    ''' </summary>
    Public Function GetNextSibling(hItem As TreeNode) As TreeNode
        Try
            If hItem Is Nothing Then Return Nothing
            Return hItem.NextNode
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "GetNextSibling", e.Message, TraceLevel.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Works from the node alone, so a node from any tree gives an answer. Nothing in gives Nothing
    ''' out.
    ''' </summary>
    Public Function GetParent(hItem As TreeNode) As TreeNode
        Try
            If hItem Is Nothing Then Return Nothing
            ' A set ParentNode is returned at once. The descendant count below runs only for nodes
            ' without one.
            If hItem.ParentNode IsNot Nothing Then
                Return hItem.ParentNode
            End If

            ' Passing True counts descendants at every depth, not just direct children. A top-level
            ' node has no parent, so it returns Nothing whether or not it has children.
            Dim nodeCount As Integer = hItem.GetNodeCount(True)
            If (nodeCount > 0) Then
                Return Nothing
            End If


            ' ParentNode was already Nothing above, so a node with no descendants also gets
            ' Nothing here. Every path for a node without ParentNode therefore ends in Nothing,
            ' and only an exception from GetNodeCount adds a trace entry.
            Return hItem.ParentNode

        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "GetParent", e.Message, TraceLevel.Error)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Counterpart of GetNextSibling: it reads PrevNode directly, and Nothing in gives Nothing out.
    ''' </summary>
    Public Function GetPrevSibling(hItem As TreeNode) As TreeNode
        Try
            If hItem Is Nothing Then Return Nothing
            Return hItem.PrevNode
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "GetPrevSibling", e.Message, TraceLevel.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Takes no node. The inner tree decides what the root is, and Nothing also marks a caught
    ''' exception.
    ''' </summary>
    Public Function GetRoot() As TreeNode
        Try
            Return VisDropDownTreeView.GetRoot()
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "GetRoot", e.Message, TraceLevel.Error)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' DirectCast throws InvalidCastException when the node's TreeView is not a SalTreeView. The
    ''' catch turns that into Nothing. A TreeView that is Nothing passes through DirectCast as
    ''' Nothing without throwing.
    ''' </summary>
    Public Shared Function GetTreeView(ndTreeNode As TreeNode) As SalTreeView
        Try
            If ndTreeNode IsNot Nothing Then
                Return DirectCast(ndTreeNode.TreeView, SalTreeView)
            Else
                Return Nothing
            End If
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "GetTreeView", e.Message, TraceLevel.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the inner tree's node result. Nothing here can also mean the inner call threw.
    ''' </summary>
    Public Function LoadChild(hItemParent As TreeNode, hPicNormal As Object, hPicSelect As Object, sText As String, nValue As Long, nItemFlags As Long) As TreeNode
        Try
            Return VisDropDownTreeView.LoadChild(hItemParent, hPicNormal, hPicSelect, sText, nValue, nItemFlags)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "LoadChild", e.Message, TraceLevel.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The three arrays go to the inner tree without any length or null check in this wrapper.
    ''' </summary>
    Public Function LoadChildren(hItemParent As TreeNode, hPicNormal As Object, hPicSelect As Object, sText As SalSystem.StringArray, nValue As SalSystem.SalLongArray, nItemFlags As SalSystem.SalLongArray) As Long
        Try
            Return VisDropDownTreeView.LoadChildren(hItemParent, hPicNormal, hPicSelect, sText, nValue, nItemFlags)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "LoadChildren", e.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Generic-array overload of LoadChildren. It is chosen by the static types of the three
    ''' arrays, with the same -1 on failure.
    ''' </summary>
    Public Function LoadChildren(hItemParent As TreeNode, hPicNormal As Object, hPicSelect As Object, sText As SalSystem.SalArray(Of String), nValue As SalSystem.SalNumericArray(Of SalSystem.SalLong), nItemFlags As SalSystem.SalNumericArray(Of SalSystem.SalLong)) As Long
        Try
            Return VisDropDownTreeView.LoadChildren(hItemParent, hPicNormal, hPicSelect, sText, nValue, nItemFlags)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "LoadChildren", e.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as LoadChild, anchored on hItemBefore instead of a parent node.
    ''' </summary>
    Public Function LoadSibling(hItemBefore As TreeNode, hPicNormal As Object, hPicSelect As Object,
                           sText As String, nValue As Long, nItemFlags As Long) As TreeNode
        Try
            Return VisDropDownTreeView.LoadSibling(hItemBefore, hPicNormal, hPicSelect, sText, nValue, nItemFlags)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "LoadSibling", e.Message, TraceLevel.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Forwards to the inner tree's SetFlags. SetItemFlags below reaches a separate inner method
    ''' with the same argument shape.
    ''' </summary>
    Public Function SetFlags(hItem As TreeNode, nItemFlags As Long, bSet As Boolean) As Boolean
        Try
            Return VisDropDownTreeView.SetFlags(hItem, nItemFlags, bSet)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "SetFlags", e.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The indent value is passed through unchecked. A False result may come from the inner tree or
    ''' from a caught exception.
    ''' </summary>
    Public Function SetIndent(nIndent As Long) As Boolean
        Try
            Return VisDropDownTreeView.SetIndent(nIndent)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "SetIndent", e.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Instance variant that goes through this panel's inner tree. The shared SetItemColor below
    ''' uses SalTreeView's shared helper instead.
    ''' </summary>
    Public Function SetItemColor2(hItem As TreeNode, ncolor As Long) As Boolean
        Try
            Return VisDropDownTreeView.SetItemColor2(hItem, ncolor)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "SetItemColor2", e.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shared, so it calls SalTreeView's shared SetItemColor rather than this panel's inner tree
    ''' and accepts a node from any tree.
    ''' </summary>
    Public Shared Function SetItemColor(hItem As TreeNode, ncolor As Long) As Boolean
        Try
            Return SalTreeView.SetItemColor(hItem, ncolor)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "SetItemColor", e.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other setters it returns a Long. -1 marks a caught exception.
    ''' </summary>
    Public Function SetItemData(hItem As TreeNode, sText As String, nValue As Long, nItemFlags As Long) As Long
        Try
            Return VisDropDownTreeView.SetItemData(hItem, sText, nValue, nItemFlags)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "SetItemData", e.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' bState is handed to the inner tree as given. False also covers a caught exception.
    ''' </summary>
    Public Function SetItemFlags(hItem As TreeNode, nItemFlags As Long, bState As Boolean) As Boolean
        Try
            Return VisDropDownTreeView.SetItemFlags(hItem, nItemFlags, bState)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "SetItemFlags", e.Message, TraceLevel.Error)
            Return False
        End Try
    End Function
    Public Shared Function SetItemFont(hItem As TreeNode, nFont As Long) As Boolean
        Try
            ' The inner tree's SetItemFont returns False for Nothing and for a code other than
            ' one FONT_Enh* value, with no trace entry.
            Return SalTreeView.SetItemFont(hItem, nFont)
        Catch e As Exception
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "SetItemFont", e.Message, System.Diagnostics.TraceLevel.Error)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Pictures are passed as untyped Objects. Any type problem surfaces only as an exception
    ''' inside the inner tree, which becomes False here.
    ''' </summary>
    Public Function SetItemPicture(hItem As TreeNode, hPicNormal As Object, hPicSelect As Object) As Boolean
        Try
            Return VisDropDownTreeView.SetItemPicture(hItem, hPicNormal, hPicSelect)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "SetItemPicture", e.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Instance variant that goes through the inner tree. The shared SetItemText below writes Text
    ''' on the node directly.
    ''' </summary>
    Public Function SetItemText2(hItem As TreeNode, sText As String) As Boolean
        Try
            Return VisDropDownTreeView.SetItemText2(hItem, sText)
        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "SetItemText2", e.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shared and self-contained: it needs no inner tree and returns True once Text is assigned.
    ''' sText is not checked here.
    ''' </summary>
    Public Shared Function SetItemText(hItem As TreeNode, sText As String) As Boolean
        Try

            ' A Nothing node is rejected before any assignment, without a trace entry.
            If hItem Is Nothing Then Return False

            hItem.Text = sText

            Return True

        Catch e As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "SetItemText", e.Message, TraceLevel.Error)
            Return False
        End Try
    End Function
End Class
End Namespace
