' Static wrappers that adapt a window-style call surface onto the runtime's WPF-based controls.
' Most methods follow the same pattern: reject a null window, check that it is the expected
' control type, writing a SalTrace warning and returning False or 0 on either failure, then cast
' and delegate to a member of that control. WindowHandleToNumber and NumberToWindowHandle form a
' pair that maps windows to Long numbers and back, with grid columns packed into negative numbers.
' ByRef parameters carry results back to the caller, while the return value reports success or a
' length.
Imports Elmerio.TD.Runtime.Database
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.Windows
Imports Elmerio.TD.Runtime.SalSystem
Imports System.IO

Namespace Flat
Partial Public NotInheritable Class SalWin

    ''' <summary>
    ''' Encodes a window as a Long. Null yields -1. A column becomes the negated value of its grid's
    ''' number times 1000 plus its zero-based index. Any other window goes through CreateWindowID.
    ''' For example, grid number 42 with ColumnIndex 3 gives index 2, then 42*1000+2 = 42002, and
    ''' the result is -42002. The grid's number comes from the recursive call, which takes the
    ''' non-column path.
    ''' </summary>
    Public Shared Function WindowHandleToNumber(ByVal hWnd As ISalWindow) As Long
        If (hWnd Is Nothing) Then
            SalTrace.WriteLine("Static_Sal", "GetDateTime", "Object is null", TraceLevel.Warning)
            Return -1
        End If

        If TypeOf hWnd Is SalColumn Then
            Dim salColumn As SalColumn = (CType(hWnd, SalColumn))
            Dim sg As SalChildGrid = salColumn.m_MySalGrid
            Dim index As Integer = (salColumn.ColumnIndex - 1)
            Dim x As Long = ((WindowHandleToNumber(sg) * 1000) + index)
            Return -x
        End If

        Return CreateWindowID(hWnd)
    End Function

    ''' <summary>
    ''' Reverses WindowHandleToNumber. Only values below -1 are column numbers, so -1 (the null
    ''' marker) falls through to numberToIControl. Decoding -42002 gives grid number 42002\1000 = 42
    ''' and index 42002 Mod 1000 = 2, and that index is then looked up in MyColumns. The round trip
    ''' holds only while the column index stays in 0..999. Exceptions from the column path
    ''' propagate, but those from numberToIControl are swallowed and return Nothing.
    ''' </summary>
    Public Shared Function NumberToWindowHandle(ByVal num As Long) As ISalWindow
        If (num < -1) Then
            ' Is a column or a control in a cell or a control in a message box
            Dim sgNum As Long = ((num * -1) \ 1000)
            Dim colNum As Object = (num * -1) Mod 1000
            Dim sg As SalChildGrid = CType(NumberToWindowHandle(sgNum), SalChildGrid)
            Return sg.MyColumns(CInt(colNum))
        Else
            Try
                Return numberToIControl(num)
            Catch ex As Exception
                Return Nothing
            End Try
        End If
    End Function

    ''' <summary>
    ''' Reads the selected date from a calendar control and wraps it in a SalDate. A null or
    ''' non-calendar window returns Nothing after a trace.
    ''' </summary>
    Public Shared Function GetDateTime(ByVal hWnd As ISalWindow) As SalDate
        If (hWnd Is Nothing) Then
            SalTrace.WriteLine("Static_Sal", "GetDateTime", "Object is null", TraceLevel.Warning)
            Return Nothing
        End If

        If Not (TypeOf (hWnd) Is ISalCalendar) Then
            SalTrace.WriteLine("Static_Sal", "GetDateTime", "Object is nit a date time", TraceLevel.Warning)
            Return Nothing
        End If

        ' A month calendar reports the start of its selection. Every other ISalCalendar is cast to
        ' SalDateTimePicker, so an implementer of any other type makes that cast throw.
        If TypeOf hWnd Is SalMonthCalendar Then
            Dim mc As SalMonthCalendar = CType(hWnd, SalMonthCalendar)
            Return New SalDate(mc.SelectionStart)
        End If

        Dim dt As SalDateTimePicker = CType(hWnd, SalDateTimePicker)
        Return New SalDate(dt.SelectedDate)
    End Function

    ''' <summary>
    ''' Copies the tooltip text into arg1 and returns its length. For example, a tooltip of "Save"
    ''' sets arg1 to "Save" and returns 4. A null window returns 0 (False converted to Long) and
    ''' leaves arg1 untouched.
    ''' </summary>
    Public Shared Function SalGetTooltip(ByVal arg0 As ISalWindow, ByRef arg1 As String, ByVal arg2 As Long) As Long
        If (arg0 Is Nothing) Then
            SalTrace.WriteLine("Static_Sal", "SalGetTooltip", "Object is null", TraceLevel.Warning)
            Return False
        End If

        Dim lcStr As String
        ' Non-FrameworkElement windows and a null ToolTip both yield an empty string, so the
        ' caller always gets a non-null arg1 and a length of 0.
        If TypeOf arg0 Is System.Windows.FrameworkElement Then
            Dim fe As System.Windows.FrameworkElement = CType(arg0, System.Windows.FrameworkElement)
            lcStr = CStr(fe.ToolTip)
            If lcStr Is Nothing Then lcStr = ""
        Else
            lcStr = ""
        End If
        arg1 = lcStr
        Return lcStr.Length
    End Function

    ''' <summary>
    ''' Sets a tooltip. The result is True for any non-null window, even one that is neither a
    ''' column nor a FrameworkElement, where nothing changes.
    ''' </summary>
    Public Shared Function SalSetTooltip(ByVal arg0 As ISalWindow, arg1 As String) As Boolean
        If (arg0 Is Nothing) Then
            SalTrace.WriteLine("Static_Sal", "SalSetTooltip", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Columns are tested first and take the raw string. FrameworkElements instead receive the
        ' object built by Utils.CreateToolTip.
        If TypeOf arg0 Is SalColumn Then
            CType(arg0, SalColumn).ToolTip = arg1
        ElseIf TypeOf arg0 Is System.Windows.FrameworkElement Then
            Dim fe As System.Windows.FrameworkElement = CType(arg0, System.Windows.FrameworkElement)
            fe.ToolTip = Utils.CreateToolTip(arg1)
        End If
        Return True
    End Function

    ''' <summary>
    ''' After both arguments pass the null checks, the type-hierarchy test is delegated entirely to
    ''' SalReflection.ObjIsDerived.
    ''' </summary>
    Public Shared Function SalWindowIsDerivedFromClass(ByVal hWnd As ISalWindow, ByVal classType As Type) As Boolean
        If hWnd Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalWindowIsDerivedFromClass", "hWnd is null", TraceLevel.Warning)
            Return False
        End If

        If classType Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalWindowIsDerivedFromClass", "classType is null", TraceLevel.Warning)
            Return False
        End If

        Return SalSystem.SalReflection.ObjIsDerived(hWnd, classType)
    End Function

    ''' <summary>
    ''' Only the null check on arg0 is performed before returning.
    ''' </summary>
    Public Shared Function SalWindowSetPropertyBuffer(ByVal arg0 As Object, ByVal arg1 As String, ByVal arg2 As String, ByVal arg3 As Long) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalWindowSetPropertyBuffer", "Object is null", TraceLevel.Warning)
            Return False
        End If


        Return Nothing
    End Function

    ''' <summary>
    ''' Accepts only SalForm windows; null or other types return False after a trace.
    ''' </summary>
    Public Shared Function SalStaticGetSize(ByVal hWndForm As ISalWindow, ByRef hStatic As Long, ByRef lpnX As Long, ByRef lpnY As Long) As Boolean
        If hWndForm Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalStaticGetSize", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not (TypeOf hWndForm Is SalForm) Then
            SalTrace.WriteLine("Static_SalWin", "SalStaticGetSize", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Validates exactly as SalStaticGetSize does: the window must be a non-null SalForm.
    ''' </summary>
    Public Shared Function SalStaticSetSize(ByVal hWndForm As ISalWindow, ByRef hStatic As Long, ByRef lpnX As Long, ByRef lpnY As Long) As Boolean
        If hWndForm Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalStaticSetSize", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not (TypeOf hWndForm Is SalForm) Then
            SalTrace.WriteLine("Static_SalWin", "SalStaticSetSize", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Fills the three ByRef arguments from SalWindows.GetDropSite and reports True without
    ''' inspecting what was found.
    ''' </summary>
    Public Shared Function SalDragDropGetTarget(ByRef hWndForm As ISalWindow, ByRef nX As Long, ByRef nY As Long) As Boolean
        SalWindows.GetDropSite(hWndForm, nX, nY)
        Return True
    End Function

    ''' <summary>
    ''' Null and non-form windows are traced and return 0.
    ''' </summary>
    Public Shared Function SalStaticFirst(ByVal hWndForm As ISalWindow) As Long
        If hWndForm Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalStaticFirst", "Object is null", TraceLevel.Warning)
            Return Nothing
        End If

        If Not (TypeOf hWndForm Is SalForm) Then
            SalTrace.WriteLine("Static_SalWin", "SalStaticFirst", "Object is not the correct type", TraceLevel.Warning)
            Return 0
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Sets the row height in lines on a grid. The result is True only if the assignment completes.
    ''' </summary>
    Public Shared Function SalTblSetLinesPerRow(ByVal hWndTbl As ISalWindow, ByVal nRows As Long) As Boolean
        If hWndTbl Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTblSetLinesPerRow", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not (TypeOf hWndTbl Is ISalGrid) Then
            SalTrace.WriteLine("SalWin", "SalTblSetLinesPerRow", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim rc As Boolean = False
        Try
            ' CInt narrows the Long. A value above Integer.MaxValue throws OverflowException,
            ' which the Catch below traces as an error, leaving the result False. The same path
            ' handles anything the grid's setter throws.
            CType(hWndTbl, ISalGrid).LinesPerRow = CInt(nRows)
            rc = True
        Catch ex As Exception
            SalTrace.WriteLine("SalWin", "SalTblSetLinesPerRow", ex.Message, TraceLevel.Error)
        End Try

        Return rc
    End Function

    ''' <summary>
    ''' Checks run in order (window null, window type, handle null), so only the first failing check
    ''' is traced. Past them, the grid's own DeleteSelected decides the result, and unlike its
    ''' neighbours this wrapper does not catch exceptions from it.
    ''' </summary>
    Public Shared Function DeleteSelected(ByVal hWndTbl As ISalWindow, ByVal handle As SqlHandle) As Boolean
        If hWndTbl Is Nothing Then
            SalTrace.WriteLine("SalWin", "DeleteSelected", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not (TypeOf hWndTbl Is ISalGrid) Then
            SalTrace.WriteLine("SalWin", "DeleteSelected", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        If handle Is Nothing Then
            SalTrace.WriteLine("SalWin", "DeleteSelected", "Handle is null", TraceLevel.Warning)
            Return False
        End If

        Dim rc As Boolean = False
        rc = CType(hWndTbl, ISalGrid).DeleteSelected(handle)
        Return rc
    End Function

    ''' <summary>
    ''' Passes both ByRef outputs straight to the grid, which fills them. If the grid throws, the
    ''' error is traced and False returned, and the outputs hold whatever the grid had written
    ''' before failing.
    ''' </summary>
    Public Shared Function SalTblQuerySplitWindow(ByVal hWnd As ISalWindow, ByRef lpnLowerRows As SalDecimal, ByRef lpfAdjustable As Boolean) As Boolean

        If hWnd Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTblQuerySplitWindow", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not (TypeOf hWnd Is ISalGrid) Then
            SalTrace.WriteLine("SalWin", "SalTblQuerySplitWindow", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim rc As Boolean = False
        Try
            rc = CType(hWnd, ISalGrid).QuerySplitWindow(lpnLowerRows, lpfAdjustable)
        Catch ex As Exception
            SalTrace.WriteLine("SalWin", "SalTblQuerySplitWindow", ex.Message, TraceLevel.Error)
        End Try

        Return rc
    End Function

    ''' <summary>
    ''' Hands the schema file path to the grid and returns True once that call returns. Exceptions
    ''' from the grid propagate to the caller.
    ''' </summary>
    Public Shared Function SalTblSetFromXMLSchema(ByVal hWnd As ISalWindow, ByVal szSchemaFile As String, ByVal szSchemaName As String) As Boolean
        If hWnd Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalTblSetFromXMLSchema", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not (TypeOf hWnd Is ISalGrid) Then
            SalTrace.WriteLine("SalWin", "SalTblSetFromXMLSchema", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        CType(hWnd, ISalGrid).SetFromXMLSchema(szSchemaFile)
        Return True
    End Function

    ''' <summary>
    ''' Accepts only a non-null SalForm.
    ''' </summary>
    Public Shared Function SalIdleUnregisterWindow(ByVal hWnd As ISalWindow, ByVal iMsg As Long, wParam As Long, lParam As Long) As Boolean
        If hWnd Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalIdleUnregisterWindow", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not (TypeOf hWnd Is SalForm) Then
            SalTrace.WriteLine("SalWin", "SalIdleUnregisterWindow", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies the form's DockStyle, widened to Long, into lpDockStyle. Only SalForm windows are
    ''' accepted.
    ''' </summary>
    Public Shared Function SalWindowGetDockSetting(ByVal hWnd As ISalWindow, ByRef lpDockStyle As Long) As Boolean
        If hWnd Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalWindowGetDockSetting", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not (TypeOf hWnd Is SalForm) Then
            SalTrace.WriteLine("SalWin", "SalWindowGetDockSetting", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim form As SalForm = CType(hWnd, SalForm)
        lpDockStyle = (form.DockStyle)
        Return True
    End Function

    ''' <summary>
    ''' Delegates to the picture box, which fills lphBuf and supplies the Long result. Null or
    ''' non-picture windows return 0 (False converted to Long).
    ''' </summary>
    Public Shared Function SalPicGetDescription(ByVal hWnd As ISalWindow, ByRef lphBuf As String, ByVal nBufLen As Long) As Long
        If (hWnd Is Nothing) Then
            SalTrace.WriteLine("SalWin", "SalPicGetDescription", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not (TypeOf (hWnd) Is SalPictureBox) Then
            SalTrace.WriteLine("SalWin", "SalPicGetDescription", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim picture As SalPictureBox = CType(hWnd, SalPictureBox)
        Return picture.PicGetDescription(lphBuf, nBufLen)
    End Function

    ''' <summary>
    ''' Never returns normally. The exit code travels inside SalAbortException, so callers up the
    ''' stack must let it propagate for the abort to take effect.
    ''' </summary>
    Public Shared Function SalAbort(ByVal nExitCode As Long) As Boolean
        Throw (New SalAbortException(nExitCode))
    End Function

    ''' <summary>
    ''' Stores the theme number globally on the emulated Application. A value outside the Integer
    ''' range makes CInt throw, and nothing here catches it.
    ''' </summary>
    Public Shared Function SalThemeSet(ByVal nThemeID As Long) As Boolean
        Wpf.Emulation.Application.ThemeNumber = CInt(nThemeID)
        Return True
    End Function

    Public Shared Function SalFontGetSizes(ByVal wGet As Object, ByVal lpszFaceName As String, ByRef hArray As Object) As Long
        Return Nothing
    End Function

	''' <summary>
	''' Walks up the ParentControl chain from child, so indirect descendants count as well. At each
	''' level it also follows a managed form's ParentForm, an owner link that lies outside the
	''' control chain. For example, a text box inside a panel on a form gives the panel first (no
	''' match), then the form (match), returning True. The child must implement IControl or the cast
	''' throws.
	''' </summary>
	Public Shared Function IsChild(ByVal parent As ISalWindow, ByVal child As ISalWindow) As Boolean
		If parent Is Nothing Then
			SalTrace.WriteLine("SalWin", "IsChild", "Object is null", TraceLevel.Warning)
			Return False
		End If
		If child Is Nothing Then
			SalTrace.WriteLine("SalWin", "IsChild", "Object is null", TraceLevel.Warning)
			Return False
		End If

        Dim item As IControl = CType(child, IControl)

        While item IsNot Nothing
            If item.ParentControl Is parent Then
                Return True
            ElseIf TypeOf item Is SalManagedForm AndAlso CType(item, SalManagedForm).ParentForm Is parent Then
                Return True
            End If
            item = item.ParentControl
        End While
        Return False
	End Function

    ''' <summary>
    ''' Only list boxes can report multiple selection; every other window type is traced and treated
    ''' as single-selection.
    ''' </summary>
    Public Shared Function IsMultiSelection(ByVal hWnd As ISalWindow) As Boolean
        If hWnd Is Nothing Then
            SalTrace.WriteLine("SalWin", "IsMultiSelection", "Object is null", TraceLevel.Warning)
            Return False
        End If

		If TypeOf hWnd Is SalListBox Then
			Return (CType(hWnd, SalListBox).MultipleSelection)
        End If

        SalTrace.WriteLine("SalWin", "IsMultiSelection", "Object is not the correct type", TraceLevel.Warning)
        Return False

	End Function

    ''' <summary>
    ''' Overload for image data held as an object. The handle is checked to be a Byte array before
    ''' the window type is checked, so a wrong handle is reported even when the window is also
    ''' wrong.
    ''' </summary>
    Public Shared Function SalPicSetHandle(ByVal hWnd As ISalWindow, ByVal nType As Long, ByVal nHandle As Object) As Boolean
        If hWnd Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalPicSetHandle", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not (TypeOf (nHandle) Is Byte()) Then
            SalTrace.WriteLine("SalWin", "SalPicSetHandle", "handle is not the correct type", TraceLevel.Warning)
            Return False
        End If

        If Not (TypeOf hWnd Is SalPictureBox) Then
            SalTrace.WriteLine("SalWin", "SalPicSetHandle", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim picture As SalPictureBox = CType(hWnd, SalPictureBox)
        Return (picture.PicSetBinary(nType, CType(nHandle, Byte())))
    End Function

    ''' <summary>
    ''' Overload chosen when the handle is statically an Integer. It forwards the Integer to the
    ''' matching PicSetBinary overload without checking its value.
    ''' </summary>
    Public Shared Function SalPicSetHandle(ByVal hWnd As ISalWindow, ByVal nType As Long, ByVal nHandle As Integer) As Boolean
        If hWnd Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalPicSetHandle", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not (TypeOf hWnd Is SalPictureBox) Then
            SalTrace.WriteLine("SalWin", "SalPicSetHandle", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim picture As SalPictureBox = CType(hWnd, SalPictureBox)
        Return (picture.PicSetBinary(nType, nHandle))
    End Function

    ''' <summary>
    ''' Always returns False.
    ''' </summary>
    Public Shared Function SalYieldEnable(ByVal bEnable As Boolean) As Boolean
        ' Not needed anymore
        Return False
    End Function

    Public Shared Function SalYieldQueryState() As Boolean
        ' Not needed anymore
        Return False
    End Function

    Public Shared Function SalYieldStopMessages() As Boolean
        ' Not needed anymore
        Return False
    End Function

    ''' <summary>
    ''' Validates the window as a non-null SalForm, but every path returns False.
    ''' </summary>
    Public Shared Function SalYieldStartMessages(ByVal hWnd As ISalWindow) As Boolean
        ' Not needed anymore

        If hWnd Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalPicSetHandle", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not (TypeOf hWnd Is SalForm) Then
            SalTrace.WriteLine("SalWin", "SalPicSetHandle", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        Return False
    End Function

    ''' <summary>
    ''' Always reports that paste-special is unavailable.
    ''' </summary>
    Public Shared Function SalEditCanPasteSpecial() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Always reports that paste-link is unavailable.
    ''' </summary>
    Public Shared Function SalEditCanPasteLink() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' True only when the focused window is a picture box whose Editable flag is set; no focus or
    ''' any other focused type gives False.
    ''' </summary>
    Public Shared Function SalEditCanInsertObject() As Boolean
        Dim focus As ISalWindow = SalWindows.GetFocus
        If focus Is Nothing Then Return False
        If Not TypeOf focus Is SalPictureBox Then Return False
        If Not CType(focus, SalPictureBox).Editable Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Always returns False without examining its arguments.
    ''' </summary>
    Public Shared Function SalIdleRegisterWindow(ByVal hWnd As ISalWindow, ByVal iMsg As Long, wParam As Long, lParam As Long) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Byte-array overload. The bytes are parsed into a WPF cursor, and the cursor type must be 1,
    ''' 2 or 3.
    ''' </summary>
    Public Shared Function SalCursorSetString(ByVal hWnd As ISalWindow, ByVal hBits As Byte(), ByVal nType As Long) As Boolean
        If hWnd Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalCursorSetString", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not (TypeOf (hWnd) Is ISalWindow) Then
            SalTrace.WriteLine("SalWin", "SalCursorSetString", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        ' Or evaluates both sides, which is harmless for these comparisons. Type 0 or 4 is
        ' rejected here before any cursor is built.
        If nType < 1 Or nType > 3 Then
            SalTrace.WriteLine("SalWin", "SalCursorSetString", "Invalid cursor type", TraceLevel.Warning)
            Return False
        End If

        ' Starts as the raw bytes so that, if parsing fails, CursorSet receives the original byte
        ' array instead of a Cursor. CursorSet therefore has to handle both forms.
        Dim newCursor As Object = hBits
        Try

            ' Cursor reads the image from the stream. Invalid data, or a null hBits failing in the
            ' MemoryStream constructor, lands in the empty Catch and keeps the fallback value.
            Dim ms As New MemoryStream(hBits)
            newCursor = New System.Windows.Input.Cursor(ms)

        Catch ex As Exception

        End Try

        Dim wnd As ISalWindow = hWnd
        wnd.CursorSet(newCursor, nType)
        Return True

    End Function

    ''' <summary>
    ''' String overload. hBits is treated as a path to a cursor file, and the type must be 1, 2 or
    ''' 3.
    ''' </summary>
    Public Shared Function SalCursorSetString(ByVal hWnd As ISalWindow, ByVal hBits As String, ByVal nType As Long) As Boolean

        If hWnd Is Nothing Then
            SalTrace.WriteLine("SalWin", "SalCursorSetString", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not (TypeOf (hWnd) Is ISalWindow) Then
            SalTrace.WriteLine("SalWin", "SalCursorSetString", "Object is not the correct type", TraceLevel.Warning)
            Return False
        End If

        If nType < 1 Or nType > 3 Then
            SalTrace.WriteLine("SalWin", "SalCursorSetString", "Invalid cursor type", TraceLevel.Warning)
            Return False
        End If

        ' If the file cannot be loaded, the path string itself is passed on to CursorSet.
        Dim newCursor As Object = hBits
        Try

            ' Load from file
            newCursor = New System.Windows.Input.Cursor(hBits)

        Catch ex As Exception

        End Try

        Dim wnd As ISalWindow = hWnd
        wnd.CursorSet(newCursor, nType)
        Return True

    End Function

	''' <summary>
	''' Both button kinds expose GetTextAlign, which writes the alignment into arg1 and supplies the
	''' result. Any other window type is traced and returns False with arg1 unchanged.
	''' </summary>
	Public Shared Function SalBtnGetTextAlign(ByVal arg0 As ISalWindow, ByRef arg1 As Long) As Boolean
		If (arg0 Is Nothing) Then
			SalTrace.WriteLine("Static_SalWin", "SalBtnGetTextAlign", "Object is null", TraceLevel.Warning)
			Return False
		End If

		If TypeOf arg0 Is SalButton Then
			Return CType(arg0, SalButton).GetTextAlign(arg1)
		ElseIf TypeOf arg0 Is SalOptionButton Then
			Return CType(arg0, SalOptionButton).GetTextAlign(arg1)
		End If

		SalTrace.WriteLine("Static_SalWin", "SalBtnGetTextAlign", "Object is not of the correct type", TraceLevel.Warning)
        Return False
	End Function

	''' <summary>
	''' Same dispatch as SalBtnGetTextAlign, reading the image alignment into arg1.
	''' </summary>
	Public Shared Function SalBtnGetImageAlign(ByVal arg0 As ISalWindow, ByRef arg1 As Long) As Boolean
		If (arg0 Is Nothing) Then
			SalTrace.WriteLine("Static_SalWin", "SalBtnGetImageAlign", "Object is null", TraceLevel.Warning)
			Return False
		End If

		If TypeOf arg0 Is SalButton Then
			Return CType(arg0, SalButton).GetImageAlign(arg1)
		ElseIf TypeOf arg0 Is SalOptionButton Then
			Return CType(arg0, SalOptionButton).GetImageAlign(arg1)
		End If

		SalTrace.WriteLine("Static_SalWin", "SalBtnGetImageAlign", "Object is not of the correct type", TraceLevel.Warning)
		Return False
	End Function

	''' <summary>
	''' Same dispatch, reading how text and image are positioned relative to each other into arg1.
	''' </summary>
	Public Shared Function SalBtnGetTextImageRelation(ByVal arg0 As ISalWindow, ByRef arg1 As Long) As Boolean
		If (arg0 Is Nothing) Then
			SalTrace.WriteLine("Static_SalWin", "SalBtnGetTextImageRelation", "Object is null", TraceLevel.Warning)
			Return False
		End If

		If TypeOf arg0 Is SalButton Then
			Return CType(arg0, SalButton).GetTextImageRelation(arg1)
		ElseIf TypeOf arg0 Is SalOptionButton Then
			Return CType(arg0, SalOptionButton).GetTextImageRelation(arg1)
		End If

		SalTrace.WriteLine("Static_SalWin", "SalBtnGetTextImageRelation", "Object is not of the correct type", TraceLevel.Warning)
		Return False
	End Function

	''' <summary>
	''' Same dispatch, with the button filling all three ByRef outputs in a single call.
	''' </summary>
	Public Shared Function SalBtnGetProperties(ByVal arg0 As ISalWindow, ByRef arg1 As Long, ByRef arg2 As Long, ByRef arg3 As Long) As Boolean
		If (arg0 Is Nothing) Then
			SalTrace.WriteLine("Static_SalWin", "SalBtnGetProperties", "Object is null", TraceLevel.Warning)
			Return False
		End If

		If TypeOf arg0 Is SalButton Then
			Return CType(arg0, SalButton).GetProperties(arg1, arg2, arg3)
		ElseIf TypeOf arg0 Is SalOptionButton Then
			Return CType(arg0, SalOptionButton).GetProperties(arg1, arg2, arg3)
		End If

		SalTrace.WriteLine("Static_SalWin", "SalBtnGetProperties", "Object is not of the correct type", TraceLevel.Warning)
		Return False
	End Function

End Class
End Namespace
