' Exposes window-level runtime functions as shared methods that all take a generic ISalWindow
' handle and forward to a specific control class: buttons and option buttons, grids, picture
' controls and rich text boxes. Each method follows the same path: reject Nothing, test the
' runtime type, cast, then delegate and pass the control's own result back. Every rejection writes
' a Warning trace tagged "Static_SalWin" with the method name, and then returns False or 0. The
' methods keep no shared state, so they can be called in any order. SalMenuUpdate and
' SalPrtGetPrinterTrays forward nothing and return fixed values.
Imports Elmerio.TD.Runtime.SalSystem


Namespace Flat
Partial Public NotInheritable Class SalWin


    ''' <summary>
    ''' Sets image alignment on a button-like window. nImageAlign is passed through as Int64 without
    ''' range checks, so the control decides what each value means and whether it is accepted.
    ''' </summary>
    Public Shared Function SalBtnSetImageAlign(e As Windows.ISalWindow, nImageAlign As Int64) As Boolean
        ' A Nothing handle is traced separately from a wrong-type handle so the log shows which
        ' precondition failed. Both cases return the same False.
        If e Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalBtnSetImageAlign", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Only the two concrete classes SalButton and SalOptionButton are accepted. Other windows,
        ' including other ISalWindow implementations, skip both branches.
        If TypeOf (e) Is Windows.SalButton Then
            Return CType(e, Windows.SalButton).SetImageAlign(nImageAlign)
        ElseIf TypeOf (e) Is Windows.SalOptionButton Then
            Return CType(e, Windows.SalOptionButton).SetImageAlign(nImageAlign)
        End If

        ' Reached only when e is non-null but neither button class, so this trace always means a
        ' type mismatch.
        salTrace.WriteLine("Static_SalWin", "SalBtnSetImageAlign", "Object is not of the correct type", TraceLevel.Warning)
        Return False

    End Function

    ''' <summary>
    ''' Applies image alignment, text alignment and text-image relation in one delegated call
    ''' instead of three. The result is whatever the control's SetProperties reports for the
    ''' combined update.
    ''' </summary>
    Public Shared Function SalBtnSetProperties(e As Windows.ISalWindow, nImageAlign As Int64, nTextAlign As Int64, nTextImageRelation As Int64) As Boolean
        If e Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalBtnSetProperties", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If TypeOf (e) Is Windows.SalButton Then
            Return CType(e, Windows.SalButton).SetProperties(nImageAlign, nTextAlign, nTextImageRelation)
        ElseIf TypeOf (e) Is Windows.SalOptionButton Then
            Return CType(e, Windows.SalOptionButton).SetProperties(nImageAlign, nTextAlign, nTextImageRelation)
        End If

        salTrace.WriteLine("Static_SalWin", "SalBtnSetProperties", "Object is not of the correct type", TraceLevel.Warning)
        Return False

    End Function

    ''' <summary>
    ''' Same null and type dispatch as SalBtnSetImageAlign, forwarding only the text alignment
    ''' value.
    ''' </summary>
    Public Shared Function SalBtnSetTextAlign(e As Windows.ISalWindow, nTextAlign As Int64) As Boolean
        If e Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalBtnSetTextAlign", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If TypeOf (e) Is Windows.SalButton Then
            Return CType(e, Windows.SalButton).SetTextAlign(nTextAlign)
        ElseIf TypeOf (e) Is Windows.SalOptionButton Then
            Return CType(e, Windows.SalOptionButton).SetTextAlign(nTextAlign)
        End If

        salTrace.WriteLine("Static_SalWin", "SalBtnSetTextAlign", "Object is not of the correct type", TraceLevel.Warning)
        Return False

    End Function

    ''' <summary>
    ''' Same dispatch pattern, forwarding the text-image relation value unchanged.
    ''' </summary>
    Public Shared Function SalBtnSetTextImageRelation(e As Windows.ISalWindow, nTextImageRelation As Int64) As Boolean
        If e Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalBtnSetTextImageRelation", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If TypeOf (e) Is Windows.SalButton Then
            Return CType(e, Windows.SalButton).SetTextImageRelation(nTextImageRelation)
        ElseIf TypeOf (e) Is Windows.SalOptionButton Then
            Return CType(e, Windows.SalOptionButton).SetTextImageRelation(nTextImageRelation)
        End If

        salTrace.WriteLine("Static_SalWin", "SalBtnSetTextImageRelation", "Object is not of the correct type", TraceLevel.Warning)
        Return False
    End Function

#Region "Tables"
    '******************************************************************************
    '*
    '* Grid Funktionen
    '*
    '******************************************************************************

    '******************************************************************************
    '*
    '* Purpose: Export des Grid-Inhaltes in eine Datei.
    '*
    '* Inputs:  Grid, Dateiname, Format
    '*
    '* Returns: True bei Erfolg
    '*
    '******************************************************************************
    Public Shared Function SalGridDataExport(grid As Windows.ISalWindow, filename As String, format As SalDecimal) As Boolean
        ' Export writes the grid's content to filename. The Boolean comes from the grid's Export,
        ' so a file failure shows up only as whatever that method returns.
        If grid Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalGridDataExport", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Grid functions test the ISalGrid interface, not a concrete class, so any window
        ' implementing it is accepted.
        If Not TypeOf (grid) Is Windows.ISalGrid Then
            salTrace.WriteLine("Static_SalWin", "SalGridDataExport", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim ctrl = CType(grid, Windows.ISalGrid)
        ' format arrives as SalDecimal and is narrowed with CInt before delegation. For example, a
        ' format of 2 reaches Export as Integer 2.
        Return ctrl.Export(filename, CInt(format))
    End Function

    ''' <summary>
    ''' Extended export adds a visibleOnly flag, which is passed through unchanged. Both format and
    ''' reserved are narrowed to Integer in the same way as in SalGridDataExport.
    ''' </summary>
    Public Shared Function SalGridDataExportEx(grid As Windows.ISalWindow, filename As String, format As SalDecimal, visibleOnly As Boolean, reserved As SalDecimal) As Boolean
        If grid Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalGridDataExportEx", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (grid) Is Windows.ISalGrid Then
            salTrace.WriteLine("Static_SalWin", "SalGridDataExportEx", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim ctrl = CType(grid, Windows.ISalGrid)
        Return ctrl.ExportEx(filename, CInt(format), visibleOnly, CInt(reserved))
    End Function

    ''' <summary>
    ''' Counterpart of SalGridDataExport that reads filename into the grid, with the same CInt
    ''' narrowing of format.
    ''' </summary>
    Public Shared Function SalGridDataImport(grid As Windows.ISalWindow, filename As String, format As SalDecimal) As Boolean
        If grid Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalGridDataImport", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (grid) Is Windows.ISalGrid Then
            salTrace.WriteLine("Static_SalWin", "SalGridDataImport", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim ctrl = CType(grid, Windows.ISalGrid)
        Return ctrl.Import(filename, CInt(format))

    End Function

    ''' <summary>
    ''' Row and column stay Int64 and lcell stays a generic window, so all validation of the cell
    ''' position and cell object is left to the grid.
    ''' </summary>
    Public Shared Function SalGridSetCellType(grid As Windows.ISalWindow, lRow As Int64, lCol As Int64, lcell As Windows.ISalWindow, lCellTypeId As Int64) As Boolean
        If grid Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalGridSetCellType", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (grid) Is Windows.ISalGrid Then
            salTrace.WriteLine("Static_SalWin", "SalGridSetCellType", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim ctrl = CType(grid, Windows.ISalGrid)
        Return ctrl.SetCellType(lRow, lCol, lcell, lCellTypeId)
    End Function

    ''' <summary>
    ''' lHeight is narrowed with CInt, so a height of 20 reaches SetRowHeight as Integer 20. The
    ''' grid decides how to apply it.
    ''' </summary>
    Public Shared Function SalGridSetRowHeight(grid As Windows.ISalWindow, lHeight As SalDecimal) As Boolean
        If grid Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalGridSetRowHeight", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (grid) Is Windows.ISalGrid Then
            salTrace.WriteLine("Static_SalWin", "SalGridSetRowHeight", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim ctrl = CType(grid, Windows.ISalGrid)
        Return ctrl.SetRowHeight(CInt(lHeight))

    End Function

    ''' <summary>
    ''' lCellTypeId is ByRef and is handed to the grid, which can write the cell type id back to the
    ''' caller through it.
    ''' </summary>
    Public Shared Function SalGridGetCellType(grid As Windows.ISalWindow, lRow As Int64, ByRef lCellTypeId As Int64, IcellType As Windows.ISalWindow, lcellTypeLevel As Int64) As Boolean
        If grid Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalGridGetCellType", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (grid) Is Windows.ISalGrid Then
            salTrace.WriteLine("Static_SalWin", "SalGridGetCellType", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim ctrl = CType(grid, Windows.ISalGrid)
        ' On either early False return the ByRef lCellTypeId is never touched, so the caller still
        ' sees its own prior value.
        Return ctrl.GetCellType(lRow, lCellTypeId, IcellType, lcellTypeLevel)

    End Function

    ''' <summary>
    ''' Sets a property on a cell of column lCol. lPropId, nPropTypeId and lParam are forwarded as
    ''' Int64 values.
    ''' </summary>
    Public Shared Function SalGridSetCellProp(grd As Windows.ISalWindow, lCol As Int64, c As Windows.ISalWindow, lPropId As Int64, nPropTypeId As Int64, lParam As Int64) As Boolean
        If grd Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalGridSetCellProp", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (grd) Is Windows.ISalGrid Then
            salTrace.WriteLine("Static_SalWin", "SalGridSetCellProp", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim ctrl = CType(grd, Windows.ISalGrid)
        ' c is cast with CType to SalColumn. A Nothing c passes through as Nothing, but a
        ' non-column window raises InvalidCastException here instead of taking the traced False
        ' path.
        Return ctrl.SetCellProp(lCol, CType(c, Windows.SalColumn), lPropId, nPropTypeId, lParam)
    End Function

    ''' <summary>
    ''' Reads a cell property back into the ByRef lParam. The inputs are the same as in
    ''' SalGridSetCellProp, with the type passed as lPropType.
    ''' </summary>
    Public Shared Function SalGridGetCellProp(grd As Windows.ISalWindow, lCol As Int64, c As Windows.ISalWindow, lPropId As Int64, lPropType As Int64, ByRef lParam As Int64) As Boolean
        If grd Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalGridGetCellProp", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (grd) Is Windows.ISalGrid Then
            salTrace.WriteLine("Static_SalWin", "SalGridGetCellProp", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim ctrl = CType(grd, Windows.ISalGrid)
        ' The same SalColumn cast rule applies to c. lParam keeps its incoming value whenever the
        ' method returns before this line.
        Return ctrl.GetCellProp(lCol, CType(c, Windows.SalColumn), lPropId, lPropType, lParam)

    End Function

    ''' <summary>
    ''' Opens the grid's print preview. The result is True once PrintPreview returns, because that
    ''' call yields no status.
    ''' </summary>
    Public Shared Function SalGridPrintPreview(grid As Windows.ISalWindow) As Boolean
        If grid Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalGridPrintPreview", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (grid) Is Windows.ISalGrid Then
            salTrace.WriteLine("Static_SalWin", "SalGridPrintPreview", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim ctrl = CType(grid, Windows.ISalGrid)
        ctrl.PrintPreview()
        ' True here only means the call completed. Any exception from PrintPreview propagates to
        ' the caller instead of becoming False.
        Return True
    End Function

    ''' <summary>
    ''' Prints the grid through PrintIt, with the same True-after-call result as
    ''' SalGridPrintPreview.
    ''' </summary>
    Public Shared Function SalGridPrint(grid As Windows.ISalWindow) As Boolean
        If grid Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalGridPrint", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (grid) Is Windows.ISalGrid Then
            salTrace.WriteLine("Static_SalWin", "SalGridPrint", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim ctrl = CType(grid, Windows.ISalGrid)
        ctrl.PrintIt()
        Return True
    End Function

#End Region


    ''' <summary>
    ''' Both arguments are ignored and every call returns False without tracing.
    ''' </summary>
    Public Shared Function SalMenuUpdate(hwnd As Windows.ISalWindow, nMenuHandle As SalDecimal) As Boolean
        ' Intentionally left empty. There were no menu handles in Actipro
        Return False
    End Function


    ''' <summary>
    ''' Assigns the column type window lColType to column lCol. Both values go to the grid
    ''' unchanged.
    ''' </summary>
    Public Shared Function SalGridSetColumnType(grid As Windows.ISalWindow, lCol As Int64, lColType As Windows.ISalWindow) As Boolean
        If grid Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalGridSetColumnType", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (grid) Is Windows.ISalGrid Then
            salTrace.WriteLine("Static_SalWin", "SalGridSetColumnType", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim ctrl = CType(grid, Windows.ISalGrid)
        Return ctrl.SetColumnType(lCol, lColType)
    End Function

    ''' <summary>
    ''' lCol is ByRef here, so the grid's GetColumnType can change the caller's column variable.
    ''' lColType is passed by value as the window to query or fill.
    ''' </summary>
    Public Shared Function SalGridGetColumnType(grid As Windows.ISalWindow, ByRef lCol As Int64, lColType As Windows.ISalWindow) As Boolean
        If grid Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalGridGetColumnType", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (grid) Is Windows.ISalGrid Then
            salTrace.WriteLine("Static_SalWin", "SalGridGetColumnType", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim ctrl = CType(grid, Windows.ISalGrid)
        Return ctrl.GetColumnType(lCol, lColType)
    End Function

#Region "Pictures und Images"
    '******************************************************************************
    '*
    '* PIC Funktionen
    '*
    '******************************************************************************

    Public Shared Function SalPicGetBinary(pic As Windows.ISalWindow, lSize As Int64, ByRef lpBinary() As Byte) As Int64
        ' Returns the count reported by the picture control, or 0 for a Nothing or unsuitable
        ' window. A caller cannot tell that failure 0 from a genuine empty result.
        If pic Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalPicGetBinary", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        ' A SalPicture is reached through the ISalPicture interface, while a SalPictureBox is cast
        ' to its own class. Both expose PicGetBinary with the same arguments.
        If TypeOf (pic) Is Windows.SalPicture Then
            Dim ctrl = CType(pic, Windows.ISalPicture)
            ' lpBinary is ByRef, so the control can fill or replace the caller's array. CLng
            ' widens the control's result to the Int64 return type.
            Return CLng(ctrl.PicGetBinary(lSize, lpBinary))

        ElseIf TypeOf (pic) Is Windows.SalPictureBox Then
            Dim ctrl = CType(pic, Windows.SalPictureBox)
            Return CLng(ctrl.PicGetBinary(lSize, lpBinary))
        End If

        salTrace.WriteLine("Static_SalWin", "SalPicGetBinary", "Object is not of the correct type", TraceLevel.Warning)
        ' Only a non-null window of neither picture class reaches this point.
        Return 0

    End Function

    ''' <summary>
    ''' Loads image bytes into a picture control. True is returned once PicSetBinary completes,
    ''' since that method yields no status here.
    ''' </summary>
    Public Shared Function SalPicSetBinary(pic As Windows.ISalWindow, lSize As Int64, lpBinary() As Byte) As Boolean
        If pic Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalPicSetBinary", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If TypeOf (pic) Is Windows.SalPicture Then
            Dim ctrl = CType(pic, Windows.ISalPicture)
            ' lSize and lpBinary go to the control as given, without checking them against each
            ' other in this method.
            ctrl.PicSetBinary(lSize, lpBinary)
            Return True

        ElseIf TypeOf (pic) Is Windows.SalPictureBox Then
            Dim ctrl = CType(pic, Windows.SalPictureBox)
            ctrl.PicSetBinary(lSize, lpBinary)
            Return True

        End If

        ' Any other window type falls through to False here without a trace entry.
        Return False

    End Function
#End Region
    ''' <summary>
    ''' The body is empty, so VB returns the Int64 default of 0 for every call and all printer
    ''' arguments are ignored.
    ''' </summary>
    Public Shared Function SalPrtGetPrinterTrays(pDeviceName As String, pPort As String, pDriverName As String, nPaper As Int64, pDefault As String) As Int64

    End Function

#Region "RTF"
    ''' <summary>
    ''' Every RTF function requires the concrete SalRichTextBox class. This one reports whether that
    ''' control is in preview mode.
    ''' </summary>
    Public Shared Function SalRTFCtrlIsPreview(window As Windows.ISalWindow) As Boolean
        If window Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalRTFCtrlIsPreview", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (window) Is Windows.SalRichTextBox Then
            salTrace.WriteLine("Static_SalWin", "SalRTFCtrlIsPreview", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim ctrl = CType(window, Windows.SalRichTextBox)
        Return ctrl.CtrlIsPreview()
    End Function

    ''' <summary>
    ''' Returns the document position from the control. Null and wrong-type handles also yield 0,
    ''' which cannot be told apart from a position of 0.
    ''' </summary>
    Public Shared Function SalRTFDocumentGetPosition(window As Windows.ISalWindow) As Int64
        If window Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalRTFDocumentGetPosition", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        If Not TypeOf (window) Is Windows.SalRichTextBox Then
            salTrace.WriteLine("Static_SalWin", "SalRTFDocumentGetPosition", "Object is not of the correct type", TraceLevel.Warning)
            Return 0
        End If

        Dim ctrl = CType(window, Windows.SalRichTextBox)
        Return ctrl.DocumentGetPosition()
    End Function


    ''' <summary>
    ''' Inserts pTxt into the document. atCurrentPos is forwarded unchanged, so the control decides
    ''' where the text goes when it is False.
    ''' </summary>
    Public Shared Function SalRTFDocumentInsert(window As Windows.ISalWindow, pTxt As String, atCurrentPos As Boolean) As Boolean
        If window Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalRTFDocumentInsert", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (window) Is Windows.SalRichTextBox Then
            salTrace.WriteLine("Static_SalWin", "SalRTFDocumentInsert", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim ctrl = CType(window, Windows.SalRichTextBox)
        Return ctrl.DocumentInsert(pTxt, atCurrentPos)
    End Function

    ''' <summary>
    ''' Returns the line count, with 0 for a rejected handle.
    ''' </summary>
    Public Shared Function SalRTFDocumentLineCount(window As Windows.ISalWindow) As Int64
        If window Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalRTFDocumentLineCount", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        If Not TypeOf (window) Is Windows.SalRichTextBox Then
            salTrace.WriteLine("Static_SalWin", "SalRTFDocumentLineCount", "Object is not of the correct type", TraceLevel.Warning)
            Return 0
        End If

        Dim ctrl = CType(window, Windows.SalRichTextBox)
        Return ctrl.DocumentLineCount()
    End Function

    ''' <summary>
    ''' Takes no line argument, so the control determines which line's length is returned. A
    ''' rejected handle yields 0.
    ''' </summary>
    Public Shared Function SalRTFDocumentLineLength(window As Windows.ISalWindow) As Int64
        If window Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalRTFDocumentLineLength", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        If Not TypeOf (window) Is Windows.SalRichTextBox Then
            salTrace.WriteLine("Static_SalWin", "SalRTFDocumentLineLength", "Object is not of the correct type", TraceLevel.Warning)
            Return 0
        End If

        Dim ctrl = CType(window, Windows.SalRichTextBox)
        Return ctrl.DocumentLineLength()
    End Function

    ''' <summary>
    ''' Returns the page count, with 0 as the failure value.
    ''' </summary>
    Public Shared Function SalRTFDocumentPageCount(window As Windows.ISalWindow) As Int64
        If window Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalRTFDocumentPageCount", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        If Not TypeOf (window) Is Windows.SalRichTextBox Then
            salTrace.WriteLine("Static_SalWin", "SalRTFDocumentPageCount", "Object is not of the correct type", TraceLevel.Warning)
            Return 0
        End If

        Dim ctrl = CType(window, Windows.SalRichTextBox)
        Return ctrl.DocumentPageCount()
    End Function

    ''' <summary>
    ''' isOle is an Int64 flag forwarded unchanged to DocumentPictureInsert together with the file
    ''' name.
    ''' </summary>
    Public Shared Function SalRTFDocumentPictureInsert(window As Windows.ISalWindow, fileName As String, isOle As Int64) As Boolean
        If window Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalRTFDocumentPictureInsert", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (window) Is Windows.SalRichTextBox Then
            salTrace.WriteLine("Static_SalWin", "SalRTFDocumentPictureInsert", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim ctrl = CType(window, Windows.SalRichTextBox)
        Return ctrl.DocumentPictureInsert(fileName, isOle)
    End Function

    ''' <summary>
    ''' Previews page pageNo. The page number is not range-checked here.
    ''' </summary>
    Public Shared Function SalRTFDocumentPreview(window As Windows.ISalWindow, pageNo As Int64) As Boolean
        If window Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalRTFDocumentPreview", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (window) Is Windows.SalRichTextBox Then
            salTrace.WriteLine("Static_SalWin", "SalRTFDocumentPreview", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim ctrl = CType(window, Windows.SalRichTextBox)
        Return ctrl.DocumentPreview(pageNo)
    End Function

    ''' <summary>
    ''' lFrom, lTo, rangeMin and rangeMax are forwarded unchanged. The control reports the last
    ''' printed page through the ByRef lLastPage.
    ''' </summary>
    Public Shared Function SalRTFDocumentPrint(window As Windows.ISalWindow, lFrom As Int64, lTo As Int64, rangeMin As Int64, rangeMax As Int64, ByRef lLastPage As Int64) As Boolean
        If window Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalRTFDocumentPrint", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (window) Is Windows.SalRichTextBox Then
            salTrace.WriteLine("Static_SalWin", "SalRTFDocumentPrint", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim ctrl = CType(window, Windows.SalRichTextBox)
        ' lLastPage is written only if DocumentPrint sets it. The early returns leave the caller's
        ' value as it was.
        Return ctrl.DocumentPrint(lFrom, lTo, rangeMin, rangeMax, lLastPage)
    End Function

    ''' <summary>
    ''' Saves the document to pName. The type code selects the output format inside DocumentSave and
    ''' is not checked here.
    ''' </summary>
    Public Shared Function SalRTFDocumentSave(window As Windows.ISalWindow, pName As String, type As Int64) As Boolean
        If window Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalRTFDocumentSave", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (window) Is Windows.SalRichTextBox Then
            salTrace.WriteLine("Static_SalWin", "SalRTFDocumentSave", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim ctrl = CType(window, Windows.SalRichTextBox)
        Return ctrl.DocumentSave(pName, type)
    End Function

    ''' <summary>
    ''' Reads paragraph setting lSetting as an Int64. A rejected handle returns 0, which may also be
    ''' a valid setting value.
    ''' </summary>
    Public Shared Function SalRTFParagraphGetSetting(window As Windows.ISalWindow, lSetting As Int64) As Int64
        If window Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalRTFParagraphGetSetting", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        If Not TypeOf (window) Is Windows.SalRichTextBox Then
            salTrace.WriteLine("Static_SalWin", "SalRTFParagraphGetSetting", "Object is not of the correct type", TraceLevel.Warning)
            Return 0
        End If

        Dim ctrl = CType(window, Windows.SalRichTextBox)
        Return ctrl.ParagraphGetSetting(lSetting)
    End Function

    ''' <summary>
    ''' Sets paragraph alignment with the Int64 code al, which the control interprets.
    ''' </summary>
    Public Shared Function SalRTFParagraphSetAlignment(window As Windows.ISalWindow, al As Int64) As Boolean
        If window Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalRTFParagraphSetAlignment", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (window) Is Windows.SalRichTextBox Then
            salTrace.WriteLine("Static_SalWin", "SalRTFParagraphSetAlignment", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim ctrl = CType(window, Windows.SalRichTextBox)
        Return ctrl.ParagraphSetAlignment(al)
    End Function

    ''' <summary>
    ''' Generic setter matching SalRTFParagraphGetSetting: the same lSetting id selects the setting,
    ''' and lValue is stored through the control.
    ''' </summary>
    Public Shared Function SalRTFParagraphSetSetting(window As Windows.ISalWindow, lSetting As Int64, lValue As Int64) As Boolean
        If window Is Nothing Then
            salTrace.WriteLine("Static_SalWin", "SalRTFParagraphSetSetting", "Object is null", TraceLevel.Warning)
            Return False
        End If

        If Not TypeOf (window) Is Windows.SalRichTextBox Then
            salTrace.WriteLine("Static_SalWin", "SalRTFParagraphSetSetting", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim ctrl = CType(window, Windows.SalRichTextBox)
        Return ctrl.ParagraphSetSetting(lSetting, lValue)
    End Function

#End Region

End Class
End Namespace
