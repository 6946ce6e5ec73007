' Splits a whole input string into a list of SalToken objects. Tokenize skips whitespace, has a
' new SalToken read one token at the current position, and continues from the position the token
' reports back. Tokens holds the list built by the most recent Tokenize call.
Option Compare Text

''' <summary>
''' homegrown class for relatively simple division of a SAL string
''' into tokens.
''' </summary>
Public Class SalTokenizer

    '--- instance variables
    Private mcTokens As System.Collections.Generic.List(Of SalToken)

    '--- public properties
    Public ReadOnly Property Tokens() As System.Collections.Generic.List(Of SalToken)
        Get
            Return mcTokens
        End Get
    End Property

    '--- methods for tokenizing
    Public Function Tokenize(ByRef strInput As String) As Boolean
        Return Tokenize(strInput, False)
    End Function
    Public Function Tokenize(ByRef strInput As String, ByVal isSql As Boolean) As Boolean
        Dim bAllOK As Boolean
        Dim lEndOfStr As Integer
        Dim lCurrentPos As Integer
        Dim cToken As SalToken

        ' The list is replaced on every call. Scanning stops at the first token that fails,
        ' keeping the tokens read before it and returning False. Len gives 0 for Nothing, so a
        ' Nothing input yields an empty list and True.
        bAllOK = True
        lCurrentPos = 0
        lEndOfStr = Len(strInput) - 1
        mcTokens = New System.Collections.Generic.List(Of SalToken)
        Do While lCurrentPos <= lEndOfStr And bAllOK
            bAllOK = EatWhiteSpace(strInput, lCurrentPos, lCurrentPos)
            ' Trailing whitespace can move lCurrentPos past the end, so this check avoids
            ' tokenizing an empty remainder.
            If lCurrentPos <= lEndOfStr Then
                cToken = New SalToken()
                ' lCurrentPos is passed as both start and end: the token reads the start by value
                ' and writes the next position back through its ByRef end parameter.
                bAllOK = cToken.Tokenize(strInput, lCurrentPos, lCurrentPos, isSql)
                If bAllOK Then
                    mcTokens.Add(cToken)
                End If
            End If
        Loop
        Return bAllOK
    End Function
    ''' <summary>
    ''' Moves past whitespace from lStartPos and returns the first non-whitespace index, or the
    ''' input length, through lEndPos; it always returns True.
    ''' </summary>
    Private Function EatWhiteSpace(ByRef strInput As String, ByVal lStartPos As Long, ByRef lEndPos As Long) As Boolean
        Dim lEndOfStr As Integer
        Dim bFoundEnd As Boolean
        Dim lCurrentPos As Integer

        lEndOfStr = strInput.Length - 1
        lCurrentPos = lStartPos
        bFoundEnd = False
        Do While lCurrentPos <= lEndOfStr And Not bFoundEnd
            If Char.IsWhiteSpace(strInput.Chars(lCurrentPos)) Then
                lCurrentPos += 1
            Else
                bFoundEnd = True
            End If
        Loop
        lEndPos = lCurrentPos
        Return True
    End Function
    Public Function ToString_Renamed() As String
        ' use for debugging ..

        Dim cCurrentToken As SalToken
        ' Each token's debug text goes on its own line, with a line break before the first one as
        ' well.
        Dim StringValueStr As String = String.Empty

        For Each cCurrentToken In mcTokens
            StringValueStr += vbNewLine & cCurrentToken.ToString_Renamed
        Next
        Return StringValueStr
    End Function

End Class
