using System;
using System.Collections.Generic;
using System.Reflection.Emit;


namespace Elmerio.TD.Compiler.Typhoon 
{
    public class Statement
    {
        private StatementType meStateType;			// Type of the Statement
        public StatementType StateType
        {
            get { return meStateType; }
        }

        private Reference mLExpression;				// LExpression
        public Reference StateLExpression
        {
            get { return mLExpression; }
        }

        private Expression mRExpression;			// RExpression
        public Expression StateExpression
        {
            get { return mRExpression; }
        }

        private string mstrComment;					// Comment, the same for almost all statement types
        internal string Comment
        {
            get { return mstrComment; }
        }

        private string mstrConstant;				// For some statement types that don't have a RExpression, we
        public string StateConstant			        // store the Parsed Constant string here, ex: Break Global
        {
            get { return mstrConstant; }
        }

        private string mstrOriginalCode;			// For debugging and error checking
        public string OriginalCode
        {
            get { return mstrOriginalCode; }
        }

        private ISymbol mParent;                    // parent symbol, needed for return type check
        private int mhItem;                         // Handle position in the script with hParagraph
        public int hItem
        {
            get
            {
                return mhItem;
            }
            set
            {
                mhItem = value;
            }
        }
        private int mJumpItem;                      // Jump location, for if statements, else, elseif, return, break
        public int JumpItem
        {
            get
            {
                return mJumpItem;
            }
            set
            {
                mJumpItem = value;
            }
        }
        private int mJumpItem2;                     // Jump location, Just for if statements, after finishing the action
        public int JumpItem2
        {
            get
            {
                return mJumpItem2;
            }
            set
            {
                mJumpItem2 = value;
            }
        }

        private int mJumpFirstChild;                // Jump location, the last statement of first branch
        public int JumpFirstChild
        {
            get
            {
                return mJumpFirstChild;
            }
            set
            {
                mJumpFirstChild = value;
            }
        }

        private bool mJumpIsNextLine;                  // flag to indicate if the jump to the next is the next line
        public bool JumpIsNextLine
        {
            get
            {
                return mJumpIsNextLine;
            }
            set
            {
                mJumpIsNextLine = value;
            }
        }

        private List<SelectCaseInfo> mSelectBranchs;                     // Vecor of SelectCaseIdentifier structures. For select statements only;
        public List<SelectCaseInfo> SelectBranchs
        {
            get
            {
                return mSelectBranchs;
            }
            set
            {
                mSelectBranchs = value;
            }
        }

        private bool mIsWhenCatchStmt = false;      // Flag to determine if this statement is an "When Catch " clause
        public bool IsWhenCatchStmt
        {
            get
            {
                return mIsWhenCatchStmt;
            }
            set
            {
                mIsWhenCatchStmt = value;
                // Setting the flag also marks the expression's references as When SQL children,
                // whatever value is set.
                SetRefsWhenSqlChild();
            }
        }

        private bool mIsTryChild = false;           // Flag to determine if it is an statament inside the Try block
        public bool IsTryChild
        {
            get
            {
                return mIsTryChild;
            }
            set
            {
                mIsTryChild = value;
            }
        }

        private ISymbol mCastSymbol = null;          // Symbol the variable need be cast to

        private List<ISymbol> mDelegateSymbols = null;   // Parent classes which uses delegation model for inheritance. ( In the same order the need to be visited.
        
        private short mWhenCatchID = 0;
        public short WhenCatchID
        {
            get
            {
                return mWhenCatchID;
            }
            set
            {
                mWhenCatchID = value;
            }
        }

        private short mCatchBlockID = 0; 
        public short CatchBlockID
        {
            get
            {
                return mCatchBlockID;
            }
            set
            {
                mCatchBlockID = value;
            }
        }
        
        // Event definition for emitting all the sql_catches in the scope of the try ... en_try block
        public event EmitSqlCatch EmitSqlCatchEvent;

        // this is th signature of the delegate
        public delegate Boolean EmitSqlCatch();

        // Flag to determine if this statement is a child of an when_exception block or subchild
        // we need this when it is a "return" statement because if there is a return expression using this exception
        // we need to emit the value
        private bool mIsWhenExceptionChild = false;
        public bool IsWhenExceptionChild	    
        {
            get
            {
                return mIsWhenExceptionChild;
            }
            set
            {
                mIsWhenExceptionChild = value;
            }
        }

        // We need to store the ID of the when_exception statement to emit the value of
        // the "return" expression in case it uses the exception
        private short mWhenExceptionID = 0;
        public short WhenExceptionID
        {
            get
            {
                return mWhenExceptionID;
            }
            set
            {
                mWhenExceptionID = value;
            }
        }

        // Parse the statement into IB Form
        public void Parse(StatementType stmtType, string strLine, Parser objParser, ISymbol parentFunction)
        {
            bool bParse = true;             // Does this statement type use the pParse function?
            bool bParsed = false;           // Is this type of statement already parsed?

            mstrOriginalCode = strLine;
            meStateType = stmtType;
            mParent = parentFunction;

            // These types either take no expression or are read by the tokenizer below, so the
            // expression parser is skipped for them.
            if (meStateType == StatementType.StateElse || meStateType == StatementType.StateBreak ||
                meStateType == StatementType.StateDefault || meStateType == StatementType.StateComment ||
                meStateType == StatementType.StateOn || meStateType == StatementType.StateLoop ||
                meStateType == StatementType.StateWhen ||
                meStateType == StatementType.StateWhenException || meStateType == StatementType.StateEndException ||
                meStateType == StatementType.StateReThrow          )
            {
                bParse = false;
            }

            // These types are tokenized for an optional constant (as in "Break Global") and a
            // trailing comment.
            if (meStateType == StatementType.StateBreak || meStateType == StatementType.StateOn ||
                meStateType == StatementType.StateLoop || meStateType == StatementType.StateReThrow)   // throw [exception reference]
            {
                bParsed = true;
            }

            if (bParse == true)
            {
                // This is not a comment or select.  Use the parser to break apart the 
                // statement into expression.
                objParser.CurrenthItem = mhItem; // Line number for Error Message!
                // A menu's or toolbar button's When text, "temp = expression", is an assignment
                // too: its expression is the right-hand side.
                mRExpression = objParser.Parse(strLine, meStateType == StatementType.StateSet || meStateType == StatementType.Assignment, ref mstrComment, ref mLExpression);
            }
            else
            {
                // Breaks are handled specially and don't require a parse.
                // They are the following EBNF
                // Break := BREAK 
                //			[Comment] |															// Comment is anything after break keyword
                //			BREAK 																// Optional special comment (ex: Break$sqlError;)
                //			[Comment] |															// Comment is anything after break keyword
                // Comment := '!' string_constant					

                int nPos;
                if (bParsed == true)
                {
                    //Tokenize the expression and see what we have?
                    Tokenizer objTokenizer = new Tokenizer();
                    objTokenizer.Tokenize(strLine);   //parsing the comment line
                    TokenList tokenList = objTokenizer.Tokens;
                    objTokenizer = null;

                    // Tokenizers predefine keywords, so break$onOff is actually 3 tokens
                    // i.e.  TokenBreak , TokenDollar TokenIdentifier
                    if (tokenList.Count >= 1)	// at least have one token parsed
                    {
                        if (tokenList.Item(0).TokenType == Token.SalTokenType.TokenIdentifier)
                        {
                            mstrConstant = tokenList.Item(0).Text;	// Example: break global;
                        }
                        else if (tokenList.Item(0).TokenType == Token.SalTokenType.TokenComment)
                        {
                            mstrComment = tokenList.Item(0).Text;		// " !" / "\t!"
                        }

                        // A trailing comment is read only when there are exactly two tokens.
                        if(  tokenList.Count == 2)
                            if (tokenList.Item(1).TokenType == Token.SalTokenType.TokenComment)
                            {
                                mstrComment = tokenList.Item(1).Text;		// Example: break; !comment
                            }
                    }
                    tokenList = null;
                }
                else if (meStateType == StatementType.StateComment)
                {
                    mstrComment = strLine;
                }
                else
                {
                    //A comment may be found after "Command;"
                    //example  ...			Command; ! comment
                    //    or   ...			Command; !comment
                    nPos = strLine.IndexOf('!', 0);   // look for search string (2nd parameter) after first position (3rd param)
                    // A '!' at position 0 is ignored. The comment keeps everything after the first
                    // '!'.
                    if (nPos > 0)
                    {
                        mstrComment = strLine.Substring(nPos + 1);
                    }
                }
            }
            // The parser is cleared every time, so the next statement starts from a fresh state.
            objParser.Clear();

        }

        // Analyze the functionality of the Statement in light of other known facts.
        // This is used to catch bad constructs such as assigning a control to a field
        // and for finding optimizations that can be made (fast access).
        public void Analyze(ISymbol hostFcn, int hItem)
        {
            bool bAnalyzeOK = true;
            bool bAnalyzeLeft = true;
            if (mLExpression != null)
            {
                bAnalyzeLeft = mLExpression.Analyze(hostFcn, null, hItem);
            }
            if (mRExpression != null)
            {
                bAnalyzeOK = mRExpression.Analyze(hostFcn, hItem);

                // Branch analysis runs only for operator expressions. JumpFirstChild falls back to
                // JumpItem2 when it is 0.
                if (bAnalyzeOK && IsBranchStatementType(this.StateType) && this.mRExpression.ExpressionType == Expression.ExpType.ExpTypeOp)
                {
                    ExpressionAnalizer EA = new ExpressionAnalizer();
                    if (this.JumpFirstChild != 0)
                    {
                        EA.JumpFirstChild = this.JumpFirstChild;
                    }
                    else
                    {
                        EA.JumpFirstChild = this.JumpItem2;
                    }
                    EA.JumpItem = this.JumpItem;
                    EA.hItem = this.mhItem;
                    EA.TryCatchID = this.mWhenCatchID;

                    EA.WhenExceptionID = this.mWhenExceptionID;

                    if (this.StateType == StatementType.StateSet || this.StateType == StatementType.StateReturn
                        || this.StateType == StatementType.StateSelect)
                    {
                        EA.TargetType = MiniFrameInfo.JumpTargetType.SETRTN_Target;
                    }

                    EA.AnalyzeTree(this.mRExpression);
                }
            }

            // Type checks run only when both sides analyzed without error, which avoids cascading
            // errors.
            if (bAnalyzeOK && bAnalyzeLeft)
            {
                switch (meStateType)
                {
                    case StatementType.StateCall:
                        if (mRExpression.ExpressionType != Expression.ExpType.ExpTypeFunctionCall)
                        {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileFunctionRequiredForCall, ErrorSeverity.Default, mhItem, "");
                        }
                        break;

                    case StatementType.StateCase:
                        AnalyzeCase();
                        break;

                    case StatementType.StateSet:
                    case StatementType.Assignment:
                        AnalyzeSet(hostFcn);
                        break;

                    case StatementType.StateIf:
                        AnalyzeIF();
                        break;

                    case StatementType.StateReturn:
                        AnalyzeReturn(hostFcn);
                        break;

                    default:
                        break;
                }
            }
        }

        private void AnalyzeCase()
        {
            if (this.mRExpression.ExpressionType == Expression.ExpType.ExpTypeFunctionCall)
            {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNoCaseCallingFcn, ErrorSeverity.Default, mhItem, "");
            }

        }

        private void AnalyzeSet(ISymbol hostFcn)
        {
            if (mLExpression.IsWindowKeyword)
            {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNoHwndAssignment, ErrorSeverity.Default, mhItem, "");
                return;
            }

            Datatype leftType = mLExpression.ConvertedType;
            // Assigning null is allowed for objects, connections, windows and .NET objects. For
            // FileHandle it reports an error but returns before the conversion error. Untyped or
            // System_Object .NET targets accept any value.
            if (!leftType.CanBeAssigned(mRExpression.ConvertedType))
            {
                if (mRExpression.IsNull)
                {
                    if (mLExpression.ConvertedType == Datatype.DataObject ||
                        mLExpression.ConvertedType == Datatype.Connection ||
                        mLExpression.ConvertedType == Datatype.FileHandle ||
                        mLExpression.ConvertedType == Datatype.AnyWindow)
                    {
                        if (mLExpression.ConvertedType == Datatype.FileHandle)
                        {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileAssigningNullToFile, ErrorSeverity.Default, mhItem, "");
                        }

                        return;         // assigning null to an object is allowed
                    }
                    else if (mLExpression.ConvertedType == Datatype.ObjectNative)
                    {
                        return; // assigning null to .NET object is allowed
                    }
                }
                else if (mLExpression.ConvertedType == Datatype.ObjectNative)
                {
                    if (mLExpression.Symbol != null)
                    {
                        if (mLExpression.Symbol.ClassSymbol == null || mLExpression.Symbol.ClassSymbol.SymbolName == "System_Object")
                        {
                            return; // assigning to a .NET object variable is allowed
                        }
                    }

                }

                // special error if assigning a file to a window or dataset
                if (mLExpression.ConvertedType == Datatype.FileHandle || mLExpression.ConvertedType == Datatype.DataObject ||
                    mLExpression.ConvertedType == Datatype.AnyWindow)
                {
                    // Assignments between file, dataset and window produce only a warning.
                    if (mRExpression.ConvertedType == Datatype.FileHandle || mRExpression.ConvertedType == Datatype.DataObject ||
                           mRExpression.ConvertedType == Datatype.AnyWindow)
                    {
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze,
                                                           ErrorCode.CompileSasicUndefinedSet,
                                                           ErrorSeverity.Warning,
                                                           mhItem,
                                                           mRExpression.ConvertedType.ToSALString() + "->" + mLExpression.ConvertedType.ToSALString());
                        return;
                    }
                }

                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileSasicConversion, ErrorSeverity.Error, mhItem, new string[] { mRExpression.ConvertedType.ToSALString(), mLExpression.ConvertedType.ToSALString() });
                return;
            }

            // Object specific checks
            if (mRExpression.ConvertedType == Datatype.Object && mLExpression.ConvertedType == Datatype.Object)
            {
                AnalyzeSetObjects(hostFcn);
            }
            else if (mRExpression.ConvertedType == Datatype.ObjectNative && mLExpression.ConvertedType == Datatype.ObjectNative)
            {
                if (mRExpression.ContainsConstructorCall)
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalConstructorUsage, ErrorSeverity.Error, mhItem, string.Empty);

                // If the right side has no known class, the cast uses the left variable's declared
                // class.
                if (mRExpression.ConvertedClass == null || mRExpression.ConvertedClass == String.Empty)
                {
                    if (mLExpression.Symbol != null)
                    {
                        // Cast using info from Assign_Statement

                        if (mLExpression.Symbol.ClassSymbol != null)
                        {
                            mCastSymbol = mLExpression.Symbol.ClassSymbol;
                        }
                    }
                }
            }
            else if (mLExpression.ConvertedType.IsField ||
                     mLExpression.ConvertedType == Datatype.ComboBox || mLExpression.ConvertedType == Datatype.Radio ||
                     mLExpression.ConvertedType == Datatype.CheckBox || mLExpression.ConvertedType == Datatype.HScrollBar ||
                     mLExpression.ConvertedType == Datatype.VScrollBar || mLExpression.ConvertedType == Datatype.Option ||
                     mLExpression.ConvertedType == Datatype.MonthCalendar || mLExpression.ConvertedType == Datatype.GroupBox ||
                     mLExpression.ConvertedType == Datatype.Label)
            {
                // the name indicates that it might be a control or field, so append ".Value" in other instances
                if (mLExpression.ConvertedReferenceType == Reference.ConvertedRefType.LateReference)
                {
                    mLExpression.ConvertedReferenceType = Reference.ConvertedRefType.LatePropertyCall;
                }
                else
                {
                    mLExpression.ConvertedReferenceType = Reference.ConvertedRefType.PropertyCall;
                }
            }

        }

        private void AnalyzeSetObjects(ISymbol hostFcn)
        { 
            ISymbol leftSymbol = null;
            ISymbol rightSymbol = null; // right is null in the case of new ...

            // Get left symbol
            if (mLExpression.Symbol != null && mLExpression.Symbol.ClassSymbol != null)
            {
                leftSymbol = mLExpression.Symbol.ClassSymbol;

                // Get right symbol
                if (mRExpression.ExpressionType == Expression.ExpType.ExpTypeReference)
                {
                    // If the right side is a class symbol itself it is used directly; otherwise
                    // its class is used.
                    Reference rfRight = (mRExpression.Singleton as Reference);
                    if (rfRight.Symbol == null)
                    {
                        rightSymbol = null;
                    }
                    else
                    {
                        if (rfRight.Symbol.SymbolType == SymbolType.ClassSymbol)
                        {
                            rightSymbol = rfRight.Symbol;
                        }
                        else
                        {
                            rightSymbol = rfRight.Symbol.ClassSymbol;
                        }
                    }
                }
                else if (mRExpression.ExpressionType == Expression.ExpType.ExpTypeFunctionCall)
                {
                    rightSymbol = (mRExpression.Singleton as FunctionCall).FunctionRef.Symbol.ClassSymbol;
                }
                else if (mRExpression.ExpressionType == Expression.ExpType.ExpTypeOp)
                {
                    if (mRExpression.OpType == OperatorType.OpNew)
                    {
                        // "new" on a string operand has no known class and is treated like a null
                        // source.
                        if (mRExpression.Operand1.ConvertedType == Datatype.String)
                        {
                            rightSymbol = null;
                        }
                        else if (mRExpression.Operand1.ConvertedType == Datatype.Object)
                        {
                            rightSymbol = (mRExpression.Operand1.Singleton as Reference).Symbol;
                        }
                        else
                        {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileSasicConversion, ErrorSeverity.Error, mhItem, new string[] { mRExpression.ConvertedClass, mLExpression.ClassName });
                        }
                    }
                    else
                    {
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileSasicConversion, ErrorSeverity.Error, mhItem, new string[] { mRExpression.ConvertedClass, mLExpression.ClassName });
                    }
                }
            }

            // Check left and right type
            if (!AllowUDVAssignment(leftSymbol, rightSymbol, this.mLExpression.ConvertedType.IsArray,
                out mCastSymbol, out mDelegateSymbols))
            {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileSasicConversion, ErrorSeverity.Error, mhItem, new string[] { mRExpression.ConvertedClass, mLExpression.ClassName });
            }

        }

        /// <summary>
        /// Returns whether source can be assigned to destination. castSymbol is set when the
        /// runtime needs a down-cast, and delegateSymbols is set when the value is reached through
        /// delegated parents. Rules: a null source is allowed except into an array; the same symbol
        /// is allowed; arrays otherwise fail; a derived source is allowed; a base source is allowed
        /// with a cast.
        /// </summary>
        public static Boolean AllowUDVAssignment(ISymbol destination, ISymbol source, Boolean destIsArray,
            out ISymbol castSymbol, out List<ISymbol> delegateSymbols)
        {
            castSymbol = null;
            delegateSymbols = null;
            if (source == null)
            {
                //If the right Symbol is not defined, that means that we are initializing to NUMBER_Null
                if (destIsArray == true)
                {
                    return false;
                }

                // it can only be NUMBER_Null
                // object variable initialized to NULL
                castSymbol = destination;
                return true;
            }

            if (ReferenceEquals(destination, source))
            {
                return true;
            }

            if (destIsArray)
            {
                return false;
            }

            // Derived checks
            if (source.DerivesFrom(destination))
            {
                // derived class can be assigned to a base class
                return true;
            }

            if (destination.DerivesFrom(source))
            {
                // base class can be assigned to a derived class
                castSymbol = destination;
                return true;
            }

            // Note: dest != src, neither is derived from the other

            // Check if delegate

            delegateSymbols = new List<ISymbol>();
            // The last resort is indirect derivation through delegation. The list is filled in the
            // order the parent fields must be loaded.
            if (source.DerivesFromIndirect(destination, ref delegateSymbols))
            {
                return true;
            }

            return false;
        }

        private void AnalyzeReturn(ISymbol hostFcn)
        {
            // SQL and session error handlers, and When Catch returns, must return a Boolean or
            // numeric value.
            if (hostFcn.SymbolName == "SAM_SqlError" ||
                hostFcn.SymbolName == "SAM_SessionError" ||
                this.IsWhenCatchStmt)
            {
                if (this.mRExpression.ConvertedType != Datatype.Boolean && !this.mRExpression.ConvertedType.IsNumeric
                    && this.mRExpression.ConvertedType != Datatype.CheckBox && this.mRExpression.ConvertedType != Datatype.Radio &&
                     this.mRExpression.ConvertedType != Datatype.TextBoxDecimal && this.mRExpression.ConvertedType != Datatype.ColumnDecimal)
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileInvalidReturnValue, ErrorSeverity.Default, mhItem, "");
                }
            }
            else if (hostFcn.SymbolType != SymbolType.MenuSymbol)		// If we are in a menu, the return type is not setable
            {
                if (!hostFcn.DataType.CanBeAssigned(this.mRExpression.ConvertedType))
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileInvalidReturnValue, ErrorSeverity.Default, mhItem, "");
                    return;
                }

                if (this.mRExpression.ConvertedType == Datatype.Object && hostFcn.DataType == Datatype.Object)
                {
                    this.AnalyzeReturnObjects(hostFcn);
                }
            }
        }

        private void AnalyzeReturnObjects(ISymbol hostFcn)
        {
            ISymbol leftSymbol = null;
            ISymbol rightSymbol = null; // right is null in the case of new ...

            // Get left symbol
            if (hostFcn != null && hostFcn.ClassSymbol != null)
            {
                leftSymbol = hostFcn.ClassSymbol;

                // Get right symbol
                if (this.mRExpression.ExpressionType == Expression.ExpType.ExpTypeReference)
                {
                    Reference rfRight = (this.mRExpression.Singleton as Reference);
                    if (rfRight.Symbol == null)
                    {
                        rightSymbol = null;
                    }
                    else if (rfRight.Symbol.SymbolType == SymbolType.ClassSymbol)
                    {
                        rightSymbol = rfRight.Symbol;
                    }
                    else
                    {
                        rightSymbol = rfRight.Symbol.ClassSymbol;
                    }
                }
                else if (this.mRExpression.ExpressionType == Expression.ExpType.ExpTypeFunctionCall)
                {
                    rightSymbol = (this.mRExpression.Singleton as FunctionCall).FunctionRef.Symbol.ClassSymbol;
                }
                else if (this.mRExpression.ExpressionType == Expression.ExpType.ExpTypeOp)
                {
                    if (this.mRExpression.OpType == OperatorType.OpNew)
                    {
                        if (this.mRExpression.Operand1.ConvertedType == Datatype.String)
                        {
                            rightSymbol = null;
                        }
                        else if (this.mRExpression.Operand1.ConvertedType == Datatype.Object)
                        {
                            rightSymbol = (this.mRExpression.Operand1.Singleton as Reference).Symbol;
                        }
                        else
                        {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileSasicConversion, ErrorSeverity.Error, mhItem, new string[] { this.mRExpression.ConvertedClass, this.mLExpression.ClassName });
                        }
                    }
                    else
                    {
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileSasicConversion, ErrorSeverity.Error, mhItem, new string[] { this.mRExpression.ConvertedClass, this.mLExpression.ClassName });
                    }
                }
            }

            // Check left and right type
            if (!AllowUDVAssignment(leftSymbol, rightSymbol, hostFcn.DataType.IsArray,
                out mCastSymbol, out mDelegateSymbols))
            {
                // leftSymbol is null when hostFcn has no class symbol. If the assignment check
                // then fails, this line throws.
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileSasicConversion, ErrorSeverity.Error, mhItem, new string[] { this.mRExpression.ConvertedClass, leftSymbol.SymbolName });
            }

        }

        private void AnalyzeIF()
        {
            return;
        }

        // Analyze the Sql error name parameter
        public bool AnySQLExceptionParam()
        {
            if (this.mRExpression != null)
                return mRExpression.AnySQLExceptionParam();
            else
                return false;
        }

        public void SetTryBranchFlag(short nTryCatchID)
        {
            if (this.mRExpression != null)
            {
                // The catch block ID is recorded only when there is an expression.
                this.mCatchBlockID = nTryCatchID;
                this.mRExpression.SetTryBranchFlag(this, nTryCatchID);
            }
        }

        public void SetRefsWhenSqlChild()
        {
            if (this.mRExpression != null)
            {
                this.mRExpression.SetRefsWhenSqlChild();
            }
        }

        public void AnalyzeUsage()
        {
            if (this.mLExpression != null)
            {
                this.mLExpression.AnalyzeUsage();
            }
            if (this.mRExpression != null)
            {
                this.mRExpression.AnalyzeUsage();
            }
        }

        public bool Emit(ISymbol hostFcn)
        {
            CompilationContext.EmitEngine.AddLineTag(mhItem);

            switch (meStateType)
            {
                case StatementType.StateBreak:
                    EmitBreak();
                    break;

                case StatementType.StateCall:
                    EmitCall();
                    break;

                case StatementType.StateCase:
                    EmitCase();
                    break;

                case StatementType.StateDefault:
                    EmitDefault();
                    break;

                case StatementType.StateElse:
                    EmitElse();
                    break;

                case StatementType.StateElseIf:
                    EmitElseIf();
                    break;

                case StatementType.StateIf:
                    EmitIf();
                    break;

                case StatementType.StateLoop:
                    EmitLoop();
                    break;

                case StatementType.StateReturn:
                    EmitReturn(hostFcn);
                    break;

                case StatementType.StateSelect:
                    EmitSelect();
                    break;

                case StatementType.StateSet:
                    EmitSet();
                    break;

                case StatementType.StateEndException:
                    EmitEndException();
                    break;

                case StatementType.StateReThrow:
                    EmitThrowException();
                    break;
                
                case StatementType.StateWhile:
                    EmitWhile();
                    break;
            }

            return true;
        }



        public void EmitEnd()
        {
			switch (meStateType)
			{
				case StatementType.StateIf:
					// An If only needs its end jump when the jump after its action differs from
					// the false-branch target.
					if (mJumpItem2 != mJumpItem)
					{
						// With -3, only a catch or exception child emits Leave. Otherwise nothing
						// is emitted.
						if (mJumpItem2 == -3)
						{
							if (mIsWhenCatchStmt == true)
							{
								CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Leave, mJumpItem2, mhItem, mWhenCatchID);
							}
							else if (mIsWhenExceptionChild == true)
							{
								CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Leave, mJumpItem2, mhItem, mWhenExceptionID);
							}
						}
						else
						{
							CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Br, mJumpItem2, mhItem);
						}
					}
					break;
				case StatementType.StateWhile:
				case StatementType.StateLoop:
					if (mJumpItem2 == -3)
					{
						if (mIsWhenCatchStmt == true)
						{
							CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Leave, mJumpItem2, mhItem, mWhenCatchID);
						}
						else if (mIsWhenExceptionChild == true)
						{
							CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Leave, mJumpItem2, mhItem, mWhenExceptionID);
						}
					}
					else
					{
						CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Br, mJumpItem2, mhItem);
					}
					break;
				case StatementType.StateElseIf:
					if (mJumpItem2 == -3)
					{
						if (mIsWhenCatchStmt == true)
						{
							CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Leave, mJumpItem2, mhItem, mWhenCatchID);
						}
						else if (mIsWhenExceptionChild == true)
						{
							CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Leave, mJumpItem2, mhItem, mWhenExceptionID);
						}
					}
					else
					{
						CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Br, mJumpItem2, mhItem);
					}
					break;
				case StatementType.StateElse:
					if (mJumpItem2 == -3)
					{
						if (mIsWhenCatchStmt == true)
						{
							CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Leave, mJumpItem2, mhItem, mWhenCatchID);
						}
						else if (mIsWhenExceptionChild == true)
						{
							CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Leave, mJumpItem2, mhItem, mWhenExceptionID);
						}
					}
					else if (mJumpIsNextLine != true)
					{
						CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Br, mJumpItem2, mhItem);
					}
					break;
			}
            
        }

        private void EmitSet()
        {
            Datatype rightDatatype = Datatype.NoneVoid;

            //do not load twice
            if (CatchBlockID == 0)
            {
                EmitSetRefLoad();    // loads references to be set later: it is done at the end for control variables and controls

            }

            if (mRExpression.IsNull && mLExpression.ConvertedType == Datatype.FileHandle)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
            }
            else
            {
                mRExpression.Emit(false);

            }

            if (mDelegateSymbols != null)
            {
                // This keeps the text from the first space onward, leading space included.
                // ConvertedClass must contain a space, as in "class Name"; without one IndexOf
                // returns -1 and Substring throws.
                string parentClass = this.mRExpression.ConvertedClass.Substring(this.mRExpression.ConvertedClass.IndexOf(" "));
                for (int i = 0; i < mDelegateSymbols.Count; i++)
                {
                    // Walk the delegation chain one field at a time. Each Ldfld reads the
                    // "SAL$<parent>" field that holds the next delegated parent, and that parent's
                    // full name becomes the owner of the next field.
                    string fieldName = "class " + mDelegateSymbols[i].FullName + " " + parentClass + "::SAL$"
                        + mDelegateSymbols[i].SymbolName;
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, fieldName, mhItem);

                    // next parent symbol
                    parentClass = mDelegateSymbols[i].FullName;

                }
            }

            // An expression with the set/return target ID needs a Nop branch target
            // placed right after its value.
            if (mRExpression.TargetID == MiniFrameInfo.SETTARGET)
            {
                CompilationContext.EmitEngine.AddTargetLine(OpCodes.Nop, string.Empty, mhItem, mRExpression.TargetID);
            }

            // The value is parked in "catch$Return" and reloaded after the target reference is
            // pushed, so the stack order becomes reference then value, which is what the store
            // needs.
            if (CatchBlockID != 0)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, "catch$Return", mhItem);
                EmitSetRefLoad();    // loads references to be set later: it is done at the end for control variables and controls
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, "catch$Return", mhItem);
            }

            // This test is true for almost every assignment, because any right-hand type other
            // than Radio already satisfies the last clause, so the conversion path nearly always
            // runs.
            if (mLExpression.ConvertedType != mRExpression.ConvertedType ||
                mRExpression.ConvertedType.IsField ||
                mRExpression.ConvertedType == Datatype.CheckBox ||
                mRExpression.ConvertedType != Datatype.Radio)
            {
                if (mLExpression.ConvertedType == Datatype.Query)
                {
                    // query has its own method
                    mRExpression.EmitQueryCreation();

                }
                else if (mLExpression.ConvertedType == Datatype.AnyWindow)
                {
                    Datatype from = this.mRExpression.ConvertedType;
                    from.EmitTypeConversion(mLExpression.ConvertedType, mhItem);
                }
                else
                {     // the name now indicates that it might be a control or field - so use ".value"
                    mRExpression.EmitFieldValue(ref rightDatatype);
                    rightDatatype.EmitTypeConversion(mLExpression.ConvertedType, mhItem);


                    if (mLExpression.ConvertedType == Datatype.Object && mRExpression.ConvertedType == Datatype.Object)
                    {
                        string castClassName;
                        if (mLExpression.IsArray == true)
                        {
                            castClassName = "class " + mLExpression.Symbol.ClassSymbol.FullName;
                        }
                        else
                        {
                            castClassName = mLExpression.ClassName;
                        }
                        if (castClassName != mRExpression.ConvertedClass)
                        {
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Castclass, castClassName, mhItem);
                        }
                    }
                }
            }

            //see if we need to update any source values: 
            //  for objects this is a reference so all is set
            //  for by ref parameters we don't want to update until function return
            //  for control variable usage we push the reference at the start!
            //  for controls something else might happen on expr

            if (mLExpression.ConvertedReferenceType == Reference.ConvertedRefType.FunctionByRefParameter
                && !mLExpression.HostFunctionSepVars &&
                !mLExpression.IsIndexed)
            {
                //the stack at present contains one pointer (returned by LOADARGA, unless creating by ref, and the 
                //value to be set)
                Datatype currentDatatype = mLExpression.ConvertedType;
                // Boolean and LongNative are both stored as a single byte through the pointer.
                if (currentDatatype == Datatype.Boolean || currentDatatype == Datatype.LongNative)
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stind_I1, mhItem);
                }
                else if (currentDatatype == Datatype.FileHandle)
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stind_I4, mhItem);
                }
                else if (currentDatatype == Datatype.Date || currentDatatype == Datatype.Decimal)
                {
                    // Date and Decimal are value types with no Stind form, so Stobj is used with
                    // their IL type name.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stobj, currentDatatype.ToILString(""), mhItem);
                }
                else if (currentDatatype.IsReferenceType)
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stind_Ref, mhItem);
                }

            }
            else
            {
                // if we have to do a cast do it after conversion but before storing
                if (mCastSymbol != null)
                {
                    string castClassName = mCastSymbol.FullName;
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Castclass, castClassName, mhItem);
                }

                mLExpression.EmitStore();
            }
        }

        private void EmitSetRefLoad()
        {
            // By-ref parameters, non-external properties and late properties need their target
            // pushed before the value, because the store consumes the target from under the value.
            if ((mLExpression.ConvertedReferenceType == Reference.ConvertedRefType.FunctionByRefParameter &&
                 !mLExpression.HostFunctionSepVars && !mLExpression.IsIndexed) ||
                (mLExpression.ConvertedReferenceType == Reference.ConvertedRefType.PropertyCall &&
                 !(mLExpression.Symbol is ExternalProperty)) || //non-system variable have a property, not a field as they 
                                                                //have a method call that sets the property, base frame or object
                mLExpression.ConvertedReferenceType == Reference.ConvertedRefType.LatePropertyCall)
            {
                mLExpression.EmitLoad(true, false);
            }
            else if (mLExpression.ConvertedReferenceType == Reference.ConvertedRefType.MessageParameter)
            {
                // For a message parameter only the containing array or object is pushed, so the
                // parameter value itself is left unchanged.
                mLExpression.EmitLoadObjectOnly();	// for a message parameter, don't load the
                // value, since we do not want to modify it
                // only push the array or object
            }
            else
            {
                mLExpression.EmitScopeSwitchesLoads(false);	//means we don't have to set Global frame pointer
            }
        }

        /// <summary>
        /// Used by LoadControl. Unlike EmitSetRefLoad it does not check HostFunctionSepVars,
        /// IsIndexed or ExternalProperty.
        /// </summary>
        public void EmitSetPrepareRef()					// Used by LoadControl
        {
            if ((mLExpression.ConvertedReferenceType == Reference.ConvertedRefType.FunctionByRefParameter) ||
                // OK, they modify the referenced value
                (mLExpression.ConvertedReferenceType == Reference.ConvertedRefType.PropertyCall))
            { //non-system variable have a property, 
              //not a field as they have a method set the property
                mLExpression.EmitLoad(true, false);
            }
            else
            {
                mLExpression.EmitScopeSwitchesLoads(false);	//means we don't have to set the global frame
            }
        }

        /// <summary>
        /// Used by LoadControl. fromDatatype is the type of the value already on the stack. It is
        /// converted to the left side's type only when the two differ.
        /// </summary>
        public void EmitSetStoreRef(Datatype fromDatatype)	// Used by LoadControl
        {
            if (mLExpression.ConvertedType != fromDatatype)
            {
                fromDatatype.EmitTypeConversion(mLExpression.ConvertedType, mhItem);

            }

            //see if we need to update any source values: 
            //  for objects this is a reference so all is set
            //  for by ref parameters we don't want to update until function return
            //  for control variable usage we push the reference at the start!
            //  for controls something else might happen on expr

            if (mLExpression.ConvertedReferenceType == Reference.ConvertedRefType.FunctionByRefParameter)
            {
                //the stack at present contains one pointer (returned by LOADARGA, unless creating by ref,
                //or by LOADTARG), and the 
                //value to be set)
                Datatype currentDatatype = mLExpression.ConvertedType;
                if (currentDatatype == Datatype.Boolean || currentDatatype == Datatype.LongNative)
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stind_I1, mhItem);
                }
                else if (currentDatatype == Datatype.Date || currentDatatype == Datatype.Decimal)
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stobj, currentDatatype.ToILString(""), mhItem);
                }
                else if (currentDatatype.IsReferenceType)
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stind_Ref, mhItem);
                }
            }
            else
            {
                mLExpression.EmitStore();
            }
        }

        public void EmitLoadRef()						// Used by LoadControl
        {
            mLExpression.EmitLoad(false, false);
        }

        private void EmitIf()
        {
            mRExpression.Emit(false);

            // Make sure we have a Boolean offstack
            EmitBooleanConversion();

            // Branch to the location
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, "", mhItem);
            // Compare the condition with 0 so the stack holds 1 when it is false; Brtrue then
            // jumps to mJumpItem (the false branch) and a true condition falls through into the
            // first child.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, "", mhItem);

            // -3 is a special target meaning leave the enclosing catch or exception block. Here a
            // false condition must exit through Leave, and a true one branches to mJumpFirstChild
            // with Brfalse, because the Ceq above inverted the value.
            if (mJumpItem == -3)
            {
                // Brfalse fires when Ceq left 0, that is, when the original condition was true.
                CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Brfalse, mJumpFirstChild, mhItem);
                if (mIsWhenCatchStmt == true)
                {
                    CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Leave, mJumpItem, mhItem, mWhenCatchID);
                }
                else if (mIsWhenExceptionChild == true)
                {
                    CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Leave, mJumpItem, mhItem, mWhenExceptionID);
                }
            }
            else
            {
                CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Brtrue, mJumpItem, mhItem);
            }
        }

        private void EmitBooleanConversion()
        {
            Datatype dType = Datatype.NoneVoid;

            //  Convert the expression to a Boolean
            if (mRExpression.ConvertedType.IsField || mRExpression.ConvertedType == Datatype.CheckBox ||
                mRExpression.ConvertedType == Datatype.Radio)
            {
                mRExpression.EmitFieldValue(ref dType);
            }
            else
            {
                dType = mRExpression.ConvertedType;
            }


            // Column values are tested against null: the result is 1 when the value is not null
            // and 0 when it is null. This path does not go through the usual conversion.
            if (mRExpression.ConvertedType != Datatype.Boolean)
            {
                if (mRExpression.ExpressionType != Expression.ExpType.ExpTypeReference)
                {
                    if (mRExpression.ConvertedType == Datatype.Column)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldnull, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, "", mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, "", mhItem);
                        return;
                    }
                    else
                        dType.EmitTypeConversion(Datatype.Boolean, mhItem);
                }
                else
                {
                    // Direct cast from object to boolean is valid IL for certain types
                    // Calls the Boolean Property of the VariantObject Class
                    dType.EmitTypeConversion(Datatype.Boolean, mhItem);
                }

            }
        }

        private void EmitElseIf()
        {
            EmitIf();
        }

        private void EmitElse()
        {
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, "", mhItem);
        }

        private void EmitWhile()
        {
            EmitIf();
        }

        private void EmitLoop()
        {
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, "", mhItem);
        }

        private void EmitEndException()
        {
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, "", mhItem);
        }

        private void EmitThrowException()
        {
            // The exception local is named "ex$<WhenExceptionID>". That local must exist in the
            // enclosing when-exception block.
            string lclExName = "ex$" + mWhenExceptionID.ToString();
            // "Break Global" rethrows the exception with "SALExceptionState" set to "Global" in
            // its Data dictionary. If the key is already there, it rethrows at once to avoid a
            // duplicate Add, which would throw.
            if (mstrConstant != null && mstrConstant.CompareTo("Global") == 0)
            {
                //load the current exception
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, lclExName, mhItem);
                //get the data
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [mscorlib]System.Collections.IDictionary [mscorlib]System.Exception::get_Data()", mhItem);
                //push the key
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"SALExceptionState\"", mhItem);
                //call contains
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance bool [mscorlib]System.Collections.IDictionary::Contains(object)", mhItem);
                //The methodcalls yield the value true or false (resp. 1 or 0), but in these cases the compiler generates "brfalse.s" and so we surround them with:
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, mhItem);
                // Brtrue_S uses a fixed IL offset of 3, which relies on the Nop/Rethrow/Nop
                // sequence below. Changing that sequence breaks the jump.
                CompilationContext.EmitEngine.AddCodeBranchILOffset(OpCodes.Brtrue_S, mhItem, mhItem, 3);

                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, mhItem);
                //Else, just call rethrow
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Rethrow, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, mhItem);

                // Once we get the data, add the key
                //load the current exception again
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, lclExName, mhItem);
                //call get data
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [mscorlib]System.Collections.IDictionary [mscorlib]System.Exception::get_Data()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"SALExceptionState\"", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"Global\"", mhItem);
                //call add with both params!
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [mscorlib]System.Collections.IDictionary::Add(object, object)", mhItem);

                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, mhItem);
                //Else, just call rethrow
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Rethrow, mhItem);
            }
            else
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Rethrow, mhItem);
            }
        }

        private void EmitBreak()
        {
            // Inside a catch or exception block a branch out must use Leave. A plain Br out of a
            // protected region is invalid IL.
            if (mWhenCatchID != 0)
            {
                CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Leave, mJumpItem, mhItem, mWhenCatchID);
            }
            else if (mWhenExceptionID != 0)
            {
                CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Leave, mJumpItem, mhItem, mWhenExceptionID);
            }
            else
            {
                CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Br, mJumpItem, mhItem);
            }
        }

         //Select By Int Strategy
        private void EmitSelect()
        {
            //  We have only integers
            int iTmpLocalCount = 0;

            // Create a LngNat local var
            CompilationContext.EmitEngine.AddLocalVar(Datatype.LongNative, ref iTmpLocalCount);

            // Get the Expression to switch on
            mRExpression.Emit(false);

            // The same target marker handling as in EmitSet.
            if (mRExpression.TargetID == MiniFrameInfo.SETTARGET)
            {
                CompilationContext.EmitEngine.AddTargetLine(OpCodes.Nop, string.Empty, mhItem, mRExpression.TargetID);
            }

            Datatype datatype = Datatype.NoneVoid;
            mRExpression.EmitFieldValue(ref datatype);
            datatype.EmitTypeConversion(Datatype.LongNative, mhItem);

            // Save value in Local
            string tmpLocalCount = iTmpLocalCount.ToString();
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, tmpLocalCount, mhItem);
            

            // For Each Case Statement
            // If CaseConstValue == SwitchValue goto PCode Else Continue

            List<SelectCaseInfo> branches = this.SelectBranchs;
            foreach (SelectCaseInfo caseInfo in branches)
            {
                // PCode = CaseStatement.Branch.ItemNumber
                // Load SwitchValue
                // Load CaseConstValue
                // Beq PCode
            
                int hiItemBranch = caseInfo.HItemBranch;
                // Cases are tested in list order and the first equal value wins. A non-case entry
                // (the default) branches without any test, so every entry after it can no longer
                // be reached.
                if (caseInfo.statementType == StatementType.StateCase)
                {
                    // If a case expression is neither a literal, a negative literal nor a
                    // reference, lval stays empty and Ldc_I8 gets no number.
                    string lval = "";
                    Expression.ExpType ExprType = caseInfo.SingleExpr.ExpressionType;
                    switch (ExprType)
                    {
                        case Expression.ExpType.ExpTypeLiteral:
                            lval = (caseInfo.SingleExpr.Singleton  as Literal).Text;
                            break;
                        case Expression.ExpType.ExpTypeOp:
                            // "Case -1" is a unary minus on the literal.
                            if (caseInfo.SingleExpr.OpType == OperatorType.OpUnaryMinus && caseInfo.SingleExpr.Operand1.Singleton is Literal)
                                lval = "-" + (caseInfo.SingleExpr.Operand1.Singleton as Literal).Text;
                            break;
                        case Expression.ExpType.ExpTypeReference :
                            // NUMBER_Null as a case value is compared as 0.
                            if ((caseInfo.SingleExpr.Singleton as Reference).BaseText == "NUMBER_Null")
                                lval = "0";
                            else
                                lval = (caseInfo.SingleExpr.Singleton as Reference).ConvertedValue;
                            break;
                        default:
                            break;
                    }

                    // Load from Local var storage
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, tmpLocalCount, mhItem);


                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I8, lval, mhItem);
                    CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Beq, hiItemBranch, mhItem);
                }
                else
                {
                    CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Br, hiItemBranch, mhItem);
                }
            }

            // When no case matches, control leaves the enclosing catch or exception block, or
            // otherwise jumps to mJumpItem.
            if (this.IsWhenCatchStmt == true)
            {
                CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Leave, -3, mhItem, mWhenCatchID);
            }
            else if (this.IsWhenExceptionChild == true)
            {
                CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Leave, -3, mhItem, mWhenExceptionID);
            }
            else
            {
                CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Br, mJumpItem, mhItem);
            }
        }

        private void EmitCase()
        {
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, "", mhItem);
        }

        private void EmitDefault()
        {
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, "", mhItem);
        }

        private void EmitCall()
        {
            mRExpression.Emit(false);

            FunctionCall fncCall = mRExpression.Singleton as FunctionCall;
            // Constructor calls leave nothing that must be discarded. Any other non-void call
            // result is popped, so a call statement leaves the stack balanced.
            if (fncCall == null ||
                fncCall.FunctionRef.ConvertedReferenceType != Reference.ConvertedRefType.Constructor)
            {
                if (mRExpression.ConvertedType != Datatype.NoneVoid)
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Pop, "", mhItem);
            }
        }

        private void EmitReturn(ISymbol hostFcn)
        {
            Datatype returnType = hostFcn.DataType;

            // Reset a hDefault set by EmitSetRef().
            Datatype srcDatatype = Datatype.NoneVoid;

            // In a When Catch block the return is stored as a Boolean in "catch$Return" and the
            // block is left. A false (zero) return lets the SQL error keep propagating.
            if (mIsWhenCatchStmt == true)
            {
                // if we are inside a When_Catch(sql_error) section then the return value 
                // indicates whether this catch has been resolved.
                // For a value False ( zero), the sql_error will keep propagating

                // if an expression is present emit it
                // and store it retval in "catch$Return" local variable
                EmitCatchReturn(returnType);
                return;
            }

            if (mRExpression != null) //if we have a paragraph
            {
                // Message handlers return through the event args: the args (argument 1, or
                // argument 0 for SAM_SqlError/SAM_SessionError) are pushed before the value so
                // that set_ReturnValue can be called. SAM_AppStartup and SAM_AppExit push nothing.
                if (returnType == Datatype.MessageReturn)
                {
                    if (hostFcn.SymbolName == "SAM_SqlError" || hostFcn.SymbolName == "SAM_SessionError")
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, "", mhItem);
                    }
                    else if (hostFcn.SymbolName != "SAM_AppStartup" && hostFcn.SymbolName != "SAM_AppExit")
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1, "", mhItem);
                    }
                }

                mRExpression.Emit(false); //add the children

                if (mRExpression.TargetID == MiniFrameInfo.SETTARGET)
                {
                    CompilationContext.EmitEngine.AddTargetLine(OpCodes.Nop, string.Empty, mhItem, mRExpression.TargetID);
                }

                // A value returned to a menu is dropped. Window return types convert the window
                // object directly; any other type first reads the field value.
                if (mRExpression.ConvertedType != returnType)
                {
                    if (mParent.SymbolType == SymbolType.MenuSymbol)
                    {	//menus cannot have a return type
                        if (mRExpression.ConvertedType != Datatype.NoneVoid)
                        {	//we cannot return a value to a menu
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Pop, "", mhItem);
                        }
                    }
                    else
                    {
                        if (!returnType.IsWindow)
                        {	//windows get loaded as a window object!
                            mRExpression.EmitFieldValue(ref srcDatatype);

                            //Inside message tables the return could be a window object which converts to 
                            //Boolean, Real/integer, String we need the field value for this
                            if (hostFcn.SymbolName != "SAM_AppExit")
                            {
                                srcDatatype.EmitTypeConversion(returnType, mhItem);
                            }
                            else
                            {
                                // The SAM_AppExit value goes to set_ExitValue(int32), so it is
                                // converted to Integer instead of the message return type.
                                srcDatatype.EmitTypeConversion(Datatype.Integer, mhItem);
                            }
                        }
                        else
                        {
                            mRExpression.ConvertedType.EmitTypeConversion(returnType, mhItem);
                        }
                    }
                }

                if (returnType == Datatype.MessageReturn)
                {
                    if (hostFcn.SymbolName == "SAM_AppExit")
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "void " + Utils.GetIL(RuntimeAssembly.Windows)+ "Elmerio.TD.Runtime.Windows.SalSolution::set_ExitValue(int32)", mhItem);
                    }
                    else if (hostFcn.SymbolName == "SAM_AppStartup")
                    {
                        // The SAM_AppStartup return value is discarded.
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Pop, mhItem);   // current version always returns CONTINUE = 0
                    }
                    else
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs::set_ReturnValue(object)", mhItem);
                    }
                }
                else if (returnType == Datatype.Object)
                {
                    if (mCastSymbol != null)
                    {
                        // We castor to the actual return type
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Castclass, mCastSymbol.FullName, mhItem);
                    }
                }

            }


            // For try catch blocks and exception blocks we use leave to exit so the catch block is released
            if (mIsWhenExceptionChild == true || mIsTryChild == true)
            {
                if (returnType == Datatype.MessageReturn || returnType == Datatype.AnyMenu)
                {
                    // returns de Return VALUE (AnyMenu)
                    CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Leave, -1, mhItem);
                    return;
                }
                else
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, "function$Return", mhItem);
                    CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Leave, -2, mhItem);
                    return;
                }
            }
            else
            {
                // Outside a try or exception block, control branches straight to the common exit
                // -1 with the return value left on the stack.
                CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Br, -1, mhItem);
            }
        }

        private void EmitCatchReturn(Datatype returnType)
        {
            Datatype currDatatype = mRExpression.ConvertedType;
            mRExpression.Emit(false);

            // Controls are read through their field value before the Boolean conversion.
            if (mRExpression.ConvertedType.IsControl)
            {
                mRExpression.EmitFieldValue(ref currDatatype);
            }

            currDatatype.EmitTypeConversion(Datatype.Boolean, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, "catch$Return", mhItem);

            //Then force a leave
            CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Leave, -3, mhItem, mWhenCatchID);
        }

        private void EmitExceptionReturn(Datatype returnType)
        {
            //NOTE: nothing in the " when_exception " clause uses its return value

            //leave the block (to be able to call leave again)
            CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Leave, -3, mhItem, mWhenExceptionID);
        }

        /// <summary>
        /// Calls the Sql Catch methods in the inner scope.
        /// The Main call will be suspended until this scopes are visited.
        /// </summary>
        /// <returns>returns true if all suc methods are returng valid result.</returns>
        public bool RaiseEmitCatchEvent()
        {
            // This throws NullReferenceException when no handler is subscribed. With several
            // handlers, only the last handler's result is returned.
            return EmitSqlCatchEvent();
        }

        public override string ToString()
        {
            return this.mstrOriginalCode;
        }

        /// <summary>
        /// Set, Return and Select are counted as branch types too, so their operator expressions
        /// get jump analysis.
        /// </summary>
        public bool IsBranchStatementType(StatementType stateType)
        {
            if (stateType == StatementType.StateIf || stateType == StatementType.StateElseIf ||
                 stateType == StatementType.StateWhile || stateType == StatementType.StateSet ||
                 stateType == StatementType.StateReturn || stateType == StatementType.StateSelect)
                return true;
            else
                return false;
        }

    }
}
