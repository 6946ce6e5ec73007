' Classifies a SQL statement by its first keyword and rewrites it for a given database provider,
' pulling out its host variables along the way. Each Parse overload tokenizes the text into the
' shared mcTokens list, then hands off to ParseQuery, ParseDML or ParseProc. These find any INTO
' list with ParseIntos and then rebuild the statement with ParseBinds, or, for a plain Oracle
' procedure call, with ParseOracleProcCall. ParseBinds replaces each ':name' bind it meets with a
' provider placeholder and records the bind name and its parameter name at matching indexes, while
' the Find helpers jump over quoted, bracketed and parenthesized spans. The StringArray and
' SalArray paths mirror each other but differ in the keywords they recognize and in some provider
' mappings.
Option Strict On
Imports Elmerio.TD.Runtime.SalSystem


Public Class SqlParser

    ''' <summary>
    ''' Token list of the statement being parsed, replaced by every Parse and ParseIntosOnly call
    ''' and read by all the helpers below. One instance holds one list at a time, so calls on the
    ''' same instance must not overlap.
    ''' </summary>
    Private mcTokens As List(Of SalToken)
    ''' <summary>
    ''' Cleared by each Parse; set to True only by the StringArray Parse overload, for a statement
    ''' whose first token is MERGE.
    ''' </summary>
    Private _isMerge As Boolean = False

    ''' <summary>
    ''' Read it after Parse returns; ParseIntosOnly leaves it unchanged.
    ''' </summary>
    Public ReadOnly Property IsMerge As Boolean
        Get
            Return _isMerge
        End Get
    End Property

    ''' <summary>
    ''' Resets all outputs, tokenizes, and routes on the upper-cased first token. parsedSQL comes
    ''' back either as the untouched input (pass-through cases) or rebuilt by ParseBinds or
    ''' ParseOracleProcCall. bindVars and paramNames are filled in step, so index n of one belongs
    ''' with index n of the other.
    ''' </summary>
    Friend Sub Parse(theSQLStatement As String, provider As ProviderType, ByRef intoVars As StringArray, ByRef bindVars As StringArray, ByRef paramNames As StringArray, ByRef parsedSQL As String, ByRef sqlType As SqlStatement.SQLType)

        ' Outputs are reset before tokenizing, so a caller never sees lists left over from an
        ' earlier call.
        parsedSQL = ""
        _isMerge = False
        intoVars = New StringArray
        bindVars = New StringArray
        paramNames = New StringArray

        ' The tokenizer is used once and dropped; only its token list is kept in mcTokens for the
        ' helpers.
        Dim mcTokenizer As New SalTokenizer
        mcTokenizer.Tokenize(theSQLStatement, True)
        mcTokens = mcTokenizer.Tokens
        mcTokenizer = Nothing

        ' With no tokens, parsedSQL stays empty, the three lists stay new and empty, and sqlType
        ' keeps whatever value the caller passed in.
        If mcTokens.Count > 0 Then

            'get first keyword
            Dim firstKeyword As String = mcTokens(0).Text.ToUpper

            Select Case firstKeyword

                ' Queries may carry an INTO list, which ParseQuery moves into intoVars and leaves
                ' out of parsedSQL.
                Case "SELECT", "CATALOG"
                    sqlType = SqlStatement.SQLType.Query
                    ParseQuery(provider, parsedSQL, intoVars, bindVars, paramNames)

                ' MERGE text is passed through unparsed, so any ':name' binds in it are neither
                ' replaced nor listed.
                Case "MERGE"
                    _isMerge = True
                    sqlType = SqlStatement.SQLType.DML
                    parsedSQL = theSQLStatement

                ' DML has no INTO handling here; every bind anywhere in the statement becomes a
                ' placeholder.
                Case "UPDATE", "DELETE", "INSERT"
                    sqlType = SqlStatement.SQLType.DML
                    ParseDML(provider, parsedSQL, bindVars, paramNames)

                ' Transaction statements need no bind handling and go to the server as written.
                Case "COMMIT", "ROLLBACK"
                    sqlType = SqlStatement.SQLType.Transact
                    parsedSQL = theSQLStatement

                ' For Oracle providers LOCK is a pass-through transaction statement; for any other
                ' provider it is treated as a procedure call and parsed for binds.
                Case "LOCK"
                    If provider = ProviderType.Oracle Or provider = ProviderType.Oracle_OLEDB Then
                        sqlType = SqlStatement.SQLType.Transact
                        parsedSQL = theSQLStatement
                    Else
                        sqlType = SqlStatement.SQLType.Procedure
                        ParseProc(provider, parsedSQL, bindVars, intoVars, paramNames)
                    End If

                ' DDL is passed through as written, binds included.
                Case "ALTER", "CREATE", "SET", "GRANT", "REVOKE", "DROP", "TRUNCATE"
                    sqlType = SqlStatement.SQLType.DDL
                    parsedSQL = theSQLStatement

                ' Only ProviderType.Oracle marks a block as PLSQL; Oracle_OLEDB and the rest get
                ' Procedure, though all go through ParseProc.
                Case "BEGIN", "DECLARE"
                    If provider = ProviderType.Oracle Then
                        sqlType = SqlStatement.SQLType.PLSQL
                    Else
                        sqlType = SqlStatement.SQLType.Procedure
                    End If
                    ParseProc(provider, parsedSQL, bindVars, intoVars, paramNames)

                ' Any other first word, such as a bare procedure name, is taken as a procedure
                ' call.
                Case Else
                    sqlType = SqlStatement.SQLType.Procedure
                    ParseProc(provider, parsedSQL, bindVars, intoVars, paramNames)

            End Select

        End If

    End Sub

    ''' <summary>
    ''' Same flow as the StringArray overload, but the tokenizer is called without the second
    ''' argument, and there are no CATALOG, MERGE or LOCK cases, so those statements fall to Case
    ''' Else and are parsed as procedures. IsMerge therefore stays False after this overload.
    ''' </summary>
    Public Sub Parse(theSQLStatement As String, provider As ProviderType, ByRef intoVars As SalArray(Of String), ByRef bindVars As SalArray(Of String), ByRef paramNames As SalArray(Of String), ByRef parsedSQL As String, ByRef sqlType As SqlStatement.SQLType)
        parsedSQL = ""
        _isMerge = False
        intoVars = New SalArray(Of String)
        bindVars = New SalArray(Of String)
        paramNames = New SalArray(Of String)

        Dim mcTokenizer As New SalTokenizer
        mcTokenizer.Tokenize(theSQLStatement)
        mcTokens = mcTokenizer.Tokens
        mcTokenizer = Nothing

        If mcTokens.Count > 0 Then

            'get first keyword
            Dim firstKeyword As String = mcTokens(0).Text.ToUpper

            Select Case firstKeyword

                Case "SELECT"
                    sqlType = SqlStatement.SQLType.Query
                    ParseQuery(provider, parsedSQL, intoVars, bindVars, paramNames)

                Case "UPDATE", "DELETE", "INSERT"
                    sqlType = SqlStatement.SQLType.DML
                    ParseDML(provider, parsedSQL, bindVars, paramNames)

                Case "COMMIT", "ROLLBACK"
                    sqlType = SqlStatement.SQLType.Transact
                    parsedSQL = theSQLStatement

                Case "ALTER", "CREATE", "SET", "GRANT", "REVOKE", "DROP", "TRUNCATE"
                    sqlType = SqlStatement.SQLType.DDL
                    parsedSQL = theSQLStatement

                Case "BEGIN", "DECLARE"
                    If provider = ProviderType.Oracle Then
                        sqlType = SqlStatement.SQLType.PLSQL
                    Else
                        sqlType = SqlStatement.SQLType.Procedure
                    End If
                    ParseProc(provider, parsedSQL, bindVars, intoVars, paramNames)

                Case Else
                    sqlType = SqlStatement.SQLType.Procedure
                    ParseProc(provider, parsedSQL, bindVars, intoVars, paramNames)

            End Select

        End If
    End Sub


    ''' <summary>
    ''' Parses a bare list of into variables such as ':a, :b' without a surrounding statement. It
    ''' tokenizes into mcTokens, so it replaces the tokens of any earlier Parse.
    ''' </summary>
    Friend Sub ParseIntosOnly(ByVal theIntoList As String, ByRef intoVars As StringArray)
        intoVars = New StringArray
        Dim mcTokenizer As New SalTokenizer
        mcTokenizer.Tokenize(theIntoList, True)
        mcTokens = mcTokenizer.Tokens
        mcTokenizer = Nothing

        If mcTokens.Count > 0 Then
            ' A start of -1 makes ParseIntos begin at token 0; the end position it reports is
            ' discarded.
            ParseIntos(intoVars, -1, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Unlike the StringArray overload, this one does not create a new array, so the variables are
    ''' written into the array the caller passes in, starting at index 0.
    ''' </summary>
    Friend Sub ParseIntosOnly(ByVal theIntoList As String, ByRef intoVars As SalArray(Of String))
        Dim mcTokenizer As New SalTokenizer
        mcTokenizer.Tokenize(theIntoList, True)
        mcTokens = mcTokenizer.Tokens
        mcTokenizer = Nothing

        If mcTokens.Count > 0 Then
            ParseIntos(intoVars, -1, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Finds the INTO clause, collects its variables, and then rebuilds the statement with that
    ''' clause left out.
    ''' </summary>
    Private Sub ParseQuery(provider As ProviderType, ByRef sqlStmt As String, ByVal intoVars As StringArray, ByVal bindVars As StringArray, ByVal paramNames As StringArray)
        Dim intoPosStart As Integer
        Dim intoPosEnd As Integer
        ' The search starts at token 1 so the SELECT keyword itself is skipped; FindNextKeyword
        ' also skips quoted, bracketed and parenthesized spans, so an INTO inside a subquery in
        ' parentheses is not taken.
        intoPosStart = FindNextKeyword("INTO", 1)

        If intoPosStart = -1 Then
            intoPosStart = -1
            intoPosEnd = -1
        Else
            ' ParseIntos sets intoPosEnd to the last into variable token, giving the INTO keyword
            ' and its variables as one range.
            ParseIntos(intoVars, intoPosStart, intoPosEnd)
        End If

        ' Tokens from intoPosStart to intoPosEnd are dropped from the rebuilt statement; with both
        ' at -1 nothing is dropped.
        ParseBinds(provider, sqlStmt, bindVars, paramNames, intoPosStart, intoPosEnd)
    End Sub

    ''' <summary>
    ''' Mirrors the StringArray ParseQuery, filling SalArray lists instead.
    ''' </summary>
    Private Sub ParseQuery(provider As ProviderType, ByRef sqlStmt As String, ByVal intoVars As SalArray(Of String), ByVal bindVars As SalArray(Of String), ByVal paramNames As SalArray(Of String))
        Dim intoPosStart As Integer
        Dim intoPosEnd As Integer
        intoPosStart = FindNextKeyword("INTO", 1)

        If intoPosStart = -1 Then
            intoPosStart = -1
            intoPosEnd = -1
        Else
            ParseIntos(intoVars, intoPosStart, intoPosEnd)
        End If

        ParseBinds(provider, sqlStmt, bindVars, paramNames, intoPosStart, intoPosEnd)
    End Sub

    ''' <summary>
    ''' DML has no range to exclude, hence -1 for both ends.
    ''' </summary>
    Private Sub ParseDML(provider As ProviderType, ByRef sqlStmt As String, ByVal bindVars As StringArray, ByVal paramNames As StringArray)
        ParseBinds(provider, sqlStmt, bindVars, paramNames, -1, -1)
    End Sub

    Private Sub ParseDML(provider As ProviderType, ByRef sqlStmt As String, ByVal bindVars As SalArray(Of String), ByVal paramNames As SalArray(Of String))
        ParseBinds(provider, sqlStmt, bindVars, paramNames, -1, -1)
    End Sub

    ''' <summary>
    ''' Only SQLServer_OLEDB statements have an INTO list pulled out here. Oracle providers with a
    ''' simple call skip ParseBinds and are split into arguments instead; everything else is rebuilt
    ''' by ParseBinds.
    ''' </summary>
    Private Sub ParseProc(provider As ProviderType, ByRef sqlStmt As String, ByVal bindVars As StringArray, ByVal intoVars As StringArray, ByVal paramNames As StringArray)
        Dim intoPosStart, intoPosEnd As Integer
        intoPosStart = -1
        intoPosEnd = -1
        ' For other providers the range stays -1..-1, so an INTO in a procedure statement is kept
        ' in the text.
        If provider = ProviderType.SQLServer_OLEDB Then
            intoPosStart = FindNextKeyword("INTO", 1)

            If intoPosStart = -1 Then
                intoPosStart = -1
                intoPosEnd = -1
            Else
                ParseIntos(intoVars, intoPosStart, intoPosEnd)
            End If
        End If

        If provider = ProviderType.Oracle Or provider = ProviderType.Oracle_OLEDB Then
            ' IsSimpleProcCall needs at least one token; Parse only gets here when mcTokens is
            ' non-empty.
            If IsSimpleProcCall() Then
                ParseOracleProcCall(sqlStmt, bindVars, paramNames)
                ' The early exit means ParseBinds never runs, so parsedSQL holds only what
                ' ParseOracleProcCall builds.
                Exit Sub
            End If
        End If

        ParseBinds(provider, sqlStmt, bindVars, paramNames, intoPosStart, intoPosEnd)

    End Sub

    ''' <summary>
    ''' Mirrors the StringArray ParseProc for SalArray lists.
    ''' </summary>
    Private Sub ParseProc(provider As ProviderType, ByRef sqlStmt As String, ByVal bindVars As SalArray(Of String), ByVal intoVars As SalArray(Of String), ByVal paramNames As SalArray(Of String))
        Dim intoPosStart, intoPosEnd As Integer
        intoPosStart = -1
        intoPosEnd = -1
        If provider = ProviderType.SQLServer_OLEDB Then
            intoPosStart = FindNextKeyword("INTO", 1)

            If intoPosStart = -1 Then
                intoPosStart = -1
                intoPosEnd = -1
            Else
                ParseIntos(intoVars, intoPosStart, intoPosEnd)
            End If
        End If

        If provider = ProviderType.Oracle Or provider = ProviderType.Oracle_OLEDB Then
            If IsSimpleProcCall() Then
                ParseOracleProcCall(sqlStmt, bindVars, paramNames)
                Exit Sub
            End If
        End If

        ParseBinds(provider, sqlStmt, bindVars, paramNames, intoPosStart, intoPosEnd)

    End Sub


    ''' <summary>
    ''' Returns True when the tokens look like a name followed by one argument list, optionally
    ''' wrapped in { }. Examples: 'p(:a, 1)' and '{call p(:a)}' give True; text not ending in ')' or
    ''' with no '(' gives False.
    ''' </summary>
    Private Function IsSimpleProcCall() As Boolean
        'complex stored procedure calls (those with embedded functions, strings, etc) can't be parsed 
        'they have to be passed to the server

        'if the structure of the call is just a procedure name followed by the parameter list in ()'s and optionally in {} (ODBC format)
        'then parse the call into individual arguments

        Dim startIndex As Integer = 0
        Dim endIndex As Integer = mcTokens.Count - 1

        Dim parenStart As Integer
        ' When the statement is wrapped in braces, the checks below run on the tokens inside them.
        If mcTokens(0).Text = "{" And mcTokens(mcTokens.Count - 1).Text = "}" Then
            startIndex = 1
            endIndex = mcTokens.Count - 2
        End If

        ' The last token (inside any braces) must close the argument list.
        If mcTokens(endIndex).Text <> ")" Then
            'all calls have to finish with the argument list closing ")"
            Return False
        End If

        'find the start of the argument list
        parenStart = FindParenStart(startIndex)
        ' FindParenStart takes the first '(' from startIndex on, without checking that it matches
        ' the final ')'.
        If parenStart = -1 Then
            'no opening paren?
            Return False
        End If

        'look for complex function calls (like PRINT etc) and bail if any are found
        If mcTokens(startIndex).Text.ToUpper <> "CALL" Then
            'There may have to be some provider specific parsing here
            'In Sybase, CALL is required to call a procedure from a procedure, so it can be used unambiguously
            Dim j As Integer
            ' Two identifier tokens side by side before '(' mean something other than a bare name,
            ' such as a command word followed by a name, so the call is not treated as simple. A
            ' leading CALL skips this check.
            For j = startIndex + 1 To parenStart - 1
                If (mcTokens(j - 1).TokenType = TokenType.TokenIdentifier) And (mcTokens(j).TokenType = TokenType.TokenIdentifier) Then
                    Return False
                End If
            Next j
        End If

        Return True

    End Function

    ''' <summary>
    ''' Collects into variables after the token at intoPosStart and reports where the list ends.
    ''' Example tokens 'SELECT a INTO :x , :y FROM t' (indexes 0-7) with intoPosStart 2: :x at 3
    ''' gives 'x', the comma is skipped, :y at 5 gives 'y', FROM at 6 stops the loop, so intoVars
    ''' holds x, y and intoPosEnd is 5.
    ''' </summary>
    Private Sub ParseIntos(ByVal intoVars As StringArray, ByRef intoPosStart As Integer, ByRef intoPosEnd As Integer)
        Dim intoCount As Integer
        Dim i As Integer

        Dim intoVar As String = ""
        'now find all the into variables
        For i = intoPosStart + 1 To mcTokens.Count - 1
            If mcTokens(i).Text.StartsWith(":") Then
                ' PopBind takes the loop variable by reference and moves it to the last token of
                ' the bind, so 'Next i' continues after a compound bind such as ':rec.field'.
                PopBind(i, intoVar, i)
                intoVars(intoCount) = intoVar
                intoCount += 1
            ElseIf mcTokens(i).Text = "," Then
                'ok, continue parsing intos
            Else
                ' The first token that is neither a bind nor a comma ends the list.
                Exit For
            End If

        Next i

        ' After Exit For, i is the first token past the list; if the loop ran to the end, i is
        ' mcTokens.Count. Either way i - 1 is the last token of the list.
        intoPosEnd = i - 1

    End Sub


    ''' <summary>
    ''' Mirrors the StringArray ParseIntos for a SalArray.
    ''' </summary>
    Private Sub ParseIntos(ByVal intoVars As SalArray(Of String), ByRef intoPosStart As Integer, ByRef intoPosEnd As Integer)
        Dim intoCount As Integer
        Dim i As Integer

        Dim intoVar As String = ""
        'now find all the into variables
        For i = intoPosStart + 1 To mcTokens.Count - 1
            If mcTokens(i).Text.StartsWith(":") Then
                PopBind(i, intoVar, i)
                intoVars(intoCount) = intoVar
                intoCount += 1
            ElseIf mcTokens(i).Text = "," Then
                'ok, continue parsing intos
            Else
                Exit For
            End If

        Next i

        intoPosEnd = i - 1

    End Sub

    ''' <summary>
    ''' Rebuilds the statement token by token into sqlStmt, replacing each bind with a provider
    ''' placeholder, skipping the ignored range, and putting spaces back between tokens. sqlStmt is
    ''' appended to, and token 0 (when it is a regular token) sets its starting value.
    ''' </summary>
    Private Sub ParseBinds(provider As ProviderType, ByRef sqlStmt As String, ByVal bindVars As StringArray, ByVal paramNames As StringArray, ByVal ignoreRangeStart As Integer, ByVal ignoreRangeEnd As Integer)
        Dim bindCount As Integer
        Dim currentToken As String
        Dim paramName As String
        Dim i As Integer
        Dim bindVar As String = ""
        Dim singleSpace As Boolean
        Dim openParenPos As Integer

        Try

            For i = 0 To mcTokens.Count - 1

                currentToken = mcTokens(i).Text

                ' Branch order matters: the ignored range is checked first, then a lone quote
                ' token, which jumps i to the next quote token so that whole span is left out of
                ' sqlStmt, then binds, then regular tokens. With a range of -1..-1 the first test
                ' never holds, since i starts at 0.
                If (i >= ignoreRangeStart) And (i <= ignoreRangeEnd) Then
                    'current token is within an ignored range - skip it (it has been parsed already) and set the loop to skip past it
                    i = ignoreRangeEnd
                ElseIf currentToken = "'" Then
                    'part of a direct content, push out all bracket values and parse them separately
                    'ie -- 'this hostvar has a #bracketed string#' - the bracketed string can contain an Sql string in it
                    i = FindQuoteEnd(i + 1)
                ElseIf (mcTokens(i).TokenType = TokenType.TokenIdentifier) And (currentToken.StartsWith(":") AndAlso Not currentToken.StartsWith(":=")) Then
                    'current position is a bind variable (Bind variables are identified by ":" and ":=" is used for assignment in procedures / functions)

                    openParenPos = i
                    ' openParenPos keeps the bind's first token, because PopBind moves i to its
                    ' last token.
                    Me.PopBind(i, bindVar, i)

                    ' bindVars gets the bind name without its ':'; the placeholder number is
                    ' bindCount + 1, so binds are numbered 1, 2, 3 in order of appearance.
                    bindVars(bindCount) = bindVar
                    ' A space goes before the placeholder only when the previous token is an
                    ' identifier. Example for Oracle: 'a = :x' gives 'a=:param1', since '=' is an
                    ' operator, while an identifier t before ':x' gives 't :param1'. SYBASE and
                    ' SQLServer_SQLCLIENT get '@paramN'; other providers get '?'.
                    Select Case provider
                        Case ProviderType.Oracle, ProviderType.Oracle_OLEDB, ProviderType.SQLBase
                            'oracle uses identifiers ":0", ":1" ... for substitution
                            If openParenPos > 0 AndAlso mcTokens(openParenPos - 1).TokenType = TokenType.TokenIdentifier Then
                                sqlStmt = sqlStmt & " :param" & (bindCount + 1).ToString
                            Else
                                sqlStmt = sqlStmt & ":param" & (bindCount + 1).ToString
                            End If
                        Case ProviderType.SYBASE, ProviderType.SQLServer_SQLCLIENT
                            'SYBASE uses "@variable" for substitution
                            If openParenPos > 0 AndAlso mcTokens(openParenPos - 1).TokenType = TokenType.TokenIdentifier Then
                                sqlStmt = sqlStmt & " @param" & (bindCount + 1).ToString
                            Else
                                sqlStmt = sqlStmt & "@param" & (bindCount + 1).ToString
                            End If
                        Case Else
                            'everything else uses "?", and SQLServer should use "@" databases...
                            If openParenPos > 0 AndAlso mcTokens(openParenPos - 1).TokenType = TokenType.TokenIdentifier Then
                                sqlStmt = sqlStmt & " ?"
                            Else
                                sqlStmt = sqlStmt & "?"
                            End If
                    End Select

                    ' The recorded name need not match the placeholder text. With bindCount 0,
                    ' Oracle gets ':param1' for both. SQLBase puts ':param1' in the text but
                    ' records ':1'. Oracle_OLEDB puts ':param1' in the text but records '@param1'
                    ' from Case Else. '?' providers record '@param1'.
                    Select Case provider
                        Case ProviderType.Oracle
                            paramName = ":param" & (bindCount + 1).ToString
                        Case ProviderType.SQLBase
                            paramName = ":" & (bindCount + 1).ToString
                        Case ProviderType.SYBASE, ProviderType.SQLServer_SQLCLIENT
                            paramName = "@param" & (bindCount + 1).ToString
                        Case Else
                            paramName = "@param" & (bindCount + 1).ToString
                    End Select

                    paramNames(bindCount) = paramName
                    bindCount += 1

                Else
                    'current position is a "regular" token
                    If i = 0 Then
                        'the token is the first in the statement
                        sqlStmt = currentToken
                    Else
                        'set the space bit
                        If mcTokens(i - 1).TokenType <> TokenType.TokenOperator Then
                            ' singleSpace True means the next token is glued on with no space. It
                            ' is True only when the previous token is an operator other than AND,
                            ' OR, NOT, ], *=, =*, ) or #, such as '=' or ','.
                            singleSpace = False
                        ElseIf ((mcTokens(i - 1).Text.ToUpper = "AND" OrElse mcTokens(i - 1).Text.ToUpper = "OR" _
                                OrElse mcTokens(i - 1).Text.ToUpper = "NOT") OrElse (mcTokens(i - 1).Text = "]") Or (mcTokens(i - 1).Text = "*=") Or _
                                (mcTokens(i - 1).Text = "=*") Or (mcTokens(i - 1).Text = ")") Or (mcTokens(i - 1).Text = "#")) Then
                            singleSpace = False
                        Else
                            singleSpace = True
                        End If

                        ' Identifiers get a leading space unless they follow a gluing operator, so
                        ' 'a = b' becomes 'a=b' while 'x AND y' keeps its spaces.
                        If mcTokens(i).TokenType = TokenType.TokenIdentifier Then
                            'internal spaces are ok, but still remove extra start and end spaces.
                            If singleSpace Then
                                sqlStmt = sqlStmt & currentToken
                            Else
                                sqlStmt = sqlStmt & " " & currentToken
                            End If
                        ElseIf (mcTokens(i).TokenType = TokenType.TokenOperator AndAlso _
                                (currentToken.ToUpper = "AND" Or currentToken.ToUpper = "OR" Or _
                                currentToken.ToUpper = "NOT" Or currentToken = "*=" Or currentToken = "=*")) AndAlso _
                                (mcTokens(i - 1).TokenType = TokenType.TokenIdentifier Or mcTokens(i - 1).TokenType = TokenType.TokenLiteral) Then
                            ' AND, OR, NOT and the *= / =* operators get a leading space after an
                            ' identifier or literal, so they never merge with the operand before
                            ' them.
                            sqlStmt = sqlStmt & " " & currentToken
                        ElseIf (mcTokens(i).TokenType = TokenType.TokenOperator) AndAlso (mcTokens(i - 1).TokenType = TokenType.TokenOperator) Then
                            'only all uppercase token that are identifiers should be checked against the reserved words
                            sqlStmt = sqlStmt & " " & currentToken
                        ElseIf mcTokens(i).TokenType = TokenType.TokenLiteral Then
                            'quote the content
                            If singleSpace Then
                                ' Literals go through AddIdentifier, which puts quotes back around
                                ' string data. Example with a and b as identifiers and 'x' a
                                ' string literal: 'a = 1 AND b = 'x'' is rebuilt as 'a=1 AND
                                ' b='x''.
                                AddIdentifier(mcTokens(i), currentToken, sqlStmt, False)
                            Else
                                AddIdentifier(mcTokens(i), currentToken, sqlStmt, True)
                            End If

                        Else
                            'don't mess with the text in a bracketed string..../server can take care of that
                            If currentToken.StartsWith("[") Then
                                ' A token starting with '[' gets a leading space; any other
                                ' operator or token reaching this branch is glued on.
                                sqlStmt = sqlStmt & " " & currentToken
                            Else
                                sqlStmt = sqlStmt & currentToken
                            End If

                        End If

                    End If
                End If

            Next i
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Appends a literal token, adding a leading space when AddSpace is True. String data is
    ''' wrapped in single quotes when the token's SingleQuote flag is set and in double quotes
    ''' otherwise; non-string literals are appended as is.
    ''' </summary>
    Private Sub AddIdentifier(token As SalToken, curToken As String, ByRef sqlStmt As String, AddSpace As Boolean)

        Dim spaceStr As String = ""
        If AddSpace Then
            spaceStr = " "
        End If
        If token.DataType = TokenDataType.TokenDataString Then
            Dim quote As String
            quote = """"
            If token.SingleQuote Then
                quote = "'"
            End If
            sqlStmt = sqlStmt & spaceStr & quote & curToken & quote
        Else
            sqlStmt = sqlStmt & spaceStr & curToken
        End If

    End Sub

    ''' <summary>
    ''' Same pass as the StringArray ParseBinds, but with different provider mappings, and literals
    ''' are quoted inline, always with single quotes, instead of through AddIdentifier.
    ''' </summary>
    Private Sub ParseBinds(provider As ProviderType, ByRef sqlStmt As String, ByVal bindVars As SalArray(Of String), ByVal paramNames As SalArray(Of String), ByVal ignoreRangeStart As Integer, ByVal ignoreRangeEnd As Integer)
        Dim bindCount As Integer
        Dim currentToken As String
        Dim paramName As String
        Dim i As Integer
        Dim bindVar As String = ""
        Dim singleSpace As Boolean
        Dim openParenPos As Integer

        Try

            For i = 0 To mcTokens.Count - 1

                currentToken = mcTokens(i).Text

                If (i >= ignoreRangeStart) And (i <= ignoreRangeEnd) Then
                    'current token is within an ignored range - skip it (it has been parsed already) and set the loop to skip past it
                    i = ignoreRangeEnd
                ElseIf currentToken = "'" Then
                    'part of a direct content, push out all bracket values and parse them separately
                    'ie -- 'this hostvar has a #bracketed string#' - the bracketed string can contain an Sql string in it
                    i = FindQuoteEnd(i + 1)
                ElseIf (mcTokens(i).TokenType = TokenType.TokenIdentifier) And (currentToken.StartsWith(":") AndAlso Not currentToken.StartsWith(":=")) Then
                    'current position is a bind variable (Bind variables are identified by ":" and ":=" is used for assignment in procedures / functions)

                    openParenPos = i
                    Me.PopBind(i, bindVar, i)

                    bindVars(bindCount) = bindVar
                    ' Only Oracle and Oracle_OLEDB get ':paramN' in the text; every other
                    ' provider, SQLBase included, gets '?'.
                    Select Case provider
                        Case ProviderType.Oracle, ProviderType.Oracle_OLEDB
                            'oracle uses identifiers ":0", ":1" ... for substitution
                            If openParenPos > 0 AndAlso mcTokens(openParenPos - 1).TokenType = TokenType.TokenIdentifier Then
                                sqlStmt = sqlStmt & " :param" & (bindCount + 1).ToString
                            Else
                                sqlStmt = sqlStmt & ":param" & (bindCount + 1).ToString
                            End If
                        Case Else
                            'everything else uses "?", and SQLServer should use "@" databases...
                            If openParenPos > 0 AndAlso mcTokens(openParenPos - 1).TokenType = TokenType.TokenIdentifier Then
                                sqlStmt = sqlStmt & " ?"
                            Else
                                sqlStmt = sqlStmt & "?"
                            End If
                    End Select

                    ' Oracle and SQLBase record ':paramN'; all others record '@paramN'. So SQLBase
                    ' text has '?' with name ':param1', and Oracle_OLEDB text has ':param1' with
                    ' name '@param1'.
                    Select Case provider
                        Case ProviderType.Oracle, ProviderType.SQLBase
                            paramName = ":param" & (bindCount + 1).ToString
                        Case ProviderType.SYBASE, ProviderType.SQLServer_SQLCLIENT
                            paramName = "@param" & (bindCount + 1).ToString
                        Case Else
                            paramName = "@param" & (bindCount + 1).ToString
                    End Select

                    paramNames(bindCount) = paramName
                    bindCount += 1

                Else
                    'current position is a "regular" token
                    If i = 0 Then
                        'the token is the first in the statement
                        sqlStmt = currentToken
                    Else
                        'set the space bit
                        If mcTokens(i - 1).TokenType <> TokenType.TokenOperator Then
                            singleSpace = False
                        ElseIf ((mcTokens(i - 1).Text.ToUpper = "AND" OrElse mcTokens(i - 1).Text.ToUpper = "OR" _
                                OrElse mcTokens(i - 1).Text.ToUpper = "NOT") OrElse (mcTokens(i - 1).Text = "]") Or (mcTokens(i - 1).Text = "*=") Or _
                                (mcTokens(i - 1).Text = "=*") Or (mcTokens(i - 1).Text = ")") Or (mcTokens(i - 1).Text = "#")) Then
                            singleSpace = False
                        Else
                            singleSpace = True
                        End If

                        If mcTokens(i).TokenType = TokenType.TokenIdentifier Then
                            'internal spaces are ok, but still remove extra start and end spaces.
                            If singleSpace Then
                                sqlStmt = sqlStmt & currentToken
                            Else
                                sqlStmt = sqlStmt & " " & currentToken
                            End If
                        ElseIf (mcTokens(i).TokenType = TokenType.TokenOperator AndAlso _
                                (currentToken.ToUpper = "AND" Or currentToken.ToUpper = "OR" Or _
                                currentToken.ToUpper = "NOT" Or currentToken = "*=" Or currentToken = "=*")) AndAlso _
                                (mcTokens(i - 1).TokenType = TokenType.TokenIdentifier Or mcTokens(i - 1).TokenType = TokenType.TokenLiteral) Then
                            sqlStmt = sqlStmt & " " & currentToken
                        ElseIf (mcTokens(i).TokenType = TokenType.TokenOperator) AndAlso (mcTokens(i - 1).TokenType = TokenType.TokenOperator) Then
                            'only all uppercase token that are identifiers should be checked against the reserved words
                            sqlStmt = sqlStmt & " " & currentToken
                        Else
                            ' String literals are re-quoted with single quotes whatever the
                            ' token's quote flag; a space goes before them under the same
                            ' singleSpace rule as identifiers.
                            If mcTokens(i).TokenType = TokenType.TokenLiteral Then
                                If singleSpace Then
                                    If mcTokens(i).DataType = TokenDataType.TokenDataString Then
                                        sqlStmt = sqlStmt & "'" & currentToken & "'"
                                    Else
                                        sqlStmt = sqlStmt & currentToken
                                    End If
                                Else
                                    If mcTokens(i).DataType = TokenDataType.TokenDataString Then
                                        sqlStmt = sqlStmt & " '" & currentToken & "'"
                                    Else
                                        sqlStmt = sqlStmt & " " & currentToken
                                    End If
                                End If
                            Else
                                ' Non-literal tokens in this branch, including those starting with
                                ' '[', are glued on with no space.
                                sqlStmt = sqlStmt & currentToken
                            End If

                        End If

                    End If
                End If

            Next i
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Splits a simple procedure call into its name and arguments. It works on the tokens left by
    ''' the most recent Parse or ParseIntosOnly on this instance. Example: 'p(:a, 'x', 3+1)', with 3
    ''' and 1 as numeric literals and + as an operator, gives sqlStmt 'p', bindVars a, 'x', '3+ 1'
    ''' and bindNames :param1..:param3.
    ''' </summary>
    Public Sub ParseOracleProcCall(ByRef sqlStmt As String, ByRef bindVars As StringArray, ByRef bindNames As StringArray)
        Dim count As Integer
        Dim paramEnd As Integer
        Dim paramName As String
        Dim paramValue As String
        Dim position As Integer
        Dim parmEndPos As Integer

        ' Only a leading '{' is skipped; the trailing '}' lies after the closing paren and is
        ' never read.
        If mcTokens(0).Text = "{" Then
            position = 1
        Else
            position = 0
        End If

        'build the proc call
        sqlStmt = ""
        ' Tokens up to the first '(' are joined with no separator, so a dotted name such as pkg .
        ' proc comes out as 'pkg.proc'. If there is no '(', all tokens form sqlStmt and no
        ' arguments are produced.
        Do Until position >= mcTokens.Count OrElse mcTokens(position).Text = "("
            sqlStmt = sqlStmt & mcTokens(position).Text
            position += 1
        Loop

        'add parameters
        'input parameters are strings, double quoted strings, numbers, bind variables (":xxx") or procedure bind variables (xxx)
        count = 0
        If position < mcTokens.Count Then
            position += 1
            ' parmEndPos is the ')' that matches the opening paren; an empty list '()' makes the
            ' loop below run zero times.
            parmEndPos = FindParenEnd(position)
            Do While position < parmEndPos
                ' paramEnd is the last token of the current argument, found by stopping before the
                ' next top-level ',' or ')'.
                paramEnd = FindParameterEnd(position)
                paramValue = ""
                ' Names are always ':paramN' here, whatever the provider.
                paramName = ":param" & (count + 1).ToString
                ' For an argument of several tokens, identifiers (their ":" removed) and literals are
                ' joined with a leading space, operators with no space, and string data is put back
                ' inside single quotes. The leading space is trimmed afterwards.
                If paramEnd > position Then
                    Do While position <= paramEnd
                        If mcTokens(position).TokenType = TokenType.TokenIdentifier Then
                            If mcTokens(position).Text.StartsWith(":") Then
                                'strip the identifying ":" from the name
                                paramValue = paramValue & " " & mcTokens(position).Text.Substring(1)
                            Else
                                paramValue = paramValue & " " & mcTokens(position).Text
                            End If
                        ElseIf mcTokens(position).TokenType = TokenType.TokenOperator Then
                            paramValue = paramValue & mcTokens(position).Text
                        ElseIf mcTokens(position).TokenType = TokenType.TokenLiteral Then
                            If mcTokens(position).DataType = TokenDataType.TokenDataString Then
                                paramValue = paramValue & " '" & mcTokens(position).Text & "'"
                            Else
                                paramValue = paramValue & " " & mcTokens(position).Text
                            End If
                        End If
                        position += 1
                    Loop

                    If paramValue.StartsWith(" ") Then paramValue = paramValue.Substring(1)

                Else
                    ' A single-token argument keeps only identifiers, with any ':' removed, and
                    ' literals, with strings re-quoted; a lone operator leaves the value empty.
                    If mcTokens(position).TokenType = TokenType.TokenIdentifier Then
                        If mcTokens(position).Text.StartsWith(":") Then
                            'strip the identifying ":" from the name
                            paramValue = mcTokens(position).Text.Substring(1)
                        Else
                            paramValue = mcTokens(position).Text
                        End If
                    ElseIf mcTokens(position).TokenType = TokenType.TokenLiteral Then
                        If mcTokens(position).DataType = TokenDataType.TokenDataString Then
                            paramValue = "'" & mcTokens(position).Text & "'"
                        Else
                            'raw numeric identifier
                            paramValue = mcTokens(position).Text
                        End If

                    End If
                End If

                ' Every argument adds one entry to each list, so bindVars and bindNames stay the
                ' same length.
                bindVars(count) = paramValue
                bindNames(count) = paramName
                count += 1
                ' paramEnd + 1 is the ',' or closing ')', so + 2 lands on the first token of the
                ' next argument.
                position = paramEnd + 2
            Loop

        End If

    End Sub


    ''' <summary>
    ''' Mirrors the StringArray ParseOracleProcCall for SalArray lists.
    ''' </summary>
    Public Sub ParseOracleProcCall(ByRef sqlStmt As String, ByRef bindVars As SalArray(Of String), ByRef bindNames As SalArray(Of String))
        Dim count As Integer
        Dim paramEnd As Integer
        Dim paramName As String
        Dim paramValue As String
        Dim position As Integer
        Dim parmEndPos As Integer

        If mcTokens(0).Text = "{" Then
            position = 1
        Else
            position = 0
        End If

        'build the proc call
        sqlStmt = ""
        Do Until position >= mcTokens.Count OrElse mcTokens(position).Text = "("
            sqlStmt = sqlStmt & mcTokens(position).Text
            position += 1
        Loop

        'add parameters
        'input parameters are strings, double quoted strings, numbers, bind variables (":xxx") or procedure bind variables (xxx)
        count = 0
        If position < mcTokens.Count Then
            position += 1
            parmEndPos = FindParenEnd(position)
            Do While position < parmEndPos
                paramEnd = FindParameterEnd(position)
                paramValue = ""
                paramName = ":param" & (count + 1).ToString
                If paramEnd > position Then
                    Do While position <= paramEnd
                        If mcTokens(position).TokenType = TokenType.TokenIdentifier Then
                            If mcTokens(position).Text.StartsWith(":") Then
                                'strip the identifying ":" from the name
                                paramValue = paramValue & " " & mcTokens(position).Text.Substring(1)
                            Else
                                paramValue = paramValue & " " & mcTokens(position).Text
                            End If
                        ElseIf mcTokens(position).TokenType = TokenType.TokenOperator Then
                            paramValue = paramValue & mcTokens(position).Text
                        ElseIf mcTokens(position).TokenType = TokenType.TokenLiteral Then
                            If mcTokens(position).DataType = TokenDataType.TokenDataString Then
                                paramValue = paramValue & " '" & mcTokens(position).Text & "'"
                            Else
                                paramValue = paramValue & " " & mcTokens(position).Text
                            End If
                        End If
                        position += 1
                    Loop

                    If paramValue.StartsWith(" ") Then paramValue = paramValue.Substring(1)

                Else
                    If mcTokens(position).TokenType = TokenType.TokenIdentifier Then
                        If mcTokens(position).Text.StartsWith(":") Then
                            'strip the identifying ":" from the name
                            paramValue = mcTokens(position).Text.Substring(1)
                        Else
                            paramValue = mcTokens(position).Text
                        End If
                    ElseIf mcTokens(position).TokenType = TokenType.TokenLiteral Then
                        If mcTokens(position).DataType = TokenDataType.TokenDataString Then
                            paramValue = "'" & mcTokens(position).Text & "'"
                        Else
                            'raw numeric identifier
                            paramValue = mcTokens(position).Text
                        End If

                    End If
                End If

                bindVars(count) = paramValue
                bindNames(count) = paramName
                count += 1
                position = paramEnd + 2
            Loop

        End If

    End Sub


    ''' <summary>
    ''' Reads a bind starting at startPos and returns its name without ':' plus the index of its
    ''' last token. Dotted parts, a bracketed part and a '#' followed by a number are kept.
    ''' Examples: ':rec . field' gives 'rec.field', ':arr [ 1 ]' gives 'arr[1]', ':x # 2' gives
    ''' 'x#2'.
    ''' </summary>
    Private Sub PopBind(ByVal startPos As Integer, ByRef bindValue As String, ByRef endPos As Integer)
        Dim loopIt As Integer
        Dim token As SalToken
        bindValue = ""
        loopIt = startPos
        Do While loopIt < mcTokens.Count
            token = DirectCast(mcTokens(loopIt), SalToken)
            ' Every identifier starting with ':' adds its text minus the colon; callers always
            ' start on such a token.
            If token.TokenType = TokenType.TokenIdentifier AndAlso token.Text.StartsWith(":") Then
                bindValue = bindValue & token.Text.Substring(1)
            ElseIf token.Text = "." Then
                bindValue = bindValue & token.Text
            ElseIf token.Text = "[" Then
                ' The bracket and everything through its matching ']' are copied token by token;
                ' FindBracketEnd gets the index just after '['.
                bindValue = bindValue & token.Text
                loopIt += 1
                Dim endBracket As Integer = FindBracketEnd(loopIt)
                Do While loopIt <= endBracket And loopIt < mcTokens.Count
                    bindValue = bindValue & mcTokens(loopIt).Text
                    loopIt += 1
                Loop
                ' Steps back onto the ']' so the shared increment below moves past it.
                loopIt -= 1
            ElseIf mcTokens(loopIt - 1).Text = "." Then
                ' Any token right after a '.' is a member name and is appended, even when it has
                ' no ':'.
                bindValue = bindValue & token.Text
            ElseIf mcTokens(loopIt).Text = "#" AndAlso (loopIt < mcTokens.Count - 1 AndAlso IsNumeric(mcTokens(loopIt + 1).Text)) Then
                bindValue = bindValue & "#" & mcTokens(loopIt + 1).Text
                loopIt += 1
            Else
                ' Any other token ends the bind; loopIt then points one past it, hence endPos =
                ' loopIt - 1.
                Exit Do
            End If
            loopIt += 1
        Loop
        endPos = loopIt - 1

    End Sub

    ''' <summary>
    ''' Returns the index of the first token equal to keyWord, or -1. Quoted, bracketed and
    ''' parenthesized spans are jumped over, so matches inside them are ignored.
    ''' </summary>
    Private Function FindNextKeyword(ByVal keyWord As String, ByVal startPos As Integer) As Integer
        Dim loopIt As Integer
        loopIt = startPos
        Do While loopIt < mcTokens.Count
            ' Only the token text is upper-cased, so keyWord must be passed in upper case.
            If mcTokens(loopIt).Text.ToUpper = keyWord Then
                Return loopIt
            ElseIf mcTokens(loopIt).Text = "'" Then
                loopIt = FindQuoteEnd(loopIt + 1)
            ElseIf mcTokens(loopIt).Text = "[" Then
                loopIt = FindBracketEnd(loopIt + 1)
            ElseIf mcTokens(loopIt).Text = "(" Then
                loopIt = FindParenEnd(loopIt + 1)
            End If
            loopIt += 1
        Loop

        Return -1

    End Function

    ''' <summary>
    ''' Returns the index of the next lone quote token at or after startPos.
    ''' </summary>
    Private Function FindQuoteEnd(ByVal startPos As Integer) As Integer
        Dim loopIt As Integer
        Dim quoteEnd As Integer
        loopIt = startPos
        Do While loopIt < mcTokens.Count
            If mcTokens(loopIt).Text = "'" Then
                quoteEnd = loopIt
                Exit Do
            Else
                loopIt += 1
            End If
        Loop

        ' quoteEnd starts at 0, so 0 comes back when no closing quote token follows.
        Return quoteEnd

    End Function


    ''' <summary>
    ''' Returns the index of the ']' closing a bracket whose '[' is just before startPos, or 0 if
    ''' none is found. Quotes and parens inside are jumped over so a ']' within them does not count.
    ''' </summary>
    Private Function FindBracketEnd(ByVal startPos As Integer) As Integer
        Dim bracketLevel As Integer
        Dim bracketEnd As Integer
        'skip everything until the first matching "]"
        Dim loopIt As Integer
        loopIt = startPos
        Do While loopIt < mcTokens.Count
            If mcTokens(loopIt).Text = "]" Then
                If bracketLevel > 0 Then
                    bracketLevel -= 1
                Else
                    bracketEnd = loopIt
                    Exit Do
                End If
            ElseIf mcTokens(loopIt).Text = "[" Then
                ' A nested '[' is handled by recursing and jumping to the inner ']', so the first
                ' ']' seen at this level is the match.
                loopIt = FindBracketEnd(loopIt + 1)
            ElseIf mcTokens(loopIt).Text = "(" Then
                loopIt = FindParenEnd(loopIt + 1)
            ElseIf mcTokens(loopIt).Text = "'" Then
                loopIt = FindQuoteEnd(loopIt + 1)
            End If
            loopIt += 1
        Loop
        Return bracketEnd


    End Function

    ''' <summary>
    ''' Returns the index of the ')' closing the paren just before startPos, or 0 if none is found.
    ''' Nested parens, brackets and quotes are jumped over by recursion, so only a ')' at this level
    ''' ends the search.
    ''' </summary>
    Private Function FindParenEnd(ByVal startPos As Integer) As Integer
        Dim parenEnd As Integer
        Dim parenLevel As Integer
        'skip to the end of the parameter list, keeping track of parens within the list
        Dim loopIt As Integer
        loopIt = startPos
        Do While loopIt < mcTokens.Count
            If mcTokens(loopIt).Text = ")" Then
                If parenLevel > 0 Then
                    parenLevel -= 1
                Else
                    parenEnd = loopIt
                    Exit Do
                End If
            ElseIf mcTokens(loopIt).Text = "(" Then
                loopIt = FindParenEnd(loopIt + 1)
            ElseIf mcTokens(loopIt).Text = "[" Then
                loopIt = FindBracketEnd(loopIt + 1)
            ElseIf mcTokens(loopIt).Text = "'" Then
                loopIt = FindQuoteEnd(loopIt + 1)
            End If
            loopIt += 1
        Loop

        Return parenEnd

    End Function

    ''' <summary>
    ''' Returns the first '(' at or after startPos, or -1, with no skipping of quotes or brackets.
    ''' </summary>
    Private Function FindParenStart(ByVal startPos As Integer) As Integer
        Dim loopIt As Integer

        loopIt = startPos
        Do While loopIt < mcTokens.Count
            If mcTokens(loopIt).Text = "(" Then
                Return loopIt
            End If
            loopIt += 1
        Loop

        Return -1

    End Function

    ''' <summary>
    ''' Returns the last token of the argument starting at startPos, stopping before the first ','
    ''' or ')' at this level. Example: in '3 + 1 )' starting at 3, the ')' is reached and the '1' is
    ''' returned. Parens, brackets and quotes inside the argument are jumped over.
    ''' </summary>
    Private Function FindParameterEnd(ByVal startPos As Integer) As Integer
        Dim loopIt As Integer

        loopIt = startPos
        Do While loopIt < mcTokens.Count
            If mcTokens(loopIt).Text = "[" Then
                loopIt = FindBracketEnd(loopIt + 1)
            ElseIf mcTokens(loopIt).Text = "(" Then
                loopIt = FindParenEnd(loopIt + 1)
            ElseIf mcTokens(loopIt).Text = "'" Then
                loopIt = FindQuoteEnd(loopIt + 1)
            ElseIf mcTokens(loopIt).Text = "," Or mcTokens(loopIt).Text = ")" Then
                ' The delimiter itself is excluded, which ParseOracleProcCall relies on when it
                ' steps paramEnd + 2.
                Return loopIt - 1
            End If
            loopIt += 1
        Loop

        'getting here means that the last parameter is the final one
        Return mcTokens.Count - 1

    End Function


End Class
