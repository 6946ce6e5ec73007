' Makes a WPF-emulated combo box act as a Sal list and field. List items are VisComboRecord
' entries that carry display text and an integer value, and editing either one rebuilds the record
' at the same index. Mask and picture strings are converted on the way in and back again on the
' way out: the mask between a "^"-prefixed form and a stored bare mask, the picture between
' Transact symbols and .NET format symbols. The validation methods read the current text and try
' to parse it, and only report the result. SalFontNameComboBox fills itself with sorted font
' family names when loaded, and SalList holds the list return codes.
Imports System.ComponentModel
Imports System.Text
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Interop

Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation

Namespace Windows

    Partial Public Class SalComboBox
        Inherits ComboBox

        Implements ISalList, ISalField, IMessageable, Salsystem.IVarLookupFieldString, Runtime.Windows.ISalDragDrop
#Region " Delegates / Events "

        ''' <summary>
        ''' Every message-driven event of the control uses one of these delegates, and each takes
        ''' only a WindowsMsgEventArgs, so handlers get their message data from that argument alone.
        ''' </summary>
        Public Delegate Sub ActivateFormEventHandler(ByVal Windowsmsgargs As WindowsMsgEventArgs)
        Public Delegate Sub AnyEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub ClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub CloseFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub ColumnSelectClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub ContextMenuClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub CreateCompleteEventHandler(ByVal WindowsMsgargs As WindowsMsgEventArgs)
        Public Delegate Sub CreateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub DestroyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub DoubleClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub DragCanAutoStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub DragDroppedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub DragEndEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub DragEnterEventHandler(ByVal WindowMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub DragExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub DragMoveEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub DragNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub DragStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub DropFilesEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub DroppingDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub FetchRowDoneEventHandler(ByVal WindowsMsgargs As WindowsMsgEventArgs)
        Public Delegate Sub FieldEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub HelpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub KillFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub ReportFetchInitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub ReportFetchNextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub ReportFinishEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub ReportNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub ReportStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub RowSetContextEventHandler(ByVal WindowsMsgargs As WindowsMsgEventArgs)
        Public Delegate Sub SetFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub TimerEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub UserEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub ValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub WMCharEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub WMKeyDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub WMKeyUpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub WMLButtonDblClkEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub WMLButtonDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub WMLButtonUpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub WMMouseMoveEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub WMRButtonDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
#End Region

#Region " Fields "

        ''' <summary>
        ''' Holds whatever is written through Format; the Format getter in this file returns a fixed
        ''' value and does not read it.
        ''' </summary>
        Protected m_intFormat As Long
        Protected m_strPicture As String  'Used to determine the original picture used to populate the combobox.  To be used to convert from a string to field value 
        ''' <summary>
        ''' Shared, so one flag is seen by every combo box instance and is reached through the
        ''' KeepMask property.
        ''' </summary>
        Private Shared m_KeepMask As Boolean
#End Region

#Region " New Methods "

        ''' <summary>
        ''' Returns 0 for an index outside 0..Count-1 and 1 after both image indexes are stored on
        ''' the record. The DirectCast throws if the item at that index is not a VisComboRecord.
        ''' </summary>
        Public Function VisListSetPicture(ByVal index As Long, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer) As Long Implements ISalList.VisListSetPicture
            If (index < 0 OrElse index >= Me.Items.Count) Then Return 0
            Dim rec As VisComboRecord = DirectCast(Me.Items(CInt(index)), VisComboRecord)
            rec.ImageIndex = hPicNormal
            rec.SelectedImageIndex = hPicSelect
            Return 1
        End Function
        ''' <summary>
        ''' Colored items are not handled here; the list is left untouched and -1 is returned.
        ''' </summary>
        Public Function VisListInsertColor(ByVal nIdx As Long, ByVal newText As String, ByVal newColor As Long) As Long Implements ISalList.VisListInsertColor
            Return -1
        End Function
        ''' <summary>
        ''' Like VisListInsertColor, this always returns -1 without adding anything.
        ''' </summary>
        Public Function VisListAddColor(ByVal newText As String, ByVal newColor As Long) As Long Implements ISalList.VisListAddColor
            Return -1
        End Function
        ''' <summary>
        ''' Does not scroll; it returns 0 for any index.
        ''' </summary>
        Public Function VisListScroll(ByVal nIdx As Long) As Long Implements ISalList.VisListScroll
            Return 0
        End Function
        ''' <summary>
        ''' Replaces only the text of the item at nIdx and keeps its integer value. It returns 0 on
        ''' success and -1 for a bad index or an exception. VisListSetValue returns 1 on success, so
        ''' callers must not treat both results alike.
        ''' </summary>
        Public Function VisListSetText(ByVal nIdx As Long, ByVal newText As String) As Long Implements ISalList.VisListSetText
            If nIdx < 0 OrElse nIdx >= Me.Items.Count Then
                Return -1
            End If

            Try
                Dim nValue As Long
                nValue = CType(Items.Item(CInt(nIdx)), VisComboRecord).IntValue
                ' The record is rebuilt rather than edited, so its IntValue is read before
                ' removal. Inserting at the same nIdx puts the new record back at that position,
                ' e.g. item 2 of 5 stays item 2.
                Items.RemoveAt(CInt(nIdx))
                Items.Insert(CInt(nIdx), New VisComboRecord(Me, newText, CInt(nValue)))
                Return 0
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalComboBox", "VisListScroll", "Exception occured: " + ex.Message, TraceLevel.Error)
                Return -1
            End Try
        End Function
        ''' <summary>
        ''' Mirror of VisListSetText: the text is kept, a new record is built with newValue at the
        ''' same index, and 1 is returned on success or -1 for a bad index or exception.
        ''' </summary>
        Public Function VisListSetValue(ByVal nIdx As Long, ByVal newValue As Long) As Long Implements ISalList.VisListSetValue
            If nIdx < 0 OrElse nIdx >= Me.Items.Count Then
                Return -1
            End If

            Try
                Dim strText As String
                strText = CType(Items.Item(CInt(nIdx)), VisComboRecord).Text
                Items.RemoveAt(CInt(nIdx))
                Items.Insert(CInt(nIdx), New VisComboRecord(Me, strText, CInt(newValue)))
                Return 1
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalListBox", "VisListSetValue", "Exception occured: " + ex.Message, TraceLevel.Error)
                Return -1
            End Try
        End Function
        ''' <summary>
        ''' Reports whether the drop-down part is currently open.
        ''' </summary>
        Public Function VisListGetDropDownState() As Boolean Implements ISalList.VisListGetDropDownState
            Return Me.DroppedDown
        End Function

#End Region

#Region " New Properties "

        ''' <summary>
        ''' A leading "^" sets KeepMaskLocal and is stripped before storing, and the getter puts it
        ''' back. For example, setting "^99/99" stores "99/99" with KeepMaskLocal True and MaxLength
        ''' 5, and reading returns "^99/99". Nothing or empty clears the mask and the flag.
        ''' </summary>
        Public Property InputMask() As String Implements ISalField.InputMask

            Get
                If KeepMaskLocal Then
                    Return "^" + m_strMask
                End If

                Return m_strMask

            End Get
            Set(ByVal Value As String)
                If Value Is Nothing OrElse Value = String.Empty Then
                    KeepMaskLocal = False
                    m_strMask = String.Empty
                Else
                    If Value.Chars(0) = "^"c Then
                        KeepMaskLocal = True
                        m_strMask = Value.Substring(1)
                    Else
                        KeepMaskLocal = False
                        m_strMask = Value
                    End If
                End If

                ' Typed input can be no longer than the mask, so "99/99" allows 5 characters. An
                ' empty mask sets MaxLength to 0, which MaxDataLength reports as -1.
                Me.MaxLength = m_strMask.Length 'Note that the mask is the input length including separators.

            End Set
        End Property
        ''' <summary>
        ''' The stored picture uses .NET symbols and the getter converts them back. Setting "hhhh:mm
        ''' AMPM" stores "HHHH:mm tt", and reading gives "hhhh:mm AMPM" again. Setting an empty
        ''' value leaves the previous picture in place.
        ''' </summary>
        Public Property Picture() As String Implements ISalField.Picture

            Get
                ' VB string comparison treats Nothing as equal to empty, so an unset picture also
                ' takes the empty branch.
                If m_strPicture <> String.Empty Then
                    Dim strPicture As String = m_strPicture.Replace("HHHH", "hhhh")
                    strPicture = strPicture.Replace("ffffff", "mmmmmm")
                    Return strPicture.Replace("tt", "AMPM")
                Else
                    Return String.Empty
                End If

            End Get
            Set(ByVal Value As String)  'Value is the Transact type format symbols.  
                'Store the value in m_strPicture with its .NET equivalent format to make display compatibility easier.
                If Value <> String.Empty Then
                    m_strPicture = Value.Replace("hhhh", "HHHH")
                    m_strPicture = m_strPicture.Replace("mmmmmm", "ffffff")
                    m_strPicture = m_strPicture.Replace("AMPM", "tt")
                Else
                End If

            End Set
        End Property
        ''' <summary>
        ''' The getter returns FMT_Unformatted whatever was last set, while the setter keeps the
        ''' value in m_intFormat.
        ''' </summary>
        Public Property Format() As SalFormat.Format Implements ISalField.Format

            Get
                Return SalFormat.Format.FMT_Unformatted
            End Get
            Set(ByVal Value As SalFormat.Format)
                m_intFormat = CType(Value, Long)
            End Set
        End Property
        ''' <summary>
        ''' The base uses 0 for "no limit" and this property uses -1, so the getter maps 0 to -1 and
        ''' the setter maps -1 to 0. A value too large for CInt is traced as a warning and leaves
        ''' MaxLength unchanged.
        ''' </summary>
        Public Property MaxDataLength() As Long Implements ISalField.MaxDataLength

            Get
                If MyBase.MaxLength = 0 Then
                    Return -1
                Else
                    Return MyBase.MaxLength
                End If
            End Get
            Set(ByVal Value As Long)
                Try
                    If Value = -1 Then
                        MyBase.MaxLength = 0
                    Else
                        MyBase.MaxLength = CInt(Value)
                    End If

                Catch ex As Exception
                    Runtime.SalSystem.SalTrace.WriteLine("SalComboBox", "MaxDataLength, Set", ex.Message, TraceLevel.Warning)
                End Try
            End Set
        End Property
        ''' <summary>
        ''' Chooses DT_LongString only when StringType is LongStringType and DT_String for any other
        ''' value.
        ''' </summary>
        Public Overridable ReadOnly Property DataType() As Long Implements ISalField.DataType

            Get
                Return If(StringType = StringType.LongStringType, SalWindows.DT_LongString, SalWindows.DT_String)
            End Get
        End Property

#End Region

#Region " New Interface Methods - Public "
        ''' <summary>
        ''' Takes an inclusive character range and converts it to a start and length: start 2,
        ''' endPos 4 gives Select(2, 3). An endPos of -1 means the last character, so with "abcdef"
        ''' endPos becomes 5. It returns True in every case that does not throw.
        ''' </summary>
        Public Function SetSelect(ByVal start As Long, ByVal endPos As Long) As Boolean Implements ISalField.SetSelect

            Dim txtbox As System.Windows.Controls.TextBox = MyBase.FindTextBox()
            If endPos = -1 Then
                endPos = txtbox.Text.Length - 1
            End If

            txtbox.Select(CInt(start), CInt(endPos - start + 1))

            Return True
        End Function
        ''' <summary>
        ''' Writes MaxLength directly without the -1 mapping used by MaxDataLength. A length that
        ''' cannot be converted to Integer is traced and returns False.
        ''' </summary>
        Public Function SetMaxDataLength(ByVal lngLength As Long) As Boolean Implements ISalField.SetMaxDataLength
            Try
                MyBase.MaxLength = CInt(lngLength)
                Return True
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalComboBox", "SetMaxDataLength", "Exception occured: " + ex.Message, TraceLevel.Error)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Traces a warning and always returns False; the same pattern is used by FieldToStr,
        ''' StrToField and ValidateField below.
        ''' </summary>
        Public Function IsValidField() As Boolean Implements ISalField.IsValidField
            SalTrace.WriteLine("SalComboBox", "IsValidField", "Function is not yet implemented", TraceLevel.Warning)
            Return False
        End Function
        ''' <summary>
        ''' strValue is never assigned, so the caller's variable keeps its value.
        ''' </summary>
        Public Function FieldToStr(ByRef strValue As String, ByVal blnFormat As Boolean) As Boolean Implements ISalField.FieldToStr
            SalTrace.WriteLine("SalComboBox", "FieldToStr", "Function is not implemented for Combo Box", TraceLevel.Warning)
            Return False
        End Function
        Public Function StrToField(ByVal strValue As String, ByVal blnFormat As Boolean) As Boolean Implements ISalField.StrToField
            SalTrace.WriteLine("SalComboBox", "StrToField", "Function is not implemented for Combo Box", TraceLevel.Warning)
            Return False
        End Function
        ''' <summary>
        ''' Strips using the stored mask, which never includes the "^" prefix that InputMask may
        ''' show.
        ''' </summary>
        Public Function UnmaskInput(ByRef strInput As String) As Boolean Implements ISalField.UnmaskInput
            Return SalFormat.StripMask(strInput, Me.m_strMask)
        End Function
        Public Function ValidateField(ByVal intValidate As Long) As Boolean Implements ISalField.ValidateField
            SalTrace.WriteLine("SalComboBox", "ValidateField", "Function is not implemented for Combo Box", TraceLevel.Warning)
            Return False
        End Function

#End Region

#Region " New Interface Methods - Internal "
        ''' <summary>
        ''' Only the Text property is checked, so whitespace-only text counts as not null.
        ''' </summary>
        Public Function IsNull() As Boolean Implements ISalField.IsNull

            Try
                If Me.Text = String.Empty Then
                    Return True
                End If

                Return False
            Catch ex As Exception
                SalTrace.WriteLine("SalComboBox", "IsNull", "Exception occured: " + ex.Message, TraceLevel.Error)
            End Try

        End Function
        ''' <summary>
        ''' Empty text is rejected before parsing. Otherwise the text must parse as a date under the
        ''' format provider for the control's Country, and a parse failure is traced at Info level
        ''' and gives False.
        ''' </summary>
        Public Function IsValidDateTime() As Boolean Implements ISalField.IsValidDateTime

            ' Validate the value
            Dim strValue As String = MyBase.Text

            If strValue = String.Empty Then
                Return False
            End If

            Try
                System.DateTime.Parse(strValue, SalFormat.GetFormatProvider(Me.Country))
                Return True
            Catch ex As Exception
                SalTrace.WriteLine("SalComboBox", "IsValidDateTime", "Exception occurred: " + ex.Message, TraceLevel.Info)
                Return False
            End Try

        End Function
        ''' <summary>
        ''' Lone ".", "-" and "-." are accepted as partial input. Any other numeric text is parsed,
        ''' written back in invariant form and split at ".". The integer part may have at most
        ''' precision minus scale characters and the fraction at most scale. With precision 5 and
        ''' scale 2, "123.45" passes and "1234.5" fails; a leading minus counts toward the
        ''' integer-part length.
        ''' </summary>
        Public Function IsValidDecimal(ByVal intPrecision As Long, ByVal intScale As Long) As Boolean Implements ISalField.IsValidDecimal

            Dim blnIsValidNum As Boolean = False

            Try
                Dim strInput As String
                strInput = MyBase.Text
                If strInput = "." Or strInput = "-" Or strInput = "-." Then
                    blnIsValidNum = True
                Else
                    If IsNumeric(strInput) Then
                        Dim decTemp As Decimal
                        decTemp = Decimal.Parse(strInput, SalFormat.GetFormatProvider(SalFormat.Country.USA))  'Use USA to handle any decimal point, but no other separators.
                        strInput = decTemp.ToString(System.Globalization.CultureInfo.InvariantCulture)
                        ' Invariant formatting guarantees "." as the only separator, so the split
                        ' yields one part for whole numbers and two when there is a fraction.
                        Dim strParts() As String = strInput.Split(CType(".", Char()))
                        If strParts.Length = 2 Then
                            If strParts(0).Length <= intPrecision - intScale AndAlso strParts(1).Length <= intScale Then
                                blnIsValidNum = True
                            End If
                        ElseIf strParts.Length = 1 Then
                            If strParts(0).Length <= intPrecision - intScale Then
                                blnIsValidNum = True
                            End If
                        End If
                    End If
                End If

            Catch ex As FormatException
                SalTrace.WriteLine("SalComboBox", "IsValidDecimal", "Exception occurred: " + ex.Message, TraceLevel.Info)
            Catch ex As OverflowException
                SalTrace.WriteLine("SalComboBox", "IsValidDecimal", "Exception occurred: " + ex.Message, TraceLevel.Info)
            Catch ex As Exception
                SalTrace.WriteLine("SalComboBox", "IsValidDecimal", "Exception occurred: " + ex.Message, TraceLevel.[Error])
            End Try

            Return blnIsValidNum

        End Function
        ''' <summary>
        ''' Works on StrippedText rather than Text, so mask separators do not reach Integer.Parse,
        ''' which uses the Country format provider. A value outside the Integer range returns False
        ''' through the OverflowException branch.
        ''' </summary>
        Public Function IsValidInteger() As Boolean Implements ISalField.IsValidInteger

            ' Validate the value
            Dim strValue As String = Me.StrippedText

            If (Me.StrippedText = [String].Empty) Then
                Return False
            End If

            Try
                Dim intTest As Integer = Integer.Parse(strValue, SalFormat.GetFormatProvider(Me.Country))
                Return True
            Catch ex As FormatException
                Return False
            Catch ex As OverflowException

                Return False
            End Try

        End Function
        ''' <summary>
        ''' Uses the raw Text, separators included, with VB's IsNumeric.
        ''' </summary>
        Public Function IsValidNumber() As Boolean Implements ISalField.IsValidNumber
            Return IsNumeric(Me.Text)
        End Function

        ' provides the input Mask based on .Net's masking
        Protected Property InputMaskDotNet() As String
            Get
                Return Me.m_strMask
            End Get
            Set(ByVal Value As String)
                ' Nothing becomes empty so the Length read below cannot fail. Unlike InputMask, a
                ' leading "^" is kept as part of the mask and KeepMaskLocal is not touched.
                If Value Is Nothing Then
                    Me.m_strMask = String.Empty
                Else
                    Me.m_strMask = Value
                End If

                Me.MaxLength = m_strMask.Length 'Note that the mask is the input length including separators.
            End Set
        End Property

        ' provides the picture based Transact formated dates. example: DDDD,DD.MMMM,MM.YYYY,YY.BY,BY
        Protected Property PictureDotNet() As String
            Get
                ' Reads and writes m_strPicture with no symbol conversion, so it sees the .NET
                ' form that the Picture getter converts back.
                Return Me.m_strPicture
            End Get
            Set(ByVal Value As String)

                'Value is the Transact type format symbols.  
                m_strPicture = Value

            End Set
        End Property
        ''' <summary>
        ''' Friend access to the shared flag, so a change here affects all SalComboBox instances in
        ''' the process.
        ''' </summary>
        Friend Shared Property KeepMask() As Boolean
            Get
                Return m_KeepMask
            End Get
            Set(ByVal value As Boolean)
                m_KeepMask = value
            End Set
        End Property
#End Region

#Region " Public Properties "

        ''' <summary>
        ''' Visible serialization makes the designer write this value into generated code.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property StatusText() As String
            Get
                Return Me.m_strStatusText
            End Get
            Set(ByVal Value As String)
                Me.m_strStatusText = Value
            End Set
        End Property
        ''' <summary>
        ''' Content serialization makes the designer save the items of the collection; the property
        ''' has no setter, so the instance itself is never replaced.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property SalProperties() As SalPropertyCollection
            Get
                Return Me.m_SalProperties
            End Get
        End Property

        ''' <summary>
        ''' Keeps the local flag and the base Sorted property equal by setting both on every write.
        ''' </summary>
        Public Property SalSorted() As Boolean
            Get
                Return Me.m_bSorted

            End Get

            Set(ByVal Value As Boolean)
                Me.m_bSorted = Value
                MyBase.Sorted = Value

            End Set
        End Property

        ''' <summary>
        ''' Hidden from the designer's property grid.
        ''' </summary>
        <BrowsableAttribute(False)> _
        Public Property Label() As Label
            Get
                Return Me.m_lblMyLabel
            End Get
            Set(ByVal Value As Label)
                Me.m_lblMyLabel = Value
            End Set
        End Property


        ''' <summary>
        ''' Label name for VisConv functions
        ''' Needed in case label is not bound to a control yet.
        ''' Otherwise, l_label.name would provide this data
        ''' </summary>
        ''' <value>String to existing Label control</value>
        ''' <returns>String to existing Label control</returns>
        ''' <remarks></remarks>
        Public Property LabelName() As String
            Get
                Return Me.m_labelName
            End Get
            Set(ByVal Value As String)
                Me.m_labelName = Value
            End Set
        End Property

#End Region

#Region ""

        ''' <summary>
        ''' Every item added through this override is wrapped in a VisComboRecord with value 0,
        ''' which is what the casts in the Vis methods above rely on.
        ''' </summary>
        Protected Overrides Sub AddItem(ByVal val As Object)
            MyBase.AddItem(New VisComboRecord(Me, CStr(val), 0))
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Combo box that lists the installed font family names and reports the chosen one.
    ''' </summary>
    Public Class SalFontNameComboBox
        Inherits SalComboBox

#Region " Functions / Events "
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Loaded can fire more than once, and Populate clears the list first, so the items are
        ''' rebuilt each time without duplicates.
        ''' </summary>
        Private Sub OnLoaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
            ' Populate the list
            Me.Populate(0)
        End Sub


        ''' <summary>
        ''' Copies the GDI+ font family names into an array, sorts it with the default string
        ''' comparer and adds one record per name, each with value 0. The flags argument is not used
        ''' and 0 is always returned.
        ''' </summary>
        Public Function Populate(ByVal flags As Long) As Long
            Me.Items.Clear()
            Dim nCount As Integer = System.Drawing.FontFamily.Families.Count()
            Dim afFonts(nCount - 1) As String
            For i As Integer = 0 To nCount - 1
                afFonts(i) = System.Drawing.FontFamily.Families(i).Name
            Next
            Array.Sort(afFonts)

            For Each FontName As String In afFonts
                Dim ctrlListItem As New VisComboRecord(Me, FontName, 0)
                Me.Items.Add(ctrlListItem)
            Next
            Return 0
        End Function
        ''' <summary>
        ''' With a selection, this returns the selected record's text as the font name, sets
        ''' fontType to 4 and returns True. With no selection (index -1), it returns False and
        ''' leaves both outputs unchanged.
        ''' </summary>
        Public Function GetSelectedFont(ByRef fontName As String, ByRef fontType As Long) As Boolean

            Dim index As Integer = Me.SelectedIndex
            If index >= 0 Then
                Dim oItem As VisComboRecord = DirectCast(Me.Items(index), VisComboRecord)
                fontName = oItem.Text
                fontType = 4
                Return True
            End If

            Return False
        End Function
#End Region

    End Class

    ''' <summary>
    ''' Holds constants shared by the list controls.
    ''' </summary>
    Public Class SalList

        Friend Const INITIAL_INDEX_VALUE As Integer = -999

#Region " List Return codes "
        ''' <summary>
        ''' Negative codes mark failure and LB_Ok marks success.
        ''' </summary>
        Public Const LB_Err As Integer = (-1) '  Function failed 
        Public Const LB_ErrSpace As Integer = (-2) '  list space exausted 
        Public Const LB_Ok As Integer = 0 '  Function succeeded 
#End Region

    End Class
End Namespace
