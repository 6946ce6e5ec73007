' Adapts a dropdown tree view panel to the label-handling and list interfaces. Nearly every list,
' tree and label-text call forwards to VisDropDownTreeView inside a Try block. Caught exceptions
' are traced through SalTrace and turned into a sentinel: -1 for indexes and counts, False for
' flags, an empty string for text. Exception types that a member does not catch reach its caller
' unchanged. Label visibility and enabling work on m_lblMyLabel, while GetWindowLabel returns the
' Label field, which InitializeLabel finds by name among the parent's controls.
Imports System.Collections.Generic
Imports System.Windows

Imports Elmerio.TD.Runtime.Database
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalVisDropDownTreeView
    Inherits SizeablePanel
    Implements ISalTreeView
    Implements ISalList

    ''' <summary>
    ''' Holds the last value passed to SetOutlineRedraw; it is stored here rather than sent to the
    ''' tree.
    ''' </summary>
    Private m_blnSetOutlineRedraw As Boolean
    ''' <summary>
    ''' Name of the sibling label control that InitializeLabel searches for; a null or empty name
    ''' means no label is looked up.
    ''' </summary>
    Private m_labelName As String
    ''' <summary>
    ''' Label found by InitializeLabel. WithEvents lets handlers with a Handles clause on Label
    ''' follow whatever control is assigned here.
    ''' </summary>
    Public WithEvents Label As Label

#Region " Methods "

#Region " Control property methods "

    ''' <summary>
    ''' Enables the label first, when one is attached, and then the panel. Any exception from either
    ''' step is traced as a warning and returns False, so the label may already be enabled while the
    ''' panel is not.
    ''' </summary>
    Public Function EnableControlAndLabel() As Boolean Implements ISalControl.EnableControlAndLabel
        Try
            If Not (m_lblMyLabel Is Nothing) Then
                m_lblMyLabel.Enabled = True
            End If
            Me.Enabled = True
            Return True
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "EnableControlAndLabel", "Exception occurred:  " & ex.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Passes the ByRef buffer and maximum length straight to the tree, so strText is filled by the
    ''' tree. If it throws, 0 is returned and strText keeps whatever the tree had written before
    ''' failing.
    ''' </summary>
    Public Function GetControlLabelText(ByRef strText As String, Length As Int64) As Int64 Implements ISalControl.GetControlLabelText
        Try
            Return VisDropDownTreeView.GetControlLabelText(strText, Length)
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "GetControlLabelText", "Exception occurred:  " & ex.Message, TraceLevel.Warning)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns the tree's own success flag; only an exception turns the result into False.
    ''' </summary>
    Public Function SetControlLabelText(strText As String) As Boolean Implements ISalControl.SetControlLabelText
        Try
            Return VisDropDownTreeView.SetControlLabelText(strText)
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "SetControlLabelText", "Exception occurred:  " & ex.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Hides the panel before asking the tree to hide itself and its label. If the tree call
    ''' throws, the panel stays hidden and the method still returns False.
    ''' </summary>
    Public Function HideControlAndLabel() As Boolean Implements ISalControl.HideControlAndLabel
        Try
            Me.Visible = False
            Return VisDropDownTreeView.HideControlAndLabel()
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "HideControlAndLabel", "Exception occurred:  " & ex.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Resolves Label by name from the parent's Controls. The first control whose name matches and
    ''' which is a Label wins. A matching name on a non-Label control is skipped, and if nothing
    ''' matches, Label keeps its earlier value.
    ''' </summary>
    Public Sub InitializeLabel() Implements ISalControl.InitializeLabel
        ' Set the label for the control
        If Not String.IsNullOrEmpty(m_labelName) Then
            ' ParentControl must be set once m_labelName is non-empty, since it is dereferenced
            ' here without a check.
            For Each cnt As IControl In Me.ParentControl.Controls
                If cnt.Name = m_labelName AndAlso TypeOf (cnt) Is Label Then
                    Label = DirectCast(cnt, Label)
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Unlike EnableControlAndLabel there is no Try block, so a failure in either Visible
    ''' assignment reaches the caller; otherwise the result is always True.
    ''' </summary>
    Public Function ShowControlAndLabel() As Boolean Implements ISalControl.ShowControlAndLabel
        If Not (m_lblMyLabel Is Nothing) Then
            m_lblMyLabel.Visible = True
        End If
        Me.Visible = True
        Return True
    End Function

    ''' <summary>
    ''' Returns the label as a window only when statics are treated as windows and the label
    ''' implements ISalWindow. In every other case, including an unresolved label, the result is
    ''' Nothing.
    ''' </summary>
    Public Function GetWindowLabel() As ISalWindow Implements ISalControl.GetWindowLabel
        If SalManagedForm.bStaticsAsWindows AndAlso TypeOf Label Is ISalWindow Then
            Return CType(Label, ISalWindow)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The clipboard and undo queries in this block all return a constant False, so callers see the
    ''' control as offering none of these actions.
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

#End Region

#Region "External Folder/File Operations"

    ''' <summary>
    ''' Maps the accept flag directly onto AllowDrop and reports success unconditionally.
    ''' </summary>
    Public Function DropFilesAcceptFiles(bAccept As Boolean) As Boolean Implements ISalControl.DropFilesAcceptFiles
        Me.AllowDrop = bAccept
        Return True
    End Function

#End Region

#Region "Item changing"

    Public Function VisListGetIndexFromPoint(pointX As Int64, pointY As Int64) As Int64 Implements ISalList.VisListGetIndexFromPoint

    End Function

    Public Function SetMultiSelect(intIndex As Int64, blnSelect As Boolean) As Boolean Implements ISalList.SetMultiSelect

    End Function

    Public Function GetMultiSelect(selectedArray As SalLongArray) As Boolean Implements ISalList.GetMultiSelect

    End Function

    Public Function GetMultiSelect(selectedArray As SalNumericArray(Of SalLong)) As Boolean Implements ISalList.GetMultiSelect

    End Function

    Public Function GetMultiSelect(selectedArray As SalDecimalArray) As Boolean Implements ISalList.GetMultiSelect

    End Function

    Public Function GetMultiSelect(selectedArray As SalNumericArray(Of SalDecimal)) As Boolean Implements ISalList.GetMultiSelect

    End Function

    Public Function QueryMultiCount() As Int64 Implements ISalList.QueryMultiCount

    End Function

#End Region

#End Region

#Region " Methods and Properties not implemented in SQLAPI "

#Region "Item changing"

    Public Function VisListFindString(startIndex As Int64, textToFind As String) As Int64 Implements ISalList.VisListFindString

    End Function

    ''' <summary>
    ''' Does not query the tree; it logs at Error level and returns an empty string for any index.
    ''' </summary>
    Public Function VisListGetText(listItemIndex As Int64) As String Implements ISalList.VisListGetText
        SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListGetText", "Function Not Implemented For SalTreeView", TraceLevel.Error)
        Return String.Empty
    End Function

    ''' <summary>
    ''' -1 stands for "no focus item" when the tree throws, matching the sentinel used by the other
    ''' index-returning members.
    ''' </summary>
    Public Function VisListGetFocusIndex() As Int64 Implements ISalList.VisListGetFocusIndex
        Try
            Return VisDropDownTreeView.VisListGetFocusIndex()
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListGetFocusIndex", ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' The Finally block clears m_bChangedByCode on both the success and the exception path, so the
    ''' flag never stays set after a focus change made through this method.
    ''' </summary>
    Public Function VisListSetFocusIndex(listItemIndex As Int64) As Int64 Implements ISalList.VisListSetFocusIndex
        Try
            Return VisDropDownTreeView.VisListSetFocusIndex(listItemIndex)
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListSetFocusIndex", ex.Message, TraceLevel.Error)
            Return -1
        Finally
            m_bChangedByCode = False
        End Try
    End Function

    ''' <summary>
    ''' Only ArgumentOutOfRangeException and NullReferenceException are translated to -1 with a
    ''' warning; any other exception from populating the tree reaches the caller.
    ''' </summary>
    Public Function VisListArrayPopulate(sText As StringArray) As Int64 Implements ISalList.VisListArrayPopulate
        Try
            Return VisDropDownTreeView.VisListArrayPopulate(sText)
        Catch ex As ArgumentOutOfRangeException
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListArrayPopulate", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Warning)
            Return -1
        Catch exnull As NullReferenceException
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListArrayPopulate", "Null Reference Exception.", TraceLevel.Warning)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Same translation as the StringArray overload, for a generic string array.
    ''' </summary>
    Public Function VisListArrayPopulate(sText As SalArray(Of String)) As Int64 Implements ISalList.VisListArrayPopulate
        Try
            Return VisDropDownTreeView.VisListArrayPopulate(sText)
        Catch ex As ArgumentOutOfRangeException
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListArrayPopulate", "The index was greater than the count of items in the collection OR the index was less than zero.", TraceLevel.Warning)
            Return -1
        Catch exnull As NullReferenceException
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListArrayPopulate", "Null Reference Exception.", TraceLevel.Warning)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Catch order matters: both specific exceptions derive from SystemException, and VB tests
    ''' Catch clauses top-down. If the SystemException clause came first, it would take every case
    ''' and the more precise trace messages would never be written.
    ''' </summary>
    Public Function Add(strValue As String) As Int64 Implements ISalList.Add
        Try
            Return VisDropDownTreeView.Add(strValue)
        Catch eout As ArgumentOutOfRangeException
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "Add", "Index was out of range.", TraceLevel.Warning)
            Return -1
        Catch exnull As NullReferenceException
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "Add", "Null Reference Exception.", TraceLevel.Warning)
            Return -1
        Catch ex As SystemException
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "Add", "There is insufficient space available to add the new item to the list.", TraceLevel.Warning)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Swallows any exception without tracing and reports False, so a failed clear leaves no trace
    ''' entry.
    ''' </summary>
    Public Function Clear() As Boolean Implements ISalList.Clear
        Try
            Return VisDropDownTreeView.Clear()
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only an out-of-range index is caught and mapped to -1. Other exceptions from the tree
    ''' propagate.
    ''' </summary>
    Public Function Delete(intIndex As Int64) As Int64 Implements ISalList.Delete
        Try
            Return VisDropDownTreeView.Delete(intIndex)
        Catch ex As ArgumentOutOfRangeException
            SalSystem.SalTrace.WriteLine("VisDropDownTreeView", "Delete", "The index parameter is less than zero or greater than or equal to the value of the Count propertyof the ListBox.ObjectCollection class.", TraceLevel.Warning)
            Return -1
        End Try
    End Function

    Public Function Files(path As SalTextBoxString, ByRef strPathName As String, fileAttr As Int64) As Boolean Implements ISalList.Files

    End Function

    ''' <summary>
    ''' Out-of-range insert positions become -1 with a warning; the tree decides which positions are
    ''' valid.
    ''' </summary>
    Public Function Insert(intIndex As Int64, strAdd As String) As Int64 Implements ISalList.Insert
        Try
            Return VisDropDownTreeView.Insert(intIndex, strAdd)
        Catch ex As ArgumentOutOfRangeException
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "Insert", "The index was greater than the count of items in the collection OR  the index was less than zero.", TraceLevel.Warning)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' The three shorter Populate overloads fill in defaults and funnel into the four-argument
    ''' form. A missing context becomes Nothing and a missing useErrException becomes False.
    ''' </summary>
    Public Function Populate(dbHandle As SqlHandle, query As SqlStatement) As Boolean Implements ISalList.Populate
        Return Populate(dbHandle, query, Nothing, False)
    End Function

    Public Function Populate(dbHandle As SqlHandle, query As SqlStatement, hContext As SalContext) As Boolean Implements ISalList.Populate
        Return Populate(dbHandle, query, hContext, False)
    End Function

    Public Function Populate(dbHandle As SqlHandle, query As SqlStatement, useErrException As Boolean) As Boolean Implements ISalList.Populate
        Return Populate(dbHandle, query, Nothing, useErrException)
    End Function

    ''' <summary>
    ''' The tree receives the handle, statement and context. Any exception is traced without its
    ''' message and turned into False.
    ''' </summary>
    Public Function Populate(dbHandle As SqlHandle, query As SqlStatement, hContext As SalContext, useErrException As Boolean) As Boolean Implements ISalList.Populate
        Try
            Return VisDropDownTreeView.Populate(dbHandle, query, hContext)
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "Populate", "Exception occurred.", TraceLevel.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Any failure counting items yields -1 silently, which a caller can tell apart from a real
    ''' count of 0.
    ''' </summary>
    Public Function QueryCount() As Int64 Implements ISalList.QueryCount
        Try
            Return VisDropDownTreeView.QueryCount()
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Every failure path resets the ByRef path to an empty string, so a caller never sees a
    ''' partially set value after False. The specific security and null-argument cases are caught
    ''' before the general Exception, which handles everything else.
    ''' </summary>
    Public Function QueryFile(ByRef strPath As String) As Boolean Implements ISalList.QueryFile

        Try
            Return VisDropDownTreeView.QueryFile(strPath)
        Catch Security As Security.SecurityException
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "QueryFile", "The caller does not have the required permission.", TraceLevel.Warning)
            strPath = String.Empty
            Return False
        Catch nullex As ArgumentNullException
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "QueryFile", "FileName is a null reference.", TraceLevel.Warning)
            strPath = String.Empty
            Return False
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "QueryFile", "Exception occured.", TraceLevel.Warning)
            strPath = String.Empty
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the tree's selected index, or -1 on any exception, without tracing.
    ''' </summary>
    Public Function QuerySelection() As Int64 Implements ISalList.QuerySelection
        Try
            Return VisDropDownTreeView.QuerySelection()
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' An out-of-range index reads as "not selected" (False); other exceptions propagate.
    ''' </summary>
    Public Function QueryState(intIndex As Int64) As Boolean Implements ISalList.QueryState
        Try
            Return VisDropDownTreeView.QueryState(intIndex)
        Catch Eout As ArgumentOutOfRangeException
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "QueryState", "The specified index was outside the range of valid values.", TraceLevel.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' strText is filled by the tree. On an out-of-range index, -1 is returned and strText is left
    ''' as the tree left it.
    ''' </summary>
    Public Function QueryText(intIndex As Int64, ByRef strText As String) As Int64 Implements ISalList.QueryText
        Try
            Return VisDropDownTreeView.QueryText(intIndex, strText)
        Catch Eout As ArgumentOutOfRangeException
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "QueryText", "The specified index was outside the range of valid values.", TraceLevel.Warning)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns -1 for an out-of-range index, so a length of 0 still means a real empty item.
    ''' </summary>
    Public Function QueryTextLength(intIndex As Int64) As Int64 Implements ISalList.QueryTextLength
        Try
            Return VisDropDownTreeView.QueryTextLength(intIndex)
        Catch Eout As ArgumentOutOfRangeException
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "QueryTextLength", "The specified index was outside the range of valid values.", TraceLevel.Warning)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns the item text directly rather than through a ByRef buffer. An out-of-range index
    ''' gives an empty string, which is indistinguishable from an empty item.
    ''' </summary>
    Public Function QueryTextX(intIndex As Int64) As String Implements ISalList.QueryTextX
        Try
            Return VisDropDownTreeView.QueryTextX(intIndex)
        Catch Eout As ArgumentOutOfRangeException
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "QueryTextX", "The specified index was outside the range of valid values.", TraceLevel.Warning)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Forwards the redraw flag to the tree; any exception becomes False without a trace entry.
    ''' </summary>
    Public Function Redraw(bRedraw As Boolean) As Boolean Implements ISalList.Redraw
        Try
            Return VisDropDownTreeView.Redraw(bRedraw)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An out-of-range index is traced and reported as False; other exceptions propagate.
    ''' </summary>
    Public Function SetSelect(intIndex As Int64) As Boolean Implements ISalList.SetSelect
        Try
            Return VisDropDownTreeView.SetSelect(intIndex)
        Catch Eout As ArgumentOutOfRangeException
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "SetSelect", "The specified index was outside the range of valid values.", TraceLevel.Warning)
            Return False
        End Try
    End Function

    Public Function SetTabs(nArrayTabStops As SalDecimalArray) As Boolean Implements ISalList.SetTabs

    End Function

    Public Function SetTabs(nArrayTabStops As SalNumericArray(Of SalDecimal)) As Boolean Implements ISalList.SetTabs

    End Function

    Public Function SelectString(intIndexStart As Int64, strText As String) As Int64 Implements ISalList.SelectString

    End Function

#End Region

#Region "Item value changing"

    ''' <summary>
    ''' Uses the same three-level catch as Add, with the SystemException clause last so the specific
    ''' messages are written first.
    ''' </summary>
    Public Function VisListAddValue(strTextToAdd As String, intValueToAdd As Int64) As Int64 Implements ISalList.VisListAddValue
        Try
            Return VisDropDownTreeView.VisListAddValue(strTextToAdd, intValueToAdd)
        Catch eout As ArgumentOutOfRangeException
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListAddValue", "Index was out of range.", TraceLevel.Warning)
            Return -1
        Catch exnull As NullReferenceException
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListAddValue", "Null Reference Exception.", TraceLevel.Warning)
            Return -1
        Catch ex As SystemException
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListAddValue", "There is insufficient space available to add the new item to the list.", TraceLevel.Warning)
            Return -1
        End Try
    End Function

    Public Function VisListInsertValue(intIndexToInsert As Int64, strTextToInsert As String, intValueToInsert As Int64) As Int64 Implements ISalList.VisListInsertValue

    End Function

    ''' <summary>
    ''' Searches from intStartIndex for an item carrying intValueToFind. Any exception, including a
    ''' bad start index, returns -1, the same as "not found".
    ''' </summary>
    Public Function VisListFindValue(intStartIndex As Int64, intValueToFind As Int64) As Int64 Implements ISalList.VisListFindValue
        Try
            Return VisDropDownTreeView.VisListFindValue(intStartIndex, intValueToFind)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' -1 is returned on error. An item whose stored value is itself -1 therefore cannot be
    ''' distinguished from a failure.
    ''' </summary>
    Public Function VisListGetValue(nIdx As Int64) As Int64 Implements ISalList.VisListGetValue
        Try
            Return VisDropDownTreeView.VisListGetValue(nIdx)
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListGetValue", ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Blanks the dropdown's visible text before clearing the tree's selection, so the text box and
    ''' the tree agree even if the tree call throws. There is no Try block, so such an exception
    ''' reaches the caller.
    ''' </summary>
    Public Function VisListClearSelection() As Boolean Implements ISalList.VisListClearSelection
        Me.cmbControl.Text = String.Empty
        Return VisDropDownTreeView.VisListClearSelection()
    End Function

    Public Function VisListDeleteSelected() As Int64 Implements ISalList.VisListDeleteSelected

    End Function

    ''' <summary>
    ''' Has no Try block, so an invalid index raises whatever the tree throws.
    ''' </summary>
    Public Function VisListGetFlags(ByVal nIdx As Int64) As Int64 Implements ISalList.VisListGetFlags
        Return VisDropDownTreeView.VisListGetFlags(nIdx)
    End Function

    ''' <summary>
    ''' Inserts text with an associated colour at nIdx; any exception is traced at Error level and
    ''' returns -1.
    ''' </summary>
    Public Function VisListInsertColor(ByVal nIdx As Long, ByVal newText As String, ByVal newColor As Int64) As Int64 Implements ISalList.VisListInsertColor
        Try
            Return VisDropDownTreeView.VisListInsertColor(nIdx, newText, newColor)
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListInsertColor", ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Appends rather than inserts; it is otherwise handled the same as VisListInsertColor,
    ''' including the -1 result on failure.
    ''' </summary>
    Public Function VisListAddColor(ByVal newText As String, ByVal newColor As Int64) As Int64 Implements ISalList.VisListAddColor
        Try
            Return VisDropDownTreeView.VisListAddColor(newText, newColor)
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisAddInsertColor", ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns the tree's result for scrolling to nIdx, or -1 when the tree throws.
    ''' </summary>
    Public Function VisListScroll(ByVal nIdx As Long) As Long Implements ISalList.VisListScroll
        Try
            Return VisDropDownTreeView.VisListScroll(nIdx)
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListScroll", ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Replaces the text at nIdx. Failures give -1, which the caller must check because the text is
    ''' then unchanged or in the tree's partial state.
    ''' </summary>
    Public Function VisListSetText(ByVal nIdx As Long, ByVal newText As String) As Long Implements ISalList.VisListSetText
        Try
            Return VisDropDownTreeView.VisListSetText(nIdx, newText)
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListSetText", ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Sets the numeric value attached to item nIdx, with -1 on any exception.
    ''' </summary>
    Public Function VisListSetValue(ByVal nIdx As Long, ByVal newValue As Long) As Long Implements ISalList.VisListSetValue
        Try
            Return VisDropDownTreeView.VisListSetValue(nIdx, newValue)
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "VisListSetValue", ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Always reports False, whatever state the dropdown is actually in.
    ''' </summary>
    Public Function VisListGetDropDownState() As Boolean Implements ISalList.VisListGetDropDownState
        Return False
    End Function

    ''' <summary>
    ''' Only records the flag in m_blnSetOutlineRedraw and always succeeds; the tree itself is not
    ''' told to redraw.
    ''' </summary>
    Public Function SetOutlineRedraw(newRedrawFlag As Boolean) As Boolean
        m_blnSetOutlineRedraw = newRedrawFlag
        Return True
    End Function

    ''' <summary>
    ''' Collapses the node at nIndex; an exception gives False and is traced at Error level.
    ''' </summary>
    Public Function Collapse(nIndex As Int64) As Boolean
        Try
            Return VisDropDownTreeView.Collapse(nIndex)
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "Collapse", ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes the child identified by nIndex, returning the tree's count or index result, or -1 on
    ''' failure.
    ''' </summary>
    Public Function DeleteChild(nIndex As Int64) As Int64
        Try
            Return VisDropDownTreeView.DeleteChild(nIndex)
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "DeleteChild", ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Node-based overload: the caller supplies the TreeNode directly instead of an index, and
    ''' errors are mapped to -1.
    ''' </summary>
    Public Function DeleteDescendents(myNode As TreeNode) As Int64
        Try
            Return VisDropDownTreeView.DeleteDescendents(myNode)
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "DeleteDescendents", ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Index-based overload; it has the same result and error mapping as the TreeNode version.
    ''' </summary>
    Public Function DeleteDescendents(nIndex As Int64) As Int64
        Try
            Return VisDropDownTreeView.DeleteDescendents(nIndex)
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalVisDropDownTreeView", "DeleteDescendents", ex.Message, TraceLevel.Error)
            Return -1
        End Try
    End Function
#End Region

End Class

End Namespace
