' Adapts a rich text box to the field contract: it pairs the control with an optional label, maps
' edit commands onto the base control, and converts between displayed text and typed values. Masks
' and pictures are kept in .NET form in m_strMask and m_strPicture, and m_intFormat chooses how
' the FormatData overloads render a value into Text. Setting a mask or picture re-renders existing
' text with the m_bProgramChangingText or m_bFormatting flag raised around the call. Validation
' and conversion methods switch on the overridable DataType, which returns 0 here, so the string
' paths run unless a derived class overrides it. Parsing uses the provider from
' SalFormat.GetFormatProvider(Country).
Option Strict Off
Option Explicit On

Imports System
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Windows


Namespace Windows
Partial Public Class SalRichTextBox
	Inherits Elmerio.TD.Runtime.Wpf.Emulation.RichTextBox
	Implements Elmerio.TD.Runtime.Windows.ISalField, Elmerio.TD.Runtime.Windows.IMessageable, Elmerio.TD.Runtime.Windows.ISalDragDrop

    ''' <summary>
    ''' Label shown, hidden, enabled and relabelled together with the field; every label method
    ''' checks it for Nothing, so a field without a label still works.
    ''' </summary>
    Private m_lblMyLabel As Elmerio.TD.Runtime.Wpf.Emulation.Label	'46-Label
	''' <summary>
	''' Keeps the requested length exactly, even when negative, while MaxLength receives the clamped
	''' value; FormatData(String) truncates text by this value.
	''' </summary>
	Private m_maxDataLength As Long	'64-Maximum length of the data allowed in the text box
    ''' <summary>
    ''' Cursors kept by CursorSet: only the window cursor is applied to the control at once, and the
    ''' two drag cursors are only stored here.
    ''' </summary>
    Private m_NormalCursor As System.Windows.Input.Cursor
	Private m_DragCursor As System.Windows.Input.Cursor
	Private m_NoDragCursor As System.Windows.Input.Cursor

	#Region "Report Builder emulation members"
    ''' <summary>
    ''' Name looked up among the parent's controls by InitializeLabel; empty or Nothing means no
    ''' lookup is done.
    ''' </summary>
    Private m_labelName As String
	#End Region

    ''' <summary>
    ''' The name of the label that InitializeLabel pairs with this field.
    ''' </summary>
    Public Property LabelName As String
        Get
            Return m_labelName
        End Get
        Set(ByVal value As String)
            m_labelName = value
        End Set
    End Property
	''' <summary>
	''' Builds a cursor from raw cursor-file bytes through a memory stream and stores it in the slot
	''' chosen by lngType; CURSOR_Window also makes it the control's cursor. Returns False for a
	''' Nothing array, bytes the Cursor constructor rejects, or an unknown lngType; each failure is
	''' traced and leaves the existing cursors as they were.
	''' </summary>
	Public Function CursorSet(ByVal bytes() As Byte, ByVal lngType As Long) As Boolean
		Dim cursor As System.Windows.Input.Cursor
		Dim mStream As System.IO.Stream
		Dim ex As Exception
		Dim bRet As Boolean = False

		If bytes Is Nothing Then
            SalTrace.WriteLine("SalPicture", "CursorSetFile", "Argument 'byte array is null", System.Diagnostics.TraceLevel.Error)
        Else
            Try
                mStream = New System.IO.MemoryStream(bytes)

                cursor = New System.Windows.Input.Cursor(mStream)
            Catch ex
                SalTrace.WriteLine("SalPicture", "CursorSetFile", ex.Message, System.Diagnostics.TraceLevel.Error)
                ' Left as Nothing on failure so the Select below is skipped and bRet stays False.
                cursor = Nothing
            End Try

            If Not cursor Is Nothing Then
                Select Case lngType
                    Case SalWindows.CURSOR_Window
                        Me.Cursor = cursor
                        m_NormalCursor = cursor
                        bRet = True
                    Case SalWindows.CURSOR_DragDrop
                        m_DragCursor = cursor
                        bRet = True
                    Case SalWindows.CURSOR_DisableDrop
                        m_NoDragCursor = cursor
                        bRet = True
                    Case Else
                        SalTrace.WriteLine("SalTextBox", "CursorSetFile", "Incorrect value given for argument 'lngType'", System.Diagnostics.TraceLevel.Warning)
                End Select
            End If
        End If

        Return bRet
    End Function
	''' <summary>
	''' Only toggles AllowDrop on the control; the result is always True.
	''' </summary>
	Public Function DropFilesAcceptFiles(ByVal bAccept As Boolean) As Boolean Implements ISalControl.DropFilesAcceptFiles
        Me.AllowDrop = bAccept
        Return (True)
    End Function
    ''' <summary>
    ''' Clears Text only; mask, picture, format and the edited flag are left as they are.
    ''' </summary>
    Public Function ClearField() As Boolean Implements ISalControl.ClearField
        Text = String.Empty
        Return (True)
    End Function
	''' <summary>
	''' Reads and writes m_bEdited directly, with no other side effect.
	''' </summary>
	Public Property IsEdited As Boolean Implements ISalControl.IsEdited
		Get
			IsEdited = m_bEdited
		End Get
		Set(ByVal Value As Boolean)
			m_bEdited = Value
		End Set
	End Property
	''' <summary>
	''' Passing Nothing removes this field from tab navigation; otherwise both controls become tab
	''' stops and may swap indexes as the comment below shows. Any exception, such as an ISalControl
	''' that is not an IControl, is traced and gives False.
	''' </summary>
	Public Function VisWinSetTabOrder(ByVal insertAfterControl As ISalControl) As Boolean Implements ISalControl.VisWinSetTabOrder
        Try
            If Not insertAfterControl Is Nothing Then
                Dim myTabIndex As Integer
                ' The cast throws when insertAfterControl does not also implement IControl; the
                ' Catch below turns that into a False result.
                Dim related As Elmerio.TD.Runtime.Wpf.Emulation.IControl = CType(insertAfterControl, Elmerio.TD.Runtime.Wpf.Emulation.IControl)

                related.TabStop = True
                Me.TabStop = True

                ' The two controls swap tab indexes, only when this field comes first, rather than
                ' shifting the others: if this field has 3 and the other 7, they end with 7 and 3.
                myTabIndex = Me.TabIndex
                If myTabIndex < related.TabIndex Then
                    Me.TabIndex = related.TabIndex
                    related.TabIndex = myTabIndex
                End If

                Return True
            Else
                Me.TabStop = False
                Return True
            End If
        Catch excp As Exception
            SalTrace.WriteLine("SalTextBox", "VisWinSetTabOrder", "Exception occured.", System.Diagnostics.TraceLevel.Warning)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Copies at most Length characters of the label text into strText and returns how many were
    ''' copied; with no label it gives an empty string and 0. For a label "Customer" (8 characters),
    ''' Length 4 gives "Cust" and 4, while Length 20 gives the whole text and 8.
    ''' </summary>
    Public Function GetControlLabelText(ByRef strText As String, ByVal Length As Long) As Long Implements ISalControl.GetControlLabelText
        Dim Count As Integer
        If m_lblMyLabel Is Nothing Then
            strText = String.Empty
            Return (0)
        End If
        Count = m_lblMyLabel.Text.Length
        If Count >= Length Then
            strText = m_lblMyLabel.Text.Substring(0, CInt(Length))
        Else
            strText = m_lblMyLabel.Text
        End If
        Return (strText.Length)
    End Function
    ''' <summary>
    ''' Because of the visibility check, a second call on an already hidden field returns False and
    ''' leaves the label untouched.
    ''' </summary>
    Public Function HideControlAndLabel() As Boolean Implements ISalControl.HideControlAndLabel
        'If not visible returns false
        If Not Me.Visible Then
            Return (False)
        End If
        Me.Hide()
        If Not m_lblMyLabel Is Nothing Then
            m_lblMyLabel.Visible = False
        End If
        Return (True)
    End Function

    ''' <summary>
    ''' Picks the first control in ParentControl.Controls whose name matches LabelName and that is a
    ''' Label; if the name is empty or nothing matches, the current Label is kept. ParentControl
    ''' must be set before this runs when LabelName is not empty, and each child must be an IControl
    ''' for the typed loop to enumerate it.
    ''' </summary>
    Public Sub InitializeLabel() Implements ISalControl.InitializeLabel
        If Not String.IsNullOrEmpty(m_labelName) Then
            For Each c As Elmerio.TD.Runtime.Wpf.Emulation.IControl In Me.ParentControl.Controls
                If c.Name = m_labelName AndAlso TypeOf c Is Elmerio.TD.Runtime.Wpf.Emulation.Label Then
                    Me.Label = DirectCast(c, Elmerio.TD.Runtime.Wpf.Emulation.Label)
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns True even when there is no label, in which case the text is dropped.
    ''' </summary>
    Public Function SetControlLabelText(ByVal strText As String) As Boolean Implements ISalControl.SetControlLabelText
        If Not m_lblMyLabel Is Nothing Then
            m_lblMyLabel.Text = strText
        End If
        Return (True)
    End Function
    ''' <summary>
    ''' Unlike HideControlAndLabel, this and the enable and disable methods below never check the
    ''' current state and always return True.
    ''' </summary>
    Public Function ShowControlAndLabel() As Boolean Implements ISalControl.ShowControlAndLabel
        Me.Show()
        If Not m_lblMyLabel Is Nothing Then
            m_lblMyLabel.Visible = True
        End If
        Return (True)
    End Function
    Public Function DisableControlAndLabel() As Boolean Implements ISalControl.DisableControlAndLabel
        Me.Enabled = False
        If Not m_lblMyLabel Is Nothing Then
            m_lblMyLabel.Enabled = False
        End If
        Return (True)
    End Function
    Public Function EnableControlAndLabel() As Boolean Implements ISalControl.EnableControlAndLabel
        Me.Enabled = True
        If Not m_lblMyLabel Is Nothing Then
            m_lblMyLabel.Enabled = True
        End If
        Return (True)
    End Function
    ''' <summary>
    ''' Returns the label as a window only while the shared SalManagedForm.bStaticsAsWindows switch
    ''' is on and the label implements ISalWindow; otherwise Nothing.
    ''' </summary>
    Public Function GetWindowLabel() As ISalWindow Implements ISalControl.GetWindowLabel
        If SalManagedForm.bStaticsAsWindows AndAlso TypeOf Me.Label Is ISalWindow Then
            Return CType(Me.Label, ISalWindow)
        End If
        Return (Nothing)
    End Function

    'Returns True if a valid substring is selected.
    Public Function Can_Cut() As Boolean Implements ISalControl.Can_Cut
        'Return true if can cut
        If Not Me.ReadOnly AndAlso Me.Enabled AndAlso Me.SelectedText <> String.Empty Then
            Return (True)
        Else
            Return (False)
        End If
    End Function
    Public Function Can_Undo() As Boolean Implements ISalControl.Can_Undo
        'Will enable the edit menu undo option
        Return (Me.CanUndo)
    End Function
    ''' <summary>
    ''' Only checks that the field is editable; the clipboard content is not examined.
    ''' </summary>
    Public Function Can_Paste() As Boolean Implements ISalControl.Can_Paste
        'Return true if can paste
        If Not Me.ReadOnly AndAlso Me.Enabled Then
            Return (True)
        Else
            Return (False)
        End If
    End Function

    ''' <summary>
    ''' Delegates to C_u_t, so clearing the selection also places it on the clipboard, and the
    ''' result is False whenever Can_Cut refuses.
    ''' </summary>
    Public Function Cleared() As Boolean Implements ISalControl.Cleared
        'Not in VB
        If C_u_t() Then
            Return (True)
        End If
        Return (False)
    End Function
    Public Function C_u_t() As Boolean Implements ISalControl.C_u_t
        'Not in VB
        If Me.Can_Cut() Then
            Me.Cut()
            Return (True)
        Else
            Return (False)
        End If
    End Function
    ''' <summary>
    ''' Pasted and Copied call the base control directly without consulting Can_Paste or the
    ''' selection, and report True regardless.
    ''' </summary>
    Public Function Pasted() As Boolean Implements ISalControl.Pasted
        Me.Paste()
        Return (True)
    End Function
    Public Function Copied() As Boolean Implements ISalControl.Copied
        Me.Copy()
        Return (True)
    End Function
    Public Function Undone() As Boolean Implements ISalControl.Undone
        'Will undo most recent edit
        If Can_Undo() Then
            Me.Undo()
            Return (True)
        Else
            Return (False)
        End If
    End Function

	''' <summary>
	''' A leading "^" marks the mask as kept local; the getter adds it back, so setting "^###"
	''' stores "###", sets KeepMaskLocal, sets MaxLength to 3, and reads back as "^###".
	''' </summary>
	Public Property InputMask() As String Implements ISalField.InputMask
		Get
			'If the mask is being kept local it will have ^ appended to it
			If KeepMaskLocal Then
				InputMask = "^" & m_strMask
			Else
				InputMask = m_strMask
			End If
		End Get
		Set(ByVal Value As String)
			' An empty or Nothing mask clears the mask and KeepMaskLocal but leaves MaxLength as it
			' was.
			If Value Is Nothing OrElse Value = String.Empty Then
				KeepMaskLocal = False
				m_strMask = String.Empty
			Else
				' A lone "^" leaves an empty mask with KeepMaskLocal True and MaxLength 0.
				If Value.Chars(0) = "^"c Then
					KeepMaskLocal = True
					m_strMask = Value.Substring(1)
				Else
					KeepMaskLocal = False
					m_strMask = Value
				End If
				'Set the max length of the text box to the length of the mask
				Me.MaxLength = m_strMask.Length
				If Not Text = String.Empty Then
					' The flag marks the OnTextChanged call below as programmatic so existing text
					' is re-masked rather than handled as user typing; it is lowered right after.
					m_bProgramChangingText = True
					'Apply the mask to the text already in the textbox
					OnTextChanged(New EventArgs())
					m_bProgramChangingText = False
				End If
			End If
		End Set
	End Property

	''' <summary>
	''' Stores the mask as given, without "^" handling, without touching KeepMaskLocal and without
	''' re-masking existing text; unlike InputMask, an empty or Nothing value also sets MaxLength to
	''' 0.
	''' </summary>
	Protected Property InputMaskDotNet() As String
		Get
			InputMaskDotNet = m_strMask
		End Get
		Set(ByVal Value As String)
			If Value Is Nothing Then
				m_strMask = String.Empty
			Else
				m_strMask = Value
			End If
			'The underlying control expect mask without ^
			Me.MaxLength = m_strMask.Length
		End Set
	End Property
	''' <summary>
	''' The picture is stored after conversion by SalFormat.ToNetDateTimeFormat and converted back
	''' by ToTDDateTimeFormat on read. A non-empty value switches the format to FMT_Picture and,
	''' outside design mode, re-renders non-empty text for decimal and date data types; an empty
	''' value clears the picture but keeps the format. Exceptions, such as text that does not
	''' convert, are traced and swallowed after the picture and format have already changed.
	''' </summary>
	Public Overridable Property Picture() As String Implements ISalField.Picture
		Get
			'Return the picture
			If Not m_strPicture = String.Empty Then
				Picture = SalFormat.ToTDDateTimeFormat(m_strPicture)
			Else
				Picture = String.Empty
			End If
		End Get
		Set(ByVal Value As String)
			Dim currentDataType As Long
			Try
				'Setting the Picture is taking precedence over setting the format
				'If the incoming value is an empty string - ignore it
				If Not Value = String.Empty Then
					'turn the TD picture into a dotnet format string
					m_strPicture = SalFormat.ToNetDateTimeFormat(Value)
					m_intFormat = SalFormat.Format.FMT_Picture
					'Is in design mode ?
					If Not Me.DesignMode Then
						'Changing the picture is not programmatically changing the format so we
						'need to format the data here.
						'Allow the format data to take place
						If Not Text = String.Empty Then
							' Raised so FormatData may run; the Finally below lowers it again even
							' when CDec or CDate throws.
							m_bFormatting = True
							currentDataType = DataType
							Select Case currentDataType
								Case SalArgDataTypeConst.sqlDecimal
									FormatData(CDec(Text))
								Case SalArgDataTypeConst.sqlDateTime
									FormatData(CDate(Text))
							End Select
							m_bFormatting = False
						End If
					End If
				Else
					m_strPicture = String.Empty
				End If
			Catch ex As Exception
				SalTrace.WriteLine("SalTextBox", "Picture", ex.Message, System.Diagnostics.TraceLevel.[Error])
			Finally
				m_bFormatting = False
			End Try
		End Set
	End Property

	Protected Property PictureDotNet() As String
		Get
			PictureDotNet = m_strPicture
		End Get
		Set(ByVal Value As String)
			m_strPicture = Value
		End Set
	End Property
	''' <summary>
	''' Any value other than FMT_Picture clears the stored picture through the Picture setter, whose
	''' empty branch changes only m_strPicture; choosing FMT_Picture keeps the current picture.
	''' Exceptions are traced, and m_bFormatting is always lowered in Finally.
	''' </summary>
	Public Property Format() As SalFormat.Format Implements ISalField.Format
		Get
			'Return the format
			Format = m_intFormat
		End Get
		Set(ByVal Value As SalFormat.Format)
			Try
				'Setting the Format is taking precedence over setting the Picture
				If Not m_intFormat = SalFormat.Format.FMT_Invisible Then
					If Not (m_intFormat = SalFormat.Format.FMT_Lowercase OrElse m_intFormat = SalFormat.Format.FMT_Uppercase) Then
                        If m_intFormat = SalFormat.Format.FMT_Picture Then
                            If Not Value = SalFormat.Format.FMT_Picture Then
                                ' Goes through the Picture setter's empty branch, so only
                                ' m_strPicture is cleared and m_intFormat is not reset there.
                                Picture = String.Empty
                            End If
                        End If
                    End If
                End If

                m_intFormat = Value

                If Not Value = SalFormat.Format.FMT_Picture Then
                    Picture = String.Empty
                End If


                ' The alignment formats go to SetTextBoxFormat; every other format takes the
                ' branch below.
                Select Case m_intFormat
                    Case SalFormat.Format.FMT_Right, SalFormat.Format.FMT_Center, SalFormat.Format.FMT_Left
                        SetTextBoxFormat()
                    Case Else
                        If Not Text = String.Empty Then
                            m_bFormatting = True    'Allow the format data to take place

                            m_bFormatting = False
                        End If
                End Select

            Catch ex As Exception
				SalTrace.WriteLine("SalTextBox", "Format (Set)", ex.Message, System.Diagnostics.TraceLevel.[Error])
			Finally
				m_bFormatting = False
			End Try
		End Set
	End Property
	''' <summary>
	''' endPos is inclusive and -1 means the last character: start 2 with endPos 4 selects 3
	''' characters, and on "abcdef" start 2 with endPos -1 becomes endPos 5 and selects "cdef".
	''' Always returns True; the longs are narrowed with CInt.
	''' </summary>
	Public Function SetSelect(ByVal start As Long, ByVal endPos As Long) As Boolean Implements ISalField.SetSelect
		If endPos = -1 Then
			endPos = Text.Length - 1
		End If
		'Need to set endPos to the number of characters selected
		Me.Select(CInt(start), CInt(endPos - start + 1))
		Return (True)
	End Function
    Private Sub SetTextBoxFormat()
        'All of these formats have the same effect
        Select Case m_intFormat
            Case SalFormat.Format.FMT_Right 'Horizontal alignment is right justified
            Case SalFormat.Format.FMT_Center 'Horizontal alignment is centered
            Case SalFormat.Format.FMT_Left
        End Select
    End Sub

    ''' <summary>
    ''' A negative value sets MaxLength to Int16.MaxValue (32767) while the getter still returns the
    ''' negative value; a value beyond Integer range makes CInt throw, which is traced after
    ''' m_maxDataLength has already been stored.
    ''' </summary>
    Public Property MaxDataLength() As Long Implements ISalField.MaxDataLength
		Set(ByVal strValue As Long)
			Try
				m_maxDataLength = strValue
				If strValue < 0 Then
					Me.MaxLength = Int16.MaxValue
				Else
					Me.MaxLength = CInt(strValue)
				End If
			Catch ex As Exception
				SalTrace.WriteLine("SalFields", "MaxDataLength", ex.Message, System.Diagnostics.TraceLevel.Error)
			End Try
		End Set
		Get
			Return (m_maxDataLength)
		End Get
	End Property
	''' <summary>
	''' Returns 0 here, which IsValidField treats as a string type; derived classes override it to
	''' select the decimal and date branches elsewhere.
	''' </summary>
	Public Overridable ReadOnly Property DataType() As Long Implements ISalField.DataType
		Get
			Return 0
		End Get
	End Property
	''' <summary>
	''' Empty text is always valid. Any exception from parsing yields False instead of propagating.
	''' </summary>
	Public Function IsValidField() As Boolean Implements ISalField.IsValidField
        Dim bRet As Boolean = False
        'Return (False) if value cannot be converted to the specified value
        'Retrieve the text from the box
        Dim strText As String = Text
        Select Case strText
            Case String.Empty
                bRet = True 'VB returns true if the value in the text box is an empty string
            Case Else
                Try
                    'Convert the text in the text box to a value of the specified type
                    Select Case DataType
                        Case SalArgDataTypeConst.sqlDateTime
                            ' Dates must parse with the Country provider, and decimals must unformat as
                            ' in ValidateField. The string types 0, 5 and 7 are always valid; any other
                            ' type is reported as invalid.
                            System.DateTime.Parse(strText, SalFormat.GetFormatProvider(Country))
                            bRet = True
                        Case SalArgDataTypeConst.sqlDecimal
                            Dim decValue As Decimal
                            ' Only the success flag of TryUnformatDecimal matters here; the
                            ' unformatted value is discarded.
                            bRet = TryUnformatDecimal(strText, decValue)
                        Case 0, SalWindows.DT_String, SalWindows.DT_LongString
                            bRet = True
                        Case Else
                            SalTrace.WriteLine("SalTextBox", "IsValidField", "Unexpected type encountered", System.Diagnostics.TraceLevel.Error)
                            bRet = False
                    End Select
                Catch
                    bRet = False
                End Try
        End Select
        Return bRet
    End Function

    ''' <summary>
    ''' Same clamping as the MaxDataLength setter (any negative length gives 32767), but a failure
    ''' is reported through the return value rather than traced.
    ''' </summary>
    Public Function SetMaxDataLength(ByVal length As Long) As Boolean Implements ISalField.SetMaxDataLength
		Dim bSetToTrue As Boolean

		Try
			m_maxDataLength = length
			If length = -1 OrElse length < 0 Then
				Me.MaxLength = Int16.MaxValue
			Else
				Me.MaxLength = CInt(length)
			End If
			bSetToTrue = True
		Catch ex As Exception
			Return (False)
		End Try
		Return (bSetToTrue)
	End Function

	''' <summary>
	''' With blnFormat True the displayed text is returned as is. Otherwise decimals are unformatted
	''' (or stripped of the mask), turned into a Double and written with "G" in the Country
	''' provider, so 1234.50 becomes "1234.5" with a period separator and digits beyond Double
	''' precision are lost; dates are written as "yyyy-MM-dd HH:mm:ss". On a failed conversion the
	''' result is False and strValue may already hold the stripped text.
	''' </summary>
	Public Function FieldToStr(ByRef strValue As String, ByVal blnFormat As Boolean) As Boolean Implements ISalField.FieldToStr
        Dim bRet As Boolean = False
        If blnFormat Then
            strValue = MyBase.Text
            bRet = True
        Else
            Try
                Select Case DataType
                    Case SalArgDataTypeConst.sqlDecimal
                        Dim [decimal] As Decimal
                        ' The InputMask getter includes a "^" prefix, so this branch is taken
                        ' whenever a mask or the local-mask flag is present.
                        If InputMask = String.Empty Then
                            [decimal] = UnformatDecimal(MyBase.Text, True)
                        Else
                            strValue = MyBase.Text
                            SalFormat.StripMask(strValue, m_strMask)
                            [decimal] = CDec(strValue)
                        End If
                        strValue = Decimal.ToDouble([decimal]).ToString("G", SalFormat.GetFormatProvider(Country))
                        bRet = True
                    Case SalArgDataTypeConst.sqlDateTime
                        Dim dtVal As Date = CDate(MyBase.Text)
                        strValue = dtVal.ToString("yyyy-MM-dd HH:mm:ss", SalFormat.GetFormatProvider(Country))
                        bRet = True
                    Case Else
                        'VB Just returns the text in the textbox
                        strValue = MyBase.Text
                        bRet = True
                End Select
            Catch ex As Exception
                bRet = False
            End Try
        End If
        Return bRet
    End Function
    ''' <summary>
    ''' blnFormat is not consulted. For decimal and date types an empty string clears the field
    ''' through FormatData(String); otherwise CDec and CDate convert using the current culture, not
    ''' Country, and a failed conversion returns False with the text unchanged.
    ''' </summary>
    Public Function StrToField(ByVal strValue As String, ByVal blnFormat As Boolean) As Boolean Implements ISalField.StrToField
        Dim bRet As Boolean = False
        Try
            Select Case DataType
                Case SalArgDataTypeConst.sqlDecimal
                    Dim [decimal] As Decimal
                    If strValue = String.Empty Then
                        FormatData(strValue)
                        bRet = True
                    Else
                        [decimal] = CDec(strValue)
                        FormatData([decimal], True)
                        bRet = True
                    End If
                Case SalArgDataTypeConst.sqlDateTime
                    Dim dt As Date
                    If strValue = String.Empty Then
                        FormatData(strValue)
                        bRet = True
                    Else
                        dt = CDate(strValue)
                        FormatData(dt)
                        bRet = True
                    End If
                Case Else
                    'VB Just Dumps whatever is in the string in to the textbox
                    FormatData(strValue)
                    bRet = True
            End Select
        Catch ex As Exception
            bRet = False
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Reads the whole text (Int32.MaxValue as the length limit) and strips the stored mask, which
    ''' never carries the "^" prefix; the StripMask result becomes the return value.
    ''' </summary>
    Public Function UnmaskInput(ByRef strUnmaskedInput As String) As Boolean Implements ISalField.UnmaskInput
        'Get rid of unwanted mask characters
        GetText(strUnmaskedInput, Int32.MaxValue)
        Return (SalFormat.StripMask(strUnmaskedInput, m_strMask))
    End Function

    ''' <summary>
    ''' With intValidate 1 an invalid value also raises an alert; other values validate silently.
    ''' Valid dates and decimals are re-rendered through FormatData, so a correct entry is rewritten
    ''' into the current display format. Data types other than string, date and decimal are reported
    ''' valid.
    ''' </summary>
    Public Function ValidateField(ByVal intValidate As Long) As Boolean Implements ISalField.ValidateField 'intValidate -  0-silent 1-alert
        Dim SalDate As Elmerio.TD.Runtime.SalSystem.SalDate
        Dim SalDecimal As Elmerio.TD.Runtime.SalSystem.SalDecimal
        Dim strText As String = Me.Text
        Dim strVal As Decimal
        If DataType = SalWindows.DT_String OrElse strText = String.Empty Then 'these are always valid
            Return (True)
        ElseIf DataType = SalArgDataTypeConst.sqlDateTime Then
            SalDate = SalSystem.SalDate.Null
            Try
                ' Parsed with the Country provider; FormatException and OverflowException are the
                ' only failures turned into False here.
                SalDate.Value = Date.Parse(strText, SalFormat.GetFormatProvider(Country))
                m_bFormatting = True
                FormatData(SalDate)
                m_bFormatting = False
            Catch fe As FormatException
                If intValidate = 1 Then
                    Elmerio.TD.Runtime.Wpf.Emulation.Utils.Alert("Invalid Date/Time Format.", "")
                End If
                Return (False)
            Catch oe As OverflowException
                If intValidate = 1 Then
                    Elmerio.TD.Runtime.Wpf.Emulation.Utils.Alert("Invalid Date/Time Format.", "")
                End If
                Return (False)
            Finally
                m_bFormatting = False
            End Try
        ElseIf DataType = SalArgDataTypeConst.sqlDecimal Then
            SalDecimal = SalSystem.SalDecimal.Null
            Try
                ' An unformat failure returns False without any alert, even when intValidate is 1.
                If Not TryUnformatDecimal(strText, strVal) Then
                    Return (False)
                End If
                ' The value is written with the Country provider and parsed back with
                ' NumberStyles.Any so the SalDecimal is built from a plain, culture-consistent
                ' number.
                strText = strVal.ToString(SalFormat.GetFormatProvider(Country))
                SalDecimal.Value = Decimal.Parse(strText, Globalization.NumberStyles.Any, SalFormat.GetFormatProvider(Country))
                m_bFormatting = True
                FormatData(SalDecimal)
                m_bFormatting = False
            Catch fe As FormatException
                If intValidate = 1 Then
                    Elmerio.TD.Runtime.Wpf.Emulation.Utils.Alert("Invalid Number Value " & strText, "")
                End If
                Return (False)
            Catch oe As OverflowException
                If intValidate = 1 Then
                    Elmerio.TD.Runtime.Wpf.Emulation.Utils.Alert("Invalid Number Value " & strText, "")
                End If
                Return (False)
            Finally
                m_bFormatting = False
            End Try
        End If
        Return (True)
    End Function

    ''' <summary>
    ''' Judged on StrippedText rather than Text.
    ''' </summary>
    Public Function IsNull() As Boolean Implements ISalField.IsNull
        Return (StrippedText = String.Empty) 'Return whether the text in the text box is NULL
    End Function
    ''' <summary>
    ''' Unlike IsValidField, empty text gives False here; Text is parsed as is, not StrippedText.
    ''' </summary>
    Public Function IsValidDateTime() As Boolean Implements ISalField.IsValidDateTime
        Dim strText As String = Me.Text
        If Text = String.Empty Then
            Return (False)
        Else
            Try
                System.DateTime.Parse(strText, SalFormat.GetFormatProvider(Country))
                Return (True)
            Catch fe As FormatException
                Return (False)
            Catch oe As OverflowException
                Return (False)
            End Try
        End If
    End Function
    ''' <summary>
    ''' Counts digits from the absolute value: for "-123.45" with precision 5 and scale 2, the
    ''' string "123.45" gives totalLen 5, integer digits 3 and scale 2; since 3 &lt;= 5 - 2 and 2
    ''' &lt;= 2 the result is True. Partial entries ".", "-" and "-." count as valid, and empty text
    ''' as invalid. Decimal keeps trailing zeros, so "1.50" has scale 2. Parse or overflow failures,
    ''' including an integer part too large for Long, are traced and give False.
    ''' </summary>
    Public Function IsValidDecimal(ByVal intPrecision As Long, ByVal intScale As Long) As Boolean Implements ISalField.IsValidDecimal
        Dim intPart, ActualScale As Long
        'Test if value is a number and check length
        Dim strText As String = Me.StrippedText
        IsValidDecimal = False
        Try
            If strText <> String.Empty Then
                If strText <> "." And strText <> "-" And strText <> "-." Then
                    Dim dec As Decimal = System.Math.Abs(Decimal.Parse(strText, SalFormat.GetFormatProvider(Country)))
                    Dim totalLen As Long = dec.ToString.Length - 1 'account for . in string
                    intPart = CLng(Decimal.Truncate(dec))
                    ' A value below 1, such as 0.5, still counts one integer digit for its leading
                    ' "0".
                    Dim numPrecision As Long = intPart.ToString.Length
                    ActualScale = totalLen - numPrecision
                    If numPrecision <= (intPrecision - intScale) Then
                        If ActualScale <= intScale Then
                            IsValidDecimal = True
                        End If
                    End If
                Else
                    IsValidDecimal = True
                End If
            End If
        Catch ex As FormatException
            SalTrace.WriteLine("SalFields", "IsValidDecimal", "FormatException occurred.", System.Diagnostics.TraceLevel.Warning)
        Catch ex As OverflowException
            SalTrace.WriteLine("SalFields", "IsValidDecimal", "OverflowException occurred.", System.Diagnostics.TraceLevel.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Integer.Parse with default styles accepts a sign and surrounding spaces but no group
    ''' separators or decimal point, so "-42" passes while "1,000" and "12.0" fail; values outside
    ''' Integer range fail through OverflowException.
    ''' </summary>
    Public Function IsValidInteger() As Boolean Implements ISalField.IsValidInteger
        'Test whether the text in the text box is a valid integer
        Dim strText As String = Me.StrippedText
        If Me.StrippedText = String.Empty Then
            Return (False)
        Else
            Try
                Integer.Parse(strText, SalFormat.GetFormatProvider(Country))
                Return (True)
            Catch fe As FormatException
                Return (False)
            Catch oe As OverflowException
                Return (False)
            End Try
        End If
    End Function
    ''' <summary>
    ''' Tries Decimal.Parse with the Country provider first, then falls back to VB conversion, which
    ''' uses the current culture, so text valid in either passes. An overflow returns False without
    ''' the fallback.
    ''' </summary>
    Public Function IsValidNumber() As Boolean Implements ISalField.IsValidNumber
        'See if the value in the text box can be converted to a number
        Dim strText As String = Me.StrippedText
		Dim tstDeci As Decimal
		If StrippedText = String.Empty Then
			Return (False)
		End If
		Try
			Decimal.Parse(strText, SalFormat.GetFormatProvider(Country))
			Return (True)
        Catch fe As FormatException
            Try
                tstDeci = CType(strText, Decimal)
                Return (True)
            Catch ex As Exception
                Return (False)
            End Try
        Catch oe As OverflowException
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' The SettingValue flag is ignored by the Date, SalDate, String and Long overloads, which
    ''' forward to their one-argument forms.
    ''' </summary>
    Protected Overridable Overloads Sub FormatData(ByVal Val As Date, ByVal SettingValue As Boolean)
        FormatData(Val)
    End Sub
	''' <summary>
	''' m_intFormat picks the pattern: "d" for short date, "G" for long date and any unlisted
	''' format, "T" for time, and the stored .NET picture for FMT_Picture. FMT_Standard writes
	''' "yyyy-MM-dd HH:mm:ss" only when no mask is set; with a mask the text is left as it was.
	''' Exceptions such as a bad picture pattern are traced.
	''' </summary>
	Protected Overridable Overloads Sub FormatData(ByVal Val As Date)
		'Format a SQLDateTime for display
		Try
			Select Case m_intFormat
				Case SalFormat.Format.FMT_ShortDate
					Text = Val.ToString("d", SalFormat.GetFormatProvider(Country))
				Case SalFormat.Format.FMT_LongDate
					Text = Val.ToString("G", SalFormat.GetFormatProvider(Country))
				Case SalFormat.Format.FMT_Time
					Text = Val.ToString("T", SalFormat.GetFormatProvider(Country))
				Case SalFormat.Format.FMT_Picture
					Text = Val.ToString(m_strPicture, SalFormat.GetFormatProvider(Country))
				Case SalFormat.Format.FMT_Standard
					If m_strMask = "" Then
						Text = Val.ToString("yyyy-MM-dd HH:mm:ss", SalFormat.GetFormatProvider(Country))
					End If
				Case Else
					Text = Val.ToString("G", SalFormat.GetFormatProvider(Country))
			End Select
		Catch ex As Exception
			SalTrace.WriteLine("SalTextBox", "FormatData(Date)", ex.Message, System.Diagnostics.TraceLevel.Warning)
		End Try
	End Sub
	Protected Overridable Overloads Sub FormatData(ByVal Val As SalDate, ByVal SettingValue As Boolean)
		FormatData(Val)
	End Sub
    ''' <summary>
    ''' A null SalDate clears the text; otherwise its date goes through the Date overload.
    ''' </summary>
    Protected Overridable Overloads Sub FormatData(ByVal Val As SalDate)
        'Format a SQLDateTime for display
        If Val.IsNull Then
            Text = String.Empty
        Else
            FormatData(Val.Value)
        End If
    End Sub
    Protected Overridable Overloads Sub FormatData(ByVal Val As String, ByVal SettingValue As Boolean)
        FormatData(Val)
    End Sub
    ''' <summary>
    ''' Truncates to MaxDataLength when it is positive and below Int32.MaxValue: with a limit of 5,
    ''' "Hello world" shows "Hello". A zero or negative limit shows the whole string.
    ''' </summary>
    Protected Overridable Overloads Sub FormatData(ByVal Val As String)
        Try
            'Format a SQLString for display
            If MaxDataLength > 0 Then
                If MaxDataLength < Int32.MaxValue Then
                    Text = Microsoft.VisualBasic.Left(Val, CInt(MaxDataLength))
                Else
                    Text = Val
                End If
            Else
                Text = Val
            End If
        Catch ex As Exception
            SalTrace.WriteLine("SalTextBox", "FormatData(String)", ex.Message, System.Diagnostics.TraceLevel.Warning)
        End Try
    End Sub
	Protected Overridable Overloads Sub FormateData(ByVal Val As SalLong, ByVal SettingValue As Boolean)
		FormatData(Val)
	End Sub
    ''' <summary>
    ''' A null SalLong clears the text; otherwise its value goes through the Long overload.
    ''' </summary>
    Protected Overridable Overloads Sub FormatData(ByVal Val As SalLong)
        'Format SQLLong for display
        If Val.IsNull Then
            Text = String.Empty
        Else
            FormatData(Val.Value)
        End If
    End Sub
    Protected Overridable Overloads Sub FormatData(ByVal Val As Long, ByVal SettingValue As Boolean)
        FormatData(Val)
    End Sub
    ''' <summary>
    ''' With FMT_Picture the stored picture is used as a custom numeric pattern, so "#,##0" turns
    ''' 1234 into "1,234" under a comma-grouping provider; otherwise "G" gives "1234".
    ''' </summary>
    Protected Overridable Overloads Sub FormatData(ByVal Val As Long)
        'Format Long for display
        Try
            If m_intFormat = SalFormat.Format.FMT_Picture Then
                Text = Val.ToString(m_strPicture, SalFormat.GetFormatProvider(Country))
            Else
                Text = Val.ToString("G", SalFormat.GetFormatProvider(Country))
            End If
        Catch ex As Exception
            SalTrace.WriteLine("SalTextBox", "FormatData(Long)", ex.Message, System.Diagnostics.TraceLevel.Warning)
        End Try
    End Sub
	''' <summary>
	''' Forwards with SettingValue False, so only the two-argument form can mark the call as coming
	''' from setting the value.
	''' </summary>
	Protected Overridable Overloads Sub FormatData(ByVal Val As SalDecimal)
        FormatData(Val, False)
	End Sub
    Protected Overridable Overloads Sub FormatData(ByVal Val As SalDecimal, ByVal SettingValue As Boolean)
        If Val.IsNull Then
            Text = String.Empty
        Else
            FormatData(Val.Value, SettingValue) 'SettingValue is used for Memo fields. 
            'The call to convert the DataValue property to byte[] will call the client routine
            'if format property is set to Format_Picture. The client routine may call the setValue
            'routine of the field. Format Data may get called twice; once from client code and another
            'from the format property set routine. To avoid this situation when the DataValue
            'property is set by the client and setValue is called from here use SettingValue
            'as true
        End If
    End Sub
End Class
End Namespace
