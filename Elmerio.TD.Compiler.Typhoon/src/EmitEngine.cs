using System;
using System.Collections.Generic;
using System.Reflection.Emit;
using System.Text;

namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// Collects the IL assembler text of a compile. Lines outside a method go straight to the
    /// output; between BeginMethod and EndMethod the body is held back so that its locals, which
    /// are declared while the body is written, can be put in front of it.
    /// Branch targets are outline items: the first instruction of each line is labelled by its
    /// hItem ("L12"; the negative hItems that the DOM's generated methods branch to give "Lm25").
    /// Three targets are special: -1 returns with the value on the stack, -2 leaves
    /// a protected block and returns function$Return, -3 leaves the current try/catch.
    /// </summary>
    public class EmitEngine
    {
        private const string ReturnLabel = "SAL$Return";
        private const string ReturnVarLabel = "SAL$ReturnVar";

        /// <summary>
        /// Value types whose members the compiler calls. An assembler may take a type for a class
        /// when its first mention is a member owner without "valuetype" (Mono's ilasm does), and
        /// the value-type signatures that follow then fail to load, so owners get the prefix.
        /// </summary>
        private static readonly string[] ValueTypeOwners = {
            "[mscorlib]System.Decimal::",
            "[mscorlib]System.DateTime::",
            "[Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::",
            "[Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::",
            "[Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong::"
        };

        private StringBuilder mOutput = new StringBuilder();

        private bool mInMethod;
        private Datatype mReturnType;
        private List<string> mBody;
        private List<string> mLocalNames;
        private List<string> mLocalTypes;
        private HashSet<string> mDefinedLabels;
        private HashSet<string> mUsedLabels;
        private List<string> mPendingLabels;
        private Stack<short> mTryIds;
        private Stack<string> mTryLabels;
        private int mTryCount;
        private short mNextTryId;
        private bool mLastWasJump;

        /// <summary>
        /// The hItem whose line -1 branches go to instead of the method's exit; used when code
        /// (the copy-back of by-reference parameters) must run before returning.
        /// </summary>
        public int ImplicitReturn { get; set; }

        /// <summary>
        /// The method declares function$Return, which -2 branches return.
        /// </summary>
        public bool IsUsingReturnVar { get; set; }

        /// <summary>
        /// The text collected so far.
        /// </summary>
        public string GetText()
        {
            return mOutput.ToString();
        }

        public void Add(string line)
        {
            if (mInMethod)
                mBody.Add(line);
            else
                mOutput.Append(line).Append('\n');
        }

        #region Methods

        public void BeginMethod(Datatype returnType)
        {
            BeginMethod(returnType, 0);
        }

        public void BeginMethod(Datatype returnType, int hItem)
        {
            mInMethod = true;
            mReturnType = returnType;
            mBody = new List<string>();
            mLocalNames = new List<string>();
            mLocalTypes = new List<string>();
            mDefinedLabels = new HashSet<string>();
            mUsedLabels = new HashSet<string>();
            mPendingLabels = new List<string>();
            mTryIds = new Stack<short>();
            mTryLabels = new Stack<string>();
            mTryCount = 0;
            mNextTryId = 1000;
            mLastWasJump = false;
            ImplicitReturn = 0;
            IsUsingReturnVar = false;
        }

        /// <summary>
        /// Pushes the default value of the method's return type, for a body that ends without
        /// Return.
        /// </summary>
        public void EmitDefaultReturn()
        {
            if (ReturnsValue)
                EmitDefaultValue(mReturnType);
        }

        /// <summary>
        /// Writes the method's locals, its body and its exit. Labels that were branched to but never
        /// placed (a line that emitted nothing at the end of the body) land on the exit.
        /// maxStack keeps the value the caller declared.
        /// </summary>
        public void EndMethod(ref int maxStack)
        {
            List<string> unplaced = new List<string>(mPendingLabels);
            foreach (string label in mUsedLabels)
            {
                if (label != ReturnLabel && label != ReturnVarLabel && !label.StartsWith("SAL$") && !mDefinedLabels.Contains(label) && !unplaced.Contains(label))
                    unplaced.Add(label);
            }
            mPendingLabels.Clear();
            if (unplaced.Count > 0 || !mLastWasJump)
            {
                mPendingLabels.AddRange(unplaced);
                // A SAL function (it has function$Return) that ends without Return gives its type's
                // default; a method the compiler writes itself leaves its own result on the stack.
                if (ReturnsValue && IsUsingReturnVar)
                    EmitDefaultValue(mReturnType);
                else if (!ReturnsValue)
                    AddInstruction(OpCodes.Nop, "", 0);
            }
            mPendingLabels.Add(ReturnLabel);
            AddInstruction(OpCodes.Ret, "", 0);
            if (mUsedLabels.Contains(ReturnVarLabel))
            {
                mPendingLabels.Add(ReturnVarLabel);
                AddInstruction(OpCodes.Ldloc, "'function$Return'", 0);
                AddInstruction(OpCodes.Ret, "", 0);
            }

            string returnTarget = ImplicitReturn != 0 ? Label(ImplicitReturn) : ReturnLabel;
            mInMethod = false;
            if (mLocalNames.Count > 0)
            {
                StringBuilder locals = new StringBuilder("    .locals init (");
                for (int i = 0; i < mLocalNames.Count; i++)
                {
                    if (i > 0)
                        locals.Append(",\n                  ");
                    locals.Append(mLocalTypes[i]).Append(' ').Append(mLocalNames[i]);
                }
                Add(locals.Append(')').ToString());
            }
            foreach (string line in mBody)
            {
                Add(line.Replace(" " + ReturnLabel + "#", " " + returnTarget));
            }
            mBody = null;
        }

        private bool ReturnsValue
        {
            get
            {
                return mReturnType.ElementType != Datatype.NoneVoid && mReturnType.ElementType != Datatype.MessageReturn;
            }
        }

        private void EmitDefaultValue(Datatype type)
        {
            if (type.IsArray || type.IsReferenceType)
            {
                if (type == Datatype.String || type == Datatype.LongString)
                    AddCodeLine(OpCodes.Ldstr, "\"\"", 0);
                else
                    AddCodeLine(OpCodes.Ldnull, 0);
            }
            else if (type == Datatype.Boolean || type == Datatype.Integer || type == Datatype.FileHandle || type == Datatype.UnsignedInteger)
            {
                AddCodeLine(OpCodes.Ldc_I4_0, 0);
            }
            else if (type == Datatype.LongNative)
            {
                AddCodeLine(OpCodes.Ldc_I8, "0", 0);
            }
            else
            {
                // Value types (SalDecimal, SalDate, SalLong ...) start from their zero value.
                string local = "default$" + mLocalNames.Count.ToString();
                AddLocalVarNamed(type, local);
                AddCodeLine(OpCodes.Ldloca, local, 0);
                AddCodeLine(OpCodes.Initobj, type.ToILString("", true), 0);
                AddCodeLine(OpCodes.Ldloc, local, 0);
            }
        }

        #endregion

        #region Locals

        /// <summary>
        /// An unnamed local; index receives its number.
        /// </summary>
        public void AddLocalVar(Datatype type, ref int index)
        {
            index = mLocalNames.Count;
            DeclareLocal("'loc$" + index.ToString() + "'", LocalType(type, ""));
        }

        public void AddLocalVar(Datatype type, string name)
        {
            AddLocalVar(type, name, "");
        }

        /// <summary>
        /// className is the IL type of object locals and arrays of objects ("class X", a variable's
        /// TrueInheritedClass).
        /// </summary>
        public void AddLocalVar(Datatype type, string name, string className)
        {
            DeclareLocal(Utils.GetILSafeValue(name), LocalType(type, className));
        }

        /// <summary>
        /// A local the compiler itself names (function$Return, catch$Return, buffers); asking for
        /// one that exists already gives the same local.
        /// </summary>
        public void AddLocalVarNamed(Datatype type, string name)
        {
            AddLocalVar(type, name, "");
        }

        public void AddLocalVarNamed(Datatype type, string name, string className)
        {
            AddLocalVar(type, name, className);
        }

        private void DeclareLocal(string name, string ilType)
        {
            if (!mLocalNames.Contains(name))
            {
                mLocalNames.Add(name);
                mLocalTypes.Add(ilType);
            }
        }

        private static string LocalType(Datatype type, string className)
        {
            Datatype element = type.ElementType;
            if (!string.IsNullOrEmpty(className) &&
                (element == Datatype.Object || element == Datatype.ObjectNative || element == Datatype.ComProxy))
                return className;
            return type.ToILString(className ?? "", true);
        }

        #endregion

        #region Code

        /// <summary>
        /// Starts the code of an outline line: with Debug on, a .line directive whose number is
        /// the hItem, so a debugger maps IL offsets back to items; the line's label goes on its
        /// first instruction even if that is written under another item.
        /// </summary>
        public void AddLineTag(int hItem)
        {
            if (CompilationContext.CompileSettings.Debug)
                mBody.Add("    .line " + hItem.ToString());
            string label = Label(hItem);
            if (!mDefinedLabels.Contains(label) && !mPendingLabels.Contains(label))
                mPendingLabels.Add(label);
        }

        public void AddCodeLine(OpCode opCode)
        {
            AddInstruction(opCode, "", 0);
        }

        public void AddCodeLine(OpCode opCode, int hItem)
        {
            AddInstruction(opCode, "", hItem);
        }

        public void AddCodeLine(OpCode opCode, string operand, int hItem)
        {
            AddInstruction(opCode, operand, hItem);
        }

        /// <summary>
        /// An instruction labelled as an expression's jump target (MiniFrameInfo), which
        /// AddCodeBranchToTarget branches to.
        /// </summary>
        public void AddTargetLine(OpCode opCode, string operand, int hItem, int targetId)
        {
            string label = TargetLabel(hItem, targetId);
            if (!mDefinedLabels.Contains(label))
                mPendingLabels.Add(label);
            AddInstruction(opCode, operand, hItem);
        }

        public void AddCodeBranch(OpCode opCode, int targetHItem, int hItem)
        {
            AddCodeBranch(opCode, targetHItem, hItem, mTryIds.Count > 0 ? mTryIds.Peek() : (short)0);
        }

        public void AddCodeBranch(OpCode opCode, int targetHItem, int hItem, short tryId)
        {
            string label;
            if (targetHItem == -1)
                label = ReturnLabel + "#";
            else if (targetHItem == -2)
                label = ReturnVarLabel;
            else if (targetHItem == -3)
                label = EndTryLabel(tryId);
            else
                label = Label(targetHItem);
            mUsedLabels.Add(label.TrimEnd('#'));
            AddInstruction(opCode, label, hItem);
        }

        /// <summary>
        /// A branch by a fixed number of bytes, for short sequences whose size the caller knows.
        /// </summary>
        public void AddCodeBranchILOffset(OpCode opCode, int targetHItem, int hItem, int offset)
        {
            AddInstruction(opCode, offset.ToString(), hItem);
        }

        public void AddCodeBranchToTarget(OpCode opCode, int targetHItem, int hItem, int targetId)
        {
            AddInstruction(opCode, TargetLabel(hItem, targetId), hItem);
        }

        private void AddInstruction(OpCode opCode, string operand, int hItem)
        {
            if (hItem != 0)
            {
                string own = Label(hItem);
                if (!mDefinedLabels.Contains(own) && !mPendingLabels.Contains(own))
                    mPendingLabels.Add(own);
            }
            StringBuilder line = new StringBuilder();
            foreach (string label in mPendingLabels)
            {
                mDefinedLabels.Add(label);
                line.Append("  ").Append(label).Append(":\n");
            }
            mPendingLabels.Clear();
            line.Append("    ").Append(opCode.Name);
            if (!string.IsNullOrEmpty(operand))
            {
                operand = " " + operand;
                foreach (string owner in ValueTypeOwners)
                {
                    operand = operand.Replace(" valuetype " + owner, " " + owner).Replace(" " + owner, " valuetype " + owner);
                }
                line.Append(operand);
            }
            mBody.Add(line.ToString());
            mLastWasJump = opCode.FlowControl == FlowControl.Branch || opCode.FlowControl == FlowControl.Return ||
                           opCode.FlowControl == FlowControl.Throw;
        }

        private static string Label(int hItem)
        {
            return hItem < 0 ? "Lm" + (-hItem).ToString() : "L" + hItem.ToString();
        }

        private static string TargetLabel(int hItem, int targetId)
        {
            return "T" + hItem.ToString() + "_" + targetId.ToString();
        }

        /// <summary>
        /// The end label of the innermost open .try of that id. Each .try has its own, as several
        /// (the SQL calls after one When SqlError) may share an id.
        /// </summary>
        private string EndTryLabel(short tryId)
        {
            short[] ids = mTryIds.ToArray();
            string[] labels = mTryLabels.ToArray();
            for (int i = 0; i < ids.Length; i++)
            {
                if (ids[i] == tryId)
                    return labels[i];
            }
            return "SAL$EndTry" + tryId.ToString();
        }

        #endregion

        #region Exception blocks

        public void BeginTry(int hItem)
        {
            BeginTry(hItem, mNextTryId++);
        }

        /// <summary>
        /// Labels waiting for an instruction are placed before the block, so a branch to this line
        /// enters the try at its start.
        /// </summary>
        public void BeginTry(int hItem, short tryId)
        {
            if (hItem > 0)
                AddLineTag(hItem);
            if (mPendingLabels.Count > 0)
                AddInstruction(OpCodes.Nop, "", 0);
            mTryIds.Push(tryId);
            mTryLabels.Push("SAL$EndTry" + tryId.ToString() + "_" + (mTryCount++).ToString());
            mBody.Add("    .try {");
        }

        public void BeginCatch(int hItem)
        {
            BeginCatch("[mscorlib]System.Exception", hItem);
        }

        public void BeginCatch(string exceptionType, int hItem)
        {
            BeginCatch(exceptionType, hItem, mTryIds.Count > 0 ? mTryIds.Peek() : (short)0);
        }

        /// <summary>
        /// Closes the protected block (leaving it if its code falls through) and opens the
        /// handler for exceptionType.
        /// </summary>
        public void BeginCatch(string exceptionType, int hItem, short tryId)
        {
            if (!mLastWasJump)
                AddCodeBranch(OpCodes.Leave, -3, hItem, tryId);
            mBody.Add("    } catch " + exceptionType + " {");
            mLastWasJump = false;
        }

        /// <summary>
        /// The handler of a When SqlError block: it catches the runtime's SQL exceptions.
        /// </summary>
        public void BeginSALCatch(int hItem, short tryId)
        {
            BeginCatch("[Elmerio.TD.Runtime.Database]Elmerio.TD.Runtime.Database.SalSqlException", hItem, tryId);
        }

        public void EndTryCatch(int hItem)
        {
            EndTryCatch(hItem, mTryIds.Count > 0 ? mTryIds.Peek() : (short)0);
        }

        /// <summary>
        /// Closes the handler; -3 branches of the block land on the instruction after it.
        /// </summary>
        public void EndTryCatch(int hItem, short tryId)
        {
            if (!mLastWasJump)
                AddCodeBranch(OpCodes.Leave, -3, hItem, tryId);
            mBody.Add("    }");
            string endLabel = EndTryLabel(tryId);
            if (mTryIds.Count > 0)
            {
                mTryIds.Pop();
                mTryLabels.Pop();
            }
            mPendingLabels.Add(endLabel);
            mLastWasJump = false;
        }

        #endregion
    }
}
