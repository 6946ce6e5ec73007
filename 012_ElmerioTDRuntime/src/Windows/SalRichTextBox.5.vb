Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Wpf.Common
Imports System.Windows
Imports System.Windows.Forms
Imports System.Windows.Interop
Imports System.Windows.Media

Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.DragDrop
Imports Telerik.Windows.Controls.Input
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Data

Imports System.Windows.Threading

Namespace Windows
Partial Public Class SalRichTextBox
  Inherits Elmerio.TD.Runtime.Wpf.Emulation.RichTextBox

#Region "Class Variables"

  ''' <summary>
  ''' The field's display format
  ''' </summary>
  ''' <remarks></remarks>
  Protected m_intFormat As SalFormat.Format

  Protected m_strPicture As String

  Private m_left As Integer
  Private m_right As Integer
  Private m_top As Integer
  Private m_bottom As Integer

#End Region

#Region "Sal-Specific Properties"

#Region "Position Within Window"
  ''' <summary>
  ''' Gets or sets the Left coordinate.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shadows Property LeftMargin As Integer
    Get
      Return m_left
    End Get
    Set(value As Integer)
      ' These margins are only stored here. Shadows hides the base members of the same name, so
      ' callers holding the base type never see these values.
      m_left = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the Right coordinate
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shadows Property RightMargin As Integer
    Get
      Return m_right
    End Get
    Set(value As Integer)
      m_right = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the TopMargin coordinate
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shadows Property TopMargin As Integer
    Get
      Return m_top
    End Get
    Set(value As Integer)
      m_top = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the BottomMargin coordinate
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shadows Property BottomMargin As Integer
    Get
      Return m_bottom
    End Get
    Set(value As Integer)
      m_bottom = value
    End Set
  End Property

#End Region

#Region "Tool and Ruler"

  Public Shadows Property ToolBar As Boolean
    Get
      Return MyBase.IsToolBarVisible
    End Get
    Set(value As Boolean)
      MyBase.IsToolBarVisible = value
    End Set
  End Property

  Public Shadows Property RulerBar As Boolean
    Get
      Return MyBase.IsRulerVisible
    End Get
    Set(value As Boolean)
      MyBase.IsRulerVisible = value
    End Set
  End Property

#End Region

  Public Shadows Property WordWrap As Boolean
    Get
      Return MyBase.WordWrap
    End Get
    Set(value As Boolean)
      MyBase.WordWrap = value
    End Set
  End Property

  Public Shadows Property Visible As Boolean
    Get
      Return MyBase.Visible
    End Get
    Set(value As Boolean)
      MyBase.Visible = value
    End Set
  End Property

#Region "SalRTF Specific"

  Public Shadows ReadOnly Property Modified As Boolean
    Get
      ' True whenever an undo step exists. This does not compare the content with what was last
      ' loaded or saved.
      Return MyBase.CanUndo
    End Get
  End Property

  Public Shadows Property HScrollBar As Boolean
    Get
      Return MyBase.HScrollBar
    End Get
    Set(value As Boolean)
      MyBase.HScrollBar = value
    End Set
  End Property

  Public Shadows Property VScrollBar As Boolean
    Get
      Return MyBase.VScrollBar
    End Get
    Set(value As Boolean)
      MyBase.VScrollBar = value
    End Set
  End Property

  Public Shadows Property Editable As Boolean
    Get
      ' Editable and DisplayOnly are two inverse views of the base ReadOnly flag. Setting either
      ' one changes both.
      Return Not DisplayOnly
    End Get
    Set(value As Boolean)
      DisplayOnly = Not value
    End Set
  End Property

  Public Shadows Property DisplayOnly As Boolean
    Get
      Return MyBase.ReadOnly
    End Get
    Set(value As Boolean)
      MyBase.ReadOnly = value
    End Set
  End Property

#End Region

#End Region

#Region "Format"

  ''' <summary>
  ''' Formats the decimal value and sets the Text property
  ''' to the formatted string based upon the current format.
  ''' </summary>
  ''' <param name="Val">The decimal value to format.</param>
  ''' <remarks>This routine handles the following format types. All other types will be handled 
  ''' as general decimal values.
  ''' 1) Number
  ''' 2) Money
  ''' 3) Percent
  ''' 4) Picture
  ''' </remarks>
  Protected Overridable Overloads Sub FormatData(ByVal Val As Decimal)
    ' Treats the value as not being set, so PercentNormal divides percent values by 100 before
    ' display.
    FormatData(Val, False)
  End Sub

  Protected Overridable Overloads Sub FormatData(ByVal Val As Decimal, SettingValue As Boolean)
    Try
      Select Case m_intFormat
        Case SalFormat.Format.FMT_Number
          Me.Text = Val.ToString("N", SalFormat.GetFormatProvider(Country))
        Case SalFormat.Format.FMT_Percent

          'As defined by Sal, when setting the value a percentage of 0.10 will be
          'displayed as 10%. When getting the value a percentage of 10% returns 0.10.
          'The .NET formatting routines expect 0.10 returns 10%.
          If SalFormat.PercentNormal AndAlso Not SettingValue Then Val = Val / 100

          ' The custom "%" specifier multiplies by 100, just as "P" does. For example, Val 0.125
          ' shows as "12.50%". USA uses this fixed two-decimal pattern, while other countries take
          ' their percent layout from the format provider.
          If Country = SalFormat.Country.USA Then
            Me.Text = Val.ToString("#,##0.00%", SalFormat.GetFormatProvider(Country))
          Else
            Me.Text = Val.ToString("P", SalFormat.GetFormatProvider(Country))
          End If

        Case SalFormat.Format.FMT_Money
          Me.Text = Val.ToString("C", SalFormat.GetFormatProvider(Country))
        Case SalFormat.Format.FMT_Picture
          Me.Text = Val.ToString(m_strPicture, SalFormat.GetFormatProvider(Country))
        Case Else
          Me.Text = Val.ToString("G", SalFormat.GetFormatProvider(Country))
      End Select
    Catch ex As Exception
      SalTrace.WriteLine("SalTextBox", "FormatData(Decimal)", ex.Message, System.Diagnostics.TraceLevel.Warning)
    End Try
  End Sub

  Protected Overridable Function UnformatDecimal(ByVal strText As String) As Decimal
    Return UnformatDecimal(strText, False)
  End Function

  Protected Overridable Function UnformatDecimal(ByVal strText As String, ByVal GettingValue As Boolean) As Decimal

    Dim decReturn As Decimal
    ' The success flag is discarded, so callers cannot tell invalid text from a real 0.
    TryUnformatDecimal(strText, GettingValue, decReturn)
    Return decReturn

  End Function

  Protected Overridable Function TryUnformatDecimal(ByVal strText As String, ByRef decReturn As Decimal) As Boolean
    Return TryUnformatDecimal(strText, False, decReturn)
  End Function

  Protected Overridable Function TryUnformatDecimal(ByVal strText As String, ByVal GettingValue As Boolean, ByRef decReturn As Decimal) As Boolean

    ' strText must not be Nothing, because Trim runs before the Try and would throw to the caller.
    Dim strTextTemp As String = strText.Trim
    Dim isPercentFormat As Boolean = False

    ' A quoted '%' in the picture marks the symbol as a literal. Every % is stripped from the text
    ' and the value is never scaled.
    If m_strPicture.Length > 0 And InStr(m_strPicture, "'%'") > 0 Then
      'If the % symbol is used as a literal in the pic string, do not
      'treat the field as a percent format field.
      strTextTemp = Replace(strTextTemp, "%", String.Empty)
    Else
      ' Only a trailing % marks percent text. " %" is removed before "%", so a separating space
      ' goes too, e.g. "12.5 %" becomes "12.5".
      If strTextTemp.EndsWith("%") Then
        'The percent character was found and is not a literal.
        'Therefore, this field is formatted as a percent
        'format field.
        strTextTemp = Replace(strTextTemp, " %", String.Empty)
        strTextTemp = Replace(strTextTemp, "%", String.Empty)
        isPercentFormat = True
      End If
    End If
    Try
      ' NumberStyles.Any accepts currency symbols, group separators, signs and parentheses. This
      ' lets text produced by the Money, Number and Picture formats parse back.
      decReturn = Decimal.Parse(strTextTemp, Globalization.NumberStyles.Any, SalFormat.GetFormatProvider(Country))
      '% format values will always be converted to decimal values
      'with a scale greater than 1. This is necessary so that 
      'the value set in the db is the value set in the .Value 
      'method of the field. Therefore, convert 1.00 to .01.
      If isPercentFormat AndAlso (Not SalFormat.PercentNormal OrElse GettingValue) Then
        decReturn = decReturn / 100
      End If
      Return True
    Catch ex As Exception
      ' On failure the out value is always 0. UnformatDecimal ignores the Boolean, so unparsable
      ' text reads as 0 there.
      decReturn = 0
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Formats the text based upon the format method value. If
  ''' the format is Uppercase or Lowercase then the text is
  ''' converted to the proper case.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Overridable Sub FormatChange()

    Dim ptrStart As Integer
    Dim sValue As String = Me.Text

    ' Case forcing applies only when DataType is 5. An empty Text exits early, so no reassignment
    ' happens.
    If DataType = 5 Then
      If sValue = String.Empty Then Exit Sub

      If m_intFormat = SalFormat.Format.FMT_Uppercase Then
        ' The caret position is saved before Text is replaced and restored afterwards. Without
        ' this the cursor would jump while the user types in an upper- or lower-case field.
        ptrStart = SelectionStart
        ' m_bChangingText is True only around this assignment, so code reacting to the text change
        ' can skip re-entering the formatting.
        m_bChangingText = True
        Me.Text = sValue.ToUpper
        m_bChangingText = False
        If ptrStart >= 0 Then SelectionStart = ptrStart
      ElseIf m_intFormat = SalFormat.Format.FMT_Lowercase Then
        ptrStart = SelectionStart
        m_bChangingText = True
        Me.Text = sValue.ToLower
        m_bChangingText = False
        If ptrStart >= 0 Then SelectionStart = ptrStart
      End If
    End If
  End Sub

#End Region
#Region "Methods - SalRTF"
#Region "Basic File Operations"

  Public Shadows Function VisWinSetMeter(ByVal percentValue As Integer) As Long
    Return -1
  End Function
  Public Function SALRTFTextCopy() As String
    Try
      MyBase.Copy()
      ' Always returns an empty string, whether or not the copy succeeded. Failures show only in
      ' the trace.
      Return ""
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SALRTFTextCopy", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return ""
    End Try
  End Function

  Public Function SalRTFTextPaste() As Long
    Try
      MyBase.Paste()
      ' Returns 1 on success and 0 after an exception.
      Return 1
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextPaste", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function SalRTFTextFind(text As String) As Integer
    Try
      Return MyBase.Find(text)
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextFind", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function SalRTFTextFindNext() As Integer
    Try
      Return MyBase.FindNext()
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextFindNext", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function SalRTFTextGetAlignment() As String
    Try
      Return MyBase.SelectionAlignment
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextGetAlignment", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return Nothing
    End Try
  End Function

  Public Function SalRTFTextGetSpacing() As Integer
    Try
      ' The spacing is converted with CInt, which rounds a fractional value to the nearest
      ' integer.
      Return CInt(MyBase.SelectionFontSpacing)
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextGetSpacing", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function SalRTFTextGetColor() As String
    Try
      ' The colour comes back as the string produced by GetRGB. Any failure returns Nothing rather
      ' than an empty string.
      Return Elmerio.TD.Runtime.Wpf.Emulation.Utils.GetRGB(MyBase.SelectionForeground)
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextGetColor", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return Nothing
    End Try
  End Function

  Public Function SalRTFTextSetColor(color As String) As Boolean
    Try

      ' Split color into RGB values.
      Dim r As Byte = Byte.Parse(color.Substring(1, 2), System.Globalization.NumberStyles.HexNumber)
      Dim g As Byte = Byte.Parse(color.Substring(3, 2), System.Globalization.NumberStyles.HexNumber)
      Dim b As Byte = Byte.Parse(color.Substring(5, 2), System.Globalization.NumberStyles.HexNumber)

      MyBase.SelectionForeground = System.Windows.Media.Color.FromRgb(r, g, b)

      Return True
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextSetColor", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return False
    End Try
  End Function

  Function SalRTFShowToolBar(vis As Boolean) As Boolean
    ' Always returns True, because the visibility flag is set directly without a Try.
    Me.IsToolBarVisible = vis
    Return True
  End Function

  Function SalRTFShowToolBarButton(button As Integer, bEnable As Boolean) As Boolean
    ' The result comes straight from the base, and exceptions are not caught here.
    Return MyBase.EnableToolbarButton(button, bEnable)
  End Function

  ''' <summary>
  ''' Sets text font
  ''' </summary>
  ''' <param name="font_name"></param>
  ''' <param name="font_size"></param>
  ''' <param name="font_enhancement"></param>
  ''' <param name="font_color"></param>
  ''' <returns></returns>
  Function SalRTFTextSetFont(ByVal font_name As String, ByVal font_size As Long, ByVal font_enhancement As Long, ByVal font_color As Long) As Boolean
    Try

      Dim defaultStyle As System.Windows.FontStyle = System.Windows.FontStyles.Normal
      Dim defaultWeight As System.Windows.FontWeight = System.Windows.FontWeights.Normal
      Dim singleSize As Single = font_size

      ' font_enhancement is a bit set: 8 bold, 2 italic, 4 underline, 16 strikethrough. For
      ' example, 10 gives bold italic with no lines. A cleared bit resets that style to normal.
      If (Not (font_enhancement And 8) = 0) Then
        ' Weight, style, size and family are set on the control itself, not through the Selection
        ' properties used elsewhere in this class.
        MyBase.FontWeight = FontWeights.Bold
      Else
        MyBase.FontWeight = FontWeights.Normal
      End If
      If (Not (font_enhancement And 2) = 0) Then
        MyBase.FontStyle = FontStyles.Italic
      Else
        MyBase.FontStyle = FontStyles.Normal
      End If

      Me.FontStrikethrough = Not (font_enhancement And 16) = 0
      Me.FontUnderline = Not (font_enhancement And 4) = 0

      MyBase.FontSize = font_size
      ' A new FontFamily is built from the name as given, so font_name must not be Nothing.
      MyBase.FontFamily = New System.Windows.Media.FontFamily(font_name)
      SalColorSet(font_color, 8)

      Return True
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextSetColor", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return False
    End Try
  End Function

  Public Function SalRTFTextGetStyle() As String
    Try
      Return MyBase.SelectionFontFamily
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextGetStyle", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return Nothing
    End Try
  End Function

  Public Function SalRTFTextSetStyle(font As String) As Boolean
    Try
      MyBase.SelectionFontFamily = font
      Return True
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextSetStyle", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return False
    End Try
  End Function

  Public Function SalRTFTextGetSelected() As String
    Try
      Return MyBase.SelectedText
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextGetSelected", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return ""
    End Try
  End Function

  Public Function SalRTFTextSelect(start As Integer, length As Integer) As Long
    Try
      MyBase.Select(start, length)
      ' Returns the requested length, not a length read back from the control.
      Return length
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextSelect", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function SalRTFTextSelectAll() As Boolean
    Try
      MyBase.SelectAll()
      Return True
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextSelectAll", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return False
    End Try
  End Function

  Public Function SalRTFTextReplace(text As String) As Integer
    Try
      MyBase.ReplaceSelection(text)
      Return 1
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextReplace", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function SalRTFParagraphSetAlignment(align As System.Windows.Forms.HorizontalAlignment) As Integer
    Try
      ' The base receives the enum member name, e.g. "Center", rather than its numeric value.
      MyBase.SelectionAlignment = align.ToString
      Return 1
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFParagraphSetAlignment", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function SalRTFParagraphGetSetting(setting As Long) As Long
    ' An unrecognised setting returns 0. There is no Try here, so exceptions from the paragraph
    ' properties reach the caller.
    Select Case setting
      Case RTFParagraphSetting.Indent
        Return CLng(CurrentParagraphIndent)
      Case RTFParagraphSetting.LeftMargin
        Return CurrentParagraphLeftMargin
      Case RTFParagraphSetting.RightMargin
        Return CurrentParagraphRightMargin
    End Select
    Return 0
  End Function

  Public Function SalRTFDocumentInsert(filename As String) As Boolean
    Try
      ' The False flag is passed through unchanged. Missing or unreadable files return False after
      ' tracing.
      MyBase.InsertFile(filename, False)
      Return True
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFDocumentInsert", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return False
    End Try
  End Function

  Public Function SalRTFDocumentLineCount() As Integer
    Try
      Return MyBase.LineCount
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFDocumentLineCount", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function SalRTFDocumentLineLength() As Integer
    Try
      Return MyBase.CurrentLineLength
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFDocumentLineLength", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function SalRTFDocumentPageCount() As Integer
    Try
      Return MyBase.PageCount
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFDocumentPictureInsert", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function SalRTFDocumentGetPosition() As Integer
    Try
      Return MyBase.SelectionStart
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFDocumentGetPosition", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function SalRTFDocumentPictureInsert(filename As String) As Integer
    Try
      ' Returns 1 when the picture was inserted and 0 after an exception.
      MyBase.InsertImage(filename, False)
      Return 1
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFDocumentPictureInsert", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function SalRTFDocumentPreview() As Integer
    Try
      MyBase.SetPreviewMode(1)
      Return 1
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFDocumentPreview", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function SalRTFDocumentPrint() As Integer
    Try
      MyBase.PrintRTF()
      Return 1
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFDocumentPrint", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function SalRTFDocumentSave(filename As String) As Integer
    Try
      ' An existing file is overwritten only if the message reply is SalMsgParam.One. Otherwise 0
      ' is returned and the file is left as it was.
      If IO.File.Exists(filename) Then
        If SalWindows.SendMsg(Me, 8282) Is SalMsgParam.One Then
          ' The second argument is True only for names ending in ".rft", compared
          ' case-insensitively.
          MyBase.Save(filename, filename.ToLower.EndsWith(".rft"))
        Else
          Return 0
        End If
      Else
        MyBase.Save(filename, filename.ToLower.EndsWith(".rft"))
      End If
      ' Returns 1 after a save, and 0 after a refused overwrite or any exception.
      Return 1
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFDocumentSave", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

#End Region
#End Region

#Region "Event Delegates"

  ''' <summary>
  ''' Every handler signature below takes a single WindowsMsgEventArgs.
  ''' </summary>
  Public Delegate Sub ActivateFormEventHandler(ByVal Windowsmsgargs As WindowsMsgEventArgs)
  Public Delegate Sub AnyEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub AppExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub AppStartupEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub CaptionDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub ClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub CloseFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub ColumnSelectClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub ContextMenuClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub CornerClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub CornerDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub CountRowsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub CreateCompleteEventHandler(ByVal WindowsMsgargs As WindowsMsgEventArgs)
  Public Delegate Sub CreateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub DestroyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub DoubleClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub DragCanAutoStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub DragDroppedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub DragEndEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub DragEnterEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub DragExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub DragMoveEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub DragNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub DragStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub DropDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub DropFilesEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub EndCellTabEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub FetchDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub FetchRowDoneEventHandler(ByVal WindowsMsgargs As WindowsMsgEventArgs)
  Public Delegate Sub FetchRowEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub FieldEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub HelpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub KillFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub PrintEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub RTFFileExistsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub RTFFileModifiedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub ReportFetchInitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub ReportFetchNextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub ReportFinishEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub ReportNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub ReportStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub RowHeaderClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub RowHeaderDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub RowSetContextEventHandler(ByVal WindowsMsgargs As WindowsMsgEventArgs)
  Public Delegate Sub RowValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub ScrollBarEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub SetFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub SqlErrorEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub TimerEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub UserEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub ValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub WMCharEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub WMKeyDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub WMKeyUpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
  Public Delegate Sub WMKillFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

#End Region

End Class
End Namespace
