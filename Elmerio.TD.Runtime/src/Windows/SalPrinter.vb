' Emulates SAL printer calls on top of one shared PrintDocument. Getting or setting the default
' printer and showing the setup dialog go through PrintSetup. Numeric parameters, defaults and
' tray lookups read or change that document's PrinterSettings and DefaultPageSettings. Whichever
' member touches the document first creates it, so values set by SetParmNum or SetParmDefaults are
' still there for later GetParmNum calls and for Friend code that uses the PrintDocument property.
' Each public method wraps its work in a Try that writes a warning through SalTrace and returns
' False or zero instead of throwing.
Option Explicit On 

Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.SalSystem
Imports System.Drawing.Printing

Namespace Windows
''' <summary>
''' SAL Printer class
''' </summary>
Public Class SalPrinter

    ''' <summary>
    ''' Shared by every member of the class; it stays Nothing until first use, and each method
    ''' checks for that and creates it.
    ''' </summary>
    Private Shared m_printDoc As Drawing.Printing.PrintDocument

    ''' <summary>
    ''' Parameter ids accepted by SetParmNum and GetParmNum; any other id matches no Case, so
    ''' nothing changes and the call still returns True.
    ''' </summary>
    Public Const PRT_nCopyCount As Long = 3
    Public Const PRT_nDraftMode As Long = 1
    Public Const PRT_nFromPage As Long = 7
    Public Const PRT_nMarginLeft As Long = 4
    Public Const PRT_nMarginTop As Long = 5
    Public Const PRT_nPrintAll As Long = 6
    Public Const PRT_nShowFormPageRect As Long = 9
    Public Const PRT_nToPage As Long = 8

    ''' <summary>
    ''' gets the static printdocument
    ''' </summary>
    ''' <returns></returns>
    Friend Shared ReadOnly Property PrintDocument As Drawing.Printing.PrintDocument
        Get
            ' The document is created lazily here, the same way the public methods do it inline,
            ' so all of them end up using one instance.
            If m_printDoc Is Nothing Then
                m_printDoc = New Drawing.Printing.PrintDocument()
            End If

            Return m_printDoc
        End Get
    End Property

    ''' <summary>
    ''' Set default Printer
    ''' </summary>
    ''' <param name="strPrintingDevice"></param>
    ''' <param name="strDriver"></param>
    ''' <param name="strPort"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SetDefault(ByVal strPrintingDevice As String, ByVal strDriver As String, ByVal strPort As String) As Boolean

        Try
            ' The Boolean comes straight from PrintSetup; only an exception is turned into False
            ' here.
            Return PrintSetup.SetDefaultPrinter(strPrintingDevice, strDriver, strPort)
        Catch ex As Exception
            SalTrace.WriteLine("SalPrinter", "SetDefault", ex.Message, TraceLevel.Warning)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Gets available printers.  Returns true if successful
    ''' </summary>
    ''' <param name="strDevice"></param>
    ''' <param name="strDriver"></param>
    ''' <param name="strPort"></param>
    ''' <returns></returns>
    Public Shared Function GetDefault(ByRef strDevice As String, ByRef strDriver As String, ByRef strPort As String) As Boolean
        Try
            ' The values come back through the ByRef arguments. Any call that completes without
            ' throwing counts as success.
            PrintSetup.GetDefaultPrinter(strDevice, strDriver, strPort)
            Return True
        Catch ex As Exception
            SalTrace.WriteLine("SalPrinter", "GetDefault", ex.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Displays a user interface that allows choices all printer parameters, available printers, and paper sources
    ''' </summary>
    ''' <param name="strDevice"></param>
    ''' <param name="strDriver"></param>
    ''' <param name="strPort"></param>
    ''' <param name="bActiveOnly"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Setup(ByRef strDevice As String, ByRef strDriver As String, ByRef strPort As String, ByVal bActiveOnly As Boolean) As Boolean
        Dim dlg As New PrintSetup
        Try
            Dim dialogResult As Boolean? = dlg.ShowDialog()
            ' Runs whatever the dialog result, so the ByRef outputs hold the current default
            ' printer even after the user cancels.
            PrintSetup.GetDefaultPrinter(strDevice, strDriver, strPort)
            ' dialogResult is a Boolean?; if it is Nothing, the comparison is Nothing as well and
            ' the Else branch returns False.
            If dialogResult = True Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Control then reaches End Function, so this path returns False, the default value for
            ' a Boolean.
            SalTrace.WriteLine("SalPrinter", "Setup", ex.Message, TraceLevel.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Sets any of printer parameters
    ''' </summary>
    ''' <param name="printParameter"></param>
    ''' <param name="parameterValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SetParmNum(ByVal printParameter As Long, ByVal parameterValue As Long) As Boolean

        Try
            If m_printDoc Is Nothing Then
                m_printDoc = New Drawing.Printing.PrintDocument
            End If

            Select Case printParameter
                Case PRT_nCopyCount
                    ' CShort throws OverflowException for counts outside the Short range (for
                    ' example 40000); the Catch below turns that into False.
                    m_printDoc.PrinterSettings.Copies = CShort(parameterValue)
                Case PRT_nDraftMode
                    ' A nonzero value picks the first Draft resolution. Zero picks the first
                    ' Medium one, or else the last resolution that is neither Draft nor Medium.
                    ' For example, with [High, Medium] and 0, High is set first and then replaced
                    ' by Medium. With a nonzero value and no Draft entry, the resolution is left
                    ' unchanged.
                    For Each printQuality As Drawing.Printing.PrinterResolution In m_printDoc.PrinterSettings.PrinterResolutions
                        If printQuality.Kind = Drawing.Printing.PrinterResolutionKind.Draft Then
                            If parameterValue <> 0 Then
                                m_printDoc.DefaultPageSettings.PrinterResolution = printQuality
                                Exit For
                            End If
                        ElseIf printQuality.Kind = Drawing.Printing.PrinterResolutionKind.Medium Then
                            If parameterValue = 0 Then
                                m_printDoc.DefaultPageSettings.PrinterResolution = printQuality
                                Exit For
                            End If
                        Else
                            If parameterValue = 0 Then m_printDoc.DefaultPageSettings.PrinterResolution = printQuality
                        End If
                    Next
                Case PRT_nFromPage
                    m_printDoc.PrinterSettings.FromPage = CInt(parameterValue)
                Case PRT_nMarginLeft
                    ' PageSettings margins are in hundredths of an inch; CInt throws if the Long
                    ' does not fit an Integer.
                    m_printDoc.DefaultPageSettings.Margins.Left = CInt(parameterValue)
                Case PRT_nMarginTop
                    m_printDoc.DefaultPageSettings.Margins.Top = CInt(parameterValue)
                Case PRT_nPrintAll
                    ' parameterValue is ignored for this id; the range is always set to all pages.
                    m_printDoc.PrinterSettings.PrintRange = Drawing.Printing.PrintRange.AllPages
                Case PRT_nShowFormPageRect
                Case PRT_nToPage
                    m_printDoc.PrinterSettings.ToPage = CInt(parameterValue)
            End Select

            Return True
        Catch ex As Exception
            SalTrace.WriteLine("SalPrinter", "SetParmNum", ex.Message, TraceLevel.Warning)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' gets any of the printer parameters
    ''' </summary>
    ''' <param name="nParameter"></param>
    ''' <param name="nPrtValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetParmNum(ByVal nParameter As Long, ByRef nPrtValue As SalLong) As Boolean
        Try

            If m_printDoc Is Nothing Then
                m_printDoc = New Drawing.Printing.PrintDocument
            End If

            Select Case nParameter
                Case PRT_nCopyCount
                    nPrtValue.Value = m_printDoc.PrinterSettings.Copies
                Case PRT_nDraftMode
                    ' The resolution currently set on the document is examined.
                    If m_printDoc.DefaultPageSettings.PrinterResolution.Kind = Drawing.Printing.PrinterResolutionKind.Draft Then
                        ' Reports 1 only for a Draft resolution; Medium, High and custom
                        ' resolutions all read back as 0.
                        nPrtValue.Value = 1
                    Else
                        nPrtValue.Value = 0
                    End If
                Case PRT_nFromPage
                    nPrtValue.Value = m_printDoc.PrinterSettings.FromPage
                Case PRT_nMarginLeft
                    nPrtValue.Value = m_printDoc.DefaultPageSettings.Margins.Left
                Case PRT_nMarginTop
                    nPrtValue.Value = m_printDoc.DefaultPageSettings.Margins.Top
                Case PRT_nPrintAll
                    ' Mirrors SetParmNum, where PRT_nPrintAll can only set AllPages; any other
                    ' range, such as a page selection, reads back as 0.
                    If m_printDoc.PrinterSettings.PrintRange = PrintRange.AllPages Then
                        nPrtValue.Value = 1
                    Else
                        nPrtValue.Value = 0
                    End If
                    Exit Select
                Case PRT_nShowFormPageRect
                Case PRT_nToPage
                    nPrtValue.Value = m_printDoc.PrinterSettings.ToPage
            End Select

            Return True
        Catch ex As Exception
            SalTrace.WriteLine("SalPrinter", "GetParmNum", ex.Message, TraceLevel.Warning)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sets the parameters to the defaults
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SetParmDefaults() As Boolean
        Try
            If m_printDoc Is Nothing Then
                m_printDoc = New Drawing.Printing.PrintDocument
            End If

            ' Only one page, with one copy.
            With m_printDoc.DefaultPageSettings.PrinterSettings
                ' Copies, range and page bounds are reset together, so a later GetParmNum for
                ' PRT_nPrintAll reads 1 and both page bounds read 1.
                .Copies = 1
                .PrintRange = Drawing.Printing.PrintRange.AllPages
                .FromPage = 1
                .ToPage = 1
            End With
            With m_printDoc.DefaultPageSettings

                .Margins.Left = 0
                .Margins.Top = 0

                ' Prefer medium resolution printing.
                For Each printQuality As Drawing.Printing.PrinterResolution In .PrinterSettings.PrinterResolutions
                    If printQuality.Kind = Drawing.Printing.PrinterResolutionKind.Medium Then
                        .PrinterResolution = printQuality
                        Exit For
                    ElseIf printQuality.Kind <> Drawing.Printing.PrinterResolutionKind.Draft Then
                        .PrinterResolution = printQuality
                    End If
                Next
            End With
            Return True
        Catch ex As Exception
            SalTrace.WriteLine("SalPrinter", "SetParmDefaults", ex.Message, TraceLevel.Warning)
            Return False
        End Try
    End Function
    ''' <summary>
    '''  To get the number of available paper trays in the specified printer. Returns number of paper trays.
    '''  Contents of iTrays and sTrays are the valid numeric values and they can be passed in  PageSourceLong
    '''  property
    ''' </summary>
    ''' <param name="strDevice"></param>
    ''' <param name="strDriver"></param>
    ''' <param name="strPort"></param>
    ''' <param name="iTrays"></param>
    ''' <param name="sTrays"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetPrinterTrays(ByVal strDevice As String, ByVal strDriver As String, ByVal strPort As String, ByRef iTrays As SalNumericArray(Of SalDecimal), ByRef sTrays As SalArray(Of String)) As SalDecimal
        Dim strOld As String = Nothing
        Try
            If m_printDoc Is Nothing Then
                m_printDoc = New Drawing.Printing.PrintDocument
            End If

            With m_printDoc.PrinterSettings
                ' The previous name is restored before the function returns.
                strOld = .PrinterName
                .PrinterName = strDevice
                ' Setting PrinterName does not fail for an unknown device; IsValid is what shows
                ' whether strDevice names an installed printer.
                If .IsValid Then
                    Dim paperSourceCollection As Drawing.Printing.PrinterSettings.PaperSourceCollection = .PaperSources
                    Dim iMax As Integer = paperSourceCollection.Count
                    ' Both output arrays are replaced with new ones of exactly iMax entries, so
                    ' any earlier contents are discarded.
                    iTrays = New SalNumericArray(Of SalDecimal)(iMax)
                    sTrays = New SalArray(Of String)(iMax)
                    Dim iIndex As Integer
                    For iIndex = 0 To iMax - 1
                        Dim source As Drawing.Printing.PaperSource
                        source = paperSourceCollection.Item(iIndex)
                        sTrays(iIndex) = source.SourceName
                        ' RawKind is the numeric source id that the header comment says can be
                        ' used as PageSourceLong; the name at the same index is the one shown to
                        ' users.
                        iTrays(iIndex) = source.RawKind
                    Next
                    ' The Finally block still runs after this Return, so the previous printer name
                    ' is restored on success too.
                    Return New SalDecimal(iMax)
                Else
                    .PrinterName = strOld
                End If
            End With
        Catch ex As Exception
            SalTrace.WriteLine("SalPrinter", "GetPrinterTrays", ex.Message, TraceLevel.Warning)
        Finally
            ' strOld is only Nothing if the exception came before PrinterName was read; in that
            ' case there is no name to restore.
            If strOld IsNot Nothing Then m_printDoc.PrinterSettings.PrinterName = strOld
        End Try

        ' Reached when the printer is invalid or an exception was caught. The caller's arrays are
        ' emptied and the tray count is zero.
        iTrays.Clear()
        sTrays.Clear()
        Return SalDecimal.Zero

    End Function

End Class
End Namespace
