Imports System.Globalization
Imports System.Text

''' <summary>
''' Display formats, countries and input masks of the data fields and columns.
''' </summary>
Public NotInheritable Class SalFormat
    Private Sub New()
    End Sub

    ''' <summary>
    ''' A field's format. Names that two control families spell differently share one value
    ''' (FMT_Number and FMT_Numeric, FMT_Money and FMT_Currency, FMT_Percent and FMT_Percentage,
    ''' FMT_Picture and FMT_Custom, FMT_Date and FMT_ShortDate).
    ''' </summary>
    Public Enum Format As Long
        FMT_Unformatted = 1
        FMT_Lowercase = 2
        FMT_Uppercase = 3
        FMT_Invisible = 4
        FMT_Number = 5
        FMT_Numeric = 5
        FMT_Money = 6
        FMT_Currency = 6
        FMT_Percent = 7
        FMT_Percentage = 7
        FMT_Picture = 8
        FMT_Custom = 8
        FMT_Date = 9
        FMT_ShortDate = 9
        FMT_LongDate = 10
        FMT_Time = 11
        FMT_DateTime = 12
        FMT_Standard = 13
        FMT_SQLyyyy_mm_dd = 14
        FMT_Left = 15
        FMT_Right = 16
        FMT_Center = 17
    End Enum

    ''' <summary>
    ''' The country whose conventions a field formats with; Default follows the current culture.
    ''' </summary>
    Public Enum Country
        [Default] = 0
        USA = 1
    End Enum

    ''' <summary>
    ''' When set, the text read back from a masked field keeps its mask literals.
    ''' </summary>
    Public Shared Property KeepMask As Boolean

    ''' <summary>
    ''' When set, a percentage field holds the number shown (25 for 25%) rather than its fraction.
    ''' </summary>
    Public Shared Property PercentNormal As Boolean

    Public Shared Function GetFormatProvider(ByVal countryId As Country) As CultureInfo
        If countryId = Country.USA Then Return CultureInfo.GetCultureInfo("en-US")
        Return CultureInfo.CurrentCulture
    End Function

    Public Shared Function GetCountryFromCultureCode(ByVal cultureCode As String) As Country
        If String.Equals(cultureCode, "en-US", StringComparison.OrdinalIgnoreCase) Then Return Country.USA
        Return Country.Default
    End Function

    Public Shared Function FormatNumber(ByVal value As Decimal, ByVal fmt As Format, ByVal picture As String, ByVal countryId As Country) As String
        Dim provider As CultureInfo = GetFormatProvider(countryId)
        Select Case fmt
            Case Format.FMT_Number
                Return value.ToString("N", provider)
            Case Format.FMT_Percent
                If PercentNormal Then value = value / 100D
                Return value.ToString("P", provider)
            Case Format.FMT_Money
                Return value.ToString("C", provider)
            Case Format.FMT_Picture
                Return value.ToString(picture, provider)
            Case Else
                Return value.ToString("G", provider)
        End Select
    End Function

    Public Shared Function FormatDateTime(ByVal value As Date, ByVal fmt As Format, ByVal picture As String, ByVal countryId As Country) As String
        Dim provider As CultureInfo = GetFormatProvider(countryId)
        Select Case fmt
            Case Format.FMT_Date
                Return value.ToString("d", provider)
            Case Format.FMT_LongDate
                Return FormatDateTime(value, countryId)
            Case Format.FMT_Time
                Return FormatTime(value, countryId)
            Case Format.FMT_DateTime
                Return value.ToString("G", provider)
            Case Format.FMT_Picture
                Return value.ToString(picture, provider)
            Case Else
                Return value.ToString("yyyy-MM-dd-HH.mm.ss.FFFFFF", CultureInfo.InvariantCulture)
        End Select
    End Function

    ''' <summary>
    ''' The long date of the country.
    ''' </summary>
    Public Shared Function FormatDateTime(ByVal value As Date, ByVal countryId As Country) As String
        Return value.ToString("D", GetFormatProvider(countryId))
    End Function

    Public Shared Function FormatTime(ByVal value As Date, ByVal countryId As Country) As String
        Return value.ToString("T", GetFormatProvider(countryId))
    End Function

    ''' <summary>
    ''' Reads a format name as ExtendedFormat writes it (the enum name without "FMT_"). Any other
    ''' text is a picture: the format becomes FMT_Picture and the text the picture.
    ''' </summary>
    Public Shared Sub ToFomratEnum(ByVal value As String, ByRef fmt As Format, ByRef picture As String)
        If [Enum].TryParse("FMT_" & value, True, fmt) AndAlso [Enum].IsDefined(GetType(Format), fmt) Then
            picture = Nothing
        Else
            fmt = Format.FMT_Picture
            picture = value
        End If
    End Sub

    ''' <summary>
    ''' A SAL date picture in .NET terms: AMPM becomes tt, and without it the hours count to 24.
    ''' </summary>
    Public Shared Function ToNetDateTimeFormat(ByVal tdPicture As String) As String
        If String.IsNullOrEmpty(tdPicture) Then Return tdPicture
        If tdPicture.Contains("AMPM") Then Return tdPicture.Replace("AMPM", "tt")
        Return tdPicture.Replace("hh", "HH")
    End Function

    ''' <summary>
    ''' The reverse of ToNetDateTimeFormat.
    ''' </summary>
    Public Shared Function ToTDDateTimeFormat(ByVal netPicture As String) As String
        If String.IsNullOrEmpty(netPicture) Then Return netPicture
        If netPicture.Contains("tt") Then Return netPicture.Replace("tt", "AMPM")
        Return netPicture.Replace("HH", "hh")
    End Function

    ''' <summary>
    ''' Removes literal mask characters from the text, position by position. Where the mask has
    ''' a placeholder (X ! a A 9 n N) the text character is kept; elsewhere it is kept only if
    ''' it differs from the mask literal. Example: mask "99:99" and text "12:34" give "1234".
    ''' The mask is indexed by text position, so the text must not be longer than the mask.
    ''' Nothing for either argument throws; an empty mask returns False and leaves the text
    ''' untouched; otherwise the result is True.
    ''' </summary>
    Public Shared Function StripMask(ByRef MaskedText As String, ByVal Mask As String) As Boolean
        'If the mask or maskedtext are nothing throw exception. Should never happen though.

        If Mask Is Nothing OrElse MaskedText Is Nothing Then
            Throw New NullReferenceException("Mask and Masked Text must have a value")
        End If

        If Mask = String.Empty Then
            Return False
        End If

        Dim result As Boolean = False
        Dim intMaxLength As Integer = Len(MaskedText)
        Dim sb As New StringBuilder(intMaxLength)
        Dim chMask, chMTC As Char
        For i As Integer = 0 To intMaxLength - 1
            result = False  'set this now because if we go thru the loop we will have an error.
            chMask = Mask(i)
            chMTC = MaskedText(i)

            Select Case chMask

                Case "X"c, "!"c, "a"c, "A"c, "9"c, "n"c, "N"c

                    sb.Append(chMTC)

                Case Else

                    If chMask <> chMTC Then
                        sb.Append(chMTC)
                        'result will be false but we are 'supposed' to keep going...
                    End If

            End Select

        Next

        MaskedText = sb.ToString()
        Return True

    End Function
    ''' <summary>
    ''' Rebuilds masked text by walking the mask. Placeholder positions consume text characters
    ''' and skip any that do not fit the placeholder. Literal positions always emit the mask
    ''' character and consume a text character only when it is that same literal. Example: mask
    ''' "99:99" gives "12:34" for text "1234" and also for "12:34". Output stops as soon as the
    ''' text runs out, so it can be shorter than the mask. An empty or Nothing mask returns
    ''' False and leaves the text as it was.
    ''' </summary>
    Public Shared Function ApplyMask(ByRef MaskedText As String, ByVal Mask As String) As Boolean
        'Tries to apply the mask to the MaskedText If the MaskedText is  selected text, 
        'then it will try to replace the selected text with the new text.
        'i.e. let's say you are entering a time. The mask is __:__ but when you enter it, 
        'it is entered as  '::   '.  For the visual representation of the text it doesn't matter, 
        'but when it is saved, (i.e. the FieldToStr function) 
        'the mask is stripped and the last value of the string is used and it is invalid.

        Dim strOriginalText As String = MaskedText
        Dim intMTL As Integer = Len(strOriginalText)
        Dim intTextPos As Integer = 0
        Dim intMaskLen As Integer
        If Mask <> "" Then
            intMaskLen = Len(Mask)
        Else
            'we can not mask unmaskable!
            Return False
        End If

        Dim sb As New StringBuilder(intMaskLen)
        Dim chMC, chV As Char

        For intMaskPos As Integer = 0 To intMaskLen - 1
            ' The text index is capped at the mask length as well as the text length, so extra
            ' input is dropped: mask "99:99" with "123456" still yields "12:34".
            If intTextPos >= intMaskLen Then
                Exit For
            End If

            If intTextPos >= intMTL Then Exit For

            chMC = Mask(intMaskPos)

            Select Case chMC

                Case "X"c, "!"c, "a"c, "A"c, "9"c, "n"c, "N"c

                    'while we haven't found it keep looking
                    'loop thru the unmasked text until we find a match or end of untexted text.
                    While intTextPos < intMaskLen AndAlso intTextPos < intMTL

                        chV = strOriginalText.Chars(intTextPos)

                        ' chV is passed by reference, so the "!", "A" and "N" placeholders
                        ' append the upper-cased character.
                        If IsValidCharForMask(chV, chMC) Then
                            sb.Append(chV) 'only movin' on...
                            intTextPos += 1
                            Exit While
                        End If

                        intTextPos += 1

                    End While

                Case Else

                    sb.Append(chMC)
                    ' Reached only while intTextPos is below the text length, which is checked
                    ' above, so this index is in range.
                    If chMC = strOriginalText.Chars(intTextPos) Then
                        'only increment the textpos if we match.
                        intTextPos += 1
                    End If

            End Select

        Next

        MaskedText = sb.ToString()
        Return True

    End Function
    ''' <summary>
    ''' Maps each placeholder to the characters it accepts: X any, ! any (upper-cased), a
    ''' letter, A letter (upper-cased), 9 digit, n letter or digit, N letter or digit
    ''' (upper-cased). Any other mask character rejects. TextChar is ByRef so the upper-casing
    ''' reaches the caller.
    ''' </summary>
    Private Shared Function IsValidCharForMask(ByRef TextChar As Char, ByVal MaskChar As Char) As Boolean
        'Return true if it is valid.  Alphabetics can be modified to uppercase if needed.
        Select Case MaskChar
            Case "X"c
                Return True
            Case "!"c ' 'Optional, convert the letter to uppercase 
                TextChar = System.Char.ToUpper(TextChar)
                Return True
            Case "a"c
                Return System.Char.IsLetter(TextChar)
            Case "A"c

                If System.Char.IsLetter(TextChar) Then
                    TextChar = System.Char.ToUpper(TextChar)
                    Return True
                Else
                    Return False
                End If
            Case "9"c
                Return System.Char.IsDigit(TextChar)

            Case "n"c
                Return System.Char.IsLetterOrDigit(TextChar)

            Case "N"c
                If System.Char.IsLetterOrDigit(TextChar) Then
                    TextChar = System.Char.ToUpper(TextChar)
                    Return True
                Else
                    Return False
                End If

            Case Else
                Return False
        End Select
    End Function
End Class
