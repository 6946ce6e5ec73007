Imports System.Reflection

''' <summary>
''' Each test runs in a fresh current directory, since report candidates without a folder are
''' looked up there, and leaves the shared ReportingTool as Unspecified.
''' </summary>
Public MustInherit Class InTempDirectory
    Implements IDisposable
    ''' <summary>
    ''' Field initializers run before the constructor body, so this holds the directory from before
    ''' the switch into Folder.
    ''' </summary>
    Private ReadOnly oldDirectory As String = Environment.CurrentDirectory
    ''' <summary>
    ''' A random name gives each test instance a folder of its own under the temp path.
    ''' </summary>
    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Protected Sub New()
        Directory.CreateDirectory(Folder)
        Environment.CurrentDirectory = Folder
    End Sub

    ''' <summary>
    ''' The directory is restored before the delete, because Windows will not remove a folder that
    ''' is the current directory; ReportingTool is shared static state and is reset for the next
    ''' test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = oldDirectory
        SalReport.ReportingTool = SalReport.ReportingToolName.Unspecified
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' ValidateReportFile is private, so it is called by reflection; Invoke writes its ByRef
    ''' results back into the args array, and they are copied out to the caller's variables.
    ''' </summary>
    Protected Shared Function Validate(ByRef reportFile As String, ByRef lngErr As SalDecimal) As Boolean
        Dim args() As Object = {reportFile, lngErr}
        Dim found As Boolean = CBool(GetType(SalReport).GetMethod("ValidateReportFile", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, args))
        reportFile = CStr(args(0))
        lngErr = CType(args(1), SalDecimal)
        Return found
    End Function

    ''' <summary>
    ''' currentReportingTool is the engine a validation settled on, which can differ from the
    ''' configured ReportingTool.
    ''' </summary>
    Protected Shared Function CurrentTool() As SalReport.ReportingToolName
        Return CType(GetType(SalReport).GetField("currentReportingTool", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), SalReport.ReportingToolName)
    End Function

    Protected Shared Function GetReportPath(ByVal reportFile As String) As String
        Return CStr(GetType(SalReport).GetMethod("GetReportPath", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, New Object() {reportFile}))
    End Function
End Class

Public Class SalReportFileTests
    Inherits InTempDirectory

    <Fact>
    Public Sub ValidateReportFilePicksTheEngineByExtension()
        ' Empty files are enough; the test relies only on their names.
        File.WriteAllText("Sales.qrp", "")
        File.WriteAllText("Sales.RDLC", "")
        Dim lngErr As New SalDecimal(0D)
        Dim reportFile As String = "Sales.qrp"
        Assert.True(Validate(reportFile, lngErr))
        ' With no tool configured, the RDLC beside the requested .qrp is chosen and returned as
        ' written on disk, upper-case extension and no folder.
        Assert.Equal("Sales.RDLC", reportFile)
        Assert.Equal(SalReport.ReportingToolName.MicrosoftRDL, CurrentTool())

        ' With no tool configured a Crystal file of the same name comes first.
        File.WriteAllText("Sales.RPT", "")
        ' Validate overwrote reportFile through ByRef, so the request is reset before each call.
        reportFile = "Sales.qrp"
        Assert.True(Validate(reportFile, lngErr))
        Assert.Equal("Sales.RPT", reportFile)
        Assert.Equal(SalReport.ReportingToolName.CrystalReports, CurrentTool())

        SalReport.ReportingTool = SalReport.ReportingToolName.ReportBuilder
        reportFile = "Sales.qrp"
        Assert.True(Validate(reportFile, lngErr))
        ' With Report Builder configured, the .qrp itself is taken and comes back as a full path
        ' in the current directory.
        Assert.Equal(Path.Combine(Folder, "Sales.qrp"), reportFile)
        Assert.Equal(SalReport.ReportingToolName.ReportBuilder, CurrentTool())
        ' lngErr is still 0 after the three successful calls.
        Assert.Equal(0D, lngErr.Value)

        ' A Crystal file found where it was named is told by its extension in any case.
        SalReport.ReportingTool = SalReport.ReportingToolName.Unspecified
        Directory.CreateDirectory("sub")
        File.WriteAllText(Path.Combine("sub", "Orders.rpt"), "")
        reportFile = Path.Combine(Folder, "sub", "Orders.rpt")
        Assert.True(Validate(reportFile, lngErr))
        Assert.Equal(SalReport.ReportingToolName.CrystalReports, CurrentTool())
    End Sub

    <Fact>
    Public Sub ValidateReportFileFailsWithFileOpenError()
        File.WriteAllText("Sales.qrp", "")
        SalReport.ReportingTool = SalReport.ReportingToolName.CrystalReports
        Dim lngErr As New SalDecimal(0D)
        Dim reportFile As String = "Sales.qrp"
        ' Crystal is configured but only a .qrp exists, so validation fails with RPT_ErrFileOpen.
        Assert.False(Validate(reportFile, lngErr))
        Assert.Equal(CDec(SalReport.RPT_ErrFileOpen), lngErr.Value)

        SalReport.ReportingTool = SalReport.ReportingToolName.Unspecified
        reportFile = "Missing.qrp"
        ' A fresh lngErr ensures the second assertion sees the error from this call and not the
        ' first.
        lngErr = New SalDecimal(0D)
        Assert.False(Validate(reportFile, lngErr))
        Assert.Equal(CDec(SalReport.RPT_ErrFileOpen), lngErr.Value)
    End Sub

    <Fact>
    Public Sub ValidateReportFileMapsBuildOutputToTheProjectFolder()
        Directory.CreateDirectory("app")
        ' The expected path keeps the same mixed separators as this write, because the assertion
        ' compares the strings exactly.
        File.WriteAllText(Folder & "/app\Orders.qrp", "")
        SalReport.ReportingTool = SalReport.ReportingToolName.ReportBuilder
        Dim lngErr As New SalDecimal(0D)
        ' A request under app\bin\Debug resolves to the file in app itself.
        Dim reportFile As String = "app\bin\Debug\Orders.qrp"
        Assert.True(Validate(reportFile, lngErr))
        Assert.Equal(Folder & "/app\Orders.qrp", reportFile)
    End Sub

    <Fact>
    Public Sub GetReportPathLooksInTheParentOfTdTmp()
        File.WriteAllText("Orders.qrp", "")
        Assert.Equal(Path.Combine(Folder, "Orders.qrp"), GetReportPath("Orders.qrp"))

        Directory.CreateDirectory("td$tmp")
        Environment.CurrentDirectory = Path.Combine(Folder, "td$tmp")
        ' From inside td$tmp, the lookup falls back to the parent folder; a file found in neither
        ' place comes back exactly as given.
        Assert.Equal(Path.Combine(Folder, "Orders.qrp"), GetReportPath("Orders.qrp"))
        Assert.Equal("Other.qrp", GetReportPath("Other.qrp"))
    End Sub
End Class

''' <summary>
''' The SAL functional classes over a Report Builder document, read from the stand-in's file.
''' </summary>
Public Class ReportClassTests
    Inherits InTempDirectory

    Private Function OpenOrders() As cReport
        File.WriteAllText("orders.qrp", "<ReportBuilder Description=""Orders""><Input Name=""CUSTNO"" Type=""4""/><Input Name=""AMOUNT"" Type=""3""/></ReportBuilder>")
        Dim report As New cReport
        Assert.True(report.OpenReportFromFile("orders.qrp"))
        Return report
    End Function

    <Fact>
    Public Sub InputsAreAttachedByIndexAndSaved()
        Dim report As cReport = OpenOrders()
        Dim count As Long
        Assert.True(report.GetInputCount(count))
        Assert.Equal(2L, count)

        Dim input As New cReportInput
        ' Indexes start at 0: index 1 is AMOUNT, and index 2 is past the two inputs and is
        ' refused.
        Assert.True(report.AttachInput(input, 1))
        Dim name As String = Nothing
        Assert.True(input.GetName(name))
        Assert.Equal("AMOUNT", name)
        Dim dataType As Long
        Assert.True(input.GetDataType(dataType))
        Assert.Equal(CLng(SalReport.DataType_Number), dataType)
        Assert.False(report.AttachInput(New cReportInput, 2))

        Dim added As New cReportInput
        Assert.True(report.CreateInput(added, "ORDERDATE", SalReport.DataType_DateTime, 0))
        Dim variable As New cReportVariable
        Assert.True(report.CreateVariable(variable, "TITLE", SalReport.DataType_String))
        ' The report is saved under a full path and reopened by bare name, which resolves because
        ' the current directory is Folder.
        Assert.True(report.SaveToFile(Path.Combine(Folder, "saved.qrp")))
        Assert.True(report.Close2())

        Dim reopened As New cReport
        Assert.True(reopened.OpenReportFromFile("saved.qrp"))
        Assert.True(reopened.GetInputCount(count))
        ' Three inputs are the two originals plus ORDERDATE, which reads back at index 0; the
        ' existing wrapper is reattached to the reopened report.
        Assert.Equal(3L, count)
        Assert.True(reopened.AttachInput(input, 0))
        Assert.True(input.GetName(name))
        Assert.Equal("ORDERDATE", name)
        Assert.True(reopened.GetVariableCount(count))
        Assert.Equal(1L, count)
    End Sub

    <Fact>
    Public Sub BreakGroupsTakeLevelsOneToEightAndLinesStayInRange()
        Dim report As cReport = OpenOrders()
        Dim input As New cReportInput
        Assert.True(report.AttachInput(input, 0))
        Dim group As New cReportGroup
        ' Level 9 is outside the levels 1 to 8, so the group is refused and the wrapper can still
        ' be used for level 1.
        Assert.False(report.CreateGroup(group, 9, input))
        Assert.True(report.CreateGroup(group, 1, input))

        Dim block As New cReportBlock
        Assert.True(group.CreateBlock(block, SalReport.CGRE_BT_Header))
        Dim line As New cReportLine
        ' Positions -1 and 0 are accepted and 2 is refused, leaving two lines in the header.
        Assert.True(block.CreateLine(line, -1))
        Assert.True(block.CreateLine(line, 0))
        Assert.False(block.CreateLine(line, 2))
        Dim lines As Long
        Assert.True(block.GetLineCount(lines))
        Assert.Equal(2L, lines)

        ' A wrapper left Nothing comes back made.
        Dim footer As cReportBlock = Nothing
        Assert.True(group.CreateBlock(footer, SalReport.CGRE_BT_Footer))
        Dim added As cReportLine = Nothing
        Assert.True(footer.CreateLine(added, -1))
        Assert.NotNull(added)
        ' A group can be destroyed only once; the second call returns False.
        Assert.True(group.Destroy2())
        Assert.False(group.Destroy2())
    End Sub

    <Fact>
    Public Sub ABlockTakesTheFormulaOfItsName()
        Dim report As cReport = OpenOrders()
        Dim formulas As New cReportFormulas
        Assert.True(report.AttachFormulas(formulas))
        Dim first As New cReportFormula
        Dim total As New cReportFormula
        Assert.True(formulas.CreateFormula(first, "TAX", "AMOUNT * 0.2"))
        Assert.True(formulas.CreateFormula(total, "TOTAL", "AMOUNT * 1.2"))

        Dim input As New cReportInput
        Assert.True(report.AttachInput(input, 0))
        Dim group As New cReportGroup
        Assert.True(report.CreateGroup(group, 1, input))
        Dim block As New cReportBlock
        Assert.True(group.CreateBlock(block, SalReport.CGRE_BT_Footer))
        ' The block is given TOTAL although TAX was created first, and reads back TOTAL's text.
        Assert.True(block.SetObjectFormula(total))
        Dim attached As New cReportFormula
        Assert.True(block.AttachObjectFormula(attached))
        Dim text As String = Nothing
        Assert.True(attached.GetText(text))
        Assert.Equal("AMOUNT * 1.2", text)
    End Sub

    <Fact>
    Public Sub ReportCommandRejectsAMissingWindow()
        ' A Nothing window makes the command return False.
        Assert.False(Flat.SalRep.ReportCommand(Nothing, SalReport.RPT_CmdFirstPage))
    End Sub
End Class
