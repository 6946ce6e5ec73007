' Declares what a list-box control must provide: adding, inserting, deleting and finding items by
' text or by an attached Long value, single and multiple selection, database fill, tab stops, file
' listing, and per-item colours and pictures. Most item operations take a Long index and return a
' Long. Selection and state queries return Boolean.
Imports Elmerio.TD.Runtime.Database
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
''' <summary>
''' Unlike ISalGrid, this inherits only ISalControl, so list boxes do not pick up the child-window
''' members of ISalParentWindow.
''' </summary>
Public Interface ISalList
    Inherits ISalControl

#Region "Interface Members"

    ''' <summary>
    ''' SetMultiSelect changes one index at a time. The four GetMultiSelect overloads take a
    ''' SalLongArray, a SalDecimalArray, or a SalNumericArray of SalLong or SalDecimal, so any of
    ''' these array types can receive the selection.
    ''' </summary>
    Function SetMultiSelect(ByVal intIndex As Long, ByVal blnSelect As Boolean) As Boolean
    Overloads Function GetMultiSelect(ByVal selectedArray As SalLongArray) As Boolean
    Overloads Function GetMultiSelect(ByVal selectedArray As SalNumericArray(Of SalLong)) As Boolean
    Overloads Function GetMultiSelect(ByVal selectedArray As SalDecimalArray) As Boolean
    Overloads Function GetMultiSelect(ByVal selectedArray As SalNumericArray(Of SalDecimal)) As Boolean

#Region "WinListBox Functions"

    Function QueryMultiCount() As Long
    ''' <summary>
    ''' VisListArrayPopulate has overloads for both StringArray and SalArray(Of String). Either
    ''' array type can be passed without conversion.
    ''' </summary>
    Overloads Function VisListArrayPopulate(ByVal sText As StringArray) As Long
    Overloads Function VisListArrayPopulate(ByVal sText As SalArray(Of String)) As Long
    Function VisListDeleteSelected() As Long

#End Region 'WinListBox Functions

#Region "WinSetActive Functions"

    Function VisListFindString(ByVal startIndex As Long, ByVal textToFind As String) As Long
    Function VisListGetText(ByVal listItemIndex As Long) As String
    Function VisListGetFocusIndex() As Long
    Function VisListSetFocusIndex(ByVal listItemIndex As Long) As Long
#End Region 'WinSetActive Functions

#Region "SetActive Functions"
    ''' <summary>
    ''' Add, Delete and Insert return Long, while SetSelect and QueryState return Boolean.
    ''' </summary>
    Function Add(ByVal strToAdd As String) As Long
    Function Delete(ByVal index As Long) As Long
    Function SetSelect(ByVal index As Long) As Boolean
    Function Insert(ByVal index As Long, ByVal strToInsert As String) As Long
    Function QuerySelection() As Long
    ''' <summary>
    ''' QueryText writes the text into ByRef strFetchedText and returns a Long. QueryTextX returns
    ''' the String directly, for use inside expressions.
    ''' </summary>
    Function QueryText(ByVal index As Long, ByRef strFetchedText As String) As Long
    Function QueryTextX(ByVal index As Long) As String
    Function QueryState(ByVal index As Long) As Boolean
    Function QueryTextLength(ByVal index As Long) As Long
    Function SelectString(ByVal startIndex As Long, ByVal strToSearch As String) As Long

    ''' <summary>
    ''' These four overloads follow the grid's Populate set, adding hContext, useErrException or
    ''' both, but without the grid's intFillMethod argument.
    ''' </summary>
    Function Populate(ByVal dbHandle As SqlHandle, ByVal query As SqlStatement) As Boolean
    Function Populate(ByVal dbHandle As SqlHandle, ByVal query As SqlStatement, ByVal useErrException As Boolean) As Boolean
    Function Populate(ByVal dbHandle As SqlHandle, ByVal query As SqlStatement, ByVal hContext As SalContext) As Boolean
    Function Populate(ByVal dbHandle As SqlHandle, ByVal query As SqlStatement, ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean


    Overloads Function SetTabs(ByVal nArrayTabStops As SalDecimalArray) As Boolean
    Overloads Function SetTabs(ByVal nArrayTabStops As SalNumericArray(Of SalDecimal)) As Boolean
    ''' <summary>
    ''' The path comes in as a SalTextBoxString, while strPathName is ByRef, so the implementation
    ''' can write a path back to the caller.
    ''' </summary>
    Function Files(ByVal path As SalTextBoxString, ByRef strPathName As String, ByVal fileAttr As Long) As Boolean
    Function QueryFile(ByRef strReceivePath As String) As Boolean
    Function Redraw(ByVal bRedraw As Boolean) As Boolean
    Function QueryCount() As Long
    Function Clear() As Boolean

#End Region 'SetActive Functions
    ''' <summary>
    ''' VisListAddValue, VisListInsertValue, VisListFindValue, VisListGetValue and VisListSetValue
    ''' attach a Long value to an item and use it. VisListFindValue searches from startIndex, the
    ''' way VisListFindString does by text.
    ''' </summary>
    Function VisListAddValue(ByVal strTextToAdd As String, ByVal intValueToAdd As Long) As Long
    Function VisListInsertValue(ByVal intIndexToInsertAt As Long, ByVal strTextToInsert As String, ByVal intValueToInsert As Long) As Long
    Function VisListFindValue(ByVal startIndex As Long, ByVal ValueToFind As Long) As Long
    Function VisListGetValue(ByVal index As Long) As Long
    Function VisListClearSelection() As Boolean


    Function VisListGetFlags(ByVal nIdx As Long) As Long
    Function VisListInsertColor(ByVal nIdx As Long, ByVal newText As String, ByVal newColor As Long) As Long
    Function VisListAddColor(ByVal sText As String, ByVal nColor As Long) As Long
    ''' <summary>
    ''' Pictures come as an Integer pair, one normal and one selected. The "Value" variants also
    ''' attach a Long value in the same call.
    ''' </summary>
    Function VisListAddPicture(ByVal sText As String, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer) As Long
    Function VisListAddPictureValue(ByVal sText As String, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer, ByVal value As Long) As Long

    Function VisListGetPicture(ByVal index As Long, ByRef hPicNormal As Integer, ByRef hPicSelect As Integer) As Boolean

    Function VisListInsertPicture(ByVal index As Long, ByVal sText As String, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer) As Long

    Function VisListInsertPictureValue(ByVal index As Long, ByVal sText As String, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer, ByVal value As Long) As Long

    ''' <summary>
    ''' VisListSetPicture returns Long, but VisListGetPicture returns Boolean and hands both
    ''' pictures back through ByRef Integers.
    ''' </summary>
    Function VisListSetPicture(ByVal index As Long, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer) As Long


    Function VisListScroll(ByVal nIdx As Long) As Long
    Function VisListSetText(ByVal nIdx As Long, ByVal newText As String) As Long
    Function VisListSetValue(ByVal nIdx As Long, ByVal newValue As Long) As Long
    Function VisListGetDropDownState() As Boolean
    Function VisListGetIndexFromPoint(ByVal pointX As Long, ByVal pointY As Long) As Long


#End Region 'Interface Members

End Interface 'ISALList
End Namespace 'Elmerio.TD.Runtime.Windows
