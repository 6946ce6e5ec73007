Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation

Namespace Windows

''' <summary>
''' The outline functions that the tree view and the drop-down tree view share, addressed by item
''' number.
''' </summary>
Public Interface ISalTreeView
    Inherits ISalList

    ''' <summary>
    ''' Functions taking nIndex address an item by its number. Those taking hItem take a Long
    ''' handle, and VisListGetItemIndex maps a handle back to its number. A caller holding one kind
    ''' of value must convert it before calling a function that expects the other.
    ''' </summary>
    Function VisListCollapse(nIndex As Long) As Boolean
    Function VisListDeleteChild(nIndex As Long) As Long
    Function VisListDeleteDescendents(nIndex As Long) As Long
    ''' <summary>
    ''' hPicNormal and hpicSelect give the item's picture in its normal and its selected state.
    ''' </summary>
    Function VisListDemote(nIndex As Long, hPicNormal As Integer, hpicSelect As Integer) As Boolean
    Function VisListExpand(nIndex As Long) As Boolean
    Function VisListExpandDescendents(nIndex As Long) As Boolean
    Function VisListFindItemValue(nValue As Long) As String
    Function VisListFreeChild(hItem As Long) As Boolean
    Function VisListFreeDescendents(hItem As Long) As Boolean
    Function VisListGetItemColor(hItem As Long) As Long
    Function VisListGetItemFlags(hItem As Long) As Long
    Function VisListGetItemFont(hItem As Long) As System.Drawing.Font
    Function VisListGetItemHandle(nIndex As Long) As TreeNode
    Function VisListGetItemIndex(hItem As Long) As Long
    ''' <summary>
    ''' Both pictures come back through ByRef Object parameters. The Boolean result reports whether
    ''' they were filled.
    ''' </summary>
    Function VisListGetItemPicture(hItem As Long, ByRef hPicNormal As Object, ByRef hPicSelect As Object) As Boolean
    Function VisListGetItemText(hItem As Long) As String
    Function VisListGetLevel(hItem As Long) As Long
    Function VisListGetNextSiblingNumber(hItem As Long) As Long
    Function VisListGetParentNumber(hItem As Long) As Long
    Function VisListGetPrevSiblingNumber(hItem As Long) As Long
    ''' <summary>
    ''' The root number needs no argument, so it is the usual starting point for walking the outline
    ''' with the parent and sibling functions.
    ''' </summary>
    Function VisListGetRootNumber() As Long
    Function VisListSetIndent(ByVal nIndex As Long) As Boolean
    Function VisListShowOutline(ByVal nLevel As Long) As Boolean
End Interface

End Namespace
