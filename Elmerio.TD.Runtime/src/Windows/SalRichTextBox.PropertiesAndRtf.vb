' Adapts the emulation RichTextBox base class to Sal-style members: property pairs forward to base
' members or private fields, and SalRTF-style calls wrap base editing, paragraph, document and
' print operations. Decimal values go into Text through FormatData, which picks a pattern from
' m_intFormat. They come back through TryUnformatDecimal, which infers percent handling from a
' trailing % sign and m_strPicture. Both use the Country format provider and
' SalFormat.PercentNormal, so a change to percent scaling on one side must be mirrored on the
' other. Most SalRTF wrappers catch exceptions, trace them through SalTrace and return 0 or False,
' so failures show up as return values rather than exceptions.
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

  ''' <summary>
  ''' Custom numeric format string used for FMT_Picture values. TryUnformatDecimal reads its Length
  ''' before any Try block, so it must not be Nothing when text is unformatted. A percent sign
  ''' wrapped in single quotes inside it makes % in the text a literal, not a percent marker.
  ''' </summary>
  Protected m_strPicture As String

  ''' <summary>
  ''' Backing fields for the four shadowed margin properties. The shown code only stores and returns
  ''' these values; nothing in this file hands them to the base control.
  ''' </summary>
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

  ''' <summary>
  ''' Forwards to the base IsToolBarVisible flag, the same flag SalRTFShowToolBar sets, so both
  ''' routes stay in step.
  ''' </summary>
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

  ''' <summary>
  ''' Shadows the base member of the same name and forwards through MyBase explicitly, so the getter
  ''' and setter reach the base behaviour instead of calling themselves; Visible and the scroll bar
  ''' properties follow the same pattern.
  ''' </summary>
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

  ''' <summary>
  ''' Derived from the base CanUndo rather than from a separate dirty flag, so it follows the base
  ''' undo history: True once an undoable edit exists, False while nothing can be undone. Nothing in
  ''' this file resets it, DocumentSave included.
  ''' </summary>
  Public Shadows ReadOnly Property Modified As Boolean
    Get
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

  ''' <summary>
  ''' Editable is the negation of DisplayOnly, which is the base ReadOnly flag, so only one value is
  ''' stored: setting Editable to False makes DisplayOnly and ReadOnly True.
  ''' </summary>
  Public Shadows Property Editable As Boolean
    Get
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
    ' Passes SettingValue as False, so with SalFormat.PercentNormal on, a percent value is divided
    ' by 100 before display.
    FormatData(Val, False)
  End Sub

  Protected Overridable Overloads Sub FormatData(ByVal Val As Decimal, SettingValue As Boolean)
    Try
      ' Every branch formats with the Country's provider, so separators and symbols follow the
      ' country rather than the thread culture. For example, with a provider using comma grouping
      ' and two decimals, FMT_Number turns 1234.5 into 1,234.50.
      Select Case m_intFormat
        Case SalFormat.Format.FMT_Number
          Me.Text = Val.ToString("N", SalFormat.GetFormatProvider(Country))
        Case SalFormat.Format.FMT_Percent

          'As defined by Sal, when setting the value a percentage of 0.10 will be
          'displayed as 10%. When getting the value a percentage of 10% returns 0.10.
          'The .NET formatting routines expect 0.10 returns 10%.
          If SalFormat.PercentNormal AndAlso Not SettingValue Then Val = Val / 100

          ' Both percent patterns multiply by 100 when formatting, hence the prior division. With
          ' PercentNormal on, FormatData(10) divides to 0.10 and shows 10.00%, while
          ' FormatData(0.10, True) skips the division and also shows 10.00%. USA gets a fixed
          ' two-decimal grouped pattern; other countries use the provider's P pattern.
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
          ' Every other format, including the upper and lower case formats that FormatChange
          ' handles, falls back to general G formatting.
          Me.Text = Val.ToString("G", SalFormat.GetFormatProvider(Country))
      End Select
    Catch ex As Exception
      ' On a formatting exception Text keeps its previous value and only a warning is traced; the
      ' caller gets no signal.
      SalTrace.WriteLine("SalTextBox", "FormatData(Decimal)", ex.Message, System.Diagnostics.TraceLevel.Warning)
    End Try
  End Sub

  Protected Overridable Function UnformatDecimal(ByVal strText As String) As Decimal
    Return UnformatDecimal(strText, False)
  End Function

  Protected Overridable Function UnformatDecimal(ByVal strText As String, ByVal GettingValue As Boolean) As Decimal

    Dim decReturn As Decimal
    ' The Boolean result is dropped, so unparsable text yields 0, the same as text that really
    ' reads zero.
    TryUnformatDecimal(strText, GettingValue, decReturn)
    Return decReturn

  End Function

  Protected Overridable Function TryUnformatDecimal(ByVal strText As String, ByRef decReturn As Decimal) As Boolean
    ' Uses the same default as UnformatDecimal: GettingValue False.
    Return TryUnformatDecimal(strText, False, decReturn)
  End Function

  Protected Overridable Function TryUnformatDecimal(ByVal strText As String, ByVal GettingValue As Boolean, ByRef decReturn As Decimal) As Boolean

    ' White space is trimmed before the percent checks, so a trailing % followed by spaces still
    ' counts.
    Dim strTextTemp As String = strText.Trim
    Dim isPercentFormat As Boolean = False

    ' When the picture marks % as a literal, every % in the text is removed and isPercentFormat
    ' stays False, so no division by 100 follows. And evaluates both operands, so m_strPicture
    ' must not be Nothing here.
    If m_strPicture.Length > 0 And InStr(m_strPicture, "'%'") > 0 Then
      'If the % symbol is used as a literal in the pic string, do not
      'treat the field as a percent format field.
      strTextTemp = Replace(strTextTemp, "%", String.Empty)
    Else
      ' Only a trailing % sets percent mode. " %" is removed first so that no space before the
      ' sign is left behind; for example "12.5 %" becomes "12.5".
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
      ' NumberStyles.Any accepts grouping separators, a currency symbol, parentheses, signs and
      ' exponents as the country's provider defines them, so Number, Money and G output parses
      ' back; for instance (5.00) yields -5.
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
      ' The parse exception is swallowed without tracing; the ByRef value is reset to 0 so callers
      ' that ignore the result still get a defined number.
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

    ' Case formats apply only to string-typed fields; other data types return without touching
    ' Text.
    If DataType = SalWindows.DT_String Then
      If sValue = String.Empty Then Exit Sub

      ' ToUpper and ToLower use the current thread culture, not Country.
      If m_intFormat = SalFormat.Format.FMT_Uppercase Then
        ' The caret offset is saved first so it can be put back after Text is reassigned.
        ptrStart = SelectionStart
        ' The flag is held True only while Text is reassigned, so anything reacting to the change
        ' during that assignment sees it set.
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

  ''' <summary>
  ''' Returns -1 for any percentValue and changes nothing.
  ''' </summary>
  Public Shadows Function VisWinSetMeter(ByVal percentValue As Integer) As Long
    Return -1
  End Function
  Public Function TextCopy(ByRef text As String, ByVal startLine As Long) As Long
    Try
      ' The selection is copied to the clipboard; its text comes back in text, its length as result.
      text = MyBase.Copy()
      ' Returns 0 both after an exception and when Copy hands back an empty string or Nothing,
      ' since Len of Nothing is 0.
      Return Len(text)
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "TextCopy", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function TextPaste(ByVal text As String) As Long
    Try
      ' Success is reported as 1 once Paste returns; an exception is traced and reported as 0.
      MyBase.Paste(text)
      Return 1
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextPaste", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function TextFind(ByVal text As String, ByVal range As Long, ByVal flags As Long) As Long
    Try
      ' Searches from a fixed start of 1 with flags narrowed by CInt. A flags value outside the
      ' Integer range throws OverflowException, which the Catch turns into 0, so a 0 result may
      ' come from a failed call.
      Return MyBase.Find(text, 1, CInt(flags))
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextFind", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function TextFindNext() As Long
    Try
      Return MyBase.FindNext()
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextFindNext", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function TextGetAlignment() As Long
    ' SelectionAlignment holds the alignment as text. Enum.Parse maps a name such as Center to
    ' HorizontalAlignment.Center, which is 2, and also accepts a numeric string. An unknown name
    ' throws, and Return Nothing then yields 0, the same value as Left.
    Try
      ' The alignment is given as the HorizontalAlignment value that ParagraphSetAlignment takes.
      Return CLng([Enum].Parse(GetType(System.Windows.Forms.HorizontalAlignment), MyBase.SelectionAlignment))
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextGetAlignment", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return Nothing
    End Try
  End Function

  Public Function TextGetSpacing() As Long
    Try
      ' If the spacing is fractional, CInt rounds to the nearest whole number with ties to even,
      ' so 1.5 and 2.5 both give 2.
      Return CInt(MyBase.SelectionFontSpacing)
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextGetSpacing", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function TextGetColor() As Long
    Try
      ' The colour comes back as a Sal colour, like the text colour of SalColorGet.
      Dim c As System.Windows.Media.Color = MyBase.SelectionForeground
      ' Alpha is carried across with red, green and blue when building the System.Drawing.Color.
      Return SalWindows.DotNetColorToSalColor(System.Drawing.Color.FromArgb(c.A, c.R, c.G, c.B), SalWindows.COLOR_IndexWindowText)
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "TextGetColor", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function TextSetColor(ByVal color As Long) As Boolean
    Try
      ' Inverse of TextGetColor: the Sal colour is resolved with the same window-text index, then
      ' copied channel by channel, alpha included, into the WPF selection colour.
      Dim c As System.Drawing.Color = SalWindows.SalColorToDotNetColor(color, SalWindows.COLOR_IndexWindowText)
      MyBase.SelectionForeground = System.Windows.Media.Color.FromArgb(c.A, c.R, c.G, c.B)

      Return True
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextSetColor", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return False
    End Try
  End Function

  Function SalRTFShowToolBar(vis As Boolean) As Boolean
    ' There is no Try, so an exception from the setter reaches the caller; otherwise True is
    ' always returned.
    Me.IsToolBarVisible = vis
    Return True
  End Function

  Function SalRTFShowToolBarButton(button As Integer, bEnable As Boolean) As Boolean
    ' The base result is returned unchanged, and any exception propagates, unlike most wrappers in
    ' this file.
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
    ' The enhancement bits are tested independently: 8 bold, 2 italic, 16 strikethrough, 4
    ' underline. Each attribute is switched off when its bit is clear, so a call replaces the
    ' whole set. For example, 10 (8 + 2) gives bold italic with no underline or strikethrough.
    Try

      Dim defaultStyle As System.Windows.FontStyle = System.Windows.FontStyles.Normal
      Dim defaultWeight As System.Windows.FontWeight = System.Windows.FontWeights.Normal
      Dim singleSize As Single = font_size

      If (Not (font_enhancement And 8) = 0) Then
        MyBase.FontWeight = FontWeights.Bold
      Else
        MyBase.FontWeight = FontWeights.Normal
      End If
      If (Not (font_enhancement And 2) = 0) Then
        MyBase.FontStyle = FontStyles.Italic
      Else
        MyBase.FontStyle = FontStyles.Normal
      End If

      ' Strikethrough and underline are set through Me, while weight, style, size and family are
      ' set on MyBase.
      Me.FontStrikethrough = Not (font_enhancement And 16) = 0
      Me.FontUnderline = Not (font_enhancement And 4) = 0

      ' The steps run in order with no rollback: if the FontFamily constructor or SalColorSet
      ' throws, weight, style, decorations and size have already changed, yet the call returns
      ' False.
      MyBase.FontSize = font_size
      MyBase.FontFamily = New System.Windows.Media.FontFamily(font_name)
      SalColorSet(font_color, 8)

      Return True
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextSetColor", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return False
    End Try
  End Function

  ' The screen style (0) lays text out for the display, the printer style (1) device-independently.
  Public Function TextGetStyle() As Long
    Try
      ' Any formatting mode other than Display, Ideal included, reports 1.
      Return If(TextOptions.GetTextFormattingMode(Me) = TextFormattingMode.Display, 0, 1)
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "TextGetStyle", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function TextSetStyle(ByVal style As Long) As Boolean
    Try
      ' Only 0 selects Display; any other style selects Ideal, so TextSetStyle(5) followed by
      ' TextGetStyle returns 1.
      TextOptions.SetTextFormattingMode(Me, If(style = 0, TextFormattingMode.Display, TextFormattingMode.Ideal))
      Return True
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextSetStyle", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return False
    End Try
  End Function

  Public Function TextGetSelected(ByRef text As String, ByVal bufferSize As Long) As Long
    Try
      ' Text past the buffer size is lost.
      text = MyBase.SelectedText
      ' A bufferSize of 0 or less means no limit. Example: with Hello world selected and
      ' bufferSize 5, text becomes Hello and 5 is returned.
      If bufferSize > 0 AndAlso Len(text) > bufferSize Then text = text.Substring(0, CInt(bufferSize))
      Return Len(text)
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "TextGetSelected", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function TextSelect(ByVal start As Long, ByVal length As Long) As Long
    Try
      MyBase.Select(start, length)
      ' Returns the length argument as given, without checking it against the text.
      Return length
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextSelect", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function TextSelectAll() As Boolean
    Try
      MyBase.SelectAll()
      Return True
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextSelectAll", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return False
    End Try
  End Function

  Public Function TextReplace(ByVal text As String) As Boolean
    Try
      ' In these Boolean functions Return 1 converts to True and Return 0 to False.
      MyBase.ReplaceSelection(text)
      Return 1
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFTextReplace", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function ParagraphSetAlignment(ByVal align As Long) As Boolean
    Try
      ' The number is turned into its HorizontalAlignment name, so 2 becomes Center. A value with
      ' no member, such as 7, becomes the text 7, which TextGetAlignment parses back to 7.
      MyBase.SelectionAlignment = CType(align, System.Windows.Forms.HorizontalAlignment).ToString
      Return 1
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFParagraphSetAlignment", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function ParagraphGetSetting(ByVal setting As Long) As Long
    ' An unrecognised setting yields 0, which cannot be told apart from a real zero. There is no
    ' Try, so exceptions from the base getters reach the caller.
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

  ' An unrecognised setting returns False and changes nothing.
  Public Function ParagraphSetSetting(ByVal setting As Long, ByVal value As Long) As Boolean
    ' Indent is assigned the Long with no explicit conversion, while the margins go through CInt.
    ' CInt throws OverflowException outside the Integer range, and with no Try here that exception
    ' reaches the caller.
    Select Case setting
      Case RTFParagraphSetting.Indent
        CurrentParagraphIndent = value
      Case RTFParagraphSetting.LeftMargin
        CurrentParagraphLeftMargin = CInt(value)
      Case RTFParagraphSetting.RightMargin
        CurrentParagraphRightMargin = CInt(value)
      Case Else
        Return False
    End Select
    Return True
  End Function

  Public Function ParagraphSetSpacing(ByVal spacing As Long) As Boolean
    Try
      ' CInt throws for spacing outside the Integer range; that exception is caught, traced and
      ' reported as False.
      MyBase.CurrentParagraphSpacing = CInt(spacing)
      Return True
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "ParagraphSetSpacing", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return False
    End Try
  End Function

  Public Function TableInsert(ByVal columns As Long, ByVal rows As Long) As Boolean
    Try
      ' TableInsert takes columns first, but DoInsertTable receives rows first; keep that mapping
      ' if either signature changes.
      Return MyBase.DoInsertTable(CInt(rows), CInt(columns))
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "TableInsert", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return False
    End Try
  End Function

  Public Function CtrlIsPreview() As Boolean
    ' Reports the base preview-window state directly, with no exception handling.
    Return MyBase.IsPreviewWindowOpen
  End Function

  Public Function DocumentInsert(ByVal filename As String, ByVal atCurrentPos As Boolean) As Boolean
    Try
      ' Returns True once InsertFile returns; any exception from it is traced and reported as
      ' False.
      MyBase.InsertFile(filename, False)
      Return True
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFDocumentInsert", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return False
    End Try
  End Function

  Public Function DocumentLineCount() As Long
    Try
      ' Line count, current line length, page count and position are plain base values, with 0
      ' returned on any exception.
      Return MyBase.LineCount
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFDocumentLineCount", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function DocumentLineLength() As Long
    Try
      Return MyBase.CurrentLineLength
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFDocumentLineLength", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function DocumentPageCount() As Long
    Try
      Return MyBase.PageCount
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFDocumentPictureInsert", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function DocumentGetPosition() As Long
    Try
      ' The position is the selection start, an offset into the text, not a line or page number.
      Return MyBase.SelectionStart
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFDocumentGetPosition", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function DocumentPictureInsert(ByVal filename As String, ByVal isOle As Long) As Boolean
    Try
      MyBase.InsertImage(filename, False)
      Return 1
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFDocumentPictureInsert", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function DocumentPreview(ByVal pageNo As Long) As Boolean
    Try
      ' Preview mode is entered with the argument 1 on every call, and True is returned once
      ' SetPreviewMode returns.
      MyBase.SetPreviewMode(1)
      Return 1
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFDocumentPreview", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function DocumentPrint(ByVal pageFrom As Long, ByVal pageTo As Long, ByVal rangeMin As Long, ByVal rangeMax As Long, ByRef lastPage As Long) As Boolean
    Try
      MyBase.PrintRTF()
      ' lastPage is filled with the base page count only after PrintRTF returns; on an exception
      ' it keeps the caller's value.
      lastPage = MyBase.PageCount
      Return 1
    Catch ex As Exception
      SalTrace.WriteLine("SalRichTextBox", "SalRTFDocumentPrint", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Function DocumentSave(ByVal filename As String, ByVal type As Long) As Boolean
    Try
      ' An existing file is overwritten only when the SAM_RTFFileExists reply sent to this control
      ' is the same object as SalMsgParam.One. Any other reply returns False and leaves the file
      ' alone. A new file is saved without asking.
      If IO.File.Exists(filename) Then
        If SalWindows.SendMsg(Me, SalWindows.SAM_RTFFileExists) Is SalMsgParam.One Then
          ' The second argument is True only for names ending in ".rtf", compared
          ' case-insensitively.
          MyBase.Save(filename, filename.ToLower.EndsWith(".rtf"))
        Else
          Return 0
        End If
      Else
        ' For example, Report.RTF is saved with True and notes.txt with False.
        MyBase.Save(filename, filename.ToLower.EndsWith(".rtf"))
      End If
      ' Return 1 means True; an exception from Save is traced and gives False.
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
  ''' Every delegate here has the same shape, one WindowsMsgEventArgs and no return value. Each is
  ''' nested in SalRichTextBox, so outside code names them in the form
  ''' SalRichTextBox.ClickedEventHandler.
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
