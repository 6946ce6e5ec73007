Imports Elmerio.TD.Interop.ReportBuilder

#Region "cReport class"
''' SALEXPORT_BEGIN_CLASS "cReport" "A Report is used to define a report. It contains a list of <GT cReportGroup>Report Groups,</GT> <GT cReportInput>Report Inputs,</GT> <GT cReportVariable>Variables,</GT> as well as page setup and provides functions for saving the report and controlling the RB designer."
Public Class cReport
	Inherits Windows.SalFunClassBase

	''' <summary>
	''' Wraps one designer application and at most one open document. rptDoc is Nothing until
	''' OpenReportFromFile succeeds, and every public method except Destroy2 returns False while
	''' it is Nothing.
	''' </summary>
	Private rptApp As Application
	Private rptDoc As Document

	#Region "Destroy Function"

		''' <summary>
		''' Use this function to destroy a report instance created in memory. The report instance is not affected.
		''' </summary>
		''' <returns>True if successful, False otherwise</returns>
		Public Function Destroy2() As Boolean
			' Only the document reference is dropped. The application stays alive and Close2
			' is still needed to quit it, though Close2 then returns False because no document
			' is held.
			rptDoc = Nothing
			Return True
		End Function

	#End Region

	#Region "Attach Functions"
	' Functions that attach a class to an object in the report.

		''' <summary>
		''' Use this function to attach a cReportFormula object to the report instance. This allows the cReportFormula functions to be called on the report's formula textbox.
		''' </summary>
		''' <param name="formulas"> Formula object to attach.</param>
		''' <returns> Boolean value indicating success or failure of the operation.</returns>
		Public Function AttachFormulas(ByRef formulas As cReportFormulas) As Boolean
			Dim bResult As Boolean
			bResult = False
			Try
				If rptDoc IsNot Nothing Then
					If formulas Is Nothing Then
						formulas = New cReportFormulas
					End If
					' The whole document is handed to the formulas object, not a single
					' expression.
					formulas.AttachMyReport(rptDoc)
					bResult = True
				End If
			Catch ex As Exception
				SalSystem.SalTrace.WriteLine("cReport", "AttachFormulas", ex.Message, Diagnostics.TraceLevel.Error)
			End Try
			Return bResult
		End Function

		''' <summary>
		''' Use this function to attach a cReportGroup object to the report instance.
		''' </summary>
		''' <param name="group">Group object to attach.</param>
		''' <param name="nGroupType">Group object type (i.e. GROUPTYPE_PAGEHEADER).</param>
		''' <returns> Boolean value indicating success or failure of the operation.</returns>
		Public Function AttachGroup(ByRef group As cReportGroup, ByVal nGroupType As Int64) As Boolean
			Dim bResult As Boolean
			Dim oCppGroup As ReportGroup
			bResult = False
			Try
				If rptDoc IsNot Nothing Then
					oCppGroup = rptDoc.GetReportGroup(nGroupType)
					If group Is Nothing Then
						group = New cReportGroup
					End If
					' The group gets the document as well as the designer group, so it can
					' work with the report beyond the group itself.
					group.AttachMe(oCppGroup, rptDoc)

					bResult = True
				End If
			Catch ex As Exception
				SalSystem.SalTrace.WriteLine("cReport", "AttachGroup", ex.Message, Diagnostics.TraceLevel.Error)
			End Try

			Return bResult
		End Function

		''' <summary>
		''' Use this function to attach a cReportInput object to the report instance.
		''' </summary>
		''' <param name="input">Input object to attach.</param>
		''' <param name="nIndex">Index of the report input.</param>
		''' <returns> Boolean value indicating success or failure of the operation.</returns>
		Public Function AttachInput(ByRef input As cReportInput, ByVal nIndex As Int64) As Boolean
			Dim bResult As Boolean
			Dim cppInput As Elmerio.TD.Interop.ReportBuilder.ReportInput
			Dim sName As String
			bResult = False
			Try
				If rptDoc IsNot Nothing Then
					' Inputs are looked up by name, not by index. The index is turned into a
					' name first, and an empty name stops the attach with False.
					sName = GetInputNameByIndex(nIndex)
					If sName <> String.Empty Then
						cppInput = rptDoc.GetInputFromName(sName)
						If input Is Nothing Then
							input = New cReportInput
						End If
						input.AttachMyInput(cppInput)
						bResult = True
					End If
				End If

			Catch ex As Exception
				SalSystem.SalTrace.WriteLine("cReport", "AttachInput", ex.Message, Diagnostics.TraceLevel.Error)
			End Try

			Return bResult
		End Function

		''' <summary>
		''' Use this function get an input name given an index. The input names are found in the Input combo box of the report (View->Report Inputs).
		''' </summary>
		''' <param name="nIndex"></param>
		''' <returns>String. Name of the input</returns>
		Private Function GetInputNameByIndex(ByVal nIndex As Integer) As String
			Dim sResult As String
			Dim sValues As String
			Dim nInputCount As Integer
			Dim pArr() As String
			sResult = String.Empty
			Try
				If rptDoc IsNot Nothing Then
					sValues = String.Empty
					' The count comes back as the return value, and the names are read back
					' from sValues as a comma-separated list. For example, "a,b,c" with a
					' count of 3 and nIndex 1 gives "b".
					nInputCount = rptDoc.GetInputs(sValues)
					' An index at or past the count leaves the result empty, which AttachInput
					' treats as failure. A negative index throws on the array access, and the
					' exception is traced so the empty string is returned.
					If nIndex < nInputCount Then
						pArr = sValues.Split(","c)
						sResult = pArr(nIndex)
					End If
				End If

			Catch ex As Exception
				SalSystem.SalTrace.WriteLine("cReport", "GetInputNameByIndex", ex.Message, Diagnostics.TraceLevel.Error)
			End Try

			Return sResult
		End Function

		''' <summary>
		''' Use this function to attach a cReportVariable object to the report instance.
		''' </summary>
		''' <param name="variable">Variable object to attach.</param>
		''' <param name="nIndex">Index of the variable.</param>
		''' <returns> Boolean value indicating success or failure of the operation.</returns>
		Public Function AttachVariable(ByRef variable As cReportVariable, ByVal nIndex As Int64) As Boolean
			Dim bResult As Boolean
			Dim cppVar As ReportVariable
			Dim sName As String
			bResult = False
			Try
				If rptDoc IsNot Nothing Then
					sName = GetVariableNameByIndex(nIndex)
					cppVar = rptDoc.GetVariableFromName(sName)

					If variable Is Nothing Then
						variable = New cReportVariable
					End If
					' If no variable has the derived name, whatever GetVariableFromName
					' returns is attached as is, and True is still returned.
					variable.AttachMe(cppVar)

					bResult = True
				End If
			Catch ex As Exception
				SalSystem.SalTrace.WriteLine("cReport", "AttachVariable", ex.Message, Diagnostics.TraceLevel.Error)
			End Try
			Return bResult
		End Function

		''' <summary>
		''' Use this function to get a report variable given an index. The variables are found in the variable panel of the report or in the Variable combo box of the report (View->Report Variables).
		''' </summary>
		''' <param name="nIndex"></param>
		''' <returns>String. Name of the variable.</returns>
		Private Function GetVariableNameByIndex(ByVal nIndex As Integer) As String
			Dim sResult As String
			Dim sValues As String
			Dim nVarCount As Integer
			Dim pArr() As String
			sResult = String.Empty
			Try
				' Get _all_ parameters
				sValues = String.Empty
				' With rptDoc Nothing this call throws NullReferenceException. It is traced
				' and an empty name is returned. The names are parsed the same way as in
				' GetInputNameByIndex.
				nVarCount = rptDoc.GetVariables(sValues)
				If nIndex < nVarCount Then
					pArr = sValues.Split(","c)
					sResult = pArr(nIndex)
				End If
			Catch ex As Exception
				SalSystem.SalTrace.WriteLine("cReport", "GetVariableNameByIndex", ex.Message, Diagnostics.TraceLevel.Error)
			End Try
			Return sResult
		End Function

	#End Region

	''' <summary>
	''' Use this function to close the report.
	''' <remarks>This function _MUST_ be called after opening the report to prevent clobbering the Visual Studio design instance.</remarks>
	''' </summary>
	''' <returns>True if successful, False otherwise</returns>
	Public Function Close2() As Boolean
		Dim bResult As Boolean
		bResult = False
		Try
			' close open handles
			If rptDoc IsNot Nothing Then
				' The result reflects only the document close. When no document is held the
				' application is still quit, but False is returned. The document is closed
				' before its application is quit.
				rptDoc.Close(False)
				bResult = True
			End If

			' Clearing rptApp makes the next OpenReportFromFile start a new application
			' instead of reusing the one that was quit.
			If rptApp IsNot Nothing Then
				rptApp.Quit()
				rptApp = Nothing
			End If

		Catch ex As Exception
			SalSystem.SalTrace.WriteLine("cReport", "Close2", ex.Message, Diagnostics.TraceLevel.Error)
		End Try

		Return bResult
	End Function

	''' <summary>
	''' Use this function to create a new Report Group in the report instance.
	''' </summary>
	''' <param name="group">Group object. Contains the name and data type of the input.</param>
	''' <param name="groupType">Integer. The type of group to be created. Can be one of the GROUPTYPE_* constants.</param>
	''' <param name="input">Input object. The data will be sorted/grouped by the value contained in the input.</param>
	''' <returns>Boolean value indicating success or failure of the operation.</returns>
	Public Function CreateGroup(ByRef group As cReportGroup, ByVal groupType As Long, ByVal input As cReportInput) As Boolean

		Dim result As Boolean
		Dim oCppGroup As Object
		Dim cppGroup As ReportGroup
		Dim sName As String
		result = False

		Try
			If rptDoc IsNot Nothing Then
				Select Case groupType
					' Only group types 1 to 8 are built. Any other value is traced as a
					' warning and returns False. Within this range CInt cannot overflow.
					Case SalReport.CGRE_GT_Break01 To SalReport.CGRE_GT_Break08
						If input IsNot Nothing Then
							sName = String.Empty
							' The break group is keyed on the input's name. An input that
							' cannot report its name skips CreateReportBreakGroup and returns
							' False.
							If input.GetName(sName) Then
								oCppGroup = rptDoc.CreateReportBreakGroup(CInt(groupType), sName)
								If oCppGroup IsNot Nothing Then
									cppGroup = CType(oCppGroup, ReportGroup)
									If group Is Nothing Then
										group = New cReportGroup
									End If
									group.AttachMe(cppGroup, rptDoc)
									result = True
								End If
							End If
						End If
					Case Else
						SalSystem.SalTrace.WriteLine("cReport", "CreateGroup", "Unexpected group type encountered.", Diagnostics.TraceLevel.Warning)
				End Select

			End If

		Catch ex As Exception
			SalSystem.SalTrace.WriteLine("cReport", "CreateGroup", ex.Message, Diagnostics.TraceLevel.Error)
		End Try

		Return result
	End Function

       ''' <summary>
       ''' Use this function to create a new Report Input in the report instance.
       ''' </summary>
       ''' <param name="input">Input object. Contains the name and data type of the input.</param>
       ''' <param name="sName">String. The name of the input to be created. Enclose expression within bracket &lt;&gt; delimiters.</param>
       ''' <param name="nDataType">Integer. The data type of the input to be created.</param>
       ''' <param name="nInputIndexInsertAfter">Integer. The index of the Report Input after which to insert the new input. 0 corresponds to the first report input. The index may be negative. For example, giving an index of -1 would insert the new Report Input at the very top of the list.</param>
       ''' <returns> Boolean value indicating success or failure of the operation.</returns>
       Public Function CreateInput(ByRef input As cReportInput, ByVal sName As String, ByVal nDataType As Int64, ByVal nInputIndexInsertAfter As Int64) As Boolean
           Dim result As Boolean
           Dim oCppInput As Object
           Dim cppInput As ReportInput
           result = False

           Try
               If rptDoc IsNot Nothing Then
                   ' CInt on the Int64 arguments throws OverflowException for values outside the
                   ' Int32 range. It is caught and traced, and False is returned. The cast to
                   ' ReportInput throws the same way if the designer returns another type.
                   oCppInput = rptDoc.InsertReportInput(sName, CInt(nDataType), CInt(nInputIndexInsertAfter))
                   If oCppInput IsNot Nothing Then
                       cppInput = CType(oCppInput, ReportInput)
                       If input Is Nothing Then
                           input = New cReportInput
                       End If
                       input.AttachMyInput(cppInput)
                       result = True
                   End If
               End If
           Catch ex As Exception
               SalSystem.SalTrace.WriteLine("cReport", "CreateInput", ex.Message, Diagnostics.TraceLevel.Error)
           End Try

           Return result
       End Function


       ''' <summary>
       ''' Use this function to create a new Report Variable in the report instance.
       ''' </summary>
       ''' <param name="variable">Variable object. Contains the name and data type of the variable.</param>
       ''' <param name="sName">String. The name of the variable to be created. Enclose expression within bracket &lt;&gt; delimiters.</param>
       ''' <param name="nDataType">Integer. The data type of the variable to be created.</param>
       ''' <returns> Boolean value indicating success or failure of the operation.</returns>
       Public Function CreateVariable(ByRef variable As cReportVariable, ByVal sName As String, ByVal nDataType As Int64) As Boolean
           Dim result As Boolean
           Dim cppVar As ReportVariable
           result = False
           Try
               If rptDoc IsNot Nothing Then

                   ' CInt throws OverflowException for a data type outside the Int32 range. It is
                   ' traced and False is returned. A Nothing result from the designer also
                   ' returns False.
                   cppVar = rptDoc.CreateReportVariable(sName, CInt(nDataType))
                   If cppVar IsNot Nothing Then
                       If variable Is Nothing Then
                           variable = New cReportVariable
                       End If
                       variable.AttachMe(cppVar)
                       result = True
                   End If

               End If
           Catch ex As Exception
               SalSystem.SalTrace.WriteLine("cReport", "CreateVariable", ex.Message, Diagnostics.TraceLevel.Error)
           End Try
           Return result
       End Function

	''' <summary>
	''' Use this function to get the number of Columns defined in the report.To make page setup changes to the active report use GetActiveReport(),PrintSetup,PrintAcceptData,SetPageSetup.
	''' </summary>
	''' <param name="nColumns"> Number of columns active on report.</param>
	''' <returns>True if successful, False otherwise</returns>
	Public Function GetColumns(ByRef nColumns As Int64) As Boolean
		Dim result As Boolean
		result = False

		Try
			If rptDoc IsNot Nothing Then
				' nColumns is written only when the designer call succeeds. On False the
				' caller's value is unchanged.
				nColumns = rptDoc.GetColumnCount()
				result = True
			End If

		Catch ex As Exception
			SalSystem.SalTrace.WriteLine("cReport", "GetColumns", ex.Message, Diagnostics.TraceLevel.Error)
		End Try

		Return result
	End Function

	''' <summary>
	''' Use this function to count the number of Version Inputs to the active report.
	''' </summary>
	''' <param name="nCount">The number of Inputs to the report.</param>
	''' <returns>Boolean value indicating success or failure of the operation.</returns>
	Public Function GetInputCount(ByRef nCount As Int64) As Boolean
		Dim result As Boolean
		Dim sInputs As String

		result = False
		Try
			If rptDoc IsNot Nothing Then
				sInputs = String.Empty
				' The names string is discarded and only the count is returned.
				' GetInputNameByIndex checks indexes against the same count.
				nCount = rptDoc.GetInputs(sInputs)
				result = True
			End If

		Catch ex As Exception
			SalSystem.SalTrace.WriteLine("cReport", "GetInputCount", ex.Message, Diagnostics.TraceLevel.Error)
		End Try

		Return result
	End Function

       ''' <summary>
       ''' Use this function to get the report Orientation.
       ''' </summary>
       ''' <param name="nOrientation">Orientation of active report (Landscape/Portrait).
       ''' [Landscape: 0,Portrait: 1]</param>
       ''' <returns>True if successful, False otherwise</returns>
       Public Function GetOrientation(ByRef nOrientation As Int64) As Boolean
           Dim result As Boolean
           result = False
           Try
               If rptDoc IsNot Nothing Then
                   nOrientation = rptDoc.GetOrientation()
                   result = True
               End If
           Catch ex As Exception
               SalSystem.SalTrace.WriteLine("cReport", "GetOrientation", ex.Message, Diagnostics.TraceLevel.Error)
           End Try
           Return result
       End Function

       ''' <summary>
       ''' Use this function to get the number of Variables defined in the report instance.
       ''' </summary>
       ''' <param name="nCount">Out parameter used to retrieve variable count.</param>
       ''' <returns>Boolean value indicating success or failure of the operation.</returns>
       Public Function GetVariableCount(ByRef nCount As Int64) As Boolean
           Dim result As Boolean
           Dim sVariables As String
           result = False
           Try
               If rptDoc IsNot Nothing Then
                   sVariables = String.Empty
                   ' Only the count is kept. GetVariableNameByIndex checks indexes against this
                   ' same value.
                   nCount = rptDoc.GetVariables(sVariables)
                   result = True
               End If
           Catch ex As Exception
               SalSystem.SalTrace.WriteLine("cReport", "GetVariableCount", ex.Message, Diagnostics.TraceLevel.Error)
           End Try
           Return result
       End Function

	''' <summary>
	''' Use this function to open a Crystal Report in the Report Builder Designer. The designer window is created and placed in visible state.
	''' </summary>
	''' <param name="sFileName">Fully-qualified name of the file (Ex: "d:\255\apps\demo\rwconst.rpt"). In case that only a filename is given and no path, then the current directory is assumed.</param>
	''' <returns> Boolean value indicating success or failure of the operation.</returns>
	Public Function OpenReportFromFile(ByVal sFileName As String) As Boolean
		Dim bResult As Boolean
		Dim cppDocs As Documents
		bResult = False
		Try

			' A name without a backslash is resolved against the process's current directory,
			' so "rwconst.rpt" becomes CurrentDirectory & "\rwconst.rpt". A Nothing name
			' throws here and the function returns False.
			If sFileName.Contains("\") = False Then
				sFileName = Environment.CurrentDirectory & "\" & sFileName
			End If

			' One designer application serves every open. It is created only on the first
			' open, or after Close2 has released it.
			If rptApp Is Nothing Then
				rptApp = New ApplicationClass
			End If
			cppDocs = rptApp.Documents
			rptDoc = cppDocs.Open(sFileName)

			If rptDoc IsNot Nothing Then
				bResult = True
			End If

		Catch ex As Exception
			SalSystem.SalTrace.WriteLine("cReport", "OpenReportFromFile", ex.Message, Diagnostics.TraceLevel.Error)
		End Try
		Return bResult
	End Function

       ''' <summary>
       ''' Use this function to save the report. It is saved to the file name specified when it was opened.
       ''' </summary>
       ''' <param name="sFileName">String. The name and path of the file the report is to be saved.</param>
       ''' <returns> Boolean value indicating success or failure of the operation.</returns>
       Public Function SaveToFile(ByVal sFileName As String) As Boolean
           Dim result As Boolean
           result = False

           Try
               If rptDoc IsNot Nothing Then
                   ' The designer's own result is passed through. sFileName is used as given,
                   ' with no current-directory prefix as in OpenReportFromFile.
                   result = rptDoc.SaveReportFile(sFileName)
               End If
           Catch ex As Exception
               SalSystem.SalTrace.WriteLine("cReport", "SaveToFile", ex.Message, Diagnostics.TraceLevel.Error)
           End Try

           Return result
       End Function

       ''' <summary>
       ''' Use this function to set the page margins of the report instance.
       ''' </summary>
       ''' <param name="nLeft">Integer. Left margin in hundredths of an inch.</param>
       ''' <param name="nTop">Integer. Top margin in hundredths of an inch.</param>
       ''' <param name="nRight">Integer. Right margin in hundredths of an inch.</param>
       ''' <param name="nBottom">Integer. Bottom margin in hundredths of an inch.</param>
       ''' <returns>Boolean value indicating success or failure of the operation.</returns>
       ''' <remarks>Will automatically set paper type to "Letter" size and Portrait orientation.</remarks>
       Public Function SetPageMargins(ByVal nLeft As Int64, ByVal nTop As Int64, ByVal nRight As Int64, ByVal nBottom As Int64) As Boolean
           Dim result As Boolean
           result = False
           Try
               If rptDoc IsNot Nothing Then
                   ' The designer call takes the margins as top, left, bottom, right, not in this
                   ' function's left, top, right, bottom order. Keep this mapping when editing.
                   ' Each value goes through CInt, so a value outside the Int32 range throws
                   ' OverflowException, which is traced and returns False.
                   result = rptDoc.SetPageMargins(CInt(nTop), CInt(nLeft), CInt(nBottom), CInt(nRight))
               End If
           Catch ex As Exception
               SalSystem.SalTrace.WriteLine("cReport", "SetPageMargins", ex.Message, Diagnostics.TraceLevel.Error)
           End Try
           Return result
       End Function

End Class

#End Region


#Region "cReportBlock class"
''' <summary>
''' Wraps one report block together with the document that owns it. SetObjectFormula needs the
''' document to look up report expressions by index. Both fields are Nothing until AttachMe is
''' called.
''' </summary>
Public Class cReportBlock
	Inherits Windows.SalFunClassBase

	Private myBlock As ReportBlock
	Private myReport As Document

	#Region "internal functions"
	''' <summary>
	''' Used to initialize the class. Can not be called by the developer.
	''' </summary>
	''' <param name="block"> Internal Crystal Report Block </param>
	''' <param name="rpt"> Internal Crystal Report Object </param>
	Friend Sub AttachMe(ByVal block As ReportBlock, ByVal rpt As Document)
		myBlock = block
		myReport = rpt
	End Sub
	#End Region

	#Region "Destroy Function"
	''' <summary>
	''' Use this function to destroy a report block instance created in memory. The report block instance and the report block objects are not affected.
	''' </summary>
	''' <returns>True if successful, False otherwise</returns>
	Public Function Destroy2() As Boolean
		' Both references are dropped together. The block then behaves as unattached, and
		' SetObjectFormula fails through its exception handler.
		myBlock = Nothing
		myReport = Nothing
		Return True
	End Function
	#End Region

	#Region "Attach Functions"
	' Functions that attach a class to an object in the report.

	''' <summary>
	''' Use this function to attach a cReportLine report object to the report block instance.
	''' </summary>
	''' <param name="line"> Line object to attach.</param>
	''' <param name="nLineIndex">  Index of the line.</param>
	''' <returns> Boolean value indicating success or failure of the operation.</returns>
	Public Function AttachLine(ByRef line As cReportLine, ByVal nLineIndex As Int64) As Boolean
		Dim bResult As Boolean
		Dim oCppLine As ReportLine
		bResult = False
		Try
			If myBlock IsNot Nothing Then
				' The index goes through CInt, so an Int64 outside the Int32 range throws and
				' is traced. That case and a Nothing line both give False.
				oCppLine = myBlock.GetLine(CInt(nLineIndex))
				If oCppLine IsNot Nothing Then
					If line Is Nothing Then
						line = New cReportLine
					End If
					line.AttachMe(oCppLine)
					bResult = True
				End If
			End If
		Catch ex As Exception
			SalSystem.SalTrace.WriteLine("cReportBlock", "AttachLine", ex.Message, Diagnostics.TraceLevel.Error)
		End Try
		Return bResult
	End Function

	''' <summary>
	''' Use this function to attach a cReportFormula object to the report instance. This allows the cReportFormula functions to be called on the report's formula textbox.
	''' </summary>
	''' <param name="formula">The formula object to attach.</param>
	''' <returns> Boolean value indicating success or failure of the operation.</returns>
	Public Function AttachObjectFormula(ByRef formula As cReportFormula) As Boolean
		Dim bResult As Boolean
		Dim oCppExpr As ReportExpression
		bResult = False
		Try
			If myBlock IsNot Nothing Then
				oCppExpr = myBlock.GetFormula()
				If oCppExpr IsNot Nothing Then
					If formula Is Nothing Then
						formula = New cReportFormula
					End If
					formula.AttachMyFormula(oCppExpr)
					bResult = True
				End If
			End If
		Catch ex As Exception
			SalSystem.SalTrace.WriteLine("cReportBlock", "AttachObjectFormula", ex.Message, Diagnostics.TraceLevel.Error)
		End Try
		Return bResult
	End Function

	#End Region

	''' <summary>
	''' Use this function to create a new Report Line in the report block instance.
	''' </summary>
	''' <param name="line">The line object.</param>
	''' <param name="nLineIndexInsertAfter">The index of the line after which to insert the new line. 0 corresponds to the first line. The index may be negative. For example, giving an index of -1 would insert the new line at the very top of the list. This parameter is ignored if 0 lines are present.</param>
	''' <returns>Boolean value indicating success or failure of the operation.</returns>
	Public Function CreateLine(ByRef line As cReportLine, ByVal nLineIndexInsertAfter As Int64) As Boolean
		Dim result As Boolean
		Dim nLineCount As Integer
		Dim oLine As Object
		Dim cppLine As ReportLine
		result = False

		Try
			If myBlock IsNot Nothing Then
				nLineCount = myBlock.GetLineCount
				' Accepted indexes run from -1 to the line count minus one; anything else
				' returns False and adds no line. With 3 lines, -1, 0 and 1 insert and 2
				' appends, while -2 and 3 are rejected. With no lines, only -1 passes, and it
				' falls through to the append branch.
				If nLineIndexInsertAfter > -2 AndAlso nLineIndexInsertAfter < nLineCount Then
					cppLine = Nothing
					' Only the last valid index appends. Every lower index, including -1, goes
					' to InsertLine with the same value.
					If nLineIndexInsertAfter < (nLineCount - 1) Then
						oLine = myBlock.InsertLine(CInt(nLineIndexInsertAfter))
						cppLine = CType(oLine, ReportLine)
					Else	' adding after the last line
						oLine = myBlock.AppendLine
						cppLine = CType(oLine, ReportLine)
					End If

					If cppLine IsNot Nothing Then
						If line Is Nothing Then
							line = New cReportLine
						End If
						line.AttachMe(cppLine)
						result = True
					End If
				End If
			End If

		Catch ex As Exception
			SalSystem.SalTrace.WriteLine("cReportBlock", "CreateLine", ex.Message, Diagnostics.TraceLevel.Error)
		End Try

		Return result
	End Function

	''' <summary>
	''' Use this function to get the number of Lines defined in the report block instance.
	''' </summary>
	''' <param name="nCount">Out parameter used to return the number of Lines.</param>
	''' <returns>Boolean value indicating success or failure of the operation.</returns>
	Public Function GetLineCount(ByRef nCount As Int64) As Boolean
		Dim result As Boolean
		result = False

		Try
			If myBlock IsNot Nothing Then
				nCount = myBlock.GetLineCount
				result = True
			End If

		Catch ex As Exception
			SalSystem.SalTrace.WriteLine("cReportBlock", "GetLineCount", ex.Message, Diagnostics.TraceLevel.Error)
		End Try

		Return result
	End Function

	''' <summary>
	''' Use this function to set the formula attached to the report block instance.
	''' </summary>
	''' <param name="formula">The cReportFormula to attach to the Report Block.</param>
	''' <returns>Boolean value indicating whether the operation was successful.</returns>
	Public Function SetObjectFormula(ByVal formula As cReportFormula) As Boolean
		Dim i, nExpCount As Integer
		Dim result As Boolean
		result = False
		Dim sName As String
		Dim cppName As String

		Try
			If formula IsNot Nothing Then
				' A Nothing formula returns False at once. myReport is set only by AttachMe,
				' so on an unattached block this call throws NullReferenceException, which is
				' traced and returns False.
				If myReport.GetReportExpCount(nExpCount) Then
					sName = String.Empty
					cppName = String.Empty
					' The block is bound by index to the first expression whose name equals
					' the formula's name. If none matches, SetFormula is never called and
					' False is returned.
					For i = 0 To nExpCount - 1
						If formula.GetName(sName) Then
							If myReport.GetReportExpByIndex(i).GetName(cppName) Then
								If (sName = cppName) Then
									myBlock.SetFormula(i)
									result = True
									Exit For
								End If
							End If
						End If
					Next
				End If
			End If
		Catch ex As Exception
			SalSystem.SalTrace.WriteLine("cReportBlock", "SetObjectFormula", ex.Message, Diagnostics.TraceLevel.Error)
		End Try
		Return result
	End Function


End Class

#End Region     'cReportBlock

#Region "cReportColor class Obsolete"

Public Class cReportColor
	Inherits Windows.SalFunClassBase

	#Region "Destroy Function"
	''' <summary>
	''' Use this function to destroy a report color instance created in memory. The report color instance and the report color objects are not affected.
	''' </summary>
	''' <returns>True if successful, False otherwise</returns>
	Public Function Destroy2() As Boolean
		Dim result As Boolean

		Return result
	End Function
	#End Region

End Class

#End Region     'cReportColor

#Region "cReportField class"
''' <summary>
''' Wraps one designer field, set by AttachMe. Each method except the obsolete SetObjectFormula
''' returns False while no field is attached.
''' </summary>
Public Class cReportField
	Inherits Windows.SalFunClassBase

	Private myField As ReportField

	''' <summary>
	'''  Used to initialize the class. Can not be called by the developer.
	''' </summary>
	''' <param name="field">  Internal Crystal Report Field Object</param>
	Friend Sub AttachMe(ByVal field As ReportField)
		myField = field
	End Sub

	''' <summary>
	''' Use this function to destroy a report field instance created in memory. The report field instance and the report field objects are not affected.
	''' </summary>
	''' <returns>True if successful, False otherwise</returns>
	Public Function Destroy2() As Boolean
		Dim result As Boolean
		result = False

		Try
			If myField IsNot Nothing Then
				' Unlike the other Destroy2 methods here, this one calls Destroy on the
				' wrapped field before dropping the reference. It returns False when no field
				' is attached.
				myField.Destroy()
				myField = Nothing
				result = True
			End If

		Catch ex As Exception
			SalSystem.SalTrace.WriteLine("cReportField", "Destroy2", ex.Message, Diagnostics.TraceLevel.Error)
		End Try

		Return result
	End Function

	#Region "Attach Functions"

	''' <summary>
	''' Use this function to attach a data type cReportFormula object to the report field instance. This allows the cReportFormula functions to be called on the field's data type formula textbox.
	''' </summary>
	''' <param name="formula">The formula object to attach.</param>
	''' <returns> Boolean value indicating success or failure of the operation.</returns>
	Public Function AttachDataFormula(ByRef formula As cReportFormula) As Boolean
		Dim bResult As Boolean
		Dim nExpression As Object
		Dim cppExpr As ReportExpression
		bResult = False
		Try
			If myField IsNot Nothing Then
				nExpression = myField.GetFormula()
				' GetFormula returns Object. A value that is not a ReportExpression makes
				' CType throw, which is traced and returns False.
				cppExpr = CType(nExpression, ReportExpression)
				If cppExpr IsNot Nothing Then
					If formula Is Nothing Then
						formula = New cReportFormula
					End If
					formula.AttachMyFormula(cppExpr)
					bResult = True
				End If
			End If

		Catch ex As Exception
			SalSystem.SalTrace.WriteLine("cReportField", "AttachDataFormula", ex.Message, Diagnostics.TraceLevel.Error)
		End Try
		Return bResult
	End Function

	''' <summary>
	''' Use this function to attach an object formula cReportFormula object to the report field instance. This allows the cReportFormula functions to be called on the field's object formula textbox.
	''' </summary>
	''' <param name="formula">The formula object to attach.</param>
	''' <returns>Boolean value indicating success or failure of the operation.</returns>
	''' <remarks>Obsolete. Removed from RB10/CR.NET13.</remarks>
	Public Function AttachObjectFormula(ByVal formula As cReportFormula) As Boolean
		Dim bResult As Boolean
		' Always returns False and attaches nothing. The formula argument is not read.
		bResult = False
		Return bResult
	End Function

	#End Region

	#Region "Set Functions"

	''' <summary>
	''' Use this function to set the data formula attached to the report field instance.
	''' </summary>
	''' <param name="formula">cReportFormula. The formula attached to the Report Field.</param>
	''' <returns>Boolean value indicating whether the operation was successful.</returns>
	Public Function SetDataFormula(ByVal formula As cReportFormula) As Boolean
		Dim bResult As Boolean
		Dim sText As String
		bResult = False
		Try
			If myField IsNot Nothing Then
				If formula IsNot Nothing Then
					sText = String.Empty
					' Only the formula's text is passed to the field. When the formula has no
					' expression attached, GetText returns False and the field is left alone.
					If formula.GetText(sText) Then
						myField.SetFormulaText(sText)
						bResult = True
					End If
				End If
			End If
		Catch ex As Exception
			SalSystem.SalTrace.WriteLine("cReportField", "SetDataFormula", ex.Message, Diagnostics.TraceLevel.Error)
		End Try
		Return bResult
	End Function

	''' <summary>
	''' Use this function to set the object formula attached to the report field instance.
	''' </summary>
	''' <param name="formula">cReportFormula. The formula attached to the Report Field.</param>
	''' <returns>Boolean value indicating whether the operation was successful.</returns>
	''' <remarks>Obsolete. Removed from RB10/CR.NET13.</remarks>
	Public Function SetObjectFormula(ByVal formula As cReportFormula) As Boolean
		Dim bResult As Boolean
		' Always returns True and leaves the field unchanged.
		bResult = True
		Return bResult
	End Function

	''' <summary>
	''' Use this function to set the width of the report field instance.
	''' </summary>
	''' <param name="nWidth"> width in hundredths of an inch.</param>
	''' <returns>Boolean value indicating success or failure of the operation.</returns>
	Public Function SetWidth(ByVal nWidth As Int64) As Boolean
		Dim bResult As Boolean
		bResult = False
		Try
			If myField IsNot Nothing Then
				' CInt throws OverflowException for widths outside the Int32 range. It is
				' traced and False is returned.
				myField.SetWidth(CInt(nWidth))
				bResult = True
			End If

		Catch ex As Exception
			SalSystem.SalTrace.WriteLine("cReportField", "SetWidth", ex.Message, Diagnostics.TraceLevel.Error)
		End Try
		Return bResult
	End Function

	#End Region
End Class

#End Region     'cReportField

#Region "cReportFont class Obsolete"

Public Class cReportFont
	Inherits Windows.SalFunClassBase

	#Region "Destroy Function"
	''' <summary>
	''' Use this function to destroy a cReportFont instance created in memory. The cReportFont instance and the report font objects are not affected.
	''' </summary>
	''' <returns>True if successful, False otherwise</returns>
	Public Function Destroy2() As Boolean
		Dim result As Boolean

		Return result
	End Function

	#End Region

End Class

#End Region     'cReportFont

#Region "cReportFormula class"
''' <summary>
''' Wraps one designer expression. The getters return False, and leave their ByRef argument
''' unchanged, while no expression is attached.
''' </summary>
Public Class cReportFormula
	Inherits Windows.SalFunClassBase

	Private myFormula As Elmerio.TD.Interop.ReportBuilder.ReportExpression

	''' <summary>
	'''  Used to initialize the class. Can not be called by the developer.
	''' </summary>
	''' <param name="formula">  Internal Crystal Report Expression Object </param>
	Friend Sub AttachMyFormula(ByVal formula As Elmerio.TD.Interop.ReportBuilder.ReportExpression)
		myFormula = formula
	End Sub

	#Region "Destroy Function"
	''' <summary>
	''' Use this function to destroy the cReportFormula instance created in memory. The report formula instance and the report formula objects are not affected.
	''' </summary>
	''' <returns>True if successful, False otherwise</returns>
	Public Function Destroy2() As Boolean
		' Only the reference is dropped. Later getters return False until AttachMyFormula is
		' called again.
		myFormula = Nothing
		Return True
	End Function

	#End Region

	#Region "Get Functions"

	''' <summary>
	''' Use this function to get the data type of the cReportFormula object.
	''' </summary>
	''' <param name="nDataType">Integer value representing data type of formula (REPORT_EXP_DTYPE_STRING, REPORT_EXP_DTYPE_NUMBER).</param>
	''' <returns>Boolean value indicating whether the operation was successful.</returns>
	Public Function GetDataType(ByRef nDataType As Int64) As Boolean
		Dim result As Boolean
		result = False
		Try
			If myFormula IsNot Nothing Then
				' nDataType is written only when an expression is attached and the call does
				' not throw.
				nDataType = myFormula.GetDataType()
				result = True
			End If
		Catch ex As Exception
			SalSystem.SalTrace.WriteLine("cReportFormula", "GetDataType", ex.Message, Diagnostics.TraceLevel.Error)
		End Try
		Return result
	End Function

	''' <summary>
	''' Use this function to get the name of the cReportFormula object.
	''' </summary>
	''' <param name="sName">The name of the formula. Enclosed within bracket '&lt&gt' delimiters.</param>
	''' <returns>Boolean value indicating whether the operation was successful.</returns>
	''' <remarks>Destroy2() must be called before the form is exited.</remarks>
	Public Function GetName(ByRef sName As String) As Boolean
		Dim bResult As Boolean
		bResult = False
		Try
			If myFormula IsNot Nothing Then
				' The designer's own result is returned. sName is passed straight through to
				' the expression.
				bResult = myFormula.GetName(sName)
			End If
		Catch ex As Exception
			SalSystem.SalTrace.WriteLine("cReportFormula", "GetName", ex.Message, Diagnostics.TraceLevel.Error)
		End Try
		Return bResult
	End Function

       ''' <summary>
       ''' The text comes from the attached expression. sText is left unchanged and False is
       ''' returned when none is attached.
       ''' </summary>
       Public Function GetText(ByRef sText As String) As Boolean
           Dim bResult As Boolean
           bResult = False
           Try
               If myFormula IsNot Nothing Then
                   bResult = myFormula.GetText(sText)
               End If
           Catch ex As Exception
               SalSystem.SalTrace.WriteLine("cReportFormula", "GetText", ex.Message, Diagnostics.TraceLevel.Error)
           End Try
           Return bResult
       End Function

	''' <summary>
	''' Use this function to get the text of the cReportFormula object.
	''' </summary>
	''' <param name="sText">The formula text.</param>
	''' <returns>Boolean value indicating whether the operation was successful.</returns>
       ''' <remarks>Equivalent to GetText; GetText2 exists for backward compatibility. Destroy2() must be called before the form is exited.</remarks>
	Public Function GetText2(ByRef sText As String) As Boolean
		Dim bResult As Boolean
		bResult = False
		Try
			If myFormula IsNot Nothing Then
				bResult = myFormula.GetText(sText)
			End If
		Catch ex As Exception
			SalSystem.SalTrace.WriteLine("cReportFormula", "GetText", ex.Message, Diagnostics.TraceLevel.Error)
		End Try
		Return bResult
	End Function

	#End Region

End Class

#End Region     'cReportFormula
