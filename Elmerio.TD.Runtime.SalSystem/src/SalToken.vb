' Reads one token of SAL text at a time. Tokenize looks at the character at the start position and
' handles operators and "!" comments itself. It passes any other start to TokenizeNonOperator,
' which chooses identifier, number or date, or string-literal scanning. Each scanner reports its
' length through the ByRef lAdvanceBy and its text through strTokenText, and Tokenize copies the
' type, data type and text into the instance only on success. EatDigits and EatHex are the
' counting helpers under the number scanners. Option Compare Text makes the string comparisons
' here case-insensitive, so keywords such as "and" and a "0x" prefix match in any case.
Option Compare Text

Public Class SalToken

    '--- constants
    Const UNICODE_UPPER_A As Char = "A"c
    Const UNICODE_LOWER_A As Char = "a"c
    Const UNICODE_UPPER_F As Char = "F"c
    Const UNICODE_LOWER_F As Char = "f"c
    Const UNICODE_DOT As Char = "."c
    ''' <summary>
    ''' STR_QUOTE and STR_SINGLEQUOTE are used by ToString_Renamed to wrap string literals and to
    ''' prefix comments; STR_DOT locates the point where TokenizeNumber inserts a "0".
    ''' </summary>
    Const STR_QUOTE As String = """" ' quotation mark, is a string, not char
    Const STR_SINGLEQUOTE As String = "'" ' single quote, is a  string, not char
    Const STR_DOT As String = "." ' dot, is a string, not char

    '--- instance variables
    Private meTokenType As TokenType
    Private mstrText As String
    Private meDataType As TokenDataType
    ''' <summary>
    ''' True when the last string literal scanned by this instance opened with a single quote; only
    ''' string-literal scanning changes it, so a fresh instance keeps False until it reads such a
    ''' literal.
    ''' </summary>
    Private bSingleQuote As Boolean

    '--- public properties
    Public Property TokenType() As TokenType
        Get
            Return meTokenType
        End Get
        Set(ByVal eTokenType As TokenType)
            meTokenType = eTokenType
        End Set
    End Property
    Public Property Text() As String
        Get
            Return mstrText
        End Get
        Set(ByVal strText As String)
            mstrText = strText
        End Set
    End Property
    Public Property DataType() As TokenDataType
        Get
            Return meDataType
        End Get
        Set(ByVal eDataType As TokenDataType)
            meDataType = eDataType
        End Set
    End Property
    Public ReadOnly Property SingleQuote() As Boolean
        Get
            Return bSingleQuote
        End Get
    End Property

    '--- methods for tokenizing
    Public Function Tokenize(ByRef strInput As String, ByVal lStartPos As Integer, ByRef lEndPos As Integer) As Boolean
        ' Non-SQL form, so "<>" is read as two separate tokens.
        Return Tokenize(strInput, lStartPos, lEndPos, False)
    End Function
    ''' <summary>
    ''' Reads the single token starting at lStartPos and, on success, stores its type, data type and
    ''' text and sets lEndPos to the index just past it. If lStartPos is already past the end,
    ''' nothing is stored, lEndPos is left unchanged and True is returned. A False result means the
    ''' start character fits no token rule, and the instance keeps its previous values.
    ''' </summary>
    Public Function Tokenize(ByRef strInput As String, ByVal lStartPos As Integer, ByRef lEndPos As Integer, ByVal isSql As Boolean) As Boolean
        Dim bOK As Boolean
        Dim eDataType As TokenDataType
        Dim eTokenType As TokenType
        Dim cNext As Char
        Dim lAdvanceBy As Integer
        Dim lEndOfStr As Integer
        Dim lCurrentPos As Integer
        Dim strTokenText As String

        lEndOfStr = strInput.Length - 1
        lCurrentPos = lStartPos
        bOK = True
        If lEndOfStr >= lStartPos Then
            ' The default result is a one-character operator; the cases below only widen it to two
            ' characters or hand off to a scanner.
            eTokenType = TokenType.TokenOperator
            eDataType = TokenDataType.TokenDataNone
            strTokenText = strInput.Substring(lCurrentPos, 1)
            lAdvanceBy = 1
            Select Case strTokenText
                Case "(", ")"  ' the easy delimiters
                Case "[", "]"  ' the Windows class/subscript delimiters
                Case "+", "-", ",", "/", "&", "#", ";"  'other single char delimiters
                ' Two-character operators are recognised by peeking one character ahead, and each
                ' peek is guarded so that a lone operator at the end of the input stays one
                ' character.
                Case "*"
                    If lCurrentPos + 1 <= lEndOfStr Then
                        If strInput(lCurrentPos + 1) = "="c Then
                            strTokenText = "*="
                            lAdvanceBy = 2
                        End If
                    End If
                Case "="
                    If lCurrentPos + 1 <= lEndOfStr Then
                        If strInput(lCurrentPos + 1) = "*"c Then
                            strTokenText = "=*"
                            lAdvanceBy = 2
                        End If
                    End If
                Case "|"
                    If lCurrentPos + 1 <= lEndOfStr Then
                        If strInput(lCurrentPos + 1) = "|"c Then
                            strTokenText = "||"
                            lAdvanceBy = 2
                        End If
                    End If
                ' "<=" and ">=" always pair up, while "<>" pairs only when isSql is True;
                ' otherwise "a<>b" yields "<" and ">" as separate tokens.
                Case "<", ">"
                    If lCurrentPos + 1 <= lEndOfStr Then
                        If strInput(lCurrentPos + 1) = "="c Then
                            strTokenText = strInput.Substring(lCurrentPos, 2)
                            lAdvanceBy = 2
                        ElseIf strInput(lCurrentPos + 1) = ">"c And strTokenText = "<" And isSql Then
                            strTokenText = strInput.Substring(lCurrentPos, 2)
                            lAdvanceBy = 2
                        End If
                    End If
                ' When the dot is the last character cNext stays Chr(0), so it becomes a plain
                ' "." token. A dot before a digit starts a number, so ".5" is a decimal literal.
                Case "."
                    If lCurrentPos + 1 <= lEndOfStr Then
                        cNext = strInput.Chars(lCurrentPos + 1)
                    End If
                    If Char.IsDigit(cNext) Then
                        ' TokenizeNumber is started on the dot itself: it finds zero integer
                        ' digits, then the dot and the fraction, so ".25E2" gives a Float token of
                        ' five characters.
                        bOK = TokenizeNumber(strInput, eDataType,
                            lCurrentPos, lAdvanceBy, strTokenText)
                        eTokenType = TokenType.TokenLiteral
                    Else
                        ' Two dots in a row are kept together as one ".." operator token.
                        If cNext = "."c Then
                            strTokenText = ".."
                            lAdvanceBy = 2
                        Else
                            strTokenText = "."
                            lAdvanceBy = 1
                        End If
                    End If
                Case "!"
                    ' An "!" not followed by "=" starts a comment that runs to the end of the
                    ' input string. Its text drops the "!" and lAdvanceBy consumes every remaining
                    ' character, so "x ! note" read at index 2 gives the text " note" and an
                    ' advance of 6.
                    If lCurrentPos + 1 <= lEndOfStr AndAlso strInput.Chars(lCurrentPos + 1) = "="c Then
                        strTokenText = "!="
                        lAdvanceBy = 2
                    Else
                        ' the remainder of the line is a comment
                        strTokenText = strInput.Substring(lCurrentPos + 1, lEndOfStr - lCurrentPos)
                        eTokenType = TokenType.TokenComment
                        eDataType = TokenDataType.TokenDataNone
                        lAdvanceBy = (lEndOfStr - lCurrentPos) + 1
                    End If
                Case Else
                    ' ":" followed by "=" is the operator ":="; a lone ":" falls through to
                    ' TokenizeNonOperator, which treats it as the start of an identifier.
                    If strTokenText = ":" AndAlso (lCurrentPos + 1 <= lEndOfStr) AndAlso
                        strInput.Chars(lCurrentPos + 1) = "="c Then
                        strTokenText = ":="
                        lAdvanceBy = 2
                    Else
                        ' Letters, "_", ":", "@", digits and quotes are handled there; any other
                        ' character leaves bOK False, so the whole call fails.
                        bOK = TokenizeNonOperator(strInput, eTokenType,
                            eDataType, strTokenText, lCurrentPos, lAdvanceBy)
                    End If
            End Select
            If bOK Then
                ' The instance fields are written only here, after a scanner has succeeded.
                meTokenType = eTokenType
                meDataType = eDataType
                mstrText = strTokenText
                lEndPos = lCurrentPos + lAdvanceBy
            End If
        End If
        Return bOK
    End Function

    ' This is code not dependent on a token being an operator
    Public Function TokenizeNonOperator(ByRef strInput As String,
                                        ByRef eTokenType As TokenType,
                                        ByRef eTokenDataType As TokenDataType,
                                        ByRef strTokenText As String,
                                        ByVal lStartPos As Integer,
                                        ByRef lAdvanceBy As Integer) As Boolean
        ' Picks a scanner from the first character. Letters, "_", ":" and "@" start identifiers,
        ' digits start a number or date, and a single or double quote starts a string literal. For
        ' any other character bOK keeps its default False and none of the ByRef values is changed.
        Dim bOK As Boolean
        Dim cCurrentChar As Char

        cCurrentChar = strInput.Chars(lStartPos)
        If Char.IsLetter(cCurrentChar) OrElse cCurrentChar = "_"c OrElse
            cCurrentChar = ":"c OrElse cCurrentChar = "@"c Then
            bOK = TokenizeIdentifier(strInput, eTokenType, eTokenDataType,
                strTokenText, lStartPos, lAdvanceBy)
        Else
            ' A digit start always yields a literal token; TokenizeNumberDateLiteral chooses
            ' between the date, hex and number data types.
            If Char.IsDigit(cCurrentChar) Then
                bOK = TokenizeNumberDateLiteral(strInput, eTokenDataType,
                    lStartPos, lAdvanceBy, strTokenText)
                eTokenType = TokenType.TokenLiteral
            Else
                Select Case cCurrentChar
                    ' string literal quote
                    Case "'"c, """"c
                        bOK = TokenizeStringLiteral(strInput, lStartPos,
                            lAdvanceBy, strTokenText, cCurrentChar)
                        eTokenType = TokenType.TokenLiteral
                        eTokenDataType = TokenDataType.TokenDataString
                        ' Records the quote kind, since the stored text carries no quotes.
                        If CStr(cCurrentChar) = "'" Then
                            bSingleQuote = True
                        Else
                            bSingleQuote = False
                        End If
                End Select
            End If
        End If
        Return bOK
    End Function

    ' This code attempts to tokenize a single/double quoted string; embedded quotes
    ' are handled by looking for and accepting double quotes as embedded quotes.
    Public Function TokenizeStringLiteral(ByRef strInput As String,
                                          ByVal lStartPos As Integer,
                                          ByRef lAdvanceBy As Integer,
                                          ByRef strTokenText As String,
                                          ByVal charStringType As Char) As Boolean
        ' Scans from the character after the opening quote at lStartPos up to the matching closing
        ' quote. strTokenText gets the characters between the quotes with any doubled quotes left
        ' doubled, and lAdvanceBy counts both quotes: 'it''s' at index 0 gives the text it''s and
        ' an advance of 7.
        Dim bDone As Boolean
        Dim bNoMatch As Boolean
        Dim cCurrentChar As Char = Nothing
        Dim lCurrentPos As Integer
        Dim lStartOfText As Integer

        lCurrentPos = lStartPos
        ' lStartOfText skips the opening quote so that it is not part of the text.
        lStartOfText = lCurrentPos + 1
        bNoMatch = False
        strTokenText = String.Empty
        Do
            lCurrentPos += 1
            ' Reading past the end of the input is caught here and ends the scan, so an
            ' unterminated literal takes all the remaining text as its value.
            Try
                cCurrentChar = strInput.Chars(lCurrentPos)
            Catch eException As IndexOutOfRangeException
                bDone = True
            End Try
            If Not bDone Then
                ' A quote of either kind is checked for doubling, so a pair '' inside a "..."
                ' literal is also skipped as one unit; a single quote of the other kind is
                ' ordinary text.
                If cCurrentChar = "'"c Or cCurrentChar = """"c Then
                    ' found a possible embedded quote, check to see if 
                    ' the next character is also a quote
                    If lCurrentPos < strInput.Length - 1 AndAlso
                        strInput.Chars(lCurrentPos + 1) = cCurrentChar Then
                        ' found an embedded quote, so skip the second quote
                        lCurrentPos += 1
                    Else
                        If cCurrentChar = charStringType Then
                            bDone = True
                        End If
                    End If
                End If
            End If
        Loop Until bDone
        ' bDone is always True once the loop exits, so this function always reports success.
        If bDone Then
            strTokenText += strInput.Substring(lStartOfText,
                lCurrentPos - lStartOfText)
            lAdvanceBy = lCurrentPos - lStartPos + 1
        End If
        Return bDone
    End Function

    ' This code attempts to tokenize the number or date literal by first
    ' searching for a well formed date.  Failing that, it expects a number.
    Public Function TokenizeNumberDateLiteral(ByRef strInput As String,
                                              ByRef eTokenDataType As TokenDataType,
                                              ByRef lStartPos As Integer,
                                              ByRef lAdvanceBy As Integer,
                                              ByRef strTokenText As String) As Boolean
        ' Tries fixed date shapes first, then a "0x" hex prefix, and otherwise delegates to
        ' TokenizeNumber. The Like patterns check only digit positions and separators, not value
        ' ranges, so any digits in the right places are taken as a date.
        Dim bOK As Boolean
        Dim lHexDigits As Integer
        Dim lLen As Integer

        ' lLen is the count of characters from lStartPos to the end; each pattern is tried only
        ' when at least that many remain, so Substring never runs past the end.
        lLen = strInput.Length - lStartPos
        bOK = True
        ' Dash form: a four-digit field, "-", two digits, "-", two digits (10 characters),
        ' optionally extended by "-##.##.##" to 19 characters and then by "." and six digits to
        ' 26.
        If lLen >= 10 AndAlso strInput.Substring(lStartPos, 10) Like "####[-]##[-]##" Then

            If (lLen >= 19 AndAlso strInput.Substring(lStartPos + 10, 9) Like "[-]##[.]##[.]##") Then

                If (lLen >= 26 AndAlso strInput.Substring(lStartPos + 19, 7) Like "[.]######") Then
                    lAdvanceBy = 26
                Else
                    lAdvanceBy = 19
                End If

            Else
                lAdvanceBy = 10
            End If

            eTokenDataType = TokenDataType.TokenDataDate
            strTokenText = strInput.Substring(lStartPos, lAdvanceBy)

        ElseIf lLen >= 24 AndAlso strInput.Substring(lStartPos, 24) Like "#[/]#[/]#### ##[:]##[:]##[:]######" Then

            ' Slash form with time and a six-digit fraction. The four patterns cover one- or
            ' two-digit first and second fields, giving lengths 24, 25, 25 and 26, and each needs
            ' two digits in every time field.
            lAdvanceBy = 24
            eTokenDataType = TokenDataType.TokenDataDate
            strTokenText = strInput.Substring(lStartPos, lAdvanceBy)

        ElseIf lLen >= 25 AndAlso strInput.Substring(lStartPos, 25) Like "#[/]##[/]#### ##[:]##[:]##[:]######" Then
            lAdvanceBy = 25
            eTokenDataType = TokenDataType.TokenDataDate
            strTokenText = strInput.Substring(lStartPos, lAdvanceBy)

        ElseIf lLen >= 25 AndAlso strInput.Substring(lStartPos, 25) Like "##[/]#[/]#### ##[:]##[:]##[:]######" Then
            lAdvanceBy = 25
            eTokenDataType = TokenDataType.TokenDataDate
            strTokenText = strInput.Substring(lStartPos, lAdvanceBy)

        ElseIf lLen >= 26 AndAlso strInput.Substring(lStartPos, 26) Like "##[/]##[/]#### ##[:]##[:]##[:]######" Then
            lAdvanceBy = 26
            eTokenDataType = TokenDataType.TokenDataDate
            strTokenText = strInput.Substring(lStartPos, lAdvanceBy)

        ElseIf lLen >= 2 AndAlso "0X" = strInput.Substring(lStartPos, 2) Then
            ' Under Option Compare Text the prefix test above matches "0x" as well as "0X"; EatHex
            ' returns the number of hex digits after the prefix in lHexDigits.
            EatHex(strInput, lStartPos + 2, lHexDigits)
            If lHexDigits > 0 Then
                lAdvanceBy = 2 + lHexDigits
                ' The prefix is stored in lower case whatever was typed, while the digits keep
                ' their case: "0XFF" gives the text "0xFF" and an advance of 4.
                strTokenText = "0x" & strInput.Substring(lStartPos + 2, lHexDigits)
                eTokenDataType = TokenDataType.TokenDataHex
            End If
        Else
            bOK = TokenizeNumber(strInput, eTokenDataType, lStartPos,
                lAdvanceBy, strTokenText)
        End If
        Return bOK
    End Function

    ' This code attempts to isolate an integer, decimal, or floattype numeric literal.
    Public Function TokenizeNumber(ByRef strInput As String,
                                   ByRef eTokenDataType As TokenDataType,
                                   ByVal lStartPos As Integer,
                                   ByRef lAdvanceBy As Integer,
                                   ByRef strTokenText As String) As Boolean
        ' start out with this one being a  number, then
        ' attempt to isolate the appropriate maximum dimension
        ' of the digits
        ' a number could be .##E## or ###.##E-## or ##.E+###
        Dim lLen As Integer          ' the length of the number
        Dim lEndPos As Integer       ' the end of the number
        Dim lCountDigits As Integer  ' # of digits for internal use
        Dim lExpPos As Integer       ' end of digits in leading num string
        Dim cNext As Char   ' the character after the E of a FP exponent
        Dim bPass As Boolean         ' used to tell if it passes a test
        Dim bZeroPadAtEnd As Boolean ' used to tell an  exception of .0E# or .E#

        ' Reads integer digits, an optional "." with fraction digits, and an optional "E" exponent
        ' with an optional sign; the data type rises from Integer to Decimal to Float as each part
        ' is found. The function always returns True.
        lLen = strInput.Length
        eTokenDataType = TokenDataType.TokenDataInteger
        ' Example "1.5E-3": one integer digit, then the dot and one fraction digit (Decimal), then
        ' E, "-" and one exponent digit, so the token covers all six characters as a Float.
        bPass = EatDigits(strInput, lStartPos, lCountDigits)
        lEndPos = lStartPos + lCountDigits
        ' lCharsLeft guards every look-ahead, so a number at the very end of the input never
        ' indexes past it.
        Dim lCharsLeft As Integer = lLen - lEndPos
        If lCharsLeft > 0 Then
            If strInput.Chars(lEndPos) = "."c Then
                ' decimal point found, try for FP format
                lEndPos += 1
                bPass = EatDigits(strInput, lEndPos, lCountDigits)
                lEndPos += lCountDigits
                ' A trailing "." with no fraction digits gets a "0" after it in the text, so "12."
                ' is stored as "12.0" while only 3 characters are consumed, and "12.E1" as "12.0E1".
                If lCountDigits = 0 Then
                    bZeroPadAtEnd = True
                End If
                eTokenDataType = TokenDataType.TokenDataDecimal
            End If
        End If
        lCharsLeft = lLen - lEndPos
        If lCharsLeft > 0 Then
            If strInput.Chars(lEndPos) = "E"c Then
                lExpPos = lEndPos
                lEndPos += 1
                ' cNext stays Chr(0) when the "E" is the last character, so no sign is taken then.
                If lCharsLeft > 1 Then cNext = strInput.Chars(lEndPos)
                If lCharsLeft > 1 AndAlso cNext = "-"c _
                    Or cNext = "+"c Then
                    lEndPos += 1
                End If
                bPass = EatDigits(strInput, lEndPos, lCountDigits)
                ' With no exponent digits the position backs up to the "E", leaving it for the
                ' next token: "3E+" gives the Integer "3" with an advance of 1.
                If lCountDigits = 0 Then
                    lEndPos = lExpPos
                Else
                    lEndPos += lCountDigits
                    eTokenDataType = TokenDataType.TokenDataFloat
                End If
            End If
        End If
        lAdvanceBy = lEndPos - lStartPos
        strTokenText = strInput.Substring(lStartPos, lAdvanceBy)
        If bZeroPadAtEnd Then
            strTokenText = strTokenText.Insert(strTokenText.IndexOf(STR_DOT) + 1, "0")
        End If
        Return True
    End Function

    ' This code attempts to tokenize an identifier.  Legal identifiers are any grouping of
    ' letters, digits, underscores, tildes, or dollar signs where the first character is not
    ' a digit.
    Public Function TokenizeIdentifier(ByRef strInput As String,
                                       ByRef eTokenType As TokenType,
                                       ByRef eTokenDataType As TokenDataType,
                                       ByRef strTokenText As String,
                                       ByVal lStartPos As Integer,
                                       ByRef lAdvanceBy As Integer) As Boolean
        ' The first character is taken without a test, because the caller has already checked it.
        ' Scanning stops before the first character that is not a letter, digit, "$", "_" or "~",
        ' so "abc$+1" gives "abc$" with an advance of 4.
        Dim bDone As Boolean
        Dim bNoMatch As Boolean
        Dim cCurrentChar As Char
        Dim lCurrentPos As Integer
        Dim lEndOfStr As Integer

        lEndOfStr = strInput.Length - 1
        lCurrentPos = lStartPos
        Do
            lCurrentPos += 1
            If lCurrentPos <= lEndOfStr Then
                cCurrentChar = strInput.Chars(lCurrentPos)
                bNoMatch = Not (Char.IsLetterOrDigit(cCurrentChar) OrElse
                    cCurrentChar = "$"c OrElse cCurrentChar = "_"c OrElse
                    cCurrentChar = "~"c)
            Else
                bDone = True
            End If
        Loop Until bDone OrElse bNoMatch
        ' When the loop stops on a non-matching character, lCurrentPos is on that character; at
        ' end of input it is one past the end. In both cases this difference is the identifier
        ' length.
        lAdvanceBy = lCurrentPos - lStartPos
        strTokenText = strInput.Substring(lStartPos, lAdvanceBy)
        ' Option Compare Text makes this match case-insensitive, so "and" or "NOT" also becomes an
        ' operator token.
        Select Case strTokenText
            Case "And", "Or", "Not"
                eTokenType = TokenType.TokenOperator
            Case Else
                eTokenType = TokenType.TokenIdentifier
        End Select
        Return True
    End Function

    ' This eats hexidecimal digits.
    Public Function EatHex(ByRef strInput As String,
                           ByVal lStartPos As Integer,
                           ByRef lAdvanceBy As Integer) As Boolean
        ' Counts the consecutive hex digits (0-9, A-F, a-f) from lStartPos and returns the count
        ' through lAdvanceBy; a start at or past the end gives 0, and the result is always True.
        Dim bDone As Boolean
        Dim lCurrentPos As Integer
        Dim lEndOfStr As Integer
        Dim cCurrentChar As Char

        lEndOfStr = strInput.Length - 1
        lCurrentPos = lStartPos
        Do While Not bDone AndAlso lCurrentPos <= lEndOfStr
            cCurrentChar = strInput.Chars(lCurrentPos)
            If Char.IsDigit(cCurrentChar) OrElse
                "A"c <= cCurrentChar AndAlso cCurrentChar <= "F"c OrElse
                "a"c <= cCurrentChar AndAlso cCurrentChar <= "f"c Then
                lCurrentPos += 1
                If lCurrentPos > lEndOfStr Then
                    bDone = True
                End If
            Else
                bDone = True
            End If
        Loop
        lAdvanceBy = lCurrentPos - lStartPos
        Return True
    End Function

    ' This "eats" numeric digits from a particular point in an input string, returning
    ' the amount to advance the pointer in the string by.
    Public Function EatDigits(ByRef strInput As String,
                              ByVal lStartPos As Integer,
                              ByRef lAdvanceBy As Integer) As Boolean
        ' review each char in the number and return the number of digits
        ' for input to the next pass
        Dim bDone As Boolean
        ' Returns through lAdvanceBy how many digits run from lStartPos, or 0 when the first
        ' character is not a digit or lStartPos is past the end. Char.IsDigit also accepts decimal
        ' digits of other scripts. The Boolean result is always True, so callers use only the
        ' count.
        Dim lEndOfStr As Integer
        Dim lCurrentPos As Integer

        lEndOfStr = strInput.Length - 1
        lCurrentPos = lStartPos
        Do
            If lCurrentPos <= lEndOfStr Then
                If Char.IsDigit(strInput.Chars(lCurrentPos)) Then
                    lCurrentPos += 1
                Else
                    bDone = True
                End If
            Else
                bDone = True
            End If
        Loop Until bDone
        lAdvanceBy = lCurrentPos - lStartPos
        Return True
    End Function

    '--- token verification methods
    Public Function IsChar(ByRef strText As String) As Boolean
        ' These checks look only at the first character; an empty string throws because index 0
        ' does not exist.
        Return Char.IsLetter(strText.Chars(0))
    End Function
    Public Function IsAlphaNumeric(ByRef strText As String) As Boolean
        Return Char.IsLetterOrDigit(strText.Chars(0))
    End Function
    Public Function IsDigit(ByRef strText As String) As Boolean
        Return Char.IsDigit(strText.Chars(0))
    End Function

    '--- conversion to string
    Public Function ToString_Renamed() As String
        ' Debug text: string literals are shown in double quotes whatever quote opened them, and
        ' comments get a leading single quote in place of the "!".
        If meTokenType = TokenType.TokenOperator Then
            Return mstrText
        ElseIf meTokenType = TokenType.TokenLiteral Then
            Select Case meDataType
                Case TokenDataType.TokenDataNone
                    Return "Missing Data Type"
                Case TokenDataType.TokenDataString
                    Return STR_QUOTE + mstrText + STR_QUOTE
                Case TokenDataType.TokenDataInteger
                    Return "Integer: " + mstrText
                Case TokenDataType.TokenDataDecimal
                    Return "Decimal: " + mstrText
                Case TokenDataType.TokenDataHex
                    Return "Hex: " + mstrText
                Case TokenDataType.TokenDataDate
                    Return "Date: " + mstrText
                Case TokenDataType.TokenDataFloat
                    Return "Float: " + mstrText
                Case Else
                    Return "Invalid data type"
            End Select
        ElseIf meTokenType = TokenType.TokenIdentifier Then
            Return "Id: " + mstrText
        ElseIf meTokenType = TokenType.TokenComment Then
            Return STR_SINGLEQUOTE + mstrText
        Else
            Return "Missing Token Type"
        End If
    End Function

End Class
