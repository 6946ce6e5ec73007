' These shared wrappers let callers holding only an ISalWindow reach grid-wide or column-level
' operations. Each one checks the reference for Nothing, then for the type it needs: ISalGrid for
' table operations and SalColumn for column operations. If either check fails it writes a warning
' through SalTrace and returns False or 0; otherwise it casts and delegates. A few wrappers copy
' SalDecimal, SalLong or ISalWindow arguments into locals of the type the target method takes,
' then copy the results back into the caller's ByRef variables. The TblPopulate overloads all lead
' into one six-argument form, and no state is kept between calls.
Option Strict Off
Option Explicit On

Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Database
Imports Elmerio.TD.Runtime.NumberDate
Imports Elmerio.TD.Runtime.Windows
Imports System.Diagnostics

Namespace Flat
    Partial Public NotInheritable Class SalWin

        ''' <summary>
        ''' Inserts a row through the grid and passes back the Int64 that InsertRow returns. Both
        ''' guard paths return 0, so a caller sees the same value for a missing window and for a
        ''' window that is not a grid; the trace output is the only way to tell them apart.
        ''' </summary>
        Public Overloads Shared Function TblInsertRow(ByVal obj As ISalWindow, ByVal arg1 As SalLong) As Int64
            If (obj Is Nothing) Then
                ' Every trace call in this class passes the class name, the wrapper name and a
                ' short reason at Warning level, so a failed call leaves a log entry instead of
                ' throwing.
                SalTrace.WriteLine("SalWin", "TblInsertRow", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return 0
            End If
            ' TypeOf ... Is would also be False for Nothing, but the null test runs first, so the
            ' two failures log different messages.
            If (Not TypeOf obj Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblInsertRow", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return 0
            End If


            ' DirectCast cannot fail here because the TypeOf test above has already proven obj
            ' implements ISalGrid. The same check-then-cast pairing repeats in every wrapper
            ' below.
            Return DirectCast(obj, ISalGrid).InsertRow(arg1)
        End Function

        ''' <summary>
        ''' Same guard pattern as TblInsertRow, but a failure returns False, which matches the
        ''' Boolean the grid's KillEdit reports.
        ''' </summary>
        Public Overloads Shared Function TblKillEdit(ByVal obj As ISalWindow) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblKillEdit", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblKillEdit", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            ' The result is KillEdit's own Boolean, unchanged.
            Return DirectCast(obj, ISalGrid).KillEdit()
        End Function

        ''' <summary>
        ''' The wrapper is named for focus while the grid member it calls is KillFocused. Search for
        ''' the member name when tracing this path.
        ''' </summary>
        Public Overloads Shared Function TblKillFocus(ByVal obj As ISalWindow) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblKillFocus", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblKillFocus", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            ' The result is KillFocused's Boolean, unchanged.
            Return DirectCast(obj, ISalGrid).KillFocused()
        End Function

        ''' <summary>
        ''' nRow, hWndCol and nFlags are ByRef outputs. If a guard fails they are returned without
        ''' being touched, so the caller keeps whatever values they held before the call.
        ''' </summary>
        Public Overloads Shared Function TblObjectsFromPoint(ByVal hWnd As ISalWindow, ByVal nX As Int64, ByVal nY As Int64, ByRef nRow As SalDecimal, ByRef hWndCol As ISalWindow, ByRef nFlags As SalDecimal) As Boolean
            If (hWnd Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblObjectsFromPoint", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf hWnd Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblObjectsFromPoint", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            ' The caller's ByRef variables go straight into ObjectsFromPoint with no local copies,
            ' so whatever the grid writes lands directly in them.
            Return DirectCast(hWnd, ISalGrid).ObjectsFromPoint(nX, nY, nRow, hWndCol, nFlags)
        End Function

        Public Overloads Shared Function TblPasteRows(ByVal obj As ISalWindow) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblPasteRows", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblPasteRows", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            Return DirectCast(obj, ISalGrid).PasteRows()
        End Function

        ''' <summary>
        ''' Shortest overload: it supplies Nothing for the context and False for useErrException,
        ''' then defers to the full form.
        ''' </summary>
        Public Overloads Shared Function TblPopulate(ByVal obj As ISalWindow, ByVal arg1 As SqlHandle, ByVal arg2 As SqlStatement, ByVal arg3 As Int64) As Boolean
            Return TblPopulate(obj, arg1, arg2, arg3, Nothing, False)
        End Function

        ''' <summary>
        ''' Lets the caller choose useErrException while still passing Nothing as the context.
        ''' </summary>
        Public Overloads Shared Function TblPopulate(ByVal obj As ISalWindow, ByVal arg1 As SqlHandle, ByVal arg2 As SqlStatement, ByVal arg3 As Int64, ByVal useErrException As System.Boolean) As Boolean
            Return TblPopulate(obj, arg1, arg2, arg3, Nothing, useErrException)
        End Function

        ''' <summary>
        ''' Lets the caller pass a context while useErrException stays False.
        ''' </summary>
        Public Overloads Shared Function TblPopulate(ByVal obj As ISalWindow, ByVal arg1 As SqlHandle, ByVal arg2 As SqlStatement, ByVal arg3 As Int64, ByVal hContext As SalContext) As Boolean
            Return TblPopulate(obj, arg1, arg2, arg3, hContext, False)
        End Function

        ''' <summary>
        ''' Only this overload checks the window. The other three reach the grid only by calling it,
        ''' so a change to the guards here covers every TblPopulate call.
        ''' </summary>
        Public Overloads Shared Function TblPopulate(ByVal obj As ISalWindow, ByVal arg1 As SqlHandle, ByVal arg2 As SqlStatement, ByVal arg3 As Int64, ByVal hContext As SalContext, ByVal useErrException As System.Boolean) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblPopulate", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblPopulate", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            ' hContext may arrive as Nothing from the shorter overloads. It is passed on as is,
            ' and Populate decides what that means.
            Return DirectCast(obj, ISalGrid).Populate(arg1, arg2, arg3, hContext, useErrException)
        End Function

        ''' <summary>
        ''' Column wrappers from here on require the SalColumn class itself, not an interface. Any
        ''' other ISalWindow implementation fails the type test and the call returns False.
        ''' </summary>
        Public Overloads Shared Function TblDefineRadioButtonColumn(ByVal hWnd As ISalWindow, ByVal nFlags As SalDecimal, ByVal sCheckedValue As String, ByVal sUncheckedValue As String) As Boolean
            If (hWnd Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblDefineRadioButtonColumn", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf hWnd Is SalColumn) Then
                SalTrace.WriteLine("SalWin", "TblDefineRadioButtonColumn", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            ' nFlags and the two strings are passed by value, and the result is
            ' DefineRadioButtonColumn's Boolean.
            Return DirectCast(hWnd, SalColumn).DefineRadioButtonColumn(nFlags, sCheckedValue, sUncheckedValue)
        End Function

        ''' <summary>
        ''' All three parameters are ByRef outputs. They pass straight through to the column's query
        ''' method, and they are left unchanged when a guard fails.
        ''' </summary>
        Public Overloads Shared Function TblQueryCheckBoxColumn(ByVal hWnd As ISalWindow, ByRef nFlags As SalDecimal, ByRef sCheckedValue As String, ByRef sUncheckedValue As String) As Boolean
            If (hWnd Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryCheckBoxColumn", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf hWnd Is SalColumn) Then
                SalTrace.WriteLine("SalWin", "TblQueryCheckBoxColumn", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            Return DirectCast(hWnd, SalColumn).QueryCheckBoxColumn(nFlags, sCheckedValue, sUncheckedValue)
        End Function

        ''' <summary>
        ''' nFlags and nLines are filled by the column through direct ByRef pass-through. On a guard
        ''' failure they keep their incoming values.
        ''' </summary>
        Public Overloads Shared Function TblQueryPopupEditColumn(ByVal hWndCol As ISalWindow, ByRef nFlags As SalDecimal, ByRef nLines As SalDecimal) As Boolean
            If (hWndCol Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryPopupEditColumn", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf hWndCol Is SalColumn) Then
                SalTrace.WriteLine("SalWin", "TblQueryPopupEditColumn", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            Return DirectCast(hWndCol, SalColumn).QueryPopupEditColumn(nFlags, nLines)
        End Function

        ''' <summary>
        ''' QueryColumnCellType works on an Int64, so the SalDecimal is copied out and back around
        ''' the call.
        ''' </summary>
        Public Overloads Shared Function TblQueryColumnCellType(ByVal obj As ISalWindow, ByRef arg1 As SalDecimal) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryColumnCellType", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is SalColumn) Then
                SalTrace.WriteLine("SalWin", "TblQueryColumnCellType", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If

            ' Convert.ToInt64 rounds half to even for decimal and double values, so 2.5 becomes 2
            ' and 3.5 becomes 4. A value outside the Int64 range throws OverflowException instead
            ' of returning False.
            Dim arg11 As Int64 = Convert.ToInt64(arg1.Value)
            Dim result1 As Boolean = DirectCast(obj, SalColumn).QueryColumnCellType(arg11)
            ' The possibly updated Int64 is stored back into arg1.Value. Because arg1 is ByRef,
            ' the caller sees the change whether SalDecimal is a class or a structure.
            arg1.Value = arg11
            Return result1
        End Function

        ''' <summary>
        ''' arg1 is ByVal and its value is only read, converted to Int64 with the same rounding as
        ''' above. The outcome comes back solely as the Boolean result.
        ''' </summary>
        Public Overloads Shared Function TblQueryColumnFlags(ByVal obj As ISalWindow, ByVal arg1 As SalDecimal) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryColumnFlags", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is SalColumn) Then
                SalTrace.WriteLine("SalWin", "TblQueryColumnFlags", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            Return DirectCast(obj, SalColumn).QueryColumnFlags(Convert.ToInt64(arg1.Value))
        End Function

        ''' <summary>
        ''' Returns QueryColumnID's Int64. Both guard paths return 0.
        ''' </summary>
        Public Overloads Shared Function TblQueryColumnID(ByVal obj As ISalWindow) As Int64
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryColumnID", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return 0
            End If
            If (Not TypeOf obj Is SalColumn) Then
                SalTrace.WriteLine("SalWin", "TblQueryColumnID", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return 0
            End If


            Return DirectCast(obj, SalColumn).QueryColumnID()
        End Function

        ''' <summary>
        ''' Returns QueryColumnPos's Int64. Both guard paths return 0, so a caller cannot tell a
        ''' failed guard from a real position of 0 without checking the window first.
        ''' </summary>
        Public Overloads Shared Function TblQueryColumnPos(ByVal obj As ISalWindow) As Int64
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryColumnPos", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return 0
            End If
            If (Not TypeOf obj Is SalColumn) Then
                SalTrace.WriteLine("SalWin", "TblQueryColumnPos", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return 0
            End If


            Return DirectCast(obj, SalColumn).QueryColumnPos()
        End Function

        ''' <summary>
        ''' arg1 goes to QueryColumnWidth unconverted and ByRef, so the width is written into the
        ''' caller's own SalDecimal.
        ''' </summary>
        Public Overloads Shared Function TblQueryColumnWidth(ByVal obj As ISalWindow, ByRef arg1 As SalDecimal) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryColumnWidth", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is SalColumn) Then
                SalTrace.WriteLine("SalWin", "TblQueryColumnWidth", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            Return DirectCast(obj, SalColumn).QueryColumnWidth(arg1)
        End Function

        ''' <summary>
        ''' Returns the grid's context as an Int64, or 0 when a guard fails.
        ''' </summary>
        Public Overloads Shared Function TblQueryContext(ByVal obj As ISalWindow) As Int64
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryContext", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return 0
            End If
            If (Not TypeOf obj Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblQueryContext", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return 0
            End If


            Return DirectCast(obj, ISalGrid).QueryContext()
        End Function

        Public Overloads Shared Function TblQueryDropDownListColumn(ByVal obj As ISalWindow, ByRef nFlags As SalDecimal, ByRef nMax As SalDecimal) As Boolean
            ' Both conversions run before the null and type checks. A value that cannot convert,
            ' or that overflows Int64, throws even when obj is Nothing. Fractional values round
            ' half to even, so 1.5 becomes 2.
            Dim nFlags1 As Int64 = Convert.ToInt64(nFlags.Value)
            Dim nMax1 As Int64 = Convert.ToInt64(nMax.Value)

            If (obj Is Nothing) Then
                ' The trace entries here use the name QueryDropDownListColumn, without the Tbl
                ' prefix, so search logs for that form.
                SalTrace.WriteLine("SalWin", "QueryDropDownListColumn", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is SalColumn) Then
                SalTrace.WriteLine("SalWin", "QueryDropDownListColumn", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If

            ' The column fills the two Int64 locals. Both are then copied back into the caller's
            ' SalDecimal Value properties, flags first, then the maximum.
            Dim result1 As Boolean = DirectCast(obj, SalColumn).QueryDropDownListColumn(nFlags1, nMax1)
            nFlags.Value = nFlags1
            nMax.Value = nMax1
            Return result1
        End Function

        ''' <summary>
        ''' This overload and the next accept the column as a plain ISalWindow. It is converted to
        ''' SalColumn before the call and the result is assigned back afterwards.
        ''' </summary>
        Public Overloads Shared Function TblQueryFocus(ByVal obj As ISalWindow, ByRef arg1 As SalDecimal, ByRef arg2 As ISalWindow) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryFocus", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblQueryFocus", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If

            ' CType on this reference throws InvalidCastException if arg2 holds an object that is
            ' not a SalColumn. A Nothing value converts to Nothing and goes through.
            Dim arg22 As Elmerio.TD.Runtime.Windows.SalColumn = (CType(arg2, Elmerio.TD.Runtime.Windows.SalColumn))
            Dim result1 As Boolean = DirectCast(obj, ISalGrid).QueryFocus(arg1, arg22)
            ' The column that QueryFocus returns replaces the caller's ISalWindow variable, so the
            ' caller gets the focused column even though it declared a wider type.
            arg2 = arg22
            Return result1
        End Function

        ''' <summary>
        ''' Same as the overload above, except the row comes in as a SalLong, and the compiler picks
        ''' the matching QueryFocus overload.
        ''' </summary>
        Public Overloads Shared Function TblQueryFocus(ByVal obj As ISalWindow, ByRef arg1 As SalLong, ByRef arg2 As ISalWindow) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryFocus", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblQueryFocus", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If

            Dim arg22 As Elmerio.TD.Runtime.Windows.SalColumn = (CType(arg2, Elmerio.TD.Runtime.Windows.SalColumn))
            Dim result1 As Boolean = DirectCast(obj, ISalGrid).QueryFocus(arg1, arg22)
            arg2 = arg22
            Return result1
        End Function

        ''' <summary>
        ''' Here the caller already holds a SalColumn, so no local copy or conversion is needed and
        ''' both ByRef arguments pass straight through.
        ''' </summary>
        Public Overloads Shared Function TblQueryFocus(ByVal obj As ISalWindow, ByRef arg1 As SalDecimal, ByRef arg2 As SalColumn) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryFocus", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblQueryFocus", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            Return DirectCast(obj, ISalGrid).QueryFocus(arg1, arg2)
        End Function

        ''' <summary>
        ''' Both Int64 arguments are inputs, and the answer comes back only as the Boolean.
        ''' </summary>
        Public Overloads Shared Function TblQueryRowFlags(ByVal obj As ISalWindow, ByVal arg1 As Int64, ByVal arg2 As Int64) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryRowFlags", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is ISalGrid) Then
                ' This type-failure entry is logged under the name TblQueryFocus, so a failure
                ' here shows up in traces as if TblQueryFocus had failed.
                SalTrace.WriteLine("SalWin", "TblQueryFocus", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            Return DirectCast(obj, ISalGrid).QueryRowFlags(arg1, arg2)
        End Function

        ''' <summary>
        ''' Both trace messages in this wrapper use the name TblSetLockedColumns, so failures of
        ''' this query appear under that name in the logs.
        ''' </summary>
        Public Overloads Shared Function TblQueryLockedColumns(ByVal obj As ISalWindow) As Int64
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblSetLockedColumns", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return 0
            End If
            If (Not TypeOf obj Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblSetLockedColumns", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return 0
            End If


            ' Reads the grid's LockedColumns property instead of calling a method, and returns its
            ' value as Int64.
            Return DirectCast(obj, ISalGrid).LockedColumns
        End Function

        ''' <summary>
        ''' arg1 and arg5 are passed through as ByRef outputs, with arg5 narrowed to SalColumn. arg2
        ''' is a plain Int64 input. arg3 and arg4 arrive as SalDecimal but QueryRowHeader takes
        ''' SalLong, so both go through a round trip.
        ''' </summary>
        Public Overloads Shared Function TblQueryRowHeader(ByVal obj As ISalWindow, ByRef arg1 As String, ByVal arg2 As Int64, ByRef arg3 As SalDecimal, ByRef arg4 As SalDecimal, ByRef arg5 As ISalWindow) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryRowHeader", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblQueryRowHeader", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If

            ' Like the focus wrappers, this throws InvalidCastException when arg5 refers to
            ' something other than a SalColumn. Nothing is allowed through.
            Dim arg55 As Elmerio.TD.Runtime.Windows.SalColumn = (CType(arg5, Elmerio.TD.Runtime.Windows.SalColumn))
            ' The SalDecimal to SalLong conversions depend on whatever conversions those runtime
            ' types define, and run before the grid is called.
            Dim arg33 As Elmerio.TD.Runtime.SalSystem.SalLong = CType(arg3, Elmerio.TD.Runtime.SalSystem.SalLong)
            Dim arg44 As Elmerio.TD.Runtime.SalSystem.SalLong = CType(arg4, Elmerio.TD.Runtime.SalSystem.SalLong)
            Dim result1 As Boolean = DirectCast(obj, ISalGrid).QueryRowHeader(arg1, arg2, arg33, arg44, arg55)
            ' After the call both SalLong results are converted back and assigned to the caller's
            ' SalDecimal variables. arg4 is written before arg3, and arg5 last.
            arg4 = CType(arg44, Elmerio.TD.Runtime.SalSystem.SalDecimal)
            arg3 = CType(arg33, Elmerio.TD.Runtime.SalSystem.SalDecimal)
            arg5 = arg55
            Return result1
        End Function

        ''' <summary>
        ''' Eight TblQueryScroll overloads cover every SalDecimal and SalLong combination of the
        ''' three ByRef outputs. No conversion happens in any of them; the compiler binds each to a
        ''' QueryScroll call that accepts its argument types.
        ''' </summary>
        Public Overloads Shared Function TblQueryScroll(ByVal obj As ISalWindow, ByRef arg1 As SalDecimal, ByRef arg2 As SalDecimal, ByRef arg3 As SalDecimal) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryScroll", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblQueryScroll", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            ' All three outputs are SalDecimal and pass straight to the grid. They are left
            ' unchanged when a guard fails.
            Return DirectCast(obj, ISalGrid).QueryScroll(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' This combination has two SalDecimal outputs followed by one SalLong. It has the same
        ''' guards and passes the arguments straight through.
        ''' </summary>
        Public Overloads Shared Function TblQueryScroll(ByVal obj As ISalWindow, ByRef arg1 As SalDecimal, ByRef arg2 As SalDecimal, ByRef arg3 As SalLong) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryScroll", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblQueryScroll", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            Return DirectCast(obj, ISalGrid).QueryScroll(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' This combination has one SalDecimal output followed by two SalLong. The caller's
        ''' variables receive whatever QueryScroll writes.
        ''' </summary>
        Public Overloads Shared Function TblQueryScroll(ByVal obj As ISalWindow, ByRef arg1 As SalDecimal, ByRef arg2 As SalLong, ByRef arg3 As SalLong) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryScroll", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblQueryScroll", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            Return DirectCast(obj, ISalGrid).QueryScroll(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' All three outputs are SalLong here, and none is copied into a local before the call.
        ''' </summary>
        Public Overloads Shared Function TblQueryScroll(ByVal obj As ISalWindow, ByRef arg1 As SalLong, ByRef arg2 As SalLong, ByRef arg3 As SalLong) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryScroll", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblQueryScroll", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            Return DirectCast(obj, ISalGrid).QueryScroll(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' This combination has two SalLong outputs followed by one SalDecimal, passed through
        ''' without local copies.
        ''' </summary>
        Public Overloads Shared Function TblQueryScroll(ByVal obj As ISalWindow, ByRef arg1 As SalLong, ByRef arg2 As SalLong, ByRef arg3 As SalDecimal) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryScroll", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblQueryScroll", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            Return DirectCast(obj, ISalGrid).QueryScroll(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' This combination puts a SalDecimal output between two SalLong. It has the same guards
        ''' and the same direct pass-through.
        ''' </summary>
        Public Overloads Shared Function TblQueryScroll(ByVal obj As ISalWindow, ByRef arg1 As SalLong, ByRef arg2 As SalDecimal, ByRef arg3 As SalLong) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryScroll", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblQueryScroll", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            Return DirectCast(obj, ISalGrid).QueryScroll(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' This combination has one SalLong output followed by two SalDecimal, passed straight to
        ''' the grid.
        ''' </summary>
        Public Overloads Shared Function TblQueryScroll(ByVal obj As ISalWindow, ByRef arg1 As SalLong, ByRef arg2 As SalDecimal, ByRef arg3 As SalDecimal) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryScroll", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblQueryScroll", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            Return DirectCast(obj, ISalGrid).QueryScroll(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' This combination puts a SalLong output between two SalDecimal, completing all eight
        ''' combinations.
        ''' </summary>
        Public Overloads Shared Function TblQueryScroll(ByVal obj As ISalWindow, ByRef arg1 As SalDecimal, ByRef arg2 As SalLong, ByRef arg3 As SalDecimal) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryScroll", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblQueryScroll", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            Return DirectCast(obj, ISalGrid).QueryScroll(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' arg1 is a ByVal Int64 input passed unchanged. The Boolean that QueryTableFlags returns
        ''' is the whole answer, and both guard paths return False.
        ''' </summary>
        Public Overloads Shared Function TblQueryTableFlags(ByVal obj As ISalWindow, ByVal arg1 As Int64) As Boolean
            If (obj Is Nothing) Then
                SalTrace.WriteLine("SalWin", "TblQueryTableFlags", "Object is null", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If
            If (Not TypeOf obj Is ISalGrid) Then
                SalTrace.WriteLine("SalWin", "TblQueryTableFlags", "Object is not the correct type", System.Diagnostics.TraceLevel.Warning)
                Return False
            End If


            Return DirectCast(obj, ISalGrid).QueryTableFlags(arg1)
        End Function

    End Class
End Namespace
