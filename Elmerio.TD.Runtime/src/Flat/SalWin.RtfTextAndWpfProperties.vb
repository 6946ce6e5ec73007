Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Windows

Namespace Flat


	Partial Public NotInheritable Class SalWin



#Region "Text Functions"


		''' <summary> 
		''' This function copies text to an array. 
		''' </summary>
		''' <param name="arg0">RichEdit control object. </param>
		''' <param name="arg1">Receives the text being copied from RichEdit control object.</param>
		''' <param name="arg2">Specifies the first line excluding the RTF header portion of the text. 
		''' The first line in RTF text has a value of one.</param>
		''' <returns></returns>
		''' 
		Public Shared Function SalRTFTextCopy(arg0 As ISalWindow, ByRef arg1 As String, _
											  arg2 As Long) As Long
			' The null test must come before the type test because TypeOf Nothing Is
			' SalRichTextBox is False. Without it, a null control would be traced as a wrong type.
			' Both guards return 0 and leave arg1 unchanged.
			If arg0 Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", "SalRTFTextCopy", "Object is null", TraceLevel.Warning)
				Return 0
			End If
			If Not TypeOf arg0 Is SalRichTextBox Then
				SalTrace.WriteLine("Static_SalWin", "SalRTFTextCopy", "Object is not of the correct type", TraceLevel.Warning)
				Return 0
			End If
			' DirectCast cannot fail here because the type was tested just above. Every RichEdit
			' wrapper in this file uses the same test-then-cast order, so keep the test if the
			' cast is changed.
			Dim rtf As SalRichTextBox = DirectCast(arg0, SalRichTextBox)
			' No range check is made on arg2 here. Any starting-line value, including 0 or a
			' negative number, goes to TextCopy as given.
			Return rtf.TextCopy(arg1, arg2)
		End Function

		''' <summary> 
		''' Replaces the currently selected text. 
		''' </summary>
		''' <param name="arg0">RichEdit Control Object.</param>
		''' <returns></returns>
		''' 
		Public Shared Function SalRTFTextReplace(arg0 As ISalWindow, _
												 arg1 As String) As Boolean
			If arg0 Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", "SalRTFTextReplace", "Object is null", TraceLevel.Warning)
				Return False
			End If
			If Not TypeOf arg0 Is SalRichTextBox Then
				SalTrace.WriteLine("Static_SalWin", "SalRTFTextReplace", "Object is not of the correct type", TraceLevel.Warning)
				Return False
			End If
			Dim rtf As SalRichTextBox = DirectCast(arg0, SalRichTextBox)
			Return rtf.TextReplace(arg1)
		End Function

		''' <summary> 
		''' Creates a font if one with the specified properties does not exist, and 
		''' returns a SalFont object that represents the font. This function can also 
		''' change the font of selected text. 
		''' </summary>
		''' <param name="arg0">RichEdit control object. </param>
		''' <param name="font_name">Specifies the font face name. For example, “Helvetica.”</param>
		''' <param name="font_size">Specifies the font height and width. Setting a font size of 0 causes 
		''' SAL to use the current value.</param>
		''' <param name="font_enhancement">Specifies the font underline, bold, italic and strikeout 
		''' attributes. The values can be FONT_NORMAL, FONT_BOLD, FONT_ITALIC, FONT_UNDERLINE, FONT_STRIKEOUT, 
		''' FONT_SCRIPT, FONT_SUPER_SCRIPT or FONT_SUB_SCRIPT. A value of 0 causes SAL to use the current value.</param>
		''' <param name="font_color">Specifies the text color. The values can be COLOR_BLACK, COLOR_RED, 
		''' COLOR_GREEN, COLOR_BLUE, COLOR_YELLOW,  COLOR_MAGENTA, COLOR_CYAN or COLOR_WHITE. 
		''' Setting a value of 0 causes SAL to use the current color.</param>
		''' <returns></returns>
		''' 
		Public Shared Function SalRTFTextSetFont(arg0 As ISalWindow, _
												 font_name As String, _
												 font_size As Long, _
												 font_enhancement As Long, _
												 font_color As Long) As Boolean
			If arg0 Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", "SalRTFTextCopy", "Object is null", TraceLevel.Warning)
				' Return Nothing in a Boolean function yields False, so both guard failures give
				' the same result as a font change that TextSetFont reports as failed.
				Return Nothing
			End If
			If Not TypeOf arg0 Is SalRichTextBox Then
				SalTrace.WriteLine("Static_SalWin", "SalRTFTextCopy", "Object is not of the correct type", TraceLevel.Warning)
				Return Nothing
            End If
            Dim rtf As SalRichTextBox = DirectCast(arg0, SalRichTextBox)
			' font_size, font_enhancement and font_color are not interpreted here. A value of 0
			' reaches the control unchanged, like any other value.
			Return rtf.SalRTFTextSetFont(font_name, font_size, font_enhancement, font_color)
		End Function


		''' <summary> 
		''' Replaces currently selected text or inserts text at the cursor. 
		'''
		''' This function replaces currently selected text or inserts text at the cursor. 
		''' Optionally, if no text is currently selected, this function can replace the current word, if the 
		''' cursor is in the middle of a word. 
		''' 
		''' When SAL_SW_REPLACE_AS_TYPED is specified, the dlls or shared library containing the 
		''' function SalTriggerReplaceAsTyped is loaded. When text is typed into the RichEdit control, 
		''' SalTriggerReplaceAsTyped is invoked with a SalRTFReplaceAsTypeInfo structure as a parameter. 
		''' The function can change the string parameter of the SalRTFReplaceAsTypeInfo structure to the 
		''' string that it wishes to replace the current word or an empty string if it wishes the current word 
		''' not to be replaced. Then, the RichEdit control will insert the new string into the text control instead of the 
		''' 
		''' current word automatically. 
		'''
		''' Dependencies: 
		''' Available on Windows only. 
		'''
		''' Note: 
		''' This function does not send a VK_RETURN event if arg1 is “\n.” In fact, This function converts all 
		''' the arg1 to lower case ASCII. For example, if arg1 is “This <VK_RETURN>” and arg1 is A_ZSTRING, 
		''' the resulting string inserted in the RichEdit control is “this <VK_RETURN>”. To avoid this conversion, 
		''' arg1 must be defined as A_STRING, W_STRING or N_STRING. 
		'''
		''' The following are guidelines in passing in arg1. 
		''' 1. If no special character is in the string, pass in “string <SP>string.” 
		''' 2. If a special character is at the beginning, at the end, or in the middle of the string, pass in 
		''' “\keystring”, “keystring\key” or “key\keykey”, where key is the special character and keystring is 
		''' the rest of the string. 
		'''
		''' If one of the special characters below is defined as the first character in the key sequence, the 
		''' corresponding key event is sent when the string is inserted in the control. For example, if arg1 is 
		''' “\n next”, a VK_RETURN event is sent and “next” is inserted into the control. 
		'''
		''' Special characters in the string are: 
		''' ‘n’ specifies a VK_RETURN event. 
		''' ‘b’ specifies a VK_BACK event. 
		''' ‘^’ specifies a VK_ESCAPE event. 
		''' ‘\’ in the middle of a string specifies a VK_TAB event.
		''' </summary>
		''' <param name="arg0">RichEdit control object.</param>
		''' <param name="arg1">Pointer to a string. </param>
		''' <returns></returns>
		''' 
		Public Shared Function SalRTFTextPaste(arg0 As ISalWindow, _
											   arg1 As String) As Long
			If arg0 Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", "SalRTFTextPaste", "Object is null", TraceLevel.Warning)
				' Return Nothing in a Long function yields 0. Every Long-returning wrapper in this
				' file gives 0 on a null or wrongly typed control.
				Return Nothing
			End If
			If Not TypeOf arg0 Is SalRichTextBox Then
				SalTrace.WriteLine("Static_SalWin", "SalRTFTextPaste", "Object is not of the correct type", TraceLevel.Warning)
				Return Nothing
			End If
			Dim rtf As SalRichTextBox = DirectCast(arg0, SalRichTextBox)
			' arg1 is forwarded as given. This wrapper does no case conversion and no handling of
			' backslash sequences.
			Return rtf.TextPaste(arg1)
		End Function

		''' <summary> 
		''' Gets the string equivalent of the selected text in a RichEdit control. 
		''' </summary>
		''' <param name="arg0">RichEdit control object. </param>
		''' <param name="arg1">Points to the string equivalent of the selected text.</param>
		''' <param name="arg2">Specifies the buffer size of returned selected text. If the text is greater than 
		''' the buffer size, the extra text is lost.</param>
		''' <returns></returns>
		''' 
		Public Shared Function SalRTFTextGetSelected(arg0 As ISalWindow, ByRef arg1 As String, _
													 arg2 As Long) As Long
			If arg0 Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", "SalRTFTextGetSelected", "Object is null", TraceLevel.Warning)
				Return Nothing
			End If
			If Not TypeOf arg0 Is SalRichTextBox Then
				SalTrace.WriteLine("Static_SalWin", "SalRTFTextGetSelected", "Object is not of the correct type", TraceLevel.Warning)
				Return Nothing
			End If
			Dim rtf As SalRichTextBox = DirectCast(arg0, SalRichTextBox)
			' arg1 is written only by TextGetSelected, so when a guard returns 0 the caller's
			' string keeps its previous value. arg2 is forwarded without a check.
			Return rtf.TextGetSelected(arg1, arg2)
		End Function

		''' <summary> 
		''' Selects text in a RichEdit control.
		''' </summary>
		''' <param name="arg0">RichEdit control object. </param>
		''' <param name="arg1">Specifies the most-significant word of the starting point of selection.</param>
		''' <param name="arg2">Specifies the least-significant word of the starting point of selection.</param>
		''' <returns></returns>
		''' 
		Public Shared Function SalRTFTextSelect(arg0 As ISalWindow, _
												arg1 As Long, _
												arg2 As Long) As Long
			If arg0 Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextSelect", _
					"Object is null", _
					TraceLevel.Warning)
				Return Nothing
			End If
			If Not TypeOf arg0 Is SalRichTextBox Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextSelect", _
					"Object is not of the correct type", _
					TraceLevel.Warning)
				Return Nothing
			End If
			Dim rtf As SalRichTextBox = DirectCast(arg0, SalRichTextBox)
			' arg1 and arg2 are forwarded in the same order they were received, with no range
			' check on either.
			Return rtf.TextSelect(arg1, arg2)
		End Function

		''' <summary> 
		''' Selects all text in the specified RichEdit control. 
		''' </summary>
		''' <param name="arg0">RichEdit control object. </param>
		''' <returns></returns>
		''' 
		Public Shared Function SalRTFTextSelectAll(arg0 As ISalWindow) As Boolean
			If arg0 Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextSelectAll", _
					"Object is null", _
					TraceLevel.Warning)
				Return False
			End If
			If Not TypeOf arg0 Is SalRichTextBox Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextSelectAll", _
					"Object is not of the correct type", _
					TraceLevel.Warning)
				Return False
			End If
			Dim rtf As SalRichTextBox = DirectCast(arg0, SalRichTextBox)
			' False is returned both on a guard failure and when TextSelectAll itself reports
			' failure. The caller cannot tell the two cases apart from the result.
			Return rtf.TextSelectAll()
		End Function

		''' <summary> 
		''' Searches for the first occurrence of a string in the RichEdit control and selects the found text. 
		''' </summary>
		''' <param name="arg0">RichEdit control object.</param>
		''' <param name="arg1">Points to a string that holds the string being searched for.</param>
		''' <param name="arg2">Specifies the search range of text. Setting a value of -1 searches 
		''' text until the end of the file and setting a value of 0 searches the entire file.</param>
		''' <returns></returns>
		''' 
		Public Shared Function SalRTFTextFind(arg0 As ISalWindow, _
											  arg1 As String, _
											  arg2 As Long) As Long
			If arg0 Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", "SalRTFTextFind", "Object is null", TraceLevel.Warning)
				Return Nothing
			End If
			If Not TypeOf arg0 Is SalRichTextBox Then
				SalTrace.WriteLine("Static_SalWin", "SalRTFTextFind", "Object is not of the correct type", TraceLevel.Warning)
				Return Nothing
			End If
			Dim rtf As SalRichTextBox = DirectCast(arg0, SalRichTextBox)
			' This overload passes 0 as flags, so it behaves exactly like the four-argument
			' overload called with flags set to 0.
			Return rtf.TextFind(arg1, arg2, 0)
		End Function

		''' <summary> 
		''' Searches for the first occurrence of a string in the RichEdit control and selects the found text. 
		''' </summary>
		''' <param name="arg0">RichEdit control object.</param>
		''' <param name="arg1">Points to a string that holds the string being searched for.</param>
		''' <param name="arg2">Specifies the search range of text. Setting a value of -1 searches 
		''' text until the end of the file and setting a value of 0 searches the entire file.</param>
		''' <param name="flags">Specifies the search options.</param>
		''' <returns></returns>
		''' 
		Public Shared Function SalRTFTextFind(arg0 As ISalWindow, _
											  arg1 As String, _
											  arg2 As Long, _
											  flags As Long) As Long
			If arg0 Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", "SalRTFTextFind", "Object is null", TraceLevel.Warning)
				Return Nothing
			End If
			If Not TypeOf arg0 Is SalRichTextBox Then
				SalTrace.WriteLine("Static_SalWin", "SalRTFTextFind", "Object is not of the correct type", TraceLevel.Warning)
				Return Nothing
			End If
			Dim rtf As SalRichTextBox = DirectCast(arg0, SalRichTextBox)
			' flags is forwarded without any validation. Option handling is left entirely to
			' TextFind.
			Return rtf.TextFind(arg1, arg2, flags)
		End Function


		''' <summary> 
		''' Selects the next occurrence of the last SalRTFTextFind search string. 
		''' </summary>
		''' <param name="arg0">RichEdit control object. </param>
		''' <returns></returns>
		''' 
		Public Shared Function SalRTFTextFindNext(arg0 As ISalWindow) As Long
			If arg0 Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextFindNext", _
					"Object is null", _
					TraceLevel.Warning)
				Return Nothing
			End If
			If Not TypeOf arg0 Is SalRichTextBox Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextFindNext", _
					"Object is not of the correct type", _
					TraceLevel.Warning)
				Return Nothing
			End If
			Dim rtf As SalRichTextBox = DirectCast(arg0, SalRichTextBox)
			' No search string is passed, so the next match depends on state the control kept from
			' an earlier TextFind on the same control.
			Return rtf.TextFindNext()
		End Function

		''' <summary> 
		''' Gets the alignment of the currently selected text. 
		'''
		''' Note: 
		''' If there is no selected text, the formatting of the character to the left of the insertion point is the 
		''' returned result. 
		'''
		''' </summary>
		''' <param name="arg0">RichEdit control object.</param>
		''' <returns></returns>
		''' 
		Public Shared Function SalRTFTextGetAlignment(arg0 As ISalWindow) As Long
			If arg0 Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextGetAlignment", _
					"Object is null", _
					TraceLevel.Warning)
				Return Nothing
			End If
			If Not TypeOf arg0 Is SalRichTextBox Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextGetAlignment", _
					"Object is not of the correct type", _
					TraceLevel.Warning)
				Return Nothing
			End If
			Dim rtf As SalRichTextBox = DirectCast(arg0, SalRichTextBox)
			' A guard failure returns 0. The returned alignment comes only from TextGetAlignment.
			Return rtf.TextGetAlignment()
		End Function

		''' <summary> 
		''' Gets the formatting of the currently selected text. If there is more than one color in 
		''' the selection, this function returns a default value, SAL_SW_DEFAULT_COLOR to represent 
		''' the mixed state. 
		'''
		''' Note: 
		''' If there is no selected text, the formatting of the character to the left of the insertion point is 
		''' the returned result. 
		''' </summary>
		''' <param name="arg0">RichEdit control object.</param>
		''' <returns></returns>
		''' 
		Public Shared Function SalRTFTextGetColor(arg0 As ISalWindow) As Long
			If arg0 Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextGetColor", _
					"Object is null", _
					TraceLevel.Warning)
				Return Nothing
			End If
			If Not TypeOf arg0 Is SalRichTextBox Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextGetColor", _
					"Object is not of the correct type", _
					TraceLevel.Warning)
				Return Nothing
			End If
			Dim rtf As SalRichTextBox = DirectCast(arg0, SalRichTextBox)
			' A guard failure returns 0, so a color value of 0 from the control and a null or
			' wrong control give the same result.
			Return rtf.TextGetColor()
		End Function


		''' <summary> 
		''' Gets the text formatting style of the currently selected text. 
		'''
		''' Note: 
		''' If there is no selected text, the formatting of the character to the left of the insertion point is the 
		''' returned result. 
		'''
		''' Dependencies: 
		''' Available on Windows only. 
		''' </summary>
		''' <param name="arg0">RichEdit control object.</param>
		''' <returns></returns>
		''' 
		Public Shared Function SalRTFTextGetStyle(arg0 As ISalWindow) As Long
			If arg0 Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextGetStyle", _
					"Object is null", _
					TraceLevel.Warning)
				Return Nothing
			End If
			If Not TypeOf arg0 Is SalRichTextBox Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextGetStyle", _
					"Object is not of the correct type", _
					TraceLevel.Warning)
				Return Nothing
			End If
			Dim rtf As SalRichTextBox = DirectCast(arg0, SalRichTextBox)
			' A guard failure returns 0. The style value itself comes only from TextGetStyle.
			Return rtf.TextGetStyle()
		End Function

		''' <summary> 
		''' Gets the amount of spacing between lines of selected text. 
		'''
		'''This function gets the space between lines (as represented by SAL_SW_SPACE_SINGLE, 
		''' SAL_SW_SPACE_ONE_POINT_FIVE, SAL_SW_SPACE_DOUBLE) of the currently selected text. 
		'''
		''' Note: 
		''' If no text is selected, the spacing between lines of the line of the currently selected 
		''' text is the returned result. 
		'''
		''' Dependencies: 
		''' Available on Windows only. 
		''' </summary>
		''' <param name="arg0">RichEdit control object.</param>
		''' <returns></returns>
		''' 
		Public Shared Function SalRTFTextGetSpacing(arg0 As ISalWindow) As Long
			If arg0 Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextGetSpacing", _
					"Object is null", _
					TraceLevel.Warning)
				Return Nothing
			End If
			If Not TypeOf arg0 Is SalRichTextBox Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextGetSpacing", _
					"Object is not of the correct type", _
					TraceLevel.Warning)
				Return Nothing
			End If
			Dim rtf As SalRichTextBox = DirectCast(arg0, SalRichTextBox)
			' A guard failure returns 0. No mapping to the spacing constants is done in this
			' wrapper.
			Return rtf.TextGetSpacing()
		End Function


		''' <summary> 
		''' Changes the color of the currently selected text. 
		'''
		''' </summary>
		''' <param name="arg0">RichEdit control object.</param>
		''' <returns></returns>
		''' 
		Public Shared Function SalRTFTextSetColor(arg0 As ISalWindow, _
												  arg1 As Long) As Boolean
			If arg0 Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextSetColor", _
					"Object is null", _
					TraceLevel.Warning)
				Return Nothing
			End If
			If Not TypeOf arg0 Is SalRichTextBox Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextSetColor", _
					"Object is not of the correct type", _
					TraceLevel.Warning)
				Return Nothing
			End If
			Dim rtf As SalRichTextBox = DirectCast(arg0, SalRichTextBox)
			' arg1 is forwarded unchanged. No check is made that it is one of the color constants.
			Return rtf.TextSetColor(arg1)
		End Function


		''' <summary>
		''' Changes the format of selected text between display and print style format .
		''' </summary>
		''' <param name="arg0"> 	RichEdit control object </param>
		''' <param name="arg1"> 	Specifies the formatting style of selected text. 
		''' This value may be set to SAL_SW_STYLE_SCREEN or SAL_SW_STYLE_PRINTER. 
		''' If this parameter is set to SAL_SW_STYLE_SCREEN, the text in the current selection is switched from 
		''' the printer style mode to screen style mode. If this parameter is set to SAL_SW_STYLE_PRINTER, 
		''' the text in the current selection will be switched to the printer style mode.</param>
		''' <returns>
		''' Returns TRUE if the function was successful, FALSE otherwise.
		''' </returns>
		''' 
		Public Shared Function SalRTFTextSetStyle(arg0 As ISalWindow, _
												  arg1 As Long) As Boolean
			If arg0 Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextSetStyle", _
					"Object is null", _
					TraceLevel.Warning)
				Return Nothing
			End If
			If Not TypeOf arg0 Is SalRichTextBox Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextSetStyle", _
					"Object is not of the correct type", _
					TraceLevel.Warning)
				Return Nothing
			End If
			Dim rtf As SalRichTextBox = DirectCast(arg0, SalRichTextBox)
			' arg1 is forwarded unchanged. No check is made that it is SAL_SW_STYLE_SCREEN or
			' SAL_SW_STYLE_PRINTER.
			Return rtf.TextSetStyle(arg1)
		End Function

#End Region ' Text Functions

#Region "Paragraph Functions"

		''' <summary> 
		''' Sets the amount of spacing between lines of text. 
		''' </summary>
		''' <param name="arg0">RichEdit control object. </param>
		''' <param name="arg1">Specifies the spacing between lines of text, which must be a value as 
		''' represented by SAL_SW_SPACE_SINGLE, SAL_SW_SPACE_ONE_POINT_FIVE, or SAL_SW_SPACE_DOUBLE.</param>
		''' <returns></returns>
		''' 
		Public Shared Function SalRTFParagraphSetSpacing(arg0 As ISalWindow, _
														 arg1 As Long) As Boolean
			If arg0 Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFParagraphSetSpacing", _
					"Object is null", _
					TraceLevel.Warning)
				Return False
			End If
			If Not TypeOf arg0 Is SalRichTextBox Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFParagraphSetSpacing", _
					"Object is not of the correct type", _
					TraceLevel.Warning)
				Return False
			End If
			Dim rtf As SalRichTextBox = DirectCast(arg0, SalRichTextBox)
			' arg1 is forwarded unchanged. No check is made that it is one of the spacing
			' constants.
			Return rtf.ParagraphSetSpacing(arg1)
		End Function

#End Region

#Region "Table Functions"

		''' <summary> 
		''' Inserts a table in a RichEdit control above the current cursor position. 
		''' </summary>
		''' <param name="arg0">RichEdit control object. </param>
		''' <param name="arg1">The number of columns in the table. This parameter must be 1 or greater. </param>
		''' <param name="arg2">The number of rows in the table. This parameter must be 1 or greater.</param>
		''' <returns></returns>
		''' 
		Public Shared Function SalRTFTableInsert(arg0 As ISalWindow, _
												 arg1 As Long, _
												 arg2 As Long) As Boolean
			If arg0 Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTableInsert", _
					"Object is null", _
					TraceLevel.Warning)
				Return False
			End If
			If Not TypeOf arg0 Is SalRichTextBox Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTableInsert", _
					"Object is not of the correct type", _
					TraceLevel.Warning)
				Return False
			End If
			Dim rtf As SalRichTextBox = DirectCast(arg0, SalRichTextBox)
			' Columns go first and rows second. Neither is checked against the minimum of 1 here.
			Return rtf.TableInsert(arg1, arg2)
		End Function

#End Region

#Region "Tool Bar Functions"

		''' <summary> 
		''' Shows/hides a tool bar. All the tool buttons on the tool bar move along to fill up or show up the 
		''' space/gap. This function does not modify the position of the tool bar control. 
		''' </summary>
		''' <param name="arg0">RichEdit control object.</param>
		''' <param name="vis">Specifies whether the tool bar should be shown or hidden. TRUE shows the tool 
		''' bar if it is currently hidden and FALSE hides it.</param>
		''' <returns></returns>
		''' 
		Public Shared Function SalRTFShowToolBar(arg0 As ISalWindow, _
												 vis As Boolean) As Boolean
			If arg0 Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextCopy", _
					"Object is null", _
					TraceLevel.Warning)
				Return Nothing
			End If
			If Not TypeOf arg0 Is SalRichTextBox Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextCopy", _
					"Object is not of the correct type", _
					TraceLevel.Warning)
				Return Nothing
			End If
			Dim rtf As SalRichTextBox = DirectCast(arg0, SalRichTextBox)
			' This calls the control's own SalRTFShowToolBar member, which only shares this
			' wrapper's name. It is not a recursive call into SalWin.
			Return rtf.SalRTFShowToolBar(vis)
		End Function


		''' <summary>
		''' Shows/hides a specific tool button. All the tool buttons right to the specified button on the tool 
		''' bar move along to fill up or show up the space/gap. This function does not modify the position of 
		''' the tool bar control. 
		''' </summary>
		''' <param name="arg0">RichEdit control object.</param>
		''' <param name="arg2">Specifies ID of the toolbar button to be shown or hidden.</param>
		''' <param name="vis">Specifies whether the tool button should be shown or hidden. TRUE shows the 
		''' toolbar button if it is currently hidden and FALSE hides it.
		'''</param>
		''' <returns></returns>
		''' 
		Public Shared Function SalRTFShowToolBarButton(arg0 As ISalWindow, _
													   arg2 As Long, _
													   vis As Boolean) As Boolean
			If arg0 Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", "SalRTFTextCopy", "Object is null", TraceLevel.Warning)
				Return Nothing
			End If
			If Not TypeOf arg0 Is SalRichTextBox Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalRTFTextCopy", _
					"Object is not of the correct type", _
					TraceLevel.Warning)
				Return Nothing
			End If
			Dim rtf As SalRichTextBox = DirectCast(arg0, SalRichTextBox)
			' CInt narrows the Long button ID to Integer. A value outside the Int32 range raises
			' OverflowException at this point instead of being traced and returned as False like
			' the guard failures above.
			Return rtf.SalRTFShowToolBarButton(CInt(arg2), vis)
		End Function

#End Region

#Region "Flat functions"

		Public Shared Function SalSetBufferLength(ByRef arg0 As String, arg1 As Long) As Boolean

		End Function


		Public Shared Function SalStrToMultiByte(arg0 As String, ByRef arg1 As String, arg2 As Long) As Boolean

		End Function

		Public Shared Function SalStrToWideChar(arg0 As String, ByRef arg1 As String, arg2 As Long) As Boolean

		End Function

#End Region

#Region "UI Functions"



		''' <summary> 
		''' Sets the date and time of the Calendar object.
		''' </summary>
		''' <param name="hWnd">WPF object.</param>
		''' <param name="arg1">Specifies a datetime value. To specify the current date and time, attach 
		''' #datetime without a value (for example; #10:20#, #01/31/1993#)
		''' </param>
		''' <returns></returns>
		''' 
		Public Shared Function SalSetDateTime(hWnd As ISalWindow, _
											  arg1 As SalDate) As Boolean
			If hWnd Is Nothing Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalSetDateTime", _
					"Object is null", _
					TraceLevel.Warning)
				' Return Nothing in this Boolean function yields False.
				Return Nothing
			End If
			' The test is against the ISalCalendar interface, so any window implementing it is
			' accepted, not only a single concrete calendar class.
			If Not TypeOf hWnd Is ISalCalendar Then
				SalTrace.WriteLine("Static_SalWin", _
					"SalSetDateTime", _
					"Object is not of the correct type", _
					TraceLevel.Warning)
				Return Nothing
			End If
			Dim oCal As ISalCalendar = DirectCast(hWnd, ISalCalendar)
			' arg1 is passed through unchanged. Whether a value without a date or time part means
			' "now" is decided by the calendar, not here.
			Return oCal.SalSetDateTime(arg1)
		End Function

		''' <summary> 
		''' This function invokes managed object's method with given arguments and optionally gets 
		''' returned result.
		''' </summary>
		''' <param name="handle">This value is a icon object specifying a WPF object.</param>
		''' <param name="name">This value is a string specifying method's name.</param>
		''' <param name="args">This value is a array of strings specifying arguments to the method.</param>
		''' <param name="result">Receives string equivalent of the result; empty string if the method has no 
		''' returned value.</param>
		''' <returns> The return value can be set to TRUE if the function succeeds and FALSE otherwise.</returns>
		''' 
		Public Shared Function SalWPFInvokeMethod(handle As ISalWindow, _
												  name As String, _
												  args As SalArray(Of String), _
												  ByRef result As String) As Boolean

			If handle Is Nothing Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFInvokeMethod", _
					"Object is null", _
					TraceLevel.Warning)
				' Return Nothing yields False here. result is ByRef and is not assigned on either
				' guard path, so the caller's value survives.
				Return Nothing
			End If

			' Only a SalWPFHost is accepted. Any other ISalWindow is traced with a message naming
			' the expected type and gives False.
			If Not TypeOf handle Is SalWPFHost Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFInvokeMethod", _
					"Object is not SalWPFHost", _
					TraceLevel.Warning)
				Return Nothing
			End If

			' args is read with no null check, so callers must pass an array, which may be empty.
			' With a count of 0 the declaration becomes Dim method_args(-1), a zero-length array,
			' and the method is invoked with no arguments. With 3 elements the upper bound is 2,
			' giving indexes 0 to 2.
			Dim method_args(args.Count - 1) As String
			' The elements are copied into a plain String array sized to the element count, and
			' only that copy is handed to InvokeMethod, never the SalArray itself.
			args.CopyTo(method_args, 0)

			Dim elmerio_object As SalWPFHost = DirectCast(handle, SalWPFHost)
			' The method name and result are passed through unchanged. The host's success flag
			' becomes this function's return value.
			Return elmerio_object.InvokeMethod(name, method_args, result)
		End Function

		''' <summary> 
		''' This function gets managed object's string property.
		''' </summary>
		''' <param name="handle">This value is a object specifying a control.</param>
		''' <param name="name">This value is a string specifying property's name.</param>
		''' <param name="value">receives value of the property.</param>
		''' <returns></returns>
		Public Shared Function SalWPFGetProperty(handle As ISalWindow, name As String, ByRef value As String) As Boolean
			If handle Is Nothing Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFGetProperty", _
					"Object is null", _
					TraceLevel.Warning)
				Return Nothing
			End If

			If Not TypeOf handle Is SalWPFHost Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFGetProperty", _
					"Object is not SalWPFHost", _
					TraceLevel.Warning)
				Return Nothing
			End If

			Dim elmerio_object As SalWPFHost = DirectCast(handle, SalWPFHost)
			' value is assigned only by GetStrProperty. When either guard fails, it keeps what the
			' caller passed in.
			Return elmerio_object.GetStrProperty(name, value)
		End Function

		''' <summary> 
		''' This function sets managed object's string property.
		''' </summary>
		''' <param name="handle">This value is a object specifying a control.</param>
		''' <param name="name">This value is a string specifying property's name.</param>
		''' <param name="value">This value is a string specifying value of the property.</param>
		''' <returns></returns>
		Public Shared Function SalWPFSetProperty(handle As ISalWindow, name As String, value As String) As Boolean
			If handle Is Nothing Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFSetProperty", _
					"Object is null", _
					TraceLevel.Warning)
				Return Nothing
			End If

			If Not TypeOf handle Is SalWPFHost Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFSetProperty", _
					"Object is not SalWPFHost", _
					TraceLevel.Warning)
				Return Nothing
			End If

			Dim elmerio_object As SalWPFHost = DirectCast(handle, SalWPFHost)
			' name and value reach SetStrProperty unchanged, with no check for an empty name.
			Return elmerio_object.SetStrProperty(name, value)
		End Function


		''' <summary> 
		''' This function gets managed object's boolean property.
		''' </summary>
		''' <param name="handle">This value is a object specifying a control.</param>
		''' <param name="name">This value is a string specifying property's name.</param>
		''' <param name="value">receives value of the property.</param>
		''' <returns></returns>
		Public Shared Function SalWPFGetBoolProperty(handle As ISalWindow, name As String, ByRef value As Boolean) As Boolean
			If handle Is Nothing Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFGetProperty", _
					"Object is null", _
					TraceLevel.Warning)
				Return Nothing
			End If

			If Not TypeOf handle Is SalWPFHost Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFGetProperty", _
					"Object is not SalWPFHost", _
					TraceLevel.Warning)
				Return Nothing
			End If

			Dim elmerio_object As SalWPFHost = DirectCast(handle, SalWPFHost)
			' value is assigned only by GetBoolProperty. On either guard failure it keeps the
			' caller's value, and the result is False.
			Return elmerio_object.GetBoolProperty(name, value)
		End Function

		''' <summary> 
		''' This function sets managed object's boolean property.
		''' </summary>
		''' <param name="handle">This value is a object specifying a control.</param>
		''' <param name="name">This value is a string specifying property's name.</param>
		''' <param name="value">This value is the value of the property.</param>
		''' <returns></returns>
		Public Shared Function SalWPFSetBoolProperty(handle As ISalWindow, name As String, value As Boolean) As Boolean
			If handle Is Nothing Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFSetProperty", _
					"Object is null", _
					TraceLevel.Warning)
				Return Nothing
			End If

			If Not TypeOf handle Is SalWPFHost Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFSetProperty", _
					"Object is not SalWPFHost", _
					TraceLevel.Warning)
				Return Nothing
			End If

			Dim elmerio_object As SalWPFHost = DirectCast(handle, SalWPFHost)
			' CStr turns the Boolean into the text "True" or "False", so SetBoolProperty receives
			' a string here. The matching getter instead fills a ByRef Boolean.
			Return elmerio_object.SetBoolProperty(name, CStr(value))
		End Function


		''' <summary> 
		''' This function gets managed object's datetime property.
		''' </summary>
		''' <param name="handle">This value is a object specifying a control.</param>
		''' <param name="name">This value is a string specifying property's name.</param>
		''' <param name="value">receives value of the property.</param>
		''' <returns></returns>
		Public Shared Function SalWPFGetDateProperty(handle As ISalWindow, name As String, ByRef value As SalDate) As Boolean
			If handle Is Nothing Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFGetProperty", _
					"Object is null", _
					TraceLevel.Warning)
				Return Nothing
			End If

			If Not TypeOf handle Is SalWPFHost Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFGetProperty", _
					"Object is not SalWPFHost", _
					TraceLevel.Warning)
				Return Nothing
			End If

			Dim elmerio_object As SalWPFHost = DirectCast(handle, SalWPFHost)
			' value is assigned only when GetDateProperty succeeds, so a failure leaves the caller's
			' SalDate as it was.
			Dim result As Date
			If Not elmerio_object.GetDateProperty(name, result) Then Return False
			value = result
			Return True
		End Function


		''' <summary> 
		''' This function sets managed object's datetime property.
		''' </summary>
		''' <param name="handle">This value is a object specifying a control.</param>
		''' <param name="name">This value is a string specifying property's name.</param>
		''' <param name="value">This value is the value of the property.</param>
		''' <returns></returns>
		Public Shared Function SalWPFSetDateProperty(handle As ISalWindow, name As String, value As SalDate) As Boolean
			If handle Is Nothing Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFSetProperty", _
					"Object is null", _
					TraceLevel.Warning)
				Return Nothing
			End If

			If Not TypeOf handle Is SalWPFHost Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFSetProperty", _
					"Object is not SalWPFHost", _
					TraceLevel.Warning)
				Return Nothing
			End If

			Dim elmerio_object As SalWPFHost = DirectCast(handle, SalWPFHost)
			' The SalDate goes to SetDateProperty as is. No conversion to text is made here,
			' unlike the Boolean setter.
			Return elmerio_object.SetDateProperty(name, value.Value)
		End Function


		''' <summary> 
		''' This function gets managed object's numeric property.
		''' </summary>
		''' <param name="handle">This value is a object specifying a control.</param>
		''' <param name="name">This value is a string specifying property's name.</param>
		''' <param name="value">receives value of the property.</param>
		''' <returns></returns>
		Public Shared Function SalWPFGetNumericProperty(handle As ISalWindow, name As String, ByRef value As SalDecimal) As Boolean
			If handle Is Nothing Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFGetProperty", _
					"Object is null", _
					TraceLevel.Warning)
				Return Nothing
			End If

			If Not TypeOf handle Is SalWPFHost Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFGetProperty", _
					"Object is not SalWPFHost", _
					TraceLevel.Warning)
				Return Nothing
			End If

			Dim elmerio_object As SalWPFHost = DirectCast(handle, SalWPFHost)
			' value is assigned only by GetNumericProperty, so a guard failure leaves the caller's
			' SalDecimal as it was.
			Return elmerio_object.GetNumericProperty(name, value)
		End Function


		''' <summary> 
		''' This function sets managed object's numeric property.
		''' </summary>
		''' <param name="handle">This value is a object specifying a control.</param>
		''' <param name="name">This value is a string specifying property's name.</param>
		''' <param name="value">This value is the value of the property.</param>
		''' <returns></returns>
		Public Shared Function SalWPFSetNumericProperty(handle As ISalWindow, name As String, value As SalDecimal) As Boolean
			If handle Is Nothing Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFSetProperty", _
					"Object is null", _
					TraceLevel.Warning)
				Return Nothing
			End If

			If Not TypeOf handle Is SalWPFHost Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFSetProperty", _
					"Object is not SalWPFHost", _
					TraceLevel.Warning)
				Return Nothing
			End If

			Dim elmerio_object As SalWPFHost = DirectCast(handle, SalWPFHost)
			' The SalDecimal goes to SetNumericProperty as is, with no rounding or range check in
			' this wrapper.
			Return elmerio_object.SetNumericProperty(name, value)
		End Function

		''' <summary> 
		''' This function gets managed object's string property.
		''' </summary>
		''' <param name="handle">This value is a object specifying a control.</param>
		''' <param name="name">This value is a string specifying property's name.</param>
		''' <param name="value">receives value of the property.</param>
		''' <returns></returns>
		Public Shared Function SalWPFGetStrProperty(handle As ISalWindow, name As String, ByRef value As String) As Boolean
			If handle Is Nothing Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFGetProperty", _
					"Object is null", _
					TraceLevel.Warning)
				Return Nothing
			End If

			If Not TypeOf handle Is SalWPFHost Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFGetProperty", _
					"Object is not SalWPFHost", _
					TraceLevel.Warning)
				Return Nothing
			End If

			Dim elmerio_object As SalWPFHost = DirectCast(handle, SalWPFHost)
			' This makes the same host call as SalWPFGetProperty, GetStrProperty with the same
			' arguments, so the two functions give identical results.
			Return elmerio_object.GetStrProperty(name, value)
		End Function

		''' <summary> 
		''' This function sets managed object's string property.
		''' </summary>
		''' <param name="handle">This value is a object specifying a control.</param>
		''' <param name="name">This value is a string specifying property's name.</param>
		''' <param name="value">This value is a string specifying value of the property.</param>
		''' <returns></returns>
		Public Shared Function SalWPFSetStrProperty(handle As ISalWindow, name As String, value As String) As Boolean
			If handle Is Nothing Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFSetProperty", _
					"Object is null", _
					TraceLevel.Warning)
				Return Nothing
			End If

			If Not TypeOf handle Is SalWPFHost Then
				SalTrace.WriteLine("SalWin", _
					"SalWPFSetProperty", _
					"Object is not SalWPFHost", _
					TraceLevel.Warning)
				Return Nothing
			End If

			Dim elmerio_object As SalWPFHost = DirectCast(handle, SalWPFHost)
			' This makes the same host call as SalWPFSetProperty, SetStrProperty with the same
			' arguments, so the two functions give identical results.
			Return elmerio_object.SetStrProperty(name, value)
		End Function
#End Region

	End Class
End Namespace
