' Runs one report for the runtime through one of three engines, chosen by
' SalReport.currentReportingTool: a ReportBuilder OLE server, a Crystal Reports document, or a
' Microsoft RDL local report. The caller sets the Friend properties and calls SetInputVars and
' SetBindVars, then ExecuteAsync picks the engine path. Every path calls ExecuteReport, which
' builds a DataTable from the fields the report declares and maps input variables to columns. For
' Crystal and RDL, ExecuteReport then runs RunDataGatheringLoop, which pulls rows by sending
' SAM_Report messages to the driving window. For ReportBuilder the server pulls rows instead,
' through FetchFirst, FetchNext and FetchInputData events that are marshalled onto this window's
' dispatcher and answered with the same messages. Report variables set by the application live in
' myVariables and are copied into the trailing columns of each row.
Imports System.IO
Imports System.Xml
Imports System.Threading
Imports System.Drawing.Printing
Imports System.Windows
Imports System.Windows.Controls
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Windows
Imports Elmerio.TD.Interop
Imports CrystalDecisions.Shared
Imports Microsoft.Reporting.WinForms

''' <summary>
''' Inherits the runtime form so a ReportBuilder preview can be shown inside it. In this class only
''' Command carries an Implements clause for ISalReportWindow.
''' </summary>
Public Class SalReportWindow
    Inherits Elmerio.TD.Runtime.Windows.SalForm
    Implements ISalReportWindow


#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Subscribes to the WPF application's Exit event so that shutdown runs DestroyMe and quits the
    ''' shared ReportBuilder server. System.Windows.Application.Current must exist when the window
    ''' is constructed.
    ''' </summary>
    Public Sub New()

        'This call is required by the Windows Form Designer.

        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        AddHandler System.Windows.Application.Current.Exit, AddressOf OnApplicationExit

    End Sub


    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

        ' Managed cleanup runs only on an explicit Dispose. The finalizer path touches neither the
        ' report document nor the temporary file.
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
            ' DestroyMe may already have run from OnCloseForm. A second call sends no second
            ' SAM_ReportFinish and deletes no file, because both references were cleared.
            If m_bDestroyMe Then
                ' m_bDestroyMe is true only for a standalone preview window. When the preview is
                ' handed to a viewer template, this window closes without releasing the document
                ' it hosts.
                DestroyMe()
            End If
        End If

        ' The base form is disposed last, after the report resources this window owns have been
        ' released.
        MyBase.Dispose(disposing)

    End Sub
    ''' <summary>
    ''' The base close handling runs first, and the report document is then released only if this
    ''' window owns the preview.
    ''' </summary>
    Protected Overrides Sub OnCloseForm(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        MyBase.OnCloseForm(WindowsMsgArgs)
        ' The same ownership flag guards Dispose, so either path may reach DestroyMe first.
        If m_bDestroyMe Then
            DestroyMe()
        End If
    End Sub
    ''' <summary>
    ''' Sends SAM_ReportFinish to the driving window at most once, then deletes the temporary report copy.
    ''' </summary>
    Public Sub DestroyMe()
        ' SAM_ReportFinish is tied to an open ReportBuilder document. The Crystal and RDL paths
        ' send their own finish message and leave m_RB_Doc as Nothing, so for them this method
        ' only removes the temporary file.
        If m_RB_Doc IsNot Nothing Then
            If Not myDrivingWindow Is Nothing Then
                ' m_handle comes from Show and identifies this report to the handler, as it does
                ' in every SAM message this class sends.
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportFinish, m_handle, SalMsgParam.Zero)
                ' Clearing the driving window is what makes the finish message one-shot. The print
                ' paths in ExecuteReportBuilderInternal clear it the same way after sending their
                ' own finish.
                myDrivingWindow = Nothing
            End If
            ' Only the document reference is dropped here. The shared application object stays
            ' alive for other report windows until OnApplicationExit or
            ' ExecuteReportBuilderInternal quits it.
            If m_RB_App IsNot Nothing Then
                Try
                    m_RB_Doc = Nothing
                Catch ex As Exception
                End Try
            End If
        End If
        ' m_TempFile is the copy made by CopyReportFile. For a preview it is kept until this
        ' point, because the server still reads from it while the window is open.
        If Not m_TempFile Is Nothing Then
            ' File.Delete does nothing when the file is already gone, so a copy removed earlier by
            ' the open-failure path does not make this call throw.
            System.IO.File.Delete(m_TempFile)
            m_TempFile = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Handles application shutdown for this window. Each live window subscribed in its
    ''' constructor, so every one of them runs this handler on exit.
    ''' </summary>
    Private Sub OnApplicationExit(ByVal sender As Object, ByVal e As EventArgs)
        Me.DestroyMe()
        ' m_RB_App is Shared, so this quits the single server used by every report window, not
        ' only this one.
        If Not m_RB_App Is Nothing Then
            Try
                ' Quit can fail if the server is already gone. The error is swallowed so shutdown
                ' carries on.
                m_RB_App.Quit()
            Catch ex As Exception
            End Try
        End If
    End Sub
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        Me.Content = New Canvas
        Me.Width = 50.0
        Me.Height = 20.0
        Me.Left = -200
        Me.ControlBox = True
        Me.MaximizeBox = True
        Me.MinimizeBox = True
        Me.Resizable = True
        Me.FormBorderStyle = Wpf.Emulation.FormBorderStyle.Sizable
        Me.StartPosition = Wpf.Emulation.StartPosition.Manual
        Me.Name = "SalReportWindow"
        Me.Text = "Report Print"
        Me.ResumeLayout(False)

    End Sub

#End Region

    ''' <summary>
    ''' The open ReportBuilder document. Because it is declared WithEvents, each assignment unhooks
    ''' the Handles methods below from the old document and hooks them to the new one. Setting it to
    ''' Nothing stops FetchFirst, FetchNext, FetchInputData and GenerationNotify from reaching this
    ''' window.
    ''' </summary>
    Private WithEvents m_RB_Doc As ReportBuilder.Document

    ''' <summary>
    ''' Hosts the server's preview inside this window. It is created only when no viewer template is
    ''' configured.
    ''' </summary>
    Private myReportHost As ReportHost
    ''' <summary>
    ''' The File/View/Print menu built by InitializePreviewMenu. The menu handlers depend on the
    ''' order of its items.
    ''' </summary>
    Private myMenuPreview As Menu
    ''' <summary>
    ''' Docks the menu above the report host and becomes the window content for a standalone
    ''' preview.
    ''' </summary>
    Private myPanel As DockPanel

#Region "Public Methods"

    ''' <summary>
    ''' Shows the window and registers it with the runtime, so the id in m_handle exists before any
    ''' report message is sent.
    ''' </summary>
    Public Overrides Function Show(ByVal parentForm As ISalWindow) As ISalTopLevelWindow

        Dim MySelf As ISalTopLevelWindow = MyBase.Show(parentForm)
        ' m_handle is the wParam of every SAM_Report message. A message sent before Show carries
        ' 0.
        m_handle = Flat.SalWin.CreateWindowID(Me)

        Wpf.Emulation.Utils.FlushEvents()
        Return MySelf

    End Function


    Public Function AddRowOfDataToDataset(ByVal ParamArray newBinds() As Object) As Boolean

        Try
            ' Arguments must match the input variables one to one. With inputs "A,B,C", a call
            ' with two values sets the error flag and returns False, which then stops
            ' RunDataGatheringLoop at its next test.
            If newBinds.GetLength(0) <> myInputVars.GetLength(0) Then
                SalTrace.WriteLine("SalReport", "AddRowOfDataToDataset", _
                   "An incorrect number of bind variables was passed to the report.", _
                    TraceLevel.Warning)
                myReportErrorFlag = True
                Return False
            End If
            ' ReportBuilder keeps only the current row, because HandleFetchInputData answers only
            ' while the table holds exactly one row. Crystal and RDL keep every row, since the
            ' whole table is bound after the loop ends.
            If SalReport.currentReportingTool = SalReport.ReportingToolName.ReportBuilder Then
                myDataTable.Rows.Clear()
            End If
            ' A new row starts with every column DBNull. A skipped value therefore reaches the
            ' report as null.
            Dim newRow As DataRow = myDataTable.NewRow()
            Dim I As Integer
            Dim nBindType As System.Type
            For I = 0 To newBinds.GetUpperBound(0)
                ' A Nothing argument leaves its column DBNull.
                If Not newBinds(I) Is Nothing Then
                    nBindType = newBinds(I).GetType()
                    If nBindType Is GetType(String) Then
                        Dim bindString As String
                        ' Only CR-LF pairs are replaced, each with one space. "x" & CrLf & "y"
                        ' becomes "x y", while a lone CR or LF is kept.
                        If myStripCrLf Then
                            bindString = CStr(newBinds(I)).Replace(ControlChars.CrLf, " ")
                        Else
                            bindString = CStr(newBinds(I))
                        End If
                        ' myInputVarXRef maps the input position to the data column position that
                        ' CreateInputVarXRef found by name.
                        newRow.Item(myInputVarXRef(I)) = bindString
                    ElseIf nBindType Is GetType(Boolean) Then
                        ' Booleans are stored numerically: True becomes 1 and False becomes 0. The
                        ' cast to Long is needed because IIf returns Object.
                        newRow.Item(myInputVarXRef(I)) = CType(IIf(CType(newBinds(I), Boolean), 1, 0), Long)
                    ElseIf nBindType Is GetType(DateTime) Then
                        newRow.Item(myInputVarXRef(I)) = newBinds(I)
                    ElseIf nBindType Is GetType(Integer) Or nBindType Is GetType(Long) Or nBindType Is GetType(Decimal) Then
                        'check for numbers
                        newRow.Item(myInputVarXRef(I)) = newBinds(I)
                    ElseIf nBindType Is GetType(SalDate) Then
                        ' The runtime wrapper types are unwrapped. A wrapper holding null leaves
                        ' the column DBNull instead of storing a default value.
                        If Not CType(newBinds(I), SalDate).IsNull Then
                            newRow.Item(myInputVarXRef(I)) = CType(newBinds(I), SalDate).Value
                        End If
                    ElseIf nBindType Is GetType(SalLong) Then
                        If Not CType(newBinds(I), SalLong).IsNull Then
                            newRow.Item(myInputVarXRef(I)) = CType(newBinds(I), SalLong).Value
                        End If
                    ElseIf nBindType Is GetType(SalDecimal) Then
                        If Not CType(newBinds(I), SalDecimal).IsNull Then
                            newRow.Item(myInputVarXRef(I)) = CType(newBinds(I), SalDecimal).Value
                        End If
                    Else
                        ' Other types are stored as they are, so the DataColumn decides whether
                        ' the value fits. A value it rejects throws and ends up in the Catch
                        ' below.
                        newRow.Item(myInputVarXRef(I)) = newBinds(I)
                    End If
                End If
            Next
            ' Variables follow the input columns. Variable J goes to column myInputVars.Length +
            ' J, and every row repeats the variable values current when the row is added.
            If myVariablesFlag Then
                For I = 0 To myVariables.Length - 1
                    AddVariableToDataRow(newRow, I)
                Next
            End If
            ' The row is attached only after the variables are copied in, so a failure part way
            ' through leaves the table unchanged.
            myDataTable.Rows.Add(newRow)

        Catch ex As Exception
            ' A value the column cannot convert also lands here. The error flag stops the data
            ' gathering loop.
            SalTrace.WriteLine("SalReportWindow", "AddRowOfDataToDataset", ex.Message, TraceLevel.Warning)
            myReportErrorFlag = True
            Return False
        End Try
        Return True

    End Function

    ''' <summary>
    ''' ReportBuilder keeps variables inside the document, where code 4 marks a string variable
    ''' (CreateTableForReportBuilder maps 4 to String). The other engines keep a variable as a data
    ''' column after the input columns. Its value is held in myVariables at the column index minus
    ''' the input count: with 3 inputs, a variable in column 4 uses slot 1.
    ''' </summary>
    Public Function SetStringVar(ByVal varName As String, ByVal varValue As String) As Boolean

        Try
            If SalReport.currentReportingTool = SalReport.ReportingToolName.ReportBuilder Then
                ' A name match with the wrong type also returns Nothing, so a number variable
                ' passed here is reported as "Variable not found".
                Dim varX As Elmerio.TD.Interop.ReportBuilder.ReportVariable = GetReportBuilderVariable(varName, 4L)
                If Not varX Is Nothing Then
                    Return varX.SetValue(varValue)
                End If
                SalTrace.WriteLine("SalReportWindow", "SetStringVar", "Variable not found", TraceLevel.Warning)
                Return False
            End If

            ' Column names are created upper-case, and FindDataColumnPosition compares exactly, so
            ' the name must be upper-cased first.
            Dim varIndex As Integer = Me.FindDataColumnPosition(varName.ToUpper)
            If varIndex = -1 Then
                Return False
            End If
            ' Only a String column accepts this call. A name that belongs to an input column also
            ' fails this check unless that column is a string.
            If Not myDataTable.Columns(varIndex).DataType Is GetType(String) Then
                Return False
            End If

            ' The value is stored even before any row exists, so every row added later carries it.
            myVariables(varIndex - myInputVars.Length) = varValue

            ' myBeforeReportHeaderFlag is true only while RunDataGatheringLoop sends the first
            ' report notification. During that notification the value waits for later rows. At any
            ' other time the most recent row is patched too, so a value set while a row's
            ' notifications are handled appears on that row.
            If Not myBeforeReportHeaderFlag Then
                If myDataTable.Rows.Count > 0 Then
                    AddVariableToDataRow(myDataTable.Rows(myDataTable.Rows.Count - 1), varIndex - myInputVars.Length)
                End If
            End If
            Return True

        Catch ex As Exception
            ' After a logged exception, the function falls off its end and returns the default
            ' False.
            SalTrace.WriteLine("SalReportWindow", "SetStringVar", ex.Message, TraceLevel.Error)
        End Try
    End Function

    ''' <summary>
    ''' Reads a string variable back from the ReportBuilder document. The value comes through the
    ''' ByRef argument.
    ''' </summary>
    Public Function GetStringVar(ByVal varName As String, ByRef varValue As String) As Boolean

        Try
            If SalReport.currentReportingTool = SalReport.ReportingToolName.ReportBuilder Then
                Dim varX As Elmerio.TD.Interop.ReportBuilder.ReportVariable = GetReportBuilderVariable(varName, 4L)
                If Not varX Is Nothing Then
                    ' The document's GetValue fills varValue and decides the result.
                    Return varX.GetValue(varValue)
                End If
                SalTrace.WriteLine("SalReportWindow", "SetStringVar", "Variable not found", TraceLevel.Warning)
                Return False
            End If

            'No other reporting tool is supported here.
            SalTrace.WriteLine("SalReportWindow", "GetStringVar", "Current reporting tool is not supported.", TraceLevel.Error)
            Return False
        Catch ex As Exception
            ' Any exception leaves varValue as the caller passed it and returns the default False.
            SalTrace.WriteLine("SalReportWindow", "SetStringVar", ex.Message, TraceLevel.Error)
        End Try
    End Function

    ''' <summary>
    ''' ReportBuilder number variables have type code 3. The value is passed as text from
    ''' Decimal.ToString, so the current culture's decimal separator is used.
    ''' </summary>
    Public Function SetNumberVar(ByVal varName As String, ByVal varValue As SalDecimal) As Boolean

        Try
            If SalReport.currentReportingTool = SalReport.ReportingToolName.ReportBuilder Then
                Dim varX As Elmerio.TD.Interop.ReportBuilder.ReportVariable = GetReportBuilderVariable(varName, 3L)
                If Not varX Is Nothing Then
                    ' A SalDecimal that holds null is not checked here, and its Value is sent as
                    ' it stands.
                    Return varX.SetValue(varValue.Value.ToString)
                End If
                SalTrace.WriteLine("SalReportWindow", "SetNumberVar", "Variable not found", TraceLevel.Warning)
                Return False
            End If

            ' The table path requires a Decimal column. Crystal number fields and RDL
            ' System.Decimal fields both produce one.
            Dim varIndex As Integer = Me.FindDataColumnPosition(varName.ToUpper)
            If varIndex = -1 Then
                Return False
            End If
            ' Both SetNumberVar overloads accept only Decimal columns, so a column typed Int32 in
            ' an RDL field list rejects them.
            If Not myDataTable.Columns(varIndex).DataType Is GetType(Decimal) Then
                Return False
            End If

            ' The SalDecimal wrapper itself is stored. AddVariableToDataRow later unwraps it and
            ' writes DBNull when it holds null.
            myVariables(varIndex - myInputVars.Length) = varValue

            ' The same rule as in SetStringVar decides whether the most recent row is patched
            ' right away.
            If Not myBeforeReportHeaderFlag Then
                If myDataTable.Rows.Count > 0 Then
                    AddVariableToDataRow(myDataTable.Rows(myDataTable.Rows.Count - 1), varIndex - myInputVars.Length)
                End If
            End If
            Return True

        Catch ex As Exception
            SalTrace.WriteLine("SalReportWindow", "SetNumberVar", ex.Message, TraceLevel.Error)
        End Try
    End Function

    ''' <summary>
    ''' The SalLong overload works the same way and also targets Decimal columns. The Long value is
    ''' converted to Decimal when it is copied into the row.
    ''' </summary>
    Public Function SetNumberVar(ByVal varName As String, ByVal varValue As SalLong) As Boolean

        Try
            If SalReport.currentReportingTool = SalReport.ReportingToolName.ReportBuilder Then
                Dim varX As Elmerio.TD.Interop.ReportBuilder.ReportVariable = GetReportBuilderVariable(varName, 3L)
                If Not varX Is Nothing Then
                    ' The Long is sent as text, so variables of type code 3 accept both overloads.
                    Return varX.SetValue(varValue.Value.ToString)
                End If
                SalTrace.WriteLine("SalReportWindow", "SetNumberVar", "Variable not found", TraceLevel.Warning)
                Return False
            End If

            Dim varIndex As Integer = Me.FindDataColumnPosition(varName.ToUpper)
            If varIndex = -1 Then
                Return False
            End If
            If Not myDataTable.Columns(varIndex).DataType Is GetType(Decimal) Then
                Return False
            End If

            ' The SalLong wrapper is kept, and AddVariableToDataRow unwraps it for each row it
            ' fills.
            myVariables(varIndex - myInputVars.Length) = varValue

            If Not myBeforeReportHeaderFlag Then
                If myDataTable.Rows.Count > 0 Then
                    AddVariableToDataRow(myDataTable.Rows(myDataTable.Rows.Count - 1), varIndex - myInputVars.Length)
                End If
            End If
            Return True


        Catch ex As Exception
            SalTrace.WriteLine("SalReportWindow", "SetNumberVar", ex.Message, TraceLevel.Error)
        End Try
    End Function

    ''' <summary>
    ''' Reads a number variable from the ReportBuilder document. The server returns it as text,
    ''' which is parsed here.
    ''' </summary>
    Public Function GetNumberVar(ByVal varName As String, ByRef varValue As SalDecimal) As Boolean

        Try
            If SalReport.currentReportingTool = SalReport.ReportingToolName.ReportBuilder Then
                Dim varX As Elmerio.TD.Interop.ReportBuilder.ReportVariable = GetReportBuilderVariable(varName, 3L)
                If Not varX Is Nothing Then
                    Dim strValue As String = vbNullString
                    varX.GetValue(strValue)
                    Dim decValue As Decimal
                    ' NumberStyles.Any with a Nothing provider parses in the current culture,
                    ' accepting signs, thousands separators and currency symbols. "1,234.50" gives
                    ' 1234.50 under a culture that uses a comma as group separator.
                    If Not String.IsNullOrEmpty(strValue) AndAlso Decimal.TryParse(strValue, System.Globalization.NumberStyles.Any, Nothing, decValue) Then
                        varValue.Value = decValue
                        Return True
                    Else
                        ' Empty or unparsable text returns False and leaves varValue untouched.
                        Return False
                    End If
                End If
                SalTrace.WriteLine("SalReportWindow", "GetNumberVar", "Variable not found", TraceLevel.Warning)
                Return False
            End If

            'No other reporting tool is supported here.
            SalTrace.WriteLine("SalReportWindow", "GetNumberVar", "Current reporting tool is not supported.", TraceLevel.Error)
            Return False
        Catch ex As Exception
            SalTrace.WriteLine("SalReportWindow", "SetNumberVar", ex.Message, TraceLevel.Error)
        End Try
    End Function

    ''' <summary>
    ''' ReportBuilder datetime variables have type code 1. The value is sent as
    ''' SalDate.Value.ToString(), in the current culture's default format.
    ''' </summary>
    Public Function SetDateTimeVar(ByVal varName As String, ByVal varValue As SalDate) As Boolean

        Try
            If SalReport.currentReportingTool = SalReport.ReportingToolName.ReportBuilder Then
                Dim varX As Elmerio.TD.Interop.ReportBuilder.ReportVariable = GetReportBuilderVariable(varName, 1L)
                If Not varX Is Nothing Then
                    ' A SalDate that holds null is not checked before its Value is formatted.
                    Return varX.SetValue(varValue.Value.ToString())
                End If
                SalTrace.WriteLine("SalReportWindow", "SetDateTimeVar", "Variable not found", TraceLevel.Warning)
                Return False
            End If
        Catch ex As Exception
            SalTrace.WriteLine("SalReportWindow", "SetDateTimeVar", ex.Message, TraceLevel.Error)
            Return False
        End Try
        'Add for use in CrystalReports (and potentially MSReports)
        Dim varIndex As Integer = Me.FindDataColumnPosition(varName.ToUpper)
        ' Only the ReportBuilder branch sits inside the Try. Exceptions on this table path, such
        ' as a column type lookup failing, propagate to the caller.
        If varIndex = -1 Then
            Return False
        End If
        ' Only DateTime columns accept this value.
        If Not myDataTable.Columns(varIndex).DataType Is GetType(DateTime) Then
            Return False
        End If

        ' The SalDate wrapper is stored. A null SalDate becomes DBNull when it is copied into a
        ' row.
        myVariables(varIndex - myInputVars.Length) = varValue

        If Not myBeforeReportHeaderFlag Then
            If myDataTable.Rows.Count > 0 Then
                AddVariableToDataRow(myDataTable.Rows(myDataTable.Rows.Count - 1), varIndex - myInputVars.Length)
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads a datetime variable from the ReportBuilder document and tries three parses in turn,
    ''' because the server's text format varies.
    ''' </summary>
    Public Function GetDateTimeVar(ByVal varName As String, ByRef varValue As SalDate) As Boolean

        Try
            If SalReport.currentReportingTool = SalReport.ReportingToolName.ReportBuilder Then
                Dim varX As Elmerio.TD.Interop.ReportBuilder.ReportVariable = GetReportBuilderVariable(varName, 1L)
                If Not varX Is Nothing Then

                    Dim strValue As String = vbNullString
                    varX.GetValue(strValue)

                    ' An empty string means the variable has no value. The call returns False
                    ' without changing varValue.
                    If String.IsNullOrEmpty(strValue) Then
                        Return False
                    End If

                    Dim dateValue As DateTime
                    ' The first parse uses the current culture. NoCurrentDateDefault makes a
                    ' time-only string take the date 1/1/0001 instead of today.
                    Dim parsedSuccessfully As Boolean = DateTime.TryParse(strValue, Nothing, System.Globalization.DateTimeStyles.NoCurrentDateDefault, dateValue)

                    If Not parsedSuccessfully Then
                        'There's a bug in .net 2.0 sp1 (maybe others) where if milliseconds 
                        'are zero in a date time value, ReportBuilder trims it down to 
                        'a 17-digit datetime string (without milliseconds). We'll try a less
                        'restrictive parse if it originally didn't parse.
                        parsedSuccessfully = DateTime.TryParseExact(strValue, "yyyy-MM-dd-HH.mm.ss.ffffff", Nothing, System.Globalization.DateTimeStyles.NoCurrentDateDefault, _
                            dateValue)

                        'If the milliseconds are non zero, they may be shown in less than 6 digits.
                        If Not parsedSuccessfully Then
                            parsedSuccessfully = DateTime.TryParseExact(strValue, _
                                "yyyy-MM-dd-HH.mm.ss", Nothing, System.Globalization.DateTimeStyles.NoCurrentDateDefault, dateValue)
                        End If

                        If Not parsedSuccessfully Then
                            SalTrace.WriteLine("SalReportWindow", "GetDateTimeVar", "Failed to parse datetime string: " & strValue, TraceLevel.Warning)
                            Return False
                        End If
                    End If

                    ' varValue is changed only after one of the three parses succeeds.
                    varValue.Value = dateValue
                    Return True
                End If
                SalTrace.WriteLine("SalReportWindow", "GetDateTimeVar", "Variable not found", TraceLevel.Warning)
                Return False
            End If

            'No other reporting tool is supported here.
            SalTrace.WriteLine("SalReportWindow", "GetDateTimeVar", "Current reporting tool is not supported.", TraceLevel.Error)
            Return False
        Catch ex As Exception
            SalTrace.WriteLine("SalReportWindow", "GetDateTimeVar", ex.Message, TraceLevel.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sets an image variable. For ReportBuilder the value must be a string of single-byte
    ''' characters holding the image bytes. The other engines expect a byte array that goes into a
    ''' Byte() or Object column.
    ''' </summary>
    Public Function SetObjectVar(ByVal varName As String, ByVal varValue As Object) As Boolean

        Try
            Dim varFile As Boolean = False
            If SalReport.currentReportingTool = SalReport.ReportingToolName.ReportBuilder Then
                Dim varX As Elmerio.TD.Interop.ReportBuilder.ReportVariable = GetReportBuilderVariable(varName, 5L)
                If Not varX Is Nothing Then
                    ' The value must be a string here. A byte array makes CType throw, and the
                    ' Catch below returns False.
                    Dim varBMPText As String = CType(varValue, String)
                    Dim varBMPArray() As Byte = {0}
                    ' An empty or Nothing string sets nothing and returns False.
                    If varBMPText Is Nothing Or varBMPText = String.Empty Then
                        Return False
                    End If
                    ReDim varBMPArray(varBMPText.Length)
                    Dim I As Integer
                    For I = 0 To varBMPText.Length - 1
                        ' Each character becomes one byte. A character above 255 makes
                        ' Convert.ToByte throw an OverflowException, which ends in the Catch below
                        ' with False.
                        varBMPArray(I) = Convert.ToByte(varBMPText(I))
                    Next

                    Dim varStream As New MemoryStream(varBMPArray, 0, varBMPArray.Length)
                    ' Image.FromStream decodes the bytes. Bytes that are not an image throw, and
                    ' the call returns False.
                    Dim varImage As System.Drawing.Image = System.Drawing.Image.FromStream(varStream)
                    'We can't write in "Program Files\..." due to vista,
                    ' so let's place this image in the user's temp directory instead.
                    'The file is deleted after SetValue() is called.
                    Dim varImageFile As String = _
                        Path.GetTempPath() & Guid.NewGuid.ToString & ".bmp"
                    varImage.Save(varImageFile)
                    ' The server receives a file path instead of bytes, so the image has to be on
                    ' disk while SetValue runs.
                    Dim rc As Boolean = varX.SetValue(varImageFile)
                    ' The file is deleted as soon as SetValue returns, so the server must read it
                    ' during that call.
                    File.Delete(varImageFile)
                    Return rc
                End If
                SalTrace.WriteLine("SalReportWindow", "SetObjectVar", "Variable not found", TraceLevel.Warning)
                Return False
            End If
        Catch ex As Exception
            SalTrace.WriteLine("SalReportWindow", "SetObjectVar", ex.Message, TraceLevel.Error)
            Return False
        End Try

        ' The table path lies outside the first Try. A name lookup error here propagates to the
        ' caller.
        Dim varPos As Integer = FindDataColumnPosition(varName.ToUpper)
        If varPos = -1 Then
            Return False
        End If
        ' Object columns come from ReportBuilder type code 5, and Byte() columns from Crystal blob
        ' fields.
        If Not (myDataTable.Columns(varPos).DataType Is GetType(Byte()) OrElse myDataTable.Columns(varPos).DataType Is GetType(Object)) Then
            Return False
        End If

        Dim destBytes() As Byte
        Try
            ' A non-byte-array value throws InvalidCastException. The outer Catch logs it, and the
            ' function returns the default False.
            destBytes = CType(varValue, Byte())    'vb .net byte array
            ' Decoding the image is optional. If the bytes are not a bitmap, the original bytes
            ' are stored unchanged.
            Try
                'The following was added for CR so that saved bitmap appears properly in the report
                'With the old ActiveX component, saving as GIF was handled under the hood.
                Dim varStream As New MemoryStream(CType(varValue, Byte()))
                ' New Bitmap reads the image from the stream. The bytes replace destBytes only
                ' after they are re-encoded as BMP.
                Dim varImage As System.Drawing.Bitmap = New System.Drawing.Bitmap(varStream)

                If varImage.RawFormat.GetType() Is System.Drawing.Imaging.ImageFormat.Gif.GetType() Then  'GIF in dbase but not supported by CR
                    varStream = New MemoryStream()
                    varImage.Save(varStream, System.Drawing.Imaging.ImageFormat.Bmp)           'placed if required by CR
                    destBytes = varStream.ToArray()
                End If
            Catch
            End Try

            'Set the value of the variable in the collection for CR usage (but can also be used by mstools)
            myVariables(varPos - myInputVars.Length) = destBytes

            If Not myBeforeReportHeaderFlag Then
                If myDataTable.Rows.Count > 0 Then
                    AddVariableToDataRow(myDataTable.Rows(myDataTable.Rows.Count - 1), varPos - myInputVars.Length)
                End If
            End If
            Return True
        Catch ex As Exception
            SalTrace.WriteLine("SalReportWindow", "SetObjectVar", ex.Message, TraceLevel.Error)
        End Try

    End Function


    ''' <summary>
    ''' Looks up a document variable by name and type code. Names come from the comma-separated list
    ''' returned by GetVariables, and the comparison is exact and case-sensitive.
    ''' </summary>
    Private Function GetReportBuilderVariable(ByVal varName As String, ByVal varType As Long) _
        As Elmerio.TD.Interop.ReportBuilder.ReportVariable

        Dim returnVariable As Elmerio.TD.Interop.ReportBuilder.ReportVariable = Nothing
        Try
            ' Without an open document, every variable lookup fails.
            If m_RB_Doc IsNot Nothing Then
                Dim cReturn As Integer = 0
                'Getting the list of all the variables present in the rpt file
                Dim aiVariables As String = String.Empty
                ' The server fills aiVariables with the names. A result of zero or less is treated
                ' as no variables.
                cReturn = m_RB_Doc.GetVariables(aiVariables)
                If cReturn > 0 Then
                    'varName loop and get the user.
                    For Each _varName As String In aiVariables.Split(","c)
                        If _varName = varName Then
                            Dim currentVariable As Object = m_RB_Doc.GetVariableFromName(varName)
                            ' The type check uses the same codes as ColumnType: 1 datetime, 3
                            ' number, 4 string, 5 object. A variable of any other type is never
                            ' returned.
                            If currentVariable IsNot Nothing AndAlso _
                                CType(currentVariable, Elmerio.TD.Interop.ReportBuilder.ReportVariable).GetDataType() = varType Then
                                returnVariable = currentVariable
                            End If
                            ' The search stops at the first name match even when its type differs,
                            ' so a later entry with the same name is never tried.
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            SalTrace.WriteLine("SalReportWindow", "GetReportBuilderVariable", ex.Message, TraceLevel.Error)
        End Try
        Return returnVariable
    End Function


    Public Function DlgOptions(ByVal newCaption As String, ByVal newLine1 As String, ByVal newLine2 As String, ByVal newDocName As String) As Boolean

    End Function

    ''' <summary>
    ''' Runs ResetPreview on a worker thread while this thread pumps messages every 50 ms. Server
    ''' callbacks marshalled onto this window's dispatcher keep running while the caller waits.
    ''' Always returns True.
    ''' </summary>
    Public Function Reset() As Boolean
        Dim workerThread As Thread = Nothing
        workerThread = New Thread(AddressOf Me.ExecuteResetInternal)
        workerThread.Name = "TDReportsReset"
        workerThread.Start()

        While workerThread.IsAlive
            Thread.Sleep(50)
            'We include a msg dispatcher inside of the thread spin loop
            'to enhance the runtime's handling of window callback event processing.
            System.Windows.Forms.Application.DoEvents()
        End While
        Return True
    End Function

    ''' <summary>
    ''' Worker body for Reset. Without an open document it does nothing.
    ''' </summary>
    Private Sub ExecuteResetInternal()
        If (Not m_RB_Doc Is Nothing) Then
            m_RB_Doc.ResetPreview()
        End If
    End Sub

    ''' <summary>
    ''' Reads the printer settings through ByRef arguments. Crystal and RDL read them from the
    ''' report viewer form: the configured template, or a new form when none is set. ReportBuilder
    ''' reads them from the open document.
    ''' </summary>
    Public Function GetPrinterSettings(ByRef printerName As String, ByRef orientation As Long, _
        ByRef paperType As Long, ByRef width As Long, ByRef height As Long) As Boolean
        If SalReport.currentReportingTool <> SalReport.ReportingToolName.ReportBuilder Then
            Dim myForm As SalReportViewer
            If SalReport.ReportViewerTemplate Is Nothing Then
                myForm = New SalReportViewer
            Else
                myForm = CType(SalReport.ReportViewerTemplate, SalReportViewer)
            End If
            ' The viewer form's result is not checked, and this path returns True.
            myForm.GetPrinterSettings(printerName, orientation, paperType, width, height)
        ElseIf Not (m_RB_Doc Is Nothing) Then
            ' Without an open document the ReportBuilder path returns False.
            Return m_RB_Doc.GetPrinterSettings(printerName, orientation, paperType, width, height)
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Mirrors GetPrinterSettings but writes the settings. For ReportBuilder the Long arguments are
    ''' narrowed to Integer, which throws an OverflowException for values outside the Integer range.
    ''' </summary>
    Public Function SetPrinterSettings(ByVal printerName As String, ByVal orientation As Long, _
        ByVal paperType As Long, ByVal width As Long, ByVal height As Long) As Boolean
        If SalReport.currentReportingTool <> SalReport.ReportingToolName.ReportBuilder Then
            Dim myForm As SalReportViewer
            If SalReport.ReportViewerTemplate Is Nothing Then
                myForm = New SalReportViewer
            Else
                myForm = CType(SalReport.ReportViewerTemplate, SalReportViewer)
            End If
            ' Settings go to the same form instance that ExecuteMicrosoftRDL and
            ' ExecuteCrystalReports use when a viewer template is set.
            myForm.SetPrinterSettings(printerName, orientation, paperType, width, height)
        ElseIf Not (m_RB_Doc Is Nothing) Then
            ' The server's numeric result becomes a Boolean: any non-zero value is True.
            Return CType(m_RB_Doc.SetPrinterSettings(printerName, CType(orientation, Integer), _
                CType(paperType, Integer), CType(width, Integer), CType(height, Integer)), Boolean)
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Selects a paper tray for a page. The page number is narrowed to Integer for the
    ''' ReportBuilder document.
    ''' </summary>
    Public Function SetPrinterTray(ByVal page As Long, ByVal trayName As String) As Boolean
        If SalReport.currentReportingTool <> SalReport.ReportingToolName.ReportBuilder Then
            Dim myForm As SalReportViewer
            If SalReport.ReportViewerTemplate Is Nothing Then
                myForm = New SalReportViewer
            Else
                myForm = CType(SalReport.ReportViewerTemplate, SalReportViewer)
            End If
            myForm.SetPrinterTray(page, trayName)
        ElseIf Not (m_RB_Doc Is Nothing) Then
            SalTrace.WriteLine("SalReportWindow", "SetPrinterTray", _
                "Call OLE server", TraceLevel.Error)
            ' This is the only path that returns the server's answer. Every other path ends at the
            ' final Return False.
            Return m_RB_Doc.SetPrinterTray(CType(page, Integer), trayName)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Shared helper that asks the shared ReportBuilder server to describe a report file, starting
    ''' the server if needed.
    ''' </summary>
    Public Shared Function GetFileInfo(ByVal reportName As String, ByRef fileDesc As String) As Boolean
        ' If the server cannot start, fileDesc is cleared and the call fails; StartRBServer has
        ' already shown the error.
        If Not StartRBServer() Then
            fileDesc = String.Empty
            Return False
        End If

        Dim tmpreportName As String = reportName
        ' The server overwrites the string it is given, so a copy is passed and the caller's
        ' reportName stays unchanged.
        If m_RB_App.GetFileInfo(tmpreportName) Then
            fileDesc = tmpreportName
            Return True
        End If

        ' On failure the caller always gets an empty description, never the report name.
        fileDesc = String.Empty
        Return False
    End Function

#End Region 'Public Methods

#Region "Internal Properties"

    ''' <summary>
    ''' Output format for PrintToFile. It is cast to Integer for the server. RBPrintFormat.usePDF
    ''' selects SavePagesAsPDF with the font, image, embed and suppress options.
    ''' </summary>
    Private myRBPrintFormat As RBPrintFormat
    Friend Property ReportBuildPrintFormat() As RBPrintFormat
        Get
            Return myRBPrintFormat
        End Get
        Set(ByVal Value As RBPrintFormat)
            myRBPrintFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' Page range used only when bit 0 of PrintOptions is set.
    ''' </summary>
    Private myFirstPage, myLastPage As SalLong
    Friend Property FirstPage() As SalLong
        Get
            Return myFirstPage
        End Get
        Set(ByVal Value As SalLong)
            myFirstPage = Value
        End Set
    End Property

    Friend Property LastPage() As SalLong
        Get
            Return myLastPage
        End Get
        Set(ByVal Value As SalLong)
            myLastPage = Value
        End Set
    End Property

    ''' <summary>
    ''' PrintOptions and PrintCopies are usually filled together through PrintParams or
    ''' PrintParams1.
    ''' </summary>
    Private myPrintOptions, myPrintCopies As SalLong
    ''' <summary>
    ''' Setting this also updates m_bPrintRange, which ReportBuilder printing reads.
    ''' </summary>
    Friend Property PrintOptions() As SalLong
        Get
            Return myPrintOptions
        End Get
        Set(ByVal Value As SalLong)
            myPrintOptions = Value
            ' Only bit 0 counts. Values 1 and 3 select a page range, while 0 and 2 do not.
            If (myPrintOptions.Value And 1) = 1 Then
                m_bPrintRange = True
            Else
                m_bPrintRange = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copy count for ReportBuilder Print and for Crystal Print. It is narrowed to Integer for
    ''' Crystal.
    ''' </summary>
    Friend Property PrintCopies() As SalLong
        Get
            Return myPrintCopies
        End Get
        Set(ByVal Value As SalLong)
            myPrintCopies = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed as the draft flag to ReportBuilder Print.
    ''' </summary>
    Private myPrintDraft As Boolean
    Friend Property PrintDraft() As Boolean
        Get
            Return myPrintDraft
        End Get
        Set(ByVal Value As Boolean)
            myPrintDraft = Value
        End Set
    End Property

    ''' <summary>
    ''' The output each engine path produces. TableView and Preview are always handled together.
    ''' </summary>
    Friend Enum ReportAct
        TableView = 0
        TablePrint = 1
        Preview = 2
        Print = 3
        PrintToFile = 4
    End Enum

    ''' <summary>
    ''' Chooses the branch in ExecuteMicrosoftRDL, ExecuteCrystalReports and
    ''' ExecuteReportBuilderInternal, and decides whether ExecuteReportBuilder turns this window
    ''' into a preview.
    ''' </summary>
    Private myReportAction As ReportAct
    Friend Property ReportAction() As ReportAct
        Get
            Return myReportAction
        End Get
        Set(ByVal Value As ReportAct)
            myReportAction = Value
        End Set
    End Property

    ''' <summary>
    ''' Target path for ReportBuilder PrintToFile. An existing file at that path is deleted before
    ''' the pages are saved.
    ''' </summary>
    Private myOutputFile As String
    Friend Property OutputFile() As String
        Get
            Return myOutputFile
        End Get
        Set(ByVal Value As String)
            myOutputFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Packs the print request as four numbers: 0 options, 1 first page, 2 last page, 3 copies. The
    ''' array needs at least four elements.
    ''' </summary>
    Private myPrintParams As SalNumericArray(Of SalDecimal)
    Friend Property PrintParams() As SalNumericArray(Of SalDecimal)
        Get
            Return myPrintParams
        End Get
        Set(ByVal Value As SalNumericArray(Of SalDecimal))
            myPrintParams = Value
            ' Assigning through the property, not the field, keeps m_bPrintRange in step.
            Me.PrintOptions = CType(Value(0), SalLong)
            myFirstPage = CType(Value(1), SalLong)
            myLastPage = CType(Value(2), SalLong)
            myPrintCopies = CType(Value(3), SalLong)
        End Set
    End Property

    ''' <summary>
    ''' Same four-element layout with Long values. It does not update myPrintParams, which Crystal
    ''' TablePrint reads, so that branch does not see values set here.
    ''' </summary>
    Private myPrintParams1 As SalNumericArray(Of Long)
    Friend Property PrintParams1() As SalNumericArray(Of Long)
        Get
            Return myPrintParams1
        End Get
        Set(ByVal Value As SalNumericArray(Of Long))
            myPrintParams1 = Value
            ' The Long element is converted to SalLong, and the property setter again updates
            ' m_bPrintRange.
            Me.PrintOptions = CType(Value(0), SalLong)
            myFirstPage = CType(Value(1), SalLong)
            myLastPage = CType(Value(2), SalLong)
            myPrintCopies = CType(Value(3), SalLong)
        End Set
    End Property

    ''' <summary>
    ''' Narrowed to Integer, which throws an OverflowException outside that range. Passed only to
    ''' SavePagesAsPDF.
    ''' </summary>
    Friend WriteOnly Property FontOption() As Long
        Set(ByVal Value As Long)
            m_nFontOption = CType(Value, Integer)
        End Set
    End Property

    ''' <summary>
    ''' Narrowed to Integer and used only by SavePagesAsPDF.
    ''' </summary>
    Friend WriteOnly Property ImageOption() As Long
        Set(ByVal Value As Long)
            m_nImageOption = CType(Value, Integer)
        End Set
    End Property

    ''' <summary>
    ''' Any non-zero value turns embedding on for SavePagesAsPDF.
    ''' </summary>
    Friend WriteOnly Property Embed() As Long
        Set(ByVal Value As Long)
            If Value = 0 Then
                m_bEmbed = False
            Else
                m_bEmbed = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Any non-zero value turns suppression on for SavePagesAsPDF.
    ''' </summary>
    Friend WriteOnly Property Suppress() As Long
        Set(ByVal Value As Long)
            If Value = 0 Then
                m_bSuppress = False
            Else
                m_bSuppress = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Checked by the data gathering loop and by the Crystal and RDL output steps. While it is set,
    ''' no further rows are fetched and no output is produced.
    ''' </summary>
    Private myCancelledFlag As Boolean = False
    Friend ReadOnly Property Cancelled() As Boolean
        Get
            Return myCancelledFlag
        End Get
    End Property

    ''' <summary>
    ''' Receives every SAM_Report message. Grid reports cast it to ISalGrid, and SetBindVars needs
    ''' it set beforehand. The print paths clear it after the final SAM_ReportFinish.
    ''' </summary>
    Private myDrivingWindow As ISalWindow
    Friend Property DrivingWindow() As ISalWindow
        Get
            Return myDrivingWindow
        End Get
        Set(ByVal Value As ISalWindow)
            myDrivingWindow = Value
        End Set
    End Property

    ''' <summary>
    ''' ExecuteReport resets this flag, and any failed step sets it. Once set, it stops row
    ''' gathering and skips the Crystal and RDL output.
    ''' </summary>
    Private myReportErrorFlag As Boolean
    Friend ReadOnly Property ErrorFlag() As Boolean
        Get
            Return myReportErrorFlag
        End Get
    End Property

    ''' <summary>
    ''' Holds SalReport.RPT_ErrBind after a bind failure, 9 after a column count mismatch, and 3
    ''' after a column type mismatch in a grid report.
    ''' </summary>
    Private myErrorNumber As Integer
    Friend ReadOnly Property ErrorNumber() As Integer
        Get
            Return myErrorNumber
        End Get
    End Property

    ''' <summary>
    ''' Crystal document for the run. It must be set before ExecuteCrystalReports, because the table
    ''' schema, groups and parameters are read from it.
    ''' </summary>
    Private myReportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument
    Friend Property ReportDocument() As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Get
            Return myReportDocument
        End Get
        Set(ByVal Value As CrystalDecisions.CrystalReports.Engine.ReportDocument)
            myReportDocument = Value
        End Set
    End Property

    ''' <summary>
    ''' StandardReport gets its rows from the driving window through fetch messages. GridReport
    ''' reads them directly from the grid's columns, row by row.
    ''' </summary>
    Public Enum ReportTypeEnum
        StandardReport = 0
        GridReport = 1
    End Enum
    ''' <summary>
    ''' Must be set before SetInputVars, which parses the input list differently for each report
    ''' type.
    ''' </summary>
    Private myReportType As ReportTypeEnum
    Friend Property ReportType() As ReportTypeEnum
        Get
            Return myReportType
        End Get
        Set(ByVal Value As ReportTypeEnum)
            myReportType = Value
        End Set
    End Property
    ''' <summary>
    ''' When True, string bind values have each CR-LF pair replaced by a space before they are
    ''' stored.
    ''' </summary>
    Private myStripCrLf As Boolean
    Friend Property StripCrLf() As Boolean
        Get
            Return myStripCrLf
        End Get
        Set(ByVal Value As Boolean)
            myStripCrLf = Value
        End Set
    End Property

#End Region 'Internal Properties


#Region "Internal Methods"
    ''' <summary>
    ''' Parses the comma-separated input list. Spaces, tabs and CR-LF pairs are removed and the text
    ''' is upper-cased, so " a,\tb " becomes {"A","B"}. A trailing comma yields an empty last name.
    ''' </summary>
    Friend Sub SetInputVars(ByVal newInputVars As String)

        ' An empty list leaves myInputVarXRef as it was. CreateInputVarXRef skips its work when
        ' the array is Nothing.
        If newInputVars.Length = 0 Then
            myInputVars = New String() {}
        Else
            'Strip blanks, tabs and line breaks.
            newInputVars = newInputVars.Replace(" ", "")
            newInputVars = newInputVars.Replace(ControlChars.Tab, "")
            newInputVars = newInputVars.Replace(ControlChars.CrLf, "")
            newInputVars = newInputVars.ToUpper()


            ' Split always returns at least one element. A string of only blanks therefore becomes
            ' one empty name, which the test below catches.
            myInputVars = newInputVars.Split(","c)

            ' Standard reports only size the cross-reference here. CreateInputVarXRef fills it
            ' later, once the data table exists.
            If myReportType = ReportTypeEnum.StandardReport OrElse newInputVars.Length = 0 Then
                ReDim myInputVarXRef(myInputVars.GetUpperBound(0))
            Else

                Dim I As Integer
                ' For a grid report each entry is a 1-based-looking column number such as "2,5",
                ' not a name. Non-numeric text makes CInt throw.
                ReDim myGridSourceCols(myInputVars.GetUpperBound(0))
                For I = 0 To myInputVars.GetUpperBound(0)
                    ' The driving window must already be set and must be a grid, because the
                    ' source columns are captured here.
                    myGridSourceCols(I) = CType(myDrivingWindow, ISalGrid).ColumnHandler(CInt(myInputVars(I)))
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' ":a,:b" becomes {"a", "b"}. In EvalAtRuntime mode the getter delegate is built here, so
    ''' DrivingWindow must be set first; without it the delegate stays Nothing.
    ''' </summary>
    Friend Sub SetBindVars(ByVal newBindVars As String)

        ' Every colon is removed, not only the leading ones.
        newBindVars = newBindVars.Replace(":", "")
        Dim m As System.Reflection.Module

        ' With no bind variables, the arrays sized from myBindVars later have zero length.
        If newBindVars.Length = 0 Then
            myBindVars = New String() {}
        Else
            ' Names keep their case, and no blanks are stripped, unlike in SetInputVars.
            myBindVars = newBindVars.Split(","c)
            Try
                ' In any other binding mode no delegate is built. The application's
                ' SAM_ReportFetchNext handler must then call AddRowOfDataToDataset itself.
                If SalReport.BindingMode = EvalBindingMode.EvalAtRuntime AndAlso Not myDrivingWindow Is Nothing Then
                    m = myDrivingWindow.GetType.Module
                    ' The evaluator gets the module of the driving window's type, together with a
                    ' context around that window.
                    myGetDataArrayDelegate = SalEvaluator.BuildGetDataArrayDelegate(myBindVars, New SalContext(myDrivingWindow), m)
                End If
            Catch ex As Exception
                ' RPT_ErrBind is recorded, and the exception still reaches the caller.
                myErrorNumber = SalReport.RPT_ErrBind
                Throw
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Creates a ReportBuilder template for a grid report: one input per captured grid column, each
    ''' typed from its column class. The result is exported to SalReport.ReportPath.
    ''' </summary>
    Friend Sub CreateTemplate()
        ' Every error is swallowed. The caller can only tell that this failed by the missing or
        ' unchanged template file.
        Try
            'Create the Report Builder Template based on Input Variables in xml file
            Dim myApp As New ReportBuilder.Application
            ' A private application instance is used instead of the shared server, and the Finally
            ' quits it again.
            Try
                Dim reportPath As String = SalReport.ReportPath
                Dim myDocs As ReportBuilder.Documents = myApp.Documents
                Dim myDoc As ReportBuilder.Document = myDocs.Add
                ' Inputs can be inserted only while the new document is in design mode.
                myDoc.SetDesignMode(True)
                Dim I As Integer

                If myDoc.CreateReportSkeleton Then
                    'Associate the bind variables with the corresponding columns in the data grid
                    Dim id As Integer = 0
                    ' myGridSourceCols is filled by SetInputVars for grid reports only. If it is
                    ' Nothing, the loop throws and the error is swallowed.
                    For I = 0 To myGridSourceCols.GetUpperBound(0)
                        Dim myColumn As SalColumn = myGridSourceCols(I)
                        Dim columnType As System.Type = myColumn.GetType
                        ' The title is the column title plus its 1-based position, so two columns
                        ' both titled "Qty" become "Qty1" and "Qty2".
                        Dim title As String = myColumn.Title & (I + 1).ToString
                        Dim dataType As ColumnType
                        ' SalColumnLong and SalColumnDecimal both become number inputs. Unknown
                        ' column classes become object inputs.
                        If columnType Is GetType(SalColumnDate) Then
                            dataType = SalReportWindow.ColumnType.kDateTime
                        ElseIf columnType Is GetType(SalColumnDecimal) OrElse columnType Is GetType(SalColumnLong) Then
                            dataType = SalReportWindow.ColumnType.kNumber
                        ElseIf columnType Is GetType(SalColumnString) Then
                            dataType = SalReportWindow.ColumnType.kString
                        Else
                            dataType = SalReportWindow.ColumnType.kObject
                        End If
                        ' This will insert the report input into the 1st
                        ' record, header area as textual (not richtext).
                        Dim input As ReportBuilder.ReportInput = myDoc.InsertReportInput(title, CInt(dataType), id)
                        ' Each insertion gets the ID returned by the previous one, and the first
                        ' gets 0.
                        id = input.GetID()
                    Next

                    ' A default report layout is built before the export.
                    myDoc.DefaultReport()
                    myDoc.ExportReportTemplate(reportPath)
                End If
            Catch
            Finally
                ' Quit runs on success and on failure, so no server process is left behind by
                ' template creation.
                myApp.Quit()
                myApp = Nothing
            End Try

        Catch ex As Exception
            'Ignore any error here and report error back to caller
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the data table for any engine. For Crystal and RDL it also runs the whole fetch
    ''' loop. Errors never escape: the final Catch swallows them, and callers check ErrorFlag.
    ''' </summary>
    Friend Sub ExecuteReport()

        ' The flag is reset at the start, so errors from an earlier run do not carry over.
        myReportErrorFlag = False
        Try
            ' Before we start actually getting data from the report, we need to determine the names
            ' and datatypes of all the bind variables, and then determine what break groups are present
            ' in the report.
            Call CreateDataTable()
            ' Standard reports match inputs to columns by name. Grid reports match by position and
            ' need their types checked.
            If myReportType = ReportTypeEnum.StandardReport Then
                Call CreateInputVarXRef()
            Else
                ' A failed check throws after setting the error number, and the bare Catch below
                ' ends the run.
                Call ValidateGridColumnDatatypes()
            End If

            ' ReportBuilder stops after building the table. Its server later pulls rows through
            ' the fetch events.
            If Not SalReport.currentReportingTool = SalReport.ReportingToolName.ReportBuilder Then
                If SalReport.currentReportingTool = SalReport.ReportingToolName.CrystalReports Then
                    ' If the report is Crystal then this is a good place to check if an autocreated report
                    ' is being used.
                    Call CheckForAutocreatedReport()
                    ' The order is important here because the event handler for SAM_ReportStart is allowed to 
                    ' add or delete bind variables from the report, so the break group information
                    ' is gathered afterwards.
                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportStart, m_handle, SalMsgParam.Zero)
                    Call GatherBreakGroupInfoForCrystalReports()

                ElseIf SalReport.currentReportingTool = SalReport.ReportingToolName.MicrosoftRDL Then
                    ' The order is important here because the event handler for SAM_ReportStart is allowed to 
                    ' add or delete bind variables from the report, so the break group information
                    ' is gathered afterwards.
                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportStart, m_handle, SalMsgParam.Zero)
                    Call GatherBreakGroupInfoForMicrosoftRDL()
                End If

                ' Determine if we have data at the root report level so we can send the before report header events
                If myReportType = ReportTypeEnum.StandardReport Then
                    ' Only standard reports ask the application whether there is data. Grid
                    ' reports go straight to the loop.
                    Dim retValue As Object = SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportFetchInit, m_handle, SalMsgParam.Zero)
                    ' A zero reply to SAM_ReportFetchInit ends the run with no rows and no events. A Nothing
                    ' reply carries on.
                    If retValue IsNot Nothing AndAlso CLng(retValue) = 0 Then
                        ' Leaving here skips every report notification, including the header and
                        ' footer events.
                        Exit Sub
                    End If
                End If
                ' Runs the fetch loop and sends all report notifications to the driving window.
                Call RunDataGatheringLoop()
            End If
        Catch
        End Try
    End Sub

#End Region 'Internal Methods

#Region "Internal Methods (async)"

    ''' <summary>
    ''' Delegate types let these methods be passed to Dispatcher.Invoke, so they run on the window's
    ''' UI thread.
    ''' </summary>
    Friend Delegate Sub CreateTemplateDelegate()
    ''' <summary>
    ''' Created once per window, so callers can marshal template creation without building a
    ''' delegate each time.
    ''' </summary>
    Friend TableCreateDelegate As New CreateTemplateDelegate(AddressOf CreateTemplate)

    Friend Delegate Sub CloseAsyncDelegate()

    ''' <summary>
    ''' ExecuteReportBuilder invokes this to close the window from its own dispatcher after a
    ''' preview has been handed to a viewer template.
    ''' </summary>
    Friend CloseDelegate As New CloseAsyncDelegate(AddressOf CloseAsync)
    Private FormToClose As SalManagedForm
    ''' <summary>
    ''' Paired with FormToClose: the form must be assigned before this delegate runs.
    ''' </summary>
    Private CloseFormDelegate As New CloseAsyncDelegate(AddressOf CloseFormAsync)

    ''' <summary>
    ''' Target of CloseDelegate.
    ''' </summary>
    Friend Sub CloseAsync()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes FormToClose and clears the reference.
    ''' </summary>
    Friend Sub CloseFormAsync()
        FormToClose.Close()
        FormToClose = Nothing
    End Sub


    Friend Delegate Sub ExecuteAsyncDelegate()
    ''' <summary>
    ''' Lets callers start the report through the window's dispatcher.
    ''' </summary>
    Friend ExecuteReportDelegate As New ExecuteAsyncDelegate(AddressOf ExecuteAsync)
    ''' <summary>
    ''' Entry point for a report run. ExecuteReport is called inside each engine method, not here.
    ''' </summary>
    Friend Sub ExecuteAsync()
        Try
            Select Case SalReport.currentReportingTool
                Case SalReport.ReportingToolName.ReportBuilder
                    ExecuteReportBuilder()
                    ' ReportBuilder leaves early and skips DestroyForm, because the window may
                    ' stay open as a preview.
                    Exit Sub
                Case SalReport.ReportingToolName.CrystalReports
                    ExecuteCrystalReports()
                Case SalReport.ReportingToolName.MicrosoftRDL
                    ExecuteMicrosoftRDL()
            End Select
            ' Runs after the Crystal and RDL paths, and also when no engine matched.
            DestroyForm()
        Catch ex As Exception
            SalTrace.WriteLine("SalReportWindow", "ExecuteAsync", ex.Message, TraceLevel.Error)
        End Try
    End Sub

#End Region

#Region "Private methods"

    ' ExecuteMicrosoftRDL is the method that is called to do the work of a report
    ' version exec.

    Private Sub ExecuteMicrosoftRDL()
        ' The flags are checked before ExecuteReport runs, so they reflect the state left by
        ' earlier calls.
        If Not myReportErrorFlag AndAlso Not myCancelledFlag Then
            Select Case ReportAction
                ' Preview shows the report in the viewer form. The template is reused when one is
                ' configured.
                Case ReportAct.TableView, ReportAct.Preview

                    Dim myForm As SalReportViewer
                    If SalReport.ReportViewerTemplate Is Nothing Then
                        myForm = New SalReportViewer
                    Else
                        myForm = CType(SalReport.ReportViewerTemplate, SalReportViewer)
                    End If
                    ' Local processing means the viewer renders from the DataTable supplied below,
                    ' with no report server.
                    myForm.ReportViewer1.Visible = True
                    myForm.ReportViewer1.ProcessingMode = Microsoft.Reporting.WinForms.ProcessingMode.Local
                    ' The LocalReport is kept in a field so the command switch below can ask it
                    ' for the page count.
                    myRDLLocalReport = myForm.ReportViewer1.LocalReport
                    myRDLLocalReport.ReportPath = SalReport.ReportPath
                    ' ExecuteReport runs after the report path is known and before the data source
                    ' is attached, so the table is already filled when it is bound.
                    Call ExecuteReport()
                    ' The data source name must equal the DataSet name inside the RDL.
                    ' myDataSetName was read from the file in CreateTableForMicrosoftRDL for this
                    ' reason.
                    Dim myDataSource As Microsoft.Reporting.WinForms.ReportDataSource = _
                        New Microsoft.Reporting.WinForms.ReportDataSource(myDataSetName, myDataTable)
                    myRDLLocalReport.DataSources.Add(myDataSource)

                    ' The form is shown with the driving window as its owner before any command is
                    ' applied.
                    myForm.Show(Nothing, myDrivingWindow)

                    ' myReportCommand is stored by Command. A command issued before this run is
                    ' applied once the viewer is shown.
                    If myReportCommand <> 0 Then
                        Select Case myReportCommand
                            ' Command accepts only 1 to 9, so this range covers every stored
                            ' value.
                            Case 1 To 9
                                Select Case myReportCommand
                                    Case SalReport.RPT_CmdFirstPage
                                        myForm.ReportViewer1.CurrentPage = 1
                                    Case SalReport.RPT_CmdLastPage
                                        ' GetTotalPages of the local report gives the page to jump
                                        ' to.
                                        myForm.ReportViewer1.CurrentPage = myRDLLocalReport.GetTotalPages
                                    Case SalReport.RPT_CmdNextPage
                                        ' NextPage never moves past the last page. On the last
                                        ' page it does nothing.
                                        If myForm.ReportViewer1.CurrentPage < myRDLLocalReport.GetTotalPages Then
                                            myForm.ReportViewer1.CurrentPage = myForm.ReportViewer1.CurrentPage + 1
                                        End If
                                    Case SalReport.RPT_CmdPrint
                                        myForm.ReportViewer1.PrintDialog()
                                    Case SalReport.RPT_CmdSizeFit
                                        myForm.ReportViewer1.AutoSize = True
                                    Case SalReport.RPT_CmdSizeActual
                                        myForm.ReportViewer1.AutoSize = False
                                    ' The dialog starts from fresh page and printer settings with
                                    ' margins hidden.
                                    Case SalReport.RPT_CmdPrinterSetup
                                        'preserve the settings in case the user already defined them.
                                        'create new form if necessary.
                                        myForm.myPageSetupDialog.PageSettings = New PageSettings()
                                        myForm.myPageSetupDialog.PrinterSettings = New PrinterSettings()
                                        myForm.myPageSetupDialog.AllowMargins = False
                                        myForm.myPageSetupDialog.AllowPrinter = True

                                        Dim result As System.Windows.Forms.DialogResult
                                        result = myForm.myPageSetupDialog.ShowDialog(myForm)
                                        If result = System.Windows.Forms.DialogResult.OK Then
                                            Dim printerSettings As PrinterSettings = myForm.myPageSetupDialog.PrinterSettings
                                            printerSettings = Nothing
                                        End If
                                    Case SalReport.RPT_CmdPrevPage
                                    Case SalReport.RPT_CmdGoToPage
                                End Select
                        End Select
                        ' Refresh repaints the viewer after any command.
                        myForm.ReportViewer1.Refresh()
                    End If
                ' TablePrint renders the report to EMF pages and prints them directly, with no
                ' viewer. It prints to SalReport.PrinterName.
                Case ReportAct.TablePrint
                    myRDLLocalReport = New LocalReport
                    myRDLLocalReport.ReportPath = SalReport.ReportPath
                    Call ExecuteReport()
                    Dim myDataSource As Microsoft.Reporting.WinForms.ReportDataSource = _
                        New Microsoft.Reporting.WinForms.ReportDataSource(myDataSetName, myDataTable)
                    myRDLLocalReport.DataSources.Add(myDataSource)
                    ' Export fills m_streams with one stream per rendered page.
                    Export(myRDLLocalReport)
                    ' PrintPage walks m_streams from this index, so it must be reset before Print.
                    m_currentPageIndex = 0
                    Dim PrintDoc As New PrintDocument
                    PrintDoc.PrinterSettings.PrinterName = SalReport.PrinterName
                    ' PrintPage is raised once per page until it reports no more pages.
                    AddHandler PrintDoc.PrintPage, AddressOf Me.PrintPage
                    ' Print returns only after all pages have been sent to the printer.
                    PrintDoc.Print()
                    ' Sent directly, because m_RB_Doc stays Nothing on this path and DestroyMe
                    ' would not send it.
                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportFinish, m_handle, SalMsgParam.Zero)
                ' Print follows the same steps as TablePrint. PrintOptions and the page range are
                ' not used on this path.
                Case ReportAct.Print
                    myRDLLocalReport = New LocalReport
                    myRDLLocalReport.ReportPath = SalReport.ReportPath
                    Call ExecuteReport()
                    Dim myDataSource As Microsoft.Reporting.WinForms.ReportDataSource = _
                        New Microsoft.Reporting.WinForms.ReportDataSource(myDataSetName, myDataTable)
                    myRDLLocalReport.DataSources.Add(myDataSource)
                    Export(myRDLLocalReport)
                    m_currentPageIndex = 0
                    Dim PrintDoc As New PrintDocument
                    PrintDoc.PrinterSettings.PrinterName = SalReport.PrinterName
                    AddHandler PrintDoc.PrintPage, AddressOf Me.PrintPage
                    PrintDoc.Print()
                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportFinish, m_handle, SalMsgParam.Zero)
                Case ReportAct.PrintToFile
                    SalTrace.WriteLine("SalReportWindow", "ExecuteMicrosoftRDL", "PrintToFile not yet implemented.", TraceLevel.Warning)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Fills the Crystal document's data table first, then produces the output chosen by
    ''' ReportAction.
    ''' </summary>
    Private Sub ExecuteCrystalReports()
        'Here, we are getting the Action for the document viewer. This gets set as a part of the
        'Exec Report with Parameters. According to the data, what action has to be performed is taken
        'care of here.
        ExecuteReport()
        ' The flags are checked after ExecuteReport, so errors from this run stop the output.
        If Not myReportErrorFlag AndAlso Not myCancelledFlag Then
            Select Case ReportAction
                Case ReportAct.TableView, ReportAct.Preview

                    Dim myForm As SalReportViewer
                    If SalReport.ReportViewerTemplate Is Nothing Then
                        myForm = New SalReportViewer
                    Else
                        myForm = CType(SalReport.ReportViewerTemplate, SalReportViewer)
                    End If
                    myForm.CrystalReportViewer1.Visible = True
                    myForm.ReportViewer1.Visible = False
                    ' The report document already has the DataSet bound to it by
                    ' CreateTableForCrystalReports.
                    myForm.CrystalReportViewer1.ReportSource = myReportDocument
                    ' The viewer is shown before any stored command is applied, as in the RDL
                    ' path.
                    myForm.Show(Nothing, myDrivingWindow)
                    ' Crystal implements all nine commands through the viewer's own page
                    ' navigation methods.
                    If myReportCommand <> 0 Then
                        Select Case myReportCommand
                            Case 1 To 9
                                Select Case myReportCommand
                                    Case SalReport.RPT_CmdFirstPage
                                        myForm.CrystalReportViewer1.ShowFirstPage()
                                    Case SalReport.RPT_CmdLastPage
                                        myForm.CrystalReportViewer1.ShowLastPage()
                                    Case SalReport.RPT_CmdNextPage
                                        myForm.CrystalReportViewer1.ShowNextPage()
                                    Case SalReport.RPT_CmdPrint
                                        myForm.CrystalReportViewer1.PrintReport()
                                    Case SalReport.RPT_CmdSizeFit
                                        myForm.CrystalReportViewer1.AutoSize = True
                                    Case SalReport.RPT_CmdSizeActual
                                        myForm.CrystalReportViewer1.AutoSize = False
                                    ' Unlike the RDL path, confirming the dialog prints at once,
                                    ' with the chosen printer, copies, collation and page range.
                                    Case SalReport.RPT_CmdPrinterSetup
                                        'preserve the settings in case the user already defined them.
                                        'create new form if necessary.
                                        myForm.myPageSetupDialog.PageSettings = New PageSettings()
                                        myForm.myPageSetupDialog.PrinterSettings = New PrinterSettings()
                                        myForm.myPageSetupDialog.AllowMargins = False
                                        myForm.myPageSetupDialog.AllowPrinter = True
                                        Dim result As System.Windows.Forms.DialogResult
                                        result = myForm.myPageSetupDialog.ShowDialog(myForm)
                                        If result = System.Windows.Forms.DialogResult.OK Then
                                            Dim printerSettings As PrinterSettings = myForm.myPageSetupDialog.PrinterSettings
                                            ReportDocument.PrintOptions.PrinterName = printerSettings.PrinterName
                                            ' PrintToPrinter takes copies, collate, start page and
                                            ' end page, in that order.
                                            ReportDocument.PrintToPrinter(printerSettings.Copies, printerSettings.Collate, printerSettings.FromPage, printerSettings.ToPage)
                                            printerSettings = Nothing
                                        End If
                                    Case SalReport.RPT_CmdPrevPage
                                        myForm.CrystalReportViewer1.ShowPreviousPage()
                                    Case SalReport.RPT_CmdGoToPage
                                        ' GoToPage only makes the viewer's go-to-page button
                                        ' visible. The user picks the page.
                                        myForm.CrystalReportViewer1.ShowGotoPageButton = True
                                End Select
                        End Select
                        myForm.CrystalReportViewer1.Refresh()
                    End If
                ' TablePrint reads the raw PrintParams array, which must have been set through
                ' PrintParams.
                Case ReportAct.TablePrint
                    ReportDocument.PrintOptions.PrinterName = SalReport.PrinterName
                    ' Element 0 must equal exactly 1 to select a range. With options 3 TablePrint
                    ' prints every page, while Print still uses the range because it tests bit 0.
                    If myPrintParams(0) = 1 Then
                        ReportDocument.PrintToPrinter(myPrintParams(3), False, myPrintParams(1), myPrintParams(2))
                    Else
                        ' Start and end page 0 ask Crystal for all pages.
                        ReportDocument.PrintToPrinter(myPrintParams(3), False, 0, 0)
                    End If

                Case ReportAct.Print
                    ReportDocument.PrintOptions.PrinterName = SalReport.PrinterName
                    ' Print uses the typed properties. For example, options 1, pages 2 to 4 and
                    ' copies 2 print pages 2 to 4 twice.
                    If (PrintOptions.Value And 1) = 1 Then
                        ' The SalLong values are narrowed with CInt, which throws an
                        ' OverflowException beyond the Integer range.
                        ReportDocument.PrintToPrinter(CInt(myPrintCopies.Value), False, CInt(myFirstPage.Value), CInt(myLastPage.Value))
                    Else
                        ReportDocument.PrintToPrinter(CInt(myPrintCopies.Value), False, 0, 0)
                    End If
                    ' Print and PrintToFile send SAM_ReportFinish here. TablePrint does not.
                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportFinish, m_handle, SalMsgParam.Zero)

                ' PrintToFile only sets the printer name and then reports completion.
                Case ReportAct.PrintToFile
                    If Not myReportErrorFlag AndAlso Not myCancelledFlag Then
                        ReportDocument.PrintOptions.PrinterName = SalReport.PrinterName
                    End If
                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportFinish, m_handle, SalMsgParam.Zero)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Gives the server a parent window handle and returns the handle of the preview window it
    ''' creates. Without a document the result is IntPtr.Zero.
    ''' </summary>
    Public Function PreviewWindow(ByVal hWndParent As IntPtr) As IntPtr
        If Not m_RB_Doc Is Nothing Then
            ' Both handles pass through Integer, because the server interface takes and returns
            ' 32-bit values.
            Return CType(m_RB_Doc.SetPreviewWindow(CInt(hWndParent)), IntPtr)
        End If
        Return IntPtr.Zero
    End Function

    ''' <summary>
    ''' Copies the report to a random name in the temp folder and remembers the copy in m_TempFile
    ''' so DestroyMe or the print paths can delete it.
    ''' </summary>
    Private Function CopyReportFile(ByVal name As String) As String
        ' The dot of the random name is replaced so the original extension can be appended.
        ' "k3x9a2b1.q7z" with a source ".qrp" becomes "k3x9a2b1_q7z.qrp".
        Dim tempName As String = Path.GetRandomFileName().Replace("."c, "_"c) + Path.GetExtension(name)
        ' Keeping the extension matters, because ExecuteReportBuilderInternal chooses how to open
        ' the copy by its ".qrp" suffix.
        tempName = Path.Combine(Path.GetTempPath(), tempName)
        ' File.Copy throws if the source is missing. ExecuteReportBuilderInternal calls this
        ' outside its Try.
        File.Copy(name, tempName)
        m_TempFile = tempName
        Return tempName
    End Function

    ''' <summary>
    ''' Starts the shared server on first use and reuses it afterwards.
    ''' </summary>
    Private Shared Function StartRBServer() As Boolean
        ' After a failure m_RB_App stays Nothing, so the next call tries again.
        If m_RB_App Is Nothing Then
            Try
                m_RB_App = New Elmerio.TD.Interop.ReportBuilder.Application
            Catch ex As Exception
                ' The message box is shown by whichever thread calls this, including the report
                ' worker thread.
                System.Windows.MessageBox.Show("Could not start ReportBuilder OLE server.", "SQLWindows", MessageBoxButton.OK, MessageBoxImage.Error)
                Return False
            End Try
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs the document work on a worker thread while this thread pumps messages without sleeping.
    ''' The fetch and notify events that the server raises during that work are marshalled back here
    ''' with Dispatcher.Invoke and are answered while the loop spins.
    ''' </summary>
    Private Sub ExecuteReportBuilder()

        Dim workerThread As Thread = Nothing
        workerThread = New Thread(AddressOf Me.ExecuteReportBuilderInternal)
        workerThread.Name = "TDReports"
        workerThread.Start()

        ' Unlike Reset and ExecuteReportBuilderCommand, this loop does not sleep between pumps.
        While workerThread.IsAlive
            System.Windows.Forms.Application.DoEvents()
        End While

        ' Print actions have already finished inside the worker. Only previews need a window
        ' afterwards.
        If ReportAction = ReportAct.Preview OrElse ReportAction = ReportAct.TableView Then
            ' With a viewer template, the preview is moved into that form and this window closes.
            If SalReport.ReportViewerTemplate IsNot Nothing Then
                ' Cleared first so that closing this window does not release the document the new
                ' host still shows.
                Me.m_bDestroyMe = False
                ' Runs Close on this window's dispatcher thread.
                Me.Dispatcher.Invoke(CloseDelegate)
                If Not m_RB_Doc Is Nothing Then
                    ' The new ReportHost wraps this window, so the window object keeps serving the
                    ' document's events after it is closed.
                    CType(SalReport.ReportViewerTemplate, SalManagedForm).AddOverwrapChild(New ReportHost(Me))
                End If
            Else
                ' Without a template, this window becomes the preview and releases the document
                ' when it closes.
                Me.m_bDestroyMe = True
                If Not m_RB_Doc Is Nothing Then
                    ' The menu is built only when a document exists. With no document the window
                    ' still becomes visible, but with its original empty content.
                    Me.InitializePreviewMenu()
                    myReportHost = New ReportHost(Me)
                    myPanel = New DockPanel
                    ' The menu is docked to the top and the host is the last child. A DockPanel
                    ' fills its remaining space with the last child by default.
                    Me.myPanel.Children.Add(Me.myMenuPreview)
                    DockPanel.SetDock(Me.myMenuPreview, System.Windows.Controls.Dock.Top)
                    Me.myPanel.Children.Add(myReportHost)
                    DockPanel.SetDock(Me.myReportHost, System.Windows.Controls.Dock.Bottom)
                    ' The panel replaces the empty canvas set in InitializeComponent.
                    Me.Content = myPanel
                End If
                ' The title shows only the file name of the original report, not the temporary
                ' copy.
                Me.Text = "Elmerio Report Builder - " & Path.GetFileName(SalReport.ReportPath)
                ' m_Location is shared, so successive previews open in a cascade.
                Me.Left = m_Location.X
                Me.Top = m_Location.Y
                ' Each preview moves the next one by 30 right and 20 down: the first opens at (0,
                ' 0), the second at (30, 20), and so on.
                m_Location.Offset(30.0, 20.0)
                ' The size is set in the form's own units before the window becomes visible.
                Me.SetSize(14, 10)
                Me.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Worker body for ExecuteReportBuilder. It opens a copy of the report, builds the table, and
    ''' carries out ReportAction on the server.
    ''' </summary>
    Private Sub ExecuteReportBuilderInternal()

        ' This is a process-wide static setting. It stays off for every WinForms control after the
        ' first ReportBuilder run.
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False 'Throws exception when async call from threaded code.

        ' Without a server the run ends with the error flag set and no message to the driving
        ' window.
        If Not StartRBServer() Then
            m_RB_Doc = Nothing
            myReportErrorFlag = True
            Exit Sub
        End If

        Dim reportPath As String = SalReport.ReportPath

        ' The shared server's document collection is used, so documents opened by other report
        ' windows are counted too.
        Dim myDocs As ReportBuilder.Documents = m_RB_App.Documents
        ' The count is taken before this report opens. Zero means this run is the only user of the
        ' server.
        Dim cOpenDoc As Integer = myDocs.Count  'used for quitting RB at end of report exe.
        Dim OpenAsBackgroundDoc As Boolean = True
        Dim tempErrStr As String = String.Empty

        ' The server opens the copy, not SalReport.ReportPath itself.
        Dim tempPath As String = CopyReportFile(reportPath)

        ' Assigning Nothing unhooks any previous document's events from this window before a new
        ' one is opened.
        m_RB_Doc = Nothing
        Try
            ' ".qrp" files open through the shared collection with the preview option. Any other
            ' extension is opened by a standalone document object.
            If tempPath.EndsWith(".qrp", StringComparison.OrdinalIgnoreCase) Then
                m_RB_Doc = myDocs.OpenEx(tempPath, PreviewOption)
            Else
                m_RB_Doc = New ReportBuilder.DocumentClass
                ' A False result from OpenReportFile counts as an open failure.
                If Not m_RB_Doc.OpenReportFile(tempPath) Then
                    m_RB_Doc = Nothing
                End If
            End If
        Catch ex As Exception
            ' On an exception the copy is removed at once, because no document will ever release
            ' it.
            m_RB_Doc = Nothing
            If Not m_TempFile Is Nothing Then
                System.IO.File.Delete(m_TempFile)
                m_TempFile = Nothing
            End If

            tempErrStr = ex.Message
        End Try
        ' Without a document the user gets a message box, the error flag is set, and the driving
        ' window receives nothing.
        If m_RB_Doc Is Nothing Then
            SalTrace.WriteLine("SalReportWindow", "ExecuteAsync", "ReportBuilder Document failed to open. " & tempErrStr, TraceLevel.Warning)
            System.Windows.MessageBox.Show("Failed to open report document. " & tempErrStr, "SQLWindows", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            myReportErrorFlag = True
        Else
            Dim rc As Integer = 0
            Dim bCloseDocument As Boolean = True
            ' For ReportBuilder, ExecuteReport only builds the table from the document's inputs.
            ' Rows arrive later through the fetch events.
            ExecuteReport()
            ' m_CurrentWindow is Shared. Only the most recently run window answers server events;
            ' an older preview's handlers return without doing anything.
            m_CurrentWindow = Me
            Select Case ReportAction
                Case ReportAct.TableView, ReportAct.Preview
                    ' Previews keep fetch override on, so the server keeps pulling rows through
                    ' the events while the user pages through the report.
                    m_RB_Doc.SetFetchOverride(True)   ' added for populate grid from ReportBuilder report
                    m_RB_Doc.SetDesignMode(False)
                    ' The document stays open, and the preview window releases it later through
                    ' DestroyMe.
                    bCloseDocument = False
                Case ReportAct.TablePrint, ReportAct.Print
                    ' The printer device, driver and port come back from the document itself. A
                    ' failed query only logs a warning, and Print runs with an empty string.
                    Dim bstrPrinterDev As String = String.Empty
                    If Not m_RB_Doc.GetPrinterDevice(bstrPrinterDev) Then
                        SalTrace.WriteLine("SalReportWindow", "ExecuteAsync", "GetPrinterDevice call failed", TraceLevel.Warning)
                    End If
                    Dim bstrPrinterDriver As String = String.Empty
                    If Not m_RB_Doc.GetPrinterDriver(bstrPrinterDriver) Then
                        SalTrace.WriteLine("SalReportWindow", "ExecuteAsync", "GetPrinterDriver call failed", TraceLevel.Warning)
                    End If
                    Dim bstrPrinterPort As String = String.Empty
                    If Not m_RB_Doc.GetPrinterPort(bstrPrinterPort) Then
                        SalTrace.WriteLine("SalReportWindow", "ExecuteAsync", "GetPrinterPort call failed", TraceLevel.Warning)
                    End If

                    'Reset the document state.
                    m_RB_Doc.SetFetchOverride(False)
                    m_RB_Doc.SetDesignMode(False)

                    'Then restore these settings before printing.
                    m_RB_Doc.SetFetchOverride(True)

                    ' The first argument is the negation of m_bPrintRange, so a range request
                    ' prints from FirstPage to LastPage. The fetch events fire during this call
                    ' and are handled on the UI thread.
                    rc = m_RB_Doc.Print(Not m_bPrintRange, FirstPage.Value, LastPage.Value, PrintDraft, False, _
                        PrintCopies.Value, 0, bstrPrinterDev, bstrPrinterDriver, bstrPrinterPort)
                    ' The driving window is cleared after SAM_ReportFinish, so DestroyMe does not send it
                    ' again.
                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportFinish, m_handle, SalMsgParam.Zero)
                    myDrivingWindow = Nothing
                ' PrintToFile saves the pages in the chosen format instead of printing them.
                Case ReportAct.PrintToFile
                    Dim printFormat As Integer = CType(Me.ReportBuildPrintFormat, Integer)
                    ' An existing output file is removed first, so a failed save does not leave
                    ' the old file looking current.
                    If File.Exists(OutputFile) Then
                        File.Delete(OutputFile)
                    End If

                    'just to reset reportbuilder doc state.
                    m_RB_Doc.SetFetchOverride(False)   ' added for populate grid from ReportBuilder report
                    m_RB_Doc.SetDesignMode(False)

                    'then restore report options
                    m_RB_Doc.SetFetchOverride(True)

                    ' Only PDF output takes the font, embed, image and suppress options.
                    If Me.ReportBuildPrintFormat = RBPrintFormat.usePDF Then
                        rc = m_RB_Doc.SavePagesAsPDF(Not m_bPrintRange, FirstPage.Value, LastPage.Value, _
                            printFormat, m_nFontOption, m_bEmbed, _
                            m_nImageOption, m_bSuppress, OutputFile)
                    Else
                        rc = m_RB_Doc.SavePagesAs(Not m_bPrintRange, FirstPage.Value, LastPage.Value, _
                            printFormat, OutputFile)
                    End If
                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportFinish, m_handle, SalMsgParam.Zero)
                    myDrivingWindow = Nothing
            End Select

            ' rc stays 0 for previews. Each known server result is written to the trace, and none
            ' of them sets the error flag.
            Select Case rc
                Case SalReport.kSuccess              'REPORT_BUILDER_PRINT_OK
                Case SalReport.kNoReport             'REPORT_BUILDER_PRINT_ERROR_NO_REPORT
                    SalTrace.WriteLine("SalReportWindow", "ExecuteAsync", "Printing Error: No report.", TraceLevel.Warning)
                Case SalReport.kReportNotOpen        'REPORT_BUILDER_PRINT_ERROR_NOT_OPEN
                    SalTrace.WriteLine("SalReportWindow", "ExecuteAsync", "Printing Error: Report not open.", TraceLevel.Warning)
                Case SalReport.kPrinterNotSupported  'REPORT_BUILDER_PRINT_ERROR_PRINTER_NOT_SUPPORTED
                    SalTrace.WriteLine("SalReportWindow", "ExecuteAsync", "Printing Error: Printer not supported.", TraceLevel.Warning)
                Case SalReport.kNoPrinterDefined     'REPORT_BUILDER_PRINT_ERROR_NO_PRINTER_DEFINED
                    SalTrace.WriteLine("SalReportWindow", "ExecuteAsync", "Printing Error: No printer defined.", TraceLevel.Warning)
                Case SalReport.kPrinterInactive      'REPORT_BUILDER_PRINT_ERROR_PRINTER_INACTIVE
                    SalTrace.WriteLine("SalReportWindow", "ExecuteAsync", "Printing Error: Printer inactive.", TraceLevel.Warning)
                Case SalReport.kPrinterCreateError   'REPORT_BUILDER_PRINT_ERROR_PRINTER_CREATE
                    SalTrace.WriteLine("SalReportWindow", "ExecuteAsync", "Printing Error: Printer Create error.", TraceLevel.Warning)
                Case SalReport.kInvalidFromTo        'REPORT_BUILDER_PRINT_ERROR_FROMTO_INVALID
                    SalTrace.WriteLine("SalReportWindow", "ExecuteAsync", "Printing Error: Invalid From-To.", TraceLevel.Warning)
                Case SalReport.kErrorDuringPrinting  'REPORT_BUILDER_PRINT_ERROR_PRINTER
                    SalTrace.WriteLine("SalReportWindow", "ExecuteAsync", "Printing Error: Error during printing.", TraceLevel.Warning)
                Case SalReport.kUserCancel           'REPORT_BUILDER_PRINT_ERROR_CANCEL_USER
                    SalTrace.WriteLine("SalReportWindow", "ExecuteAsync", "Printing Error: User cancel.", TraceLevel.Warning)
                Case SalReport.kInvalidCopyCount     'REPORT_BUILDER_PRINT_ERROR_BAD_COPYCOUNT
                    SalTrace.WriteLine("SalReportWindow", "ExecuteAsync", "Printing Error: Invalid Copy count.", TraceLevel.Warning)
                Case SalReport.kLowMemory            'REPORT_BUILDER_PRINT_ERROR_MEMORY
                    SalTrace.WriteLine("SalReportWindow", "ExecuteAsync", "Printing Error: Low memory.", TraceLevel.Warning)
                Case SalReport.kSpoolerOutOfDisk     'REPORT_BUILDER_PRINT_ERROR_SPL_DISKFULL
                    SalTrace.WriteLine("SalReportWindow", "ExecuteAsync", "Printing Error: Spooler out of disk.", TraceLevel.Warning)
                Case SalReport.kSpoolerError         'REPORT_BUILDER_PRINT_ERROR_SPL_ERROR
                    SalTrace.WriteLine("SalReportWindow", "ExecuteAsync", "Printing Error: Spooler error.", TraceLevel.Warning)
                Case SalReport.kSpoolerAppAbort      'REPORT_BUILDER_PRINT_ERROR_SPL_APPABORT
                    SalTrace.WriteLine("SalReportWindow", "ExecuteAsync", "Printing Error: Spooler app abort.", TraceLevel.Warning)
            End Select

            ' bCloseDocument is set to false for preview and TableView actions because
            ' the runtime needs to control the lifetime of that preview window.  The
            ' other actions can just close everything after the action is complete.
            If bCloseDocument Then
                ' Dropping the reference also unhooks this window's event handlers from the
                ' document.
                m_RB_Doc = Nothing
                ' cOpenDoc is set to the number of RB open documents before we create this one.  Now that we've
                ' destroyed the document, it should be down to that number again.  If that's not the case, then
                ' we know that in addition to this document, there are others open, so we should keep the server
                ' alive.
                If cOpenDoc = 0 Then
                    ' The server is quit only when no document was open before this run, so
                    ' another window's open preview keeps it alive.
                    m_RB_App.Quit()
                    m_RB_App = Nothing 'Added to shut down and garbage collect the dll
                End If
                ' Print and file actions remove the temporary copy right away. Previews keep it
                ' until DestroyMe.
                If Not m_TempFile Is Nothing Then
                    System.IO.File.Delete(m_TempFile)
                    m_TempFile = Nothing
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs ExecReportCmd on a worker thread and pumps messages every 10 ms, so events raised by
    ''' the command still reach this window.
    ''' </summary>
    Private Sub ExecuteReportBuilderCommand()
        Dim workerThread As Thread = Nothing
        workerThread = New Thread(AddressOf Me.ExecuteReportBuilderCommandInternal)
        workerThread.Name = "TDReportsCmd"
        workerThread.Start()

        While workerThread.IsAlive
            Thread.Sleep(10)
            System.Windows.Forms.Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' myReportCommand is narrowed to Integer. Command has already limited it to 1 to 9.
    ''' </summary>
    Private Sub ExecuteReportBuilderCommandInternal()
        If Not m_RB_Doc Is Nothing Then
            m_RB_Doc.ExecReportCmd(CInt(myReportCommand))
        End If
    End Sub

#End Region

#Region "private Eventhandlers"

    ''' <summary>
    ''' Hooked to MouseEnter of the File menu, so the enabled state is refreshed just before the
    ''' menu opens. Items 0 and 1 must be First Page and Previous Page, the order
    ''' InitializePreviewMenu uses.
    ''' </summary>
    Private Sub File_Clicked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If TypeOf sender Is MenuItem Then
            Dim currentPage As Integer = m_RB_Doc.GetCurrentPage
            Dim mnu As MenuItem = Nothing
            mnu = CType(sender, MenuItem)
            Dim first As MenuItem = CType(mnu.Items.GetItemAt(0), MenuItem)
            Dim prev As MenuItem = CType(mnu.Items.GetItemAt(1), MenuItem)
            ' On page 1 both items are disabled. On any other page both are enabled again.
            If currentPage = 1 Then
                first.IsEnabled = False
                prev.IsEnabled = False
            Else
                first.IsEnabled = True
                prev.IsEnabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Also runs on MouseEnter. Items 0 and 1 must be Actual Size and Fit In Window.
    ''' </summary>
    Private Sub View_Clicked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If TypeOf sender Is MenuItem Then
            Dim actualSize As Boolean = m_RB_Doc.IsActualSize
            Dim mnu As MenuItem = Nothing
            mnu = CType(sender, MenuItem)
            Dim actualSizeMenuItem As MenuItem = CType(mnu.Items.GetItemAt(0), MenuItem)
            Dim fitInWinMenuItem As MenuItem = CType(mnu.Items.GetItemAt(1), MenuItem)
            ' The active mode's item is checked and disabled, and the other item is enabled. In
            ' actual size, only Fit In Window can be chosen.
            If actualSize Then
                actualSizeMenuItem.IsEnabled = False
                actualSizeMenuItem.IsChecked = True
                fitInWinMenuItem.IsEnabled = True
                fitInWinMenuItem.IsChecked = False
            Else
                actualSizeMenuItem.IsEnabled = True
                actualSizeMenuItem.IsChecked = False
                fitInWinMenuItem.IsEnabled = False
                fitInWinMenuItem.IsChecked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The navigation handlers call the document directly on the UI thread, with no worker thread.
    ''' </summary>
    Private Sub FirstPage_Clicked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_RB_Doc.GotoFirstPage()
    End Sub

    Private Sub NextPage_Clicked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_RB_Doc.GotoNextPage()
    End Sub

    Private Sub PrevPage_Clicked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_RB_Doc.GotoPreviousPage()
    End Sub

    Private Sub LastPage_Clicked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_RB_Doc.GotoLastPage()
    End Sub

    Private Sub GotoPage_Clicked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_RB_Doc.JumpToPage()
    End Sub

    ''' <summary>
    ''' Closing a standalone preview goes through OnCloseForm, which releases the document because
    ''' m_bDestroyMe is set.
    ''' </summary>
    Private Sub CloseReport_Clicked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' The View handlers switch the document's size mode. View_Clicked reads it back the next time
    ''' that menu opens.
    ''' </summary>
    Private Sub ActualSize_Clicked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_RB_Doc.SetActualSize(True)
    End Sub

    Private Sub FitInWindow_Clicked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_RB_Doc.SetActualSize(False)
    End Sub

    ''' <summary>
    ''' Prints every page once to the document's own printer. The True first argument corresponds to
    ''' m_bPrintRange being False in ExecuteReportBuilderInternal, and -1 is passed as the last
    ''' page.
    ''' </summary>
    Private Sub Print_Clicked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_RB_Doc.Print(True, 0, -1, False, False, 1, 0, "", "", "")
    End Sub

#End Region 'private Eventhandlers 

#Region "Shared Members"
    ''' <summary>
    ''' Option passed to Documents.OpenEx when a ".qrp" report is opened.
    ''' </summary>
    Friend Property PreviewOption() As Long
        Get
            Return myPreviewOption
        End Get
        Set(ByVal Value As Long)
            myPreviewOption = Value
        End Set
    End Property
    Private myPreviewOption As Long
    ''' <summary>
    ''' One server shared by every report window in the process. It is created by StartRBServer and
    ''' quit on application exit or by the last print run.
    ''' </summary>
    Private Shared m_RB_App As ReportBuilder.Application
    ''' <summary>
    ''' Shared position for the next standalone preview. It starts at (0, 0) and moves with each
    ''' preview.
    ''' </summary>
    Private Shared m_Location As System.Windows.Point
    ''' <summary>
    ''' The window whose handlers answer server events. It is set just before each ReportBuilder run
    ''' carries out its action.
    ''' </summary>
    Private Shared m_CurrentWindow As SalReportWindow

#End Region

#Region "Private Members"

    ''' <summary>
    ''' Maps break group index to data table column index. A group whose field was not found keeps
    ''' slot 0.
    ''' </summary>
    Private myBreakGroupXRef() As Integer 'array used to
    'establish break groups

    Private myRDLLocalReport As Microsoft.Reporting.WinForms.LocalReport 'LocalReport reference

    ''' <summary>
    ''' Bind variable names without colons. Their count sizes the value arrays filled by the getter
    ''' delegate.
    ''' </summary>
    Private myBindVars() As String

    ''' <summary>
    ''' Shared by every engine. Its columns list the input variables first and the report variables
    ''' after them.
    ''' </summary>
    Private myDataTable As DataTable
    Private myDataSet As DataSet
    ''' <summary>
    ''' Taken from the RDL file and used as the ReportDataSource name.
    ''' </summary>
    Private myDataSetName As String

    ''' <summary>
    ''' Upper-cased input names, or grid column numbers for a grid report.
    ''' </summary>
    Private myInputVars() As String
    ''' <summary>
    ''' Filled by CreateInputVarXRef.
    ''' </summary>
    Private myInputVarXRef() As Integer 'Maps bind variable sequence number to column number in data table

    ''' <summary>
    ''' Grid columns captured by SetInputVars, one for each input, in the order given.
    ''' </summary>
    Private myGridSourceCols() As SalColumn

    ''' <summary>
    ''' Built by SetBindVars in EvalAtRuntime mode. It fills a value array from the driving window's
    ''' variables.
    ''' </summary>
    Private myGetDataArrayDelegate As GetDataArrayDelegate
    ''' <summary>
    ''' Set by the Crystal and RDL group readers. It is not set on the ReportBuilder path.
    ''' </summary>
    Private myNumBreakGroups As Integer
    ''' <summary>
    ''' One slot for each data column after the input columns, sized in CreateDataTable.
    ''' </summary>
    Private myVariables() As Object

    ''' <summary>
    ''' True when the report has variable columns after the inputs.
    ''' </summary>
    Private myVariablesFlag As Boolean

    ''' <summary>
    ''' Set only while the first report notification is being sent. The Set*Var methods read it to
    ''' decide whether to patch the current row.
    ''' </summary>
    Private myBeforeReportHeaderFlag As Boolean

    ''' <summary>
    ''' 0 means no pending command. Command stores values from 1 to 9.
    ''' </summary>
    Private myReportCommand As Long = 0
    ''' <summary>
    ''' Mirrors bit 0 of PrintOptions.
    ''' </summary>
    Private m_bPrintRange As Boolean
    Private m_nFontOption As Integer
    Private m_bEmbed As Boolean
    Private m_nImageOption As Integer
    Private m_bSuppress As Boolean
    ''' <summary>
    ''' Runtime id of this window, set in Show and sent as wParam with every message.
    ''' </summary>
    Private m_handle As Long
    ''' <summary>
    ''' Temporary copy of the report file, or Nothing when there is none to delete.
    ''' </summary>
    Private m_TempFile As String = Nothing
    ''' <summary>
    ''' True when closing or disposing this window must release the ReportBuilder document.
    ''' </summary>
    Private m_bDestroyMe As Boolean

#End Region 'Private Members

#Region "RunDataGatheringLoop"
    ''' <summary>
    ''' Fetches every row for Crystal and RDL, and sends the header, group, detail and footer
    ''' notifications to the driving window. Each event goes out as three codes spaced 21 apart,
    ''' such as 5, 26 and 47 for a detail row.
    ''' </summary>
    Private Sub RunDataGatheringLoop()
        ' Saved group values, one slot per break group, indices 0 to 7.
        Dim breakGroupValues(7) As String
        ' Shared index for the group loops below. A report with more than eight groups throws
        ' while indexing breakGroupValues, and the Catch turns that into the error flag.
        Dim I As Integer

        ' Any exception ends the loop, sets the error flag and skips the closing notifications.
        Try
            ' The array is reused for every row. With no bind variables it has zero length.
            Dim queryBind(myBindVars.Length - 1) As Object
            ' Starts cleared, so Set*Var calls made during the first fetch patch the row at once.
            myBeforeReportHeaderFlag = False
            Dim noDataFlag As Boolean = False

            ' r indexes the row just added. It stays in step because every successful fetch adds
            ' exactly one row and Crystal and RDL never clear the table.
            Dim r As Integer = 0
            ' The loop ends on no more data, an error or a cancel. All three are checked before
            ' each fetch.
            Do While Not (noDataFlag Or myReportErrorFlag Or myCancelledFlag)
                ' Repaints this window between fetches so it stays drawn during long runs.
                Me.Refresh()

                ' Standard reports fetch through messages. Grid reports read grid row r directly.
                If myReportType = ReportTypeEnum.StandardReport Then
                    ' The reply is kept for the end-of-data test further down.
                    Dim fetchReply As Object = SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportFetchNext, m_handle, SalMsgParam.Zero)
                    ' For Crystal Reports and Microsoft RDL the table keeps every row, so a
                    ' count of zero means the first fetch added nothing.
                    ' In EvalAtRuntime mode the row is only built further down from the bind variables.
                    If myDataTable.Rows.Count = 0 AndAlso SalReport.BindingMode <> EvalBindingMode.EvalAtRuntime Then
                        ' This check runs on every pass, but once rows exist the count is never
                        ' zero again, so in practice only the first fetch can trip it.
                        SalTrace.WriteLine("SalReportWindow", "RunDataGatheringLoop", "No data in DataTable.  Did you call AddRowOfDataToDataset() in the ReportFetchNext event handler?", System.Diagnostics.TraceLevel.Warning)
                        ' Stops the loop but does not set the error flag, so the closing
                        ' notifications are still sent.
                        noDataFlag = True
                    End If
                    ' A Nothing or zero reply ends the loop. In EvalAtRuntime mode the row is built
                    ' here from the bind variables; otherwise the message handler must have
                    ' added it itself.
                    If fetchReply Is Nothing OrElse CInt(fetchReply) = 0 Then
                        ' This and the empty-table test above can both end the loop on the same
                        ' pass.
                        noDataFlag = True
                    Else
                        ' In EvalAtRuntime mode the getter delegate must exist. SetBindVars builds
                        ' it only when the driving window was set beforehand.
                        If SalReport.BindingMode = EvalBindingMode.EvalAtRuntime AndAlso Not myDrivingWindow Is Nothing Then
                            ' Here we use the code generated by the SAL Application to stuff the values
                            ' from the application into the variables of our data grid.
                            myGetDataArrayDelegate(myDrivingWindow, CType(myDrivingWindow, IVarLookupWindow), queryBind)

                            ' At this point queryBind is really just an array of variables that is holding the values from
                            ' the application.  Now we need to take those values
                            ' and stuff them into the datacolumn so that we have them for the report.
                            AddRowOfDataToDataset(queryBind)
                        End If
                    End If
                Else ' We are processing the GridReport
                    ' A False result marks the end of the grid, and also any failure to read a
                    ' row.
                    If Not AddRowOfGridToDataset(r) Then
                        noDataFlag = True
                    End If
                End If

                ' The header events are sent on the first pass even when that pass found no data,
                ' so an empty report still gets its header and footer events.
                If r = 0 Then
                    ' Process before report header events if detail exists
                    myBeforeReportHeaderFlag = True
                    ' While this notification is handled, the Set*Var methods only store their
                    ' values. The codes 3, 24 and 45 form one triple, and 1, 22 and 43 another.
                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 3L)
                    ' The flag is cleared right after that one notification. The later header
                    ' triples patch the first row directly.
                    myBeforeReportHeaderFlag = False
                    ' The codes 24 and 45 complete the triple that began with 3 above.
                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 24L)
                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 45L)
                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 1L)
                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 22L)
                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 43L)
                End If
                ' Group and detail notifications go out only for a pass that actually added a row.
                If Not noDataFlag Then
                    ' Without break groups only detail notifications are sent.
                    If myNumBreakGroups > 0 Then
                        ' Send break header events 

                        If r <> 0 Then
                            ' Process end break group events 
                            For I = myNumBreakGroups - 1 To 0 Step -1
                                ' Groups are closed from the last index to the first. Saved values
                                ' ("A","X") and a new row ("A","Y") send 15, 36 and 57 for group 1
                                ' only. A change in group 0 alone does not close group 1 unless
                                ' that group's value differs too.
                                If Not (ObjectAsString(myDataTable.Rows(r).Item(myBreakGroupXRef(I))) = breakGroupValues(I)) Then
                                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 14L + I)
                                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 35L + I)
                                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 56L + I)
                                End If
                            Next I
                        End If
                        ' Groups are opened from the first index to the last, with codes 6, 27 and
                        ' 48 offset by the group index.
                        If noDataFlag = False Then
                            ' Process normal group events
                            For I = 0 To myNumBreakGroups - 1
                                ' On the first row the saved values are Nothing, and VB string
                                ' equality treats Nothing as "". A first row whose group value is
                                ' empty or DBNull (which ObjectAsString returns as "") therefore
                                ' opens no group.
                                If Not (ObjectAsString(myDataTable.Rows(r).Item(myBreakGroupXRef(I))) = breakGroupValues(I)) Then
                                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 6L + I)
                                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 27L + I)
                                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 48L + I)
                                End If
                            Next I
                        End If
                        ' Save current group values
                        For I = 0 To myNumBreakGroups - 1
                            ' Saved as text, so the comparison on the next row is a string
                            ' comparison of the formatted values.
                            breakGroupValues(I) = ObjectAsString(myDataTable.Rows(r).Item(myBreakGroupXRef(I)))
                        Next I
                    End If
                    ' Detail notification for the current row, sent after any group changes.
                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 5L)
                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 26L)
                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 47L)
                End If
                ' The index advances even on the pass that found no data, and the loop test then
                ' ends the loop.
                r = r + 1
            Loop

            ' End all report groups
            'If there's still no error and the operation wasn't cancelled
            If Not myReportErrorFlag And Not myCancelledFlag Then
                ' At the end of the data every group is closed, from the last index to the first,
                ' whether or not its value changed.
                For I = myNumBreakGroups - 1 To 0 Step -1
                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 14L + I)
                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 35L + I)
                    SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 56L + I)
                Next I
                ' After the groups, code 4 and the triple 2, 23 and 44 close the report.
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 4L)
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 2L)
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 23L)
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 44L)
            End If

        Catch ex As Exception
            ' The error flag also prevents the Crystal and RDL output steps from running.
            myReportErrorFlag = True
            SalTrace.WriteLine("SalReportWindow", "RunDataGatheringLoop", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
    End Sub
#End Region

#Region "Private helper methods"
    ''' <summary>
    ''' Formats a group value for change detection. Only String, DateTime and Decimal produce text,
    ''' and the last two use the current culture.
    ''' </summary>
    Private Function ObjectAsString(ByVal theObject As Object) As String
        Try
            ' A Nothing argument throws here. The Catch sets the error flag, which stops the fetch
            ' loop.
            Dim theType As System.Type = theObject.GetType()
            ' Types are compared exactly, so a Long, an Integer or a byte array falls through.
            If theType Is GetType(String) Then
                Return CType(theObject, String)
            ElseIf theType Is GetType(DateTime) Then
                Dim dateValue As DateTime = CType(theObject, DateTime)
                Return dateValue.ToString()
            ElseIf theType Is GetType(Decimal) Then
                Dim decimalValue As Decimal = CType(theObject, Decimal)
                Return decimalValue.ToString()
            End If
        Catch ex As Exception
            myReportErrorFlag = True
            SalTrace.WriteLine("SalReportWindow", "ObjectAsString", ex.Message, System.Diagnostics.TraceLevel.Warning)
        End Try
        ' Every other type, DBNull included, gives "". A group on such a column never sees a
        ' change.
        Return ""
    End Function
#End Region

#Region "Helper methods for AddData"

    ''' <summary>
    ''' Builds the data table for the current engine, then sizes the variable slots from the columns
    ''' left over after the inputs.
    ''' </summary>
    Private Function CreateDataTable() As Boolean
        Try
            Dim rc As Boolean
            ' With no engine matched, rc stays False and the table from an earlier run is kept.
            Select Case SalReport.currentReportingTool
                Case SalReport.ReportingToolName.CrystalReports
                    rc = CreateTableForCrystalReports()
                Case SalReport.ReportingToolName.MicrosoftRDL
                    rc = CreateTableForMicrosoftRDL()
                Case SalReport.ReportingToolName.ReportBuilder
                    rc = CreateTableForReportBuilder()
            End Select
            ' A False result is returned without setting the error flag. ExecuteReport does not
            ' check the result.
            If rc Then
                ' Every column beyond the input count is a variable. With 5 columns and 3 inputs,
                ' myVariables gets slots 0 and 1 for columns 3 and 4. This relies on the input
                ' columns coming first in the report's field order.
                If myDataTable.Columns.Count > myInputVars.Length Then
                    ReDim myVariables(myDataTable.Columns.Count - myInputVars.Length - 1)
                    myVariablesFlag = True
                Else
                    ' With no variable columns, myVariables keeps whatever size it had before.
                    myVariablesFlag = False
                End If
            End If
            Return rc
        Catch ex As Exception
            myReportErrorFlag = True
            SalTrace.WriteLine("SalReportWindow", "CreateDataTable", ex.Message, System.Diagnostics.TraceLevel.Error)
            ' The error flag is set before the exception is passed on to ExecuteReport.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the table from the Field elements of the RDL file and reads the DataSet name used to
    ''' bind it.
    ''' </summary>
    Private Function CreateTableForMicrosoftRDL() As Boolean
        Dim newColumn As DataColumn

        ' The file is parsed again for each section requested.
        Dim RDLNodes As XmlNodeList = GetXMLSectionAsNodeList(SalReport.XmlSection.DataFields)
        ' A report with no Field elements produces no table, and the previous myDataTable stays in
        ' place.
        If RDLNodes.Count = 0 Then
            Return False
        End If

        myDataTable = New DataTable()
        ' <Field Name="col_0"><DataField>COL_0</DataField><rd:TypeName>System.String</rd:TypeName></Field>
        For Each fieldNode As XmlNode In RDLNodes
            ' A Field with no DataField child gets the default column name that
            ' DataTable.Columns.Add assigns.
            newColumn = New DataColumn
            For Each childNode As XmlNode In fieldNode.ChildNodes
                If childNode.Name = "DataField" Then
                    ' The DataField text, not the Field Name attribute, becomes the upper-cased
                    ' column name.
                    newColumn.ColumnName = childNode.InnerText.ToUpper
                ElseIf childNode.Name = "rd:TypeName" Then
                    ' throwOnError is True, so a type name that cannot be loaded throws instead of
                    ' leaving the column as String. The ignoreCase argument makes the type lookup
                    ' case-insensitive.
                    newColumn.DataType = System.Type.GetType(childNode.InnerText, True, True)
                End If
            Next
            ' Column order follows the field order in the file, which the input and variable
            ' positions rely on.
            myDataTable.Columns.Add(newColumn)
        Next
        ' Only the first DataSet element is read. Its first attribute must be Name.
        RDLNodes = GetXMLSectionAsNodeList(SalReport.XmlSection.DataSetName)
        If RDLNodes(0).Attributes.Count > 0 AndAlso RDLNodes(0).Attributes(0).Name = "Name" Then
            myDataSetName = RDLNodes(0).Attributes(0).Value
        Else
            SalTrace.WriteLine("SalReportWindow", "CreateDataTable", "DataSet name not found in xml file where expected.", System.Diagnostics.TraceLevel.Warning)
            ' The fallback name works only if the report's data set really has that name.
            myDataSetName = "DataSet1"
        End If

        ' The table is wrapped in a DataSet named after the report's data set.
        myDataSet = New DataSet(myDataSetName)
        myDataSet.Tables.Add(myDataTable)

        Return True
    End Function

    ''' <summary>
    ''' Builds the table from the first database table of the Crystal document and binds it to the
    ''' document before any row is added.
    ''' </summary>
    Private Function CreateTableForCrystalReports() As Boolean

        ' A report with no tables produces no table.
        If myReportDocument.Database.Tables.Count = 0 Then
            Return False
        End If

        ' Only table 0 is read. Fields of any other table get no column.
        Dim fields As CrystalDecisions.CrystalReports.Engine.DatabaseFieldDefinitions = myReportDocument.Database.Tables(0).Fields
        myDataTable = New DataTable(myReportDocument.Database.Tables(0).Name)
        Dim fieldDef As CrystalDecisions.CrystalReports.Engine.DatabaseFieldDefinition
        For Each fieldDef In fields
            Dim newColumn As New DataColumn
            ' Field names are upper-cased, so lookups by input or group name must be upper-cased
            ' too.
            newColumn.ColumnName = fieldDef.Name.ToUpper()
            ' Field types missing from this list leave the DataColumn default, which is String.
            Select Case fieldDef.ValueType
                Case FieldValueType.DateTimeField
                    newColumn.DataType = GetType(DateTime)
                Case FieldValueType.NumberField
                    newColumn.DataType = GetType(Decimal)
                Case FieldValueType.StringField
                    newColumn.DataType = GetType(String)
                Case FieldValueType.BlobField
                    newColumn.DataType = GetType(Byte())
            End Select
            myDataTable.Columns.Add(newColumn)
        Next
        myDataSet = New DataSet()
        myDataSet.Tables.Add(myDataTable)
        ' The DataSet is bound once here. The fetch loop then adds its rows to this same
        ' DataTable.
        myReportDocument.SetDataSource(myDataSet)
        Return True
    End Function

    ''' <summary>
    ''' Builds the table from the input list of the open ReportBuilder document. Each input becomes
    ''' an upper-cased column.
    ''' </summary>
    Private Function CreateTableForReportBuilder() As Boolean

        myDataTable = New DataTable()

        Dim cReturn As Integer
        Dim aiInputs As String = String.Empty
        'Get the input variables in the rpt file
        cReturn = m_RB_Doc.GetInputs(aiInputs)
        ' With no inputs the table has no columns, and the method still returns True.
        If cReturn > 0 Then
            For Each input As String In aiInputs.Split(","c)
                ' An input that cannot be resolved is skipped. The columns after it move up by one
                ' position.
                Dim currentInput As Object = m_RB_Doc.GetInputFromName(input)
                'When Grid is changed to not display, an error occurs in this if control.
                'Has to be coded to handle the errors.
                If Not currentInput Is Nothing Then
                    Dim newColumn As New DataColumn()
                    newColumn.ColumnName = input.ToUpper()
                    ' The type codes match ColumnType. Any other code, such as 6, leaves the
                    ' column as String.
                    Select Case CType(currentInput, Elmerio.TD.Interop.ReportBuilder.ReportInput).GetDataType()
                        Case 4
                            newColumn.DataType = GetType(String)
                        Case 1
                            newColumn.DataType = GetType(DateTime)
                        Case 3
                            newColumn.DataType = GetType(Decimal)
                        Case 5
                            newColumn.DataType = GetType(Object)
                    End Select
                    myDataTable.Columns.Add(newColumn)
                End If
            Next
        End If

        ' Always True. Failures inside throw out to CreateDataTable.
        Return True

    End Function

    ''' <summary>
    ''' Fills myInputVarXRef by name. Inputs {"B","A"} with columns A, B, C give {1, 0}.
    ''' </summary>
    Private Sub CreateInputVarXRef()
        Try
            ' The array is Nothing for an empty input list, and there is nothing to map.
            If Not myInputVarXRef Is Nothing Then
                Dim I As Integer
                For I = 0 To myInputVarXRef.GetUpperBound(0)
                    Dim columnPosition As Integer = FindDataColumnPosition(myInputVars(I))
                    ' A name with no matching column leaves its slot at the default 0.
                    If columnPosition = -1 Then
                        Continue For
                    Else
                        myInputVarXRef(I) = columnPosition
                    End If
                Next
            End If
        Catch ex As Exception
            myReportErrorFlag = True
            SalTrace.WriteLine("SalReportWindow", "CreateInputVarXRef", ex.Message, System.Diagnostics.TraceLevel.Error)
            Throw ex
        End Try
    End Sub

    Private Sub ValidateGridColumnDatatypes()
        Try
            ' Fewer report columns than grid inputs is an error, code 9.
            If myDataTable.Columns.Count < myInputVars.Length Then
                myReportErrorFlag = True
                myErrorNumber = 9

                Throw New Exception("Number of columns in report does not match number of visible columns in grid")
            End If

            'Iterate through all bind variables and compare its datatype with the corresponding column property in the datatable
            Dim I As Integer
            ' Only four column classes are checked. Any other grid column class is accepted
            ' without a check.
            For I = 0 To myInputVars.GetUpperBound(0)
                ' A date grid column needs a DateTime data column. A type mismatch in any branch
                ' sets error code 3.
                If myGridSourceCols(I).GetType Is GetType(SalColumnDate) Then
                    If Not myDataTable.Columns(I).DataType Is GetType(DateTime) Then
                        myReportErrorFlag = True
                        myErrorNumber = 3
                        Throw (New Exception("The datatype of column " & (I + 1).ToString & " of the grid doesn't match what the report is expecting"))
                    End If
                ElseIf myGridSourceCols(I).GetType Is GetType(SalColumnDecimal) Then
                    If Not myDataTable.Columns(I).DataType Is GetType(Decimal) Then
                        myReportErrorFlag = True
                        myErrorNumber = 3
                        Throw (New Exception("The datatype of column " & (I + 1).ToString & " of the grid doesn't match what the report is expecting"))
                    End If
                ElseIf myGridSourceCols(I).GetType Is GetType(SalColumnLong) Then
                    ' Long grid columns also map to Decimal, the only numeric type the table
                    ' builders create.
                    If Not myDataTable.Columns(I).DataType Is GetType(Decimal) Then
                        myReportErrorFlag = True
                        myErrorNumber = 3
                        Throw (New Exception("The datatype of column " & (I + 1).ToString & " of the grid doesn't match what the report is expecting"))
                    End If
                ElseIf myGridSourceCols(I).GetType Is GetType(SalColumnString) Then
                    If Not myDataTable.Columns(I).DataType Is GetType(String) Then
                        myReportErrorFlag = True
                        myErrorNumber = 3
                        Throw (New Exception("The datatype of column " & (I + 1).ToString & " of the grid doesn't match what the report is expecting"))
                    End If
                End If
            Next

        Catch ex As Exception
            ' The flag and the trace are written again before the exception reaches ExecuteReport.
            myReportErrorFlag = True
            SalTrace.WriteLine("SalReportWindow", "ValidateGridColumnDatatypes", ex.Message, System.Diagnostics.TraceLevel.Error)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Linear search by exact, case-sensitive name. It returns the first match, or -1 when there is
    ''' none.
    ''' </summary>
    Private Function FindDataColumnPosition(ByVal columnName As String) As Integer
        Dim I As Integer
        For I = 0 To myDataTable.Columns.Count - 1
            ' Callers upper-case the name first, because every table builder upper-cases column
            ' names.
            If myDataTable.Columns(I).ColumnName = columnName Then
                Return I
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Reads the Crystal groups in order and records the data column each one breaks on.
    ''' </summary>
    Private Sub GatherBreakGroupInfoForCrystalReports()
        Try
            ' This runs after SAM_ReportStart, so groups changed by that handler are counted.
            myNumBreakGroups = myReportDocument.DataDefinition.Groups.Count
            If myNumBreakGroups > 0 Then
                ReDim myBreakGroupXRef(myNumBreakGroups - 1)
                Dim I As Integer
                For I = 0 To myNumBreakGroups - 1
                    Dim grp As CrystalDecisions.CrystalReports.Engine.Group = myReportDocument.DataDefinition.Groups(I)
                    ' The condition field's name is upper-cased to match the column names.
                    Dim condFld As String = grp.ConditionField.Name
                    Dim idx As Integer = FindDataColumnPosition(condFld.ToUpper)
                    ' A field missing from the table leaves the group mapped to column 0.
                    If idx <> -1 Then
                        myBreakGroupXRef(I) = idx
                    End If
                Next
            End If
        Catch ex As Exception
            myReportErrorFlag = True
            SalTrace.WriteLine("SalReportWindow", "GatherBreakGroupInfoForCrystalReports", ex.Message, System.Diagnostics.TraceLevel.Error)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reads the RDL group expressions in document order and maps each one to a data column.
    ''' </summary>
    Private Sub GatherBreakGroupInfoForMicrosoftRDL()

        Dim RDLNodes As XmlNodeList

        Try
            RDLNodes = GetXMLSectionAsNodeList(SalReport.XmlSection.BreakGroups)
            ' Nested table groups become consecutive indexes, outermost first, as they appear in
            ' the file.
            myNumBreakGroups = RDLNodes.Count
            If myNumBreakGroups > 0 Then
                ReDim myBreakGroupXRef(myNumBreakGroups - 1)
                Dim I As Integer
                For I = 0 To myNumBreakGroups - 1
                    ' Only the field name inside the expression is used.
                    Dim grp As String = GetFieldFromExpression(RDLNodes(I).InnerText)
                    ' An unparsed expression gives "", which matches no column, so the group stays
                    ' on column 0.
                    Dim idx As Integer = FindDataColumnPosition(grp.ToUpper)
                    If idx <> -1 Then
                        myBreakGroupXRef(I) = idx
                    End If
                Next
            End If
        Catch ex As Exception
            myReportErrorFlag = True
            SalTrace.WriteLine("SalReportWindow", "GatherBreakGroupInfoForMicrosoftRDL", ex.Message, System.Diagnostics.TraceLevel.Error)
            Throw ex
        End Try
    End Sub

    ' Lets a report with a look-up table be generated.
    Private Function GetFieldFromExpression(ByVal strField As String) As String
        Try
            ' Only expressions of the form "=Fields!NAME.Value" are understood.
            If strField.Contains("!") AndAlso strField.Contains(".Value") Then
                Dim startPos As Integer = CType(strField.IndexOf("!") + 1, Integer)
                Dim length As Integer = CType(strField.IndexOf(".Value") - startPos, Integer)
                ' For "=Fields!COL_0.Value", startPos is just after "!" and the length runs to
                ' ".Value", which gives "COL_0".
                Return strField.Substring(startPos, length)
            Else
                ' Text without both markers gives "", and its group maps to column 0.
                SalTrace.WriteLine("SalReportWindow", "GetFieldFromExpression", "Unexpected text found in BreakGroup expression", System.Diagnostics.TraceLevel.Warning)
                Return String.Empty
            End If
        Catch ex As Exception
            SalTrace.WriteLine("SalReportWindow", "GetFieldFromExpression", ex.Message, System.Diagnostics.TraceLevel.Error)
            ' When ".Value" comes before "!", as in "a.Value!b", the length is negative and
            ' Substring throws. The whole expression is then returned unchanged.
            Return strField
        End Try
    End Function

    ''' <summary>
    ''' Copies variable varIdx into its column, which sits after all the input columns.
    ''' </summary>
    Private Sub AddVariableToDataRow(ByVal destDataRow As DataRow, ByVal varIdx As Integer)
        Dim varType As System.Type
        Try
            ' A variable never set leaves its column untouched, so it stays DBNull on a new row.
            If Not myVariables(varIdx) Is Nothing Then
                varType = myVariables(varIdx).GetType
                If varType Is GetType(String) Then
                    ' Strings and byte arrays are copied as they are. The wrapper types are
                    ' unwrapped, with null becoming DBNull.
                    destDataRow.Item(myInputVars.Length + varIdx) = myVariables(varIdx)
                ElseIf varType Is GetType(SalDate) Then
                    Dim dateVal As SalDate = CType(myVariables(varIdx), SalDate)
                    If Not dateVal.IsNull Then
                        destDataRow.Item(myInputVars.Length + varIdx) = CType(myVariables(varIdx), SalDate).Value
                    Else
                        destDataRow.Item(myInputVars.Length + varIdx) = System.DBNull.Value
                    End If
                ElseIf varType Is GetType(SalLong) Then
                    Dim longVal As SalLong = CType(myVariables(varIdx), SalLong)
                    If Not longVal.IsNull Then
                        destDataRow.Item(myInputVars.Length + varIdx) = CType(myVariables(varIdx), SalLong).Value
                    Else
                        destDataRow.Item(myInputVars.Length + varIdx) = System.DBNull.Value
                    End If
                ElseIf varType Is GetType(SalDecimal) Then
                    Dim decVal As SalDecimal = CType(myVariables(varIdx), SalDecimal)
                    If Not decVal.IsNull Then
                        destDataRow.Item(myInputVars.Length + varIdx) = CType(myVariables(varIdx), SalDecimal).Value
                    Else
                        destDataRow.Item(myInputVars.Length + varIdx) = System.DBNull.Value
                    End If
                ElseIf varType Is GetType(Byte()) Then
                    ' A byte array set by SetObjectVar goes straight into the Byte() or Object
                    ' column.
                    destDataRow.Item(myInputVars.Length + varIdx) = myVariables(varIdx)
                End If
            End If
        Catch ex As Exception
            ' Failures are only traced and do not set the error flag, so the row is still added.
            SalTrace.WriteLine("SalReportWindow", "AddVariableToDataRow", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads grid row rowNum into a new data row. False marks the end of the grid or a failure.
    ''' </summary>
    Private Function AddRowOfGridToDataset(ByVal rowNum As Integer) As Boolean
        Try

            ' SetContext fails past the last row, which is how the grid signals the end. A missing
            ' driving window also returns False.
            If (Not myDrivingWindow Is Nothing AndAlso CType(myDrivingWindow, ISalGrid).SetContext(rowNum)) = False Then
                Return False
            End If
            ' ReportBuilder keeps a single row, as in AddRowOfDataToDataset.
            If SalReport.currentReportingTool = SalReport.ReportingToolName.ReportBuilder Then
                myDataTable.Rows.Clear()
            End If
            Dim newRow As DataRow = myDataTable.NewRow()
            Dim I As Integer
            For I = 0 To myGridSourceCols.GetUpperBound(0)
                ' String columns are split by their declared data type, because a string column
                ' can hold numbers or other values.
                If TypeOf myGridSourceCols(I) Is SalColumnString Then
                    ' An empty string in a column whose DataType is DT_Number is stored as 0.
                    If CType(myGridSourceCols(I), SalColumnString).Value = "" AndAlso myGridSourceCols(I).DataType = SalWindows.DT_Number Then
                        newRow.Item(I) = 0
                    ElseIf myGridSourceCols(I).DataType <> SalWindows.DT_String Then
                        ' The value is read by late binding through CObj, so the column class
                        ' decides what Value returns.
                        newRow.Item(I) = CObj(myGridSourceCols(I)).Value
                    Else
                        ' Type is SAL_DATA_CHAR Take away the padding
                        newRow.Item(I) = CType(myGridSourceCols(I), SalColumnString).Value
                    End If
                ElseIf TypeOf myGridSourceCols(I) Is SalColumnLong Then
                    ' Null numeric and date cells stay DBNull instead of becoming 0 or a default
                    ' date.
                    If Not DirectCast(myGridSourceCols(I), SalColumn).IsNull Then
                        newRow.Item(I) = CType(myGridSourceCols(I), SalColumnLong).Value
                    End If
                ElseIf TypeOf myGridSourceCols(I) Is SalColumnDecimal Then
                    If Not DirectCast(myGridSourceCols(I), SalColumn).IsNull Then
                        newRow.Item(I) = CType(myGridSourceCols(I), SalColumnDecimal).Value
                    End If
                ElseIf TypeOf myGridSourceCols(I) Is SalColumnDate Then
                    If Not DirectCast(myGridSourceCols(I), SalColumn).IsNull Then
                        newRow.Item(I) = CType(myGridSourceCols(I), SalColumnDate).Value
                    End If
                End If
            Next
            ' Variables are appended exactly as for standard reports.
            If myVariablesFlag Then
                Dim J As Integer
                For J = 0 To myVariables.Length - 1
                    AddVariableToDataRow(newRow, J)
                Next
            End If
            ' The row is added only after all columns are filled.
            myDataTable.Rows.Add(newRow)
            Return True
        Catch ex As Exception
            ' A failure sets the error flag as well as returning False, so the fetch loop stops.
            SalTrace.WriteLine("SalReportWindow", "AddRowOfGridToDataset", ex.Message, System.Diagnostics.TraceLevel.Warning)
            myReportErrorFlag = True
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Supports reports built to size themselves at run time by passing the input count to a single
    ''' parameter.
    ''' </summary>
    Private Sub CheckForAutocreatedReport()
        Try
            If Not myReportDocument.ParameterFields Is Nothing Then
                ' Only a report whose single parameter is named NumberOfFields is treated this
                ' way. Inputs "A,B,C" set it to 3.
                If myReportDocument.ParameterFields.Count = 1 Then
                    If myReportDocument.ParameterFields(0).Name = "NumberOfFields" Then
                        myReportDocument.SetParameterValue("NumberOfFields", myInputVars.Length)
                    End If
                End If
            End If
        Catch ex As Exception
            SalTrace.WriteLine("SalReportWindow", "CheckForAutocreatedReport", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the RDL file fresh on each call and returns the nodes of the requested section, or
    ''' Nothing.
    ''' </summary>
    Private Function GetXMLSectionAsNodeList(ByVal section As SalReport.XmlSection) As XmlNodeList
        Dim xmlDoc As New XmlDocument()
        ' With no resolver, no external DTDs or entities are fetched while loading.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(SalReport.ReportPath)
        Dim namespaceManager As New XmlNamespaceManager(xmlDoc.NameTable)

        ' The root element is taken as the second node, after the XML declaration. Its first
        ' attribute must be the default namespace URI.
        If xmlDoc.FirstChild.NextSibling.Attributes.Count > 0 Then
            ' The report namespace is bound to the prefix "x", which every XPath below uses.
            namespaceManager.AddNamespace("x", xmlDoc.FirstChild.NextSibling.Attributes(0).Value)
        Else
            ' Without a namespace the result is Nothing, and callers that read Count then throw.
            SalTrace.WriteLine("SalReportWindow", "GetXMLSectionAsNodeList", "Schema url not found in xml file where expected.", System.Diagnostics.TraceLevel.Warning)
            Return Nothing
        End If

        Select Case section
            Case SalReport.XmlSection.DataFields
                ' Field elements under any DataSet, in document order.
                Return xmlDoc.SelectNodes("//x:DataSet/x:Fields/x:Field", namespaceManager)
            Case SalReport.XmlSection.BreakGroups
                Return xmlDoc.SelectNodes("//x:TableGroups/x:TableGroup/x:Grouping/x:GroupExpressions/x:GroupExpression", namespaceManager)
            Case SalReport.XmlSection.DataSetName
                Return xmlDoc.SelectNodes("//x:DataSets/x:DataSet", namespaceManager)
        End Select
        Return Nothing
    End Function

#End Region 'Helper methods for AddData

#Region "Microsoft RDL Methods"
    ''' <summary>
    ''' Index of the next page to print. It is reset before each PrintDocument run.
    ''' </summary>
    Private m_currentPageIndex As Integer
    ''' <summary>
    ''' One stream per rendered page, filled by CreateStream during Export.
    ''' </summary>
    Private m_streams As IList(Of Stream)

    ''' <summary>
    ''' Draws one page per call. With three streams the calls use indexes 0, 1 and 2, and the third
    ''' call sets HasMorePages to False.
    ''' </summary>
    Private Sub PrintPage(ByVal sender As Object, ByVal ev As PrintPageEventArgs)
        ' Each stream holds one EMF page, so it can be read back as a metafile.
        Dim pageImage As New System.Drawing.Imaging.Metafile(m_streams(m_currentPageIndex))

        ' Draw the report content
        ev.Graphics.DrawImage(pageImage, ev.PageBounds)

        ' Prepare for the next page. Make sure we haven't hit the end.
        m_currentPageIndex += 1
        ' Printing ends once the index reaches the stream count.
        ev.HasMorePages = (m_currentPageIndex < m_streams.Count)
    End Sub
    ''' <summary>
    ''' Renders the local report into EMF page streams for PrintPage.
    ''' </summary>
    Private Sub Export(ByVal report As Microsoft.Reporting.WinForms.LocalReport)
        Try
            ' Letter size with zero margins. PrintPage later stretches each page over the full
            ' printable bounds.
            Dim deviceInfo As String = _
                "<DeviceInfo>" + _
                "  <OutputFormat>EMF</OutputFormat>" + _
                "  <PageWidth>8.5in</PageWidth>" + _
                "  <PageHeight>11in</PageHeight>" + _
                "  <MarginTop>0in</MarginTop>" + _
                "  <MarginLeft>0in</MarginLeft>" + _
                "  <MarginRight>0in</MarginRight>" + _
                "  <MarginBottom>0in</MarginBottom>" + _
                "</DeviceInfo>"
            Dim warnings() As Warning = Nothing
            ' A fresh list is made for each export, so pages from an earlier run are not printed
            ' again.
            m_streams = New List(Of Stream)()
            ' Render calls CreateStream once for each page it produces.
            report.Render("Image", deviceInfo, AddressOf Me.CreateStream, warnings)
            ' Each stream is rewound so the Metafile constructor reads it from the start.
            For Each stream As Stream In m_streams
                stream.Position = 0
            Next
        Catch ex As Exception
            ' A render failure is only traced, and printing then starts from whatever streams
            ' exist.
            SalTrace.WriteLine("SalReportWindow", "Export", ex.Message, TraceLevel.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Stream factory for Render. It creates a file for each requested stream and records the
    ''' stream for printing.
    ''' </summary>
    Private Function CreateStream(ByVal name As String, ByVal fileNameExtension As String, _
        ByVal encoding As System.Text.Encoding, ByVal mimeType As String, _
        ByVal willSeek As Boolean) As Stream

        ' The path is relative to the process's current directory, two levels up. FileMode.Create
        ' overwrites an existing file of the same name.
        Dim stream As Stream = New FileStream(("..\..\" + name + "." + fileNameExtension), FileMode.Create)
        ' The order of the list follows the order in which Render asks for the pages.
        m_streams.Add(stream)
        Return stream
    End Function

#End Region

#Region "ReportBuilder Methods"

    ''' <summary>
    ''' Builds the standalone preview menu. The File and View handlers depend on the item order used
    ''' here.
    ''' </summary>
    Private Sub InitializePreviewMenu()
        Me.myMenuPreview = New Menu
        ' TryFindResource returns Nothing when the application defines no such brush.
        Me.myMenuPreview.Background = CType(System.Windows.Application.Current.TryFindResource("FormBackgroundBrush"), System.Windows.Media.Brush)

        ' File Menu
        Dim menu_File As New MenuItem
        ' The underscore makes F the access key.
        menu_File.Header = "_File"
        ' MouseEnter, not Click, refreshes the enabled items, so they are correct before the
        ' submenu opens.
        AddHandler menu_File.MouseEnter, AddressOf File_Clicked
        Me.myMenuPreview.Items.Add(menu_File)
        Dim item_First As New MenuItem
        item_First.Header = "First Page"
        AddHandler item_First.Click, AddressOf FirstPage_Clicked
        menu_File.Items.Add(item_First)
        Dim item_Prev As New MenuItem
        item_Prev.Header = "Previous Page"
        AddHandler item_Prev.Click, AddressOf PrevPage_Clicked
        menu_File.Items.Add(item_Prev)
        Dim item_Next As New MenuItem
        item_Next.Header = "Next Page"
        AddHandler item_Next.Click, AddressOf NextPage_Clicked
        menu_File.Items.Add(item_Next)
        Dim item_Last As New MenuItem
        item_Last.Header = "Last Page"
        AddHandler item_Last.Click, AddressOf LastPage_Clicked
        menu_File.Items.Add(item_Last)
        Dim item_Goto As New MenuItem
        item_Goto.Header = "Goto Page"
        AddHandler item_Goto.Click, AddressOf GotoPage_Clicked
        menu_File.Items.Add(item_Goto)
        Dim item_Close As New MenuItem
        item_Close.Header = "Close Report"
        AddHandler item_Close.Click, AddressOf CloseReport_Clicked
        menu_File.Items.Add(item_Close)

        ' View Menu
        Dim menu_View As New MenuItem
        menu_View.Header = "_View"
        ' Same MouseEnter pattern, so the check marks reflect the document's current size mode.
        AddHandler menu_View.MouseEnter, AddressOf View_Clicked
        Me.myMenuPreview.Items.Add(menu_View)
        Dim item_ActualSize As New MenuItem
        item_ActualSize.Header = "Actual Size"
        AddHandler item_ActualSize.Click, AddressOf ActualSize_Clicked
        menu_View.Items.Add(item_ActualSize)
        Dim item_Fit As New MenuItem
        item_Fit.Header = "Fit In Window"
        AddHandler item_Fit.Click, AddressOf FitInWindow_Clicked
        menu_View.Items.Add(item_Fit)

        ' Print Menu
        Dim menu_Print As New MenuItem
        menu_Print.Header = "_Print"
        Me.myMenuPreview.Items.Add(menu_Print)
        Dim item_PrintReport As New MenuItem
        item_PrintReport.Header = "Print Report"
        AddHandler item_PrintReport.Click, AddressOf Print_Clicked
        menu_Print.Items.Add(item_PrintReport)
        Dim item_PrinterSetup As New MenuItem
        item_PrinterSetup.Header = "Printer _Setup"
        ' The Printer Setup item is added without a Click handler.
        menu_Print.Items.Add(item_PrinterSetup)
    End Sub

    ''' <summary>
    ''' Accepts commands 1 to 9 and stores them for every engine. Only ReportBuilder runs the
    ''' command right away. Crystal and RDL return False and apply the stored command on their next
    ''' preview.
    ''' </summary>
    Public Function Command(ByVal nCommand As Long) As Boolean Implements ISalReportWindow.Command
        ' Values such as 0 or 10 are rejected without being stored.
        If nCommand <= 0 OrElse nCommand >= 10 Then
            Return False
        End If
        myReportCommand = nCommand
        ' ReportBuilder runs the command on a worker thread and waits while pumping messages.
        If SalReport.currentReportingTool = SalReport.ReportingToolName.ReportBuilder Then
            ExecuteReportBuilderCommand()
            Return True
        End If
        ' False here means the command was not executed yet. It is still stored.
        Return False
    End Function

    ''' <summary>
    ''' Treats a handler's reply as true or false. Nothing and an Integer or Long 0 are false, and
    ''' the wrapper types use their own ToBool.
    ''' </summary>
    Private Function ToBoolean(ByVal value As Object) As Boolean
        ' A missing reply counts as false here, which is why HandleFirstFetch tests for Nothing
        ' before calling this.
        If value Is Nothing Then
            Return False
        ElseIf TypeOf value Is Integer AndAlso CType(value, Integer) = 0 Then
            Return False
        ElseIf TypeOf value Is Long AndAlso CType(value, Long) = 0 Then
            Return False
        ElseIf TypeOf value Is SalDecimal Then
            Return CType(value, SalDecimal).ToBool
        ElseIf TypeOf value Is SalLong Then
            Return CType(value, SalLong).ToBool
        ElseIf TypeOf value Is IConvertible Then
            ' Other convertible values use Convert.ToBoolean. A non-zero number gives True, the
            ' string "True" gives True, and a string such as "1" throws a FormatException.
            Return Convert.ToBoolean(value)
        Else
            ' Objects that are not convertible count as true.
            Return True
        End If
    End Function

    ''' <summary>
    ''' The server raises this on the thread running the document work. The call is marshalled
    ''' synchronously onto this window's dispatcher.
    ''' </summary>
    Private Function m_RB_Doc_FetchFirst() As Boolean Handles m_RB_Doc.FetchFirst
        ' A window that is not current returns the default False, which ends the fetch for that
        ' document.
        If m_CurrentWindow Is Me Then
            Return Me.Dispatcher.Invoke(myFetchFirstDelegate)
        End If
    End Function

    ''' <summary>
    ''' Delegates are created once per window and reused for every event.
    ''' </summary>
    Private myFetchFirstDelegate As New HandleFetchDelegate(AddressOf HandleFirstFetch)
    Private myFetchNextDelegate As New HandleFetchDelegate(AddressOf HandleFetchNext)
    Private myFetchInputDataDelegate As New HandleFetchInputDataDelegate(AddressOf HandleFetchInputData)
    Private myGenerationNotifyDelegate As New HandleGenerationNotifyDelegate(AddressOf HandleGenerationNotify)

    ''' <summary>
    ''' Shared signature of the first-fetch and next-fetch handlers.
    ''' </summary>
    Private Delegate Function HandleFetchDelegate() As Boolean

    ''' <summary>
    ''' First fetch for ReportBuilder. A reply to SAM_ReportFetchInit that is present and false ends the report
    ''' before any row is fetched. A Nothing reply carries on.
    ''' </summary>
    Private Function HandleFirstFetch() As Boolean
        ' Any exception ends the fetch by returning False.
        Try
            If myReportType = ReportTypeEnum.StandardReport Then
                ' The init message is sent only for standard reports. Grid reports start directly
                ' at row 0.
                Dim retValue As Object = SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportFetchInit, m_handle, SalMsgParam.Zero)
                If retValue IsNot Nothing AndAlso Not ToBoolean(retValue) Then
                    Return False
                End If
                ' The first data row is fetched at once, so FetchFirst already delivers row 1.
                retValue = SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportFetchNext, m_handle, SalMsgParam.Zero)
                ' An empty table is expected in EvalAtRuntime mode, because the row is only built
                ' further down from the bind variables. With immediate binding the handler of
                ' SAM_ReportFetchNext must already have added the row.
                If myDataTable.Rows.Count = 0 Then
                    'If zero rows inserted in the first pass, then get out. Since there is no data.
                    If Not SalReport.BindingMode = EvalBindingMode.EvalAtRuntime Then
                        SalTrace.WriteLine("SalReportWindow", "FetchFirst", "No data in DataTable.  Did you call AddRowOfDataToDataset() in the ReportFetchNext event handler?", System.Diagnostics.TraceLevel.Warning)
                        Return False
                    End If
                End If
                ' A reply of Nothing or 0 counts as no first row.
                If Not ToBoolean(retValue) Then
                    Return False
                Else
                    If SalReport.BindingMode = EvalBindingMode.EvalAtRuntime Then
                        ' The array is sized from the bind variables. The getter delegate must
                        ' exist, as in RunDataGatheringLoop.
                        Dim varsArray(myBindVars.Length - 1) As Object
                        myGetDataArrayDelegate(myDrivingWindow, CType(myDrivingWindow, IVarLookupWindow), varsArray)
                        AddRowOfDataToDataset(varsArray)
                    End If
                End If
            Else
                ' FetchNext advances this pointer before reading the next grid row.
                m_RB_RowNum = 0 ' Set the Row pointer to the first row.
                If Not AddRowOfGridToDataset(m_RB_RowNum) Then
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            SalTrace.WriteLine("SalReportWindow", "RB_Doc_FetchFirst", ex.Message, System.Diagnostics.TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Signature used to marshal FetchInputData. The ByRef value is left out, because Invoke passes
    ''' arguments by value.
    ''' </summary>
    Private Delegate Function HandleFetchInputDataDelegate(ByVal lIndex As Integer, ByVal lpszInputName As String, ByVal lDataType As Integer) As Boolean

    ''' <summary>
    ''' The server asks for one input value at a time. The value travels back through
    ''' fetchInputDataValue, because the ByRef parameter cannot cross Dispatcher.Invoke.
    ''' </summary>
    Private Function m_RB_Doc_FetchInputData(ByVal lIndex As Integer, ByVal lpszInputName As String, ByVal lDataType As Integer, ByRef Value As Object) As Boolean Handles m_RB_Doc.FetchInputData
        If m_CurrentWindow Is Me Then
            ' Invoke returns Object, and it is converted to Boolean here.
            Dim returnValue As Boolean = Me.Dispatcher.Invoke(myFetchInputDataDelegate, lIndex, lpszInputName, lDataType)
            ' The field is read right after the synchronous call, so each request gets the value
            ' its own handler wrote.
            Value = fetchInputDataValue
            Return returnValue
        End If
    End Function

    ''' <summary>
    ''' Carries the result from HandleFetchInputData to the event handler.
    ''' </summary>
    Private fetchInputDataValue As Object
    ''' <summary>
    ''' Answers the server from the single row the fetch handlers keep. The name is matched against
    ''' the upper-cased column names.
    ''' </summary>
    Private Function HandleFetchInputData(ByVal lIndex As Integer, ByVal lpszInputName As String, ByVal lDataType As Integer) As Boolean
        Dim returnValue As Boolean = False
        Try
            'Immediate Event Handler
            If myDataTable.Rows.Count = 1 Then
                ' Each input is looked up by name, so the column order does not need to match the
                ' server's input index.
                For Each column As DataColumn In myDataTable.Columns
                    ' The input name is upper-cased to match the column names set by
                    ' CreateTableForReportBuilder.
                    If column.ColumnName = lpszInputName.ToUpper Then
                        Try
                            ' DBNull is returned to the server as Nothing.
                            If Not TypeOf myDataTable.Rows(0).Item(column) Is System.DBNull Then
                                fetchInputDataValue = myDataTable.Rows(0).Item(column)
                            Else
                                ' A null cell still counts as found, and the call returns True.
                                fetchInputDataValue = Nothing
                            End If
                            returnValue = True
                        Catch ex As Exception
                            SalTrace.WriteLine("SalReportWindow", "RB_Doc_FetchInputData", ex.Message, System.Diagnostics.TraceLevel.Error)
                            fetchInputDataValue = Nothing
                        End Try
                        ' The search stops at the first matching column.
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            SalTrace.WriteLine("SalReportWindow", "RB_Doc_FetchInputData", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Marshalled the same way as FetchFirst. It is answered only by the current window.
    ''' </summary>
    Private Function m_RB_Doc_FetchNext() As Boolean Handles m_RB_Doc.FetchNext
        If m_CurrentWindow Is Me Then
            Return Me.Dispatcher.Invoke(myFetchNextDelegate)
        End If
    End Function

    ''' <summary>
    ''' Current grid row for ReportBuilder grid reports. It is reset by HandleFirstFetch.
    ''' </summary>
    Private m_RB_RowNum As Integer

    ''' <summary>
    ''' Supplies each row after the first for ReportBuilder. False tells the server there is no more
    ''' data.
    ''' </summary>
    Private Function HandleFetchNext() As Boolean
        Try
            If myReportType = ReportTypeEnum.StandardReport Then
                ' Each server request becomes one SAM_ReportFetchNext to the driving window.
                Dim retValue As Object = SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportFetchNext, m_handle, SalMsgParam.Zero)
                ' A reply of Nothing or 0 ends the data.
                If Not ToBoolean(retValue) Then
                    Return False
                Else
                    ' In EvalAtRuntime mode the row is built here from the bind variables.
                    ' Otherwise the handler must already have added it.
                    If SalReport.BindingMode = EvalBindingMode.EvalAtRuntime Then
                        Dim varsArray(myBindVars.Length - 1) As Object
                        myGetDataArrayDelegate(myDrivingWindow, CType(myDrivingWindow, IVarLookupWindow), varsArray)
                        AddRowOfDataToDataset(varsArray)
                    End If
                    ' With immediate binding the SAM_ReportFetchNext handler must add the row. An empty table
                    ' ends the fetch even when the reply was true.
                    If myDataTable.Rows.Count = 0 Then
                        Return False
                    End If
                End If
            Else
                ' Moves to the next grid row, and SetContext on that row decides whether data
                ' remains.
                m_RB_RowNum = m_RB_RowNum + 1
                If Not AddRowOfGridToDataset(m_RB_RowNum) Then
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            SalTrace.WriteLine("SalReportWindow", "RB_Doc_FetchNext", ex.Message, System.Diagnostics.TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Forwards the server's section notifications on this window's dispatcher, and only for the
    ''' current window.
    ''' </summary>
    Private Sub m_RB_Doc_GenerationNotify(ByVal lNotify As Integer) Handles m_RB_Doc.GenerationNotify
        If m_CurrentWindow Is Me Then
            Me.Dispatcher.Invoke(myGenerationNotifyDelegate, lNotify)
        End If
    End Sub

    ''' <summary>
    ''' Reset when the server reports a start and set at notification 49.
    ''' </summary>
    Private bReportFooterDone As Boolean

    ''' <summary>
    ''' Signature used to marshal the notification number.
    ''' </summary>
    Private Delegate Sub HandleGenerationNotifyDelegate(ByVal lNotify As Integer)

    ''' <summary>
    ''' Maps server notification n from 4 to 66 onto SAM_ReportNotify with parameter n - 3. For
    ''' example, 4 gives 1, 49 gives 46 and 66 gives 63. Notification 1 sends SAM_ReportStart instead, and
    ''' 2, 3 and 67 send nothing.
    ''' </summary>
    Private Sub HandleGenerationNotify(ByVal lNotify As Integer)
        ' Each server code from 4 to 66 is forwarded as SAM_ReportNotify with the code minus 3.
        Select Case lNotify
            ' The start code sends SAM_ReportStart and clears the footer flag for the new run.
            Case 1
                bReportFooterDone = False
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportStart, m_handle, SalMsgParam.Zero)
            ' Codes 2 and 3, and 67 below, are accepted and ignored.
            Case 2
            Case 3
            ' Code 4 forwards as 1, and every following case keeps that offset of 3.
            Case 4
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 1L)
            Case 5
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 2L)
            Case 6
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 3L)
            Case 7
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 4L)
            Case 8
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 5L)
            Case 9
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 6L)
            Case 10
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 7L)
            Case 11
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 8L)
            Case 12
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 9L)
            Case 13
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 10L)
            Case 14
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 11L)
            Case 15
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 12L)
            Case 16
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 13L)
            Case 17
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 14L)
            Case 18
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 15L)
            Case 19
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 16L)
            Case 20
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 17L)
            Case 21
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 18L)
            Case 22
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 19L)
            Case 23
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 20L)
            Case 24
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 21L)
            Case 25
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 22L)
            Case 26
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 23L)
            Case 27
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 24L)
            Case 28
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 25L)
            Case 29
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 26L)
            Case 30
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 27L)
            Case 31
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 28L)
            Case 32
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 29L)
            Case 33
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 30L)
            Case 34
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 31L)
            Case 35
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 32L)
            Case 36
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 33L)
            Case 37
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 34L)
            Case 38
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 35L)
            Case 39
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 36L)
            Case 40
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 37L)
            Case 41
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 38L)
            Case 42
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 39L)
            Case 43
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 40L)
            Case 44
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 41L)
            Case 45
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 42L)
            Case 46
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 43L)
            Case 47
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 44L)
            Case 48
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 45L)
            Case 49
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 46L)
                ' The footer flag is set after notification 46 has been forwarded.
                bReportFooterDone = True
            Case 50
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 47L)
            Case 51
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 48L)
            Case 52
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 49L)
            Case 53
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 50L)
            Case 54
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 51L)
            Case 55
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 52L)
            Case 56
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 53L)
            Case 57
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 54L)
            Case 58
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 55L)
            Case 59
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 56L)
            Case 60
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 57L)
            Case 61
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 58L)
            Case 62
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 59L)
            Case 63
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 60L)
            Case 64
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 61L)
            Case 65
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 62L)
            Case 66
                SalWindows.SendMsg(myDrivingWindow, SalWindows.SAM_ReportNotify, m_handle, 63L)
            ' Code 67 is accepted and ignored, as are unlisted codes.
            Case 67
        End Select
    End Sub

    Private Sub CloseReportBuilder()

    End Sub


#End Region

    ''' <summary>
    ''' Type codes shared with ReportBuilder. Inputs, variables and template columns all use 1 for
    ''' datetime, 3 for number, 4 for string and 5 for object.
    ''' </summary>
    Friend Enum ColumnType
        kUndefined = 0
        kDateTime = 1
        kNumber = 3
        kString = 4
        kObject = 5
        kRichText = 6
    End Enum
End Class
