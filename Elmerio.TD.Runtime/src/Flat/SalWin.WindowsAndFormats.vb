' Exposes shared wrappers that scripted code calls to act on window objects: tab updates,
' expression evaluation, grid summary rows, ribbons, cursors, enabling and destroying windows, and
' field formatting. Most wrappers follow the same steps: reject a null window with a SalTrace
' warning, check that the object implements the interface or class the operation needs, then cast
' it and hand the call to that object. Failed checks return a neutral value (False, 0 or Nothing)
' instead of throwing, so callers must read the result to tell a refused call from a real one. The
' only state touched outside the passed window is the KeepMask flag on SalFormat.
Imports System.Drawing
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports System.Windows.Input
Imports System.Windows.Interop
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Windows
Imports Elmerio.TD.Runtime.Wpf.Emulation

Namespace Flat
Partial Public NotInheritable Class SalWin

#Region "Tab Page"

    ''' <summary>
    ''' Requires the concrete SalTabControl class, not just an interface. A null or differently
    ''' typed window returns 0 after a trace warning. Otherwise the result of the tab control's own
    ''' Update comes back unchanged.
    ''' </summary>
    Public Shared Function SalTabUpdate(ByVal arg0 As ISalWindow) As System.Int64
        If (arg0 Is Nothing) Then
            SalTrace.WriteLine("Static_SalWin", "SalTabUpdate", "Object is null", TraceLevel.Warning)
            Return 0
        End If
        If Not (TypeOf arg0 Is SalTabControl) Then
            SalTrace.WriteLine("Static_SalWin", "SalTabUpdate", "Object is not of the correct type", TraceLevel.Warning)
            Return 0
        End If

        Dim obj As SalTabControl = CType(arg0, SalTabControl)
        Return obj.Update()

    End Function

#End Region

#Region "SalCompileAndEvaluate"

    ''' <summary>
    ''' SalCompileAndEvaluate
    ''' </summary>
    ''' <param name="strExpression">SalString</param>
    ''' <remarks>
    ''' <paramref name="strExpression"/>
    ''' <paramref name="nError"/>
    ''' <paramref name="nErrorPos"/>
    ''' <paramref name="nReturn"/>
    ''' <paramref name="strReturn"/>
    ''' <paramref name="dtReturn"/>
    ''' <paramref name="hWndReturn"/>
    ''' </remarks>
    ''' <returns>SAL_RETURN_VALUE</returns>
    ''' <example>
    ''' <code lang="SAL">
    ''' WinName.arg1()
    ''' Call SalWinName ( [...],... )
    ''' </code>
    ''' </example>
    Public Shared Function SalCompileAndEvaluate(ByVal strExpression As String, ByRef nError As SalDecimal, ByRef nErrorPos As SalDecimal, ByRef nReturn As SalDecimal, ByRef strReturn As String, ByRef dtReturn As SalDate, ByRef hWndReturn As Windows.ISalWindow, ByVal bInhibitErrors As Boolean, ByVal strContext As String) As Int64

        ' Stays Nothing when no window is supplied, so the evaluator runs without a variable
        ' lookup window.
        Dim winVarLookup As IVarLookupWindow = Nothing

        ' hWndReturn is both input and output. A non-null value must implement IVarLookupWindow,
        ' or the call returns 0 without evaluating anything. A Nothing value is accepted and goes
        ' to the evaluator as Nothing.
        If Not (hWndReturn Is Nothing) Then
            If Not TypeOf hWndReturn Is IVarLookupWindow Then
                SalTrace.WriteLine("Static_SalWin", "CompileAndEvaluate", "hWndReturn is not of the correct type", TraceLevel.Warning)
                Return 0
            Else
                winVarLookup = hWndReturn
            End If
        End If

        ' The ByRef outputs (error code, error position and the number, string and date results)
        ' are passed straight through, so they are filled only by the evaluator. On the early
        ' type-check return they keep whatever the caller passed in.
        Dim value As Int64 = SalEvaluator.CompileAndEvaluate(strExpression, nError, nErrorPos, nReturn, strReturn, dtReturn, winVarLookup, bInhibitErrors, strContext)
        ' Copies back whatever winVarLookup holds after evaluation. The caller therefore sees any
        ' window the evaluator produced, or gets its own window back when nothing changed it.
        hWndReturn = winVarLookup
        Return value

    End Function

#End Region

#Region "SalCharToMultiByte"

    Public Shared Function SalCharToMultiByte(ByVal arg0 As Int64, ByRef arg1 As Int64, ByVal arg2 As Int64) As Boolean
    End Function

#End Region

#Region "SalCharToWideChar"

    Public Shared Function SalCharToWideChar(ByVal arg0 As Int64, ByRef arg1 As Int64, ByVal arg2 As Int64) As Boolean
    End Function

#End Region

#Region "SalOutlineSaveConvertTables"

    Public Shared Function SalOutlineSaveConvertTables(ByVal arg0 As Int64, ByVal arg1 As String, ByVal arg2 As Int64) As Boolean
    End Function

#End Region

#Region "SalGridSetSummaryColumn"
    ''' <summary>
    ''' SalGridSetSummaryColumn
    ''' </summary>
    ''' <param name="hWnd">ISalWindow</param>
    ''' <param name="colIdx">SalNumber</param>
    ''' <param name="fcn">Int32</param>
    ''' <remarks>
    ''' <paramref name="hWnd"/>
    ''' <paramref name="colIdx"/>
    ''' <paramref name="fcn"/>
    ''' </remarks>
    ''' <example>
    ''' <code lang="SAL">
    ''' VALUE:ISalWindow = WinName.arg1 
    ''' VALUE:SalNumber = WinName.arg2 
    ''' VALUE:Int32 = WinName.arg3 
    ''' Call SalGridSetSummaryColumn ( [...],... ) 
    ''' </code>
    ''' </example>
    Public Shared Function SalGridSetSummaryColumn(ByVal hWnd As ISalWindow, ByVal colIdx As SalDecimal, ByVal fcn As SalDecimal) As Boolean
        ' The grid summary wrappers below all guard the same way: null and non-ISalGrid windows
        ' give False with a warning traced under the "Static_SalWin" category.
        If (hWnd Is Nothing) Then
            SalTrace.WriteLine("Static_SalWin", "SalGridSetSummaryColumn", "Object is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf hWnd Is ISalGrid Then
            SalTrace.WriteLine("Static_SalWin", "SalGridSetSummaryColumn", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        ' Both SalDecimal arguments are narrowed with CInt, because the grid's SetSummaryColumn
        ' takes Int32 column and function indexes.
        Return CType(hWnd, ISalGrid).SetSummaryColumn(CInt(colIdx), CInt(fcn))

    End Function

#End Region

#Region "SalGridSetSummaryColumnLabel"

    ''' <summary>
    ''' SalGridSetSummaryColumnLabel
    ''' </summary>
    ''' <param name="hWnd">ISalWindow</param>
    ''' <param name="colIdx">SalNumber</param>
    ''' <param name="label">SalString</param>
    ''' <remarks>
    ''' <paramref name="hWnd"/>
    ''' <paramref name="colIdx"/>
    ''' <paramref name="label"/>
    ''' </remarks>
    ''' <example>
    ''' <code lang="SAL">
    ''' VALUE:ISalWindow = WinName.arg1 
    ''' VALUE:SalNumber = WinName.arg2 
    ''' VALUE:SalString = WinName.arg3 
    ''' Call SalGridSetSummaryColumnLabel ( [...],... ) 
    ''' </code>
    ''' </example>
    Public Shared Function SalGridSetSummaryColumnLabel(ByVal hWnd As ISalWindow, ByVal colIdx As SalDecimal, ByVal label As String) As Boolean
        If (hWnd Is Nothing) Then
            SalTrace.WriteLine("Static_SalWin", "SalGridSetSummaryColumnLabel", "Object is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf hWnd Is ISalGrid Then
            SalTrace.WriteLine("Static_SalWin", "SalGridSetSummaryColumnLabel", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        ' The column index is narrowed to Int32. The label string goes through unchanged,
        ' including Nothing or an empty string.
        Return CType(hWnd, ISalGrid).SetSummaryColumnLabel(CInt(colIdx), label)

    End Function

#End Region

#Region "SalGridSetSummaryColumnValue"
    ''' <summary>
    ''' SalGridSetSummaryColumnValue
    ''' </summary>
    ''' <param name="hWnd">ISalWindow</param>
    ''' <param name="colIdx">SalNumber</param>
    ''' <param name="value">SalString</param>
    ''' <remarks>
    ''' <paramref name="hWnd"/>
    ''' <paramref name="colIdx"/>
    ''' <paramref name="value"/>
    ''' </remarks>
    ''' <example>
    ''' <code lang="SAL">
    ''' VALUE:ISalWindow = WinName.arg1 
    ''' VALUE:SalNumber = WinName.arg2 
    ''' VALUE:SalString = WinName.arg3 
    ''' Call SalGridSetSummaryColumnValue ( [...],... ) 
    ''' </code>
    ''' </example>
    Public Shared Function SalGridSetSummaryColumnValue(ByVal hWnd As ISalWindow, ByVal colIdx As SalDecimal, ByVal value As String) As Boolean
        If (hWnd Is Nothing) Then
            SalTrace.WriteLine("Static_SalWin", "SalGridSetSummaryColumnValue", "Object is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf hWnd Is ISalGrid Then
            SalTrace.WriteLine("Static_SalWin", "SalGridSetSummaryColumnValue", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        ' Same pattern as the label setter, but the string becomes the summary cell's value
        ' instead of its caption.
        Return CType(hWnd, ISalGrid).SetSummaryColumnValue(CInt(colIdx), value)

    End Function

#End Region

#Region "SalGridSortRowsMultiColumn"

    Public Shared Function SalGridSortRowsMultiColumn(ByVal arg0 As ISalWindow, ByVal arg1() As Int64, ByVal arg2 As Int64) As Boolean
        If (arg0 Is Nothing) Then
            SalTrace.WriteLine("Static_SalWin", "SalGridSortRowsMultiColumn", "Object is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf arg0 Is ISalGrid Then
            SalTrace.WriteLine("Static_SalWin", "SalGridSortRowsMultiColumn", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If
        ' The column array and the second argument are forwarded as given. Their meaning and
        ' validation are left to the grid's SortRowsMultiColumn.
        Return CType(arg0, ISalGrid).SortRowsMultiColumn(arg1, arg2)
    End Function

#End Region

#Region "SalGridUseSummaryRow"
    ''' <summary>
    ''' SalGridUseSummaryRow
    ''' </summary>
    ''' <param name="hWnd">ISalWindow</param>
    ''' <param name="turnOn">SalBoolean</param>
    ''' <remarks>
    ''' <paramref name="hWnd"/>
    ''' <paramref name="turnOn"/>
    ''' </remarks>
    ''' <example>
    ''' <code lang="SAL">
    ''' VALUE:ISalWindow = WinName.arg1 
    ''' VALUE:SalBoolean = WinName.arg2 
    ''' Call SalGridUseSummaryRow ( [...],... ) 
    ''' </code>
    ''' </example>
    Public Shared Function SalGridUseSummaryRow(ByVal hWnd As ISalWindow, ByVal turnOn As Boolean) As Boolean
        If (hWnd Is Nothing) Then
            SalTrace.WriteLine("Static_SalWin", "SalGridUseSummaryRow", "Object is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf hWnd Is ISalGrid Then
            SalTrace.WriteLine("Static_SalWin", "SalGridUseSummaryRow", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        ' turnOn switches the grid's summary row on or off, and the grid's own result is returned.
        Return CType(hWnd, ISalGrid).UseSummaryRow(turnOn)

    End Function

#End Region

#Region "SalGridSummaryBarRefresh"

    Public Shared Function SalGridSummaryBarRefresh(ByVal hWnd As ISalWindow) As Boolean
        If (hWnd Is Nothing) Then
            SalTrace.WriteLine("Static_SalWin", "SalGridSummaryBarRefresh", "Object is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf hWnd Is ISalGrid Then
            SalTrace.WriteLine("Static_SalWin", "SalGridSummaryBarRefresh", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        ' Takes no arguments beyond the window; the refresh is done by the grid.
        Return CType(hWnd, ISalGrid).SummaryBarRefresh()
    End Function

#End Region

#Region "SalSetTooltip"

    Public Shared Function SalSetTooltip(ByVal arg0 As Object, ByVal arg1 As String) As Boolean
        ' Only the null check is performed before the function ends.
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalSetTooltip", "Object is null", TraceLevel.Warning)
            Return False
        End If
    End Function

#End Region

#Region "SalRibbonMinimize"

    Public Shared Function SalRibbonMinimize(ByVal hWnd As ISalWindow) As Boolean
        ' The ribbon wrappers trace under the "Static_Sal" category and require the concrete
        ' Wpf.Emulation.Form class, so other top-level windows are refused with False.
        If (hWnd Is Nothing) Then
            SalTrace.WriteLine("Static_Sal", "SalRibbonMinimize", "hWnd is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf hWnd Is Wpf.Emulation.Form Then
            SalTrace.WriteLine("Static_Sal", "SalRibbonMinimize", "hWnd is not a form", TraceLevel.Warning)
            Return False
        End If

        ' Minimizing is expressed as ExpandRibbon(False); SalRibbonMaximize below passes True to
        ' the same method.
        Return CType(hWnd, Wpf.Emulation.Form).ExpandRibbon(False)


    End Function

#End Region

#Region "SalRibbonMaximize"

    Public Shared Function SalRibbonMaximize(ByVal hWnd As ISalWindow) As Boolean
        If (hWnd Is Nothing) Then
            SalTrace.WriteLine("Static_Sal", "SalRibbonMaximize", "hWnd is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf hWnd Is Wpf.Emulation.Form Then
            SalTrace.WriteLine("Static_Sal", "SalRibbonMaximize", "hWnd is not a form", TraceLevel.Warning)
            Return False
        End If

        ' ExpandRibbon(True) is the mirror of SalRibbonMinimize, and both return the form's result
        ' directly.
        Return CType(hWnd, Wpf.Emulation.Form).ExpandRibbon(True)


    End Function

#End Region

#Region "SalRibbonGetState"

    Public Shared Function SalRibbonGetState(ByVal hWnd As ISalWindow, ByRef state As SalDecimal) As Boolean
        ' Unlike its neighbours, the whole body sits in a Try block. Any exception raised while
        ' reading the ribbon state is traced at Error level and turned into False.
        Try
            If hWnd Is Nothing Then
                SalTrace.WriteLine("Static_SalWin", "SalRibbonGetState", "source is null", TraceLevel.Warning)
                Return False
            End If
            Dim topLevelWindow As ISalTopLevelWindow
            ' A window that is not an ISalTopLevelWindow is refused with False, and no trace line
            ' is written for this case.
            If Not TypeOf hWnd Is ISalTopLevelWindow Then Return False
            topLevelWindow = CType(hWnd, ISalTopLevelWindow)
            ' state is ByRef and is filled by GetRibbonState. On the early False returns it keeps
            ' the caller's value.
            Return topLevelWindow.GetRibbonState(state)
        Catch ex As Exception
            SalTrace.WriteLine("Static_SalWin", "SalRibbonGetState", "Exception occurred: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

#End Region

#Region "BringWindowToTop"

    ''' <summary>
    ''' The wrappers from here on trace under the "SalWin" category. Several of them (bring to top,
    ''' center, color, context menu and cursor calls) check only for null, because those operations
    ''' are members of ISalWindow itself.
    ''' </summary>
    Public Shared Function BringWindowToTop(ByVal obj As ISalWindow) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "BringWindowToTop", "Object is null", TraceLevel.Warning)
            Return False
        End If

        Return obj.BringWindowToTop()

    End Function

#End Region

#Region "CenterWindow"

    Public Shared Function CenterWindow(ByVal obj As ISalWindow) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "CenterWindow", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Centering is done by the window's own Center method; this wrapper adds only the null
        ' guard.
        Return obj.Center()

    End Function

#End Region

#Region "ClearField"

    Public Shared Function ClearField(ByVal obj As ISalWindow) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "ClearField", "Object is null", TraceLevel.Warning)
            Return False
        End If
        ' Clearing a field needs ISalControl, so plain windows such as forms are refused with
        ' False.
        If Not TypeOf obj Is ISalControl Then
            SalTrace.WriteLine("SalWin", "ClearField", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return CType(obj, ISalControl).ClearField()

    End Function

#End Region

#Region "ColorGet"

    Public Shared Function ColorGet(ByVal obj As ISalWindow, ByVal arg1 As Int64) As Int64

        ' A null window yields 0 here, not False, because the function returns a color value.
        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "ColorGet", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        Dim vbr As Int64 = obj.SalColorGet(arg1)
        Return obj.SalColorGet(arg1)

    End Function

#End Region

#Region "ColorSet"

    Public Shared Function ColorSet(ByVal obj As ISalWindow, ByVal arg1 As Int64, ByVal arg2 As Int64) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "ColorSet", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' arg1 and arg2 are forwarded unchanged to the window's SalColorSet.
        Return obj.SalColorSet(arg1, arg2)

    End Function

#End Region

#Region "ContextMenuSetPopup"

    Public Shared Function ContextMenuSetPopup(ByVal obj As ISalWindow, ByVal arg1 As SalContextMenu, ByVal arg2 As Int64) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "ContextMenuSetPopup", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' The context menu object and the second argument are forwarded as given.
        Return obj.ContextMenuSetPopup(arg1, arg2)

    End Function

#End Region

#Region "CursorClear"

    Public Shared Function CursorClear(ByVal obj As ISalWindow, ByVal arg1 As Int64) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "CursorClear", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' The single argument is forwarded to the window's CursorClear.
        Return obj.CursorClear(arg1)

    End Function

#End Region

#Region "CursorSet"

    ''' <summary>
    ''' arg1 may arrive in three forms: raw cursor file bytes, a numeric cursor constant, or
    ''' something else. The first two are converted to WPF cursor objects before the window's
    ''' CursorSet is called.
    ''' </summary>
    Public Shared Function CursorSet(ByVal obj As ISalWindow, ByVal arg1 As Object, ByVal arg2 As Int64) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "CursorSet", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' A byte array is wrapped in a MemoryStream and read by the WPF Cursor stream constructor,
        ' so the bytes must hold valid cursor file data or that constructor throws.
        If TypeOf arg1 Is Byte() Then
            Dim dd = CType(arg1, Byte())
            Dim ms As New MemoryStream(dd)
            Dim c As New System.Windows.Input.Cursor(ms)
            arg1 = c
        ElseIf TypeOf arg1 Is Int64 Then


            ' The boxed Int64 is narrowed to Int32 so it can be compared with the SalWindows
            ' cursor constants.
            Dim SalWinCursor = CInt(arg1) ' From Cursor constants...
            ' A value matching no case leaves arg1 as the original boxed Int64, and that number is
            ' then passed on unchanged. Values that are neither byte arrays nor Int64 also skip
            ' conversion entirely.
            Select Case SalWinCursor
                Case SalWindows.CURSOR_Arrow ' CS_ARROW
                    arg1 = System.Windows.Input.Cursors.Arrow
                Case SalWindows.CURSOR_Cross ' CS_CROSS
                    arg1 = System.Windows.Input.Cursors.Cross
                Case SalWindows.CURSOR_IBeam ' CS_IBEAM
                    arg1 = System.Windows.Input.Cursors.IBeam
                Case SalWindows.CURSOR_Icon ' CS_NO
                    arg1 = System.Windows.Input.Cursors.No
                Case SalWindows.CURSOR_Size ' CS_SIZEALL
                    arg1 = System.Windows.Input.Cursors.SizeAll
                Case SalWindows.CURSOR_SizeNESW ' CS_SIZENESW
                    arg1 = System.Windows.Input.Cursors.SizeNESW
                Case SalWindows.CURSOR_SizeNS ' CS_SIZENS
                    arg1 = System.Windows.Input.Cursors.SizeNS
                Case SalWindows.CURSOR_SizeNWSE ' CS_SIZENWSE
                    arg1 = System.Windows.Input.Cursors.SizeNWSE
                Case SalWindows.CURSOR_SizeWE ' CS_SIZEWE
                    arg1 = System.Windows.Input.Cursors.SizeWE
                Case SalWindows.CURSOR_UpArrow ' CS_UPARROW
                    arg1 = System.Windows.Input.Cursors.UpArrow
                Case SalWindows.CURSOR_Wait ' CS_WAIT
                    arg1 = System.Windows.Input.Cursors.Wait
            End Select
        End If

        ' arg2 is never inspected here and goes straight to the window together with the converted
        ' cursor.
        Return obj.CursorSet(arg1, arg2)

    End Function

#End Region

#Region "CursorSetFile"

    Public Shared Function CursorSetFile(ByVal obj As ISalWindow, ByVal arg1 As String, ByVal arg2 As Int64) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "CursorSetFile", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' The file path and the second argument are forwarded as given; reading the file is up to
        ' the window.
        Return obj.CursorSetFile(arg1, arg2)

    End Function

#End Region

#Region "DestroyWindow"

    Public Shared Function DestroyWindow(ByVal obj As ISalWindow) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "DestroyWindow", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Top-level windows destroy themselves through their own DestroyWindow. Any other window
        ' is treated as a child control and detached from its parent instead.
        If TypeOf obj Is ISalTopLevelWindow Then

            Return CType(obj, ISalTopLevelWindow).DestroyWindow()

        ElseIf TypeOf obj Is ISalWindow Then

            ' The window is used as an emulated IControl so its parent can be reached.
            Dim cntrl As Wpf.Emulation.IControl = obj
            Dim parentCntrl As Wpf.Emulation.IControl = cntrl.ParentControl
            ' Removing the control from its parent's Controls collection is how a child window is
            ' destroyed, and the branch then reports True.
            parentCntrl.Controls.Remove(cntrl)
            Return True

        Else

            SalTrace.WriteLine("SalWin", "DestroyWindow", "Object is not a window", TraceLevel.Warning)
            Return False

        End If

    End Function

#End Region

#Region "DisableWindow"

    Public Shared Function DisableWindow(ByVal obj As ISalWindow) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "DisableWindow", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Disabling is a plain property write, so any non-null window returns True whatever its
        ' type.
        obj.Enabled = False
        Return True

    End Function

#End Region

#Region "DisableWindowAndLabel"

    Public Shared Function DisableWindowAndLabel(ByVal obj As ISalWindow) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "DisableWindowAndLabel", "Object is null", TraceLevel.Warning)
            Return False
        End If
        ' Windows that are not ISalControl are simply disabled and report True. Only controls go
        ' on to disable their associated label as well.
        If Not TypeOf obj Is ISalControl Then
            obj.Enabled = False
            Return True
        End If

        Dim ctrl As ISalControl = CType(obj, ISalControl)
        ' The control's own method decides the result, covering both the control and its label.
        Return ctrl.DisableControlAndLabel()

    End Function

#End Region

#Region "DrawMenuBar"

    Public Shared Function DrawMenuBar(ByVal obj As ISalWindow) As Boolean
        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "DrawMenuBar", "Object is null", TraceLevel.Warning)
            Return False
        End If
        ' A window that is not top-level is traced but reported as True, unlike most wrappers
        ' here, which return False for the wrong type.
        If Not TypeOf obj Is ISalTopLevelWindow Then
            SalTrace.WriteLine("SalWin", "DrawMenuBar", "Object is not the correct type", TraceLevel.Warning)
            Return True
        End If

        ' Only top-level windows redraw their menu bar, and their own result is returned.
        Return CType(obj, ISalTopLevelWindow).DrawMenuBar()


    End Function

#End Region

#Region "DropFilesAcceptFiles"

    Public Shared Function DropFilesAcceptFiles(ByVal obj As ISalWindow, ByVal bAccept As Boolean) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "DropFilesAcceptFiles", "Object is null", TraceLevel.Warning)
            Return False
        End If
        ' Accepting dropped files needs ISalControl; bAccept is then forwarded to switch
        ' acceptance on or off.
        If Not TypeOf obj Is ISalControl Then
            SalTrace.WriteLine("SalWin", "DropFilesAcceptFiles", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return CType(obj, ISalControl).DropFilesAcceptFiles(bAccept)

    End Function

#End Region

#Region "EnableWindow"

    Public Shared Function EnableWindow(ByVal obj As ISalWindow) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "EnableWindow", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Mirrors DisableWindow: any non-null window is enabled and True is returned.
        obj.Enabled = True
        Return True

    End Function

#End Region

#Region "EnableWindowAndLabel"

    Public Shared Function EnableWindowAndLabel(ByVal obj As ISalWindow) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "EnableWindowAndLabel", "Object is null", TraceLevel.Warning)
            Return False
        End If
        ' Same split as DisableWindowAndLabel: non-controls only get Enabled set, while controls
        ' also enable their label.
        If Not TypeOf obj Is ISalControl Then
            obj.Enabled = True
            Return True
        End If

        Dim ctrl As ISalControl = CType(obj, ISalControl)
        Return ctrl.EnableControlAndLabel()

    End Function

#End Region

#Region "EndDialog"

    Public Shared Function EndDialog(ByVal obj As ISalWindow, ByVal arg1 As Int64) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "EndDialog", "Object is null", TraceLevel.Warning)
            Return False
        End If
        ' Ending a dialog requires the concrete SalForm class. arg1 is passed to it unchanged.
        If Not TypeOf obj Is SalForm Then
            SalTrace.WriteLine("SalWin", "EndDialog", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return CType(obj, SalForm).EndDialog(arg1)

    End Function

#End Region

#Region "FindWindow"

    Public Shared Function FindWindow(ByVal obj As ISalWindow, ByVal arg1 As String) As ISalWindow

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "FindWindow", "Object is null", TraceLevel.Warning)
            Return Nothing
        End If
        ' Searching needs ISalParentWindow. Null or non-parent windows return Nothing, so callers
        ' cannot tell these cases apart from an empty search result by the return value alone.
        If Not TypeOf obj Is ISalParentWindow Then
            SalTrace.WriteLine("SalWin", "FindWindow", "Object is not the correct type", TraceLevel.Warning)
            Return Nothing
        End If

        Return CType(obj, ISalParentWindow).FindWindow(arg1)

    End Function

#End Region

#Region "FmtFieldToStr"

    Public Shared Function FmtFieldToStr(ByVal obj As ISalWindow, ByRef arg1 As String, ByVal arg2 As Boolean) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "FmtFieldToStr", "Object is null", TraceLevel.Warning)
            Return False
        End If
        ' The Fmt wrappers from here on need ISalField, and each one returns False, or 0 for
        ' FmtGetFormat, on a null or non-field window.
        If Not TypeOf obj Is ISalField Then
            SalTrace.WriteLine("SalWin", "FmtFieldToStr", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        ' arg1 is ByRef and receives the field's text. arg2 is forwarded as given to FieldToStr.
        Return CType(obj, ISalField).FieldToStr(arg1, arg2)

    End Function

#End Region

#Region "FmtGetFormat"

    Public Shared Function FmtGetFormat(ByVal obj As ISalWindow) As Int64

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "FmtGetFormat", "Object is null", TraceLevel.Warning)
            Return 0
        End If
        If Not TypeOf obj Is ISalField Then
            SalTrace.WriteLine("SalWin", "FmtGetFormat", "Object is not the correct type", TraceLevel.Warning)
            Return 0
        End If

        ' The field's Format enum value is widened to Long for the caller. A refused call also
        ' yields 0, the same as a format stored as 0.
        Return CLng(CType(obj, ISalField).Format)

    End Function

#End Region

#Region "FmtGetInputMask"

    Public Shared Function FmtGetInputMask(ByVal obj As ISalWindow, ByRef arg1 As String) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "FmtGetInputMask", "Object is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf obj Is ISalField Then
            SalTrace.WriteLine("SalWin", "FmtGetInputMask", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        ' arg1 is always overwritten once the checks pass, even when the field has no mask.
        arg1 = CType(obj, ISalField).InputMask
        ' Success means the mask is non-empty. Because VB string equality treats Nothing as equal
        ' to String.Empty, a field whose mask is Nothing also returns False.
        Return Not arg1 = String.Empty

    End Function

#End Region

#Region "FmtGetPicture"

    Public Shared Function FmtGetPicture(ByVal obj As ISalWindow, ByRef arg1 As String) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "FmtGetPicture", "Object is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf obj Is ISalField Then
            SalTrace.WriteLine("SalWin", "FmtGetPicture", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        arg1 = CType(obj, ISalField).Picture
        ' Same rule as FmtGetInputMask: an empty or Nothing picture writes arg1 and returns False.
        Return Not arg1 = String.Empty

    End Function

#End Region

#Region "FmtIsValidField"

    Public Shared Function FmtIsValidField(ByVal obj As ISalWindow) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "FmtIsValidField", "Object is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf obj Is ISalField Then
            SalTrace.WriteLine("SalWin", "FmtIsValidField", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        ' Validation is done by the field, and its verdict is returned unchanged.
        Return CType(obj, ISalField).IsValidField()

    End Function

#End Region

#Region "FmtKeepMask"

    Public Shared Function FmtKeepMask(ByVal newValue As Boolean) As Boolean
        ' The flag is set on SalFormat itself, not on a window, so it applies to whatever reads
        ' SalFormat.KeepMask and not to one field. The function echoes the new value back instead
        ' of reporting success.
        SalFormat.KeepMask = newValue
        Return newValue
    End Function

#End Region

#Region "FmtSetFormat"

    Public Shared Function FmtSetFormat(ByVal obj As ISalWindow, ByVal arg1 As Int64) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "FmtSetFormat", "Object is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf obj Is ISalField Then
            SalTrace.WriteLine("SalWin", "FmtSetFormat", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        ' The Int64 is cast straight to the SalFormat.Format enum, and values that are not defined
        ' members are not rejected here.
        CType(obj, ISalField).Format = CType(arg1, SalFormat.Format)
        Return True

    End Function

#End Region

#Region "FmtSetInputMask"

    Public Shared Function FmtSetInputMask(ByVal obj As ISalWindow, ByVal arg1 As String) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "FmtSetInputMask", "Object is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf obj Is ISalField Then
            SalTrace.WriteLine("SalWin", "FmtSetInputMask", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        ' Any string is stored, including an empty one, and True is returned whatever the mask
        ' contains.
        CType(obj, ISalField).InputMask = arg1
        Return True

    End Function

#End Region

#Region "FmtSetPicture"

    Public Shared Function FmtSetPicture(ByVal obj As ISalWindow, ByVal arg1 As String) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "FmtSetPicture", "Object is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf obj Is ISalField Then
            SalTrace.WriteLine("SalWin", "FmtSetPicture", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If
        Dim cntrl As ISalField = CType(obj, ISalField)
        ' The picture is read back after the assignment, so the result reflects what the field
        ' actually stored: setting an empty string returns False.
        cntrl.Picture = arg1
        Return (Not cntrl.Picture = String.Empty)

    End Function

#End Region

#Region "FmtSetProfile"

    ' Profiling has been removed.
    Public Shared Function FmtSetProfile(ByVal obj As ISalWindow, ByVal arg1 As Int64) As Boolean

        If obj Is Nothing Then
            SalTrace.WriteLine("SalWin", "FmtSetProfile", "Object is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf obj Is ISalField Then
            SalTrace.WriteLine("SalWin", "FmtSetProfile", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If
        ' After both checks pass, the function still returns False for every valid field, so
        ' callers always see the profile as not set.
        Return False
    End Function

#End Region

End Class
End Namespace
