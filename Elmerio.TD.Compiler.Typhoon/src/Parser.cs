using System;
using System.Collections.Generic;

namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// Turns the text of a statement (without its keyword) into an expression tree, using the
    /// Tokenizer. Operators bind, from loosest to tightest: OR; AND; NOT; = != &lt; &gt; &lt;= &gt;=;
    /// | (bit or); &amp; (bit and); || (concatenation); + -; * /; unary - and new. A leaf is a
    /// Literal, a Reference ("name", "a.b", "a..b", "arr[i]") or a FunctionCall ("name(args)").
    /// For a Set the text is "reference = expression". A trailing "! comment" is handed back.
    /// Errors are reported at CurrenthItem.
    /// </summary>
    public class Parser
    {
        private TokenList mTokens;
        private int mPos;
        private string mText;

        public int CurrenthItem { get; set; }

        /// <summary>
        /// Parses text; for a Set, lhs receives the assigned reference. The expression is null when
        /// the text holds none (a bare Return).
        /// </summary>
        public Expression Parse(string text, bool isSet, ref string comment, ref Reference lhs)
        {
            mText = text ?? "";
            Tokenizer tokenizer = new Tokenizer();
            if (!tokenizer.Tokenize(mText))
                Error(ErrorCode.SyntaxError);
            mTokens = tokenizer.Tokens;
            mPos = 0;
            if (mTokens.Count > 0 && mTokens[mTokens.Count - 1].TokenType == Token.SalTokenType.TokenComment)
            {
                comment = mTokens[mTokens.Count - 1].Text;
                mTokens.RemoveAt(mTokens.Count - 1);
            }

            if (isSet)
            {
                if (Peek() == null || Peek().TokenType != Token.SalTokenType.TokenIdentifier)
                    Error(ErrorCode.ParserErrLeftExpNotRef);
                lhs = ParseReference();
                if (!IsOperator("="))
                    Error(ErrorCode.ParserErrMissingEQIn);
                mPos++;
            }
            if (Peek() == null)
            {
                if (isSet)
                    Error(ErrorCode.ParserErrMissingOperand);
                return null;
            }
            Expression result = ParseOr();
            if (Peek() != null)
                Error(ErrorCode.ParserErrExtraTokens);
            return result;
        }

        public void Clear()
        {
            mTokens = null;
            mPos = 0;
            mText = null;
        }

        #region Operators

        /// <summary>
        /// The binary operators by level, loosest first; the empty level is NOT, which is unary.
        /// </summary>
        private static readonly Dictionary<string, OperatorType>[] BinaryLevels = {
            new Dictionary<string, OperatorType> { { "OR", OperatorType.OpOr } },
            new Dictionary<string, OperatorType> { { "AND", OperatorType.OpAnd } },
            null,
            new Dictionary<string, OperatorType> {
                { "=", OperatorType.OpEquals }, { "!=", OperatorType.OpNotEquals },
                { "<", OperatorType.OpLessThan }, { ">", OperatorType.OpGreaterThan },
                { "<=", OperatorType.OpLTEquals }, { ">=", OperatorType.OpGTEquals } },
            new Dictionary<string, OperatorType> { { "|", OperatorType.OpBitOr } },
            new Dictionary<string, OperatorType> { { "&", OperatorType.OpBitAnd } },
            new Dictionary<string, OperatorType> { { "||", OperatorType.OpConcat } },
            new Dictionary<string, OperatorType> { { "+", OperatorType.OpAdd }, { "-", OperatorType.OpSub } },
            new Dictionary<string, OperatorType> { { "*", OperatorType.OpMultiply }, { "/", OperatorType.OpDivide } }
        };

        private Expression ParseOr()
        {
            return ParseLevel(0);
        }

        /// <summary>
        /// Operators of one level associate to the left: a - b - c is (a - b) - c.
        /// </summary>
        private Expression ParseLevel(int level)
        {
            if (level == BinaryLevels.Length)
                return ParseUnary();
            if (BinaryLevels[level] == null)
            {
                if (!IsWord("NOT"))
                    return ParseLevel(level + 1);
                mPos++;
                return Operation(OperatorType.OpNot, ParseLevel(level), null);
            }
            Expression left = ParseLevel(level + 1);
            OperatorType op;
            while (Peek() != null && Peek().TokenType == Token.SalTokenType.TokenOperator &&
                   BinaryLevels[level].TryGetValue(Peek().Text.ToUpperInvariant(), out op))
            {
                mPos++;
                left = Operation(op, left, ParseLevel(level + 1));
            }
            return left;
        }

        private Expression ParseUnary()
        {
            if (IsOperator("-"))
            {
                mPos++;
                return Operation(OperatorType.OpUnaryMinus, ParseUnary(), null);
            }
            if (IsOperator("+"))
            {
                mPos++;
                return ParseUnary();
            }
            if (IsWord("new"))
            {
                mPos++;
                return Operation(OperatorType.OpNew, ParsePrimary(), null);
            }
            return ParsePrimary();
        }

        private static Expression Operation(OperatorType op, Expression operand1, Expression operand2)
        {
            Expression expr = new Expression();
            expr.InitVals(op, operand1, operand2);
            return expr;
        }

        #endregion

        #region Leaves

        private Expression ParsePrimary()
        {
            Token token = Peek();
            if (token == null)
                Error(ErrorCode.ParserErrMissingOperand);
            Expression expr = new Expression();
            if (IsOperator("("))
            {
                mPos++;
                expr = ParseOr();
                Expect(")", ErrorCode.ParserErrMissingParen);
                return expr;
            }
            if (token.TokenType == Token.SalTokenType.TokenLiteral)
            {
                mPos++;
                expr.ExpressionType = Expression.ExpType.ExpTypeLiteral;
                expr.Singleton = new Literal(token.Text, token.DataType);
                return expr;
            }
            if (token.TokenType != Token.SalTokenType.TokenIdentifier && !IsOperator(".."))
                Error(ErrorCode.ParserErrMissingOperand);

            Reference reference = ParseReference();
            if (IsOperator("("))
            {
                mPos++;
                FunctionCall call = new FunctionCall();
                call.FunctionRef = reference;
                call.Args = new ExpressionList();
                if (!IsOperator(")"))
                {
                    call.Args.Add(ParseOr());
                    while (IsOperator(","))
                    {
                        mPos++;
                        call.Args.Add(ParseOr());
                    }
                }
                Expect(")", ErrorCode.ParserErrMissingParen);
                expr.ExpressionType = Expression.ExpType.ExpTypeFunctionCall;
                expr.Singleton = call;
                return expr;
            }
            expr.ExpressionType = Expression.ExpType.ExpTypeReference;
            expr.Singleton = reference;
            return expr;
        }

        /// <summary>
        /// name[index, ...] followed by any number of .name or ..name parts, each with its own
        /// index. A leading ..name is the late-bound call, found as an unqualified name is.
        /// </summary>
        private Reference ParseReference()
        {
            bool baseMember = IsOperator("..");
            if (baseMember)
            {
                mPos++;
                if (Peek() == null || Peek().TokenType != Token.SalTokenType.TokenIdentifier)
                    Error(ErrorCode.ParserErrMissingIDInRef);
            }
            Reference reference = new Reference(mTokens[mPos++].Text);
            if (baseMember)
                reference.RefDotType = DotType.DoubleDot;
            ParseIndex(reference);
            while (IsOperator(".") || IsOperator(".."))
            {
                DotType dot = IsOperator(".") ? DotType.Dot : DotType.DoubleDot;
                mPos++;
                if (Peek() == null || Peek().TokenType != Token.SalTokenType.TokenIdentifier)
                    Error(ErrorCode.ParserErrMissingIDInRef);
                reference = new Reference(reference, dot, mTokens[mPos++].Text);
                ParseIndex(reference);
            }
            return reference;
        }

        private void ParseIndex(Reference reference)
        {
            if (!IsOperator("["))
                return;
            mPos++;
            reference.IndexExpressions = new ExpressionList();
            reference.IndexExpressions.Add(ParseOr());
            while (IsOperator(","))
            {
                mPos++;
                reference.IndexExpressions.Add(ParseOr());
            }
            Expect("]", ErrorCode.ParserErrMissingCloseBrack);
        }

        #endregion

        #region Tokens

        private Token Peek()
        {
            return mPos < mTokens.Count ? mTokens[mPos] : null;
        }

        private bool IsOperator(string text)
        {
            Token token = Peek();
            return token != null && token.TokenType == Token.SalTokenType.TokenOperator && token.Text == text;
        }

        /// <summary>
        /// AND, OR and NOT in any case; "new" only in lower case, as the tokenizer reads it.
        /// </summary>
        private bool IsWord(string word)
        {
            Token token = Peek();
            return token != null && token.TokenType == Token.SalTokenType.TokenOperator &&
                   (word == "new" ? token.Text == word : token.Text.Equals(word, StringComparison.OrdinalIgnoreCase));
        }

        private void Expect(string text, ErrorCode code)
        {
            if (!IsOperator(text))
                Error(code);
            mPos++;
        }

        /// <summary>
        /// Reports the error; its severity comes from the error table and ErrorEngine throws for
        /// anything above Warning, which ends the parse. If it does not throw, parsing cannot go
        /// on either.
        /// </summary>
        private void Error(ErrorCode code)
        {
            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, code, ErrorSeverity.Default, CurrenthItem, mText);
            throw new AnalyzeException(code, ErrorSeverity.Error, mText);
        }

        #endregion
    }
}
