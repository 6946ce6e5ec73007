' Declares what a grid control must provide: picking rows by pairs of flag masks, creating and
' looking up columns, filling the grid from and writing it back through an SqlHandle, XML and file
' import and export, and colour, font and picture settings per cell, row, column and header. Many
' query members return their results through ByRef parameters instead of return values. These come
' in SalLong and SalDecimal overloads, so a caller can pass either kind of variable as it is. An
' implementer must supply every overload listed, because an interface has no optional members.
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.SalInterop
Imports Elmerio.TD.Runtime.Database
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.Windows

Namespace Windows
''' <summary>
''' Inheriting ISalParentWindow as well as ISalControl gives a grid the child-window members such as
''' GetFirstChild, FindWindow and SendMsgToChildren. Code that walks the children of a parent window
''' can therefore take a grid too.
''' </summary>
Public Interface ISalGrid
    Inherits ISalControl, ISalParentWindow
#Region "Interface Members"

#Region "Grid and Grid Functions"
    '****************************************************
    '
    '                   GRID FUNCTIONS
    '
    '****************************************************
    Function AnyRows(ByVal intFlagsOn As Long, ByVal intFlagsOff As Long) As Boolean
    Function ClearSelection() As Boolean
    ''' <summary>
    ''' ColumnAverage and ColumnSum return Decimal rather than Long, so the return type does not cut
    ''' off a fractional result.
    ''' </summary>
    Function ColumnAverage(ByVal intColumn As Long, ByVal intFlagsOn As Long, ByVal intFlagsOff As Long) As Decimal
    Function ColumnSum(ByVal intColumn As Long, ByVal intFlagsOn As Long, ByVal intFlagsOff As Long) As Decimal
    ''' <summary>
    ''' As the Default property, this lets a caller write grid(n) to get the SalColumn for column n.
    ''' It is not ReadOnly, so an implementer must also provide a setter that takes grid(n) = col.
    ''' </summary>
    Default Property ColumnHandler(ByVal lngColumn As Long) As SalColumn
    Function CopyRows(ByVal intFlagsOn As Long, ByVal intFlagsOff As Long) As Boolean
    ''' <summary>
    ''' CreateColumn and CreateColumnEx order their arguments differently: here intMaxChars comes
    ''' before strTitle, while CreateColumnEx takes strTitle, then intMaxChars, then nDataType.
    ''' Moving a call from one to the other means reordering, not just appending. intDispWidth is
    ''' Decimal despite its prefix.
    ''' </summary>
    Function CreateColumn(ByVal lngColumnPos As Long, ByVal intDispWidth As Decimal, ByVal intMaxChars As Long, ByVal strTitle As String) As Long
    Function CreateColumnEx(ByVal lngColumnPos As Long, ByVal intDispWidth As Decimal, ByVal strTitle As String, ByVal intMaxChars As Long, ByVal nDataType As Long) As Long
    ''' <summary>
    ''' Unlike CreateColumn, this takes its position as Integer rather than Long and returns
    ''' ISalWindow rather than a Long. The caller must cast the result to reach column-specific
    ''' members.
    ''' </summary>
    Function CreateColumnFromClass(ByVal strClassName As String, ByVal colPos As Integer) As ISalWindow
    ''' <summary>
    ''' QueryRowHeader mirrors this signature: the title, width, flags and column passed in ByVal
    ''' here come back there through ByRef String, SalLong and SalColumn parameters, with an extra
    ''' intMaxTitle argument.
    ''' </summary>
    Function DefineRowHeader(ByVal strTitle As String, ByVal intWidth As Long, ByVal intFlags As Long, ByVal hCol As SalColumn) As Boolean
    Function DefineSplitWindow(ByVal intRowsLowerHalf As Long, ByVal bDragAdjust As Boolean) As Boolean
    ''' <summary>
    ''' DeleteRow and InsertRow take their row as SalLong, while most other row arguments in this
    ''' interface are plain Long.
    ''' </summary>
    Function DeleteRow(ByVal intRow As SalLong, ByVal intFlag As Long) As Boolean
    Function DeleteSelected(ByVal objDBHandle As SqlHandle) As Boolean
    Function DestroyColumns() As Boolean
    ''' <summary>
    ''' DoDeletes, DoInserts and DoUpdates each take the SqlHandle to run against. DoDeletes takes a
    ''' Long flag value where the other two take a Boolean bClearFlag.
    ''' </summary>
    Function DoDeletes(ByVal objDBHandle As SqlHandle, ByVal intFlagOn As Long) As Boolean
    Function DoInserts(ByVal objDBHandle As SqlHandle, ByVal bClearFlag As Boolean) As Boolean
    Function DoUpdates(ByVal objDBHandle As SqlHandle, ByVal bClearFlag As Boolean) As Boolean
    Function FetchRow(ByVal intRow As Long) As Long
    ''' <summary>
    ''' The row is ByRef, so an implementation can write a row number back into the caller's
    ''' variable. The SalLong and SalDecimal overloads of FindNextRow and FindPrevRow let either
    ''' kind of variable bind without conversion.
    ''' </summary>
    Overloads Function FindNextRow(ByRef intRow As SalLong, ByVal intFlagsOn As Long, ByVal intFlagsOff As Long) As Boolean
    Overloads Function FindNextRow(ByRef intRow As SalDecimal, ByVal intFlagsOn As Long, ByVal intFlagsOff As Long) As Boolean
    Overloads Function FindPrevRow(ByRef intRow As SalLong, ByVal intFlagsOn As Long, ByVal intFlagsOff As Long) As Boolean
    Overloads Function FindPrevRow(ByRef intRow As SalDecimal, ByVal intFlagsOn As Long, ByVal intFlagsOff As Long) As Boolean
    ''' <summary>
    ''' Text comes back through ByRef strText, not the return value. The setter, SetColumnText,
    ''' names its column argument intColumnID instead of intColumnNum.
    ''' </summary>
    Function GetColumnText(ByVal intColumnNum As Long, ByRef strText As String) As Boolean
    Function GetColumnTitle(ByVal hCol As SalColumn, ByRef strTitle As String, ByVal lngMaxLength As Long) As Long
    ''' <summary>
    ''' FindDateTime, VisTblFindNumber and VisTblFindString share one shape: start row, column,
    ''' value to match, and a Long result. They differ only in the value's type.
    ''' </summary>
    Function FindDateTime(ByVal nStartRow As Long, ByVal hWndColumn As SalColumn, ByVal dtDateTime As Date) As Long
    Function GetColumnWindow(ByVal intColumn As Long, ByVal intFlags As Long) As SalColumn
    Function GetGrid() As SalChildGrid
    Function GridSetAltRowBackColors(ByVal nColor1 As SalDecimal, ByVal nColor2 As SalDecimal) As Boolean
    Function InsertRow(ByVal intRow As SalLong) As Long
    Function KillEdit() As Boolean
    Function KillFocused() As Boolean
    Sub PrintPreview()
    Sub PrintIt()
    ''' <summary>
    ''' intRow, hCol and intFlags are all ByRef outputs. hCol is typed ISalWindow rather than
    ''' SalColumn, so a caller must cast it before using it with members that take a SalColumn.
    ''' </summary>
    Function ObjectsFromPoint(ByVal intX As Long, ByVal intY As Long, ByRef intRow As SalDecimal, ByRef hCol As ISalWindow, ByRef intFlags As SalDecimal) As Boolean
    Function PasteRows() As Boolean
    Function PopulateFromXML(ByVal file As String, ByVal rootNode As String, ByVal isTableNode As Boolean, ByVal useSchema As Boolean) As Boolean
    Function SetFromXMLSchema(ByVal file As String) As Boolean
    ''' <summary>
    ''' The four Populate overloads share their first three parameters and add hContext,
    ''' useErrException, or both. An implementer must provide all four even if some simply forward
    ''' to another.
    ''' </summary>
    Function Populate(ByVal objDBHandle As SqlHandle, ByVal objQuery As SqlStatement, ByVal intFillMethod As Long) As Boolean
    Function Populate(ByVal objDBHandle As SqlHandle, ByVal objQuery As SqlStatement, ByVal intFillMethod As Long, ByVal hContext As SalContext) As Boolean
    Function Populate(ByVal objDBHandle As SqlHandle, ByVal objQuery As SqlStatement, ByVal intFillMethod As Long, ByVal useErrException As Boolean) As Boolean
    Function Populate(ByVal objDBHandle As SqlHandle, ByVal objQuery As SqlStatement, ByVal intFillMethod As Long, ByVal hContext As SalContext, ByVal useErrException As Boolean) As Boolean
    Function QueryColumnID(ByVal hCol As SalColumn) As Long
    Function QueryColumnPos(ByVal hCol As SalColumn) As Long
    ''' <summary>
    ''' The width comes back through a ByRef SalDecimal; the Boolean return carries only the call's
    ''' outcome.
    ''' </summary>
    Function QueryColumnWidth(ByVal hCol As SalColumn, ByRef dblWidth As SalDecimal) As Boolean
    Function QueryFocus(ByRef intRow As SalLong, ByRef hCol As SalColumn) As Boolean
    Function QueryFocus(ByRef intRow As SalDecimal, ByRef hCol As SalColumn) As Boolean
    Function QueryRowFlags(ByVal intRow As Long, ByVal intFlags As Long) As Boolean
    Function QueryRowHeader(ByRef strTitle As String, ByVal intMaxTitle As Long, ByRef intWidth As SalLong, ByRef intFlags As SalLong, ByRef hCol As SalColumn) As Boolean
    Function QueryContext() As Long
    ''' <summary>
    ''' The eight QueryScroll overloads cover every mix of SalLong and SalDecimal for the three
    ''' ByRef arguments (2 × 2 × 2). For example, a call with a SalLong position and two SalDecimal
    ''' ranges binds the overload on the next-but-one line.
    ''' </summary>
    Function QueryScroll(ByRef nPosition As SalLong, ByRef nMinRange As SalLong, ByRef nMaxRange As SalLong) As Boolean
    Function QueryScroll(ByRef nPosition As SalDecimal, ByRef nMinRange As SalDecimal, ByRef nMaxRange As SalDecimal) As Boolean
    Function QueryScroll(ByRef nPosition As SalLong, ByRef nMinRange As SalDecimal, ByRef nMaxRange As SalDecimal) As Boolean
    Function QueryScroll(ByRef nPosition As SalLong, ByRef nMinRange As SalLong, ByRef nMaxRange As SalDecimal) As Boolean
    Function QueryScroll(ByRef nPosition As SalDecimal, ByRef nMinRange As SalDecimal, ByRef nMaxRange As SalLong) As Boolean
    Function QueryScroll(ByRef nPosition As SalDecimal, ByRef nMinRange As SalLong, ByRef nMaxRange As SalDecimal) As Boolean
    Function QueryScroll(ByRef nPosition As SalDecimal, ByRef nMinRange As SalLong, ByRef nMaxRange As SalLong) As Boolean
    Function QueryScroll(ByRef nPosition As SalLong, ByRef nMinRange As SalDecimal, ByRef nMaxRange As SalLong) As Boolean
    ''' <summary>
    ''' DefineSplitWindow takes the lower-half row count as Long, but it comes back here as a ByRef
    ''' SalDecimal, alongside a ByRef Boolean for drag adjustment.
    ''' </summary>
    Function QuerySplitWindow(ByRef intRowsLowerHalf As SalDecimal, ByRef bDragAdjust As Boolean) As Boolean
    Function QueryTableFlags(ByVal intFlags As Long) As Boolean
    ''' <summary>
    ''' The four QueryVisibleRange overloads cover every SalLong/SalDecimal mix of the two ByRef
    ''' bounds, for the same reason as QueryScroll.
    ''' </summary>
    Function QueryVisibleRange(ByRef intRangeMin As SalLong, ByRef intRangeMax As SalLong) As Boolean
    Function QueryVisibleRange(ByRef intRangeMin As SalDecimal, ByRef intRangeMax As SalDecimal) As Boolean
    Function QueryVisibleRange(ByRef intRangeMin As SalDecimal, ByRef intRangeMax As SalLong) As Boolean
    Function QueryVisibleRange(ByRef intRangeMin As SalLong, ByRef intRangeMax As SalDecimal) As Boolean
    Function Reset() As Boolean
    Function SetColumnText(ByVal intColumnID As Long, ByVal strText As String) As Boolean
    Function SetFlagsAnyRows(ByVal intFlags As Long, ByVal blnSet As Boolean, ByVal intFlagsOn As Long, ByVal intFlagsOff As Long) As Boolean
    Function SetFocusCell(ByVal intRow As Long, ByVal hCol As SalColumn, ByVal intEditMin As Long, ByVal intEditMax As Long) As Boolean
    Function SetContext(ByVal intRow As Long) As Boolean
    Function SetFocusRow(ByVal intRow As Long) As Boolean
    Function SetLockedColumns(ByVal intColumns As Long) As Boolean
    Function SetRange(ByVal intMinRow As Long, ByVal intMaxRow As Long) As Boolean
    Function SetRow(ByVal intRowPos As Long) As Long
    Function SetRowHeight(ByVal newPercent As Long) As Boolean
    Function SetRowFlags(ByVal intRow As Long, ByVal intFlags As Long, ByVal bSet As Boolean) As Boolean
    Function SetTableFlags(ByVal intFlags As Long, ByVal bSet As Boolean) As Boolean
    ''' <summary>
    ''' SetCellPicture types gridArea and propType as Integer, while SetCellProp uses Long for the
    ''' same positions. Under Option Strict On, a Long variable cannot be passed here without an
    ''' explicit narrowing conversion.
    ''' </summary>
    Function SetCellPicture(ByVal gridArea As Integer, ByVal column As SalColumn, ByVal rowNum As Long, ByVal propType As Integer, ByVal image As String) As Boolean
    Function SetCellProp(ByVal gridArea As Long, ByVal column As SalColumn, ByVal row As Long, ByVal propType As Long, ByVal dwPropValue As Long) As Boolean
    ''' <summary>
    ''' The parameter order mirrors SetCellProp (Long, SalColumn, Long, Long, value). arg5 is the
    ''' only ByRef parameter, so it is where the property value is written back.
    ''' </summary>
    Function GetCellProp(ByVal arg1 As Long, ByVal arg2 As SalColumn, ByVal arg3 As Long, ByVal arg4 As Long, ByRef arg5 As Long) As Boolean
    ''' <summary>
    ''' SetCellType and GetCellType have matching parameter types, except that arg1 is ByVal in the
    ''' setter and ByRef in the getter. SetColumnType and GetColumnType follow the same pattern.
    ''' </summary>
    Function SetCellType(ByVal arg0 As Long, ByVal arg1 As Long, ByVal arg2 As ISalWindow, ByVal arg3 As Long) As Boolean
    Function GetCellType(ByVal arg0 As Long, ByRef arg1 As Long, ByVal arg2 As ISalWindow, ByVal arg3 As Long) As Boolean
    Function [Export](ByVal filename As String, ByVal format As Long) As Boolean
    ''' <summary>
    ''' ExportEx adds visibleOnly and reserved to the filename and format that Export takes.
    ''' </summary>
    Function ExportEx(ByVal filename As String, ByVal format As Long, ByVal visibleOnly As Boolean, ByVal reserved As Long) As Boolean
    Function [Import](ByVal filename As String, ByVal format As Long) As Boolean
    Function SetColumnType(ByVal arg1 As Long, ByVal arg2 As ISalWindow) As Boolean
    Function GetColumnType(ByRef arg1 As Long, ByVal arg2 As ISalWindow) As Boolean
    Function SetSummaryColumn(ByVal arg1 As Long, ByVal arg2 As Long) As Boolean
    Function SetSummaryColumnLabel(ByVal arg1 As Long, ByVal arg2 As String) As Boolean
    Function SetSummaryColumnValue(ByVal arg1 As Long, ByVal arg2 As String) As Boolean
    ''' <summary>
    ''' Sorting comes in three signatures: a plain Long array plus a Long here, a single column ID
    ''' and order in SortRows, and a SalArray of columns with a SalNumericArray of Long flags in
    ''' MTblSort.
    ''' </summary>
    Function SortRowsMultiColumn(ByVal arg1() As Long, ByVal arg2 As Long) As Boolean
    Function SortRows(ByVal nColumnID As Long, ByVal nOrder As Long) As Boolean
    Function SummaryBarRefresh() As Boolean
    Function UseSummaryRow(ByVal arg1 As Boolean) As Boolean
    Function TblScroll(ByVal intRow As Long, ByVal hCol As SalColumn, ByVal intTBLScroll As Long) As Boolean
    Function VisTblAutoSizeColumn(ByVal hCol As SalColumn) As Boolean
    Function VisTblFindNumber(ByVal intStartRow As Long, ByVal hWndColumn As SalColumn, ByVal intNumber As Decimal) As Long
    Function VisTblFindString(ByVal intStartRow As Long, ByVal hWndColumn As SalColumn, ByVal strString As String) As Long
    ''' <summary>
    ''' Each VisTblSet colour member has a VisTblGet partner that returns both colours through ByRef
    ''' Long parameters. VisTblSetRowColor takes one colour, but VisTblGetRowColor still returns a
    ''' fore and back pair, like VisTblSetRowColorEx.
    ''' </summary>
    Function VisTblSetColColor(ByVal intCol As Long, ByVal foreColor As Long, ByVal backColor As Long) As Boolean
    Function VisTblGetColColor(ByVal intCol As Long, ByRef foreColor As Long, ByRef backColor As Long) As Boolean
    Function VisTblSetColHdrColor(ByVal intCol As Long, ByVal foreColor As Long, ByVal backColor As Long) As Boolean
    Function VisTblGetColHdrColor(ByVal intCol As Long, ByRef foreColor As Long, ByRef backColor As Long) As Boolean
    Function VisTblSetRowColor(ByVal intRow As Long, ByVal intColor As Long) As Boolean
    Function VisTblSetRowColorEx(ByVal intRow As Long, ByVal foreColor As Long, ByVal backColor As Long) As Boolean
    Function VisTblGetRowColor(ByVal intRow As Long, ByRef foreColor As Long, ByRef backColor As Long) As Boolean
    Function VisTblSetRowHdrColor(ByVal intRow As Long, ByVal foreColor As Long, ByVal backColor As Long) As Boolean
    Function VisTblGetRowHdrColor(ByVal intRow As Long, ByRef foreColor As Long, ByRef backColor As Long) As Boolean
    ''' <summary>
    ''' The font getters return the flag as a Long result rather than through a ByRef argument as
    ''' the colour getters do.
    ''' </summary>
    Function VisTblSetRowFont(ByVal intRow As Long, ByVal fontFlag As Long) As Boolean
    Function VisTblGetRowFont(ByVal intRow As Long) As Long
    Function VisTblSetCellColor(ByVal intRow As Long, ByVal intCol As Long, ByVal foreColor As Long, ByVal backColor As Long) As Boolean
    Function VisTblGetCellColor(ByVal intRow As Long, ByVal intCol As Long, ByRef foreColor As Long, ByRef backColor As Long) As Boolean
    Function VisTblSetCellFont(ByVal intRow As Long, ByVal intCol As Long, ByVal fontFlag As Long) As Boolean
    Function VisTblGetCellFont(ByVal intRow As Long, ByVal intCol As Long) As Long
    Function VisTblGetCell(ByVal intRow As Long, ByVal hWndColumn As SalColumn) As String
    ''' <summary>
    ''' Overload resolution picks the Integer version for an Integer argument. A Long argument
    ''' converts to Integer only by narrowing but to Object by widening, so it goes to the Object
    ''' version.
    ''' </summary>
    Overloads Function VisTblSetRowPicture(ByVal intFlags As Long, ByVal hPic As Object) As Boolean
    Overloads Function VisTblSetRowPicture(ByVal intFlags As Long, ByVal hPic As Integer) As Boolean
    Function VisTblAllRows(ByVal intFlagsOn As Long, ByVal intFlagsOff As Long) As Boolean


    Function MTblSetRowFlagImage(ByVal nRowFlag As Long, ByVal nImage As Object, ByVal nFlags As Long) As Boolean
    Function MTblSort(ByVal hWndACols As SalArray(Of SalColumn), ByVal naColSortFlags As SalNumericArray(Of Long)) As Boolean
    ''' <summary>
    ''' WriteXMLandSchemaEx adds the usual nFlagsOn and nFlagsOff pair to the arguments of
    ''' WriteXMLandSchema.
    ''' </summary>
    Function WriteXMLandSchema(ByVal sPath As String, ByVal bFrontEnd As Boolean, ByVal nWriteTypes As Long) As Boolean
    Function WriteXMLandSchemaEx(ByVal sPath As String, ByVal bFrontEnd As Boolean, ByVal nWriteTypes As Long, ByVal nFlagsOn As Long, ByVal nFlagsOff As Long) As Boolean
    ''' <summary>
    ''' Both parameters lack a modifier and so default to ByVal. rowNum is Integer, unlike the Long
    ''' row numbers elsewhere in this interface.
    ''' </summary>
    Function RowOfGridToObjectArray(rowNum As Integer, columnList() As SalColumn) As Object()

    ''' <summary>
    ''' Column looks a column up by name and returns SalColumn. The typed variants below return
    ''' SalColumnString, SalColumnLong, SalColumnDecimal or SalColumnDate, so callers need no cast.
    ''' </summary>
    Function Column(ByVal strColumnName As String) As Elmerio.TD.Runtime.Windows.SalColumn
    Function ColumnString(ByVal strColumnName As String) As Elmerio.TD.Runtime.Windows.SalColumnString
    Function ColumnLong(ByVal strColumnName As String) As Elmerio.TD.Runtime.Windows.SalColumnLong
    Function ColumnDecimal(ByVal strColumnName As String) As Elmerio.TD.Runtime.Windows.SalColumnDecimal
    Function ColumnDate(ByVal strColumnName As String) As Elmerio.TD.Runtime.Windows.SalColumnDate

    Function TableDataSource() As System.Data.DataTable
    ''' <summary>
    ''' LockedColumns is a read-write Long property that sits alongside the SetLockedColumns
    ''' function, which also takes a Long.
    ''' </summary>
    Property LockedColumns() As Long
    Property LinesPerRow As Integer


#End Region 'Grid Functions

#End Region 'Interface Members

End Interface 'ISalGrid
End Namespace
