/*
 * Splits an input line into tokens one at a time. A Tokenize call reads the token that starts at a
 * given position, stores its kind, data type and text in this object's properties, and sets
 * lEndPos past it. The first character decides the path: operator characters are handled inline,
 * while letters, digits and quotes go through TokenizeNonOperator to the identifier,
 * number/date/hex and string readers. Those readers pass back the text and the count of characters
 * consumed through ref parameters. Tokenize copies the results to the properties only when the
 * reader succeeds, so a failed call leaves the previous token in place. Literal text may be
 * rewritten on the way, as with string escapes and a trailing decimal point.
 */
using System;
using System.Globalization;
using System.Text.RegularExpressions;

namespace Elmerio.TD.Compiler.Typhoon
{
    public class Token
    {
        //* ANSI values for relevant characters

        const int ANSI_0 = 48;
        const int ANSI_9 = 57;
        const int ANSI_UPPER_A = 65;
        const int ANSI_LOWER_A = 97;
        const int ANSI_UPPER_F = 70;
        const int ANSI_LOWER_F = 102;
        const int ANSI_DOT = 46;
        const char STR_QUOTE = '"';     //* internal standard is double quote
        const char STR_SINGLEQUOTE = '\'';
        const char STR_DOT = '.';

        /// <summary>
        /// Members start at 1, so a Token whose TokenType was never set holds 0, and ToString
        /// reports that as "Missing Token Type".
        /// </summary>
        public enum SalTokenType
        {
            TokenOperator = 1,
            TokenLiteral = 2,
            TokenIdentifier = 3,
            TokenComment = 4
        }

        /// <summary>
        /// TokenType, DataType and Text are written together by Tokenize, and only when it
        /// succeeds, so they always describe the last token read.
        /// </summary>
        public SalTokenType TokenType { get; set; }

        public string Text { get; set; }

        public TokenDataType DataType { get; set; }

        //* Hex literal prefix
        const string gstrHexLitPrefix = "0x";

        #region public Functions

        #region Input / Output

        /// <summary>
        /// Reads one token at lStartPos and, on success, stores it and sets lEndPos to lStartPos
        /// plus the characters consumed, so the caller passes lEndPos as the next start. Whitespace
        /// is not skipped: a space reaches TokenizeNonOperator, matches none of its cases, and the
        /// call returns false with nothing changed. When lStartPos is at or past the input length,
        /// the call returns true but leaves the properties and lEndPos untouched, so end of input
        /// is not signalled by the return value.
        /// </summary>
        public bool Tokenize(string strInput, int lStartPos, ref int lEndPos)
        {
            SalTokenType eTokenType;
            TokenDataType eTokenDataType;
            string strTokenText = null;
            char chr;
            int lAdvanceBy;
            int lTextLen;
            int lCurrPos;
            bool blnGood;

            lTextLen = strInput.Length;
            lCurrPos = lStartPos;
            blnGood = true;
            if (lTextLen > lStartPos)
            {
                // These defaults, together with the one-character text and lAdvanceBy of 1 below,
                // are the result for every operator case that changes nothing.
                eTokenType = SalTokenType.TokenOperator;
                eTokenDataType = TokenDataType.TokenDataNone;

                chr = strInput[lCurrPos];
                strTokenText = chr.ToString();
                lAdvanceBy = 1;

                // Only the first character is examined here. Each case either accepts it as an
                // operator, extends it by one character of lookahead, or hands off to a helper.
                switch (chr)
                {
                    case '#':
                    case '&':
                    case '(':
                    case ')':
                    case '*':
                    case '+':
                    case ',':
                    case '-':
                    case '/':
                    case '=':
                    case '[':
                    case ']':
                        break;

                    // "<=" is read as one two-character token. A '<' followed by anything else, or
                    // at the end of the input, stays a one-character operator, and the '>' case
                    // follows the same rule.
                    case '<':
                        if (lCurrPos + 1 < lTextLen)
                        {
                            if (strInput[lCurrPos + 1] == '=')
                            {
                                strTokenText = strInput.Substring(lCurrPos, 2);
                                lAdvanceBy = 2;
                            }
                        }
                        break;

                    case '>':
                        if (lCurrPos + 1 < lTextLen)
                        {
                            if (strInput[lCurrPos + 1] == '=')
                            {
                                strTokenText = strInput.Substring(lCurrPos, 2);
                                lAdvanceBy = 2;
                            }
                        }
                        break;

                    case '.':
                        // A '.' as the last character of the input is a plain dot operator.
                        int ansi = lCurrPos + 1 < lTextLen ? Tokenizer.Asc(strInput[lCurrPos + 1]) : 0;
                        // A dot followed by a digit starts a literal such as ".5". TokenizeNumber
                        // is given the dot's position, finds no leading digits, consumes the dot
                        // and the digit, and returns ".5" as a decimal with lAdvanceBy 2.
                        if (ansi >= ANSI_0 && ansi <= ANSI_9)
                        {
                            blnGood = TokenizeNumber(strInput, ref eTokenDataType, lCurrPos, ref lAdvanceBy, ref strTokenText);
                            eTokenType = SalTokenType.TokenLiteral;
                        }
                        else if (ansi == ANSI_DOT) //* .. operator
                        {
                            strTokenText = "..";
                            lAdvanceBy = 2;
                        }
                        else
                        {
                            strTokenText = ".";
                            lAdvanceBy = 1;
                        }
                        break;

                    // "!=" is an operator. Any other '!' starts a comment that runs to the end of
                    // the input.
                    case '!':
                        if (strInput.Length > lCurrPos + 1)
                        {
                            if (strInput[lCurrPos + 1] == '=')
                            {
                                strTokenText = "!=";
                                lAdvanceBy = 2;
                                break;
                            }
                        }    //* comment
                        // The comment text leaves out the '!' itself, and a trailing '!' gives an
                        // empty comment. lAdvanceBy makes lEndPos the input length plus one: for
                        // "a!xy" at position 1 the text is "xy", lAdvanceBy is 4 and lEndPos is 5.
                        strTokenText = strInput.Substring(lCurrPos + 1, lTextLen - lCurrPos - 1);
                        eTokenType = SalTokenType.TokenComment;
                        eTokenDataType = TokenDataType.TokenDataNone;
                        lAdvanceBy = lTextLen - lCurrPos + 1;
                        break;

                    // A lone '|' stays a one-character operator; only "||" is read as two.
                    case '|':
                        if (lCurrPos + 1 >= lTextLen)
                            break;
                        if (strInput[lCurrPos + 1] != '|')
                            break;
                        strTokenText = "||";
                        lAdvanceBy = 2;
                        break;

                    // Letters, '_', digits and quotes are read by helpers. Any other character
                    // makes the helper return false.
                    default:
                        blnGood = TokenizeNonOperator(strInput, ref eTokenType, ref eTokenDataType, ref strTokenText, lCurrPos, ref lAdvanceBy);
                        break;
                }
                // Helpers write only into locals. A failed helper, such as one given an
                // unterminated string, therefore leaves the previous token's properties and
                // lEndPos unchanged.
                if (blnGood)
                {
                    TokenType = eTokenType;
                    DataType = eTokenDataType;
                    Text = strTokenText;
                    lEndPos = lCurrPos + lAdvanceBy;
                }
            }
            return blnGood;
        }

        #endregion Input /Ouput

        /// <summary>
        /// Formats the token for display according to its type. String literals are wrapped in
        /// double quotes, other literal text is shown as stored, and an operator's data type is
        /// ignored.
        /// </summary>
        public override string ToString()
        {
            string buffer;
            if (TokenType == SalTokenType.TokenOperator)
            {
                buffer = "Operator:    " + Text;
            }
            else
            {
                if (TokenType == SalTokenType.TokenLiteral)
                {
                    switch (DataType)
                    {
                        // A literal with no data type set lands here. This includes a "0x" prefix
                        // with no hex digits after it, which TokenizeNumberDateLiteral leaves
                        // untyped.
                        case TokenDataType.TokenDataNone:
                            buffer = "Missing Data Type";
                            break;

                        case TokenDataType.TokenDatastring:
                            buffer = "Literal(str): \"" + Text + "\"";
                            break;

                        case TokenDataType.TokenDataint:
                            buffer = "Literal(int): " + Text;
                            break;

                        case TokenDataType.TokenDataDecimal:
                            buffer = "Literal(dec): " + Text;
                            break;

                        case TokenDataType.TokenDataHex:
                            buffer = "Literal(hex): " + Text;
                            break;

                        case TokenDataType.TokenDataDate:
                            buffer = "Literal(dte): " + Text;
                            break;

                        case TokenDataType.TokenDataFloat:
                            buffer = "Literal(flt): " + Text;
                            break;

                        default:
                            buffer = "Invalid data type";
                            break;
                    }
                }
                else
                {
                    if (TokenType == SalTokenType.TokenIdentifier)
                    {
                        buffer = "Identifier:   " + Text;
                    }
                    else
                    {
                        if (TokenType == SalTokenType.TokenComment)
                        {
                            buffer = "Comment:      " + Text;
                        }
                        else
                        {
                            buffer = "Missing Token Type";
                        }
                    }
                }
            }
            return buffer;
        }

        #endregion public Functions

        #region Private support functions

        #region Tokenization support

        /// <summary>
        /// Chooses a reader by the first character. A letter, '_' or U+21D4 (per IsChar) starts an
        /// identifier, an ASCII digit starts a number, date or hex literal, and a single or double
        /// quote starts a string. Any other character leaves blnGood false. The literal type is set
        /// after the reader returns, even if it fails, but Tokenize discards it in that case.
        /// </summary>
        private bool TokenizeNonOperator(string strInput,
                                         ref SalTokenType eTokenType,
                                         ref TokenDataType eTokenDataType,
                                         ref string strTokenText,
                                         int lStartPos,
                                         ref int lAdvanceBy)
        {
            char chr;
            bool blnGood = false;

            chr = strInput[lStartPos];

            if (IsChar(chr) || chr == '_')
            {
                blnGood = TokenizeIdentifier(strInput, ref eTokenType, ref eTokenDataType, ref strTokenText, lStartPos, ref lAdvanceBy);
            }
            else
            {
                if (IsDigit(chr))
                {
                    blnGood = TokenizeNumberDateLiteral(strInput, ref eTokenDataType, ref lStartPos, ref lAdvanceBy, ref strTokenText);
                    eTokenType = SalTokenType.TokenLiteral;
                }
                else
                {
                    // Both quote styles give the same string data type; they differ only in which
                    // character closes the string.
                    if (chr == '\'')
                    {
                        blnGood = TokenizestringLiteralCS(strInput, lStartPos, ref lAdvanceBy, ref strTokenText, STR_SINGLEQUOTE);
                        eTokenType = SalTokenType.TokenLiteral;
                        eTokenDataType = TokenDataType.TokenDatastring;
                    }
                    else
                    {
                        if (chr == '"')
                        {
                            blnGood = TokenizestringLiteralCS(strInput, lStartPos, ref lAdvanceBy, ref strTokenText, STR_QUOTE);
                            eTokenType = SalTokenType.TokenLiteral;
                            eTokenDataType = TokenDataType.TokenDatastring;
                        }
                    }
                }
            }
            return blnGood;
        }

        /*******************************************************************************
        'Function:     TokenizestringLiteral
        '
        'Description:  Reads in a string literal from input.
        '              Handles embedded escaped quotes.
        '              Missing this function will cause the extra tokens at the end of string error
        '              when the function is compiled.
        '******************************************************************************/
        private bool TokenizestringLiteralCS(string strInput,
                                              int lStartPos,
                                              ref int lAdvanceBy,
                                              ref string strTokenText,
                                              char stringType)
        {
            int lCurrPos;
            bool blnDone;
            int lTokenStart;  //the first char not copied yet
            bool wasEscapedChar;

            bool blnGood = false;

            // lTokenStart marks the first character not yet copied. Text is built by appending
            // segments whenever a character must be dropped or rewritten, and the rest is appended
            // after the closing quote. Neither quote becomes part of the text.
            lCurrPos = lStartPos;
            lTokenStart = lCurrPos + 1;
            wasEscapedChar = false;
            strTokenText = "";
            do
            {
                lCurrPos++;
                // An unterminated string stops at the end of the input and fails.
                if (lCurrPos >= strInput.Length) break;
                char lookingAt = strInput[lCurrPos];

                switch (lookingAt)
                {
                    case '"':
                    case '\'':
                        // An unescaped quote that matches the opening one ends the string. An
                        // unescaped double quote inside a single-quoted string is rewritten as
                        // backslash plus double quote, so 'a"b' gives the text a\"b. A single
                        // quote inside a double-quoted string, and any escaped quote, is kept as
                        // written, backslash included.
                        if (!wasEscapedChar)
                        {
                            if (lookingAt == stringType)
                            {
                                blnGood = true;
                            }
                            else if (lookingAt == '"')
                            {
                                strTokenText += strInput.Substring(lTokenStart, lCurrPos - lTokenStart) + "\\\"";
                                lTokenStart = lCurrPos + 1;
                            }
                        }
                        wasEscapedChar = false;
                        break;

                    // Backslashes toggle the escape state, so a doubled backslash stays in the
                    // text as two backslashes and escapes nothing.
                    case '\\':
                        if (wasEscapedChar) //embedded \
                        {
                            wasEscapedChar = false;
                        }
                        else //backslash
                        {
                            wasEscapedChar = true;
                        }
                        break;

                    default:
                        // A backslash before any other character is dropped and the character is
                        // kept. For "a\nb", "a" is appended, then 'n', then "b" after the closing
                        // quote, giving the text anb with lAdvanceBy 6.
                        if (wasEscapedChar)
                        {
                            strTokenText += strInput.Substring(lTokenStart, lCurrPos - lTokenStart - 1) + lookingAt; // -1 to skip over the escaping backslash
                            lTokenStart = lCurrPos + 1;
                        }
                        wasEscapedChar = false;
                        break;
                }
                // The loop ends only on the closing quote, or through the break above at end of
                // input with blnGood false.
                blnDone = blnGood;
            } while (blnDone == false);

            if (blnGood)
            {
                strTokenText += strInput.Substring(lTokenStart, lCurrPos - lTokenStart);
                // lCurrPos is on the closing quote, so both quotes are counted: for "ab" starting
                // at 0, lAdvanceBy is 3 - 0 + 1 = 4.
                lAdvanceBy = (lCurrPos - lStartPos) + 1;
            }
            return blnGood;
        }

        /*******************************************************************************
        'Function:     TokenizeNumberDateLiteral
        '
        'Description:  Reads in a number or date literal from input.
        '
        '******************************************************************************/

        private bool TokenizeNumberDateLiteral(string strInput,
                                                ref TokenDataType eTokenDataType,
                                                ref int lStartPos,
                                                ref int lAdvanceBy,
                                                ref string strTokenText)
        {
            bool blnGood;
            int lDigitCount = 0;

            // The checks run in this order: date shape first, then the 0x prefix, then a plain
            // number. lStartPos is passed by reference but is not changed here.
            blnGood = true;

            // A datetime literal is tokenized to its full precision
            if (strInput.Length > lStartPos + 9 && Regex.IsMatch(strInput.Substring(lStartPos, 10), @"\d{4}-\d{2}-\d{2}"))
            {
                // The checks here run on Substring lengths of 9 and 7, and the length tests
                // ensure those characters are present.
                if (strInput.Length >= lStartPos + 10 + 9 && Regex.IsMatch(strInput.Substring(lStartPos + 10, 9), @"-\d{2}.\d{2}.\d{2}"))
                {
                    // The three tests accept text shaped dddd-dd-dd (10 characters),
                    // dddd-dd-dd-dd.dd.dd (19), or that followed by any character and six digits
                    // (26), where d is a digit and each dot in the time part may be any character.
                    // Only the shape is checked, not whether the values form a real date.
                    if (strInput.Length >= lStartPos + 10 + 9 + 7 && Regex.IsMatch(strInput.Substring(lStartPos + 19, 7), @".\d{6}"))
                    {
                        // complete format - consume the dot as well
                        lAdvanceBy = 26;
                    }
                    else
                    {
                        lAdvanceBy = 19;
                    }
                }
                else
                {
                    lAdvanceBy = 10;
                }
                // Anything after the matched length, even further digits, is left for the next
                // token.
                eTokenDataType = TokenDataType.TokenDataDate;
                strTokenText = strInput.Substring(lStartPos, lAdvanceBy);
            }
            else if (strInput.Length - lStartPos >= 2 &&
                strInput.Substring(lStartPos, 2).Equals(gstrHexLitPrefix, StringComparison.OrdinalIgnoreCase))
            {
                // Hex number e.g. 0x123 - prefix is case insensitive
                EatHex(ref strInput, lStartPos + 2, ref lDigitCount);
                // With no hex digit after the prefix, the type, length and text stay as Tokenize
                // set them while blnGood stays true. So "0x" alone comes back as the literal "0"
                // with one character consumed and no data type.
                if (lDigitCount > 0)
                {
                    eTokenDataType = TokenDataType.TokenDataHex;
                    lAdvanceBy = gstrHexLitPrefix.Length + lDigitCount;
                    // The prefix is stored in lower case whatever the input, so "0XfF" becomes
                    // "0xfF" with lAdvanceBy 4.
                    strTokenText = gstrHexLitPrefix + strInput.Substring(lStartPos + 2, lDigitCount);
                }
            }
            else
            {
                blnGood = TokenizeNumber(strInput, ref eTokenDataType, lStartPos, ref lAdvanceBy, ref strTokenText);
            }

            return blnGood;
        }

        /*******************************************************************************
        'Function:     TokenizeNumber
        '
        'Description:  Reads in a number from input
        '              Literals can be any of these formats:
        '                1234         - integer data type
        '                12.34        - decimal data type
        '                .1234        - decimal data type
        '                1234.        - decimal data type (D converted to 1234.0)
        '                123E10       - float data type (converted to type double)
        '                1234e-1      - float data type (converted to type double)
        '                1234.e-1     - float data type (converted to type double)
        '
        '******************************************************************************/

        private bool TokenizeNumber(string strInput,
                                     ref TokenDataType eTokenDataType,
                                     int lStartPos,
                                     ref int lAdvanceBy,
                                     ref string strTokenText)
        {
            int lDigitCount = 0;
            int lCurrPos;
            int lEEstart;
            char chrSign;
            // True if there are no numbers following a decimal point
            bool terminateWithZero = false;

            // The token starts as an integer. It becomes decimal on a dot and float on an exponent
            // with digits, and the float type wins when both appear.
            eTokenDataType = TokenDataType.TokenDataint;

            // get the numbers before the dot if there are any
            EatDigits(strInput, lStartPos, ref lDigitCount);
            lCurrPos = lStartPos + lDigitCount;

            // look for a decimal
            if (lCurrPos < strInput.Length && strInput[lCurrPos] == '.')
            {
                // eat the dot and the digits following it
                lCurrPos++;
                // lDigitCount is reused and now counts only the digits after the dot, so lCurrPos
                // ends just past them.
                EatDigits(strInput, lCurrPos, ref lDigitCount);
                lCurrPos += lDigitCount;
                // "1234." becomes "1234.0" further down. The same flag also covers "1234.e-1",
                // which becomes "1234.0e-1".
                if (lDigitCount == 0) terminateWithZero = true;
                eTokenDataType = TokenDataType.TokenDataDecimal;
            }

            // look for an exponential to expand as SAL script cannot parse .NET decimal exponential notation
            if (lCurrPos < strInput.Length && Char.ToUpper(strInput[lCurrPos], CultureInfo.InvariantCulture) == 'E')
            {
                // save off where the E is for later. Just incase it wasn't really an E
                lEEstart = lCurrPos;
                lCurrPos++;

                // get the sign or fall through. At this point, we're only facing 3 possibilities:
                //      1) it was an e/E and not a literal at all. i.e. 123element, in which case the token
                //          has already ended at the end of the eatDigits()
                //      2) it was an optionally signed exponent:    123e+2, 123e-2, 123e2
                //      3) they did something stupid like 123e+-2, but that gets caught next.

                int lCurrPos2 = lEEstart + 1;
                // Input that ends in E has no character after it, so no exponent is read.
                chrSign = lCurrPos2 < strInput.Length ? strInput[lCurrPos2] : ' ';
                if (chrSign == '-' || chrSign == '+')
                {
                    lCurrPos2 = lCurrPos2 + 1;
                }
                EatDigits(strInput, lCurrPos2, ref lDigitCount);
                // Without exponent digits the token ends before the E. So "123element" is the
                // integer 123, "123e+" also gives 123, and the rest is left for later tokens.
                if (lDigitCount == 0)
                {    // No digits after E lAdvanceBy determines everything else.
                    lCurrPos = lEEstart; // Restore to where the E was.
                }
                else
                {
                    // For "123E10" the exponent digits start at position 4 and two are read. The
                    // token is "123E10" of type float, with lAdvanceBy 6.
                    lCurrPos = lCurrPos2 + lDigitCount;
                    // token format changed when was float changes into double
                    eTokenDataType = TokenDataType.TokenDataFloat;
                }
            }
            // lAdvanceBy is measured before the zero is inserted. For "1234." it is 5 while the
            // text becomes "1234.0", and "1234.e-1" consumes 8 characters and becomes "1234.0e-1".
            lAdvanceBy = lCurrPos - lStartPos;
            strTokenText = strInput.Substring(lStartPos, lAdvanceBy);

            // Hack to get around the 1234. parsing quirk in the .net compiler.
            if (terminateWithZero) strTokenText = strTokenText.Insert(strTokenText.IndexOf(STR_DOT) + 1, "0");

            // This always succeeds. Callers start it on a digit or on a dot followed by a digit,
            // so at least one character is consumed.
            return true;
        }

        /*******************************************************************************
        'Function:     TokenizeIdentifier
        '
        'Description:  Reads in an Identifier
        '              Identifiers are any legal identifier per the SAL Language
        '              spec inc. the now NON-Reserved operators.
        '******************************************************************************/

        private bool TokenizeIdentifier(string strInput,
                                         ref SalTokenType eTokenType,
                                         ref TokenDataType eTokenDataType,
                                         ref string strTokenText,
                                         int lStartPos,
                                         ref int lAdvanceBy)
        {
            int lCurrPos;
            char chrLookahead;
            long lTextLen;
            bool blnAtEnd = false;
            bool blnBreakout = false;

            lTextLen = strInput.Length;
            lCurrPos = lStartPos;

            // The caller already accepted the first character, so scanning starts at the next one
            // and continues while IsAlphaNumeric or '_' holds.
            do
            {
                lCurrPos++;
                if (lCurrPos < lTextLen)
                {
                    chrLookahead = strInput[lCurrPos];
                    blnBreakout = !(IsAlphaNumeric(chrLookahead) ||
                                                       chrLookahead == '_');
                }
                else
                {
                    blnAtEnd = true;
                }
            } while ((blnAtEnd || blnBreakout) == false);

            // lCurrPos is on the first character that does not belong, or at the end of the input,
            // so the text runs from lStartPos up to it.
            lAdvanceBy = lCurrPos - lStartPos;
            strTokenText = strInput.Substring(lStartPos, lAdvanceBy);
            string upperTokenText;
            // new is a case-sensitive reserved word
            if (strTokenText != "new")
            {
                upperTokenText = strTokenText.ToUpper(CultureInfo.InvariantCulture);
            }
            else
            {
                upperTokenText = strTokenText;
            }
            // AND, OR and NOT match in any case, so "and" is an operator. "New" is upper-cased to
            // "NEW", which is not listed, so it becomes an identifier. The text keeps its original
            // case either way, and the data type is left as the caller set it.
            switch (upperTokenText)
            {
                case "AND":
                case "OR":
                case "NOT":
                case "new":
                    eTokenType = SalTokenType.TokenOperator;
                    break;
                default:
                    eTokenType = SalTokenType.TokenIdentifier;
                    break;
            }
            return true;
        }

        /// <summary>
        /// Counts the hex digits from lStartPos and puts that count in lAdvanceBy. Past the
        /// end, the count is 0.
        /// </summary>
        private bool EatHex(ref string strInput,
                             int lStartPos,
                             ref int lAdvanceBy)
        {
            int lCurrPos;
            bool blnDone = false;
            long lTextLen;
            int ansi;

            lTextLen = strInput.Length;
            lCurrPos = lStartPos;

            // Characters are matched by comparing Tokenizer.Asc values with the ANSI_ digit and
            // A-F/a-f ranges. Scanning stops at the first other character or at the end of input,
            // and the count goes into lAdvanceBy, where callers pass their digit counter.
            while (blnDone == false && lCurrPos < lTextLen)
            {
                ansi = Tokenizer.Asc(strInput[lCurrPos]);
                if (ansi >= ANSI_0 && ansi <= ANSI_9)
                {
                    lCurrPos++;
                    if (lCurrPos >= lTextLen)
                    { blnDone = true; }
                }
                else if (ansi >= ANSI_UPPER_A && ansi <= ANSI_UPPER_F)
                {
                    lCurrPos++;
                    if (lCurrPos >= lTextLen)
                    { blnDone = true; }
                }
                else if (ansi >= ANSI_LOWER_A && ansi <= ANSI_LOWER_F)
                {
                    lCurrPos++;
                    if (lCurrPos >= lTextLen)
                    { blnDone = true; }
                }
                else
                {
                    blnDone = true;
                }
            }
            lAdvanceBy = lCurrPos - lStartPos;
            return true;
        }

        /// <summary>
        /// Writes into lAdvanceBy the length of the run of digits in the ANSI_0 to ANSI_9 range
        /// that starts at lStartPos. The count is 0 when lStartPos is at or past the end or not on
        /// a digit. Callers pass lDigitCount and add it to their own position, and the method
        /// always returns true.
        /// </summary>
        private bool EatDigits(string strInput,
                                int lStartPos,
                                ref int lAdvanceBy)
        {
            int lCurrPos;
            bool blnDone = false;
            long lTextLen;

            lTextLen = strInput.Length;
            lCurrPos = lStartPos;
            do
            {
                if (lCurrPos < lTextLen)
                {
                    int ansi = Tokenizer.Asc(strInput[lCurrPos]);
                    if (ansi >= ANSI_0 && ansi <= ANSI_9)
                    {
                        lCurrPos++;
                    }
                    else
                    {
                        blnDone = true;
                    }
                }
                else
                {
                    blnDone = true;
                }
            } while (!blnDone);
            lAdvanceBy = lCurrPos - lStartPos;
            return true;
        }

        #endregion Tokenization support

        private static bool IsChar(char chr)
        {
            // An identifier can start with a letter or U+21D4. IsDigit accepts only ASCII digits,
            // as EatDigits does.
            return (Char.IsLetter(chr) || chr == (char)8660); // 8660 = RightDoubleArrow
        }

        /// <summary>
        /// Char.IsLetterOrDigit also accepts non-ASCII decimal digits. Such digits can continue an
        /// identifier even though IsDigit never lets them start a number.
        /// </summary>
        private static bool IsAlphaNumeric(char chr)
        {
            return (Char.IsLetterOrDigit(chr)
                   || chr == (char)8660);
        }

        private static bool IsDigit(char chr)
        {
            return (chr >= '0' && chr <= '9');
        }

        #endregion Private support functions
    }
}
