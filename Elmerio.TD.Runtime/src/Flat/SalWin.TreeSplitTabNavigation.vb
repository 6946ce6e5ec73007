Namespace Flat
Partial Public NotInheritable Class SalWin
	Inherits Object

	#Region "SalTree"

	''' <summary>
	'''The SalTreeSetItemTextColor function sets the color of the tree-view item with the specified item handle to the specified RGB value. 
	''' </summary>
	''' <param name="handle">Specifies the window handle of the tree window. </param>
	''' <param name="itemNumber">Specifies the current item handle of the tree-view item. </param>
	''' <param name="value">Specifies the color, in RGB format. </param>
	''' <returns>Boolean value.</returns>
	''' <remarks>Return Values 
	''' The return value is TRUE for success or FALSE for failure.</remarks>
	<System.CLSCompliant(False)> _
	Public Shared Function SalTreeSetItemTextColor(ByVal handle As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal itemNumber As Long, ByVal value As Long) As Boolean
		' A null handle returns FALSE before any type test, so the control is never touched.
		If (handle Is Nothing) Then
			Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalTree", "Object is null", System.Diagnostics.TraceLevel.Warning)
			Return False
		Else
			' Item methods are called only on a SalTreeControl, and any other window kind returns
			' FALSE. The same guard pattern precedes every tree function below.
			If Not (TypeOf handle Is Elmerio.TD.Runtime.Windows.SalTreeControl) Then
				Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalTree", "Object is null", System.Diagnostics.TraceLevel.Warning)
				Return False
			Else
				Dim obj As Elmerio.TD.Runtime.Windows.SalTreeControl
				obj = CType(handle,Elmerio.TD.Runtime.Windows.SalTreeControl)
				' itemNumber and value pass through as Long. No colour range or handle check is
				' made in this wrapper.
				Return obj.SetItemTextColor(itemNumber, value)
			End If
		End If
	End Function

	''' <summary>
	'''The SalTreeSetItemImage function reads an image from a file and puts that image in an item in the tree view. If something else is in the image list for that item, it is replaced. 
	''' </summary>
	''' <param name="handle">Specifies the window handle of the tree window. </param>
	''' <param name="itemNumber">Specifies the current item handle of the tree-view item that receives the selected image or state. A value of 0 is reserved and should not be used here. </param>
	''' <param name="selected"> Specifies whether the image to load is a "selected" image to there is a non-highlighted image for non-selected items (state = FALSE). </param>
	''' <param name="path">Specifies the file containing the image. 
	''' State images should be 16 x 16, icons 32 x 32, and are .bmp format. Icons may be .ico format (exchange by extension). </param>
	''' <returns>Boolean value.</returns>
	''' <remarks>Return Values 
	''' The return value is TRUE for success or FALSE for failure. </remarks>
	<System.CLSCompliant(False)> _
	Public Shared Function SalTreeSetItemImage(ByVal handle As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal itemNumber As Long, ByVal selected As Boolean, ByVal path As String) As Boolean
		If (handle Is Nothing) Then
			Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalTree", "Object is null", System.Diagnostics.TraceLevel.Warning)
			Return False
		Else
			If Not (TypeOf handle Is Elmerio.TD.Runtime.Windows.SalTreeControl) Then
				Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalTree", "Object is null", System.Diagnostics.TraceLevel.Warning)
				Return False
			Else
				Dim obj As Elmerio.TD.Runtime.Windows.SalTreeControl
				obj = CType(handle,Elmerio.TD.Runtime.Windows.SalTreeControl)
				' path is not checked here. The file's existence and format are left to
				' SetItemImage.
				Return obj.SetItemImage(itemNumber, selected, path)
			End If
		End If
	End Function

	''' <summary>
	'''The SalTreeSetItemImageFromResource function loads an image resource from the high-order word of the hImage into the image list of the given tree view and to attach it to selected item. 
	'''If something else is in the image list for that item, it is replaced. 
	''' </summary>
	''' <param name="handle">Specifies the window handle of the tree window. </param>
	''' <param name="itemNumber">Specifies the current item handle of the tree-view item that receives the selected image or state. A value of 0 is reserved and should not be used here. </param>
	''' <param name="selected"> Specifies whether the image to load is a "selected" image to there is a non-highlighted image for non-selected items (state = FALSE). </param>
	''' <param name="img">Specifies the handle to an image resource. Must be the icon type. State images only should be 16 x 16 bitmaps, icons 32 x 32. 
	''' Use hImage = DialogHandle(hDlm, bmp.name). </param>
	''' <returns>Boolean value.</returns>
	''' <remarks>Return Values 
	''' The return value is TRUE for success or FALSE for failure. </remarks>
	<System.CLSCompliant(False)> _
	Public Shared Function SalTreeSetItemImageFromResource(ByVal handle As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal itemNumber As Long, ByVal selected As Boolean, ByVal img As Object) As Boolean
		If (handle Is Nothing) Then
			Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalTree", "Object is null", System.Diagnostics.TraceLevel.Warning)
			Return False
		Else
			If Not (TypeOf handle Is Elmerio.TD.Runtime.Windows.SalTreeControl) Then
				Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalTree", "Object is null", System.Diagnostics.TraceLevel.Warning)
				Return False
			Else
				' TypeOf is False for Nothing as well as for any non-Image object, so a missing
				' image is rejected here with its own trace message and never reaches the control.
				If Not (TypeOf img Is System.Drawing.Image) Then
					Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalTree", "Image not valid", System.Diagnostics.TraceLevel.Warning)
					Return False
				Else
					Dim obj As Elmerio.TD.Runtime.Windows.SalTreeControl
					obj = CType(handle,Elmerio.TD.Runtime.Windows.SalTreeControl)
					' The cast cannot fail here, because the TypeOf check above has already proven
					' that img is an Image.
					Return obj.SetItemImageFromResource(itemNumber, selected, CType(img,System.Drawing.Image))
				End If
			End If
		End If
	End Function

	''' <summary>
	'''The SalTreeSetItemTooltip function sets additional tooltip/balloon tip text for the named tree view. 
	''' </summary>
	''' <param name="handle">Specifies the window handle of the tree window. </param>
	''' <param name="itemNumber">Specifies the current item handle of the tree-view item. </param>
	''' <param name="tip">Specifies the value of the item configured in Elmerio Designer</param>
	''' <returns>Boolean value.</returns>
	''' <remarks>Return Values 
	''' The return value is TRUE for success or FALSE for failure. 
	''' </remarks>
	<System.CLSCompliant(False)> _
	Public Shared Function SalTreeSetItemTooltip(ByVal handle As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal itemNumber As Long, ByVal tip As String) As Boolean
		If (handle Is Nothing) Then
			Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalTree", "Object is null", System.Diagnostics.TraceLevel.Warning)
			Return False
		Else
			If Not (TypeOf handle Is Elmerio.TD.Runtime.Windows.SalTreeControl) Then
				Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalTree", "Object is null", System.Diagnostics.TraceLevel.Warning)
				Return False
			Else
				Dim obj As Elmerio.TD.Runtime.Windows.SalTreeControl
				obj = CType(handle,Elmerio.TD.Runtime.Windows.SalTreeControl)
				' A null or empty tip is passed through unchanged.
				Return obj.SetItemTooltip(itemNumber, tip)
			End If
		End If
	End Function

	''' <summary>
	'''The SalTreeMoveDownItem function moves the current item down one position within the tree. If the item is the last item within its level, it moves to the first position of the next level. 
	''' </summary>
	''' <param name="handle">Specifies the window handle of the tree window. </param>
	''' <param name="index">Specifies the current item handle of the tree-view item. A value of 0 is reserved and should not be used here. Tree can find the highest level item if context item is empty.</param>
	''' <returns>Boolean value.</returns>
	''' <remarks>Return Values 
	''' The return value is TRUE for success or FALSE for failure. 
	''' </remarks>
	Public Shared Function SalTreeMoveDownItem(ByVal handle As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal index As Long) As Boolean
		If (handle Is Nothing) Then
		 	Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalTreeMoveDownItem", "Object is null", System.Diagnostics.TraceLevel.Warning)
		 	Return False
		Else
			If Not (TypeOf handle Is Elmerio.TD.Runtime.Windows.SalTreeControl) Then
		 	 	Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalTreeMoveDownItem", "Object is not tree", System.Diagnostics.TraceLevel.Warning)
		  		Return False
			Else
				Dim obj As Elmerio.TD.Runtime.Windows.SalTreeControl
				obj = CType(handle,Elmerio.TD.Runtime.Windows.SalTreeControl)
		  		' CType from Long to Integer is overflow-checked under default project settings.
		  		' An item handle above 2147483647 or below -2147483648 raises OverflowException
		  		' here rather than reaching MoveItem as a wrapped value. False selects the
		  		' downward move.
		  		Return obj.MoveItem(CType(index,Integer), False)
			End If
		End If
	End Function

	''' <summary>
	'''The SalTreeMoveUpItem function moves the current item up one position within the tree hierarchy. If the item is the first item within its level, it moves to the last position of the previous level. If the item has no parent item, nothing is done. 
	''' </summary>
	''' <param name="handle">Specifies the window handle of the tree window. </param>
	''' <param name="index">Specifies the current item handle of the tree-view item. A value of 0 is reserved and should not be used here.</param>
	''' <returns>Boolean value.</returns>
	''' <remarks>Return Values 
	''' The return value is TRUE for success or FALSE for failure. 
	''' </remarks>
	Public Shared Function SalTreeMoveUpItem(ByVal handle As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal index As Long) As Boolean
        If (handle Is Nothing) Then
			Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalTreeMoveUpItem", "Object is null", System.Diagnostics.TraceLevel.Warning)
			Return False
        Else
	 	 	If Not (TypeOf handle Is Elmerio.TD.Runtime.Windows.SalTreeControl) Then
	 	 		Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalTreeMoveUpItem", "Object is not tree", System.Diagnostics.TraceLevel.Warning)
	 	 		Return False
			Else
		  		Dim obj As Elmerio.TD.Runtime.Windows.SalTreeControl
		   		obj = CType(handle,Elmerio.TD.Runtime.Windows.SalTreeControl)
				' This is the same narrowing as the move-down call, so an index outside the Int32
				' range throws OverflowException before MoveItem runs. True selects the upward
				' move in the shared MoveItem routine.
				Return obj.MoveItem(CType(index,Integer), True)
			End If
		End If
	End Function

	''' <summary>
	'''The SalTreePromoteItem function moves the specified item to the left within the tree view. Flat Tree is only one level so function is not utilized within the code. 
	''' </summary>
	''' <param name="handle">Specifies the window handle of the tree window. </param>
	''' <param name="index">Specifies the current item handle of the tree-view item. </param>
	'''<returns>Boolean value.</returns>
	'''<remarks>Return Values 
	''' The return value is TRUE for success or FALSE for failure. 
	''' </remarks>
	Public Shared Function SalTreePromoteItem(ByVal handle As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal index As Long) As Boolean
	  	If (handle Is Nothing) Then
	  		Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalTreePromoteItem", "Object is null", System.Diagnostics.TraceLevel.Warning)
	   		Return False
		Else
			If Not (TypeOf handle Is Elmerio.TD.Runtime.Windows.SalTreeControl) Then
				Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalTreePromoteItem", "Object is not tree", System.Diagnostics.TraceLevel.Warning)
				Return False
			Else
				Dim obj As Elmerio.TD.Runtime.Windows.SalTreeControl
				obj = CType(handle,Elmerio.TD.Runtime.Windows.SalTreeControl)
				' The Long handle is narrowed to Integer. Outside the Int32 range this conversion
				' throws instead of returning a result.
				Return obj.PromoteItem(CType(index,Integer))
			End If
		End If
	End Function

	''' <summary>
	'''The SalTreeDemoteItem function moves an item or a group of items to the right in the tree view. Flat Tree is only one level so function is not utilized within the code. 
	''' </summary>
	''' <param name="handle">Specifies the window handle of the tree window. </param>
	''' <param name="index">Specifies the current item handle of the tree-view item. </param>
	'''<returns>Boolean value.</returns>
	'''<remarks>Return Values 
	''' The return value is TRUE for success or FALSE for failure. 
	''' </remarks>
	Public Shared Function SalTreeDemoteItem(ByVal handle As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal index As Long) As Boolean
	  	If (handle Is Nothing) Then
	  		Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalTreeDemoteItem", "Object is null", System.Diagnostics.TraceLevel.Warning)
	   		Return False
		Else
			If Not (TypeOf handle Is Elmerio.TD.Runtime.Windows.SalTreeControl) Then
			   	Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalTreeDemoteItem", "Object is not tree", System.Diagnostics.TraceLevel.Warning)
				Return False
		   	Else
				Dim obj As Elmerio.TD.Runtime.Windows.SalTreeControl
				obj = CType(handle,Elmerio.TD.Runtime.Windows.SalTreeControl)
			   	' This uses the same Int32 narrowing as promote, so values outside that range
			   	' throw OverflowException.
			   	Return obj.DemoteItem(CType(index,Integer))
			End If
		End If
	End Function

	''' <summary>
	'''The SalTreeDragDropItem function moves or copies an item between two tree views. Also the function can copy and move a structure between two trees. For copy and move operations, the application can specify a different window to act as the source and destination for the item transfer. 
	''' </summary>
	''' <param name="srcTree">Specifies the window handle of the tree window.</param>
	''' <param name="srcIndex">Specifies the window handle of the target tree window.</param>
	''' <param name="dstTree">Specifies the current item handle of the source tree window's tree-view item. A value of 0 is reserved and should not be used here.</param>
	''' <param name="dstIndex">Specifies the current item handle to determine the position within the drop tree window for the item transfer. The destination item is placed below the destination item. If the value is empty, the item is transferred to the first position in the tree. Possible values are empty or an actual current item handle of the destination tree window.</param>
	''' <param name="flag">Specifies the processing type. Possible values are: 
	'''Value 0 Processing type: Copy Meaning Transfers the item and its subordinate items to a new item in the tree view. The SalTreeDragDropItem function assigns the handle of the newly created items to their associated index. 
	'''Value 1 Processing type: Move Meaning Moves the item and its subordinate items to a new item in the tree view. The source and destination tree windows can be different or the same. If both tree windows are the same, the item is moved within the tree. If the hWnd is different, the item is removed from the original tree and added to the destination tree. 
	'''Value 2 Processing type: Structure Copy Meaning Creates an identical structure of the item and its subordinate items in the destination tree. No window text, image numbers, or nPTextType values are copied. 
	'''Value 3 Processing type: Structure Move Meaning Moves the structure of the item and its subordinate items to the destination tree. No window text, image numbers, or nPTextType values are moved(Windows only).</param>
	'''<returns>Boolean value.</returns>
	'''<remarks>Return Values 
	''' The return value is TRUE for success or FALSE for failure.</remarks>
	Public Shared Function SalTreeDragDropItem(ByVal srcTree As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal srcIndex As Long, ByVal dstTree As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal dstIndex As Long, ByVal flag As Long) As Boolean
        ' Both trees must be present. OrElse stops at the first null, and no transfer is attempted
        ' for either side.
        If ((srcTree Is Nothing) OrElse (dstTree Is Nothing)) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalTreeDragDropItem", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        Else
            ' Source and destination must both be tree controls, including the case where the same
            ' window is passed for both.
            If (Not (TypeOf srcTree Is Elmerio.TD.Runtime.Windows.SalTreeControl) OrElse Not (TypeOf dstTree Is Elmerio.TD.Runtime.Windows.SalTreeControl)) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalTreeDragDropItem", "Object is not tree", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                ' srcIndex, dstIndex and flag pass through as Long with no range check in this
                ' wrapper. The handling of flag values 0 to 3 is left to DragDropItem.
                Return Elmerio.TD.Runtime.Windows.SalTreeControl.DragDropItem(DirectCast(srcTree, Elmerio.TD.Runtime.Windows.SalTreeControl), srcIndex, DirectCast(dstTree, Elmerio.TD.Runtime.Windows.SalTreeControl), dstIndex, flag)
            End If
        End If
    End Function
    #End Region 'SalTree

    #Region "SalVisual"
    ''' <summary>
    ''' Use the Vis argument with one of the following togglers, use:
    ''' 0 - return the current splitter orientation
    ''' 1 - return TRUE if the splitter orientation is vertical and
    '''	FALSE if the splitter orientation is horizontal
    ''' 2 - to set the splitter orientation vertical
    ''' 3 - to set the splitter orientation horizontal
    '''	Note: If you call VisSplitGetOrientation(Vis, 1), VisSplitGetOrientation(Vis, 2), or VisSplitGetOrientation(Vis, 3) to set the 
    '''	orientation of the splitter window, the argument is not used in the ToolBuilder Runtime Library and is retained strictly for compatibility with the older Elmerio Visual ToolBuilder for Windows.
    ''' </summary>
    ''' <param name="arg0">ISalWindow</param>
    ''' <returns></returns>
    ''' <remarks>Windows Only</remarks>
    Public Shared Function VisSplitGetOrientation(ByVal arg0 As Elmerio.TD.Runtime.Windows.ISalWindow) As Integer
        If (arg0 Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "VisSplitGetOrientation", "Object is null", System.Diagnostics.TraceLevel.Warning)
            ' -1 marks a null window, so a caller can tell it apart from the 0 and 1 orientation
            ' results.
            Return -1
        Else
            If Not (TypeOf arg0 Is Elmerio.TD.Runtime.Windows.SalSplitterForm) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "VisSplitGetOrientation", "Object is not of the correct type", System.Diagnostics.TraceLevel.Warning)
                ' -1 also covers a window that is not a SalSplitterForm.
                Return -1
            Else
                Dim splitter As Elmerio.TD.Runtime.Windows.Splitter =
                    DirectCast(DirectCast(arg0, Elmerio.TD.Runtime.Windows.SalSplitterForm).Splitter, Elmerio.TD.Runtime.Windows.Splitter)

                ' Any splitter that is not vertical reports 0, so the result is always 1, 0 or -1.
                If splitter.Vertical Then Return 1
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' When called the dragged divider moves with the mouse
    ''' </summary>
    ''' <param name="arg0">ISalWindow</param>
    ''' <returns></returns>
    ''' <remarks>Windows Only</remarks>
    Public Shared Function VisSplitMoveToDragPos(ByVal arg0 As Elmerio.TD.Runtime.Windows.ISalWindow) As Integer
        If (arg0 Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "VisSplitMoveToDragPos", "Object is null", System.Diagnostics.TraceLevel.Warning)
            ' A null window gives -1, as in VisSplitGetOrientation, and 0 is the only other
            ' result.
            Return -1
        Else
            If Not (TypeOf arg0 Is Elmerio.TD.Runtime.Windows.SalSplitterForm) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "VisSplitMoveToDragPos", "Object is not of the correct type", System.Diagnostics.TraceLevel.Warning)
                Return -1
            Else
                Dim splitter As Elmerio.TD.Runtime.Windows.Splitter =
                    DirectCast(DirectCast(arg0, Elmerio.TD.Runtime.Windows.SalSplitterForm).Splitter, Elmerio.TD.Runtime.Windows.Splitter)

                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' For window splitters configured to resize the child windows you can use this function to over write the behavior and resize the child windows 
    ''' before the end of the 'SplitterMoved' event of the splitter ends.
    ''' </summary>
    ''' <param name="arg0">ISalWindow</param>
    ''' <remarks>Windows Only</remarks>
    Public Shared Sub VisSplitResizeObjects(ByVal arg0 As Elmerio.TD.Runtime.Windows.ISalWindow)
        ' This is a Sub, so a null or wrong-type window only leaves a trace entry and the caller
        ' gets no failure result.
        If (arg0 Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "VisSplitMoveToDragPos", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return
        End If
        If Not (TypeOf arg0 Is Elmerio.TD.Runtime.Windows.SalSplitterForm) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "VisSplitMoveToDragPos", "Object is not of the correct type", System.Diagnostics.TraceLevel.Warning)
            Return
        End If

        Dim splitter As Elmerio.TD.Runtime.Windows.Splitter =
                    DirectCast(DirectCast(arg0, Elmerio.TD.Runtime.Windows.SalSplitterForm).Splitter, Elmerio.TD.Runtime.Windows.Splitter)
    End Sub

    ''' <summary>
    ''' Use the Flag argument to specify whether the specified window is assigned as the left pane of the splitter, the right pane of the splitter.
    ''' 0 - Specifies the window as the top pane of the splitter
    ''' 1 - Specifies the window as the bottom pane of the splitter
    ''' Note: If you are using VisSplitSetChild to set the direction of the splitter window, the flag argument is not used in the ToolBuilder Runtime Library 
    ''' and is retained strictly for compatibility with the older Elmerio Visual ToolBuilder for Windows products. This function is used to change the contents 
    ''' of the top, left, and bottom panes of the splitter. 
    ''' </summary>
    ''' <param name="arg0">obj</param>
    ''' <param name="win">ISalWindow</param>
    ''' <returns></returns>
    ''' <remarks>Windows Only</remarks>
    Public Shared Function VisSplitSetChild(ByVal arg0 As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal flag As Boolean, ByVal win As Elmerio.TD.Runtime.Windows.ISalWindow) As Elmerio.TD.Runtime.Windows.ISalWindow
        ' Nothing is the failure result for every invalid input, so callers must test the returned
        ' handle rather than a Boolean.
        If (arg0 Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "VisSplitSetChild", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return Nothing
        Else
            If Not (TypeOf arg0 Is Elmerio.TD.Runtime.Windows.SalSplitterForm) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "VisSplitSetChild", "Object is not of the correct type", System.Diagnostics.TraceLevel.Warning)
                Return Nothing
            Else
                ' Unlike the other splitter functions, this one also requires the child window. A
                ' null child returns Nothing rather than a handle.
                If (win Is Nothing) Then
                    Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "VisSplitSetChild", "window is null", System.Diagnostics.TraceLevel.Warning)
                    Return Nothing
                Else
                    Dim splitter As Elmerio.TD.Runtime.Windows.Splitter =
                     DirectCast(DirectCast(arg0, Elmerio.TD.Runtime.Windows.SalSplitterForm).Splitter, Elmerio.TD.Runtime.Windows.Splitter)

                    ' On success the caller gets back the same window it passed in. flag is not
                    ' read.
                    Return win
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' If the splitter is configured to resize the child windows with the splitter you can use this function to cancel that behavior and set the splitter back to 
    ''' the default position and from then on resize the parent relative to the splitter.
    ''' </summary>
    ''' <param name="arg0">ISalWindow</param>
    ''' <returns></returns>
    ''' <remarks>Windows Only</remarks>
    Public Shared Function VisSplitTileToParent(ByVal arg0 As Elmerio.TD.Runtime.Windows.ISalWindow) As Boolean
        If (arg0 Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "VisSplitMoveToDragPos", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        Else
            If Not (TypeOf arg0 Is Elmerio.TD.Runtime.Windows.SalSplitterForm) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "VisSplitMoveToDragPos", "Object is not of the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                Dim splitter As Elmerio.TD.Runtime.Windows.Splitter =
                    DirectCast(DirectCast(arg0, Elmerio.TD.Runtime.Windows.SalSplitterForm).Splitter, Elmerio.TD.Runtime.Windows.Splitter)

                ' Any SalSplitterForm gives TRUE. FALSE comes only from a null or non-splitter
                ' window.
                Return True
            End If
        End If
    End Function

#End Region 'SalVisual

#Region "SalTab"

    ''' <summary>
    ''' Using this function you hide the pages of a tab window control. See VisTabHidePage in the Visual ToolBuilder language Reference; Chapter 6.
	''' The order matches the Order of pages in Elmerio Designer Add Windows.
    ''' </summary>
    ''' <param name="arg0">ISalWindow</param>
    ''' <param name="arg1">Integer index</param>
    ''' <returns>Boolean</returns>
    Public Shared Function SalTabHidePage(ByVal arg0 As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal arg1 As Long) As Boolean
        ' Null is tested first so the trace can report it separately from a wrong window type.
        If (arg0 Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalTabHidePage", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        Else
            ' Only a SalTabControl is accepted, and any other window returns FALSE.
            If Not (TypeOf arg0 Is Elmerio.TD.Runtime.Windows.SalTabControl) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalTabHidePage", "Object is not of the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                ' arg1 reaches HidePage as Long with no range check here, so an out-of-range index
                ' is left to the tab control.
                Return DirectCast(arg0, Elmerio.TD.Runtime.Windows.SalTabControl).HidePage(arg1)
            End If
        End If
    End Function

    ''' <summary>
    ''' Using this function you show the pages of a tab window control. See VisTabShowPage in the Visual ToolBuilder language Reference; Chapter 6
	''' The order matches the Order of pages in Elmerio Designer Add Windows.
    ''' </summary>
    ''' <param name="arg0">ISalWindow</param>
    ''' <param name="arg1">Integer index</param>
    ''' <returns>Boolean</returns>
    Public Shared Function SalTabShowPage(ByVal arg0 As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal arg1 As Long) As Boolean
        If (arg0 Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalTabShowPage", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        Else
            If Not (TypeOf arg0 Is Elmerio.TD.Runtime.Windows.SalTabControl) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalTabShowPage", "Object is not of the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                ' As with HidePage, the index is passed through unchecked.
                Return DirectCast(arg0, Elmerio.TD.Runtime.Windows.SalTabControl).ShowPage(arg1)
            End If
        End If
    End Function

    ''' <summary>
    ''' Using this function you can retreave the number of pages on a tab control.
    ''' </summary>
    ''' <param name="arg0">ISalWindow</param>
    ''' <returns>long</returns>
    Public Shared Function SalTabPageCount(ByVal arg0 As Elmerio.TD.Runtime.Windows.ISalWindow) As Long
        If (arg0 Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalTabPageCount", "Object is null", System.Diagnostics.TraceLevel.Warning)
            ' A null or non-tab window also yields 0, the same value as a tab control with no
            ' pages, so 0 alone does not show that the call failed.
            Return 0
        Else
            If Not (TypeOf arg0 Is Elmerio.TD.Runtime.Windows.SalTabControl) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalTabPageCount", "Object is not of the correct type", System.Diagnostics.TraceLevel.Warning)
                Return 0
            Else
                ' PageCount is widened to the Long return type, and widening never overflows.
                Return CType(DirectCast(arg0, Elmerio.TD.Runtime.Windows.SalTabControl).PageCount, Long)
            End If
        End If
    End Function

    ''' <summary>
    ''' Use this function to add a new tab page at a specified index in a tab control. This function is only required when the tab wnidow is created empty. 
    ''' Please note the following: 
    '''	If the index of the page to be added is greater than the current number of tab pages maintained by the Tab window control, this function returns FALSE
    '''	and no new page is added. 
    '''	If the index of the page to be added is equal to the current number of tab pages maintained by the Tab window control, a new tab page is appended to the Tab window control. 
    '''	If the index of the page to be added is less than the current number of tab pages maintained by the Tab window control, a new tab page is added at the specified 
    '''	index in the Tab window control, and the pages following it are pushed down by one index number. 
    '''	When a new tab page is added, it is given a name based on its index. The name given to the tab page does not get translated.
    ''' </summary>
    ''' <param name="arg0">ISalWindow</param>
    ''' <param name="arg1">long index of the tab page to be added</param>
    ''' <param name="arg2">string resourceID (Id in Elmerio's String Dictionary) Used to store the string associated </param>
    ''' <returns>Boolean</returns>
    Public Shared Function SalTabAddPage(ByVal arg0 As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal arg1 As Long, ByVal arg2 As String) As Boolean
        If (arg0 Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalTabAddPage", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        Else
            If Not (TypeOf arg0 Is Elmerio.TD.Runtime.Windows.SalTabControl) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalTabAddPage", "Object is not of the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                ' The index and the string ID pass through unchanged. The insertion rules in the
                ' summary are applied by AddPage, not by this wrapper.
                Return DirectCast(arg0, Elmerio.TD.Runtime.Windows.SalTabControl).AddPage(arg1, arg2)
            End If
        End If
    End Function

    ''' <summary>
    ''' Use this function to add a new tab page at a specified index in a tab control. This function is only required when the tab wnidow is created empty. 
    ''' Please note the following: 
    '''	If the index of the page to be added is greater than the current number of tab pages maintained by the Tab window control, this function returns FALSE
    '''	and no new page is added. 
    '''	If the index of the page to be added is equal to the current number of tab pages maintained by the Tab window control, a new tab page is appended to the Tab window control. 
    '''	If the index of the page to be added is less than the current number of tab pages maintained by the Tab window control, a new tab page is added at the specified 
    '''	index in the Tab window control, and the pages following it are pushed down by one index number. 
    '''	When a new tab page is added, it is given a name based on its index. The name given to the tab page does not get translated.
    ''' </summary>
    ''' <param name="arg0">ISalWindow</param>
    ''' <param name="arg1">long index of the tab page to be added</param>
    ''' <param name="arg2">string the name of the page</param>
    ''' <param name="arg3">Use this argument to associate an image file with the newly added tab page. Specify the complete path of the image file.</param>
    ''' <param name="arg4">Specifies the text that appears as a tooltip text when the cursor is placed on the newly added tab page.</param>
    ''' <returns>Boolean</returns>
    Public Shared Function SalTabAddPageEx(ByVal arg0 As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal arg1 As Long, ByVal arg2 As String, ByVal arg3 As String, ByVal arg4 As String) As Boolean
        If (arg0 Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalTabAddPageEx", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        Else
            If Not (TypeOf arg0 Is Elmerio.TD.Runtime.Windows.SalTabControl) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalTabAddPageEx", "Object is not of the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                ' All four arguments pass through unchanged, and the image path is not checked
                ' here.
                Return DirectCast(arg0, Elmerio.TD.Runtime.Windows.SalTabControl).AddPageEx(arg1, arg2, arg3, arg4)
            End If
        End If
    End Function

#End Region 'SalTab	

#Region "SalNavigationBar"

    Public Shared Function SalNavigationBarLoadState(ByVal arg0 As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal key As String) As Boolean
        If (arg0 Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalTabAddPage", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        Else
            ' Only a SalNavigationBar can load a saved layout, and other windows return FALSE.
            If Not (TypeOf arg0 Is Elmerio.TD.Runtime.Windows.SalNavigationBar) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalTabAddPage", "Object is not of the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                Dim obj As Elmerio.TD.Runtime.Windows.SalNavigationBar
                obj = CType(arg0, Elmerio.TD.Runtime.Windows.SalNavigationBar)
                ' key passes through unchanged to LoadState. A null or empty key is not rejected
                ' here.
                Return obj.LoadState(key)
            End If
        End If
    End Function

    ''' <summary>
    ''' Using this function you hide the panes of a navigation bar window control. 
    ''' </summary>
    ''' <param name="arg0">ISalWindow</param>
    ''' <param name="arg1">Integer index</param>
    ''' <returns>Boolean</returns>
    Public Shared Function SalNavigationBarHidePage(ByVal arg0 As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal arg1 As Long) As Boolean
        If (arg0 Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalNavigationBarHidePage", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        Else
            If Not (TypeOf arg0 Is Elmerio.TD.Runtime.Windows.SalNavigationBar) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalNavigationBarHidePage", "Object is not of the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                Dim obj As Elmerio.TD.Runtime.Windows.SalNavigationBar
                obj = CType(arg0, Elmerio.TD.Runtime.Windows.SalNavigationBar)
                Return obj.HidePage(arg1)
            End If
        End If
    End Function

    ''' <summary>
    ''' Using this function you show the panes of a navigation bar window control. 
    ''' </summary>
    ''' <param name="arg0">ISalWindow</param>
    ''' <param name="arg1">Integer index</param>
    ''' <returns>Boolean</returns>
    Public Shared Function SalNavigationBarShowPage(ByVal arg0 As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal arg1 As Long) As Boolean
        If (arg0 Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalNavigationBarShowPage", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        Else
            If Not (TypeOf arg0 Is Elmerio.TD.Runtime.Windows.SalNavigationBar) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalNavigationBarShowPage", "Object is not of the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                Dim obj As Elmerio.TD.Runtime.Windows.SalNavigationBar
                obj = CType(arg0, Elmerio.TD.Runtime.Windows.SalNavigationBar)
                Return obj.ShowPage(arg1)
            End If
        End If
    End Function

    ''' <summary>
    ''' Enables or disables a pane collapsing image button within a navigation bar control.
    ''' Therefore you cannot set the enabled state of one of the Navigation Bar's pane image buttons programatically
    ''' </summary>
    ''' <param name="obj">The object to enable</param>
    ''' <param name="arg1">Specifies the index of the pane within this navigation group to enable or diable.</param>
    ''' <param name="arg2">Specifies whether the command should be enabled (TRUE) or disabled (FALSE).</param>
    ''' <returns>The function returns TRUE on success or FALSE on failure. Possible reasons for failure include the object is NULL, or the object is not of the correct class or type. 
    ''' </returns>
    Public Shared Function SalNavigationBarPaneEnable(ByVal obj As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal arg1 As Long, ByVal arg2 As Boolean) As Boolean
        If (obj Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalPaneEnable", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        Else
            If Not (TypeOf obj Is Elmerio.TD.Runtime.Windows.SalNavigationBar) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "Enable", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                ' arg1 stays Long when passed to EnablePane. Unlike the group functions, no Int32
                ' narrowing happens here, so this wrapper cannot overflow.
                Return CType(obj, Elmerio.TD.Runtime.Windows.SalNavigationBar).EnablePane(arg1, arg2)
            End If
        End If
    End Function

    ''' <summary>
    ''' This function resets the child window hierarchy of a navigation bar to its original state set in the design time.
    ''' </summary>
    ''' <param name="arg0">ISalWindow</param>
    ''' <returns>Boolean</returns>
    Public Shared Function SalNavigationBarResetState(ByVal arg0 As Elmerio.TD.Runtime.Windows.ISalWindow) As Boolean
        If (arg0 Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalTabAddPage", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        Else
            If Not (TypeOf arg0 Is Elmerio.TD.Runtime.Windows.SalNavigationBar) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalTabAddPage", "Object is not of the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                Dim obj As Elmerio.TD.Runtime.Windows.SalNavigationBar
                obj = CType(arg0, Elmerio.TD.Runtime.Windows.SalNavigationBar)
                ' RestoreState is called as a statement and no result from it is checked. TRUE
                ' here means only that a navigation bar was found.
                obj.RestoreState()
                Return True
            End If
        End If
    End Function

    Public Shared Function SalNavigationBarSaveState(ByVal arg0 As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal key As String) As Boolean
        If (arg0 Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalTabAddPage", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        Else
            If Not (TypeOf arg0 Is Elmerio.TD.Runtime.Windows.SalNavigationBar) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalTabAddPage", "Object is not of the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                Dim obj As Elmerio.TD.Runtime.Windows.SalNavigationBar
                obj = CType(arg0, Elmerio.TD.Runtime.Windows.SalNavigationBar)
                ' key passes through unchanged to SaveState and is not checked here for null or
                ' empty.
                Return obj.SaveState(key)
            End If
        End If
    End Function

    Public Shared Function SalNavAddGroup(ByVal arg0 As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal paneIdx As Elmerio.TD.Runtime.SalSystem.SalDecimal, ByVal groupIdx As Elmerio.TD.Runtime.SalSystem.SalDecimal, ByVal groupTitle As String, ByVal groupHeight As Elmerio.TD.Runtime.SalSystem.SalDecimal) As Boolean
        If (arg0 Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalNavAddGroup", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        Else
            If Not (TypeOf arg0 Is Elmerio.TD.Runtime.Windows.SalNavigationBar) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalNavAddGroup", "Object is not of the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                Dim obj As Elmerio.TD.Runtime.Windows.SalNavigationBar
                obj = CType(arg0, Elmerio.TD.Runtime.Windows.SalNavigationBar)
                ' The SalDecimal indexes and height are handed over as they are, with no
                ' conversion or range check in this wrapper.
                Return obj.AddGroup(paneIdx, groupIdx, groupTitle, groupHeight)
            End If
        End If
    End Function

    ''' <summary>
    ''' Use this function to add a new pane at a specified index in a navigation bar control. 
    ''' Please note the following: 
    '''	If the index of the pane to be added is greater than the current number of navigation panes maintained by the navigation bar control, 
    '''	this function returns FALSE and no new pane is added. 
    '''	If the index of the pane to be added is equal to the current number of navigation panes maintained by the navigation bar window control, 
    '''	a new pane is appended to the navigation bar window control. 
    '''	If the index of the pane to be added is less than the current number of navigation panes maintained by the navigation bar window control,
    '''	a new pane is added at the specified index in the navigation bar window control, and the panes following it are pushed down by one index number. 
    '''	When a new navigation pane is added, it is given a name based on its index. The name given to the pane does not get translated. 
    ''' </summary>
    ''' <param name="arg0">Specifies the handle of the navigation bar window to which the navigation pane is to be added. It receives a window handle when a navigation bar window control is selected at runtime. For example, you can use SalFindTitle or SalFindWindow to return a window handle to this argument. </param>
    ''' <param name="arg1">Specifies the index value of the navigation pane to be added. The index of the first navigation pane maintained by the navigation bar is always 0. 
    ''' Note: If the value specified for the index is negative, the navigation pane is added at the current location. Similarly, if the specified value exceeds the current number of navigation panes maintained by the navigation bar, a new navigation pane is appended to the navigation bar. </param>
    ''' <param name="arg2">Specifies the string ID assigned to the pane. The pane is assigned the string value that is assigned to this string ID. The string ID can be obtained by defining a new string in the Application Designer's String dictionary. Translate the new string using the Translation tool; the string ID is returned to you. You can retrieve the string value assigned to the string ID by using SalStrGetAppString.</param>
    ''' <returns></returns>
    Public Shared Function SalNavigationBarAddPane(ByVal arg0 As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal arg1 As Long, ByVal arg2 As String, ByVal expanded As String, ByVal collapsed As String) As Boolean
        If (arg0 Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalNavAddPane", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        Else
            If Not (TypeOf arg0 Is Elmerio.TD.Runtime.Windows.SalNavigationBar) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalNavAddPane", "Object is not of the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                Dim obj As Elmerio.TD.Runtime.Windows.SalNavigationBar
                obj = CType(arg0, Elmerio.TD.Runtime.Windows.SalNavigationBar)
                ' The expanded and collapsed arguments here are strings and are not checked.
                ' AddPaneEx, by contrast, takes Image objects and validates their type.
                Return obj.AddPane(arg1, arg2, expanded, collapsed)
            End If
        End If
    End Function

    ''' <summary>
    ''' Use this function to replace the images of a navigation pane taking the path of the image file. 
    '''	This function is introduced to replace the pane image of the eight panes available by default. An application can add more than eight panes using this function. 
    '''	It takes the resource path and not the resource type. In case of an invalid path, the control tries to find a non-corrupt icon.
    ''' </summary>
    ''' <param name="arg0">Specifies the handle of the navigation bar window to which the navigation pane is to be added. It receives a window handle when a navigation bar window control is selected at runtime. For example, you can use SalFindTitle or SalFindWindow to return a window handle to this argument. </param>
    ''' <returns>Boolean.</returns>
    Public Shared Function SalNavigationBarAddPaneEx(ByVal arg0 As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal arg1 As Long, ByVal arg2 As String, ByVal expanded As Object, ByVal collapsed As Object) As Boolean
        If (arg0 Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalNavAddPane", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        Else
            If Not (TypeOf arg0 Is Elmerio.TD.Runtime.Windows.SalNavigationBar) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalNavAddPane", "Object is not of the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                ' Nothing is accepted for either image and reaches AddPaneEx as Nothing. Only a
                ' non-null object that is not an Image is rejected, and then no pane is added.
                If (Not expanded Is Nothing AndAlso Not TypeOf expanded Is System.Drawing.Image) Then
                    Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalNavAddPane", "Expanded image invalid", System.Diagnostics.TraceLevel.Warning)
                    Return False
                End If
                ' This runs after the expanded check, so when both images are invalid the trace
                ' names only the expanded one.
                If (Not collapsed Is Nothing AndAlso Not TypeOf collapsed Is System.Drawing.Image) Then
                    Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalNavAddPane", "Collapsed image invalid", System.Diagnostics.TraceLevel.Warning)
                    Return False
                End If

                Dim obj As Elmerio.TD.Runtime.Windows.SalNavigationBar
                obj = CType(arg0, Elmerio.TD.Runtime.Windows.SalNavigationBar)
                ' CType of Nothing to Image yields Nothing, so an omitted image passes through
                ' without an exception.
                Return obj.AddPaneEx(arg1, arg2, CType(expanded, System.Drawing.Image), CType(collapsed, System.Drawing.Image))
            End If
        End If
    End Function


    Public Shared Function SalNavigationBarGroupIsExpanded(ByVal arg0 As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long) As Boolean
        If (arg0 Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalNavGroupIsExpanded", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        Else
            If Not (TypeOf arg0 Is Elmerio.TD.Runtime.Windows.SalNavigationBar) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalNavGroupIsExpanded", "Object is not of the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                Dim obj As Elmerio.TD.Runtime.Windows.SalNavigationBar
                obj = CType(arg0, Elmerio.TD.Runtime.Windows.SalNavigationBar)
                ' CInt narrows both indexes with an overflow check. A pane or group index outside
                ' the Int32 range throws instead of returning FALSE.
                Return obj.IsGroupExpanded(CInt(arg1), CInt(arg2))
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns whether or not a pane of a SalNavigationBarcloses a new tab or view and returns it to the user. 
    ''' </summary>
    ''' <param name="obj">The navigationBar window</param>
    ''' <param name="arg1">Specifies the index of the pane within this navigation group for which to check.</param>
    ''' <returns>Returns TRUE if the pane is enabled, FALSE disabled.</returns>
    ''' <remarks>Only on Windows platform. If called on another platform, a warning will be written to the SalTrace and the function returns FALSE.</remarks>
    Public Shared Function SalNavigationBarIsPaneEnabled(ByVal obj As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal arg1 As Long) As Boolean
        If (obj Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalNavPaneIsEnabled", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        Else
            If Not (TypeOf obj Is Elmerio.TD.Runtime.Windows.SalNavigationBar) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalWin", "SalNavPaneIsEnabled", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                ' The pane index is passed as Long without narrowing, so no overflow can occur in
                ' this wrapper.
                Return CType(obj, Elmerio.TD.Runtime.Windows.SalNavigationBar).IsPaneEnabled(arg1)
            End If
        End If
    End Function

    ''' <summary>
    ''' Expands or collapses a navigation group in a navigation bar window control
    ''' </summary>
    ''' <param name="arg0">ISalWindow</param>
    ''' <param name="arg1">Numeric, the index of the pane to expand.</param>
    ''' <param name="arg2">Numeric, the index of the group within the pane to expand.</param>
    ''' <param name="arg3">Boolean, TRUE to expand, FALSE to collapse.</param>
    ''' <returns>Boolean</returns>
    Public Shared Function SalNavigationBarExpandGroup(ByVal arg0 As Elmerio.TD.Runtime.Windows.ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long, ByVal arg3 As Boolean) As Boolean
        If (arg0 Is Nothing) Then
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalNavExpandGroup", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        Else
            If Not (TypeOf arg0 Is Elmerio.TD.Runtime.Windows.SalNavigationBar) Then
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("Static_SalWin", "SalNavExpandGroup", "Object is not of the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            Else
                Dim obj As Elmerio.TD.Runtime.Windows.SalNavigationBar
                obj = CType(arg0, Elmerio.TD.Runtime.Windows.SalNavigationBar)
                ' Both indexes are narrowed with CInt, which throws on values outside the Int32
                ' range. arg3 passes through unchanged to choose expand or collapse.
                Return obj.SetGroupExpanded(CInt(arg1), CInt(arg2), arg3)
            End If
        End If
    End Function

#End Region

End Class
End Namespace
