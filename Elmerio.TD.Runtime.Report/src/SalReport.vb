' Provides shared entry points that run report templates against grid windows and forms, and that
' build a Crystal Reports template from a grid's visible columns. Each report entry point first
' calls ValidateReportFile. That call resolves the path, tries candidate file names derived from
' the ReportingTool preference, and records the detected engine in currentReportingTool. The entry
' point then branches on that engine, creates a SalReportWindow through
' InitializeCrystalReportWindow or InitializeReportWindow, sets the action and its options, and
' queues ExecuteReportDelegate on the window's dispatcher. All settings live in shared fields, so
' every caller in the process sees the same preferences and the same last detected engine.
Option Explicit On 

Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Windows

Public Class SalReport

  ''' <summary>
  ''' Defines all built-in reporting tools usable by the SalReport library.
  ''' </summary>
  Public Enum ReportingToolName
    CrystalReports = 0
    MicrosoftRDL = 1
    ReportBuilder = 2
    Unspecified = 3
  End Enum

  Friend Enum XmlSection
    DataFields = 0
    BreakGroups = 1
    DataSetName = 2
  End Enum

  Private Shared m_printerName As String
  ''' <summary>
  ''' Caller preference read only by ValidateReportFile, where it decides which file extensions are
  ''' tried. Unspecified, the default, tries .RPT, then .RDLC, then the name as given.
  ''' </summary>
  Private Shared m_reportingTool As ReportingToolName = ReportingToolName.Unspecified
  ''' <summary>
  ''' Set by ValidateReportFile from the extension of the file it found, and by TableCreate's .QRP
  ''' branch. Entry points branch on it straight after validation, so reading it before a successful
  ''' validation yields the engine of an earlier call.
  ''' </summary>
  Friend Shared currentReportingTool As ReportingToolName = ReportingToolName.Unspecified
  Private Shared m_previousTableReport As String
  ''' <summary>
  ''' Only stored and returned through BindingMode; nothing in this class passes it to a report
  ''' window.
  ''' </summary>
  Private Shared m_bindingMode As SalSystem.EvalBindingMode
  ''' <summary>
  ''' Passed as the stripCrLf argument to every report window this class creates; it stays True
  ''' unless a caller changes StripCrLf.
  ''' </summary>
  Private Shared m_bStripCrLf As Boolean = True
  ''' <summary>
  ''' Set just before each InitializeReportWindow call, because that initializer takes no path
  ''' argument; it is read back through the Friend ReportPath property. Crystal paths never update
  ''' it.
  ''' </summary>
  Private Shared m_reportPath As String
  ''' <summary>
  ''' Set by TableView from hWndDisplay and by Preview from hWndRptTemplate. It is left unchanged by
  ''' the other entry points, so it keeps the last value either of them stored.
  ''' </summary>
  Friend Shared ReportViewerTemplate As Windows.ISalWindow

  ''' <summary>
  ''' Gap between generated columns in inches; multiplied by TWIPS_PER_INCH it adds 360 twips after
  ''' each column.
  ''' </summary>
  Private Const COLUMN_SPACING As Double = 0.25 'Space between columns on  TableCreate method
  ''' <summary>
  ''' Scales a grid column width before it is multiplied by TWIPS_PER_INCH. A width of 2 becomes
  ''' 1.16666, then 1679.9904 twips, which CInt rounds to 1680.
  ''' </summary>
  Private Const COLUMN_WIDTH_RATIO As Double = 0.58333
  Private Const TWIPS_PER_INCH As Double = 1440
  ''' <summary>
  ''' Length limit passed to GetControlLabelText when TableCreate reads the grid's title.
  ''' </summary>
  Private Const MAX_TITLE_LENGTH As Long = 100
  Private Const ELEMENT_NAME_LITERAL As String = "xs:element name"
  Private Const NEW_DATA_SET As String = "NewDataSet"
  Private Const DOUBLE_QUOTE As String = """"
  Private Const MAX_BUFFER_SIZE As Integer = 200

  ' Reporting Runtime functions
  ' Begin -----------------------------------------------

  ' Printing callback conditions:
  Public Const RPT_BeforePageFooter As Long = 2
  Public Const RPT_BeforePageHeader As Long = 1
  Public Const RPT_BeforeReportFooter As Long = 4
  Public Const RPT_BeforeReportHeader As Long = 3
  Public Const RPT_BeforeDetail As Long = 5
  Public Const RPT_DonePageFooter As Long = 44
  Public Const RPT_DonePageHeader As Long = 43
  Public Const RPT_DoneReportFooter As Long = 46
  Public Const RPT_DoneReportHeader As Long = 45
  Public Const RPT_DoneDetail As Long = 47
  Public Const RPT_OutputPageFooter As Long = 23
  Public Const RPT_OutputPageHeader As Long = 22
  Public Const RPT_OutputReportFooter As Long = 25
  Public Const RPT_OutputReportHeader As Long = 24
  Public Const RPT_OutputDetail As Long = 26


  ' Printing command constants:
  Public Const RPT_CmdFirstPage As Long = 1
  Public Const RPT_CmdGoToPage As Long = 9
  Public Const RPT_CmdLastPage As Long = 2
  Public Const RPT_CmdNextPage As Long = 3
  Public Const RPT_CmdPrevPage As Long = 8
  Public Const RPT_CmdPrint As Long = 4
  Public Const RPT_CmdPrinterSetup As Long = 7
  Public Const RPT_CmdSizeActual As Long = 6
  Public Const RPT_CmdSizeFit As Long = 5


  ' Error code constants:
  Public Const RPT_ErrBind As Long = 3
  Public Const RPT_ErrCount As Long = 9
  Public Const RPT_ErrFilenameLength As Long = 4
  Public Const RPT_ErrFileOpen As Long = 5
  Public Const RPT_ErrInput As Long = 10
  Public Const RPT_ErrLoadDLL As Long = 1
  Public Const RPT_ErrMaxRpts As Long = 2
  Public Const RPT_ErrPrtOpen As Long = 8
  Public Const RPT_ErrRptOpen As Long = 7
  Public Const RPT_ErrRptWindow As Long = 6
  Public Const RPT_ErrType As Long = 11

  ' ReportInit constants
  Public Const RPT_NoToolbar As Long = 3333
  Public Const RPT_NoPrint As Long = 3334

  ' Report print param constants
  Public Const RPT_PrintAll As Long = 0
  Public Const RPT_PrintDraft As Long = 2
  Public Const RPT_PrintNoAbort As Long = 4
  Public Const RPT_PrintNoErrors As Long = 16
  Public Const RPT_PrintNoWarn As Long = 8
  Public Const RPT_PrintParamCopies As Long = 3
  Public Const RPT_PrintParamFirstPage As Long = 1
  Public Const RPT_PrintParamLastPage As Long = 2
  Public Const RPT_PrintParamOptions As Long = 0
  Public Const RPT_PrintRange As Long = 1

  ' New callback condition constants
  Public Const RPT_BeforeBreakHeader1 As Long = 6
  Public Const RPT_BeforeBreakHeader2 As Long = 7
  Public Const RPT_BeforeBreakHeader3 As Long = 8
  Public Const RPT_BeforeBreakHeader4 As Long = 9
  Public Const RPT_BeforeBreakHeader5 As Long = 10
  Public Const RPT_BeforeBreakHeader6 As Long = 11
  Public Const RPT_BeforeBreakHeader7 As Long = 12
  Public Const RPT_BeforeBreakHeader8 As Long = 13
  Public Const RPT_BeforeBreakFooter1 As Long = 14
  Public Const RPT_BeforeBreakFooter2 As Long = 15
  Public Const RPT_BeforeBreakFooter3 As Long = 16
  Public Const RPT_BeforeBreakFooter4 As Long = 17
  Public Const RPT_BeforeBreakFooter5 As Long = 18
  Public Const RPT_BeforeBreakFooter6 As Long = 19
  Public Const RPT_BeforeBreakFooter7 As Long = 20
  Public Const RPT_BeforeBreakFooter8 As Long = 21
  Public Const RPT_DoneBreakHeader1 As Long = 48
  Public Const RPT_DoneBreakHeader2 As Long = 49
  Public Const RPT_DoneBreakHeader3 As Long = 50
  Public Const RPT_DoneBreakHeader4 As Long = 51
  Public Const RPT_DoneBreakHeader5 As Long = 52
  Public Const RPT_DoneBreakHeader6 As Long = 53
  Public Const RPT_DoneBreakHeader7 As Long = 54
  Public Const RPT_DoneBreakHeader8 As Long = 55
  Public Const RPT_DoneBreakFooter1 As Long = 56
  Public Const RPT_DoneBreakFooter2 As Long = 57
  Public Const RPT_DoneBreakFooter3 As Long = 58
  Public Const RPT_DoneBreakFooter4 As Long = 59
  Public Const RPT_DoneBreakFooter5 As Long = 60
  Public Const RPT_DoneBreakFooter6 As Long = 61
  Public Const RPT_DoneBreakFooter7 As Long = 62
  Public Const RPT_DoneBreakFooter8 As Long = 63
  Public Const RPT_OutputBreakHeader1 As Long = 27
  Public Const RPT_OutputBreakHeader2 As Long = 28
  Public Const RPT_OutputBreakHeader3 As Long = 29
  Public Const RPT_OutputBreakHeader4 As Long = 30
  Public Const RPT_OutputBreakHeader5 As Long = 31
  Public Const RPT_OutputBreakHeader6 As Long = 32
  Public Const RPT_OutputBreakHeader7 As Long = 33
  Public Const RPT_OutputBreakHeader8 As Long = 34
  Public Const RPT_OutputBreakFooter1 As Long = 35
  Public Const RPT_OutputBreakFooter2 As Long = 36
  Public Const RPT_OutputBreakFooter3 As Long = 37
  Public Const RPT_OutputBreakFooter4 As Long = 38
  Public Const RPT_OutputBreakFooter5 As Long = 39
  Public Const RPT_OutputBreakFooter6 As Long = 40
  Public Const RPT_OutputBreakFooter7 As Long = 41
  Public Const RPT_OutputBreakFooter8 As Long = 42

  ' Printing Callback condition constants 
  Friend Const Ax_RPT_InitiateReport As Long = 1
  ''' <summary>
  ''' Internal callback codes are numbered on their own scale, separate from the public RPT_
  ''' constants. For example, Ax_RPT_BeforePageHeader is 4 while RPT_BeforePageHeader is 1, so the
  ''' two sets are not interchangeable by value.
  ''' </summary>
  Friend Const Ax_RPT_PrintStart As Long = 2
  Friend Const Ax_RPT_PrintStop As Long = 3
  Friend Const Ax_RPT_BeforePageHeader As Long = 4
  Friend Const Ax_RPT_BeforePageFooter As Long = 5
  Friend Const Ax_RPT_BeforeReportHeader As Long = 6
  Friend Const Ax_RPT_BeforeReportFooter As Long = 7
  Friend Const Ax_RPT_BeforeDetail As Long = 8
  Friend Const Ax_RPT_BeforeBreakHeader1 As Long = 9
  Friend Const Ax_RPT_BeforeBreakHeader2 As Long = 10
  Friend Const Ax_RPT_BeforeBreakHeader3 As Long = 11
  Friend Const Ax_RPT_BeforeBreakHeader4 As Long = 12
  Friend Const Ax_RPT_BeforeBreakHeader5 As Long = 13
  Friend Const Ax_RPT_BeforeBreakHeader6 As Long = 14
  Friend Const Ax_RPT_BeforeBreakHeader7 As Long = 15
  Friend Const Ax_RPT_BeforeBreakHeader8 As Long = 16
  Friend Const Ax_RPT_BeforeBreakFooter1 As Long = 17
  Friend Const Ax_RPT_BeforeBreakFooter2 As Long = 18
  Friend Const Ax_RPT_BeforeBreakFooter3 As Long = 19
  Friend Const Ax_RPT_BeforeBreakFooter4 As Long = 20
  Friend Const Ax_RPT_BeforeBreakFooter5 As Long = 21
  Friend Const Ax_RPT_BeforeBreakFooter6 As Long = 22
  Friend Const Ax_RPT_BeforeBreakFooter7 As Long = 23
  Friend Const Ax_RPT_BeforeBreakFooter8 As Long = 24
  Friend Const Ax_RPT_OutputPageHeader As Long = 25
  Friend Const Ax_RPT_OutputPageFooter As Long = 26
  Friend Const Ax_RPT_OutputReportHeader As Long = 27
  Friend Const Ax_RPT_OutputReportFooter As Long = 28
  Friend Const Ax_RPT_OutputDetail As Long = 29
  Friend Const Ax_RPT_OutputBreakHeader1 As Long = 30
  Friend Const Ax_RPT_OutputBreakHeader2 As Long = 31
  Friend Const Ax_RPT_OutputBreakHeader3 As Long = 32
  Friend Const Ax_RPT_OutputBreakHeader4 As Long = 33
  Friend Const Ax_RPT_OutputBreakHeader5 As Long = 34
  Friend Const Ax_RPT_OutputBreakHeader6 As Long = 35
  Friend Const Ax_RPT_OutputBreakHeader7 As Long = 36
  Friend Const Ax_RPT_OutputBreakHeader8 As Long = 37
  Friend Const Ax_RPT_OutputBreakFooter1 As Long = 38
  Friend Const Ax_RPT_OutputBreakFooter2 As Long = 39
  Friend Const Ax_RPT_OutputBreakFooter3 As Long = 40
  Friend Const Ax_RPT_OutputBreakFooter4 As Long = 41
  Friend Const Ax_RPT_OutputBreakFooter5 As Long = 42
  Friend Const Ax_RPT_OutputBreakFooter6 As Long = 43
  Friend Const Ax_RPT_OutputBreakFooter7 As Long = 44
  Friend Const Ax_RPT_OutputBreakFooter8 As Long = 45
  Friend Const Ax_RPT_DonePageHeader As Long = 46
  Friend Const Ax_RPT_DonePageFooter As Long = 47
  Friend Const Ax_RPT_DoneReportHeader As Long = 48
  Friend Const Ax_RPT_DoneReportFooter As Long = 49
  Friend Const Ax_RPT_DoneDetail As Long = 50
  Friend Const Ax_RPT_DoneBreakHeader1 As Long = 51
  Friend Const Ax_RPT_DoneBreakHeader2 As Long = 52
  Friend Const Ax_RPT_DoneBreakHeader3 As Long = 53
  Friend Const Ax_RPT_DoneBreakHeader4 As Long = 54
  Friend Const Ax_RPT_DoneBreakHeader5 As Long = 55
  Friend Const Ax_RPT_DoneBreakHeader6 As Long = 56
  Friend Const Ax_RPT_DoneBreakHeader7 As Long = 57
  Friend Const Ax_RPT_DoneBreakHeader8 As Long = 58
  Friend Const Ax_RPT_DoneBreakFooter1 As Long = 59
  Friend Const Ax_RPT_DoneBreakFooter2 As Long = 60
  Friend Const Ax_RPT_DoneBreakFooter3 As Long = 61
  Friend Const Ax_RPT_DoneBreakFooter4 As Long = 62
  Friend Const Ax_RPT_DoneBreakFooter5 As Long = 63
  Friend Const Ax_RPT_DoneBreakFooter6 As Long = 64
  Friend Const Ax_RPT_DoneBreakFooter7 As Long = 65
  Friend Const Ax_RPT_DoneBreakFooter8 As Long = 66
  Friend Const Ax_RPT_ExpressionEvent As Long = 67


  ' Report Expression Evaluation data type constants
  Public Const CGRE_DT_DateTime As Long = 1
  Public Const CGRE_DT_Number As Long = 3
  Public Const CGRE_DT_Object As Long = 5
  Public Const CGRE_DT_String As Long = 4

  ' Report Expression Evaluation band type constants
  Public Const CGRE_BT_Header As Long = 0
  Public Const CGRE_BT_Detail As Long = 1
  Public Const CGRE_BT_Footer As Long = 2

  ' Report Expression Evaluation group type constants
  Public Const CGRE_GT_Detail As Long = 0
  Public Const CGRE_GT_Break01 As Long = 1
  Public Const CGRE_GT_Break02 As Long = 2
  Public Const CGRE_GT_Break03 As Long = 3
  Public Const CGRE_GT_Break04 As Long = 4
  Public Const CGRE_GT_Break05 As Long = 5
  Public Const CGRE_GT_Break06 As Long = 6
  Public Const CGRE_GT_Break07 As Long = 7
  Public Const CGRE_GT_Break08 As Long = 8
  Public Const CGRE_GT_Report As Long = 9
  Public Const CGRE_GT_Page As Long = 10

  ' Report orientation constants
  Public Const CGRE_OR_Portrait As Long = 0
  Public Const CGRE_OR_Landscape As Long = 1

  ' Internal (ReportBuilder) constants for implementing the runtime functions
  Friend Const kSuccess As Long = 0
  Friend Const kNoReport As Long = 1
  Friend Const kReportNotOpen As Long = 2
  Friend Const kPrinterNotSupported As Long = 3
  Friend Const kNoPrinterDefined As Long = 4
  Friend Const kPrinterInactive As Long = 5
  Friend Const kPrinterCreateError As Long = 6
  Friend Const kInvalidFromTo As Long = 7
  Friend Const kErrorDuringPrinting As Long = 8
  Friend Const kUserCancel As Long = 9
  Friend Const kInvalidCopyCount As Long = 10
  Friend Const kLowMemory As Long = 11
  Friend Const kSpoolerOutOfDisk As Long = 12
  Friend Const kSpoolerError As Long = 13
  Friend Const kSpoolerAppAbort As Long = 14

  Friend Const ReportSaveAs_TXT As Long = 0
  Friend Const ReportSaveAs_RTF As Long = 1
  Friend Const ReportSaveAs_PDF As Long = 2

  ' Reporting field property constants
  ' FieldLay constants
  Public Const Adjust_Default As Long = -1
  Public Const Adjust_Left As Long = 0
  Public Const Adjust_Center As Long = 1
  Public Const Adjust_Right As Long = 2
  ' FieldLeft constants
  Public Const FieldLeftDefault As Long = -1
  ' FieldWidth constants
  Public Const FieldWidthDynamic As Long = -1
  Public Const FieldWidthMaximum As Long = -2
  ' FieldDropDown constants
  Public Const FieldDropDownDynamic As Long = -1
  ' DataType constants
  Public Const DataType_Undefined As Long = 0
  Public Const DataType_DateTime As Long = 1
  Public Const DataType_Number As Long = 3
  Public Const DataType_String As Long = 4
  Public Const DataType_Object As Long = 5
  ' TotalType constants
  Public Const TotalType_None As Long = 0
  Public Const TotalType_Average As Long = 1
  Public Const TotalType_Count As Long = 2
  Public Const TotalType_Maximum As Long = 3
  Public Const TotalType_Minimum As Long = 4
  Public Const TotalType_NullCount As Long = 5
  Public Const TotalType_Sum As Long = 6
  Public Const TotalType_Unique As Long = 7
  ' TotalReset constants
  Public Const TotalReset_FirstFetch As Long = 0
  ''' <summary>
  ''' PageBreak uses -1 so that the break levels 1 to 8 can keep the same numbers as CGRE_GT_Break01
  ''' to CGRE_GT_Break08; 0 resets only on the first fetch.
  ''' </summary>
  Public Const TotalReset_PageBreak As Long = -1
  Public Const TotalReset_Break01 As Long = 1
  Public Const TotalReset_Break02 As Long = 2
  Public Const TotalReset_Break03 As Long = 3
  Public Const TotalReset_Break04 As Long = 4
  Public Const TotalReset_Break05 As Long = 5
  Public Const TotalReset_Break06 As Long = 6
  Public Const TotalReset_Break07 As Long = 7
  Public Const TotalReset_Break08 As Long = 8
  ' End -------------------------------------------------


  ''' <summary>
  ''' Determines the default (built-in) reporting tool to be used.
  ''' If ReportingTool.Unspecified is set, the SalReport library will
  ''' attempt to automatically detect the correct tool, based on the
  ''' template report extension.
  ''' </summary>
  Public Shared Property ReportingTool() As ReportingToolName
    Get
      ' A change here only affects later ValidateReportFile calls. currentReportingTool keeps the
      ' engine detected by the last validation until the next one runs.
      Return m_reportingTool
    End Get
    Set(ByVal Value As ReportingToolName)
      m_reportingTool = Value
    End Set
  End Property


  Public Shared Property BindingMode() As SalSystem.EvalBindingMode
    Get
      Return m_bindingMode
    End Get
    Set(ByVal NewBindingMode As SalSystem.EvalBindingMode)
      m_bindingMode = NewBindingMode
    End Set
  End Property



  Public Shared Property PrinterName() As String
    Get
      Return m_printerName
    End Get
    Set(ByVal Value As String)
      m_printerName = Value
    End Set
  End Property

  Public Shared Property StripCrLf() As Boolean
    Get
      Return m_bStripCrLf
    End Get
    Set(ByVal Value As Boolean)
      m_bStripCrLf = Value
    End Set
  End Property

  ''' <summary>
  ''' Read-only view of the last template path handed to the non-Crystal initializer.
  ''' </summary>
  Friend Shared ReadOnly Property ReportPath() As String
    Get
      Return m_reportPath
    End Get
  End Property

  ''' <summary>
  ''' Opens a report over the rows of a grid, with visibleColumns listing which columns take part.
  ''' It returns the report window at once, before the report has run, or Nothing when the file is
  ''' not found or setup throws. On a missing file, lngFlags receives RPT_ErrFileOpen.
  ''' </summary>
  Public Shared Function TableView _
       (ByVal hWndTable As Windows.ISalWindow, _
        ByVal hWndDisplay As Windows.ISalWindow, _
        ByVal reportPath As String, _
        ByRef lngFlags As SalSystem.SalDecimal) As Windows.ISalWindow

    Dim ResultCode As Integer
    Dim visibleColumns As String
    Dim reportWindow As SalReportWindow = Nothing

    Try

      ' reportPath is passed ByRef and may be rewritten to the candidate file actually found, so
      ' the engine branches below load that file rather than the caller's text.
      If Not SalReport.ValidateReportFile(reportPath, lngFlags) Then
        TableView = Nothing
        Exit Function
      End If

      ReportViewerTemplate = hWndDisplay
      ' CType throws when hWndTable is not a grid; the Catch then logs the error and returns
      ' Nothing.
      visibleColumns = SalReport.GetVisibleColumnsFromGrid(CType(hWndTable, Windows.ISalGrid))
      ' Like the other entry points, TableView chooses the engine from the file
      ' ValidateReportFile found.
      Select Case currentReportingTool
        Case ReportingToolName.CrystalReports
          reportWindow = SalReport.InitializeCrystalReportWindow _
                     (reportPath, SalReportWindow.ReportTypeEnum.GridReport, _
                      hWndTable, "", visibleColumns, m_bStripCrLf, False)

        ' Only TableView lists Unspecified here, so a file of unrecognised type still reaches the
        ' generic window in this entry point.
        Case ReportingToolName.MicrosoftRDL, ReportingToolName.ReportBuilder, ReportingToolName.Unspecified
          m_reportPath = reportPath
          ' The last argument makes the new window owned by the active form whenever a display
          ' window was supplied.
          reportWindow = SalReport.InitializeReportWindow(SalReportWindow.ReportTypeEnum.GridReport, hWndTable, "", visibleColumns, m_bStripCrLf, False, ResultCode, hWndDisplay IsNot Nothing)

      End Select

      reportWindow.ReportAction = SalReportWindow.ReportAct.TableView
      ' ErrorNumber is read before the queued execution runs, so it reflects window setup only;
      ' errors raised while the report executes cannot appear in lngFlags.
      lngFlags.Value = reportWindow.ErrorNumber

      ' BeginInvoke queues the execution on the window's dispatcher and returns immediately. The
      ' caller therefore gets the window back before any output exists.
      reportWindow.Dispatcher.BeginInvoke(reportWindow.ExecuteReportDelegate)

      Return reportWindow

    Catch ex As Exception
      SalTrace.WriteLine("SalReport", "TableView", ex.Message, TraceLevel.Warning)
      Return Nothing
    End Try

  End Function

  ''' <summary>
  ''' Hands print preview to the grid itself, without any report template. A window that is not an
  ''' ISalGrid is skipped.
  ''' </summary>
  Public Shared Function GridView(ByVal hWndTable As Windows.ISalWindow) As Boolean

    Dim grid As Windows.ISalGrid = TryCast(hWndTable, Windows.ISalGrid)

    If grid Is Nothing Then
      Return False
    End If

    grid.PrintPreview()

    ' False is returned in both branches, so the result does not tell the caller whether a preview
    ' was shown.
    Return False

  End Function

  ''' <summary>
  ''' Prints a grid through a report template, using print parameters supplied as a SalBaseArray. As
  ''' in TableView, visible columns are passed along and execution is queued rather than awaited.
  ''' </summary>
  Public Shared Function TablePrint _
       (ByVal hWnd As Windows.ISalWindow, _
        ByVal reportPath As String, _
        ByVal printParams As SalSystem.SalBaseArray, _
        ByRef printError As SalSystem.SalDecimal) As Windows.ISalWindow

    Dim reportWindow As SalReportWindow = Nothing
    Dim ResultCode As Integer = 0
    Dim visibleColumns As String
    Dim myGrid As Windows.ISalGrid

    ' The cast sits outside the Try, so a window that is not a grid raises an exception to the
    ' caller instead of returning Nothing with a trace entry.
    myGrid = CType(hWnd, Windows.ISalGrid)

    Try

      If Not SalReport.ValidateReportFile(reportPath, printError) Then
        TablePrint = Nothing
        Exit Function
      End If

      visibleColumns = SalReport.GetVisibleColumnsFromGrid(myGrid)
      Select Case currentReportingTool
        Case ReportingToolName.CrystalReports
          reportWindow = SalReport.InitializeCrystalReportWindow _
                     (reportPath, SalReportWindow.ReportTypeEnum.GridReport, _
                      myGrid, "", visibleColumns, m_bStripCrLf, True)

        Case ReportingToolName.MicrosoftRDL, ReportingToolName.ReportBuilder
          m_reportPath = reportPath
          reportWindow = SalReport.InitializeReportWindow(SalReportWindow.ReportTypeEnum.GridReport, _
                                                          myGrid, "", visibleColumns, _
                                                          m_bStripCrLf, False, ResultCode, False)
      End Select
      reportWindow.ReportAction = SalReportWindow.ReportAct.TablePrint
      printError.Value = reportWindow.ErrorNumber
      ' The array must really be a SalNumericArray(Of SalDecimal); any other element type makes
      ' CType throw, which the Catch turns into a Nothing result.
      reportWindow.PrintParams = CType(printParams, SalSystem.SalNumericArray(Of SalSystem.SalDecimal))
      reportWindow.Dispatcher.BeginInvoke(reportWindow.ExecuteReportDelegate)

      Return reportWindow
    Catch ex As Exception
      SalTrace.WriteLine("SalReport", "TablePrint", ex.Message, TraceLevel.Warning)
      ' If the window was never created, the error comes from ResultCode, which only
      ' InitializeReportWindow fills; on the Crystal path it stays 0.
      If reportWindow Is Nothing Then
        printError.Value = ResultCode
      Else
        printError.Value = reportWindow.ErrorNumber
      End If
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Same flow as the SalBaseArray overload, but a Long array is stored in PrintParams1 rather than
  ''' PrintParams, so the window receives the parameters through a different property.
  ''' </summary>
  Public Shared Function TablePrint _
       (ByVal hWnd As Windows.ISalWindow, _
        ByVal reportPath As String, _
        ByVal printParams As SalSystem.SalNumericArray(Of Long), _
        ByRef printError As SalSystem.SalDecimal) As Windows.ISalWindow

    Dim reportWindow As SalReportWindow = Nothing
    Dim ResultCode As Integer = 0
    Dim visibleColumns As String
    Dim myGrid As Windows.ISalGrid

    myGrid = CType(hWnd, Windows.ISalGrid)

    Try

      If Not SalReport.ValidateReportFile(reportPath, printError) Then
        TablePrint = Nothing
        Exit Function
      End If

      visibleColumns = SalReport.GetVisibleColumnsFromGrid(myGrid)

      Select Case currentReportingTool
        Case ReportingToolName.CrystalReports
          reportWindow = SalReport.InitializeCrystalReportWindow _
                     (reportPath, SalReportWindow.ReportTypeEnum.GridReport, _
                      myGrid, "", visibleColumns, m_bStripCrLf, True)

        Case ReportingToolName.MicrosoftRDL, ReportingToolName.ReportBuilder
          m_reportPath = reportPath
          reportWindow = SalReport.InitializeReportWindow(SalReportWindow.ReportTypeEnum.GridReport, _
                                                          myGrid, "", visibleColumns, _
                                                          m_bStripCrLf, False, ResultCode, False)

      End Select
      reportWindow.ReportAction = SalReportWindow.ReportAct.TablePrint

      printError.Value = reportWindow.ErrorNumber
      ' Stored after printError is set and before execution is queued, so the parameters are in
      ' place when ExecuteReportDelegate runs.
      reportWindow.PrintParams1 = printParams

      reportWindow.Dispatcher.BeginInvoke(reportWindow.ExecuteReportDelegate)

      Return reportWindow

    Catch ex As Exception
      SalTrace.WriteLine("SalReport", "TablePrint", ex.Message, TraceLevel.Warning)
      If reportWindow Is Nothing Then
        printError.Value = ResultCode
      Else
        printError.Value = reportWindow.ErrorNumber
      End If
      Return Nothing
    End Try

  End Function

  ''' <summary>
  ''' Runs a standard report for a form, binding inputBinds and inputVars, and shows it in a preview
  ''' window. lngFlags is both input and output: its incoming value becomes the preview option, and
  ''' it is then overwritten with the window's error number.
  ''' </summary>
  Public Shared Function Preview _
       (ByVal hWndFrm As Windows.ISalWindow, _
        ByVal hWndRptTemplate As Windows.ISalWindow, _
        ByVal reportPath As String, _
        ByVal inputBinds As String, _
        ByVal inputVars As String, _
        ByRef lngFlags As SalSystem.SalDecimal) As Windows.ISalWindow

    Dim ResultCode As Integer
    Dim reportWindow As SalReportWindow

    Try
      ResultCode = 0
      If Not SalReport.ValidateReportFile(reportPath, lngFlags) Then
        Return Nothing
      End If

      ' Recorded before the window is built, so the shared template is already set when the window
      ' is created.
      ReportViewerTemplate = hWndRptTemplate
      reportWindow = Nothing

      Select Case currentReportingTool
        Case ReportingToolName.CrystalReports
          reportWindow = SalReport.InitializeCrystalReportWindow _
                     (reportPath, SalReportWindow.ReportTypeEnum.StandardReport, _
                      hWndFrm, inputBinds, inputVars, m_bStripCrLf, True)

        Case ReportingToolName.MicrosoftRDL, ReportingToolName.ReportBuilder
          m_reportPath = reportPath
          reportWindow = SalReport.InitializeReportWindow(SalReportWindow.ReportTypeEnum.StandardReport, _
                                                        hWndFrm, inputBinds, inputVars, m_bStripCrLf, _
                                                              False, ResultCode, hWndRptTemplate IsNot Nothing)

      End Select

      reportWindow.ReportAction = SalReportWindow.ReportAct.Preview
      ' Must be read before the next line replaces lngFlags.Value; swapping the two lines would
      ' pass the error number as the preview option.
      reportWindow.PreviewOption = CLng(lngFlags.Value)
      lngFlags.Value = reportWindow.ErrorNumber

      reportWindow.Dispatcher.BeginInvoke(reportWindow.ExecuteReportDelegate)

      Return reportWindow

    Catch ex As Exception
      SalTrace.WriteLine("SalReport", "Preview", ex.Message, TraceLevel.Warning)
      Return Nothing
    End Try

  End Function

  ''' <summary>
  ''' Ends a report window by calling DestroyWindow on it. A null handle returns False.
  ''' </summary>
  Public Shared Function Close(ByVal hWndRep As Windows.ISalWindow) As Boolean
    ' *********************************************************
    ' * Close a report window
    ' * This is theactual ReportBuilder window close routine,
    ' *  and not the Windows close.
    ' *********************************************************

    Dim rptWin As SalReportWindow

    ' CType throws for a window of any other type, so only Nothing reaches the False branch.
    rptWin = CType(hWndRep, SalReportWindow)
    If rptWin Is Nothing Then
      Return False
    Else
      Return rptWin.DestroyWindow
    End If

  End Function

  ''' <summary>
  ''' Prints a standard report for a form, with copies, options and a page range taken from SalLong
  ''' arguments. Like the other entry points, it returns the window before printing takes place.
  ''' </summary>
  Public Shared Function Print _
       (ByVal hWndFrm As Windows.ISalWindow, _
        ByVal reportPath As String, _
        ByVal inputBinds As String, _
        ByVal inputVars As String, _
        ByVal lngCopies As SalSystem.SalLong, _
        ByVal lngOptions As SalSystem.SalLong, _
        ByVal lngFirstPage As SalSystem.SalLong, _
        ByVal lngLastPage As SalSystem.SalLong, _
        ByRef lngErr As SalSystem.SalDecimal) As Windows.ISalWindow
    Dim reportWin As SalReportWindow = Nothing
    Dim ResultCode As Integer = 0

    Try
      If Not SalReport.ValidateReportFile(reportPath, lngErr) Then
        Return Nothing
      End If

      Select Case currentReportingTool
        Case ReportingToolName.CrystalReports
          reportWin = SalReport.InitializeCrystalReportWindow _
                        (reportPath, SalReportWindow.ReportTypeEnum.StandardReport, _
                         hWndFrm, inputBinds, inputVars, m_bStripCrLf, True)

        Case ReportingToolName.MicrosoftRDL, ReportingToolName.ReportBuilder
          m_reportPath = reportPath
          reportWin = SalReport.InitializeReportWindow(SalReportWindow.ReportTypeEnum.StandardReport, hWndFrm, inputBinds, inputVars, m_bStripCrLf, False, ResultCode, False)

      End Select
      reportWin.ReportAction = SalReportWindow.ReportAct.Print
      lngErr.Value = reportWin.ErrorNumber
      reportWin.PrintOptions = lngOptions
      reportWin.PrintCopies = lngCopies

      ' A copy count below one is raised to one, so 0 or -3 both print a single copy.
      If reportWin.PrintCopies < 1 Then
        reportWin.PrintCopies = 1
      End If

      ' The page range is passed through unchecked; any first/last validation happens inside the
      ' window.
      reportWin.FirstPage = lngFirstPage
      reportWin.LastPage = lngLastPage

      reportWin.Dispatcher.BeginInvoke(reportWin.ExecuteReportDelegate)

      Return reportWin

    Catch ex As Exception
      SalTrace.WriteLine("SalReport", "BeginPrint", ex.Message, TraceLevel.Warning)
      If reportWin Is Nothing Then
        lngErr.Value = ResultCode
      Else
        lngErr.Value = reportWin.ErrorNumber
      End If
      Return Nothing
    End Try
  End Function


  ''' <summary>
  ''' Builds a new report template from a grid's visible columns. A .QRP target is created through
  ''' the ReportBuilder window and waited for. Any other target is produced by filling the Crystal
  ''' template TblCreateTemplate.rpt and saving it.
  ''' </summary>
  Public Shared Function TableCreate _
       (ByVal reportPath As String, _
        ByVal hWndTable As Windows.ISalWindow, _
        ByRef lngFlags As SalSystem.SalDecimal) As Boolean
    ' *********************************************************
    ' ** Generate a new report template based on a table
    ' *********************************************************

    Dim visibleColumns As String
    Dim reportWindow As SalReportWindow
    Dim ResultCode As Integer
    Dim templateReportPath As String

    ' Relative paths are resolved against the current directory before the extension test, so the
    ' saved file's location does not depend on later directory changes.
    If Not Path.IsPathRooted(reportPath) Then
      reportPath = Path.GetFullPath(reportPath)
    End If

    
    ' The extension test is case-insensitive, so "x.qrp" and "X.QRP" both take this branch, and no
    ' file existence check is made for it.
    If reportPath.ToUpper.EndsWith(".QRP") Then
      ' Use ReportBuilder's TableCreate
      reportWindow = Nothing
      ResultCode = 0
      visibleColumns = SalReport.GetVisibleColumnsFromGrid(CType(hWndTable, Windows.ISalGrid))

      SalReport.currentReportingTool = ReportingToolName.ReportBuilder
      m_reportPath = reportPath
      reportWindow = SalReport.InitializeReportWindow(SalReportWindow.ReportTypeEnum.GridReport, _
                                                      hWndTable, "", visibleColumns, m_bStripCrLf, False, ResultCode, False)
      ' Invoke, unlike the BeginInvoke used elsewhere, waits for TableCreateDelegate to finish, so
      ' True is returned only after the create step has run; its own outcome is not inspected.
      reportWindow.Dispatcher.Invoke(reportWindow.TableCreateDelegate)

      Return True
    End If

    ' A fixed relative name resolved by ValidateReportFile, so the template must lie in the
    ' current directory or in a location reached by its \bin\ search.
    templateReportPath = "TblCreateTemplate.rpt"

    If Not SalReport.ValidateReportFile(templateReportPath, lngFlags) Then
      Return False
    End If

    ' A template found as .RDLC, for example when ReportingTool is MicrosoftRDL, is rejected here;
    ' only a Crystal template can be filled.
    If SalReport.currentReportingTool <> ReportingToolName.CrystalReports Then
      SalTrace.WriteLine("SalReport", "TableCreate", "Method not yet implemented for current reporting tool.", TraceLevel.Warning)
      Return False
    End If

    Return TableCreate_CrystalReports(templateReportPath, reportPath, hWndTable, lngFlags)

  End Function

  ''' <summary>
  ''' Fills the template's numbered label and field objects with the grid's visible columns, placing
  ''' them side by side in twips. It sets the NumberofFields parameter, copies the grid title, and
  ''' saves the result as an .RPT file. Any failure is logged and returns False; the document is
  ''' always closed in Finally.
  ''' </summary>
  Private Shared Function TableCreate_CrystalReports _
       (ByVal templateReportPath As String, _
        ByVal reportPath As String, _
        ByVal hWnd As Windows.ISalWindow, _
        ByRef lngFlags As SalSystem.SalDecimal) As Boolean

    Dim myGrid As Windows.ISalGrid
    Dim leftSide As Boolean = True
    Dim rptTable As ReportDocument = Nothing
    Dim labelNumber As Integer
    Dim aColumn As Windows.SalColumn
    Dim labelName As String = String.Empty
    Dim colWidth As Double
    Dim colOffset As Double
    Dim labelObject As TextObject
    Dim controlObject As FieldObject
    Dim columnPosition As Integer
    Dim columnNumber As Integer
    Dim columnWidth As SalDecimal

    myGrid = CType(hWnd, Windows.ISalGrid)

    Try
      rptTable = New ReportDocument
      rptTable.Load(templateReportPath)
      leftSide = True
      columnNumber = 1
      labelNumber = 1
      colOffset = 0
      ' Columns are walked by index until GetColumnWindow returns Nothing. Hidden columns advance
      ' columnNumber but not labelNumber, so the placed columns stay contiguous in the template.
      Do While (leftSide = True)
        aColumn = myGrid.GetColumnWindow(columnNumber, 0)
        If Not (aColumn Is Nothing) Then
          If aColumn.Visible Then
            myGrid.GetColumnTitle(aColumn, labelName, 15)
            ' Template objects are looked up by name: label Text1, Text2, and so on, and field
            ' Column11, Column21, and so on ("Column" & labelNumber & "1"). A grid with more
            ' visible columns than the template provides makes Item fail, which the Catch reports
            ' as False.
            labelObject = CType(rptTable.ReportDefinition.ReportObjects.Item("Text" & labelNumber), TextObject)
            controlObject = CType(rptTable.ReportDefinition.ReportObjects.Item("Column" & labelNumber & "1"), FieldObject)
            labelObject.Text = labelName
            myGrid.QueryColumnWidth(aColumn, columnWidth)
            ' Width 2 gives 2 × 0.58333 × 1440 = 1679.9904 twips, stored as 1680.
            colWidth = CDbl(columnWidth.Value)
            colWidth *= COLUMN_WIDTH_RATIO
            colWidth *= TWIPS_PER_INCH
            labelObject.Left = CInt(colOffset)
            labelObject.Width = CInt(colWidth)
            controlObject.Left = CInt(colOffset)
            controlObject.Width = CInt(colWidth)
            ' The running offset keeps its fractional part and is rounded only when assigned.
            ' After a width-2 column the next column starts at 1679.9904 + 360, stored as 2040.
            colOffset += colWidth + (COLUMN_SPACING * TWIPS_PER_INCH)
            labelNumber = labelNumber + 1
          End If
          columnNumber = columnNumber + 1
        Else
          ' The loop can only end through this branch, so columnPosition is always set. With three
          ' visible columns, labelNumber is 4 here and NumberofFields becomes 3.
          columnPosition = labelNumber
          leftSide = False
        End If
      Loop

      ' Set report parameter
      rptTable.SetParameterValue("NumberofFields", (columnPosition - 1))

      ' Set report name (header)
      ' Determine if Table has a title
      If Trim(myGrid.GetControlLabelText(labelName, MAX_TITLE_LENGTH).ToString) <> "" Then
        ' A non-blank grid label replaces the text of the template's Text26 object; a blank label
        ' leaves the template's own header text.
        labelObject = CType(rptTable.ReportDefinition.ReportObjects.Item("Text26"), TextObject)
        labelObject.Text = labelName
      End If

      ' A bare file name is first looked up through GetReportPath. The last four characters are
      ' then replaced by ".RPT", which turns a three-letter extension such as ".abc" into ".RPT".
      If Not reportPath.Contains("\") Then
        reportPath = GetReportPath(reportPath)
      End If

      ' Set report file extension to RPT
      reportPath = Left(reportPath, (reportPath.Length - 4)) & ".RPT"

      ' Save
      rptTable.SaveAs(reportPath)
      Return (True)
    Catch ex As Exception
      SalTrace.WriteLine("SalReport", "TableCreate", ex.Message, TraceLevel.Warning)
      Return (False)
    Finally
      ' Runs on success and failure alike, releasing the loaded template even when SaveAs throws.
      If rptTable IsNot Nothing Then
        rptTable.Close()
        rptTable.Dispose()
      End If
    End Try

  End Function

  ''' <summary>
  ''' Resolves a bare report file name to a full path. The name is used as is if it exists relative
  ''' to the current directory. If the current directory is named td$tmp, the parent directory is
  ''' tried next. Otherwise the input comes back unchanged.
  ''' </summary>
  Private Shared Function GetReportPath(ByVal reportFile As String) As String
    Dim rptPath As New FileInfo(reportFile)

    If rptPath.Exists() Then
      Return rptPath.FullName()

    ElseIf rptPath.Directory.Name() = "td$tmp" Then
      rptPath = New FileInfo(Path.Combine(rptPath.Directory.Parent.FullName, reportFile))

      If rptPath.Exists() Then
        Return rptPath.FullName()
      End If
    End If

    ' Unchanged input signals that neither location held the file; callers then save or load using
    ' that name as given.
    Return reportFile
  End Function

  ''' <summary>
  ''' Renders a standard report to outputFile in the format chosen by rbPrintFormat. It adds font,
  ''' embed, image and suppress options, which are stored on the window for execution. Numeric
  ''' SalDecimal arguments are converted with ToSalLong before they are stored.
  ''' </summary>
  Public Shared Function PrintToFileEx _
       (ByVal hWndFrm As Windows.ISalWindow, _
        ByVal reportPath As String, _
        ByVal outputFile As String, _
        ByVal inputBinds As String, _
        ByVal inputVars As String, _
        ByVal lngCopies As SalSystem.SalDecimal, _
        ByVal lngOptions As SalSystem.SalDecimal, _
        ByVal lngFirstPage As SalSystem.SalDecimal, _
        ByVal lngLastPage As SalSystem.SalDecimal, _
        ByVal rbPrintFormat As Long, _
        ByRef lngErr As SalSystem.SalDecimal, _
        ByVal lFontOpt As Long, _
        ByVal lEmbed As Long, _
        ByVal lImageOpt As Long, _
        ByVal lSuppress As Long _
       ) As Windows.ISalWindow
    Dim reportWin As SalReportWindow = Nothing
    Dim ResultCode As Integer = 0

    Try

      If Not SalReport.ValidateReportFile(reportPath, lngErr) Then
        PrintToFileEx = Nothing
        Exit Function
      End If

      Select Case currentReportingTool
        Case ReportingToolName.CrystalReports
          reportWin = SalReport.InitializeCrystalReportWindow _
                        (reportPath, SalReportWindow.ReportTypeEnum.StandardReport, _
                         hWndFrm, inputBinds, inputVars, m_bStripCrLf, True)

        Case ReportingToolName.MicrosoftRDL, ReportingToolName.ReportBuilder
          m_reportPath = reportPath
          reportWin = SalReport.InitializeReportWindow(SalReportWindow.ReportTypeEnum.StandardReport, hWndFrm, inputBinds, inputVars, m_bStripCrLf, False, ResultCode, False)

      End Select

      reportWin.ReportAction = SalReportWindow.ReportAct.PrintToFile
      lngErr.Value = reportWin.ErrorNumber
      ' Enum.ToObject converts any Long without checking it against the defined RBPrintFormat
      ' members, so an undefined number is stored as is.
      reportWin.ReportBuildPrintFormat = CType(System.Enum.ToObject(GetType(RBPrintFormat), rbPrintFormat), RBPrintFormat)
      reportWin.PrintOptions = lngOptions.ToSalLong
      reportWin.FirstPage = lngFirstPage.ToSalLong
      reportWin.LastPage = lngLastPage.ToSalLong
      ' Unlike Print, the copy count is not raised to a minimum of one here.
      reportWin.PrintCopies = lngCopies.ToSalLong

      reportWin.FontOption = lFontOpt
      reportWin.Embed = lEmbed
      reportWin.ImageOption = lImageOpt
      reportWin.Suppress = lSuppress
      ' Relative output names are made absolute against the current directory now, so a directory
      ' change before the queued execution does not move the output.
      reportWin.OutputFile = New System.IO.FileInfo(outputFile).FullName
      reportWin.Dispatcher.BeginInvoke(reportWin.ExecuteReportDelegate)

      Return reportWin

    Catch ex As Exception
      SalTrace.WriteLine("SalReport", "PrintToFileEx", ex.Message, TraceLevel.Warning)
      If reportWin Is Nothing Then
        lngErr.Value = ResultCode
      Else
        lngErr.Value = reportWin.ErrorNumber
      End If
      Return Nothing
    End Try
  End Function

  Public Shared Function PrintToFile _
       (ByVal hWndFrm As Windows.ISalWindow, _
        ByVal reportPath As String, _
        ByVal outputFile As String, _
        ByVal inputBinds As String, _
        ByVal inputVars As String, _
        ByVal lngCopies As SalSystem.SalDecimal, _
        ByVal lngOptions As SalSystem.SalDecimal, _
        ByVal lngFirstPage As SalSystem.SalDecimal, _
        ByVal lngLastPage As SalSystem.SalDecimal, _
        ByVal rbPrintFormat As Long, _
        ByRef lngErr As SalSystem.SalDecimal _
       ) As Windows.ISalWindow

    ' Fixed values for the four extended options: font option 0, embed 1, image option 0, suppress
    ' 1.
    Return PrintToFileEx(hWndFrm, reportPath, outputFile, inputBinds, inputVars, _
                          lngCopies, lngOptions, lngFirstPage, lngLastPage, rbPrintFormat, lngErr, 0, 1, 0, 1)

  End Function

  ''' <summary>
  ''' Reports a file description only for ReportBuilder files; a missing file or a file detected as
  ''' any other engine returns False without touching fileDesc.
  ''' </summary>
  Public Shared Function GetFileInfo(ByVal reportName As String, ByRef fileDesc As String) As Boolean
    Dim lngFlags As SalSystem.SalDecimal

    If Not SalReport.ValidateReportFile(reportName, lngFlags) Then
      Return False
    End If

    ' currentReportingTool was just set by the validation above, so this test reflects the
    ' extension of the file actually found.
    If SalReport.currentReportingTool = ReportingToolName.ReportBuilder Then
      Return SalReportWindow.GetFileInfo(reportName, fileDesc)
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Loads a Crystal document and attaches it, with the driving window, bind and input variables
  ''' and the CR/LF setting, to a new report window. The window is shown and then hidden when bShow
  ''' is False. Errors are traced and rethrown to the calling entry point.
  ''' </summary>
  Private Shared Function InitializeCrystalReportWindow _
       (ByVal reportPath As String, _
        ByVal reportType As SalReportWindow.ReportTypeEnum, _
        ByVal drivingWindow As Windows.ISalWindow, _
        ByVal newBindVars As String, _
        ByVal newInputVars As String, _
        ByVal stripCrLf As Boolean, _
        ByVal bShow As Boolean) As SalReportWindow

    ' Load runs outside the Try, so a load failure reaches the caller without the trace entry
    ' written below.
    Dim reportDoc As New ReportDocument
    reportDoc.Load(reportPath)

    Dim reportWindow As SalReportWindow

    Try
      reportWindow = New SalReportWindow

      reportWindow.ReportType = reportType
      reportWindow.ReportDocument = reportDoc
      reportWindow.DrivingWindow = drivingWindow
      reportWindow.SetBindVars(newBindVars)
      reportWindow.SetInputVars(newInputVars)
      reportWindow.StripCrLf = stripCrLf

      ' The window is always shown first, even when it is to be hidden, so its setup runs before
      ' Visible is cleared.
      reportWindow.Show(Nothing)

      ' Hide non-Viewer forms
      If Not bShow Then
        reportWindow.Visible = False
      End If

    Catch ex As Exception
      SalTrace.WriteLine("SalReport", "InitializeCrystalReportWindow", ex.Message, TraceLevel.Error)
      ' Rethrowing lets the entry point's own Catch set its error output and return Nothing.
      Throw ex
    End Try

    Return reportWindow
  End Function

  ''' <summary>
  ''' Creates a report window for the non-Crystal engines, which read the template path from
  ''' ReportPath rather than from an argument. The result parameter carries the window's error
  ''' number back to callers, including when an exception is rethrown. Every call in this class
  ''' passes False for bShow, so these windows end up hidden.
  ''' </summary>
  Private Shared Function InitializeReportWindow _
       (ByVal reportType As SalReportWindow.ReportTypeEnum, _
        ByVal drivingWindow As Windows.ISalWindow, _
        ByVal newBindVars As String, _
        ByVal newInputVars As String, _
          ByVal stripCrLf As Boolean, _
          ByVal bShow As Boolean, _
          ByRef result As Integer, _
          ByVal owned As Boolean _
         ) As SalReportWindow
    Dim reportWindow As SalReportWindow = Nothing

    Try
      reportWindow = New SalReportWindow

      reportWindow.ReportType = reportType
      reportWindow.DrivingWindow = drivingWindow
      reportWindow.SetBindVars(newBindVars)
      reportWindow.SetInputVars(newInputVars)
      reportWindow.StripCrLf = stripCrLf
      ' Ownership ties the report window to whatever form is active at call time; callers pass
      ' True only when they were given a display or template window.
      If owned Then
        reportWindow.Owner = Wpf.Emulation.Form.ActiveForm
      End If
      reportWindow.Show(Nothing)

      ' Hide non-Viewer forms
      reportWindow.Visible = bShow

      ' Read after Show, so errors raised while the window was shown are included.
      result = reportWindow.ErrorNumber

    Catch ex As Exception
      SalTrace.WriteLine("SalReport", "InitializeReportWindow", ex.Message, TraceLevel.Error)

      ' A failure inside the SalReportWindow constructor leaves reportWindow Nothing and reports
      ' 0, the same as no error.
      If reportWindow Is Nothing Then
        result = 0
      Else
        result = reportWindow.ErrorNumber
      End If

      Throw ex
    End Try

    Return reportWindow

  End Function

  ''' <summary>
  ''' Finds the report file to use and detects its engine from the extension. reportFile is ByRef
  ''' and returns either the full path or the candidate that exists. On failure, lngErr is set to
  ''' RPT_ErrFileOpen and False is returned.
  ''' </summary>
  Private Shared Function ValidateReportFile _
       (ByRef reportFile As String, _
        ByRef lngErr As SalSystem.SalDecimal) As Boolean

    Dim fileExists As Boolean
    Dim possibleReportFile As List(Of String) = New List(Of String)
    Dim strippedReportFile As String
    Dim rptFileNoExtension As String

    strippedReportFile = reportFile
    ' GetFullPath resolves a relative name against the current directory.
    If Not Path.IsPathRooted(reportFile) Then
      reportFile = Path.GetFullPath(reportFile)
    End If

    ' Only the bare name is kept for the .RPT and .RDLC candidates, so File.Exists checks them
    ' against the current directory, not the folder of the requested path.
    rptFileNoExtension = Path.GetFileNameWithoutExtension(reportFile)

    ' Candidates are tried in list order and the first existing one wins. Under Unspecified, a
    ' request for C:\r\sales.qrp tries sales.RPT, then sales.RDLC, then C:\r\sales.qrp.
    Select Case SalReport.ReportingTool
      Case ReportingToolName.CrystalReports
        possibleReportFile.Add(rptFileNoExtension & ".RPT")

      Case ReportingToolName.MicrosoftRDL
        possibleReportFile.Add(rptFileNoExtension & ".RDLC")

      Case ReportingToolName.ReportBuilder
        possibleReportFile.Add(reportFile)

      Case ReportingToolName.Unspecified
        possibleReportFile.Add(rptFileNoExtension & ".RPT")
        possibleReportFile.Add(rptFileNoExtension & ".RDLC")
        possibleReportFile.Add(reportFile)

    End Select

    ' Extended file path search logic for Visual Studio solutions.
    If reportFile.Contains("\bin\") Then
      Dim projectReportFile As String
      ' "\bin\Debug\" is removed first, then any remaining "\bin\". Example: C:\p\bin\Debug\x.rpt
      ' becomes C:\p\x.rpt, while C:\p\bin\Release\x.rpt becomes C:\p\Release\x.rpt. These
      ' candidates come after the ones above, so they are used only when those are missing.
      projectReportFile = reportFile.Replace("\bin\Debug\", "\")
      projectReportFile = projectReportFile.Replace("\bin\", "\")

      Select Case SalReport.ReportingTool
        Case ReportingToolName.CrystalReports
          ' Dropping four characters replaces a three-letter extension with its dot, for example
          ' "x.qrp" becoming "x.RPT".
          possibleReportFile.Add(Left(projectReportFile, (projectReportFile.Length - 4)) & ".RPT")
        Case ReportingToolName.MicrosoftRDL
          possibleReportFile.Add(Left(projectReportFile, (projectReportFile.Length - 4)) & ".RDLC")
        Case ReportingToolName.ReportBuilder
          possibleReportFile.Add(projectReportFile)
        Case ReportingToolName.Unspecified
          possibleReportFile.Add(Left(projectReportFile, (projectReportFile.Length - 4)) & ".RPT")
          possibleReportFile.Add(Left(projectReportFile, (projectReportFile.Length - 4)) & ".RDLC")
          possibleReportFile.Add(projectReportFile)
      End Select
    End If

    ' The loop stops at the first existing file, so the extension test below sees only that file.
    For Each candidateFile As String In possibleReportFile
      If File.Exists(candidateFile) Then
        fileExists = True
        reportFile = candidateFile
        ' All extension tests compare the upper-cased file name. A found file that matches none
        ' of these leaves currentReportingTool at its previous value.
        If candidateFile.ToUpper.EndsWith(".RPT") Then
          SalReport.currentReportingTool = SalReport.ReportingToolName.CrystalReports
        ElseIf candidateFile.ToUpper.EndsWith(".RDLC") Then
          SalReport.currentReportingTool = SalReport.ReportingToolName.MicrosoftRDL
        ElseIf candidateFile.ToUpper.EndsWith(".QRP") OrElse candidateFile.ToUpper.EndsWith(".CQT") Then
          SalReport.currentReportingTool = SalReport.ReportingToolName.ReportBuilder
        End If
        Exit For
      End If
    Next

    If Not fileExists Then
      ' lngErr is written only on failure; on success it keeps whatever value the caller
      ' passed in.
      lngErr.Value = RPT_ErrFileOpen
      Return False
    Else
      Return True
    End If

  End Function

  ''' <summary>
  ''' Builds a comma-separated list of the ColumnIndex values of the grid's visible columns, in
  ''' child order. A grid with no columns, or with none visible, yields an empty string.
  ''' </summary>
  Private Shared Function GetVisibleColumnsFromGrid _
       (ByVal targetGrid As Windows.ISalGrid) As String
    Dim result As String = String.Empty
    Dim column As Windows.SalColumn

    ' Columns are reached as child windows of type TYPE_TableColumn, so the order follows the
    ' grid's child order.
    column = CType(targetGrid.GetFirstChild(SalWindows.TYPE_TableColumn), SalColumn)

    If column Is Nothing Then
      GetVisibleColumnsFromGrid = String.Empty
      Exit Function
    End If

    Do Until column Is Nothing
      If column.Visible Then
        ' Each visible index is prefixed with a comma. Visible columns 1 and 3 build ",1,3".
        result &= "," & column.ColumnIndex.ToString
      End If
      column = CType(column.GetNextChild(SalWindows.TYPE_TableColumn), SalColumn)
    Loop

    If result.Length = 0 Then
      Return String.Empty
    End If
    ' Dropping the leading comma turns ",1,3" into "1,3"; the length check above avoids calling
    ' Substring on an empty string.
    Return result.Substring(1)
  End Function

End Class
