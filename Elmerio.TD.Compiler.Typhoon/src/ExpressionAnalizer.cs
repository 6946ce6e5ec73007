/*
 * Assigns a conditional branch to each operand of an AND/OR expression tree so that it can be
 * evaluated with short-circuit jumps. Callers set TargetType, JumpItem, JumpFirstChild, hItem and
 * the exception IDs before calling AnalyzeTree, which picks the outermost true and false targets
 * and starts RecursTree. RecursTree walks the tree, passing a modified BranchTargetInfo copy down
 * the left side and the incoming info down the right side. It hands operands to SetLHTargetInfo or
 * SetRHTargetInfo, which store a MiniFrameInfo in each operand's FrameInfo. When a target is
 * another expression, MarkTarget stamps a numeric ID on that expression's leftmost leaf, so the
 * branch and its destination share the ID.
 */
using System.Diagnostics;

namespace Elmerio.TD.Compiler.Typhoon
{
    public class ExpressionAnalizer
    {
        /// <summary>
        /// Counter for IDs given to expression targets; each AnalyzeTree call resets it to 0, so
        /// the IDs are unique only within one tree.
        /// </summary>
        int mIdentifier;

        MiniFrameInfo.JumpTargetType mTargetType = MiniFrameInfo.JumpTargetType.HITEM_Target;
        public MiniFrameInfo.JumpTargetType TargetType
        {
            get
            {
                return mTargetType;
            }

            set
            {
                mTargetType = value;
            }
        }


        /// <summary>
        /// For HITEM targets this is the outermost false target.
        /// </summary>
        int mJumpItem;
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

        /// <summary>
        /// For HITEM targets this is the outermost true target.
        /// </summary>
        int mJumpFirstChild;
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

        /// <summary>
        /// Copied into every MiniFrameInfo built during analysis.
        /// </summary>
        int mhItem;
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

        /// <summary>
        /// Copied, with WhenExceptionID, into each MiniFrameInfo, where EmitBranch uses them to
        /// choose a Leave branch.
        /// </summary>
        short mTryCatchID;
        public short TryCatchID
        {
            get
            {
                return (mTryCatchID);
            }

            set
            {
                mTryCatchID = value;
            }
        }

        short mWhenExceptionID;
        public short WhenExceptionID
        {
            get
            {
                return (mWhenExceptionID);
            }

            set
            {
                mWhenExceptionID = value;
            }
        }

        public void AnalyzeTree(Expression rootExpr)
        {
            // Because the counter is reset here, a second tree restarts its expression IDs at 1.
            mIdentifier = 0;
            BranchTargetInfo ti;

            switch (mTargetType)
            {
                // For SETRTN and PARAM, both outcomes go to one special target constant, and the
                // root expression is stamped with that constant as its TargetID.
                case MiniFrameInfo.JumpTargetType.SETRTN_Target:
                    {
                        ti = new BranchTargetInfo(
                            MiniFrameInfo.SETTARGET, MiniFrameInfo.JumpTargetType.SETRTN_Target,
                            MiniFrameInfo.SETTARGET, MiniFrameInfo.JumpTargetType.SETRTN_Target);
                        rootExpr.TargetID = MiniFrameInfo.SETTARGET;
                        break;
                    }
                case MiniFrameInfo.JumpTargetType.PARAM_Target:
                    {
                        ti = new BranchTargetInfo(
                            MiniFrameInfo.PARAMTARGET, MiniFrameInfo.JumpTargetType.PARAM_Target,
                            MiniFrameInfo.PARAMTARGET, MiniFrameInfo.JumpTargetType.PARAM_Target);
                        rootExpr.TargetID = MiniFrameInfo.PARAMTARGET;
                        break;
                    }
                // Here the numeric targets come from the caller: true goes to JumpFirstChild and
                // false goes to JumpItem, and the root gets no TargetID.
                case MiniFrameInfo.JumpTargetType.HITEM_Target:
                    {
                        ti = new BranchTargetInfo(
                            mJumpFirstChild, MiniFrameInfo.JumpTargetType.HITEM_Target,
                            mJumpItem, MiniFrameInfo.JumpTargetType.HITEM_Target);
                        break;
                    }
                // An unknown target type records an error and leaves the tree without any frame
                // info.
                default:
                    CompilationContext.ErrorEngine.Add(
                        ErrorPhase.Analyze,
                        ErrorCode.CompileUnknownMessage,
                        ErrorSeverity.Error,
                        0,
                        "");
                    return;
            }

            RecursTree(rootExpr, ti);

            return;
        }

        void RecursTree(Expression rootExpr, BranchTargetInfo targetInfo)
        {
            // Working on a copy means the AND/OR changes below reach only the left operand's
            // subtree; the right operand still receives targetInfo unchanged.
            BranchTargetInfo myBranching = new BranchTargetInfo(targetInfo);

            myBranching.ParentOpType = rootExpr.OpType;

            if (rootExpr.OpType == OperatorType.OpAnd ||
                rootExpr.OpType == OperatorType.OpOr)
            {
                // In an AND, a true left operand must continue with the right operand, so the left
                // side's true target becomes Operand2 itself; a false left operand keeps the
                // inherited false target.
                if (rootExpr.OpType == OperatorType.OpAnd)
                {
                    myBranching.TrueTarget = 0;
                    myBranching.TrueTargetType = MiniFrameInfo.JumpTargetType.EXPRESSION_Target;
                    myBranching.TrueTargetExpr = rootExpr.Operand2;
                }
                else
                {
                    // Likewise, in an OR a false left operand continues with Operand2, while a
                    // true one keeps the inherited true target.
                    Debug.Assert(rootExpr.OpType == OperatorType.OpOr, "missing OpType");
                    myBranching.FalseTarget = 0;
                    myBranching.FalseTargetType = MiniFrameInfo.JumpTargetType.EXPRESSION_Target;
                    myBranching.FalseTargetExpr = rootExpr.Operand2;
                }
            }
            else if (rootExpr.OpType == OperatorType.OpNot)
            {
                /*Handle the transposition of Op1 into Op2 for the unary conditional*/                
                if ((rootExpr.Operand1 != null) && (rootExpr.Operand1.Operand1 != null) && (rootExpr.Operand1.Operand2 != null))
                {
                    // A NOT over a binary node sends both outcomes of its operand to the unary
                    // target and marks the NOT node with that target.
                    rootExpr.TargetID = MiniFrameInfo.UNARYTARGET;

                    myBranching.FalseTarget = MiniFrameInfo.UNARYTARGET;
                    myBranching.FalseTargetType = MiniFrameInfo.JumpTargetType.UNARY_Target;
                    myBranching.TrueTarget = MiniFrameInfo.UNARYTARGET;
                    myBranching.TrueTargetType = MiniFrameInfo.JumpTargetType.UNARY_Target;
                }
            }

            if (rootExpr.Operand1 != null)
            {
                // A leaf on the left always reaches SetLHTargetInfo, which acts only when this
                // node is AND or OR.
                if (rootExpr.Operand1.Singleton != null)
                {
                    SetLHTargetInfo(rootExpr.Operand1, mhItem, rootExpr.OpType, myBranching);
                }
                else
                {
                    // A non-leaf left operand gets its own branch only if it is not itself AND/OR
                    // (whose operands get branches in the recursion) and this node is AND/OR;
                    // recursion then continues with the modified targets.
                    if (rootExpr.Operand1.OpType != OperatorType.OpAnd && rootExpr.Operand1.OpType != OperatorType.OpOr)
                    {
                        if (rootExpr.OpType == OperatorType.OpAnd || rootExpr.OpType == OperatorType.OpOr)
                        {
                            SetLHTargetInfo(rootExpr.Operand1, mhItem, rootExpr.OpType, myBranching);
                        }
                    }
                    RecursTree(rootExpr.Operand1, myBranching);
                }
            }
            if (rootExpr.Operand2 != null)
            {
                // Right operands receive the incoming targetInfo, so their branch sense follows
                // the operator above this node, not this node's own. Example: in OR(AND(a, b), c)
                // with HITEM targets, a branches on false to c, which gets ID 1. b branches on
                // true to JumpFirstChild. c, whose targetInfo has ParentOpType OpNone, gets no
                // branch.
                if (rootExpr.Operand2.Singleton != null)
                {
                    SetRHTargetInfo(rootExpr.Operand2, mhItem, rootExpr.OpType, targetInfo);
                }
                else
                {
                    if (rootExpr.Operand2.OpType != OperatorType.OpAnd && rootExpr.Operand2.OpType != OperatorType.OpOr)
                    {
                        if (rootExpr.OpType == OperatorType.OpAnd || rootExpr.OpType == OperatorType.OpOr)
                        {
                            SetRHTargetInfo(rootExpr.Operand2, mhItem, rootExpr.OpType, targetInfo);
                        }
                    }
                    RecursTree(rootExpr.Operand2, targetInfo);
                }
            }
        }

        /// <summary>
        /// Gives a left operand its branch: under AND it jumps when false to the false target, and
        /// under OR it jumps when true to the true target; any other OpType leaves FrameInfo
        /// untouched.
        /// </summary>
        void SetLHTargetInfo(Expression BranchingExpression, int hItem, OperatorType OpType, BranchTargetInfo targetInfo)
        {
            int jumpTarget;
            MiniFrameInfo branchInfo = new MiniFrameInfo();

            branchInfo.hItem = hItem;
            branchInfo.TryCatchID = mTryCatchID;
            branchInfo.WhenExceptionID = mWhenExceptionID;

            if (OpType == OperatorType.OpAnd)
            {
                // An expression target gets a fresh ID, which MarkTarget may replace with one
                // already on the destination leaf; the special types map to their constants, and
                // HITEM uses the stored number.
                if (targetInfo.FalseTargetType == MiniFrameInfo.JumpTargetType.EXPRESSION_Target)
                {
                    jumpTarget = ++mIdentifier;
                    MarkTarget(targetInfo.FalseTargetExpr, ref jumpTarget);
                    branchInfo.JumpTarget = jumpTarget;
                }
                else if (targetInfo.FalseTargetType == MiniFrameInfo.JumpTargetType.SETRTN_Target)
                {
                    branchInfo.JumpTarget = MiniFrameInfo.SETTARGET;
                }
                else if (targetInfo.FalseTargetType == MiniFrameInfo.JumpTargetType.PARAM_Target)
                {
                    branchInfo.JumpTarget = MiniFrameInfo.PARAMTARGET;
                }
                else if (targetInfo.FalseTargetType == MiniFrameInfo.JumpTargetType.UNARY_Target)
                {
                    branchInfo.JumpTarget = MiniFrameInfo.UNARYTARGET;
                }
                else
                {
                    branchInfo.JumpTarget = targetInfo.FalseTarget;
                }

                branchInfo.TargetType = targetInfo.FalseTargetType;

                branchInfo.BranchOn = false;

                BranchingExpression.FrameInfo = branchInfo;
            }

            else if (OpType == OperatorType.OpOr)
            {
                if (targetInfo.TrueTargetType == MiniFrameInfo.JumpTargetType.EXPRESSION_Target)
                {
                    jumpTarget = ++mIdentifier;
                    MarkTarget(targetInfo.TrueTargetExpr, ref jumpTarget);
                    branchInfo.JumpTarget = jumpTarget;
                }
                else if (targetInfo.TrueTargetType == MiniFrameInfo.JumpTargetType.SETRTN_Target)
                {
                    branchInfo.JumpTarget = MiniFrameInfo.SETTARGET;
                }
                else if (targetInfo.TrueTargetType == MiniFrameInfo.JumpTargetType.PARAM_Target)
                {
                    branchInfo.JumpTarget = MiniFrameInfo.PARAMTARGET;
                }
                else if (targetInfo.TrueTargetType == MiniFrameInfo.JumpTargetType.UNARY_Target)
                {
                    branchInfo.JumpTarget = MiniFrameInfo.UNARYTARGET;
                }
                else
                {
                    branchInfo.JumpTarget = targetInfo.TrueTarget;
                }
                branchInfo.TargetType = targetInfo.TrueTargetType;

                branchInfo.BranchOn = true;

                BranchingExpression.FrameInfo = branchInfo;
            }
        }

        /// <summary>
        /// Works like SetLHTargetInfo, but the sense comes from targetInfo.ParentOpType, the
        /// operator above the operand's parent, while OpType only filters leaves.
        /// </summary>
        void SetRHTargetInfo(Expression BranchingExpression, int hItem, OperatorType OpType, BranchTargetInfo targetInfo)
        {
            int jumpTarget;
            MiniFrameInfo branchInfo = new MiniFrameInfo();

            branchInfo.hItem = hItem;
            branchInfo.TryCatchID = mTryCatchID;
            branchInfo.WhenExceptionID = mWhenExceptionID;

            // A leaf whose own parent is not AND/OR gets no branch.
            if (BranchingExpression.Singleton != null) // We cannot process singletons in this pass.
            {
                if (OpType != OperatorType.OpAnd && OpType != OperatorType.OpOr)
                {
                    return;
                }
            }
            if (targetInfo.ParentOpType == OperatorType.OpAnd)
            {
                if (targetInfo.FalseTargetType == MiniFrameInfo.JumpTargetType.EXPRESSION_Target)
                {
                    jumpTarget = ++mIdentifier;
                    MarkTarget(targetInfo.FalseTargetExpr, ref jumpTarget);
                    branchInfo.JumpTarget = jumpTarget;
                }
                else if (targetInfo.FalseTargetType == MiniFrameInfo.JumpTargetType.SETRTN_Target)
                {
                    branchInfo.JumpTarget = MiniFrameInfo.SETTARGET;
                }
                else if (targetInfo.FalseTargetType == MiniFrameInfo.JumpTargetType.PARAM_Target)
                {
                    branchInfo.JumpTarget = MiniFrameInfo.PARAMTARGET;
                }
                else if (targetInfo.FalseTargetType == MiniFrameInfo.JumpTargetType.UNARY_Target)
                {
                    branchInfo.JumpTarget = MiniFrameInfo.UNARYTARGET;
                }
                else
                {
                    branchInfo.JumpTarget = targetInfo.FalseTarget;
                }
                branchInfo.TargetType = targetInfo.FalseTargetType;

                branchInfo.BranchOn = false;

                BranchingExpression.FrameInfo = branchInfo;
            }
            else if (targetInfo.ParentOpType == OperatorType.OpOr)
            {
                if (targetInfo.TrueTargetType == MiniFrameInfo.JumpTargetType.EXPRESSION_Target)
                {
                    jumpTarget = ++mIdentifier;
                    MarkTarget(targetInfo.TrueTargetExpr, ref jumpTarget);
                    branchInfo.JumpTarget = jumpTarget;
                }
                else if (targetInfo.TrueTargetType == MiniFrameInfo.JumpTargetType.SETRTN_Target)
                {
                    branchInfo.JumpTarget = MiniFrameInfo.SETTARGET;
                }
                else if (targetInfo.TrueTargetType == MiniFrameInfo.JumpTargetType.PARAM_Target)
                {
                    branchInfo.JumpTarget = MiniFrameInfo.PARAMTARGET;
                }
                else if (targetInfo.TrueTargetType == MiniFrameInfo.JumpTargetType.UNARY_Target)
                {
                    branchInfo.JumpTarget = MiniFrameInfo.UNARYTARGET;
                }
                else
                {
                    branchInfo.JumpTarget = targetInfo.TrueTarget;
                }
                branchInfo.TargetType = targetInfo.TrueTargetType;

                branchInfo.BranchOn = true;

                BranchingExpression.FrameInfo = branchInfo;
            }
        }

        /// <summary>
        /// Follows Operand1 from exprToMark down to its leftmost leaf. If that leaf already has a
        /// TargetID, the ID is returned through identifier so that several branches share one
        /// destination, and the freshly counted ID goes unused; otherwise the leaf takes the given
        /// ID.
        /// </summary>
        void MarkTarget(Expression exprToMark, ref int identifier)
        {
            Expression lhExpr = exprToMark;

            while (exprToMark != null)
            {
                if (lhExpr.Singleton != null)
                {
                    if (lhExpr.TargetID != 0)
                    {
                        identifier = lhExpr.TargetID;
                        return;
                    }
                    else
                    {
                        lhExpr.TargetID = identifier;
                        return;
                    }
                }
                lhExpr = lhExpr.Operand1;
            }

            // Reached only when exprToMark is null, since otherwise the loop returns at the first
            // leaf.
            CompilationContext.ErrorEngine.Add(
                ErrorPhase.Analyze,
                ErrorCode.CompileUnknownMessage,
                ErrorSeverity.Error,
                0,
                "");
        }
    }
}
