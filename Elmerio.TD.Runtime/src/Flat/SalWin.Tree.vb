' Exposes tree-view operations as shared functions that take a generic ISalWindow handle and
' forward each call to a SalTreeControl. Every function follows the same path: reject a null
' handle, reject a handle that is not a SalTreeControl, cast, then return whatever the control's
' matching method returns. Rejections are written to SalTrace as warnings and answered with a
' fixed fallback chosen by return type: False for Boolean results, -1 for most Long results, 0 for
' item data, and an empty string or the string "0" for text. The class holds no state of its own,
' items are addressed by numbers that the control interprets, and only SalTreeItemFromPoint traps
' exceptions.
Imports System.Runtime.InteropServices.Marshal
Imports System.Resources
Imports Elmerio.Windows
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Database
Imports Elmerio.TD.Runtime.Windows
Imports Elmerio.TD.Runtime.Automation
Imports Elmerio.TD.Runtime.Emulation
Imports Elmerio.TD.Runtime.Numberdate
Imports Elmerio.TD.Runtime.Daydate
Imports System.Windows
Imports System.Windows.Controls
Imports Elmerio.TD.Wpf

Namespace Flat
Partial Public NotInheritable Class SalWin
#Region "public sal functions"
    ''' <summary>
    ''' Hands filename unchanged to the control's SaveExpandedItems. An empty or invalid path is for
    ''' the control to handle, and because there is no Try here, any exception it raises reaches the
    ''' caller.
    ''' </summary>
    Public Shared Function SalTreeSaveExpandedItems(ByVal handle As ISalWindow, ByVal filename As String) As Boolean

        ' The null test runs first, so a missing handle is logged and answered with False before
        ' any type test or cast takes place.
        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' TypeOf yields False for Nothing, so this test alone would also reject null. It is the
        ' test that keeps the CType below from failing. Both guards write the same warning text,
        ' so the trace alone does not tell a null handle from one of the wrong type.
        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        ' The control's Boolean comes back unchanged. A False result therefore means either a
        ' rejected handle or a failure reported by the control.
        Return (treeObject.SaveExpandedItems(filename))
    End Function

    ''' <summary>
    ''' Counterpart of SalTreeSaveExpandedItems, with the same guards and the same False fallback.
    ''' Reading the file and applying its contents are left entirely to the control's
    ''' RestoreExpandedItems.
    ''' </summary>
    Public Shared Function SalTreeRestoreExpandedItems(ByVal handle As ISalWindow, ByVal filename As String) As Boolean

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return (treeObject.RestoreExpandedItems(filename))
    End Function

    ''' <summary>
    ''' itemNumber goes to CollapseItem without any range check here. Whether an unknown number
    ''' gives False or an exception is therefore decided by the control.
    ''' </summary>
    Public Shared Function SalTreeCollapseItem(ByVal handle As ISalWindow, ByVal itemNumber As Long) As Boolean

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return (treeObject.CollapseItem(itemNumber))
    End Function

    ''' <summary>
    ''' Unlike the other Boolean helpers, the control method called here returns an object rather
    ''' than a flag, so success has to be derived from that object.
    ''' </summary>
    Public Shared Function SalTreeDeleteItem(ByVal handle As ISalWindow, ByVal itemNumber As Long) As Boolean

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)

        ' Any non-Nothing object from DeleteItem gives True and Nothing gives False. A deletion
        ' that yields no object is therefore reported just like a rejected handle.
        Return Not (treeObject.DeleteItem(itemNumber) Is Nothing)
    End Function

    ''' <summary>
    ''' Asks the control to begin editing the numbered item and passes its Boolean back unchanged. A
    ''' rejected handle gives False.
    ''' </summary>
    Public Shared Function SalTreeEditItem(ByVal handle As ISalWindow, ByVal itemNumber As Long) As Boolean

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.EditItem(itemNumber)
    End Function

    ''' <summary>
    ''' Mirror of SalTreeCollapseItem: same guards, same False fallback and the same unchecked
    ''' itemNumber, forwarded to ExpandItem.
    ''' </summary>
    Public Shared Function SalTreeExpandItem(ByVal handle As ISalWindow, ByVal itemNumber As Long) As Boolean

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.ExpandItem(itemNumber)
    End Function


    ''' <summary>
    ''' Passes the itemNumber and title through to FindItemByTitle. How itemNumber shapes the search
    ''' is the control's rule. A rejected handle gives -1.
    ''' </summary>
    Public Shared Function SalTreeFindItemByTitle(ByVal handle As ISalWindow, ByVal itemNumber As Long, ByVal title As String) As Long

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            ' -1 is the fallback for most Long results in this file. Only SalTreeGetItemData and
            ' SalTreeSetItemData use 0 instead.
            Return -1
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.FindItemByTitle(itemNumber, title)
    End Function


    ''' <summary>
    ''' Data-based twin of SalTreeFindItemByTitle. The Long data value is forwarded as is to
    ''' FindItemByData, and a rejected handle gives -1.
    ''' </summary>
    Public Shared Function SalTreeFindItemByData(ByVal handle As ISalWindow, ByVal itemNumber As Long, ByVal data As Long) As Long

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.FindItemByData(itemNumber, data)
    End Function

    ''' <summary>
    ''' Takes no item number because GetDropItem is parameterless. Only the handle is validated, and
    ''' -1 is returned when it is rejected.
    ''' </summary>
    Public Shared Function SalTreeGetDropItem(ByVal handle As ISalWindow) As Long

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.GetDropItem

    End Function


    ''' <summary>
    ''' Forwards itemNumber to FirstItem and returns its result. A rejected handle gives -1, so
    ''' callers that walk items should treat -1 as the end of the walk.
    ''' </summary>
    Public Shared Function SalTreeFirstItem(ByVal handle As ISalWindow, ByVal itemNumber As Long) As Long

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.FirstItem(itemNumber)

    End Function

    ''' <summary>
    ''' Maps a point to an item. Unlike its neighbours, it works in SalDecimal, logs under its own
    ''' source and method names, and wraps all of its work in a Try, so failures come back as a
    ''' value instead of propagating.
    ''' </summary>
    Public Shared Function SalTreeItemFromPoint(ByVal hWnd As ISalWindow, ByVal x_coord As SalDecimal, ByVal y_coord As SalDecimal) As SalDecimal
        Try
            ' Here the two guards log different messages, so the trace does tell a null handle
            ' apart from a handle that is not a tree.
            If hWnd Is Nothing Then
                SalTrace.WriteLine("Static_SalWin", "SalTreeItemFromPoint", "source is null", TraceLevel.Warning)
                ' False converted through SalDecimal's own conversion is the failure value shared
                ' by all three exit paths of this function.
                Return CType(False, SalDecimal)
            End If
            If Not TypeOf (hWnd) Is SalTreeControl Then
                SalTrace.WriteLine("Static_SalWin", "SalTreeItemFromPoint", "source is not a Tree Control", TraceLevel.Warning)
                Return CType(False, SalDecimal)
            End If

            ' Each coordinate's Value goes through Convert.ToInt32. A value outside the Int32
            ' range raises OverflowException, which the Catch turns into the failure value. If
            ' Value is Decimal or Double, fractions round half to even: 10.5 gives 10 and 11.5
            ' gives 12. ItemFromPoint's result is wrapped in a new SalDecimal.
            Return New SalDecimal(CType(hWnd, SalTreeControl).ItemFromPoint(Convert.ToInt32(x_coord.Value), Convert.ToInt32(y_coord.Value)))

        Catch ex As Exception
            ' Catches every exception, including any thrown inside ItemFromPoint, logs its message
            ' at Error level, and returns the same value as the guards.
            SalTrace.WriteLine("Static_SalWin", "SalTreeItemFromPoint", "Exception occurred: " & ex.Message, TraceLevel.Error)
            Return CType(False, SalDecimal)
        End Try
    End Function

    ''' <summary>
    ''' Reports the checked state of the numbered item through GetItemChecked. A rejected handle
    ''' reads as unchecked.
    ''' </summary>
    Public Shared Function SalTreeItemIsChecked(ByVal handle As ISalWindow, ByVal itemNumber As Long) As Boolean

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.GetItemChecked(itemNumber)

    End Function

    ''' <summary>
    ''' Reads through GetItemHasCheckbox whether the numbered item shows a checkbox.
    ''' SalTreeShowItemCheckbox is the matching setter in this file.
    ''' </summary>
    Public Shared Function SalTreeItemHasCheckbox(ByVal handle As ISalWindow, ByVal itemNumber As Long) As Boolean

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.GetItemHasCheckbox(itemNumber)

    End Function

    ''' <summary>
    ''' One of two parent lookups in this file. This one calls GetItemParent, while
    ''' SalTreeItemParent calls ItemParent. Both use -1 for a rejected handle.
    ''' </summary>
    Public Shared Function SalTreeGetItemParent(ByVal handle As ISalWindow, ByVal itemNumber As Long) As Long

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.GetItemParent(itemNumber)


    End Function

    ''' <summary>
    ''' Returns GetItemTooltip's text. String.Empty for a rejected handle is indistinguishable from
    ''' an item with no tooltip.
    ''' </summary>
    Public Shared Function SalTreeGetItemTooltip(ByVal handle As ISalWindow, ByVal itemNumber As Long) As String

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return String.Empty
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return String.Empty
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.GetItemTooltip(itemNumber)

    End Function


    ''' <summary>
    ''' Returns the Long stored on the item via GetItemData. Because the fallback is 0, a caller
    ''' cannot tell a rejected handle from an item whose data is 0.
    ''' </summary>
    Public Shared Function SalTreeGetItemData(ByVal handle As ISalWindow, ByVal itemNumber As Long) As Long

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.GetItemData(itemNumber)

    End Function

    ''' <summary>
    ''' Differs from SalTreeItemText in two ways. Its traces name the method and tell null apart
    ''' from wrong type. Its rejected-handle result is CStr(0), the one-character string "0", not an
    ''' empty string.
    ''' </summary>
    Public Shared Function SalTreeGetItemText(ByVal handle As ISalWindow, ByVal itemNumber As Long) As String

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTreeGetItemText", "Object is null", TraceLevel.Warning)
            Return CStr(0)
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTreeGetItemText", "Object is of wrong type", TraceLevel.Warning)
            Return CStr(0)
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.GetItemText(itemNumber)

    End Function

    ''' <summary>
    ''' Setter paired with SalTreeGetItemText, using the same method-specific trace messages. The
    ''' control's SetItemText result is returned, or False for a rejected handle.
    ''' </summary>
    Public Shared Function SalTreeSetItemText(ByVal handle As ISalWindow, ByVal itemNumber As Long, ByVal text As String) As Boolean

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTreeSetItemText", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTreeSetItemText", "Object is of wrong type", TraceLevel.Warning)
            Return False
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.SetItemText(itemNumber, text)

    End Function

    ''' <summary>
    ''' Parameterless query like SalTreeGetDropItem. It returns GetSelectedItem's item number, or -1
    ''' when the handle is rejected.
    ''' </summary>
    Public Shared Function SalTreeGetSelectedItem(ByVal handle As ISalWindow) As Long

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.GetSelectedItem

    End Function

    ''' <summary>
    ''' Like the other Boolean helpers, this one returns False for a null or non-tree
    ''' handle. Otherwise it returns the control's own SetSelectedItem result.
    ''' </summary>
    Public Shared Function SalTreeSetSelectedItem(ByVal handle As ISalWindow, ByVal itemNumber As Long) As Boolean

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.SetSelectedItem(itemNumber)

    End Function

    ''' <summary>
    ''' Passes parentIndex, index and title to InsertItem and returns the control's result. A
    ''' rejected handle gives -1.
    ''' </summary>
    Public Shared Function SalTreeInsertItem(ByVal handle As ISalWindow, ByVal parentIndex As Long, ByVal index As Long, ByVal title As String) As Long

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        ' Both indexes are narrowed with CInt first. Values such as 3 and 0 pass through
        ' unchanged, but a Long like 3000000000 throws OverflowException, which reaches the caller
        ' because there is no Try here.
        Return treeObject.InsertItem(CInt(parentIndex), CInt(index), title)

    End Function

    ''' <summary>
    ''' Returns ItemCount for the numbered item. The fallback is -1 rather than 0, so a rejected
    ''' handle is not read as a count of zero.
    ''' </summary>
    Public Shared Function SalTreeItemCount(ByVal handle As ISalWindow, ByVal itemNumber As Long) As Long

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.ItemCount(itemNumber)

    End Function

    ''' <summary>
    ''' Returns ItemIsExpanded. A rejected handle gives False, which reads the same as a collapsed
    ''' item.
    ''' </summary>
    Public Shared Function SalTreeItemIsExpanded(ByVal handle As ISalWindow, ByVal itemNumber As Long) As Boolean

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.ItemIsExpanded(itemNumber)

    End Function

    ''' <summary>
    ''' Second parent lookup, routed to the control's ItemParent rather than GetItemParent. It has
    ''' the same guards and the same -1 fallback as SalTreeGetItemParent.
    ''' </summary>
    Public Shared Function SalTreeItemParent(ByVal handle As ISalWindow, ByVal itemNumber As Long) As Long

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.ItemParent(itemNumber)

    End Function

    ''' <summary>
    ''' Returns ItemIsSelected for the numbered item. A rejected handle reads as not selected.
    ''' </summary>
    Public Shared Function SalTreeItemIsSelected(ByVal handle As ISalWindow, ByVal itemNumber As Long) As Boolean

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.ItemIsSelected(itemNumber)

    End Function

    ''' <summary>
    ''' Text read through the control's ItemText. A rejected handle gives String.Empty here, whereas
    ''' SalTreeGetItemText gives "0".
    ''' </summary>
    Public Shared Function SalTreeItemText(ByVal handle As ISalWindow, ByVal itemNumber As Long) As String

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return String.Empty
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return String.Empty
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.ItemText(itemNumber)

    End Function

    ''' <summary>
    ''' Steps forward from itemNumber via NextItem. The -1 fallback lets a traversal loop stop on a
    ''' rejected handle in the same way it stops on -1 from the control.
    ''' </summary>
    Public Shared Function SalTreeNextItem(ByVal handle As ISalWindow, ByVal itemNumber As Long) As Long

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.NextItem(itemNumber)
    End Function

    ''' <summary>
    ''' Backward counterpart of SalTreeNextItem, forwarding to PrevItem. A rejected handle gives -1.
    ''' </summary>
    Public Shared Function SalTreePrevItem(ByVal handle As ISalWindow, ByVal itemNumber As Long) As Long

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.PrevItem(itemNumber)

    End Function

    ''' <summary>
    ''' Sets the numbered item's checked state to value and returns SetItemChecked's result.
    ''' SalTreeItemIsChecked reads the state back.
    ''' </summary>
    Public Shared Function SalTreeSetItemChecked(ByVal handle As ISalWindow, ByVal itemNumber As Long, ByVal value As Boolean) As Boolean

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.SetItemChecked(itemNumber, value)
    End Function

    ''' <summary>
    ''' Forwards to SetItemShowCheckbox, whose name differs from this entry point. value turns the
    ''' item's checkbox on or off, and False is returned for a rejected handle.
    ''' </summary>
    Public Shared Function SalTreeShowItemCheckbox(ByVal handle As ISalWindow, ByVal itemNumber As Long, ByVal value As Boolean) As Boolean

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.SetItemShowCheckbox(itemNumber, value)

    End Function

    ''' <summary>
    ''' Returns a Long rather than a Boolean, passing back SetItemData's result. A rejected handle
    ''' gives 0, the same value used by SalTreeGetItemData.
    ''' </summary>
    Public Shared Function SalTreeSetItemData(ByVal handle As ISalWindow, ByVal itemNumber As Long, ByVal value As Long) As Long

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.SetItemData(itemNumber, value)

    End Function

    ''' <summary>
    ''' The Long value goes unchanged to SetItemFontEnh. How its bits map to font settings is
    ''' defined by the control, and a rejected handle gives False.
    ''' </summary>
    Public Shared Function SalTreeSetItemFontEnh(ByVal handle As ISalWindow, ByVal itemNumber As Long, ByVal value As Long) As Boolean

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.SetItemFontEnh(itemNumber, value)

    End Function

    ''' <summary>
    ''' Enables or disables the numbered item according to value and returns EnableItem's result, or
    ''' False for a rejected handle.
    ''' </summary>
    Public Shared Function SalTreeEnableItem(ByVal handle As ISalWindow, ByVal itemNumber As Long, ByVal value As Boolean) As Boolean

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.EnableItem(itemNumber, value)
    End Function

    ''' <summary>
    ''' Sets whether the numbered item may be edited and returns SetItemEditable's result. As with
    ''' every Boolean helper here, False also stands for a rejected handle.
    ''' </summary>
    Public Shared Function SalTreeSetItemEditable(ByVal handle As ISalWindow, ByVal itemNumber As Long, ByVal value As Boolean) As Boolean

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (handle) Is SalTreeControl Then
            SalTrace.WriteLine("SalWin", "SalTree", "Object is null", TraceLevel.Warning)
            Return False
        End If

        Dim treeObject As SalTreeControl
        treeObject = CType(handle, SalTreeControl)
        Return treeObject.SetItemEditable(itemNumber, value)

    End Function
#End Region
End Class
End Namespace
