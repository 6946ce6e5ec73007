/*
 * Describes one conditional branch placed on an operand and emits its IL. An analysis pass fills a
 * MiniFrameInfo's target, type, direction and exception IDs. EmitBranch later turns these into a
 * compare-and-branch through CompilationContext.EmitEngine. BranchTargetInfo carries the pair of
 * true and false destinations handed down an expression tree while those branches are worked out.
 * Special destinations use the constants below, and expression targets use counted IDs.
 */
namespace Elmerio.TD.Compiler.Typhoon
{
    public class MiniFrameInfo
    {
        /// <summary>
        /// The three special targets differ only in bits above TARGETMASK, so masking any of them
        /// gives 0; for example, 0x20000000 &amp; 0x0FFFFFFF = 0.
        /// </summary>
        public const int SETTARGET = 0x10000000;
        public const int UNARYTARGET = 0x20000000;
        public const int PARAMTARGET = 0x30000000;
        public const int TARGETMASK = 0x0FFFFFFF;

        public enum JumpTargetType
        {
            /// <summary>
            /// Numbering starts at 1, so a default value of 0 matches no member, and a fresh
            /// MiniFrameInfo with TargetType 0 takes EmitBranch's last branch.
            /// </summary>
            HITEM_Target = 1,
            EXPRESSION_Target,
            SETRTN_Target,
            UNARY_Target,
            PARAM_Target,
        }

        JumpTargetType mTargetType;
        public JumpTargetType TargetType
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

        int mJumpTarget;
        public int JumpTarget
        {
            get
            {
                return mJumpTarget;
            }

            set
            {
                mJumpTarget = value;
            }
        }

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
        /// The outcome that takes the jump: true jumps when the operand value is 1, and false jumps
        /// when it is 0.
        /// </summary>
        bool mBranchOn;
        public bool BranchOn
        {
            get
            {
                return mBranchOn;
            }

            set
            {
                mBranchOn = value;
            }
        }

        /// <summary>
        /// One-shot: when set, the next EmitBranch call emits nothing and clears the flag.
        /// </summary>
        bool mDelayEmit;
        public bool DelayEmit
        {
            get
            {
                return mDelayEmit;
            }

            set
            {
                mDelayEmit = value;
            }
        }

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

        public void EmitBranch(Expression curExpr)
        {
            if (mDelayEmit)
            {
                mDelayEmit = false;
                return;
            }

            // For these targets the operand value is duplicated so that one copy survives the
            // compare and branch; on a taken jump it is still on the stack at the target, and the
            // fall-through path pops it below.
            if (
                mTargetType == JumpTargetType.SETRTN_Target ||
                mTargetType == JumpTargetType.PARAM_Target ||
                mTargetType == JumpTargetType.UNARY_Target)
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Dup, "", mhItem);
            }

            // Comparing with 1 or 0 yields 1 exactly when the value matches BranchOn, so a single
            // Brtrue serves both senses. Example: BranchOn false and value 0 give Ceq result 1,
            // and the jump is taken.
            if (mBranchOn)
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I4_1, "", mhItem);
            }
            else
            {
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I4_0, "", mhItem);
            }
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, "", mhItem);


            if (mTargetType == JumpTargetType.HITEM_Target)
            {
                // A jump to -3 from inside an exception region uses Leave, which IL requires for
                // exiting a protected block, guarded by a Brfalse on the comparison result emitted
                // through AddCodeBranchILOffset. WhenExceptionID takes precedence over TryCatchID
                // when both are set.
                if (mJumpTarget == -3 && mWhenExceptionID != 0)
                {                    
                    CompilationContext.EmitEngine.AddCodeBranchILOffset(System.Reflection.Emit.OpCodes.Brfalse, 0, mhItem, 2);
                    CompilationContext.EmitEngine.AddCodeBranch(System.Reflection.Emit.OpCodes.Leave, mJumpTarget, mhItem, mWhenExceptionID);
                }
                else if (mJumpTarget == -3 && mTryCatchID != 0)
                {                    
                    CompilationContext.EmitEngine.AddCodeBranchILOffset(System.Reflection.Emit.OpCodes.Brfalse, 0, mhItem, 2);
                    CompilationContext.EmitEngine.AddCodeBranch(System.Reflection.Emit.OpCodes.Leave, mJumpTarget, mhItem, mTryCatchID);
                }
                else
                {
                    // All other HITEM jumps branch directly to the numeric target.
                    CompilationContext.EmitEngine.AddCodeBranch(System.Reflection.Emit.OpCodes.Brtrue, mJumpTarget, mhItem);
                }
            }
            else if (mTargetType == JumpTargetType.EXPRESSION_Target)
            {
                // Expression targets go through AddCodeBranchToTarget, with the counted ID passed
                // as its last argument.
                CompilationContext.EmitEngine.AddCodeBranchToTarget(System.Reflection.Emit.OpCodes.Brtrue, 0, mhItem, mJumpTarget);
            }
            else
            {
                // Special targets, and any TargetType outside the enum, branch the same way and
                // then pop on fall-through, which removes the copy that Dup made for the three
                // special types.
                CompilationContext.EmitEngine.AddCodeBranchToTarget(System.Reflection.Emit.OpCodes.Brtrue, 0, mhItem, mJumpTarget);
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Pop, "", mhItem);
            }
        }
    }

    /// <summary>
    /// Holds the destinations for the true and false outcomes of an operand: for each outcome, a
    /// numeric target, its type and, for expression targets, the expression to land on.
    /// ParentOpType is OpNone for a fresh instance and is set during analysis.
    /// </summary>
    public class BranchTargetInfo
    {
        public BranchTargetInfo(
            int trueTarget, MiniFrameInfo.JumpTargetType trueTargetType,
            int falseTarget, MiniFrameInfo.JumpTargetType falseTargetType)
        {
            mTrueTarget = trueTarget;
            mTrueTargetType = trueTargetType;

            mFalseTarget = falseTarget;
            mFalseTargetType = falseTargetType;

            mTrueTargetExp = null;
            mFalseTargetExp = null;

            mParentOpType = OperatorType.OpNone;
        }

        /// <summary>
        /// Copies every field; the expressions are shared by reference, not cloned.
        /// </summary>
        public BranchTargetInfo(BranchTargetInfo rhTI)
        {
            mTrueTarget = rhTI.mTrueTarget;
            mTrueTargetType = rhTI.mTrueTargetType;

            mFalseTarget = rhTI.mFalseTarget;
            mFalseTargetType = rhTI.mFalseTargetType;

            mTrueTargetExp = rhTI.mTrueTargetExp;
            mFalseTargetExp = rhTI.mFalseTargetExp;

            mParentOpType = rhTI.mParentOpType;
        }

        int mTrueTarget;
        public int TrueTarget
        {
            get
            {
                return mTrueTarget;
            }

            set
            {
                mTrueTarget = value;
            }
        }

        MiniFrameInfo.JumpTargetType mTrueTargetType;
        public MiniFrameInfo.JumpTargetType TrueTargetType
        {
            get
            {
                return mTrueTargetType;
            }

            set
            {
                mTrueTargetType = value;
            }
        }

        Expression mTrueTargetExp;
        public Expression TrueTargetExpr
        {
            get
            {
                return mTrueTargetExp;
            }

            set
            {
                mTrueTargetExp = value;
            }
        }

        int mFalseTarget;
        public int FalseTarget
        {
            get
            {
                return mFalseTarget;
            }

            set
            {
                mFalseTarget = value;
            }
        }

        MiniFrameInfo.JumpTargetType mFalseTargetType;
        public MiniFrameInfo.JumpTargetType FalseTargetType
        {
            get
            {
                return mFalseTargetType;
            }

            set
            {
                mFalseTargetType = value;
            }
        }

        Expression mFalseTargetExp;
        public Expression FalseTargetExpr
        {
            get
            {
                return mFalseTargetExp;
            }

            set
            {
                mFalseTargetExp = value;
            }
        }

        OperatorType mParentOpType;
        public OperatorType ParentOpType
        {
            get
            {
                return mParentOpType;
            }

            set
            {
                mParentOpType = value;
            }
        }
    }
}
