' A drop-down tree control: a combo box (cmbControl) sits on top of a tree view
' (VisDropDownTreeView), and the panel grows taller to show the tree when it opens. Most VisList
' methods pass the call to the inner tree view inside a Try. If the call fails, they trace the
' exception through SalTrace and return a fallback instead of throwing. Position helpers number
' items by walking NextVisibleNode from Items(0), so an index is a visible position, not a fixed
' id. Clicking or pressing a key in the combo opens the tree; Enter, double-click or losing focus
' shrinks the panel back to combo size.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Windows.Input
Imports System.Xml.Serialization
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf
Imports Elmerio.TD.Runtime.Windows.Design
Imports Elmerio.TD.Runtime.Windows.Behaviors

Namespace Windows
    Partial Public Class SalVisDropDownTreeView
        Inherits Emulation.SizeablePanel
        Implements ISalTreeView, ISalList
        ''' <summary>
        ''' Multiplier used by VisListSetIndent to turn an indent given in characters into the
        ''' tree's Indent units; it is only read in this file.
        ''' </summary>
        Private m_AverageFontWidth As Integer
        ''' <summary>
        ''' These delegates all take the same single WindowsMsgEventArgs argument and differ only by
        ''' name.
        ''' </summary>
        Public Delegate Sub ActivateFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub AnyEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub AppExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub AppStartupEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub ColumnSelectClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub CaptionDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub ClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub CloseFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub ContextMenuClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub CornerClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

        ''' <summary>
        ''' Returns the inner tree's root node, or Nothing if the call throws; the exception is
        ''' traced rather than passed to the caller.
        ''' </summary>
        Public Function VisListGetRoot() As Emulation.TreeNode
            Dim realRoot As Emulation.TreeNode
            Try
                realRoot = Me.VisDropDownTreeView.VisListGetRoot()
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListGetRoot", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                realRoot = Nothing
            End Try
            Return realRoot

        End Function
        ''' <summary>
        ''' Shared, so no drop-down instance is needed; it asks SalTreeView which tree owns the
        ''' given node.
        ''' </summary>
        Public Shared Function VisListGetTreeView(ByVal ndTreeNode As Emulation.TreeNode) As SalTreeView
            Return SalTreeView.GetTreeView(ndTreeNode)
        End Function
        ''' <summary>
        ''' Adds one child under a parent node through the inner tree and returns the new node, or
        ''' Nothing after a traced failure.
        ''' </summary>
        Public Function VisListLoadChild(ByVal hItemParent As Emulation.TreeNode, ByVal hPicNormal As Object, ByVal hPicSelect As Object, ByVal sText As String, ByVal nValue As Long, ByVal nItemFlags As Long) As Emulation.TreeNode
            Dim child As Emulation.TreeNode
            Try
                child = Me.VisDropDownTreeView.VisListLoadChild(hItemParent, hPicNormal, hPicSelect, sText, nValue, nItemFlags)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListLoadChild", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                child = Nothing
            End Try
            Return child

        End Function
        ''' <summary>
        ''' Same as VisListLoadChild but parent and result are numeric handles; 0 stands for
        ''' failure.
        ''' </summary>
        Public Function VisListLoadChildNumber(ByVal hItemParent As Long, ByVal hPicNormal As Object, ByVal hPicSelect As Object, ByVal sText As String, ByVal nValue As Long, ByVal nItemFlags As Long) As Long
            Dim childNum As Long
            Try
                childNum = Me.VisDropDownTreeView.VisListLoadChildNumber(hItemParent, hPicNormal, hPicSelect, sText, nValue, nItemFlags)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListLoadChild", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                childNum = 0
            End Try
            Return childNum
        End Function
        ''' <summary>
        ''' Four VisListLoadChildren overloads exist, differing only in the parent type (Long handle
        ''' or TreeNode) and the array family (StringArray/SalLongArray or
        ''' SalArray/SalNumericArray). Each loads the parallel text, value and flag arrays as
        ''' children, returns the inner tree's result, and returns 0 if the call throws.
        ''' </summary>
        Public Function VisListLoadChildren(ByVal hItemParent As Long, ByVal hPicNormal As Object, ByVal hPicSelect As Object, ByVal sText As SalSystem.StringArray, ByVal nValue As SalSystem.SalLongArray, ByVal nItemFlags As SalSystem.SalLongArray) As Long
            Dim lastNum As Long
            Try
                lastNum = Me.VisDropDownTreeView.VisListLoadChildren(hItemParent, hPicNormal, hPicSelect, sText, nValue, nItemFlags)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListLoadChildren", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                lastNum = 0
            End Try
            Return lastNum
        End Function
        ''' <summary>
        ''' TreeNode-parent form of the StringArray/SalLongArray overload; failure handling matches
        ''' the other overloads.
        ''' </summary>
        Public Function VisListLoadChildren(ByVal hItemParent As Emulation.TreeNode, ByVal hPicNormal As Object, ByVal hPicSelect As Object, ByVal sText As SalSystem.StringArray, ByVal nValue As SalSystem.SalLongArray, ByVal nItemFlags As SalSystem.SalLongArray) As Long
            Dim lastNum As Long
            Try
                lastNum = Me.VisDropDownTreeView.VisListLoadChildren(hItemParent, hPicNormal, hPicSelect, sText, nValue, nItemFlags)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListLoadChildren", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                lastNum = 0
            End Try
            Return lastNum
        End Function
        ''' <summary>
        ''' Generic-array form with a numeric parent handle; the arrays go to the inner tree
        ''' unchanged.
        ''' </summary>
        Public Function VisListLoadChildren(ByVal hItemParent As Long, ByVal hPicNormal As Object, ByVal hPicSelect As Object, ByVal sText As SalArray(Of String), ByVal nValue As SalNumericArray(Of SalLong), ByVal nItemFlags As SalNumericArray(Of SalLong)) As Long
            Dim lastNum As Long
            Try
                lastNum = Me.VisDropDownTreeView.VisListLoadChildren(hItemParent, hPicNormal, hPicSelect, sText, nValue, nItemFlags)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListLoadChildren", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                lastNum = 0
            End Try
            Return lastNum
        End Function
        ''' <summary>
        ''' Generic-array form with a TreeNode parent; returns 0 if the inner call throws.
        ''' </summary>
        Public Function VisListLoadChildren(ByVal hItemParent As Emulation.TreeNode, ByVal hPicNormal As Object, ByVal hPicSelect As Object, ByVal sText As SalArray(Of String), ByVal nValue As SalNumericArray(Of SalLong), ByVal nItemFlags As SalNumericArray(Of SalLong)) As Long
            Dim lastNum As Long
            Try
                lastNum = Me.VisDropDownTreeView.VisListLoadChildren(hItemParent, hPicNormal, hPicSelect, sText, nValue, nItemFlags)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListLoadChildren", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                lastNum = 0
            End Try
            Return lastNum
        End Function
        Public Function VisListLoadOutLine(ByVal sBlob As String) As Long
            SalTrace.WriteLine("SalVisDropDownTreeView", "VisListLoadOutLine", "Function Not Implemented For SalTreeView", TraceLevel.Warning)

        End Function
        Public Function VisListLoadSibling(ByVal hItemBefore As Long, ByVal hPicNormal As Object, ByVal hPicSelect As Object, ByVal sText As String, ByVal nValue As Long, ByVal nItemFlags As Long) As Long
            SalTrace.WriteLine("SalVisDropDownTreeView", "VisListLoadOutLine", "Function Not Implemented For SalTreeView", TraceLevel.Warning)
        End Function
        Public Function VisListLoadSibling(ByVal hItemBefore As Emulation.TreeNode, ByVal hPicNormal As Object, ByVal hPicSelect As Object, ByVal sText As String, ByVal nValue As Long, ByVal nItemFlags As Long) As Long
            SalTrace.WriteLine("SalVisDropDownTreeView", "VisListLoadOutLine", "Function Not Implemented For SalTreeView", TraceLevel.Warning)
        End Function
        ''' <summary>
        ''' Integer picture arguments are treated as resource ids: SalResource.GetResource turns
        ''' them into picture objects, then the Object overload does the work. VB picks this
        ''' overload only when both picture arguments are Integer.
        ''' </summary>
        Public Function VisListPromote(ByVal nIndex As Long, ByVal hPicNormal As Integer, ByVal hpicSelect As Integer) As Boolean
            Return Me.VisListPromote(nIndex, SalResource.GetResource(hPicNormal), SalResource.GetResource(hpicSelect))
        End Function
        ''' <summary>
        ''' Assigning Nothing to a Boolean yields False, so a traced failure reports False just as
        ''' an unsuccessful promote would.
        ''' </summary>
        Public Function VisListPromote(ByVal nIndex As Long, ByVal hPicNormal As Object, ByVal hPicSelect As Object) As Boolean
            Dim result As Boolean
            Try
                result = Me.VisDropDownTreeView.VisListPromote(nIndex, hPicNormal, hPicSelect)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListPromote", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                result = Nothing
            End Try
            Return result
        End Function
        ''' <summary>
        ''' Sets or clears the given flag bits on the item depending on bSet; a thrown exception is
        ''' traced and reported as False.
        ''' </summary>
        Public Function VisListSetFlags(ByVal hItem As Long, ByVal nItemFlags As Long, ByVal bSet As Boolean) As Boolean
            Dim result As Boolean
            Try
                result = Me.VisDropDownTreeView.VisListSetFlags(hItem, nItemFlags, bSet)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListSetFlags", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                result = Nothing
            End Try
            Return result
        End Function
        ''' <summary>
        ''' TreeNode form of VisListSetFlags, with the same False-on-exception result.
        ''' </summary>
        Public Function VisListSetFlags(ByVal hItem As Emulation.TreeNode, ByVal nItemFlags As Long, ByVal bSet As Boolean) As Boolean
            Dim result As Boolean
            Try
                result = Me.VisDropDownTreeView.VisListSetFlags(hItem, nItemFlags, bSet)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListSetFlags", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                result = Nothing
            End Try
            Return result
        End Function
        ''' <summary>
        ''' Indent is a character count scaled by m_AverageFontWidth. For example, nIndex 3 with an
        ''' average width of 7 gives Indent 21. It always returns True and has no Try, so an
        ''' exception from the Indent setter reaches the caller.
        ''' </summary>
        Public Function VisListSetIndent(ByVal nIndex As Long) As Boolean Implements ISalTreeView.VisListSetIndent
            Me.VisDropDownTreeView.Indent = nIndex * m_AverageFontWidth
            Return True
        End Function
        ''' <summary>
        ''' Numeric-handle form that lets the inner tree resolve the handle and apply the colour; it
        ''' returns False on a traced exception.
        ''' </summary>
        Public Function VisListSetItemColor(ByVal hItem As Long, ByVal ncolor As Long) As Boolean
            Dim result As Boolean
            Try
                result = Me.VisDropDownTreeView.VisListSetItemColor(hItem, ncolor)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListSetFlags", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                result = Nothing
            End Try
            Return result
        End Function
        ''' <summary>
        ''' Unlike the numeric form, this one sets BackColor on the node itself and does not call
        ''' the inner tree. A Nothing node returns False without throwing.
        ''' </summary>
        Public Function VisListSetItemColor(ByVal hItem As Emulation.TreeNode, ByVal ncolor As Long) As Boolean
            If (hItem Is Nothing) Then
                Return False
            Else
                ' The SAL colour value is converted to a System.Drawing.Color before it is
                ' assigned.
                Dim r As System.Drawing.Color = SalWindows.SalColorToDotNetColor(ncolor, 0)
                hItem.BackColor = r
                Return True
            End If
        End Function
        ''' <summary>
        ''' Sets text, value and flags in one call. Failure returns -1, not 0 or False, so callers
        ''' must test for -1.
        ''' </summary>
        Public Function VisListSetItemData(ByVal hItem As Integer, ByVal sText As String, ByVal nValue As Long, ByVal nItemFlags As Long) As Long
            Dim result As Long
            Try
                result = Me.VisDropDownTreeView.VisListSetItemData(hItem, sText, nValue, nItemFlags)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListSetItemData", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                result = -1
            End Try
            Return result
        End Function
        ''' <summary>
        ''' TreeNode form of VisListSetItemData; it also returns -1 when the inner call throws.
        ''' </summary>
        Public Function VisListSetItemData(ByVal hItem As Emulation.TreeNode, ByVal sText As String, ByVal nValue As Long, ByVal nItemFlags As Long) As Long
            Dim result As Long
            Try
                result = Me.VisDropDownTreeView.VisListSetItemData(hItem, sText, nValue, nItemFlags)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListSetItemData", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                result = -1
            End Try
            Return result
        End Function
        ''' <summary>
        ''' Sets or clears item flags through the inner tree according to bState; an exception is
        ''' traced and becomes False.
        ''' </summary>
        Public Function VisListSetItemFlags(ByVal hItem As Long, ByVal nItemFlags As Long, ByVal bState As Boolean) As Boolean
            Dim result As Boolean
            Try
                result = Me.VisDropDownTreeView.VisListSetItemFlags(hItem, nItemFlags, bState)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListSetItemFlags", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                result = Nothing
            End Try
            Return result
        End Function
        ''' <summary>
        ''' TreeNode form of VisListSetItemFlags, with the same False-on-exception result.
        ''' </summary>
        Public Function VisListSetItemFlags(ByVal hItem As Emulation.TreeNode, ByVal nItemFlags As Long, ByVal bState As Boolean) As Boolean
            Dim result As Boolean
            Try
                result = Me.VisDropDownTreeView.VisListSetItemFlags(hItem, nItemFlags, bState)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListSetItemFlags", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                result = Nothing
            End Try
            Return result
        End Function
        ''' <summary>
        ''' The Integer and Long forms turn the handle into a node with GetTreeItem, then call the
        ''' TreeNode overload. The lookup runs outside any Try, so only errors inside the TreeNode
        ''' overload are caught and traced.
        ''' </summary>
        Public Function VisListSetItemFont(ByVal hItem As Integer, ByVal nFont As Long) As Boolean
            Return VisListSetItemFont(CType(Me.VisDropDownTreeView.GetTreeItem(hItem), Emulation.TreeNode), nFont)
        End Function
        ''' <summary>
        ''' The Long handle is narrowed with CInt before the lookup; a value outside the Integer
        ''' range throws here.
        ''' </summary>
        Public Function VisListSetItemFont(ByVal hItem As Long, ByVal nFont As Long) As Boolean
            Return Me.VisListSetItemFont(CType(Me.VisDropDownTreeView.GetTreeItem(CInt(hItem)), Emulation.TreeNode), nFont)
        End Function

        ''' <summary>
        ''' Applies the font to the node through the inner tree and returns False if that call
        ''' throws.
        ''' </summary>
        Public Function VisListSetItemFont(ByVal hItem As Emulation.TreeNode, ByVal nFont As Long) As Boolean
            Dim result As Boolean
            Try
                result = Me.VisDropDownTreeView.VisListSetItemFont(hItem, nFont)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListSetItemFont", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                result = Nothing
            End Try
            Return result
        End Function
        ''' <summary>
        ''' Sets the normal and selected pictures for a numeric item handle; a thrown exception is
        ''' traced and becomes False.
        ''' </summary>
        Public Function VisListSetItemPicture(ByVal hItem As Long, ByVal hPicNormal As Object, ByVal hPicSelect As Object) As Boolean
            Dim result As Boolean
            Try
                result = Me.VisDropDownTreeView.VisListSetItemPicture(hItem, hPicNormal, hPicSelect)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListSetItemPicture", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                result = Nothing
            End Try
            Return result
        End Function
        ''' <summary>
        ''' TreeNode form of VisListSetItemPicture, with the same failure result.
        ''' </summary>
        Public Function VisListSetItemPicture(ByVal hItem As Emulation.TreeNode, ByVal hPicNormal As Object, ByVal hPicSelect As Object) As Boolean
            Dim result As Boolean
            Try
                result = Me.VisDropDownTreeView.VisListSetItemPicture(hItem, hPicNormal, hPicSelect)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListSetItemPicture", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                result = Nothing
            End Try
            Return result
        End Function
        ''' <summary>
        ''' Numeric-handle form that lets the inner tree find the item and set its text; it returns
        ''' False on exception.
        ''' </summary>
        Public Function VisListSetItemText(ByVal hItem As Long, ByVal sText As String) As Boolean
            Dim result As Boolean
            Try
                result = Me.VisDropDownTreeView.VisListSetItemText(hItem, sText)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListSetFlags", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                result = Nothing
            End Try
            Return result
        End Function
        ''' <summary>
        ''' Writes Text on the node itself without calling the inner tree; a Nothing node returns
        ''' False.
        ''' </summary>
        Public Function VisListSetItemText(ByVal hItem As Emulation.TreeNode, ByVal sText As String) As Boolean
            If (hItem Is Nothing) Then
                Return False
            Else
                hItem.Text = sText
                Return True
            End If
        End Function
        ''' <summary>
        ''' Stores the item's numeric value through the inner tree, resolving the item from a
        ''' numeric handle.
        ''' </summary>
        Public Function VisListSetItemValue(ByVal hItem As Long, ByVal nValue As Long) As Boolean
            Dim result As Boolean
            Try
                result = Me.VisDropDownTreeView.VisListSetItemValue(hItem, nValue)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListSetItemValue", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                result = Nothing
            End Try
            Return result
        End Function
        ''' <summary>
        ''' TreeNode form of VisListSetItemValue; a failure is traced and reported as False.
        ''' </summary>
        Public Function VisListSetItemValue(ByVal hItem As Emulation.TreeNode, ByVal nValue As Long) As Boolean
            Dim result As Boolean
            Try
                result = Me.VisDropDownTreeView.VisListSetItemValue(hItem, nValue)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListSetItemValue", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                result = Nothing
            End Try
            Return result
        End Function
        ''' <summary>
        ''' Expands the outline to the given level through the inner tree; an exception is traced
        ''' and reported as False.
        ''' </summary>
        Public Function VisListShowOutline(ByVal nLevel As Long) As Boolean Implements ISalTreeView.VisListShowOutline
            Dim result As Boolean
            Try
                result = Me.VisDropDownTreeView.VisListShowOutline(nLevel)
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "VisListShowOutline", "Exception occurred:  " & ex.Message, TraceLevel.Error)
                result = Nothing
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Backing store for the hItem property; nothing in this file reads or writes it except the
        ''' property itself.
        ''' </summary>
        Private m_hItem As Emulation.TreeNode

        Public Property hItem() As Emulation.TreeNode
            Get
                Return Me.m_hItem
            End Get
            Set(ByVal Value As Emulation.TreeNode)
                Me.m_hItem = Value
            End Set
        End Property

        ''' <summary>
        ''' Depth-first, pre-order collection into hItems. Each node is written at index
        ''' hItems.Count, just past the current end, and then its own children follow. For example,
        ''' a parent whose children are A (with A1 and A2) and B yields A, A1, A2, B.
        ''' </summary>
        Private Sub GetDescendents(ByVal hItem As Emulation.TreeNode, ByVal hItems As TreeNodeArray)

            For Each t As Emulation.TreeNode In hItem.Items
                hItems(hItems.Count) = t
                ' Recursion happens only for nodes that have children, so leaves end the descent.
                If t.Items.Count > 0 Then Me.GetDescendents(t, hItems)
            Next

        End Sub
        ''' <summary>
        ''' Same walk as the TreeNodeArray overload, filling a SalArray of nodes instead.
        ''' </summary>
        Private Sub GetDescendents(ByVal hItem As Emulation.TreeNode, ByVal hItems As SalArray(Of Emulation.TreeNode))

            For Each t As Emulation.TreeNode In hItem.Items
                hItems(hItems.Count) = t
                If t.Items.Count > 0 Then Me.GetDescendents(t, hItems)
            Next

        End Sub
        ''' <summary>
        ''' Counts visible nodes by following NextVisibleNode from Items(0), so collapsed branches
        ''' are not counted. For three visible nodes, the count starts at 1 and the loop raises it
        ''' to 2 and then 3.
        ''' </summary>
        Private Function GetRemainingItemCount() As Long
            Try
                Dim node As Emulation.TreeNode = CType(Me.VisDropDownTreeView.Items(0), Emulation.TreeNode)

                ' A missing first item means the tree shows nothing, so the count is 0.
                If node Is Nothing Then
                    Return 0
                ElseIf node.NextVisibleNode Is Nothing Then
                    Return 1
                Else

                    Dim count As Long = 1

                    While Not node.NextVisibleNode Is Nothing
                        count += 1
                        node = node.NextVisibleNode
                    End While

                    Return count
                End If
            Catch ex As Exception
                SalTrace.WriteLine("SalVisDropDownTreeView", "GetRemainingItemCount", ex.Message, System.Diagnostics.TraceLevel.Error)
            End Try

        End Function
        ''' <summary>
        ''' Maps a visible position to a node. Index 0 returns Items(0); index 2 steps twice and
        ''' returns the third visible node. A negative index returns Nothing, and an index past the
        ''' end stops at Nothing when the walk runs out.
        ''' </summary>
        Private Function FindNode(ByVal nIdx As Long) As Emulation.TreeNode
            Dim t As Emulation.TreeNode = Nothing
            Dim f As Long

            If nIdx >= 0 Then
                t = CType(Me.VisDropDownTreeView.Items(0), Emulation.TreeNode)

                For f = 0 To nIdx
                    ' The check comes before the step, so the loop advances exactly nIdx times.
                    If f = nIdx Then Exit For
                    t = t.NextVisibleNode
                    If t Is Nothing Then Exit For
                Next f
            End If
            Return t
        End Function

        ''' <summary>
        ''' Reverse of FindNode: it counts NextVisibleNode steps from Items(0) until it reaches
        ''' targetNode. The target must be visible and reachable from the first item for the walk to
        ''' end on it.
        ''' </summary>
        Protected Function FindNodeIdx(ByVal targetNode As Emulation.TreeNode) As Long
            Dim nodeIdx As Long = 0
            Dim t As Emulation.TreeNode = CType(Me.VisDropDownTreeView.Items(0), Emulation.TreeNode)

            While Not t Is targetNode
                t = t.NextVisibleNode
                nodeIdx += 1
            End While

            Return nodeIdx

        End Function

#Region "Construction Form Design - Open Combo/Close Combo Procedures"
#Region "Construction Design - Private Procedures"
        ''' <summary>
        ''' Toggles the drop-down: an open tree is closed. Otherwise the tree is shown with a
        ''' minimum height of 50 and the panel grows to fit it. For example, a tree height of 30
        ''' becomes 50, and a combo 21 high makes the panel 71 high.
        ''' </summary>
        Private Sub SetVisTreeViewProperties()          'SETS PROPERTIES FOR VISTREEVIEW
            If Me.VisDropDownTreeView.Visible Then
                SetVisTreeEqualsComboBox()
            Else
                Me.VisDropDownTreeView.Visible = True
                If Me.VisDropDownTreeView.Height < 50.0 Then
                    Me.VisDropDownTreeView.Height = 50
                End If
                SetVisTreeEqualsControl()
                BringWindowToTop()
            End If
        End Sub

        ''' <summary>
        ''' Closes the drop-down by resizing the panel to exactly the combo's size, which hides the
        ''' tree area.
        ''' </summary>
        Private Sub SetVisTreeEqualsComboBox()          'TERMINATES VISTREE VISIBLE PROPERTY TO SUPRESS REDRAW OF HEIGHT FROM PREVIOUS SETTINGS IF NECESSARY
            Me.VisDropDownTreeView.Visible = False         '   SET TO ORIGINAL COMBO HEIGHT AND WIDTH VALUES
            Me.Width = Me.cmbControl.Width
            Me.Height = Me.cmbControl.Height
        End Sub

        ''' <summary>
        ''' Opens the drop-down: the panel stays as wide as the combo and grows by the tree's height
        ''' so the tree shows below it.
        ''' </summary>
        Private Sub SetVisTreeEqualsControl()           'RESET PARENT CONTROL HEIGHT
            Me.VisDropDownTreeView.Visible = True
            Me.Width = Me.cmbControl.Width
            Me.Height = Me.cmbControl.Height + Me.VisDropDownTreeView.Height
        End Sub

        ''' <summary>
        ''' The selected node is also kept in cmbControl.Tag, so code reading the combo can get the
        ''' node and not just its text. Nothing changes when no node is selected.
        ''' </summary>
        Private Sub SetComboValue()                     'UI INTERFACE OUTPUT TO COMBOBOX
            '   TOGGLES VALUES BETWEEN TWO CONTROLS 
            If VisDropDownTreeView.SelectedNode IsNot Nothing Then
                cmbControl.Text = ""                            'CLEAR VALUE SO IT WILL DISPLAY AFTER CLOSING
                cmbControl.Text = Me.VisDropDownTreeView.SelectedNode.Text
                cmbControl.Tag = Me.VisDropDownTreeView.SelectedNode
            End If
        End Sub


#End Region

#Region "Construction Design - Event Handlers"
        ''' <summary>
        ''' Copies the text live as the selection moves, but it does not set Tag or close the tree;
        ''' only Enter or double-click does those.
        ''' </summary>
        Private Sub VisDropDownTreeView_AfterSelect(sender As Object, e As Emulation.TreeViewEventArgs) Handles VisDropDownTreeView.AfterSelect
            cmbControl.Text = e.Node.Text
        End Sub

        ''' <summary>
        ''' Asc 13 is the carriage-return character. The method has no Handles clause, so it runs
        ''' only if attached with AddHandler.
        ''' </summary>
        Private Sub VisDropDownTreeView_KeyPress(sender As Object, e As Emulation.KeyEventArgs)
            If Asc(e.KeyChar) = 13 Then          'UI CONTROL FOR ENTER KEY POPS DOWN COMBOBOXES
                SetComboValue()
                SetVisTreeEqualsComboBox()
            End If
        End Sub

        ''' <summary>
        ''' The value is committed before collapsing, so the combo shows the clicked node; there is
        ''' no Handles clause here either.
        ''' </summary>
        Private Sub VisDropDownTreeView_NodeMouseDoubleClick(sender As Object, e As EventArgs)
            SetComboValue()                                             'UI CONTROL FOR DOUBLECLICKING IN COMBOBOX CAUSES IT TO CLOSE
            SetVisTreeEqualsComboBox()
        End Sub

        ''' <summary>
        ''' Raises the panel's own LostFocus, then collapses without calling SetComboValue, so
        ''' leaving the tree does not change Tag.
        ''' </summary>
        Private Sub VisDropDownTreeView_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
            MyBase.OnLostFocus(e)
            SetVisTreeEqualsComboBox()          'REQUIRED FOR UI PERFORMANCE TO BLUR VISTREEVIEW IF FOCUS SHIFTS TO OTHER WINDOW
        End Sub

        ''' <summary>
        ''' Raises the panel's Click first, then toggles the drop-down, so a second click closes it.
        ''' </summary>
        Private Sub cmbControl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            MyBase.OnClick(e)
            SetVisTreeViewProperties()          'REQUIRED FOR ACCESSIBILITY IN UI TO CHANGE DEFAULT BEHAVIOR
        End Sub

        ''' <summary>
        ''' Handles PreviewKeyDown, so any key in the combo opens the tree, with no toggle and no 50
        ''' minimum. Focus then moves to the tree so arrow keys and Enter act on its nodes.
        ''' </summary>
        Private Sub cmbControl_KeyDown(sender As Object, e As Emulation.KeyEventArgs) Handles cmbControl.PreviewKeyDown
            MyBase.OnKeyDown(e)
            SetVisTreeEqualsControl()
            BringWindowToTop()
            VisDropDownTreeView.Select()
        End Sub

#End Region
#End Region

    End Class
End Namespace
