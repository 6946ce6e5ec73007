Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class VisListBox

    ' ISalList: the list functions the VisListBox shares with the SAL list box.

    Public Function VisListAddValue(ByVal strTextToAdd As String, ByVal intValueToAdd As Long) As Long Implements ISalList.VisListAddValue
        Return VisListInsertValue(-1, strTextToAdd, intValueToAdd)
    End Function

    ''' <summary>
    ''' The picture resource numbers of an item; False for an index outside the list.
    ''' </summary>
    Public Function VisListGetPicture(ByVal index As Long, ByRef hPicNormal As Integer, ByRef hPicSelect As Integer) As Boolean Implements ISalList.VisListGetPicture
        Return GetPictureNumber(index, hPicNormal, hPicSelect) = 0
    End Function

    Public Function VisListGetText(ByVal listItemIndex As Long) As String Implements ISalList.VisListGetText
        If listItemIndex < 0 Then Return String.Empty
        Return QueryTextX(listItemIndex)
    End Function

    ''' <summary>
    ''' The first item after startIndex whose text starts with textToFind, ignoring case; the search
    ''' starts at the top when startIndex is -1 or past the end. -1 when none matches.
    ''' </summary>
    Public Function VisListFindString(ByVal startIndex As Long, ByVal textToFind As String) As Long Implements ISalList.VisListFindString
        Dim first As Integer = CInt(startIndex) + 1
        If first < 0 OrElse first >= Me.Items.Count Then first = 0
        For i As Integer = first To Me.Items.Count - 1
            If QueryTextX(i).StartsWith(textToFind, StringComparison.CurrentCultureIgnoreCase) Then Return i
        Next
        Return -1
    End Function

    Public Function VisListGetFocusIndex() As Long Implements ISalList.VisListGetFocusIndex
        Return Me.SelectedIndex
    End Function

    ''' <summary>
    ''' Selects the item; -1 for an index outside the list.
    ''' </summary>
    Public Function VisListSetFocusIndex(ByVal listItemIndex As Long) As Long Implements ISalList.VisListSetFocusIndex
        If listItemIndex < 0 OrElse listItemIndex >= Me.Items.Count Then Return -1
        Me.SelectedIndex = CInt(listItemIndex)
        Return Me.SelectedIndex
    End Function

    ''' <summary>
    ''' Replaces the items with the strings of the array; the number of items added.
    ''' </summary>
    Public Function VisListArrayPopulate(ByVal sText As StringArray) As Long Implements ISalList.VisListArrayPopulate
        Clear()
        For index As Integer = 0 To CInt(sText.TrueLength) - 1
            Insert(index, sText(index))
        Next
        Return Me.Items.Count
    End Function

    Public Function VisListArrayPopulate(ByVal sText As SalArray(Of String)) As Long Implements ISalList.VisListArrayPopulate
        Clear()
        For index As Integer = 0 To CInt(sText.TrueLength) - 1
            Insert(index, sText(index))
        Next
        Return Me.Items.Count
    End Function

    Private ReadOnly Property IsMultiSelect As Boolean
        Get
            Return Me.SelectionMode = System.Windows.Controls.SelectionMode.Multiple
        End Get
    End Property

    ''' <summary>
    ''' The number of selected items of a multiple-selection list, -1 for a single-selection one.
    ''' </summary>
    Public Function QueryMultiCount() As Long Implements ISalList.QueryMultiCount
        If Not IsMultiSelect Then Return -1
        Return Me.SelectedItems.Count
    End Function

    ''' <summary>
    ''' Selects or deselects one item of a multiple-selection list, or every item for index -1.
    ''' </summary>
    Public Function SetMultiSelect(ByVal intIndex As Long, ByVal blnSelect As Boolean) As Boolean Implements ISalList.SetMultiSelect
        If Not IsMultiSelect OrElse intIndex < -1 OrElse intIndex >= Me.Items.Count Then Return False
        If intIndex = -1 Then
            If blnSelect Then Me.SelectAll() Else Me.UnselectAll()
        ElseIf blnSelect Then
            Me.SelectedItems.Add(Me.Items(CInt(intIndex)))
        Else
            Me.SelectedItems.Remove(Me.Items(CInt(intIndex)))
        End If
        Return True
    End Function

    ''' <summary>
    ''' The indexes of the selected items, in list order; False when none is selected or the list
    ''' has single selection.
    ''' </summary>
    Private Function SelectedIndexList() As List(Of Integer)
        Dim indexes As New List(Of Integer)
        If Not IsMultiSelect Then Return indexes
        For i As Integer = 0 To Me.Items.Count - 1
            If Me.SelectedItems.Contains(Me.Items(i)) Then indexes.Add(i)
        Next
        Return indexes
    End Function

    Public Function GetMultiSelect(ByVal selectedArray As SalLongArray) As Boolean Implements ISalList.GetMultiSelect
        Dim indexes As List(Of Integer) = SelectedIndexList()
        selectedArray.Clear()
        For i As Integer = 0 To indexes.Count - 1
            selectedArray.Value(i) = indexes(i)
        Next
        Return indexes.Count > 0
    End Function

    Public Function GetMultiSelect(ByVal selectedArray As SalNumericArray(Of SalLong)) As Boolean Implements ISalList.GetMultiSelect
        Dim indexes As List(Of Integer) = SelectedIndexList()
        selectedArray.Clear()
        For i As Integer = 0 To indexes.Count - 1
            selectedArray(i) = New SalLong(CLng(indexes(i)))
        Next
        Return indexes.Count > 0
    End Function

    Public Function GetMultiSelect(ByVal selectedArray As SalDecimalArray) As Boolean Implements ISalList.GetMultiSelect
        Dim indexes As List(Of Integer) = SelectedIndexList()
        selectedArray.Clear()
        For i As Integer = 0 To indexes.Count - 1
            selectedArray.Value(i) = indexes(i)
        Next
        Return indexes.Count > 0
    End Function

    Public Function GetMultiSelect(ByVal selectedArray As SalNumericArray(Of SalDecimal)) As Boolean Implements ISalList.GetMultiSelect
        Dim indexes As List(Of Integer) = SelectedIndexList()
        selectedArray.Clear()
        For i As Integer = 0 To indexes.Count - 1
            selectedArray(i) = New SalDecimal(CDec(indexes(i)))
        Next
        Return indexes.Count > 0
    End Function

End Class
End Namespace
