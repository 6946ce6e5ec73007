' Exposes grid, column and general window operations as shared functions that take an ISalWindow
' handle and pass the call on to that object. Each function first rejects Nothing and then checks
' the runtime type it needs: ISalGrid for table-wide work, SalColumn for per-column work, or no
' check at all for plain window calls. A rejected argument writes a Warning through SalTrace and
' returns the failure value, which is False, 0 or String.Empty depending on the return type. An
' accepted argument is cast and the target's own method does the work, and its return value comes
' back unchanged. None of these functions reads or writes shared fields, so they can be called in
' any order.
Imports System.IO
Imports System.Data.Odbc
Imports System.Windows.Forms
Imports Elmerio.Windows.Persistence
Imports Elmerio.TD.Runtime.Windows
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Database
Imports System.Data.SqlClient
Imports Elmerio.TD.Wpf.Common
Imports System.Windows
Imports Elmerio.TD.Runtime.Flat

Namespace Flat
Partial Public NotInheritable Class SalWin

#Region "Table functions"

    ''' <summary>
    ''' Reads the grid's LinesPerRow into nLines and returns True only when that read succeeds. On
    ''' every False path nLines keeps whatever value the caller passed in, so callers should check
    ''' the result before using it. This is the only function here that catches exceptions. A
    ''' failure while reading or converting is logged at Error level instead of reaching the caller.
    ''' </summary>
    Public Shared Function TblQueryLinesPerRow(ByVal obj As ISalWindow, ByRef nLines As SalDecimal) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblQueryLinesPerRow", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblQueryLinesPerRow", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Dim result As Boolean = False

        Try
            ' LinesPerRow is converted to Decimal first, and that Decimal is then assigned to the
            ' SalDecimal ByRef parameter. For example, a grid reporting 2 lines per row leaves
            ' nLines holding 2 and the function returning True.
            nLines = CType(DirectCast(obj, ISalGrid).LinesPerRow, Decimal)
            result = True
        Catch ex As Exception
            SalTrace.WriteLine("SalWin", "TblQueryLinesPerRow", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' This overload fills arg1 and arg2 as SalDecimal values. Visual Basic picks this overload or
    ''' the SalLong one at compile time from the caller's variable types. Both overloads run the
    ''' same guards and then pass the ByRef pair to QueryVisibleRange, so the grid writes the range
    ''' straight into the caller's variables.
    ''' </summary>
    Public Shared Function TblQueryVisibleRange(ByVal obj As ISalWindow, ByRef arg1 As SalDecimal, ByRef arg2 As SalDecimal) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblQueryVisibleRange", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblQueryVisibleRange", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, ISalGrid).QueryVisibleRange(arg1, arg2)

    End Function

    ''' <summary>
    ''' This is the SalLong form of the visible-range query. Apart from the type of the two ByRef
    ''' outputs it behaves the same as the SalDecimal overload above.
    ''' </summary>
    Public Shared Function TblQueryVisibleRange(ByVal obj As ISalWindow, ByRef arg1 As SalLong, ByRef arg2 As SalLong) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblQueryVisibleRange", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblQueryVisibleRange", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, ISalGrid).QueryVisibleRange(arg1, arg2)

    End Function

    ''' <summary>
    ''' Only the grid-type guard stands between the caller and ISalGrid.Reset. Whatever Reset
    ''' returns, including False, is passed back as the result of this function.
    ''' </summary>
    Public Shared Function TblReset(ByVal obj As ISalWindow) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblReset", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblReset", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, ISalGrid).Reset()

    End Function

    ''' <summary>
    ''' Scrolls the grid named by obj. arg2 is a column window, but only obj goes through the null
    ''' and type guards.
    ''' </summary>
    Public Shared Function TblScroll(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As ISalWindow, ByVal arg3 As Long) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblScroll", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblScroll", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        ' arg2 is converted to SalColumn without a TypeOf check. A window that is not a column
        ' raises InvalidCastException to the caller rather than returning False. Nothing passes
        ' through as Nothing, so the grid's TblScroll decides what a missing column means.
        Return DirectCast(obj, ISalGrid).TblScroll(arg1, CType(arg2, SalColumn), arg3)

    End Function

    ''' <summary>
    ''' Sets a cell image on the grid. Both grid and column must be non-null and of the right types
    ''' before anything is delegated, and either failure produces the same "Object is null" or type
    ''' warning.
    ''' </summary>
    Public Shared Function TblSetCellPicture(ByVal grid As ISalWindow, ByVal gridArea As Long, ByVal column As ISalWindow, ByVal rowNum As Long, ByVal propType As Long, ByVal image As String) As Boolean

        ' Both handles are tested together, so the trace message does not say which of the two was
        ' Nothing.
        If grid Is Nothing Or column Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblSetCellPicture", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf grid Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblSetCellPicture", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        ' The column must be a SalColumn because SetCellPicture takes that concrete class, not the
        ' interface.
        If Not TypeOf column Is SalColumn Then
            SalTrace.WriteLine("SalWin", "TblSetCellPicture", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        ' gridArea and propType are narrowed from Long to Integer with CInt, while rowNum stays
        ' Long. A value such as 3 passes through as 3. A value outside the Int32 range raises
        ' OverflowException here, before SetCellPicture runs, and that exception is not caught.
        Return DirectCast(grid, ISalGrid).SetCellPicture(CInt(gridArea), CType(column, SalColumn), rowNum, CInt(propType), image)

    End Function

    ''' <summary>
    ''' Loads grid contents from the XML file path given. rootNode, isTableNode and useSchema are
    ''' passed through untouched, and all reading and parsing happen inside the grid's
    ''' PopulateFromXML.
    ''' </summary>
    Public Shared Function TblPopulateFromXML(ByVal grid As ISalWindow, ByVal file As String, ByVal rootNode As String, ByVal isTableNode As Boolean, ByVal useSchema As Boolean) As Boolean

        If grid Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblPopulateFromXML", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf grid Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblPopulateFromXML", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        ' Any exception thrown while the file is being read reaches the caller, because this
        ' function does not wrap the call in a Try block.
        Return DirectCast(grid, ISalGrid).PopulateFromXML(file, rootNode, isTableNode, useSchema)

    End Function

    ''' <summary>
    ''' Hands a schema file path to the grid after the usual null and grid-type checks. The path
    ''' itself is not validated here.
    ''' </summary>
    Public Shared Function TblSetFromXMLSchema(ByVal grid As ISalWindow, ByVal file As String) As Boolean

        If grid Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblSetFromXMLSchema", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf grid Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblSetFromXMLSchema", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(grid, ISalGrid).SetFromXMLSchema(file)

    End Function

    ''' <summary>
    ''' Follows the same guard pattern as TblSetCellPicture, with non-null grid and column and a
    ''' SalColumn check, but it sets a general cell property value.
    ''' </summary>
    Public Shared Function TblSetCellProp(ByVal grid As ISalWindow, ByVal gridArea As Long, ByVal column As ISalWindow, ByVal row As Long, ByVal propType As Long, ByVal dwPropValue As Long) As Boolean

        If grid Is Nothing Or column Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblSetCellProp", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf grid Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblSetCellProp", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf column Is SalColumn Then
            SalTrace.WriteLine("SalWin", "TblSetCellProp", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        ' Unlike TblSetCellPicture, every numeric argument here is passed as Long with no CInt
        ' narrowing, so no overflow can occur in this function.
        Return DirectCast(grid, ISalGrid).SetCellProp(gridArea, CType(column, SalColumn), row, propType, dwPropValue)

    End Function

    ''' <summary>
    ''' Acts on a column rather than a grid. obj must itself be a SalColumn, and passing the grid
    ''' handle fails the type check and returns False.
    ''' </summary>
    Public Shared Function TblSetCellTextColor(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Boolean) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblSetCellTextColor", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is SalColumn Then
            SalTrace.WriteLine("SalWin", "TblSetCellTextColor", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, SalColumn).SetCellTextColor(arg1, arg2)

    End Function

    ''' <summary>
    ''' Passes the two alternating row background colours to the grid unchanged as SalDecimal
    ''' values. Interpreting nColor1 and nColor2 is left to GridSetAltRowBackColors.
    ''' </summary>
    Public Shared Function SalGridSetAltRowBackColors(ByVal hWnd As ISalWindow, ByVal nColor1 As SalDecimal, ByVal nColor2 As SalDecimal) As Boolean
        If hWnd Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalGridSetAltRowBackColors", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf hWnd Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "SalGridSetAltRowBackColors", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        ' The result is whatever GridSetAltRowBackColors reports. The guards above only catch a
        ' null or non-grid handle.
        Return DirectCast(hWnd, ISalGrid).GridSetAltRowBackColors(nColor1, nColor2)
    End Function

    ''' <summary>
    ''' Sets or clears column flags. arg1 carries the flag value and arg2 chooses between setting
    ''' and clearing, with both passed straight to SalColumn.SetColumnFlags after the column-type
    ''' check.
    ''' </summary>
    Public Shared Function TblSetColumnFlags(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Boolean) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblSetColumnFlags", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is SalColumn Then
            SalTrace.WriteLine("SalWin", "TblSetColumnFlags", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, SalColumn).SetColumnFlags(arg1, arg2)

    End Function

    ''' <summary>
    ''' Repositions a column. obj must be the SalColumn itself, and arg1 is forwarded as a Long
    ''' position with no range check here.
    ''' </summary>
    Public Shared Function TblSetColumnPos(ByVal obj As ISalWindow, ByVal arg1 As Long) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblSetColumnPos", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is SalColumn Then
            SalTrace.WriteLine("SalWin", "TblSetColumnPos", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, SalColumn).SetColumnPos(arg1)

    End Function

    ''' <summary>
    ''' This setter checks for ISalGrid, unlike the title and width setters that follow. A SalColumn
    ''' passed as obj is rejected with the type warning, and arg1 and arg2 go to the grid's
    ''' SetColumnText.
    ''' </summary>
    Public Shared Function TblSetColumnText(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As String) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblSetColumnText", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblSetColumnText", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, ISalGrid).SetColumnText(arg1, arg2)

    End Function

    ''' <summary>
    ''' Sets a column's title text. arg1 is handed to SetColumnTitle as given, so Nothing or an
    ''' empty string is left for the column to handle.
    ''' </summary>
    Public Shared Function TblSetColumnTitle(ByVal obj As ISalWindow, ByVal arg1 As String) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblSetColumnTitle", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is SalColumn Then
            SalTrace.WriteLine("SalWin", "TblSetColumnTitle", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, SalColumn).SetColumnTitle(arg1)

    End Function

    ''' <summary>
    ''' Column width arrives as a Decimal, so fractional widths reach SetColumnWidth without any
    ''' rounding in this function.
    ''' </summary>
    Public Shared Function TblSetColumnWidth(ByVal obj As ISalWindow, ByVal arg1 As Decimal) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblSetColumnWidth", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is SalColumn Then
            SalTrace.WriteLine("SalWin", "TblSetColumnWidth", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, SalColumn).SetColumnWidth(arg1)

    End Function

    ''' <summary>
    ''' Sets the grid's context from arg1. Only the grid-type guard applies, and the row value is
    ''' not range-checked here.
    ''' </summary>
    Public Shared Function TblSetContext(ByVal obj As ISalWindow, ByVal arg1 As Long) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblSetContext", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblSetContext", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, ISalGrid).SetContext(arg1)

    End Function

    ''' <summary>
    ''' Applies a flag change to rows chosen by the grid. All four arguments, including the Boolean
    ''' set-or-clear switch in arg2, go to SetFlagsAnyRows unchanged.
    ''' </summary>
    Public Shared Function TblSetFlagsAnyRows(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Boolean, ByVal arg3 As Long, ByVal arg4 As Long) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblSetFlagsAnyRows", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblSetFlagsAnyRows", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, ISalGrid).SetFlagsAnyRows(arg1, arg2, arg3, arg4)

    End Function

    ''' <summary>
    ''' Unlike TblScroll, this function also rejects a Nothing column (arg2) before delegating. That
    ''' check comes only after the grid checks, so a null grid is reported first.
    ''' </summary>
    Public Shared Function TblSetFocusCell(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As ISalWindow, ByVal arg3 As Long, ByVal arg4 As Long) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblSetFocusCell", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblSetFocusCell", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If arg2 Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblSetFocusCell", "arg2 is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        ' arg2 is known to be non-null here but is still converted without a TypeOf check. A
        ' non-column window raises InvalidCastException to the caller.
        Return DirectCast(obj, ISalGrid).SetFocusCell(arg1, CType(arg2, SalColumn), arg3, arg4)

    End Function

    ''' <summary>
    ''' Moves focus to the row given in arg1. The grid's SetFocusRow result is returned, and this
    ''' function adds no bounds checking.
    ''' </summary>
    Public Shared Function TblSetFocusRow(ByVal obj As ISalWindow, ByVal arg1 As Long) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblSetFocusRow", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblSetFocusRow", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, ISalGrid).SetFocusRow(arg1)

    End Function

    ''' <summary>
    ''' Passes the locked-column count or setting in arg1 to SetLockedColumns after the grid-type
    ''' guard.
    ''' </summary>
    Public Shared Function TblSetLockedColumns(ByVal obj As ISalWindow, ByVal arg1 As Long) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblSetLockedColumns", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblSetLockedColumns", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, ISalGrid).SetLockedColumns(arg1)

    End Function

    ''' <summary>
    ''' Forwards the two range bounds in the order received. Any ordering or validation of arg1
    ''' against arg2 happens inside SetRange.
    ''' </summary>
    Public Shared Function TblSetRange(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblSetRange", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblSetRange", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, ISalGrid).SetRange(arg1, arg2)

    End Function

    ''' <summary>
    ''' Returns a Long rather than a Boolean, so each guard failure returns 0. A caller cannot tell
    ''' a rejected handle apart from SetRow itself returning 0.
    ''' </summary>
    Public Shared Function TblSetRow(ByVal obj As ISalWindow, ByVal arg1 As Long) As Long

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblSetRow", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return 0
        End If

        If Not TypeOf obj Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblSetRow", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return 0
        End If

        Return DirectCast(obj, ISalGrid).SetRow(arg1)

    End Function

    ''' <summary>
    ''' Changes flags on one row. arg1 and arg2 are Longs and arg3 is the Boolean switch, all
    ''' delegated unchanged to SetRowFlags.
    ''' </summary>
    Public Shared Function TblSetRowFlags(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long, ByVal arg3 As Boolean) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblSetRowFlags", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblSetRowFlags", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, ISalGrid).SetRowFlags(arg1, arg2, arg3)

    End Function

    ''' <summary>
    ''' Grid-level flag counterpart of TblSetColumnFlags. arg1 holds the flags and arg2 selects set
    ''' or clear, passed to SetTableFlags.
    ''' </summary>
    Public Shared Function TblSetTableFlags(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Boolean) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblSetTableFlags", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblSetTableFlags", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, ISalGrid).SetTableFlags(arg1, arg2)

    End Function

    ''' <summary>
    ''' Sorts grid rows using arg1 and arg2 exactly as supplied. The sort work and its result come
    ''' from ISalGrid.SortRows.
    ''' </summary>
    Public Shared Function TblSortRows(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblSortRows", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblSortRows", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, ISalGrid).SortRows(arg1, arg2)

    End Function

    ''' <summary>
    ''' Extended XML export that passes arg3 to arg5 through to WriteXMLandSchemaEx. arg1 is the
    ''' output target string and is not checked here, so file errors come from the grid method.
    ''' </summary>
    Public Shared Function TblWriteXMLandSchemaEx(ByVal obj As ISalWindow, ByVal arg1 As String, ByVal arg2 As Boolean, ByVal arg3 As Long, ByVal arg4 As Long, ByVal arg5 As Long) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblWriteXMLandSchemaEx", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblWriteXMLandSchemaEx", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, ISalGrid).WriteXMLandSchemaEx(arg1, arg2, arg3, arg4, arg5)

    End Function

    ''' <summary>
    ''' Shorter form of the XML export with one Long option. It uses the same guards and delegates
    ''' to WriteXMLandSchema.
    ''' </summary>
    Public Shared Function TblWriteXMLandSchema(ByVal obj As ISalWindow, ByVal arg1 As String, ByVal arg2 As Boolean, ByVal arg3 As Long) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TblWriteXMLandSchema", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf obj Is ISalGrid Then
            SalTrace.WriteLine("SalWin", "TblWriteXMLandSchema", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        Return DirectCast(obj, ISalGrid).WriteXMLandSchema(arg1, arg2, arg3)

    End Function

    ''' <summary>
    ''' Only obj is checked. arg1 is dereferenced for its ParentForm without a null test, so a
    ''' Nothing menu raises NullReferenceException before the popup call.
    ''' </summary>
    Public Shared Function TrackPopupMenu(ByVal obj As ISalWindow, ByVal arg1 As SalContextMenu, ByVal arg2 As Long, ByVal arg3 As Long, ByVal arg4 As Long) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "TrackPopupMenu", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        'sets the parentform of the ContextMenu to the object itself if it is a parent window, otherwise to the object's parentform
        If TypeOf obj Is ISalParentWindow Then
            ' A parent window becomes the menu's owner directly. Any other window supplies its own
            ' ParentForm, which may be Nothing if it has none.
            arg1.ParentForm = DirectCast(obj, ISalParentWindow)
        Else
            arg1.ParentForm = obj.ParentForm
        End If

        ' The owner is set before this call, so the menu already carries its form when
        ' obj.TrackPopupMenu receives it. The result is returned through the function-name
        ' assignment.
        TrackPopupMenu = obj.TrackPopupMenu(arg1, arg2, arg3, arg4)

    End Function

    Public Shared Function UpdateWindow(ByVal obj As ISalWindow) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "UpdateWindow", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        ' No type guard is needed here because Update is part of ISalWindow itself. Only a null
        ' handle is rejected.
        UpdateWindow = obj.Update()

    End Function

    Public Shared Function WindowClassName(ByVal obj As ISalWindow) As String

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "WindowClassName", "Object is null", System.Diagnostics.TraceLevel.Warning)
            ' A null handle yields String.Empty rather than Nothing, so callers can compare the
            ' result without a null check.
            Return String.Empty
        End If

        WindowClassName = obj.WindowClassName()

    End Function

    ''' <summary>
    ''' arg2 is ByRef and is filled by the window's own WindowGetProperty. On the null path it keeps
    ''' the caller's original value and the function returns False.
    ''' </summary>
    Public Shared Function WindowGetProperty(ByVal obj As ISalWindow, ByVal arg1 As String, ByRef arg2 As String) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "WindowGetProperty", "Object is null", System.Diagnostics.TraceLevel.Warning)
            Return False
        End If

        ' The Boolean that comes back reports whether the window produced a value for the property
        ' named in arg1.
        WindowGetProperty = obj.WindowGetProperty(arg1, arg2)

    End Function

#End Region

End Class
End Namespace
