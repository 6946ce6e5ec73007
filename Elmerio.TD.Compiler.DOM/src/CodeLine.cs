/*
 * Holds one statement line of a nested, indentation-based script tree and carries it through
 * analysis and IL emission. Code-scope Analyze parses the line with a shared parser into a
 * Statement, works out its jump targets from sibling and ancestor lines, and marks When SqlError,
 * When Exception and try regions; it then recurses into the children in order. Usage-scope Analyze
 * repeats the walk for usage checks. Jump targets are hItem handles of other lines, with 0 meaning
 * unset and -2 or -3 used when no later line exists. Emit hands each parsed line to its Statement,
 * emits its children, and wraps try ranges in catch handlers built from the When lines; Save
 * writes the same tree as nested tags.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection.Emit;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// Children can only be other CodeLines (see IsValidChild), so the navigation methods cast
    /// mChildren entries with as CodeLine. The top of a line tree is a CodeBlock, which every
    /// upward walk here treats as the function-level boundary.
    /// </summary>
    public class CodeLine : SALDOMBase, ISALDOM
    {
        #region Data

        /// <summary>
        /// Keyword kind of the line; Text holds only what follows the keyword, and GetFullText
        /// joins the two.
        /// </summary>
        private StatementType mStmtType;
        private string mLine;
        /// <summary>
        /// Nearest enclosing Function, Menu or NamedToolbar, found by the parent constructor and
        /// passed as the ISymbol to parse, analyze and emit.
        /// </summary>
        private ISALDOM mHostObject;
        /// <summary>
        /// Null until Code-scope Analyze and again after MarkDirty; Emit skips the line while it is
        /// null.
        /// </summary>
        private Statement mParsedStmt;
        /// <summary>
        /// SqlCatch line that handles the SQL errors of this statement, attached by
        /// AnalyzeForCatchNeeded.
        /// </summary>
        private CodeLine mWhenCatchBlock;
        /// <summary>
        /// True only while a SqlCatch line is being emitted as a catch handler, so that its Emit
        /// does not return early.
        /// </summary>
        private bool bEmitWhenCatch;
        /// <summary>
        /// True when this line is inside a When SqlError body; set recursively by
        /// MarkAsSqlCatchChild.
        /// </summary>
        private bool mIsWhenCatchChild;
        /// <summary>
        /// Nesting level of When SqlError regions: 1 for an outer SqlCatch line and its body, one
        /// higher for each SqlCatch nested inside, e.g. 1 then 2.
        /// </summary>
        private Int16 mWhenCatchID;
        /// <summary>
        /// ID of the SqlCatch whose handler this statement uses, copied from that line's
        /// WhenCatchID.
        /// </summary>
        private Int16 mCatchBlockID;
        /// <summary>
        /// Set on the line that closes a try range; points at the When Exception line whose body
        /// becomes the catch handler.
        /// </summary>
        private CodeLine mWhenExceptionBlock;
        /// <summary>
        /// True only while EmitExceptionCatch emits the handler, so that the When Exception line's
        /// Emit does not return early.
        /// </summary>
        private bool mbEmitingExceptionCatch;
        /// <summary>
        /// Marks the first line after a When Exception line, where BeginTry is emitted.
        /// </summary>
        private bool mIsBeginTry;
        /// <summary>
        /// Set on each line of a try range and on all its descendants by MarkAsTryBlockChild.
        /// </summary>
        private bool mIsTryChild;
        /// <summary>
        /// Marks the line after which the catch handler is emitted: the End Exception line, or the
        /// last try line when there is no End Exception line.
        /// </summary>
        private bool mIsEndTry;
        /// <summary>
        /// True inside a When Exception body; set recursively by MarkAsExceptionCatchChild.
        /// </summary>
        private bool mIsWhenExceptionChild;
        /// <summary>
        /// When Exception nesting ID. An outer When Exception line starts at 8001, and each nested
        /// one is one higher.
        /// </summary>
        private Int16 mWhenExceptionID;
        /// <summary>
        /// ID of the try/catch that ends on this line, used by EmitExceptionCatch and EndTryCatch.
        /// </summary>
        private Int16 mExceptionBlockID;

        public CodeLine WhenExceptionBlock
        {
            get { return mWhenExceptionBlock; }
            set { mWhenExceptionBlock = value; }
        }

        public bool EmitingExceptionCatch
        {
            get { return mbEmitingExceptionCatch; }
            set { mbEmitingExceptionCatch = value; }
        }

        public bool IsBeginTry
        {
            get { return mIsBeginTry; }
            set { mIsBeginTry = value; }
        }

        public bool IsTryChild
        {
            get { return mIsTryChild; }
            set { mIsTryChild = value; }
        }

        public bool IsEndTry
        {
            get { return mIsEndTry; }
            set { mIsEndTry = value; }
        }

        public Int16 WhenExceptionID
        {
            get { return mWhenExceptionID; }
            set { mWhenExceptionID = value; }
        }

        public Int16 ExceptionBlockID
        {
            get { return mExceptionBlockID; }
            set { mExceptionBlockID = value; }
        }

        public CodeLine WhenCatchBlock
        {
            get { return mWhenCatchBlock; }
            set { mWhenCatchBlock = value; }
        }

        public bool EmitWhenCatch
        {
            get { return bEmitWhenCatch; }
            set { bEmitWhenCatch = value; }
        }

        public Int16 WhenCatchID
        {
            get { return mWhenCatchID; }
            set { mWhenCatchID = value; }
        }

        public Int16 CatchBlockID
        {
            get { return mCatchBlockID; }
            set { mCatchBlockID = value; }
        }

        #endregion

        /// <summary>
        /// Valid only after Code-scope Analyze, since mParsedStmt is null before that and after
        /// MarkDirty.
        /// </summary>
        public Expression CodeLineExpression
        {
            get { return mParsedStmt.StateExpression; }
        }

        public Statement Statement
        {
            get { return mParsedStmt; }
        }

        public StatementType StatementType
        {
            get { return mStmtType; }
            set { mStmtType = value; }
        }

        public string Text
        {
            get { return mLine; }
            set { mLine = value; }
        }

        public override string ToString()
        {
            return this.Text;
        }

        public CodeLine() : base() 
        { }
        /// <summary>
        /// Climbs the parent links past the CodeBlock and the enclosing CodeLines until it reaches
        /// a Function, Menu or NamedToolbar. This gives every nested line the same host as the
        /// routine it sits in.
        /// </summary>
        public CodeLine(ISALDOM parent) : base(parent) 
        {
		    ISALDOM parentNode = mParent;
		    while(!(parentNode is Function || parentNode is Menu || parentNode is NamedToolbar))
			    parentNode = parentNode.Parent;

		    mHostObject = parentNode;
        }
        /// <summary>
        /// Rebuilds the line as written: the keyword for mStmtType, then a space and Text. Example:
        /// ElseIf with Text "x &gt; 0" gives "Else If x &gt; 0", and a Comment uses "!" as its
        /// keyword.
        /// </summary>
        public string GetFullText()
        {
            string ttype;

            switch (mStmtType)
            {
                case StatementType.Break:
                    ttype = "Break";
                    break;

                case StatementType.Call:
                    ttype = "Call";
                    break;

                case StatementType.Case:
                    ttype = "Case";
                    break;

                case StatementType.Comment:
                    ttype = "!";
                    break;

                case StatementType.Default:
                    ttype = "Default";
                    break;

                case StatementType.Else:
                    ttype = "Else";
                    break;

                case StatementType.ElseIf:
                    ttype = "Else If";
                    break;

                case StatementType.If:
                    ttype = "If";
                    break;

                case StatementType.Loop:
                    ttype = "Loop";
                    break;

                case StatementType.On:
                    ttype = "On";
                    break;

                case StatementType.Return:
                    ttype = "Return";
                    break;

                case StatementType.Select:
                    ttype = "Select";
                    break;

                case StatementType.Set:
                    ttype = "Set";
                    break;

                case StatementType.SqlCatch:
                    ttype = "When SqlError";
                    break;

                case StatementType.While:
                    ttype = "While";
                    break;

                case StatementType.WhenCatch:
                    ttype = "When Exception";
                    break;

                case StatementType.EndCatch:
                    ttype = "End Exception";
                    break;

                case StatementType.RethrowCatch:
                    ttype = "ReThrow";
                    break;
                default:
                    ttype = "";
                    break;
            }

            // An empty Text gives the bare keyword, e.g. "Else". A type with no case above gives
            // an empty keyword, so the result starts with the space.
            if (mLine != "")
                return ttype + " " + mLine;
            else
                return ttype;
        }

        /// <summary>
        /// Returns 0 for an unparsed line; 0 is also the 'not set' value that the jump fields are
        /// tested against elsewhere.
        /// </summary>
        public int GetJumpItem()
        {
            if (mParsedStmt != null)
                return mParsedStmt.JumpItem;
            else
                return 0;
        }

        /// <summary>
        /// Child lines read a parent's JumpItem2 as the exit point they fall through to. The parent
        /// is analyzed before its children, so the value is already set when they ask.
        /// </summary>
        public int GetJumpItem2()
        {
            if (mParsedStmt != null)
                return mParsedStmt.JumpItem2;
            else
                return 0;
        }

        /// <summary>
        /// Limits children to CodeLines; the navigation and Analyze loops rely on this when they
        /// cast children.
        /// </summary>
        protected override bool IsValidChild(ISALDOM newChild)
        {
            if (newChild is CodeLine)
                return true;
            else return false;
        }

        /// <summary>
        /// Finds the child with the given hItem, then returns the first non-comment child after it,
        /// or null. If the hItem is not among the children, the index ends past the end and the
        /// result is null. Example: children Set(7), Comment(8), Call(9): hItem 7 gives Call(9),
        /// and hItem 9 gives null.
        /// </summary>
        public CodeLine GetNextLineSameIndent(long currentLinehItem)
        {
            int iCurrentChild = 0;
            while(iCurrentChild < mChildren.Count)
            {
                if (mChildren[iCurrentChild].hItem == currentLinehItem)
                    break;
                else
                    iCurrentChild++;
            }

            // advance to next child
            iCurrentChild++;

            while(iCurrentChild < mChildren.Count)
            {                
                if ((mChildren[iCurrentChild] as CodeLine).StatementType != StatementType.Comment)                
                    return (mChildren[iCurrentChild] as CodeLine);
                else
                    iCurrentChild++;
            }

            return null;
        }

        /// <summary>
        /// Same search as GetNextLineSameIndent, but When SqlError and When Exception lines are
        /// skipped as well. Emit skips those lines in normal order, so they cannot serve as branch
        /// targets.
        /// </summary>
        public CodeLine GetNextBranchLineSameIndent(long currentLinehItem)
        {
            int iCurrentChild = 0;
            while(iCurrentChild < mChildren.Count)
            {
                if (mChildren[iCurrentChild].hItem == currentLinehItem)
                    break;
                else
                    iCurrentChild++;
            }

            // advance to next child
            iCurrentChild++;

            while (iCurrentChild < mChildren.Count)
            {
                if ((mChildren[iCurrentChild] as CodeLine).StatementType != StatementType.Comment &&
                    (mChildren[iCurrentChild] as CodeLine).StatementType != StatementType.SqlCatch &&
                    (mChildren[iCurrentChild] as CodeLine).StatementType != StatementType.WhenCatch)
                    return (mChildren[iCurrentChild] as CodeLine);
                else
                    iCurrentChild++;
            }

            return null;
        }        


        /// <summary>
        /// Same search as GetNextLineSameIndent. When no later non-comment child exists, the search
        /// continues after this line inside its own parent, climbing outward until a line is found
        /// or a CodeBlock answers.
        /// </summary>
        public CodeLine GetNextLineSameIndentOrLess(long currentLinehItem)
        {
            int iCurrentChild = 0;
            while(iCurrentChild < mChildren.Count)
            {
                if (mChildren[iCurrentChild].hItem == currentLinehItem)
                    break;
                else
                    iCurrentChild++;
            }

            // advance to next child
            iCurrentChild++;

            while (iCurrentChild < mChildren.Count)
            {                
                if ((mChildren[iCurrentChild] as CodeLine).StatementType != StatementType.Comment)                
                    return (mChildren[iCurrentChild] as CodeLine);
                else
                    iCurrentChild++;
            }

            // Passing this line's own mhItem makes the parent search after this line, which yields
            // the next line at a lower indent.
            if (mParent is CodeBlock)
                return (mParent as CodeBlock).GetNextLineSameIndent(mhItem);
            else
                return (mParent as CodeLine).GetNextLineSameIndentOrLess(mhItem);
        }
        
        /// <summary>
        /// Branch-target form of GetNextLineSameIndentOrLess: it skips comments, SqlCatch and
        /// WhenCatch lines and climbs through parents in the same way.
        /// </summary>
        public CodeLine GetNextBranchLineSameIndentOrLess(long currentLinehItem)
        {
            int iCurrentChild = 0;
            while(iCurrentChild < mChildren.Count)
            {
                if (mChildren[iCurrentChild].hItem == currentLinehItem)
                    break;
                else
                    iCurrentChild++;
            }

            // advance to next child
            iCurrentChild++;

            while (iCurrentChild < mChildren.Count)
            {
                if ((mChildren[iCurrentChild] as CodeLine).StatementType != StatementType.Comment &&
                    (mChildren[iCurrentChild] as CodeLine).StatementType != StatementType.SqlCatch &&
                    (mChildren[iCurrentChild] as CodeLine).StatementType != StatementType.WhenCatch)
                    return (mChildren[iCurrentChild] as CodeLine);
                else
                    iCurrentChild++;
            }

            if (mParent is CodeBlock)
                return (mParent as CodeBlock).GetNextBranchLineSameIndent(mhItem);
            else
                return (mParent as CodeLine).GetNextBranchLineSameIndentOrLess(mhItem);
        }
        
        #region I/O

        /// <summary>
        /// Writes the type, then the text, then each child inside the same element, so the nesting
        /// of the tree is kept; Text is written as stored.
        /// </summary>
        internal override void Save(StreamWriter saveFile)
        {
            saveFile.WriteLine("<CodeLine>");
            saveFile.WriteLine("<type>" + mStmtType.ToString() + "</type>");
            saveFile.WriteLine("<text>" + mLine + "</text>");
            foreach (SALDOMBase node in mChildren)
            {
                node.Save(saveFile);
            }
            saveFile.WriteLine("</CodeLine>");
        }
        #endregion I/O

        /// <summary>
        /// Handler for the statement's EmitSqlCatchEvent, subscribed only while a line that has a
        /// WhenCatchBlock is emitted. It opens a catch for SalSqlException under this line's
        /// CatchBlockID, emits the SqlCatch line and its body as the handler, and closes the
        /// try/catch. Returns false when no SqlCatch line is attached.
        /// </summary>
        bool mParsedStmt_EmitSqlCatchEvent()
        {
            // Emit the SqlCatch statement - the label
            if (mWhenCatchBlock != null)
            {
                // Without this flag the SqlCatch line's Emit would return before emitting
                // anything.
                mWhenCatchBlock.EmitWhenCatch = true;
                CompilationContext.EmitEngine.BeginCatch("[Elmerio.TD.Runtime.Database]Elmerio.TD.Runtime.Database.SalSqlException", mhItem, mCatchBlockID);
                // For statements other than Call, catch$Return is set to 0 at the start of the
                // handler, before the handler body runs; Call statements skip this store.
                if (mParsedStmt != null && mParsedStmt.StateType != StatementType.Call)
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, "catch$Return", mhItem);
                }
                mWhenCatchBlock.Emit();
                CompilationContext.EmitEngine.EndTryCatch(mhItem, mCatchBlockID);
                // Pushes catch$Return onto the evaluation stack once the try/catch is closed.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, "catch$Return", mhItem);
                mWhenCatchBlock.EmitWhenCatch = false;
                return true;
            }
            return false;
        }
        #region Handling Analyze
        /// <summary>
        /// One parser shared by every CodeLine. It is created on first use and cleared after each
        /// line is parsed, so no parse state carries over to the next line.
        /// </summary>
        static Parser mSharedParser;

        /// <summary>
        /// Code scope must run before Usage scope, because Usage calls AnalyzeUsage on the
        /// Statement that Code scope creates. A line is parsed and given its jump targets before
        /// any child is analyzed. That order lets children read the parent's jump items, and lets
        /// Case lines add themselves to the parent Select's branch list.
        /// </summary>
        public override void Analyze(AnalyzeScope scope)
        {
            CodeLine prevStmt = null;
            if (scope == AnalyzeScope.Code)
            {
                //Parse and analyze this statement
                if (mSharedParser == null)
                    mSharedParser = new Parser();
                    
                mParsedStmt = new Statement();
                try
                {
                    mParsedStmt.hItem = mhItem;
                    // The hItem is set first so the Statement can refer to its own line while it
                    // parses.
                    mParsedStmt.Parse(mStmtType, mLine, mSharedParser, (ISymbol)mHostObject);
                                        
                    // Jump targets depend only on the positions of siblings and ancestors, so they
                    // are set now, before the statement itself is analyzed.
                    GetBranchItems();

                    // This line's own When and try flags were set earlier, by an ancestor or an
                    // earlier sibling during its AnalyzeWhen. They are copied onto the Statement
                    // just below.
                    AnalyzeWhen();
                    if (mIsWhenCatchChild)
                    {
                        mParsedStmt.IsWhenCatchStmt = true;
                        mParsedStmt.WhenCatchID = mWhenCatchID;
                    }
                    else if (mIsWhenExceptionChild)
                    {
                        mParsedStmt.IsWhenExceptionChild = true;
                        mParsedStmt.WhenExceptionID = mWhenExceptionID;
                    }

                    if (mIsTryChild)
                        mParsedStmt.IsTryChild = true;

                    // analyze statement
                    mParsedStmt.Analyze((ISymbol)mHostObject, mhItem);
                }
                catch (AnalyzeException ae)
                {
                    // Fatal and internal-abort failures stop the whole analysis. Other
                    // AnalyzeExceptions are swallowed, so processing goes on to the children.
                    if (ae.FailureSeverity == ErrorSeverity.FatalError ||
                        ae.FailureSeverity == ErrorSeverity.InternalAbort)
                        throw ae;                    
                }
                catch(Exception e)
                {
                    // Any other exception is recorded against this line as an internal error, and
                    // analysis continues.
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.UnknownAnalyze, ErrorSeverity.InternalError, mhItem, e.Message);
                }
                mSharedParser.Clear();

                foreach (CodeLine ch in mChildren)
                {
                    // An Else or Else If must follow an If or Else If among the non-comment
                    // children. Comments in between do not break the pairing, since prevStmt skips
                    // them. The error is reported on this parent line.
                    if (ch.StatementType == StatementType.Else ||
                        ch.StatementType == StatementType.ElseIf)
                    {
                        if (prevStmt == null ||
                            (prevStmt.StatementType != StatementType.If && prevStmt.StatementType != StatementType.ElseIf))
                        {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.ElseWithoutIf, ErrorSeverity.InternalError, mhItem, "");
                        }
                    }
                    // Call and Set lines do not own statements. Each of their children is turned
                    // into a comment before it is analyzed, so it is parsed as a comment.
                    if (mStmtType == StatementType.Call || mStmtType == StatementType.Set)
                    {
                        if (ch.StatementType != StatementType.Comment)
                        {
                            ch.StatementType = StatementType.Comment;
                        }
                    }

                    ch.Analyze(scope);
                    if (ch.StatementType != StatementType.Comment)
                        prevStmt = ch;
                }
            }
            else if (scope == AnalyzeScope.Usage)
            {
                // Expects the mParsedStmt made by an earlier Code-scope pass; after MarkDirty it
                // is null.
                mParsedStmt.AnalyzeUsage();
                foreach (CodeLine ch in mChildren)
                    ch.Analyze(scope);
            }
        }
        /// <summary>
        /// Sets up When SqlError and When Exception regions and checks where End Exception and
        /// ReThrow lines are placed. Returns false after recording an error that stops the setup.
        /// </summary>
        private bool AnalyzeWhen()
        {
            if (this.StatementType == StatementType.SqlCatch)
            {
                // A nonzero ID means an enclosing SqlCatch already numbered this line through
                // MarkAsSqlCatchChild, so it keeps that ID instead of 1.
                if (mWhenCatchID != 0)
                    return true;
                mWhenCatchID = 1;
                for (int ch = 0; ch < mChildren.Count; ch++)
                {
                    if (mChildren[ch] is CodeLine)
                        (mChildren[ch] as CodeLine).MarkAsSqlCatchChild(mWhenCatchID);
                }
            }
            else if (this.StatementType == StatementType.WhenCatch)
            {
                // The When Exception line comes before the lines it protects. The next non-comment
                // sibling starts the try range, which runs to the next End Exception sibling.
                // Example: When Exception, Set a, Call b, End Exception gives Set a as begin-try
                // and End Exception as end-try.
                CodeLine beginTryBlock = null;
                CodeLine lastCodeLineInTryBlcok = null;
                CodeLine endTryBlock = null;
                CodeLine nextLine = null;

                if (mParent is CodeBlock)
                {
                    beginTryBlock = (mParent as CodeBlock).GetNextLineSameIndent(mhItem);
                    // A When Exception followed directly by another When Exception has no try
                    // lines between them.
                    if (beginTryBlock != null && beginTryBlock.StatementType == StatementType.WhenCatch)
                    {
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.EmptyFunctionBlock, ErrorSeverity.Error, mhItem,"");
                        return false;
                    }
                }
                else
                {
                    beginTryBlock = (mParent as CodeLine).GetNextLineSameIndent(mhItem);
                    if (beginTryBlock != null && beginTryBlock.StatementType == StatementType.WhenCatch)
                    {
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.EmptyFunctionBlock, ErrorSeverity.Error, mhItem, "");
                        return false;
                    }
                }

                // Zero means no enclosing When Exception has numbered this line; nested ones
                // already got parent+1 from MarkAsExceptionCatchChild.
                if (mWhenExceptionID == 0)
                    mWhenExceptionID = 8001;

                if (beginTryBlock != null)
                {
                    beginTryBlock.WhenExceptionID = mWhenExceptionID;
                    beginTryBlock.IsBeginTry = true;
                }
                else
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.EmptyTryBlock, ErrorSeverity.Error, mhItem, "");
                    return false;
                }

                for (int iChild = 0; iChild < mChildren.Count; iChild++)
                {
                    if (mChildren[iChild] is CodeLine)
                        (mChildren[iChild] as CodeLine).MarkAsExceptionCatchChild(mWhenExceptionID);
                }

                if (beginTryBlock != null)
                    beginTryBlock.MarkAsTryBlockChild();

                // Walks the siblings after the begin-try line and marks each one as inside the try
                // until an End Exception is found. SqlCatch and WhenCatch siblings are passed over
                // without being marked.
                nextLine = beginTryBlock;
                while (endTryBlock == null && nextLine != null)
                {
                    if (mParent is CodeBlock)
                        nextLine = (mParent as CodeBlock).GetNextLineSameIndent(nextLine.hItem);
                    else
                        nextLine = (mParent as CodeLine).GetNextLineSameIndent(nextLine.hItem);

                    if (nextLine != null && nextLine.StatementType == StatementType.EndCatch)
                    {
                        endTryBlock = nextLine;
                        break;
                    }
                    else if (nextLine != null && nextLine.StatementType != StatementType.SqlCatch &&
                        nextLine.StatementType != StatementType.WhenCatch)
                    {
                        // Just go one one line before we get to the end try
                        nextLine.MarkAsTryBlockChild();
                        lastCodeLineInTryBlcok = nextLine;
                    }
                }

                //if End Try is not present, assume after try block is finished, we assume the last code line of try is end try block
                if (endTryBlock == null)
                {
                    if (lastCodeLineInTryBlcok != null)
                        endTryBlock = lastCodeLineInTryBlcok;
                    else
                        endTryBlock = beginTryBlock;
                }

                if (endTryBlock != null)
                {
                    // The end-try line emits the catch handler after itself. Earlier siblings are
                    // analyzed first, so an End Exception line already has IsEndTry set when its
                    // own AnalyzeWhen runs.
                    endTryBlock.IsEndTry = true;
                    endTryBlock.WhenExceptionBlock = this;
                    endTryBlock.ExceptionBlockID = mWhenExceptionID;
                }
                else
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.EmptyCatchBock, ErrorSeverity.Error, mhItem, "");
                    return false;
                }
            }
            else if (this.StatementType == StatementType.EndCatch)
            {
                // An End Exception that no preceding When Exception claimed as its end-try line is
                // reported here.
                if (!this.mIsEndTry)
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.UnExpectedEndCatch, ErrorSeverity.Error, mhItem, ""); 
                }
            }

            // ReThrow is accepted only inside a When Exception body, where
            // MarkAsExceptionCatchChild gave it a nonzero ID.
            if (this.StatementType == StatementType.RethrowCatch && this.mWhenExceptionID == 0)
            {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.UnExpectedReThrowCatch, ErrorSeverity.Error, mhItem, "");
            }

            return true;
        }
        /// <summary>
        /// Marks this line and all its descendants as inside a When SqlError body. A nested
        /// SqlCatch starts a new level one above its parent's ID, and its body gets that level:
        /// under parent ID 1, the nested line and its children get 2.
        /// </summary>
        private void MarkAsSqlCatchChild(Int16 parentID)
        {
            mIsWhenCatchChild = true;
            if (this.StatementType == StatementType.SqlCatch)
                mWhenCatchID = (Int16)(parentID + 1);
            else
                mWhenCatchID = parentID;
            for (int ch = 0; ch < mChildren.Count; ch++)
            {
                if (mChildren[ch] is CodeLine)
                    (mChildren[ch] as CodeLine).MarkAsSqlCatchChild(mWhenCatchID);
            }
        }

        /// <summary>
        /// Same marking for When Exception bodies. Example: an outer ID of 8001 gives 8002 to a
        /// nested When Exception and to its body.
        /// </summary>
        private void MarkAsExceptionCatchChild(Int16 parentID)
        {
            mIsWhenExceptionChild = true;
            if (this.StatementType == StatementType.WhenCatch)
                mWhenExceptionID = (Int16)(parentID + 1);
            else
                mWhenExceptionID = parentID;
            for (int ch = 0; ch < mChildren.Count; ch++)
            {
                if (mChildren[ch] is CodeLine)
                    (mChildren[ch] as CodeLine).MarkAsExceptionCatchChild(mWhenExceptionID);
            }
        }

        /// <summary>
        /// Marks this line and all its descendants as inside a try range.
        /// </summary>
        private void MarkAsTryBlockChild()
        {
            mIsTryChild = true;
            for (int ch = 0; ch < mChildren.Count; ch++)
            {
                if (mChildren[ch] is CodeLine)
                    (mChildren[ch] as CodeLine).MarkAsTryBlockChild();
            }
        }

        /// <summary>
        /// Walks this line and the siblings after it. Once a SqlCatch line has been passed, each
        /// later line whose Statement has a SQL exception parameter and no handler yet is bound to
        /// the nearest preceding SqlCatch. The same is then done starting from each child. It reads
        /// Statement, so Code-scope analysis must come first.
        /// </summary>
        public void AnalyzeForCatchNeeded()
        {
            CodeLine whenCatchNameLine = null;
            CodeLine line = this;
            bool catchFound = false;
            while (line != null)
            {
                if (line.StatementType == StatementType.SqlCatch)
                {
                    whenCatchNameLine = line;
                    catchFound = true;
                }
                if (catchFound)
                {
                    // Lines before the first SqlCatch sibling are never bound, since catchFound is
                    // still false for them. A line already bound is not rebound when a later call
                    // walks the same siblings again.
                    if (line.Statement.AnySQLExceptionParam() && line.WhenCatchBlock == null)
                    {
                        line.WhenCatchBlock = whenCatchNameLine;
                        line.CatchBlockID = whenCatchNameLine.WhenCatchID;
                        line.Statement.SetTryBranchFlag(whenCatchNameLine.WhenCatchID);
                    }
                }
                if (mParent is CodeBlock)
                    line = (mParent as CodeBlock).GetNextLineSameIndent(line.hItem);
                else
                    line = (mParent as CodeLine).GetNextLineSameIndent(line.hItem);
            }

            for (int ch = 0; ch < mChildren.Count; ch++)
            {
                if (mChildren[ch] is CodeLine)
                    (mChildren[ch] as CodeLine).AnalyzeForCatchNeeded();
            }
        }

        #region Handling Control Flow Pointers
        /// <summary>
        /// Picks the jump-target routine by statement kind. Other kinds get no targets and false is
        /// returned, which Analyze ignores.
        /// </summary>
        private bool GetBranchItems()
        {
            switch (this.StatementType)
            {
                case StatementType.If:
                case StatementType.ElseIf:
                    return GetBranchItemsIf();

                case StatementType.Else:
                    return GetBranchItemsElse();

                case StatementType.While:
                case StatementType.Loop:
                    return GetBranchItemsWhileLoop();

                case StatementType.Break:
                    return GetBranchItemsBreak();

                case StatementType.Select:
                    return GetBranchItemsSelect();

                case StatementType.Case:
                case StatementType.Default:
                    return GetBranchItemsCaseOrDefault();

                case StatementType.Set:
                case StatementType.Return:
                    return GetBranchItemsSetOrReturn();
            }

            //This statement doesn't need branch items
            return false;
        }
        /// <summary>
        /// JumpFirstChild is the first body line, JumpItem the next branch line after this one, and
        /// JumpItem2 the first line past the whole If/Else If/Else chain. Example: If a, Else, Set
        /// x at one level gives JumpItem = the Else's hItem and JumpItem2 = Set x's hItem. With no
        /// body lines, JumpFirstChild falls back to JumpItem2.
        /// </summary>
        private bool GetBranchItemsIf()
        {
            CodeLine nextBranchLine;

            if (mParent is CodeBlock)
                nextBranchLine = (mParent as CodeBlock).GetNextBranchLineSameIndent(mhItem);
            else
                nextBranchLine = (mParent as CodeLine).GetNextBranchLineSameIndent(mhItem);

            CodeLine nextBranchLine2;

            if (this.Children.Count > 0)
            {
                for (int i = 0; i < mChildren.Count; i++)
                {
                    if ((mChildren[i] as CodeLine).StatementType != StatementType.Comment &&
                        (mChildren[i] as CodeLine).StatementType != StatementType.SqlCatch &&
                (mChildren[i] as CodeLine).StatementType != StatementType.WhenCatch)
                    {
                        mParsedStmt.JumpFirstChild = this.Children[i].hItem;
                        break;
                    }
                }
            }

            if (nextBranchLine != null)
            {
                //1st place to jump is the next branch
                mParsedStmt.JumpItem = nextBranchLine.hItem;

                //now the second place to jump...
                //find the second branch
                if (mParent is CodeBlock)
                    nextBranchLine2 = (mParent as CodeBlock).GetNextBranchLineSameIndent(nextBranchLine.hItem);
                else
                    nextBranchLine2 = (mParent as CodeLine).GetNextBranchLineSameIndent(nextBranchLine.hItem);

                // The kind of the next branch line decides where the chain ends.
                switch (nextBranchLine.StatementType)
                {
                    // After an Else the chain ends, so the line after the Else becomes JumpItem2.
                    // An Else or Else If right after an Else is reported as an error.
                    case StatementType.Else:
                        if (nextBranchLine2 != null)
                        {
                            if (nextBranchLine2.StatementType == StatementType.Else ||
                                nextBranchLine2.StatementType == StatementType.ElseIf)
                            {
                                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.ElseAloneFollowingStatement, ErrorSeverity.Error, nextBranchLine2.hItem, "");
                                return false;
                            }
                            else
                            {
                                mParsedStmt.JumpItem2 = nextBranchLine2.hItem;
                                if (mParsedStmt.JumpFirstChild == 0)
                                    mParsedStmt.JumpFirstChild = mParsedStmt.JumpItem2;
                                return true;
                            }
                        }
                        break;

                    // Else If lines are skipped until the first other line, which becomes
                    // JumpItem2.
                    case StatementType.ElseIf:
                        while (nextBranchLine2 != null)
                        {
                            if (nextBranchLine2.StatementType == StatementType.Else ||
                                nextBranchLine2.StatementType == StatementType.ElseIf)
                            {
                                if (mParent is CodeBlock)
                                    nextBranchLine2 = (mParent as CodeBlock).GetNextBranchLineSameIndent(nextBranchLine2.hItem);
                                else
                                    nextBranchLine2 = (mParent as CodeLine).GetNextBranchLineSameIndent(nextBranchLine2.hItem);
                            }
                            else
                            {
                                mParsedStmt.JumpItem2 = nextBranchLine2.hItem;
                                if (mParsedStmt.JumpFirstChild == 0)
                                    mParsedStmt.JumpFirstChild = mParsedStmt.JumpItem2;
                                return true;
                            }
                        }
                        break;

                    // Any other next line is itself the first line past the If, so JumpItem and
                    // JumpItem2 both point at it.
                    default:
                        mParsedStmt.JumpItem2 = nextBranchLine.hItem;
                        if (mParsedStmt.JumpFirstChild == 0)
                            mParsedStmt.JumpFirstChild = mParsedStmt.JumpItem2;
                        return true;
                }

                //We get to here if either:
                // - no else or else if follows this if
                // - we only find more else ifs - we implement Else Ifs as Ifs with a higher indent level

                if (mParent is CodeBlock)
                {
                    mParsedStmt.JumpItem2 = -2;
                    if (mParsedStmt.JumpFirstChild == 0)
                        mParsedStmt.JumpFirstChild = mParsedStmt.JumpItem2;//-2 means the end of this function.
                    return true;
                }
                else if ((mIsWhenCatchChild && (mParent as CodeLine).StatementType == StatementType.SqlCatch) ||
                    (mIsWhenExceptionChild && (mParent as CodeLine).StatementType == StatementType.WhenCatch))
                {
                    mParsedStmt.JumpItem2 = -3;
                    return true;
                }
                else
                {
                    // When the chain runs to the end of a nested body, the exit is the enclosing
                    // statement's JumpItem2. Inside a While, for example, that is the While's own
                    // hItem, so falling off the end goes back to the loop head.
                    switch ((mParent as CodeLine).StatementType)
                    {
                        case StatementType.While:
                        case StatementType.Loop:
                        case StatementType.If:
                        case StatementType.ElseIf:
                        case StatementType.Case:
                        case StatementType.Default:
                            if (mParsedStmt.JumpItem == 0)
                                mParsedStmt.JumpItem = (mParent as CodeLine).GetJumpItem2();
                            mParsedStmt.JumpItem2 = (mParent as CodeLine).GetJumpItem2();
                            return true;

                        case StatementType.Else:
                            mParsedStmt.JumpItem2 = (mParent as CodeLine).GetJumpItem2();
                            if (mParsedStmt.JumpFirstChild == 0)
                                mParsedStmt.JumpFirstChild = mParsedStmt.JumpItem2;
                            return true;

                        default:
                            // For other parents, the next branch line at this or a lower indent is
                            // used, or -3 or -2 when none is left.
                            nextBranchLine = (mParent as CodeLine).GetNextBranchLineSameIndentOrLess(mhItem);
                            if (nextBranchLine != null)
                            {
                                if (mParsedStmt.JumpItem == 0)
                                    mParsedStmt.JumpItem = nextBranchLine.hItem;
                            }
                            else if (mIsWhenCatchChild || mIsWhenExceptionChild)
                                mParsedStmt.JumpItem = -3;
                            else
                                mParsedStmt.JumpItem = -2;//-2 means the end of this function.
                            break;
                    }
                }
            }
            else
            {
                // No branch line follows this If, so both targets come from the surrounding
                // context, checked in the same order as above.
                if (mParent is CodeBlock)
                {
                    mParsedStmt.JumpItem = -2;
                    mParsedStmt.JumpItem2 = -2;
                    if (mParsedStmt.JumpFirstChild == 0)
                        mParsedStmt.JumpFirstChild = mParsedStmt.JumpItem2;
                    return true;
                }
                else if ((mIsWhenCatchChild && (mParent as CodeLine).StatementType == StatementType.SqlCatch) ||
                    (mIsWhenExceptionChild && (mParent as CodeLine).StatementType == StatementType.WhenCatch))
                {
                    mParsedStmt.JumpItem = -3;
                    mParsedStmt.JumpItem2 = -3;
                    return true;
                }
                else
                {
                    switch ((mParent as CodeLine).StatementType)
                    {
                        case StatementType.While:
                        case StatementType.Loop:
                        case StatementType.If:
                        case StatementType.Else:
                        case StatementType.ElseIf:
                            mParsedStmt.JumpItem = (mParent as CodeLine).GetJumpItem2();
                            mParsedStmt.JumpItem2 = (mParent as CodeLine).GetJumpItem2();
                            if (mParsedStmt.JumpFirstChild == 0)
                                mParsedStmt.JumpFirstChild = mParsedStmt.JumpItem2;
                            return true;

                        default:
                            nextBranchLine = (mParent as CodeLine).GetNextBranchLineSameIndentOrLess(mhItem);
                            if (nextBranchLine != null)
                            {
                                mParsedStmt.JumpItem = nextBranchLine.hItem;
                                mParsedStmt.JumpItem2 = nextBranchLine.hItem;
                                return true;
                            }
                            else
                            {
                                if (mIsWhenCatchChild || mIsWhenExceptionChild)
                                {
                                    mParsedStmt.JumpItem = -3;
                                    mParsedStmt.JumpItem2 = -3;
                                }
                                else
                                {
                                    mParsedStmt.JumpItem = -2;//-2 means the end of this function.
                                    mParsedStmt.JumpItem2 = -2;
                                }
                                if (mParsedStmt.JumpFirstChild == 0)
                                    mParsedStmt.JumpFirstChild = mParsedStmt.JumpItem2;//-2 means the end of this function.
                                return true;                                
                            }        
                    }
                }
            }
            return false;
        }
        /// <summary>
        /// Only JumpItem2 is set: to the line after the Else, or, when none follows, to a target
        /// taken from the surrounding context as for If.
        /// </summary>
        private bool GetBranchItemsElse()
        {
            CodeLine nextBranchLine;
            bool bJumpIslineAfter = true;

            if (mParent is CodeBlock)
                nextBranchLine = (mParent as CodeBlock).GetNextBranchLineSameIndent(mhItem);
            else
                nextBranchLine = (mParent as CodeLine).GetNextBranchLineSameIndent(mhItem);

            if (nextBranchLine != null)
            {
                if (nextBranchLine.StatementType == StatementType.Else ||
                    nextBranchLine.StatementType == StatementType.ElseIf)
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.ElseAloneFollowingStatement, ErrorSeverity.Error, nextBranchLine.hItem, "");
                    return false;
                }
                else
                {
                    mParsedStmt.JumpItem2 = nextBranchLine.hItem;
                    // JumpIsNextLine is set to true whenever a following line exists.
                    mParsedStmt.JumpIsNextLine = bJumpIslineAfter;
                    bJumpIslineAfter = false;
                    return true;
                }
            }
            else if (mParent is CodeBlock)
            {
                mParsedStmt.JumpItem2 = -2;
                return true;
            }
            else if ((mIsWhenCatchChild && (mParent as CodeLine).StatementType == StatementType.SqlCatch) ||
                    (mIsWhenExceptionChild && (mParent as CodeLine).StatementType == StatementType.WhenCatch))
            {
                mParsedStmt.JumpItem2 = -3;
                return true;
            }
            else
            {
                switch ((mParent as CodeLine).StatementType)
                {
                    case StatementType.While:
                    case StatementType.Loop:
                    case StatementType.If:
                    case StatementType.Else:
                    case StatementType.ElseIf:
                    case StatementType.Case:
                    case StatementType.Default:
                        mParsedStmt.JumpItem2 = (mParent as CodeLine).GetJumpItem2();
                        return true;

                    default:
                        nextBranchLine = (mParent as CodeLine).GetNextBranchLineSameIndentOrLess(mhItem);
                        if (nextBranchLine != null)
                            mParsedStmt.JumpItem2 = nextBranchLine.hItem;
                        else if (mIsWhenCatchChild || mIsWhenExceptionChild)
                            mParsedStmt.JumpItem2 = -3;
                        else
                            mParsedStmt.JumpItem2 = -2;
                        return true;
                }
            }
        }
        /// <summary>
        /// JumpItem2 is the loop's own hItem, the point its body returns to. JumpItem is the first
        /// line after the loop, or a context target when there is none. JumpFirstChild is the first
        /// body line, falling back to JumpItem for an empty body.
        /// </summary>
        private bool GetBranchItemsWhileLoop()
        {
            mParsedStmt.JumpItem2 = mhItem;

            CodeLine nextBranchLine;

            if (mParent is CodeBlock)
                nextBranchLine = (mParent as CodeBlock).GetNextBranchLineSameIndent(mhItem);
            else
                nextBranchLine = (mParent as CodeLine).GetNextBranchLineSameIndent(mhItem);

            if (this.Children.Count > 0)
            {
                for (int i = 0; i < mChildren.Count; i++)
                {
                    if ((mChildren[i] as CodeLine).StatementType != StatementType.Comment &&
                        (mChildren[i] as CodeLine).StatementType != StatementType.SqlCatch &&
                (mChildren[i] as CodeLine).StatementType != StatementType.WhenCatch)
                    {
                        mParsedStmt.JumpFirstChild = this.Children[i].hItem;
                        break;
                    }
                }
            }
            if (nextBranchLine != null)
            {
                mParsedStmt.JumpItem = nextBranchLine.hItem;
                if (mParsedStmt.JumpFirstChild == 0)
                    mParsedStmt.JumpFirstChild = mParsedStmt.JumpItem;
                return true;
            }
            else if (mParent is CodeBlock)
            {
                mParsedStmt.JumpItem = -2;
                if (mParsedStmt.JumpFirstChild == 0)
                    mParsedStmt.JumpFirstChild = mParsedStmt.JumpItem;
                return true;//Last line of block both the same
            }
            else if ((mIsWhenCatchChild && (mParent as CodeLine).StatementType == StatementType.SqlCatch) ||
                    (mIsWhenExceptionChild && (mParent as CodeLine).StatementType == StatementType.WhenCatch))
            {
                mParsedStmt.JumpItem = -3;
                return true;
            }
            else
            {
                switch ((mParent as CodeLine).StatementType)
                {
                    case StatementType.While:
                    case StatementType.Loop:
                    case StatementType.If:
                    case StatementType.ElseIf:
                    case StatementType.Else:
                    case StatementType.Case:
                    case StatementType.Default:
                        mParsedStmt.JumpItem = (mParent as CodeLine).GetJumpItem2();
                        if (mParsedStmt.JumpFirstChild == 0)
                            mParsedStmt.JumpFirstChild = mParsedStmt.JumpItem;
                        return true;

                    default:
                        nextBranchLine = (mParent as CodeLine).GetNextBranchLineSameIndentOrLess(mhItem);
                        if (nextBranchLine != null)
                        {
                            mParsedStmt.JumpItem = nextBranchLine.hItem;
                            if (mParsedStmt.JumpFirstChild == 0)
                                mParsedStmt.JumpFirstChild = mParsedStmt.JumpItem;
                            return true;
                        }
                        else
                        {
                            if (mIsWhenCatchChild || mIsWhenExceptionChild)
                                mParsedStmt.JumpItem = -3;
                            else
                                mParsedStmt.JumpItem = -2;
                            if (mParsedStmt.JumpFirstChild == 0)
                                mParsedStmt.JumpFirstChild = mParsedStmt.JumpItem;
                            return true;
                        }
                }
            }
        }
        /// <summary>
        /// Takes the JumpItem of the construct being left, which was set when that ancestor was
        /// analyzed. An unnamed Break leaves the nearest While, Loop, Case or Default. A named
        /// Break passes While, Case and Default lines and stops only at a Loop with the same
        /// StateConstant. Reaching the CodeBlock is an error.
        /// </summary>
        private bool GetBranchItemsBreak()
        {
            //Loop up the tree of nodes, either failing (we're not in a suitable loop)
            //or finding a place to jump to.
            for(ISALDOM searchNode = mParent; searchNode != null; searchNode = searchNode.Parent)
            {
                if (searchNode is CodeBlock)
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.BreakNotInWhileorSelect, ErrorSeverity.Error, mhItem, "");
                    return false;
                }
                CodeLine st = searchNode as CodeLine;
                switch (st.StatementType)
                {
                    case StatementType.While:
                    case StatementType.Loop:
                        if (mParsedStmt.StateConstant != null && mParsedStmt.StateConstant.Length > 0)
                        {
                            //This break has a reference to the loop its supposed to leave
                            if (st.StatementType == StatementType.Loop && mParsedStmt.StateConstant.Equals(st.mParsedStmt.StateConstant))
                            {
                                mParsedStmt.JumpItem = st.GetJumpItem();                                
                                return true;
                            }
                        }
                        else
                        {
                            mParsedStmt.JumpItem = st.GetJumpItem();                            
                            return true;
                        }
                        break;
                    case StatementType.Case:
                    case StatementType.Default:
                        // A Break that names a Loop leaves that Loop, through any Select in it.
                        if (mParsedStmt.StateConstant == null || mParsedStmt.StateConstant.Length == 0)
                        {
                            mParsedStmt.JumpItem = st.GetJumpItem();
                            return true;
                        }
                        break;
                    default:
                        break;
                }
            }

            // Reached only if the climb ends without meeting a CodeBlock. A named Break reports
            // its name, and an unnamed one reports BreakNotInWhileorSelect.
            if (mParsedStmt.StateConstant != null && mParsedStmt.StateConstant.Length > 0)
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.ElseAloneFollowingStatement, ErrorSeverity.Error, mhItem, mParsedStmt.StateConstant);
            else
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.BreakNotInWhileorSelect, ErrorSeverity.Error, mhItem, "");
            return false;
        }
        /// <summary>
        /// JumpItem is the exit of the whole Select, found the same way as a While's exit, and Case
        /// and Default children copy it. The branch list is created here, before the children are
        /// analyzed, so each Case or Default can add itself in order.
        /// </summary>
        private bool GetBranchItemsSelect()
        {
            CodeLine nextBranchLine;

            if (mParent is CodeBlock)
                nextBranchLine = (mParent as CodeBlock).GetNextBranchLineSameIndent(mhItem);
            else
                nextBranchLine = (mParent as CodeLine).GetNextBranchLineSameIndent(mhItem);

            if (nextBranchLine != null)
            {
                mParsedStmt.JumpItem = nextBranchLine.hItem;
            }
            else if (mParent is CodeBlock)
            {
                mParsedStmt.JumpItem = -2;
            }
            else if ((mIsWhenCatchChild && (mParent as CodeLine).StatementType == StatementType.SqlCatch) ||
                    (mIsWhenExceptionChild && (mParent as CodeLine).StatementType == StatementType.WhenCatch))
            {
                mParsedStmt.JumpItem = -3;
            }
            else
            {
                switch ((mParent as CodeLine).StatementType)
                {
                    case StatementType.While:
                    case StatementType.Loop:
                    case StatementType.If:
                    case StatementType.Else:
                    case StatementType.ElseIf:
                    case StatementType.Case:
                    case StatementType.Default:
                        mParsedStmt.JumpItem = (mParent as CodeLine).GetJumpItem2();
                        break;

                    default:
                        nextBranchLine = (mParent as CodeLine).GetNextBranchLineSameIndentOrLess(mhItem);
                        if (nextBranchLine != null)
                            mParsedStmt.JumpItem = nextBranchLine.hItem;
                        if (mIsWhenCatchChild || mIsWhenExceptionChild)
                            mParsedStmt.JumpItem = -3;
                        else
                            mParsedStmt.JumpItem = -2;
                        break;                        
                }
            }

            // The count only sets the capacity; the list starts empty.
            mParsedStmt.SelectBranchs = new List<SelectCaseInfo>(mChildren.Count);
            
            return true;
        }
        /// <summary>
        /// A Case or Default must sit directly under a Select. It takes the Select's exit as its
        /// JumpItem, which a Break inside it jumps to. It also records its hItem, expression and
        /// kind in the Select's branch list for dispatch.
        /// </summary>
        private bool GetBranchItemsCaseOrDefault()
        {
            if (mParent is CodeLine)
            {
                CodeLine parent = (mParent as CodeLine);
                if (parent.StatementType == StatementType.Select)
                {
                    mParsedStmt.JumpItem = parent.GetJumpItem();
                    
                    //for switch dispatch
                    Elmerio.TD.Compiler.Typhoon.SelectCaseInfo branch = new Elmerio.TD.Compiler.Typhoon.SelectCaseInfo(this.mhItem, mParsedStmt.StateExpression, StatementType);
                    parent.mParsedStmt.SelectBranchs.Add(branch);
                    
                    return true;
                }
            }
            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.BreakNotInWhileorSelect, ErrorSeverity.Error, mhItem, "");
            return false;
        }
        /// <summary>
        /// Set and Return point both JumpItem and JumpFirstChild at their own line.
        /// </summary>
        private bool GetBranchItemsSetOrReturn()
        {
            mParsedStmt.JumpItem = mhItem;
            mParsedStmt.JumpFirstChild = mhItem;
            return true;
        }
        #endregion Handling Control Flow Pointers
        #endregion Handling Analyze

        #region Handling Emit
        public override void Emit()
        {
            if (mParsedStmt != null)
            {
                // BeginTry is emitted before the line's own code. A SqlCatch line that starts a
                // try range opens it only during the normal walk, not while it is being emitted as
                // a handler.
                if (IsBeginTry)
                {
                    if (this.StatementType == StatementType.SqlCatch)
                    {
                        if (!this.EmitWhenCatch)
                            EmitBeginTry();
                    }
                    else
                        EmitBeginTry();
                }

                // When lines are emitted only as handlers, either from the SqlCatch event or from
                // EmitExceptionCatch; those paths set the flags checked here.
                if ((this.StatementType == StatementType.SqlCatch && !this.EmitWhenCatch) ||
                    (this.StatementType == StatementType.WhenCatch && !this.EmitingExceptionCatch))
                    return;

                // The handler is attached only while this statement emits, so the event fires for
                // this statement alone. Removing it with a new delegate of the same method and
                // target works because delegates compare by method and target.
                if (mWhenCatchBlock != null)
                {                    
                    mParsedStmt.EmitSqlCatchEvent += new Statement.EmitSqlCatch(mParsedStmt_EmitSqlCatchEvent);
                }

                // Delegate out the emit to the statement
                mParsedStmt.Emit((ISymbol)mHostObject);

                if (mWhenCatchBlock != null)
                {                    
                    mParsedStmt.EmitSqlCatchEvent -= new Statement.EmitSqlCatch(mParsedStmt_EmitSqlCatchEvent);
                }

                // Finally, emit all the kids statements
                foreach (CodeLine child in mChildren)
                    child.Emit();

                // Emit the end of the statement and shutdown any branch logic
                if (mParsedStmt.JumpItem2 != 0)
                    mParsedStmt.EmitEnd();

                // The catch handler follows the end-try line and its children, and the protected
                // region is then closed under the same ID.
                if (IsEndTry)
                {
                    EmitExceptionCatch(mExceptionBlockID);
                    CompilationContext.EmitEngine.EndTryCatch(this.mhItem, mExceptionBlockID);
                }
            }
        }

        private void EmitBeginTry()
        {
            CompilationContext.EmitEngine.BeginTry(this.mhItem, mWhenExceptionID);
        }

        /// <summary>
        /// Emits the catch part of a When Exception try. A SalSqlException is rethrown as is. Any
        /// other exception is passed to Sal.ProcessException first; if its Data has a
        /// "SALExceptionState" entry (set by Break Global) it is rethrown, otherwise the When
        /// Exception lines run as the handler body.
        /// </summary>
        private void EmitExceptionCatch(Int16 exceptionID)
        {
            if (WhenExceptionBlock != null)
            {
                // One local for each try, named from its ID, e.g. ex$8001.
                string exceptionObjName = "ex$" + exceptionID.ToString();
                CompilationContext.EmitEngine.AddLocalVarNamed(Datatype.Object, exceptionObjName, "class [mscorlib]System.Exception");                
                // Lets the When Exception line's Emit run when it is called below.
                WhenExceptionBlock.EmitingExceptionCatch = true;
                CompilationContext.EmitEngine.BeginSALCatch(mhItem, exceptionID);

                // The caught exception on the stack is saved to the local first.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, exceptionObjName, mhItem);
                
                // Two copies are loaded: ProcessException consumes one, and GetType the other.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, exceptionObjName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, exceptionObjName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "void [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.Flat.Sal::ProcessException(class[mscorlib]System.Exception)", mhItem);

                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [mscorlib]System.Type [mscorlib]System.Exception::GetType()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance string [mscorlib]System.Type::get_FullName()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"Elmerio.TD.Runtime.Database.SalSqlException\"", mhItem);
                // CompareTo returns 0 for equal names, and Ceq against 0 turns that into 1 for a
                // SalSqlException.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance int32 [mscorlib]System.String::CompareTo(string)", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, mhItem);
                CompilationContext.EmitEngine.AddCodeBranchILOffset(OpCodes.Brfalse_S, mhItem, mhItem, 3);



                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, exceptionObjName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Throw, mhItem);

                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, exceptionObjName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [mscorlib]System.Collections.IDictionary [mscorlib]System.Exception::get_Data()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"SALExceptionState\"", mhItem);
                // Contains followed by Ceq against 0 yields 1 when the key is absent.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance bool [mscorlib]System.Collections.IDictionary::Contains(object)", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, mhItem);
                // Skips 2 instructions (rethrow, nop) when the Data dictionary does not contain
                // the state key. Keep the offset in step with the lines that follow.
                CompilationContext.EmitEngine.AddCodeBranchILOffset(OpCodes.Brtrue_S, mhItem, mhItem, 2);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Rethrow, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, mhItem);

                // The When Exception line's body becomes the handler code. The flag is cleared
                // afterwards, so a later normal walk skips that line again.
                WhenExceptionBlock.Emit();
                WhenExceptionBlock.EmitingExceptionCatch = false;
            }
        }
        #endregion Handling Emit


        #region Handling Marks

        /// <summary>
        /// Dropping the parsed statement forces a new Code-scope Analyze. Until then Emit skips
        /// this line and GetJumpItem returns 0.
        /// </summary>
        public override void MarkDirty()
        {
            base.MarkDirty();
            mParsedStmt = null;
        }

        #endregion Handling Marks

        #region Handling Size

        //this is your kids responsibility to return their sizes
        public override int Size(bool includeCode)
        {
            // With code included, a line counts as 1 plus its descendants, e.g. a line with two
            // childless children gives 3. Without code it counts 0 and its children are not
            // visited.
            int size = 1;

             if (includeCode == false)
                return 0;

            //Go across all children and sum their lengths
            for (int i = 0; i < mChildren.Count; i++)
                size = size + mChildren[i].Size(includeCode);

            return size;
        }

        #endregion

    }
}
