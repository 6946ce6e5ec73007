' Wraps report-builder interop objects (document expressions, groups, blocks, inputs, lines,
' fields, variables) and the default printer settings behind methods that mostly return a Boolean
' success flag. A parent wrapper holds one interop object, and its Attach/Create methods fetch or
' create a child interop object. If the caller's ByRef wrapper is Nothing, a new wrapper is
' allocated; otherwise the caller's instance is rebound. The child is then bound through a Friend
' attach method. Until a wrapper is attached its methods return False, and any exception is
' written to the trace at Error level instead of propagating.
Imports Elmerio.TD.Runtime.Windows
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Interop.ReportBuilder

''' <summary>
''' Creates or looks up expressions on one report document; it keeps no expressions itself, so each
''' call hands back a new or rebound cReportFormula.
''' </summary>
Public Class cReportFormulas
    Inherits Elmerio.TD.Runtime.Windows.SalFunClassBase
    ''' <summary>
    ''' Set only through AttachMyReport; while it is Nothing, CreateFormula and AttachFormula return
    ''' False without touching their formula argument.
    ''' </summary>
    Dim myReport As Elmerio.TD.Interop.ReportBuilder.Document

    ''' <summary>
    ''' Friend, so only this assembly can bind the document; a second call replaces the earlier
    ''' document.
    ''' </summary>
    Friend Sub AttachMyReport(ByVal rpt As Elmerio.TD.Interop.ReportBuilder.Document)
        myReport = rpt
    End Sub

    ''' <summary>
    ''' Only drops the reference and does not destroy the document, so whoever owns the document
    ''' keeps control of its lifetime; returns True even when nothing was attached.
    ''' </summary>
    Public Function Destroy2() As Boolean
        myReport = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Returns False when no document is attached, when the document yields Nothing, or when the
    ''' call throws; on success formula is bound to the new expression.
    ''' </summary>
    Public Function CreateFormula(ByRef formula As cReportFormula, ByVal sName As String, ByVal sExpression As String) As Boolean
        Dim bResult As Boolean = False
        Try
            If Not myReport Is Nothing Then
                Dim oNew As Elmerio.TD.Interop.ReportBuilder.ReportExpression = Nothing
                ' The interop call takes the expression text first and the name second, the
                ' reverse of this method's parameter order.
                oNew = myReport.CreateReportExp(sExpression, sName)
                If Not oNew Is Nothing Then
                    ' Reusing the caller's instance means every other reference to that wrapper
                    ' now sees the new expression rather than the old one.
                    If formula Is Nothing Then formula = New cReportFormula
                    formula.AttachMyFormula(oNew)
                    bResult = True
                End If
            End If

        Catch ex As Exception
            ' If AttachMyFormula throws, formula has already been allocated and returned through
            ' ByRef even though the result is False.
            SalTrace.WriteLine("cReportFormulas", "CreateFormula", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult
    End Function


    ''' <summary>
    ''' Same contract as CreateFormula, but takes an existing expression by nIndex; an index for
    ''' which the document returns Nothing gives False and leaves formula unchanged.
    ''' </summary>
    Public Function AttachFormula(ByRef formula As cReportFormula, ByVal nIndex As Long) As Boolean
        Dim bResult As Boolean = False
        Try
            If Not myReport Is Nothing Then
                Dim oNew As Elmerio.TD.Interop.ReportBuilder.ReportExpression = Nothing
                oNew = myReport.GetReportExpByIndex(nIndex)
                If Not oNew Is Nothing Then
                    If formula Is Nothing Then formula = New cReportFormula
                    formula.AttachMyFormula(oNew)
                    bResult = True
                End If
            End If

        Catch ex As Exception
            SalTrace.WriteLine("cReportFormulas", "AttachFormula", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult
    End Function


End Class

''' <summary>
''' Keeps the owning document next to the group because the block wrappers it hands out are bound to
''' both.
''' </summary>
Public Class cReportGroup
    Inherits Elmerio.TD.Runtime.Windows.SalFunClassBase
    Dim myGroup As Elmerio.TD.Interop.ReportBuilder.ReportGroup
    Dim myReport As Elmerio.TD.Interop.ReportBuilder.Document

    ''' <summary>
    ''' AttachBlock and CreateBlock need both references set, so both must be supplied here.
    ''' </summary>
    Friend Sub AttachMe(ByVal group As Elmerio.TD.Interop.ReportBuilder.ReportGroup, ByVal rpt As Elmerio.TD.Interop.ReportBuilder.Document)
        myGroup = group
        myReport = rpt
    End Sub
    ''' <summary>
    ''' Returns False when no group is attached. If Destroy throws, both references are kept and
    ''' False is returned, so a later call tries Destroy again.
    ''' </summary>
    Public Function Destroy2() As Boolean
        Dim bResult As Boolean = False
        Try
            If Not myGroup Is Nothing Then
                myGroup.Destroy()
                myGroup = Nothing
                myReport = Nothing
                bResult = True
            End If
        Catch ex As Exception
            SalTrace.WriteLine("cReportGroup", "Destroy2", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Fetches the group's existing block of nBlockType and passes the document along with it, so
    ''' the block wrapper works against the same document as this group.
    ''' </summary>
    Public Function AttachBlock(ByRef block As cReportBlock, ByVal nBlockType As Long) As Boolean
        Dim bResult As Boolean = False
        Try
            ' Either reference missing gives False with block left as it was.
            If Not myGroup Is Nothing And Not myReport Is Nothing Then
                Dim oNew As Elmerio.TD.Interop.ReportBuilder.ReportBlock
                oNew = myGroup.GetBlock(nBlockType)
                If Not oNew Is Nothing Then
                    If block Is Nothing Then block = New cReportBlock
                    block.AttachMe(oNew, myReport)
                    bResult = True
                End If
            End If
        Catch ex As Exception
            SalTrace.WriteLine("cReportGroup", "AttachBlock", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult
    End Function


    ''' <summary>
    ''' Same contract as AttachBlock, except the group creates a new block of nBlockType instead of
    ''' returning an existing one.
    ''' </summary>
    Public Function CreateBlock(ByRef block As cReportBlock, ByVal nBlockType As Long) As Boolean
        Dim bResult As Boolean = False
        Try
            If Not myGroup Is Nothing And Not myReport Is Nothing Then
                Dim oNew As Elmerio.TD.Interop.ReportBuilder.ReportBlock
                oNew = myGroup.CreateBlock(nBlockType)
                If Not oNew Is Nothing Then
                    If block Is Nothing Then block = New cReportBlock
                    block.AttachMe(oNew, myReport)
                    bResult = True
                End If
            End If
        Catch ex As Exception
            SalTrace.WriteLine("cReportGroup", "CreateBlock", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult
    End Function

End Class


''' <summary>
''' Exposes one report input's name and data type; values are read back through ByRef arguments.
''' </summary>
Public Class cReportInput
    Inherits Elmerio.TD.Runtime.Windows.SalFunClassBase
    Dim myInput As Elmerio.TD.Interop.ReportBuilder.ReportInput


    Friend Sub AttachMyInput(ByVal input As Elmerio.TD.Interop.ReportBuilder.ReportInput)
        myInput = input
    End Sub

    ''' <summary>
    ''' Calls Destroy without checking attachment; with no input the call raises, which is caught
    ''' and logged, so the result is False as in the other wrappers.
    ''' </summary>
    Public Function Destroy2() As Boolean
        Dim bResult As Boolean = False
        Try
            myInput.Destroy()
            myInput = Nothing
            bResult = True
        Catch ex As Exception
            SalTrace.WriteLine("cReportInput", "Destroy2", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult
    End Function
    ''' <summary>
    ''' nType is written only on success; on failure the caller's value stays as it was.
    ''' </summary>
    Public Function GetDataType(ByRef nType As Long) As Boolean
        Dim bResult As Boolean = False
        Try
            If Not myInput Is Nothing Then
                nType = myInput.GetDataType
                bResult = True
            End If
        Catch ex As Exception
            SalTrace.WriteLine("cReportInput", "GetDataType", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult

    End Function

    ''' <summary>
    ''' The result comes straight from the interop GetName, which fills sName through ByRef; a False
    ''' from the interop passes through unchanged.
    ''' </summary>
    Public Function GetName(ByRef sName As String) As Boolean
        Dim bResult As Boolean = False
        Try
            If Not myInput Is Nothing Then
                bResult = myInput.GetName(sName)
            End If
        Catch ex As Exception
            SalTrace.WriteLine("cReportInput", "GetName", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult

    End Function

    ''' <summary>
    ''' No check on nDataType here; acceptance is decided by the interop SetDataType, whose result
    ''' is returned.
    ''' </summary>
    Public Function SetDataType(ByVal nDataType As Long) As Boolean
        Dim bResult As Boolean = False
        Try
            If Not myInput Is Nothing Then
                bResult = myInput.SetDataType(nDataType)
            End If
        Catch ex As Exception
            SalTrace.WriteLine("cReportInput", "SetDataType", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult

    End Function

    Public Function SetName(ByVal sName As String) As Boolean
        Dim bResult As Boolean = False
        Try
            If Not myInput Is Nothing Then
                bResult = myInput.SetName(sName)
            End If
        Catch ex As Exception
            SalTrace.WriteLine("cReportInput", "SetName", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult

    End Function

End Class

''' <summary>
''' Wraps one report line, handing out field wrappers and reading or replacing the line's formula.
''' </summary>
Public Class cReportLine
    Inherits Elmerio.TD.Runtime.Windows.SalFunClassBase
    Dim myLine As Elmerio.TD.Interop.ReportBuilder.ReportLine

    ''' <summary>
    ''' Rebinding replaces the line; field and formula wrappers handed out earlier stay bound to
    ''' their own interop objects.
    ''' </summary>
    Friend Sub AttachMe(ByVal line As Elmerio.TD.Interop.ReportBuilder.ReportLine)
        myLine = line
    End Sub

    Public Function Destroy2() As Boolean
        Dim bResult As Boolean = False
        Try
            If Not myLine Is Nothing Then
                myLine.Destroy()
                myLine = Nothing
                bResult = True
            End If
        Catch ex As Exception
            SalTrace.WriteLine("cReportLine", "Destroy2", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Looks up an existing field by nFieldIndex; when the line returns Nothing the result is False
    ''' and field is unchanged.
    ''' </summary>
    Public Function AttachField(ByRef field As cReportField, ByVal nFieldIndex As Long) As Boolean
        Dim bResult As Boolean = False
        Try
            If Not myLine Is Nothing Then
                Dim oNew As Elmerio.TD.Interop.ReportBuilder.ReportField
                oNew = myLine.GetField(nFieldIndex)
                If Not oNew Is Nothing Then
                    If field Is Nothing Then field = New cReportField
                    field.AttachMe(oNew)
                    bResult = True
                End If
            End If

        Catch ex As Exception
            SalTrace.WriteLine("cReportLine", "AttachField", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Uses the same allocate-or-rebind rule as the other Attach methods, so a caller-supplied
    ''' formula wrapper now points at this line's expression.
    ''' </summary>
    Public Function AttachObjectFormula(ByRef formula As cReportFormula) As Boolean
        Dim bResult As Boolean = False
        Try
            If Not myLine Is Nothing Then
                Dim oNew As Elmerio.TD.Interop.ReportBuilder.ReportExpression = Nothing
                oNew = myLine.GetFormula
                If Not oNew Is Nothing Then
                    If formula Is Nothing Then formula = New cReportFormula
                    formula.AttachMyFormula(oNew)
                    bResult = True
                End If
            End If

        Catch ex As Exception
            SalTrace.WriteLine("cReportLine", "AttachObjectFormula", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' The line creates the field; the new wrapper is returned through ByRef exactly as in
    ''' AttachField.
    ''' </summary>
    Public Function CreateField(ByRef field As cReportField) As Boolean
        Dim bResult As Boolean = False
        Try
            If Not myLine Is Nothing Then
                Dim oNew As Elmerio.TD.Interop.ReportBuilder.ReportField
                oNew = myLine.CreateField
                If Not oNew Is Nothing Then
                    If field Is Nothing Then field = New cReportField
                    field.AttachMe(oNew)
                    bResult = True
                End If
            End If

        Catch ex As Exception
            SalTrace.WriteLine("cReportLine", "CreateField", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' nCount is set only when a line is attached; otherwise it keeps the caller's value.
    ''' </summary>
    Public Function GetFieldCount(ByRef nCount As Long) As Boolean
        Dim bResult As Boolean = False
        Try
            If Not myLine Is Nothing Then
                nCount = myLine.GetFieldCount
                bResult = True
            End If
        Catch ex As Exception
            SalTrace.WriteLine("cReportLine", "GetFieldCount", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Copies only the formula's text onto the line and never keeps the wrapper; if GetText returns
    ''' False nothing is written and the result is False.
    ''' </summary>
    Public Function SetObjectFormula(ByVal formula As cReportFormula) As Boolean
        Dim bResult As Boolean = False
        Try
            If Not myLine Is Nothing Then
                Dim sText As String = String.Empty
                If formula.GetText(sText) Then
                    myLine.SetFormulaText(sText)
                    bResult = True
                End If
            End If
        Catch ex As Exception
            SalTrace.WriteLine("cReportLine", "SetObjectFormula", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult
    End Function


End Class

''' <summary>
''' Exposes one report variable's name and data type with the same Boolean-and-ByRef pattern as
''' cReportInput.
''' </summary>
Public Class cReportVariable
    Inherits Elmerio.TD.Runtime.Windows.SalFunClassBase
    Dim myVariable As Elmerio.TD.Interop.ReportBuilder.ReportVariable


    Friend Sub AttachMe(ByVal var As Elmerio.TD.Interop.ReportBuilder.ReportVariable)
        myVariable = var
    End Sub


    ''' <summary>
    ''' Unlike cReportInput, checks for an attached variable first, so an unbound wrapper returns
    ''' False without raising.
    ''' </summary>
    Public Function Destroy2() As Boolean
        Dim bResult As Boolean = False
        Try
            If Not myVariable Is Nothing Then
                myVariable.Destroy()
                myVariable = Nothing
                bResult = True
            End If
        Catch ex As Exception
            SalTrace.WriteLine("cReportVariable", "Destroy2", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' nDataType is assigned only when a variable is attached.
    ''' </summary>
    Public Function GetDataType(ByRef nDataType As Long) As Boolean
        Dim bResult As Boolean = False
        Try
            If Not myVariable Is Nothing Then
                nDataType = myVariable.GetDataType
                bResult = True
            End If
        Catch ex As Exception
            SalTrace.WriteLine("cReportVariable", "GetDataType", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' The interop GetName fills sName and its own Boolean becomes the result.
    ''' </summary>
    Public Function GetName(ByRef sName As String) As Boolean
        Dim bResult As Boolean = False
        Try
            If Not myVariable Is Nothing Then
                bResult = myVariable.GetName(sName)
            End If
        Catch ex As Exception
            SalTrace.WriteLine("cReportVariable", "GetName", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Returns the interop result; no range check on nDataType is done here.
    ''' </summary>
    Public Function SetDataType(ByVal nDataType As Long) As Boolean
        Dim bResult As Boolean = False
        Try
            If Not myVariable Is Nothing Then
                bResult = myVariable.SetDataType(nDataType)
            End If
        Catch ex As Exception
            SalTrace.WriteLine("cReportVariable", "SetDataType", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Returns the interop result for the rename.
    ''' </summary>
    Public Function SetName(ByVal sName As String) As Boolean
        Dim bResult As Boolean = False
        Try
            If Not myVariable Is Nothing Then
                bResult = myVariable.SetName(sName)
            End If
        Catch ex As Exception
            SalTrace.WriteLine("cReportVariable", "SetName", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult
    End Function

End Class

''' <summary>
''' Reads the system default printer into a cPrinter wrapper.
''' </summary>
Public Class cPrinters
    Inherits Elmerio.TD.Runtime.Windows.SalFunClassBase
    ''' <summary>
    ''' The body is empty, so the function returns False, the Boolean default.
    ''' </summary>
    Public Function Destroy2() As Boolean

    End Function

    ''' <summary>
    ''' GetDefault fills device, driver and port through ByRef; the values are then copied into
    ''' printer, which is allocated if the caller passed Nothing. If GetDefault throws, printer is
    ''' not touched.
    ''' </summary>
    Public Function GetDefaultPrinter(ByRef printer As cPrinter) As Boolean
        Dim bResult As Boolean = False
        Try
            Dim sDevice As String = String.Empty
            Dim sDriver As String = String.Empty
            Dim sPort As String = String.Empty
            SalPrinter.GetDefault(sDevice, sDriver, sPort)
            If printer Is Nothing Then printer = New cPrinter
            printer.sDevice = sDevice
            printer.sPort = sPort
            printer.sDriver = sDriver
            bResult = True
        Catch ex As Exception
            ' The method label written to the trace is the literal text shown here.
            SalTrace.WriteLine("cPrinters", "GetDefautPrinter", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bResult
    End Function

End Class

''' <summary>
''' Plain holder for device, port and driver strings; the setters store values as given, with no
''' validation.
''' </summary>
Public Class cPrinter
    Inherits Elmerio.TD.Runtime.Windows.SalFunClassBase
    ''' <summary>
    ''' Empty body, so it returns False.
    ''' </summary>
    Public Function Destroy2() As Boolean

    End Function

    ''' <summary>
    ''' These stay Nothing until set, for example by cPrinters.GetDefaultPrinter.
    ''' </summary>
    Dim m_sDevice As String
    Dim m_sPort As String
    Dim m_sDriver As String

    Public Property sDriver() As String
        Get
            Return m_sDriver
        End Get
        Set(ByVal Value As String)
            m_sDriver = Value
        End Set
    End Property

    Public Property sPort() As String
        Get
            Return m_sPort
        End Get
        Set(ByVal Value As String)
            m_sPort = Value
        End Set
    End Property

    Public Property sDevice() As String
        Get
            Return m_sDevice
        End Get
        Set(ByVal Value As String)
            m_sDevice = Value
        End Set
    End Property


End Class
