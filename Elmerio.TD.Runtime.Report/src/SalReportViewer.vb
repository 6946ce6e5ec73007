Imports System.Drawing.Printing
Imports Elmerio.TD.Runtime.Windows

''' <summary>
''' Preview form for Crystal Reports and Microsoft RDL reports: one viewer for each engine, and a
''' page setup dialog whose settings are the printer settings that SalReportWindow reads and sets.
''' </summary>
Public Class SalReportViewer
    Inherits System.Windows.Forms.Form

    Friend WithEvents CrystalReportViewer1 As CrystalDecisions.Windows.Forms.CrystalReportViewer
    Friend WithEvents ReportViewer1 As Microsoft.Reporting.WinForms.ReportViewer
    Friend myPageSetupDialog As System.Windows.Forms.PageSetupDialog

    Public Sub New()
        Me.CrystalReportViewer1 = New CrystalDecisions.Windows.Forms.CrystalReportViewer
        Me.ReportViewer1 = New Microsoft.Reporting.WinForms.ReportViewer
        Me.myPageSetupDialog = New System.Windows.Forms.PageSetupDialog
        Me.myPageSetupDialog.PageSettings = New PageSettings()
        Me.CrystalReportViewer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportViewer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Controls.Add(Me.CrystalReportViewer1)
        Me.Controls.Add(Me.ReportViewer1)
        Me.Name = "SalReportViewer"
        Me.Text = "Report Preview"
    End Sub

    ''' <summary>
    ''' The driving window is a WPF window and cannot own this form, so the form is shown on its own.
    ''' </summary>
    Public Overloads Sub Show(ByVal parentForm As ISalWindow, ByVal drivingWindow As ISalWindow)
        MyBase.Show()
    End Sub

    ''' <summary>
    ''' Orientation is CGRE_OR_Portrait or CGRE_OR_Landscape; paper type is the paper size's kind,
    ''' width and height are in hundredths of an inch.
    ''' </summary>
    Public Sub GetPrinterSettings(ByRef printerName As String, ByRef orientation As Long, _
        ByRef paperType As Long, ByRef width As Long, ByRef height As Long)
        Dim settings As PageSettings = myPageSetupDialog.PageSettings
        printerName = SalReport.PrinterName
        orientation = CLng(IIf(settings.Landscape, SalReport.CGRE_OR_Landscape, SalReport.CGRE_OR_Portrait))
        paperType = settings.PaperSize.RawKind
        width = settings.PaperSize.Width
        height = settings.PaperSize.Height
    End Sub

    ''' <summary>
    ''' The printer name becomes SalReport.PrinterName, which the print paths of both engines use.
    ''' </summary>
    Public Sub SetPrinterSettings(ByVal printerName As String, ByVal orientation As Long, _
        ByVal paperType As Long, ByVal width As Long, ByVal height As Long)
        Dim settings As PageSettings = myPageSetupDialog.PageSettings
        SalReport.PrinterName = printerName
        settings.Landscape = (orientation = SalReport.CGRE_OR_Landscape)
        Dim paper As New PaperSize("Custom", CInt(width), CInt(height))
        paper.RawKind = CInt(paperType)
        settings.PaperSize = paper
    End Sub

    ''' <summary>
    ''' Picks the printer's paper source of that name; an unknown tray leaves the source unchanged.
    ''' </summary>
    Public Sub SetPrinterTray(ByVal page As Long, ByVal trayName As String)
        For Each source As PaperSource In myPageSetupDialog.PageSettings.PrinterSettings.PaperSources
            If source.SourceName = trayName Then
                myPageSetupDialog.PageSettings.PaperSource = source
                Exit For
            End If
        Next
    End Sub
End Class
