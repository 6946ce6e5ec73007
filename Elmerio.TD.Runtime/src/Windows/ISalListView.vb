' Declares what a list-view control must provide: inserting items with text, an image index and a
' Long value; setting sub-item text; switching view modes; managing selection and item state;
' sorting; and column and image setup. Items are addressed by a Long index throughout, with
' sub-items as a second index.
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Public Interface ISalListView
    Inherits ISalControl
    ''' <summary>
    ''' InsertItemValue is InsertItem plus an itemValue. SetItemValue and GetItemValue can change or
    ''' read that value later.
    ''' </summary>
    Function InsertItem(ByVal itemIndex As Long, ByVal strItemText As String, ByVal imageIndex As Long) As Long
    Function InsertItemValue(ByVal itemIndex As Long, ByVal strItemText As String, ByVal imageIndex As Long, ByVal itemValue As Long) As Long
    Function SetItemText(ByVal itemIndex As Long, ByVal subItemIndex As Long, ByVal strItemText As String) As Boolean
    Function GetItemText(ByVal itemIndex As Long, ByVal subItemIndex As Long) As String
    Function SetItemValue(ByVal itemIndex As Long, ByVal itemValue As Long) As Boolean
    Function GetItemValue(ByVal itemIndex As Long) As Long

    ''' <summary>
    ''' ViewDetails and ViewList are Subs, so callers get no result from them, while ViewLargeIcons
    ''' and ViewSmallIcons return Boolean.
    ''' </summary>
    Sub ViewDetails()
    Sub ViewList()
    Function GetSelectedItem() As Long
    Overloads Function GetAllSelectedItems(ByVal nSelections As LongArray) As Long
    Overloads Function GetAllSelectedItems(ByVal nSelections As SalNumericArray(Of Long)) As Long
    Function AddImage(ByVal hPicLarge As Object, ByVal hPicSmall As Object) As Long
    Function SetColumnTitle(ByVal nColumn As Long, ByVal strColumnText As String) As Boolean
    Function DeleteItem(ByVal nItem As Long) As Long
    Function DeleteAllItems() As Boolean
    ''' <summary>
    ''' nNumColumns is passed apart from the three arrays. Both overloads take titles, alignments
    ''' and widths as separate arrays, in StringArray/LongArray/DecimalArray form or in
    ''' SalArray/SalNumericArray form.
    ''' </summary>
    Overloads Function AssignColumns(ByVal strTitles As StringArray, ByVal nAlignments As LongArray, ByVal nWidths As DecimalArray, ByVal nNumColumns As Long) As Boolean
    Overloads Function AssignColumns(ByVal strTitles As SalArray(Of String), ByVal nAlignments As SalNumericArray(Of Long), ByVal nWidths As SalNumericArray(Of Decimal), ByVal nNumColumns As Long) As Boolean
    ''' <summary>
    ''' Text, value and image index all come back through ByRef parameters. The Boolean return
    ''' reports only the call's outcome.
    ''' </summary>
    Function GetItem(ByVal nItemIndex As Long, ByVal nSubItemIndex As Long, ByRef strItemText As String, ByRef nItemValue As Long, ByRef nImageIndex As Long) As Boolean
    Function GetItemCount() As Long
    Function GetSelectedCount() As Long
    Function GetItemState(ByVal nItem As Long, ByVal nStateMask As Long) As Long
    Function SetSortOrder(ByVal nOrder As Long) As Boolean
    Function SortItems() As Boolean
    ''' <summary>
    ''' SetItemState takes the new state before the mask, while GetItemState takes only the item and
    ''' the mask.
    ''' </summary>
    Function SetItemState(ByVal nItem As Long, ByVal nNewState As Long, ByVal nStateMask As Long) As Boolean
    Function GetNextItem(ByVal itemIndex As Long, ByVal nFlags As Long) As Long
    Function InsertDetailsValue(ByVal itemIndex As Long, ByVal strText As SalArray(Of String), ByVal imageIndex As Long, ByVal itemValue As Long) As Long
    Function ViewLargeIcons() As Boolean
    Function ViewSmallIcons() As Boolean
    Function RemoveAllImages() As Boolean

End Interface
End Namespace 'Elmerio.TD.Runtime.Windows
