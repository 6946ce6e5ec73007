/*
 * Represents one node of an expression tree in the compiler. A node is a leaf holding a Literal,
 * Reference or FunctionCall in mSingleton, or an operator node holding mOpType with one or two
 * operand sub-expressions. Analyze walks the tree bottom-up and records each node's result type,
 * plus the minimum numeric and date types its operands must be widened to, reporting mismatches to
 * CompilationContext.ErrorEngine. Emit then walks the tree again and writes IL lines through
 * CompilationContext.EmitEngine, choosing runtime calls from those recorded types, so Analyze must
 * run first. The other recursive passes flag SQL-error calls, references and usage, and
 * ResolveConstant folds constant subtrees into strings.
 */
using System;
using System.Globalization;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.Typhoon
{
    public class Expression
    {
		/// <summary>
		/// Tells which node shape is in use. Literal, reference and function-call nodes keep their
		/// payload in mSingleton, while operator nodes keep mOpType with mOperand1 and the optional
		/// mOperand2. Analyze, Emit and ResolveConstant switch on this value and cast mSingleton to
		/// match, so the stored kind and the stored object must agree. AnySQLExceptionParam,
		/// SetRefsWhenSqlChild and ToString tell the shapes apart by whether mSingleton is null
		/// instead.
		/// </summary>
		public enum ExpType
        {
            ExpTypeOp = 1,
            ExpTypeLiteral = 2,
            ExpTypeFunctionCall = 3,
            ExpTypeReference = 4
        }

		/// <summary>
		/// Set by InitVals for operator nodes or through the ExpressionType setter. A value outside
		/// the four members matches no case in Analyze or Emit, so such a node gets no type and
		/// emits nothing.
		/// </summary>
		private ExpType meExpressionType;
		/// <summary>
		/// Leaf payload, read back with 'as' casts. A cast to the wrong class yields null, and the
		/// member access that follows then throws NullReferenceException.
		/// </summary>
		private object mSingleton;
		/// <summary>
		/// Operator of an operator node. AnalyzeOperation, EmitOperation and
		/// ResolveConstantExpression each switch on it separately.
		/// </summary>
		private OperatorType mOpType;
		/// <summary>
		/// Left or only operand. Every operator node needs it, because Analyze,
		/// EmitOperationOperands and ResolveConstantExpression use it without a null check.
		/// </summary>
		private Expression mOperand1;
		/// <summary>
		/// Right operand. It is null for unary operators such as OpNot, OpNew and OpUnaryMinus, and
		/// Analyze takes the unary path only when it is null.
		/// </summary>
		private Expression mOperand2;
		/// <summary>
		/// Result type of the node, written by Analyze and the AnalyzeOperation helpers. A parent
		/// operator reads it as its operand type, and the Emit methods choose calls and conversions
		/// from it. A helper that reports an error leaves it as it was.
		/// </summary>
		private Datatype mConvertedType;
		/// <summary>
		/// Class name string for reference, function-call and OpNew nodes. For new on the enclosing
		/// class it holds "class " followed by the symbol's full name. EmitOperationNew strips the
		/// first five characters with Substring(5) before building the constructor signature.
		/// </summary>
		private string mConvertedClass;
		/// <summary>
		/// Set when the operator works on truth values: And, Or, and equality between a number
		/// family and a Boolean. EmitOperationOperands then converts each operand to Boolean
		/// instead of widening it numerically.
		/// </summary>
		private bool mEmitAsBoolean;
		/// <summary>
		/// Item handle recorded by Analyze and ResolveConstant. Every diagnostic and every emitted
		/// code line of this node carries it.
		/// </summary>
		private int mhItem;
		/// <summary>
		/// Emit masks this value with MiniFrameInfo.TARGETMASK and, when the result is positive,
		/// places a Nop carrying it before the node's code. EmitOperationNot compares the unmasked
		/// value with MiniFrameInfo.UNARYTARGET.
		/// </summary>
		private int mTargetID;
		/// <summary>
		/// Optional frame data. When present, Emit calls its EmitBranch right after this node's
		/// code. A parent operator sets DelayEmit on it instead and calls EmitBranch itself after
		/// the operand conversions.
		/// </summary>
		private MiniFrameInfo mMiniFrameInfo;
		/// <summary>
		/// Set only by Analyze, for a node whose function call is a constructor call. Operator
		/// nodes do not take it over from their operands.
		/// </summary>
		private bool mContainsConstructorCall;

		public bool ContainsConstructorCall { get { return mContainsConstructorCall; } }
		public string ConvertedClass { get { return mConvertedClass; } }

		public Datatype ConvertedType { get { return mConvertedType; } }

		internal bool IsArrayElement
		{
			get
			{
				// The && evaluates the cast only for reference nodes, so other kinds report false
				// without touching mSingleton.
				return meExpressionType ==  ExpType.ExpTypeReference && (mSingleton as Reference).IsIndexed;
			}
		}

		/// <summary>
		/// True only for a reference leaf whose converted reference type is Null. Literals,
		/// function calls and operator nodes always report false. The equality rules and
		/// EmitOperationOperands use it to accept and encode comparisons against null.
		/// </summary>
		internal bool IsNull
		{
			get
			{
				if (mSingleton != null)
				{
					if (mSingleton is Reference)
					{
						Reference refObj;
						refObj = mSingleton as Reference;
						return (refObj.ConvertedReferenceType == Reference.ConvertedRefType.Null);
					}
				}
				return false;
			}
		}
		public OperatorType OpType
		{
			get { return mOpType; }
			set { mOpType = value; }
		}
		
		public Expression Operand1
		{
			get { return mOperand1; }
		}
		
		public Expression Operand2
		{
			get { return mOperand2; }
		}
	
		/// <summary>
		/// The setter changes only the kind; the payload and operands stay as they are, so they
		/// must be set to match.
		/// </summary>
		public ExpType ExpressionType
		{
			get { return meExpressionType; }
			set { meExpressionType = value; }
		}
		/// <summary>
		/// Parent operators set DelayEmit on this object before emitting the node, then call its
		/// EmitBranch themselves.
		/// </summary>
		public MiniFrameInfo FrameInfo
		{
			get { return mMiniFrameInfo; }
			set { mMiniFrameInfo = value; }
		}

		public int TargetID
		{
			get { return mTargetID; }
			set { mTargetID = value; }
		}

		/// <summary>
		/// Setting this does not change ExpressionType. Set both together so the casts in Analyze
		/// and Emit find the class they expect.
		/// </summary>
		public object Singleton
		{
			get { return mSingleton; }
			set { mSingleton = value; }
		}

		/// <summary>
		/// Read-only view of mhItem. Only Analyze and ResolveConstant write it, so it holds its
		/// initial value until one of them has run.
		/// </summary>
		public int hItem
		{
			get { return mhItem; }
		}



		/// <summary>
		/// Type that every numeric or Boolean operand is widened to before the operator is emitted.
		/// Analyze and the operation helpers set it. EmitOperationOperands converts an operand when
		/// TypeIsLessThan ranks the operand's type below it. NoneVoid, the starting value, turns
		/// this widening off. Example: Decimal + Integer sets LongNative, and
		/// TypeIsLessThan(Integer, LongNative) is true, so the Integer operand is converted.
		/// </summary>
		Datatype mMinimumNumericType = Datatype.NoneVoid;
		/// <summary>
		/// Same role for date operands. When it is not NoneVoid, a date operand that TypeIsLessThan
		/// ranks below it is converted first. Example: DateNative + LongNative sets Date, and
		/// TypeIsLessThan(DateNative, Date) is true, so the native date is raised to Date before
		/// the addition call.
		/// </summary>
		Datatype mMinimumDateType = Datatype.NoneVoid;

		/// <summary>
		/// Turns the node into an operator node with the given operator and operands. mSingleton is
		/// left as it was, and the method returns true in every case. Pass null as objOperand2 for
		/// unary operators.
		/// </summary>
		internal bool InitVals(OperatorType eOperatorType, Expression objOperand1, Expression objOperand2)
		{
			mOpType = eOperatorType;
			mOperand1 = objOperand1;
			mOperand2 = objOperand2;
			meExpressionType = ExpType.ExpTypeOp;
			return true;
		}

        /// <summary>
        /// Type-checks the subtree bottom-up. Each operator node analyses its operands first, so
        /// their ConvertedType is ready when the operator's rule runs. The result is false only
        /// when a Reference's own analysis fails. The other kinds return true even after
        /// diagnostics were added to the error engine, so a true result does not mean no diagnostic
        /// was raised. Emit reads the types recorded here.
        /// </summary>
        public bool Analyze(ISymbol hostFcn, int hItem)
		{
			bool ret = true;
			
			// Stored first, so every diagnostic raised below and every later emitted line of this
			// node carries the item handle.
			mhItem = hItem;
			switch(meExpressionType)
			{
				case ExpType.ExpTypeReference:
					// The reference resolves itself with no owner context. Its type and class
					// become the node's, and the minimum equals its own type, so nothing is
					// widened at this level.
					ret = (mSingleton as Reference).Analyze(hostFcn, null, hItem);
					mConvertedType = (mSingleton as Reference).ConvertedType;
					mConvertedClass = (mSingleton as Reference).ClassName;
					mMinimumNumericType = mConvertedType;

					break;
				case ExpType.ExpTypeFunctionCall:
					(mSingleton as FunctionCall).Analyze(hostFcn, hItem);
					// The call is analysed first so that its converted type and class are
					// available. A constructor call is also recorded in mContainsConstructorCall.
					mConvertedType = (mSingleton as FunctionCall).ConvertedType;
					mConvertedClass = (mSingleton as FunctionCall).ConvertedClass;
					if ((mSingleton as FunctionCall).IsConstructorCall)
					{
						mContainsConstructorCall = true;
					}
					mMinimumNumericType = mConvertedType;
					break;
				case ExpType.ExpTypeOp:
					// Left operand first, then the right one for binary operators.
					// AnalyzeOperation receives both result types and either fills in this node's
					// types or reports the mismatch.
					mOperand1.Analyze(hostFcn, hItem);
					if(mOperand2 != null)
					{
						mOperand2.Analyze(hostFcn, hItem);
						AnalyzeOperation(mOperand1.ConvertedType, mOperand2.ConvertedType);	
					}
					else 
						if(mOpType == OperatorType.OpNot)
						{
							// Logical not always yields Boolean. The minimum stays at the
							// operand's own type, so the operand keeps its form, and
							// EmitOperationNot chooses the zero test from that type.
							mConvertedType = Datatype.Boolean;
							mMinimumNumericType = mOperand1.ConvertedType;
						}
						else
							if (mOpType == OperatorType.OpNew)
							{
								// new produces an Object. A reference naming a class, or the
								// enclosing class itself (ThisSelf), gives a class name known at
								// compile time. Any other operand is accepted only when typed
								// String, and that value is handed to SalObjCreateFromString at
								// run time.
								mConvertedType = Datatype.Object;
								if (mOperand1.ExpressionType == ExpType.ExpTypeReference)
								{
									if ((mOperand1.Singleton as Reference).ConvertedReferenceType == Reference.ConvertedRefType.Class ||
										(mOperand1.Singleton as Reference).ConvertedReferenceType == Reference.ConvertedRefType.ThisSelf)
									{
										if ((mOperand1.Singleton as Reference).ConvertedReferenceType == Reference.ConvertedRefType.ThisSelf)
										{
											// For the enclosing class, the name is the symbol's
											// FullName with the "class " prefix. Example: a full
											// name A.B gives "class A.B", and Substring(5) in
											// EmitOperationNew turns that into " A.B".
											mConvertedClass = "class " + (mOperand1.Singleton as Reference).Symbol.FullName;
										}
										else
										{
											mConvertedClass = mOperand1.ConvertedClass;
										}
									}
									else 
									{
										// A reference that is not a class must hold the class name
										// as a string. Any other type is reported as
										// CompileInvalidClassName with Default severity.
										if (mOperand1.ConvertedType != Datatype.String)
										{
											CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileInvalidClassName, ErrorSeverity.Default, mhItem, "");
										}
									}
								}
								else 
								{
									// Non-reference operands, such as function calls, follow the
									// same rule: only a String result is accepted.
									if (mOperand1.ConvertedType != Datatype.String)
									{
										CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileInvalidClassName, ErrorSeverity.Default, mhItem, "");
									}
								}
							}
							else
							{
								// Any other unary operator, such as unary minus, keeps the
								// operand's type as both result and minimum, so no widening is
								// emitted for it.
								mConvertedType = mOperand1.ConvertedType;
								mMinimumNumericType = mConvertedType;
								// A negated literal is marked through its Negative flag.
								// EmitOperation then emits no negation for a literal operand, so
								// the sign travels with the literal.
								if (mOpType == OperatorType.OpUnaryMinus && mOperand1.ExpressionType == ExpType.ExpTypeLiteral)
								{
									(mOperand1.Singleton as Literal).Negative = true;
								}
							}
					break;
				// The literal's constant type becomes both the result and the minimum, so the
				// literal is not widened at its own level.
				case ExpType.ExpTypeLiteral:
					(mSingleton as Literal).Analyze(hItem, false);
					mConvertedType = (mSingleton as Literal).ConvertedType;
					mMinimumNumericType = mConvertedType;

					break;
			}

			return(ret);
		}

		/// <summary>
		/// Routes a binary operator to its type rule. Each rule either sets mConvertedType (and
		/// usually one of the minimum types) or adds a diagnostic. A binary operator without a case
		/// here leaves the node's types untouched.
		/// </summary>
		public void AnalyzeOperation(Datatype type1, Datatype type2)
		{
			switch (mOpType)
			{
				case OperatorType.OpAdd :
					AnalyzeOperationAdd(type1, type2);
					break;
				case OperatorType.OpAnd :
					AnalyzeOperationAnd(type1, type2);
					break;
				case OperatorType.OpBitOr :
					AnalyzeOperationBitOr(type1, type2);
					break;
				case OperatorType.OpBitAnd :
					AnalyzeOperationBitAnd(type1, type2);
					break;
				case OperatorType.OpConcat :
					AnalyzeOperationConcat(type1, type2);
					break;
				case OperatorType.OpDivide :
					AnalyzeOperationDivide(type1, type2);
					break;
				case OperatorType.OpEquals :
					AnalyzeOperationEquals(type1, type2);
					break;
				case OperatorType.OpGreaterThan :
					AnalyzeOperationGreaterThan(type1, type2);
					break;
				case OperatorType.OpGTEquals :
					AnalyzeOperationGTEquals(type1, type2);
					break;
				case OperatorType.OpLessThan :
					AnalyzeOperationLessThan(type1, type2);
					break;
				case OperatorType.OpLTEquals :
					AnalyzeOperationLTEquals(type1, type2);
					break;
				case OperatorType.OpMultiply :
					AnalyzeOperationMultiply(type1, type2);
					break;
				case OperatorType.OpNotEquals :
					AnalyzeOperationNotEquals(type1, type2);
					break;
				case OperatorType.OpOr :
					AnalyzeOperationOr(type1, type2);
					break;
				case OperatorType.OpSub :
					AnalyzeOperationSubtract(type1, type2);
					break;
				default :
					break;
			}
		}

        /// <summary>
        /// Type rule for +. Families are tried in a fixed order: Date, DateNative, Decimal,
        /// DecimalNative, LongNative, Long, then Boolean. The first family found on either side
        /// decides the rule, so Date + Decimal is a date addition, not a decimal one.
        /// EitherOperandIsType maps TextBox and Column decimals to Decimal, CheckBox and Radio to
        /// Boolean, and TextBox and Column date-times to Date. Example: Decimal + Integer gives
        /// DecimalNative with minimum LongNative.
        /// </summary>
        private void AnalyzeOperationAdd(Datatype type1, Datatype type2)
        {
            Datatype otherType;

            if (this.EitherOperandIsType(Datatype.Date, type1, type2, out otherType))
            {
                // A date plus a number stays a Date. The numeric minimum records whether the
                // number is passed as Decimal or as DecimalNative.
                if ((otherType == Datatype.Decimal) ||
                    (otherType == Datatype.ColumnDecimal) ||
                    (otherType == Datatype.TextBoxDecimal))
                {
                    mMinimumNumericType = Datatype.Decimal;
                    mConvertedType = Datatype.Date;
                }
                else if ((otherType == Datatype.DecimalNative) ||
                         (otherType == Datatype.LongNative))
                {
                    // Example: Date + LongNative sets the minimum to DecimalNative.
                    // TypeIsLessThan(LongNative, DecimalNative) is true, so the long is converted,
                    // and the SalDate.op_Addition signature names the converted type.
                    mMinimumNumericType = Datatype.DecimalNative;
                    mConvertedType = Datatype.Date;
                }
                else
                {
                    // if we got here, then compile error
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
                }
            }
            else if (this.EitherOperandIsType(Datatype.DateNative, type1, type2, out otherType))
            {
                // A native date plus a number becomes a Date. Setting mMinimumDateType to Date
                // makes EmitOperationOperands convert the native date operand to Date before the
                // addition.
                if ((otherType == Datatype.LongNative) ||
                    (otherType == Datatype.DecimalNative))
                {
                    mMinimumNumericType = Datatype.DecimalNative;
                    mMinimumDateType = Datatype.Date;
                    mConvertedType = Datatype.Date;
                }
                else if ((otherType == Datatype.Decimal) ||
                         (otherType == Datatype.TextBoxDecimal) ||
                         (otherType == Datatype.ColumnDecimal))
                {
                    mMinimumNumericType = Datatype.Decimal;
                    mMinimumDateType = Datatype.Date;
                    mConvertedType = Datatype.Date;
                }
                else
                {
                    // if we got here, then compile error
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
                }
            }
            else if (this.EitherOperandIsType(Datatype.Decimal, type1, type2, out otherType))
            {
                // Any decimal operand makes the sum a DecimalNative. The LongNative minimum widens
                // Integer, Boolean and MessageParam partners, which TypeIsLessThan lists under
                // LongNative. A partner outside this list, such as a String, raises
                // CompileNumericRequired.
                if ((otherType == Datatype.Decimal) ||
                    (otherType == Datatype.TextBoxDecimal) ||
                    (otherType == Datatype.ColumnDecimal) ||
                    (otherType == Datatype.DecimalNative) ||
                    (otherType == Datatype.LongNative) ||
                    (otherType == Datatype.Integer) ||
                    (otherType == Datatype.Boolean) ||
					(otherType == Datatype.MessageParam) ||
					(otherType == Datatype.Long))
				{
                    mMinimumNumericType = Datatype.LongNative;
                    mConvertedType = Datatype.DecimalNative;
                }
                else
                {
                    // if we got here, then compile error
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
                }
            }
            else if (this.EitherOperandIsType(Datatype.DecimalNative, type1, type2, out otherType))
            {
                // With no Decimal present, a DecimalNative side keeps native decimal arithmetic. A
                // LongNative partner ranks below DecimalNative in TypeIsLessThan and is converted.
                if ((otherType == Datatype.DecimalNative) ||
                    (otherType == Datatype.LongNative) ||
                    (otherType == Datatype.Integer) ||
                    (otherType == Datatype.Boolean) ||
					(otherType == Datatype.MessageParam))
				{
                    mMinimumNumericType = Datatype.DecimalNative;
                    mConvertedType = Datatype.DecimalNative;
                }
                else if (otherType == Datatype.Long)
				{
                    // A Long partner raises the minimum to Decimal. TypeIsLessThan ranks every
                    // type except Decimal and Date below Decimal, so both numeric operands are
                    // converted to Decimal.
                    mMinimumNumericType = Datatype.Decimal;
                    mConvertedType = Datatype.DecimalNative;
                }
                else
                {
                    // if we got here, then compile error
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
                }
            }
            else if (this.EitherOperandIsType(Datatype.LongNative, type1, type2, out otherType))
            {
                // Native long arithmetic. Integer-like partners are widened to LongNative, and a
                // Long partner gives the same result and minimum.
                if ((otherType == Datatype.LongNative) ||
                    (otherType == Datatype.Integer) ||
                    (otherType == Datatype.Boolean) ||
					(otherType == Datatype.MessageParam))
				{
                    mMinimumNumericType = Datatype.LongNative;
                    mConvertedType = Datatype.LongNative;
                }
                else if (otherType == Datatype.Long)
				{
                    mMinimumNumericType = Datatype.LongNative;
                    mConvertedType = Datatype.LongNative;
                }
                else
                {
                    // if we got here, then compile error
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
                }
            }
            else if (type1 == Datatype.Long)
            {
                // Long with Long also gives native long arithmetic with a LongNative minimum.
                if (type2 == Datatype.LongNative || type2 == Datatype.Long)
                {
                    mMinimumNumericType = Datatype.LongNative;
                    mConvertedType = Datatype.LongNative;
                }
                else
                {
                    // if we got here, then compile error
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
                }
            }
            else if (type1 == Datatype.Date)
            {
                if (type2 == Datatype.Decimal)
                {
                    mMinimumNumericType = Datatype.Decimal;
                    mConvertedType = Datatype.Date;
                }
                else if (type2 == Datatype.DecimalNative || type2 == Datatype.LongNative)
                {
                    mMinimumNumericType = Datatype.DecimalNative;
                    mConvertedType = Datatype.Date;
                }
                else
                {
                    // if we got here, then compile error
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
                }
            }
            else if (type1 == Datatype.DateNative)
            {
                if (type2 == Datatype.LongNative)
                {
                    mMinimumNumericType = Datatype.Date;
                    mConvertedType = Datatype.Date;
                }
                else if (type2 == Datatype.Decimal)
                {
                    mMinimumNumericType = Datatype.Date;
                    mConvertedType = Datatype.Date;
                }
                else
                {
                    // if we got here, then compile error
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
                }
            }
            else if (this.EitherOperandIsType(Datatype.Boolean, type1, type2, out otherType))
            {
                // Two truth values are added as native longs; this includes CheckBox and Radio,
                // which EitherOperandIsType maps to Boolean. TypeIsLessThan lists Boolean under
                // LongNative, so both sides are widened before the add.
                if (otherType == Datatype.Boolean)
                {
                    mMinimumNumericType = Datatype.LongNative;
                    mConvertedType = Datatype.LongNative;
                }
                else
                {
                    // if we got here, then compile error
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
                }
            }
            else
            {
                // if we got here, then compile error
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
            }
        }

        /// <summary>
        /// Type rule for And. Both operand types must be in the same fixed list of value and
        /// control types. The result is Boolean, and mEmitAsBoolean makes EmitOperationOperands
        /// convert each operand to Boolean. Any other type on either side raises
        /// CompileIllegalTypeInteraction, with both operand types in the message.
        /// </summary>
        private void AnalyzeOperationAnd(Datatype type1, Datatype type2)
        {
            if ((type1 == Datatype.Boolean) ||
                (type1 == Datatype.DecimalNative) ||
                (type1 == Datatype.Decimal) ||
                (type1 == Datatype.Radio) ||
                (type1 == Datatype.LongNative) ||
                (type1 == Datatype.String) ||
                (type1 == Datatype.Date) ||
                (type1 == Datatype.Integer) ||
                (type1 == Datatype.AnyWindow) ||
                (type1 == Datatype.DataObject) ||
                (type1 == Datatype.CheckBox) ||
                (type1 == Datatype.TextBoxDecimal) ||
                (type1 == Datatype.ColumnDecimal) ||
                (type1 == Datatype.ComboBox) ||
                (type1 == Datatype.TextBoxDateTime) ||
                (type1 == Datatype.Option) ||
				(type1 == Datatype.MessageParam) ||
				(type1 == Datatype.TextBoxString) ||
				(type1 == Datatype.FileHandle) ||
				(type1 == Datatype.Connection) ||
				(type1 == Datatype.Binary) ||
				(type1 == Datatype.ColumnString))
			{
                if ((type2 == Datatype.Boolean) ||
                    (type2 == Datatype.DecimalNative) ||
                    (type2 == Datatype.Decimal) ||
                    (type2 == Datatype.Radio) ||
                    (type2 == Datatype.LongNative) ||
                    (type2 == Datatype.String) ||
                    (type2 == Datatype.Date) ||
                    (type2 == Datatype.Integer) ||
                    (type2 == Datatype.AnyWindow) ||
                    (type2 == Datatype.DataObject) ||
                    (type2 == Datatype.CheckBox) ||
                    (type2 == Datatype.TextBoxDecimal) ||
                    (type2 == Datatype.ColumnDecimal) ||
                    (type2 == Datatype.ComboBox) ||
                    (type2 == Datatype.TextBoxDateTime) ||
                    (type2 == Datatype.Option) ||
					(type2 == Datatype.MessageParam) ||
					(type2 == Datatype.TextBoxString) ||
					(type2 == Datatype.FileHandle) ||
					(type2 == Datatype.Connection) ||
					(type2 == Datatype.Binary) ||
					(type2 == Datatype.ColumnString))
				{
                    // Only mEmitAsBoolean and the Boolean result are set; the numeric minimum is
                    // not, so the operands are brought to truth values rather than to a common
                    // number type.
                    mEmitAsBoolean = true;
                    mConvertedType = Datatype.Boolean;
                }
                else
                {
                    // if we got here, then compile error
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalTypeInteraction, ErrorSeverity.Error, mhItem, mOperand1.ConvertedType.ToString() + " + " + mOperand2.ConvertedType.ToString());
                }
            }
            else
            {
                // if we got here, then compile error
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalTypeInteraction, ErrorSeverity.Error, mhItem, mOperand1.ConvertedType.ToString() + " + " + mOperand2.ConvertedType.ToString());
            }
        }

        /// <summary>
        /// Bitwise or rejects Boolean and Integer on either side with CompileBoolInBitOperation.
        /// Every other pair is accepted without further checks and typed LongNative. Decimal,
        /// DecimalNative and Long operands are later converted to LongNative through
        /// OpTypeCnvtNeeded in EmitOperationOperands, before the Or instruction.
        /// </summary>
        private void AnalyzeOperationBitOr(Datatype type1, Datatype type2)
		{
			if(type1 == Datatype.Boolean || type2 == Datatype.Boolean || type1 == Datatype.Integer || type2 == Datatype.Integer)
			{
				CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileBoolInBitOperation, ErrorSeverity.Error, mhItem, "");
			}
			else
			{
				mMinimumNumericType = Datatype.LongNative;
				mConvertedType = mMinimumNumericType;
			}
		}

		/// <summary>
		/// Bitwise and uses the same rule as bitwise or: Boolean or Integer operands are rejected,
		/// and anything else yields LongNative, later combined with the And instruction.
		/// </summary>
		private void AnalyzeOperationBitAnd(Datatype type1, Datatype type2)
		{
			if(type1 == Datatype.Boolean || type2 == Datatype.Boolean || type1 == Datatype.Integer || type2 == Datatype.Integer)
			{
				CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileBoolInBitOperation, ErrorSeverity.Error, mhItem, "");
			}
			else
			{
				mMinimumNumericType = Datatype.LongNative;
				mConvertedType = mMinimumNumericType;
			}
		}

		/// <summary>
		/// Concatenation accepts string-valued types on both sides: String and the text-bearing
		/// TextBoxString, ColumnString, ComboBox, Multiline, GroupBox and Label. The result is
		/// String, and EmitOperation calls String.Concat(string,string) directly. Control operands
		/// are read through EmitFieldValue in EmitOperationOperands when IsField holds or when they
		/// are GroupBox or Label. Any other type raises CompileInvalidConcat.
		/// </summary>
		private void AnalyzeOperationConcat(Datatype type1, Datatype type2)
		{
			if(type1 == Datatype.String || type1 == Datatype.TextBoxString || type1 == Datatype.ColumnString || type1 == Datatype.ComboBox || 
				type1 == Datatype.Multiline || type1 == Datatype.GroupBox || type1 == Datatype.Label)
			{
				if(type2 == Datatype.String || type2 == Datatype.TextBoxString || type2 == Datatype.ColumnString || type2 == Datatype.ComboBox ||
					type2 == Datatype.Multiline || type2 == Datatype.GroupBox || type2 == Datatype.Label)
				{
					// No minimum type is set, so EmitOperationOperands performs no numeric
					// widening on the string operands.
					mConvertedType = Datatype.String;
				}
				else
				{
					CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileInvalidConcat, ErrorSeverity.Error, mhItem, "");
				}
			}
			else
			{
				CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileInvalidConcat, ErrorSeverity.Error, mhItem, "");
			}
		}

		/// <summary>
		/// Division yields DecimalNative whenever it is accepted, with minimum DecimalNative.
		/// Families are tried in the order Decimal, Long, then the native pair. Once a family
		/// matches, a wrong partner is an error; the next family is not tried. Example: Long /
		/// LongNative takes the Long branch, converts the LongNative side to DecimalNative, and
		/// EmitOperationDivide calls SalLong.op_Division.
		/// </summary>
		private void AnalyzeOperationDivide(Datatype type1, Datatype type2)
		{
			Datatype otherType;

			if (this.EitherOperandIsType(Datatype.Decimal, type1, type2, out otherType))
			{
				if(otherType == Datatype.Decimal || otherType == Datatype.DecimalNative || otherType == Datatype.LongNative ||
					otherType == Datatype.Long || otherType == Datatype.MessageParam)
				{
					// Decimal with any listed partner divides as a decimal. TextBox and Column
					// decimals reach this branch too, because EitherOperandIsType treats them as
					// Decimal.
					mMinimumNumericType = Datatype.DecimalNative;
					mConvertedType = Datatype.DecimalNative;
				}
				else
				{
					CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
				}
			}
			else if (this.EitherOperandIsType(Datatype.Long, type1, type2, out otherType))
			{
				if(otherType == Datatype.DecimalNative || otherType == Datatype.LongNative || otherType == Datatype.Long)
				{
					mMinimumNumericType = Datatype.DecimalNative;
					mConvertedType = Datatype.DecimalNative;
				}
				else
				{
					CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
				}
			}
			else if (type1 == Datatype.DecimalNative || type1 == Datatype.LongNative)
			{
				// Only two native sides remain here. The DecimalNative minimum turns a LongNative
				// into System.Decimal, so the final System.Decimal.op_Division receives two
				// decimals.
				if(type2 == Datatype.DecimalNative || type2 == Datatype.LongNative)
				{
					mMinimumNumericType = Datatype.DecimalNative;
					mConvertedType = Datatype.DecimalNative;
				}
				else
				{
					CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
				}
			}
			else
			{
				CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
			}
		}

        /// <summary>
        /// Type rule for =. The rules shared with &lt;&gt; are tried first. When they reject the
        /// pair, a few cases are still accepted: DataObject or FileHandle on the left against a
        /// null reference, FileHandle on either side against the literal text "0", and ObjectNative
        /// or ComProxy against a null reference on the other side. Everything else raises
        /// CompileIllegalTypeInteraction with "==" between the type names.
        /// </summary>
        private void AnalyzeOperationEquals(Datatype type1, Datatype type2)
		{
            if (AnalyzeOperationCommonEqualsOrNotEquals(type1, type2) == false)
			{
				if(type1 == Datatype.DataObject || type1 == Datatype.FileHandle)
				{
					// Comparing a FileHandle with null still yields Boolean but also adds
					// CompileAssigningNullToFile with Default severity. A DataObject gets no
					// diagnostic.
					if(mOperand2.IsNull)
					{
						if(type1 == Datatype.FileHandle)
						{
							CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileAssigningNullToFile, ErrorSeverity.Default, mhItem, "");
						}
						mConvertedType = Datatype.Boolean;
						return;
					}
				}

                // The literal test compares the literal's source text, so only the exact text "0"
                // qualifies. EmitOperationOperands then converts the FileHandle side with the
                // LongNative minimum set below.
                if (((type1 == Datatype.FileHandle) &&
                        (mOperand2.ExpressionType == ExpType.ExpTypeLiteral) && 
                        (((Literal)mOperand2.Singleton).Text == "0")) || 
                    ((type2 == Datatype.FileHandle) &&
                        (mOperand1.ExpressionType == ExpType.ExpTypeLiteral) && 
                        (((Literal)mOperand1.Singleton).Text == "0")))
                {
                    mMinimumNumericType = Datatype.LongNative;
					mConvertedType = Datatype.Boolean;
					return;
				}

				// ObjectNative or ComProxy against a null reference, on either side, is accepted
				// here without a diagnostic.
				if (type1 == Datatype.ObjectNative  || type1 == Datatype.ComProxy)
				{
					if (mOperand2.IsNull)
					{
						return;
					}
				}
				if (mOperand1.IsNull)
				{
					if (type2 == Datatype.ObjectNative) 
					{
						return;
					}
					else if (type2 == Datatype.ComProxy)
					{
						return;
					}
				}
				// if we got here, then compile error
				CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalTypeInteraction, ErrorSeverity.Error, mhItem, type1.ToString(), "==", type2.ToString());
			}
																							
		}

        /// <summary>
        /// Analyzes the operation greater than.
        /// </summary>
        /// <param name="type1">The type1.</param>
        /// <param name="type2">The type2.</param>
        private void AnalyzeOperationGreaterThan(Datatype type1, Datatype type2)
        {
            // Type rule for >. Identical types are always accepted, with that type as the minimum.
            // Otherwise families are tried in the order Decimal, Long, DecimalNative, LongNative,
            // Date, DateNative, then strings. Only the first family found is examined: an unlisted
            // partner falls through to the error rather than to a later family. Example:
            // LongNative > Integer widens the Integer to LongNative, and EmitOperationGreaterThan
            // ends with Cgt.
            if (type1 == type2)
            {
                mMinimumNumericType = type1;
                mConvertedType = Datatype.Boolean;
                return;
            }

            Datatype otherType;

            // Example: Decimal > String matches this branch, fails the partner test, and reports
            // CompileIllegalTypeInteraction with ">".
            if (this.EitherOperandIsType(Datatype.Decimal, type1, type2, out otherType))
            {
                if ((otherType == Datatype.Decimal) ||
                    (otherType == Datatype.TextBoxDecimal) ||
                    (otherType == Datatype.ColumnDecimal) ||
                    (otherType == Datatype.DecimalNative) ||
                    (otherType == Datatype.LongNative) ||
                    (otherType == Datatype.Integer) ||
                    (otherType == Datatype.Long) ||
                    (otherType == Datatype.MessageParam))
                {
                    // A Decimal on either side compares with the LongNative minimum. Integer and
                    // MessageParam partners are widened, and EmitOperationGreaterThan then calls
                    // SalDecimal.op_GreaterThan.
                    mMinimumNumericType = Datatype.LongNative;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (this.EitherOperandIsType(Datatype.Long, type1, type2, out otherType))
            {
                // Long against a native number uses Long as the minimum. TypeIsLessThan ranks only
                // LongNative below Long, so only a LongNative partner is converted.
                if ((otherType == Datatype.DecimalNative) ||
                    (otherType == Datatype.LongNative))
                {
                    mMinimumNumericType = Datatype.Long;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (this.EitherOperandIsType(Datatype.DecimalNative, type1, type2, out otherType))
            {
                if ((otherType == Datatype.LongNative) ||
                    (otherType == Datatype.Integer))
                {
                    mMinimumNumericType = Datatype.DecimalNative;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (this.EitherOperandIsType(Datatype.LongNative, type1, type2, out otherType))
            {
                if ((otherType == Datatype.Integer) ||
                    (otherType == Datatype.MessageParam) ||
                    (otherType == Datatype.Boolean))
                {
                    mMinimumNumericType = Datatype.LongNative;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (this.EitherOperandIsType(Datatype.Date, type1, type2, out otherType))
            {
                // Two date values compare with only the date minimum set; the numeric minimum
                // stays as it was.
                if ((otherType == Datatype.Date) ||
                    (otherType == Datatype.DateNative))
                {
                    mMinimumDateType = Datatype.DateNative;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (this.EitherOperandIsType(Datatype.DateNative, type1, type2, out otherType))
            {
                if (otherType == Datatype.DateNative)
                {
                    mMinimumDateType = Datatype.DateNative;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (type1 == Datatype.String || type1 == Datatype.TextBoxString || type1 == Datatype.ColumnString)
            {
                // String-like values compare with no minimum type, so no widening is emitted for
                // them.
                if (type2 == Datatype.String || type2 == Datatype.TextBoxString || type2 == Datatype.ColumnString)
                {
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (type1 == Datatype.Integer && type2 == Datatype.Integer)
            {
                mMinimumNumericType = Datatype.Integer;
                mConvertedType = Datatype.Integer;
                return;
            }
            // if we got here, then compile error
            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalTypeInteraction, ErrorSeverity.Error, mhItem, type1.ToString(), ">", type2.ToString());
        }

        /// <summary>
        /// Analyzes the operation GT equals.
        /// </summary>
        /// <param name="type1">The type1.</param>
        /// <param name="type2">The type2.</param>
        private void AnalyzeOperationGTEquals(Datatype type1, Datatype type2)
        {
            // Rule for >=. It uses a similar first-match order to > but shorter partner lists:
            // DecimalNative accepts only LongNative, and LongNative accepts Integer and
            // MessageParam. Date controls (TextBoxDateTime, ColumnDateTime) are tested by name on
            // the left, and strings must both be plain String.
            if (type1 == type2)
            {
                mMinimumNumericType = type1;
                mConvertedType = Datatype.Boolean;
                return;
            }

            Datatype otherType;

            // Example: Decimal >= Integer gives minimum LongNative. The Integer is widened, and
            // EmitOperationGTEquals calls SalDecimal.op_GreaterThanOrEqual.
            if (this.EitherOperandIsType(Datatype.Decimal, type1, type2, out otherType))
            {
                if ((otherType == Datatype.Decimal) ||
                    (otherType == Datatype.DecimalNative) ||
                    (otherType == Datatype.LongNative) ||
                    (otherType == Datatype.Integer) ||
                    (otherType == Datatype.Long) ||
                    (otherType == Datatype.MessageParam))
                {
                    mMinimumNumericType = Datatype.LongNative;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (this.EitherOperandIsType(Datatype.Long, type1, type2, out otherType))
            {
                if ((otherType == Datatype.DecimalNative) ||
                    (otherType == Datatype.LongNative))
                {
                    mMinimumNumericType = Datatype.Long;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (this.EitherOperandIsType(Datatype.DecimalNative, type1, type2, out otherType))
            {
                if (otherType == Datatype.LongNative)
                {
                    mMinimumNumericType = Datatype.DecimalNative;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (this.EitherOperandIsType(Datatype.LongNative, type1, type2, out otherType))
            {
                if ((otherType == Datatype.Integer) ||
                    (otherType == Datatype.MessageParam))
                {
                    mMinimumNumericType = Datatype.LongNative;
                    mConvertedType = Datatype.Boolean;
                    return;
                }            
            }
            else if ((type1 == Datatype.Date) || (type1 == Datatype.TextBoxDateTime) || (type1 == Datatype.ColumnDateTime))
            {
                // Example: Date >= DateNative sets the date minimum to DateNative and yields
                // Boolean; EmitOperationGTEquals picks the SalDate overload because one side is
                // Date.
                if ((type2 == Datatype.Date) || (type2 == Datatype.DateNative) ||
                    (type2 == Datatype.TextBoxDateTime) || (type2 == Datatype.ColumnDateTime))
                {
                    mMinimumDateType = Datatype.DateNative;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (type1 == Datatype.DateNative)
            {
                // A native date on the left compares with a Date or another native date.
                if (type2 == Datatype.Date || type2 == Datatype.DateNative)
                {
                    mMinimumDateType = Datatype.DateNative;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (type1 == Datatype.String && type2 == Datatype.String)
            {
                mConvertedType = Datatype.Boolean;
                return; 
            }
            // if we got here, then compile error
            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalTypeInteraction, ErrorSeverity.Error, mhItem, type1.ToString(), ">=", type2.ToString());
        }

        /// <summary>
        /// Analyzes the operation less than.
        /// </summary>
        /// <param name="type1">The type1.</param>
        /// <param name="type2">The type2.</param>
        private void AnalyzeOperationLessThan(Datatype type1, Datatype type2)
        {
            // Rule for <, following > in order and outcome. Its partner lists differ a little:
            // Long and DecimalNative both accept MessageParam here, and LongNative accepts
            // MessageParam and Boolean. Strings are accepted only when both are plain String, and
            // EmitOperationLessThan compares them with String.Compare followed by Clt.
            if (type1 == type2)
            {
                mMinimumNumericType = type1;
                mConvertedType = Datatype.Boolean;
                return;
            }

            Datatype otherType;

            if (this.EitherOperandIsType(Datatype.Decimal, type1, type2, out otherType))
            {
                if ((otherType == Datatype.Decimal) ||
                    (otherType == Datatype.TextBoxDecimal) ||
                    (otherType == Datatype.ColumnDecimal) ||
                    (otherType == Datatype.DecimalNative) ||
                    (otherType == Datatype.LongNative) ||
                    (otherType == Datatype.Integer) ||
                    (otherType == Datatype.Long) ||
                    (otherType == Datatype.MessageParam))
                {
                    mMinimumNumericType = Datatype.LongNative;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (this.EitherOperandIsType(Datatype.Long, type1, type2, out otherType))
            {
                // A Long against a native number or MessageParam compares with Long as the
                // minimum, so only a LongNative partner is converted.
                if ((otherType == Datatype.DecimalNative) ||
                    (otherType == Datatype.MessageParam) ||
                    (otherType == Datatype.LongNative))
                {
                    mMinimumNumericType = Datatype.Long;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (this.EitherOperandIsType(Datatype.DecimalNative, type1, type2, out otherType))
            {
                if ((otherType == Datatype.LongNative) ||
                    (otherType == Datatype.MessageParam))
                {
                    mMinimumNumericType = Datatype.DecimalNative;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (this.EitherOperandIsType(Datatype.LongNative, type1, type2, out otherType))
            {
                // LongNative against MessageParam or Boolean widens the partner through
                // TypeIsLessThan's LongNative rule.
                if ((otherType == Datatype.MessageParam) ||
                    (otherType == Datatype.Boolean))
                {
                    mMinimumNumericType = Datatype.LongNative;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (this.EitherOperandIsType(Datatype.Date, type1, type2, out otherType))
            {
                if ((otherType == Datatype.Date) ||
                    (otherType == Datatype.DateNative))
                {
                    mMinimumDateType = Datatype.DateNative;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (this.EitherOperandIsType(Datatype.DateNative, type1, type2, out otherType))
            {
                if (otherType == Datatype.DateNative)
                {
                    mMinimumDateType = Datatype.DateNative;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (type1 == Datatype.String && type2 == Datatype.String)
            {
                mConvertedType = Datatype.Boolean;
                return;
            }
            // if we got here, then compile error
            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalTypeInteraction, ErrorSeverity.Error, mhItem, type1.ToString(), "<", type2.ToString());
        }

        /// <summary>
        /// Analyzes the operation LT equals.
        /// </summary>
        /// <param name="type1">The type1.</param>
        /// <param name="type2">The type2.</param>
        private void AnalyzeOperationLTEquals(Datatype type1, Datatype type2)
        {
            // Rule for <=. Example: DecimalNative <= LongNative has no Decimal or Long, so it
            // reaches the DecimalNative branch. The minimum DecimalNative converts the long side,
            // and EmitOperationLTEquals calls System.Decimal.op_LessThanOrEqual. Integer <=
            // Integer is caught by the equal-type test and ends in Cgt followed by a compare with
            // 0.
            if (type1 == type2)
            {
                mMinimumNumericType = type1;
                mConvertedType = Datatype.Boolean;
                return;
            }

            Datatype otherType;

            if (this.EitherOperandIsType(Datatype.Decimal, type1, type2, out otherType))
            {
                if ((otherType == Datatype.Decimal) ||
                    (otherType == Datatype.DecimalNative) ||
                    (otherType == Datatype.LongNative) ||
                    (otherType == Datatype.Long) ||
                    (otherType == Datatype.MessageParam) ||
                    (otherType == Datatype.Integer))
                {
                    mMinimumNumericType = Datatype.LongNative;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (this.EitherOperandIsType(Datatype.Long, type1, type2, out otherType))
            {
                // Long against DecimalNative, LongNative or MessageParam compares with the Long
                // minimum.
                if ((otherType == Datatype.DecimalNative) ||
                    (otherType == Datatype.LongNative) ||
                    (otherType == Datatype.MessageParam))
                {
                    mMinimumNumericType = Datatype.Long;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (this.EitherOperandIsType(Datatype.DecimalNative, type1, type2, out otherType))
            {
                if ((otherType == Datatype.DecimalNative) ||
                    (otherType == Datatype.LongNative))
                {
                    mMinimumNumericType = Datatype.DecimalNative;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (this.EitherOperandIsType(Datatype.LongNative, type1, type2, out otherType))
            {
                if ((otherType == Datatype.LongNative) ||
                    (otherType == Datatype.MessageParam))
                {
                    mMinimumNumericType = Datatype.LongNative;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (this.EitherOperandIsType(Datatype.Date, type1, type2, out otherType))
            {
                // Two date values compare with Date as the date minimum, so a DateNative side is
                // raised to Date.
                if ((otherType == Datatype.Date) ||
                    (otherType == Datatype.DateNative))
                {
                    mMinimumDateType = Datatype.Date;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (this.EitherOperandIsType(Datatype.DateNative, type1, type2, out otherType))
            {
                if (otherType == Datatype.DateNative)
                {
                    mMinimumDateType = Datatype.DateNative;
                    mConvertedType = Datatype.Boolean;
                    return;
                }
            }
            else if (type1 == Datatype.String && type2 == Datatype.String)
            {
                mConvertedType = Datatype.Boolean;
                return;
            }
            // if we got here, then compile error
            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalTypeInteraction, ErrorSeverity.Error, mhItem, type1.ToString(), "<=", type2.ToString());
        }

		/// <summary>
		/// Rule for *. Equal types are accepted for any type: two Decimals give DecimalNative, two
		/// Longs give LongNative, and any other pair keeps its type. Mixed pairs follow the order
		/// Decimal, Long, DecimalNative, LongNative. An unlisted partner raises
		/// CompileIllegalOperand with both type names and "*".
		/// </summary>
		private void AnalyzeOperationMultiply(Datatype type1, Datatype type2)
		{
			Datatype otherType;

			// Example: Integer * Integer gets minimum and result Integer. EmitOperationMultiply
			// finds no decimal or Long side and emits a plain Mul.
			if(type1 == type2)
			{
				mMinimumNumericType = type1;
				if (this.EitherOperandIsType(Datatype.Decimal, type1, type2, out otherType))
				{
					mConvertedType = Datatype.DecimalNative;
				}
				else 
				{
					if(type1 == Datatype.Long)
					{
						mConvertedType = Datatype.LongNative;
					}
					else
					{
						mConvertedType = type1;
					}
				}
			}
			else if(this.EitherOperandIsType(Datatype.Decimal, type1, type2, out otherType))
			{
				// A Decimal with any listed number gives DecimalNative, with small partners
				// widened to LongNative first.
				if(otherType == Datatype.Decimal || otherType == Datatype.DecimalNative || otherType == Datatype.LongNative ||
					otherType == Datatype.Long || otherType == Datatype.MessageParam)
				{
					mMinimumNumericType = Datatype.LongNative;
					mConvertedType = Datatype.DecimalNative;
				}
				else
				{
					CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalOperand, ErrorSeverity.Error, mhItem, type1.ToString(), "*", type2.ToString());
				}
			}
			else if(this.EitherOperandIsType(Datatype.Long, type1, type2, out otherType))
			{
				// Long times DecimalNative yields DecimalNative; Long times another long type
				// stays LongNative.
				if(otherType == Datatype.DecimalNative)
				{
					mMinimumNumericType = Datatype.LongNative;
					mConvertedType = Datatype.DecimalNative;
				}
				else if(otherType == Datatype.LongNative || otherType == Datatype.Long)
				{
					mMinimumNumericType = Datatype.LongNative;
					mConvertedType = Datatype.LongNative;
				}
				else
				{
					CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalOperand, ErrorSeverity.Error, mhItem, type1.ToString(), "*", type2.ToString());
				}
			}
			else if(this.EitherOperandIsType(Datatype.DecimalNative, type1, type2, out otherType))
			{
				// A DecimalNative with a LongNative or Boolean partner converts the partner to
				// DecimalNative.
				if(otherType == Datatype.LongNative || otherType == Datatype.Boolean)
				{
					mMinimumNumericType = Datatype.DecimalNative;
					mConvertedType = Datatype.DecimalNative;
				}
				else
				{
					CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalOperand, ErrorSeverity.Error, mhItem, type1.ToString(), "*", type2.ToString());
				}
			}
			else if(this.EitherOperandIsType(Datatype.LongNative, type1, type2, out otherType))
			{
				// LongNative with MessageParam or Boolean widens the partner and multiplies as
				// native longs.
				if(otherType == Datatype.MessageParam || otherType == Datatype.Boolean)
				{
					mMinimumNumericType = Datatype.LongNative;
					mConvertedType = Datatype.LongNative;
				}
				else
				{
					CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalOperand, ErrorSeverity.Error, mhItem, type1.ToString(), "*", type2.ToString());
				}
			}
			else
			{
				CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalOperand, ErrorSeverity.Error, mhItem, type1.ToString(), "*", type2.ToString());
			}
		}

        /// <summary>
        /// Analyzes the operation common equals or not equals.
        /// </summary>
        /// <param name="type1">The type1.</param>
        /// <param name="type2">The type2.</param>
        /// <returns></returns>
        private bool AnalyzeOperationCommonEqualsOrNotEquals(Datatype type1, Datatype type2)
        {
            // Shared type rule for = and <>. When it accepts the pair, it sets the node's types
            // and returns true. Otherwise it returns false without touching them, so the caller
            // can try its own null and handle cases. After the family chain, a separate test
            // accepts any two window types descending from AnyWindow. That test runs whenever no
            // branch returned, including when a family matched but its partner did not.
            if (type1 == type2)
            {
                mMinimumNumericType = type1;
                mConvertedType = Datatype.Boolean;
                return true;
            }

            Datatype otherType;

            if (this.EitherOperandIsType(Datatype.Decimal, type1, type2, out otherType))
            {
                // Example: Decimal = Integer sets minimum LongNative. TypeIsLessThan(Integer,
                // LongNative) is true, so the Integer operand is widened before the comparison.
                if ((otherType == Datatype.Decimal) ||
                    (otherType == Datatype.DecimalNative) ||
                    (otherType == Datatype.Long) ||
                    (otherType == Datatype.LongNative) ||
                    (otherType == Datatype.TextBoxDecimal) ||
                    (otherType == Datatype.ColumnDecimal) ||
                    (otherType == Datatype.Integer) ||
                    (otherType == Datatype.MessageParam) ||
                    (otherType == Datatype.Radio))
                {
                    mMinimumNumericType = Datatype.LongNative;
                    mConvertedType = Datatype.Boolean;
                    return true;
                }
                else if (otherType == Datatype.Boolean)
                {
                    // A number compared with a Boolean is treated as a truth-value comparison:
                    // mEmitAsBoolean converts both sides to Boolean instead of widening them.
                    mEmitAsBoolean = true;
                    mConvertedType = Datatype.Boolean;
                    return true;
                }
            }
            else if (this.EitherOperandIsType(Datatype.Long, type1, type2, out otherType))
            {
                // Long against a native number or Integer compares with the LongNative minimum.
                if ((otherType == Datatype.DecimalNative) ||
                    (otherType == Datatype.LongNative) ||
                    (otherType == Datatype.Integer))
                {
                    mMinimumNumericType = Datatype.LongNative;
                    mConvertedType = Datatype.Boolean;
                    return true;
                }
                else if (otherType == Datatype.Boolean)
                {
                    mEmitAsBoolean = true;
                    mConvertedType = Datatype.Boolean;
                    return true;
                }
            }
            else if (this.EitherOperandIsType(Datatype.DecimalNative, type1, type2, out otherType))
            {
                // DecimalNative against LongNative or Integer raises the smaller side to
                // DecimalNative.
                if ((otherType == Datatype.LongNative) ||
                    (otherType == Datatype.Integer))
                {
                    mMinimumNumericType = Datatype.DecimalNative;
                    mConvertedType = Datatype.Boolean;
                    return true;
                }
                else if (otherType == Datatype.Boolean)
                {
                    mEmitAsBoolean = true;
                    mConvertedType = Datatype.Boolean;
                    return true;
                }
            }
            else if (this.EitherOperandIsType(Datatype.LongNative, type1, type2, out otherType))
            {
                // Integer, MessageParam and Enumeration values are accepted against LongNative and
                // compared as native longs.
                if ((otherType == Datatype.Integer) ||
                    (otherType == Datatype.MessageParam) ||
                    (otherType == Datatype.Enumeration))
                {
                    mMinimumNumericType = Datatype.LongNative;
                    mConvertedType = Datatype.Boolean;
                    return true;
                }
                else if ((otherType == Datatype.Boolean) || (otherType == Datatype.CheckBox))
                {
                    mEmitAsBoolean = true;
                    mConvertedType = Datatype.Boolean;
                    return true;
                }
            }
            else if ((type1 == Datatype.DateNative) || (type1 == Datatype.Date) ||
                     (type1 == Datatype.TextBoxDateTime) || (type1 == Datatype.ColumnDateTime) ||
                     (type1 == Datatype.DateTimePicker) || (type1 == Datatype.MonthCalendar))
            {
                // Any mix of date values and date controls compares as dates, with DateNative as
                // the date minimum; the numeric minimum is left alone.
                if ((type2 == Datatype.DateNative) || (type2 == Datatype.Date) ||
                    (type2 == Datatype.TextBoxDateTime) || (type2 == Datatype.ColumnDateTime) ||
                    (type2 == Datatype.DateTimePicker) || (type2 == Datatype.MonthCalendar))
                {
                    mMinimumDateType = Datatype.DateNative;
                    mConvertedType = Datatype.Boolean;
                    return true;
                }
            }
            else if (this.EitherOperandIsType(Datatype.Boolean, type1, type2, out otherType))
            {
                // This is reached only when none of the number families above matched. The partner
                // is therefore a Boolean or a numeric type outside those families, and the
                // comparison uses the Boolean minimum.
                if (otherType.IsNumeric || otherType == Datatype.Boolean)
                {
                    mMinimumNumericType = Datatype.Boolean;
                    mConvertedType = Datatype.Boolean;
                    return true;
                }
            }
            else if (type1 == Datatype.String || type1 == Datatype.TextBoxString || type1 == Datatype.ColumnString ||
                     type1 == Datatype.ComboBox || type1 == Datatype.Multiline || type1 == Datatype.GroupBox || type1 == Datatype.Label)
			{
                // String values and text-bearing controls compare without a minimum type.
                if (type2 == Datatype.String || type2 == Datatype.TextBoxString || type2 == Datatype.ColumnString || type2 == Datatype.ComboBox || 
					type2 == Datatype.Multiline || type2 == Datatype.GroupBox || type2 == Datatype.Label)
				{
					mConvertedType = Datatype.Boolean;
					return true;
				}
			}
			else if (type1 == Datatype.Integer)
			{
				if (type2 == Datatype.LongNative)
				{
                    mMinimumNumericType = Datatype.LongNative;
					mConvertedType = Datatype.Integer;
					return true;
				}
				else if (type2 == Datatype.Decimal || type2 == Datatype.TextBoxDecimal || type2 == Datatype.ColumnDecimal)
				{
                    mMinimumNumericType = Datatype.LongNative;
					mConvertedType = Datatype.Boolean;
					return true;
				}
			}
			else if (type1 == Datatype.MessageParam)
			{
				if (type2 == Datatype.Decimal)
				{
                    mMinimumNumericType = Datatype.Decimal;
					mConvertedType = Datatype.Decimal;
					return true;
				}
				else if (type2 == Datatype.LongNative || type2 == Datatype.Integer)
				{
                    mMinimumNumericType = Datatype.LongNative;
					mConvertedType = Datatype.Integer;
					return true;
				}
			}
			else if (type1 == Datatype.CheckBox || type1 == Datatype.Radio || type1 == Datatype.Option)
			{
				if (type2 == Datatype.Integer)
				{
					mMinimumNumericType = Datatype.Boolean;
					mConvertedType = Datatype.Boolean;
					return true;
				}
			}
			// Two window values of any kinds compare with minimum AnyWindow. For an operand typed
			// exactly AnyWindow, EmitOperationOperands skips field reading on both sides.
			if (type1.IsDescendantOf(Datatype.AnyWindow) && type2.IsDescendantOf(Datatype.AnyWindow))
			{
				mMinimumNumericType = Datatype.AnyWindow;
				mConvertedType = Datatype.Boolean;
				return true;
			}

			return false;
		}

		/// <summary>
		/// Rule for &lt;&gt;. The shared rules are tried first. Then DataObject, FileHandle,
		/// ComProxy or ObjectNative on the left against a null reference on the right yields
		/// Boolean. FileHandle there also gets the Default-severity CompileAssigningNullToFile
		/// diagnostic. Any other pair raises CompileIllegalTypeInteraction with "!=".
		/// </summary>
		private void AnalyzeOperationNotEquals(Datatype type1, Datatype type2)
		{
			if (AnalyzeOperationCommonEqualsOrNotEquals(type1, type2) == false)
			{
				if(type1 == Datatype.DataObject || type1 == Datatype.FileHandle || type1 == Datatype.ComProxy  
					|| type1 == Datatype.ObjectNative)
				{
					if(mOperand2.IsNull)
					{
						if(type1 == Datatype.FileHandle)
						{
							CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileAssigningNullToFile, ErrorSeverity.Default, mhItem, "");
						}
						mConvertedType = Datatype.Boolean;
						return;
					}
				}
				
				// if we got here then compile error
				CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalTypeInteraction, ErrorSeverity.Error, mhItem, type1.ToString(), "!=", type2.ToString());
			}
		}

		/// <summary>
		/// Rule for Or, with the same shape as And. Both operand types must appear in the fixed
		/// list, the result is Boolean, and both operands are converted to Boolean during emission.
		/// </summary>
		private void AnalyzeOperationOr(Datatype type1, Datatype type2)
		{
			if ((type1 == Datatype.Boolean) ||
				(type1 == Datatype.DecimalNative) ||
                (type1 == Datatype.Decimal) ||
                (type1 == Datatype.Radio) ||
				(type1 == Datatype.LongNative) ||
                (type1 == Datatype.String) ||
                (type1 == Datatype.Date) ||
                (type1 == Datatype.Integer) || 
                (type1 == Datatype.AnyWindow) ||
                (type1 == Datatype.DataObject) ||
                (type1 == Datatype.CheckBox) ||
                (type1 == Datatype.TextBoxDecimal) ||
                (type1 == Datatype.ColumnDecimal) ||
                (type1 == Datatype.ComboBox) ||
                (type1 == Datatype.TextBoxDateTime) ||
                (type1 == Datatype.Option) ||
				(type1 == Datatype.MessageParam) ||
				(type1 == Datatype.TextBoxString) ||
				(type1 == Datatype.FileHandle) ||
				(type1 == Datatype.Connection) ||
				(type1 == Datatype.Binary))
			{
				if ((type2 == Datatype.Boolean) ||
					(type2 == Datatype.DecimalNative) ||
                    (type2 == Datatype.Decimal) ||
                    (type2 == Datatype.Radio) ||
					(type2 == Datatype.LongNative) ||
                    (type2 == Datatype.String) ||
                    (type2 == Datatype.Date) ||
                    (type2 == Datatype.Integer) ||
                    (type2 == Datatype.AnyWindow) ||
                    (type2 == Datatype.DataObject) ||
                    (type2 == Datatype.CheckBox) ||
                    (type2 == Datatype.TextBoxDecimal) ||
                    (type2 == Datatype.ColumnDecimal) ||
                    (type2 == Datatype.ComboBox) ||
                    (type2 == Datatype.TextBoxDateTime) ||
                    (type2 == Datatype.Option) ||
					(type2 == Datatype.MessageParam) ||
					(type2 == Datatype.TextBoxString) ||
					(type2 == Datatype.FileHandle) ||
					(type2 == Datatype.Connection) ||
					(type2 == Datatype.Binary))
					
				{
					// Like And, only the Boolean flag and result are set; no numeric minimum is
					// recorded.
					mEmitAsBoolean = true;
					mConvertedType = Datatype.Boolean;
				}
				else
				{
					// if we got here, then compile error
					CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalTypeInteraction, ErrorSeverity.Error, mhItem, mOperand1.ConvertedType.ToString() + " + " + mOperand2.ConvertedType.ToString());
				}
			}
			else
			{
				// if we got here, then compile error
				CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalTypeInteraction, ErrorSeverity.Error, mhItem, mOperand1.ConvertedType.ToString() + " + " + mOperand2.ConvertedType.ToString());
			}
		}

        /// <summary>
        /// Rule for -. Dates are decided by the left operand. A date minus a number stays a date,
        /// and a date minus a date yields a DecimalNative difference. Other pairs follow the number
        /// families Decimal, Long, DecimalNative, LongNative and MessageParam, in that order.
        /// Example: Date - DateNative sets the numeric minimum to DateNative and the result to
        /// DecimalNative, and EmitOperationSubtraction calls the SalDate overload that returns
        /// System.Decimal.
        /// </summary>
        private void AnalyzeOperationSubtract(Datatype type1, Datatype type2)
        {
            if (type1 == Datatype.Date || type1 == Datatype.ColumnDateTime || type1 == Datatype.TextBoxDateTime)
            {
                // A date control on the left is treated like Date. The number on the right decides
                // between the Decimal and DecimalNative forms of the subtrahend.
                if (type2 == Datatype.Decimal || type2 == Datatype.TextBoxDecimal || type2 == Datatype.ColumnDecimal)
                {
                    mMinimumNumericType = Datatype.Decimal;
                    mConvertedType = Datatype.Date;
                }
                else if (type2 == Datatype.DecimalNative || type2 == Datatype.LongNative)
                {
                    mMinimumNumericType = Datatype.DecimalNative;
                    mConvertedType = Datatype.Date;
                }
                else if (type2 == Datatype.Date || type2 == Datatype.DateNative || type2 == Datatype.TextBoxDateTime || type2 == Datatype.ColumnDateTime)
                {
                    // Date minus date: the result is a DecimalNative count rather than a date.
                    mMinimumNumericType = Datatype.DateNative;
                    mConvertedType = Datatype.DecimalNative;
                }
                else
                {
                    // if we got here, then compile error
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
                }
            }
            else if (type1 == Datatype.DateNative)
            {
                // A native date on the left: subtracting a date gives a DecimalNative difference,
                // and subtracting a number gives a Date.
                if (type2 == Datatype.Date || type2 == Datatype.TextBoxDateTime || type2 == Datatype.ColumnDateTime)
                {
                    mMinimumNumericType = Datatype.DateNative;
                    mConvertedType = Datatype.DecimalNative;
                }
                else if (type2 == Datatype.DateNative)
                {
                    mMinimumDateType = Datatype.Date;
                    mConvertedType = Datatype.DecimalNative;
                }
                else if (type2 == Datatype.LongNative || type2 == Datatype.DecimalNative)
                {
                    // DateNative minus LongNative or DecimalNative sets both minimums. The native
                    // date is raised to Date and a LongNative to DecimalNative before the call.
                    mMinimumNumericType = Datatype.DecimalNative;
                    mMinimumDateType = Datatype.Date;
                    mConvertedType = Datatype.Date;
                }
				else if (type2 == Datatype.Decimal)
				{
					mMinimumDateType = Datatype.Date;
					mConvertedType = Datatype.Date;
				}
				else
                {
                    // if we got here, then compile error
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
                }
            }
            else
            {
                Datatype otherType;

                // No date on the left. A Decimal with any listed partner gives DecimalNative
                // arithmetic, with Integer, Boolean and MessageParam first widened to LongNative.
                if (this.EitherOperandIsType(Datatype.Decimal, type1, type2, out otherType))
                {
                    if ((otherType == Datatype.Decimal) ||
                        (otherType == Datatype.DecimalNative) ||
                        (otherType == Datatype.LongNative) ||
                        (otherType == Datatype.Long) ||
                        (otherType == Datatype.Integer) ||
                        (otherType == Datatype.Boolean) ||
                        (otherType == Datatype.MessageParam))
                    {
                        mMinimumNumericType = Datatype.LongNative;
                        mConvertedType = Datatype.DecimalNative;
                    }
                    else
                    {
                        // if we got here, then compile error
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
                    }
                }
                else if (this.EitherOperandIsType(Datatype.Long, type1, type2, out otherType))
                {
                    // A Long minus DecimalNative uses the Decimal minimum, so both numeric sides
                    // become Decimal before the subtraction call.
                    if (otherType == Datatype.DecimalNative)
                    {
                        mMinimumNumericType = Datatype.Decimal;
                        mConvertedType = Datatype.LongNative;
                    }
                    else if ((otherType == Datatype.DecimalNative) ||
                             (otherType == Datatype.LongNative) ||
                             (otherType == Datatype.Integer) ||
                             (otherType == Datatype.Boolean) ||
                            (otherType == Datatype.Long))
                    {
                        mMinimumNumericType = Datatype.LongNative;
                        mConvertedType = Datatype.LongNative;
                    }
                    else
                    {
                        // if we got here, then compile error
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
                    }
                }
                else if (this.EitherOperandIsType(Datatype.DecimalNative, type1, type2, out otherType))
                {
                    // DecimalNative with a native long, Integer or Boolean partner stays in native
                    // decimal arithmetic.
                    if ((otherType == Datatype.DecimalNative) ||
                        (otherType == Datatype.LongNative) ||
                        (otherType == Datatype.Integer) ||
                        (otherType == Datatype.Boolean))
                    {
                        mMinimumNumericType = Datatype.DecimalNative;
                        mConvertedType = Datatype.DecimalNative;
                    }
                    else
                    {
                        // if we got here, then compile error
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
                    }
                }
                else if (this.EitherOperandIsType(Datatype.LongNative, type1, type2, out otherType))
                {
                    // LongNative minus LongNative or MessageParam is done as native longs.
                    if ((otherType == Datatype.LongNative) ||
                        (otherType == Datatype.MessageParam))
                    {
                        mMinimumNumericType = Datatype.LongNative;
                        mConvertedType = Datatype.LongNative;
                    }
                    else
                    {
                        // if we got here, then compile error
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
                    }
                }
                else if (this.EitherOperandIsType(Datatype.MessageParam, type1, type2, out otherType))
                {
                    // Two MessageParam values subtract as native longs; both are widened through
                    // the LongNative rule of TypeIsLessThan.
                    if (otherType == Datatype.MessageParam)
                    {
                        mMinimumNumericType = Datatype.LongNative;
                        mConvertedType = Datatype.LongNative;
                    }
                    else
                    {
                        // if we got here, then compile error
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
                    }
                }
                else
                {
                    // if we got here, then compile error
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericRequired, ErrorSeverity.Error, mhItem, "");
                }
            }
        }

        /// <summary>
        /// Anies the SQL exception param.
        /// </summary>
        /// <returns></returns>
        public bool AnySQLExceptionParam()
        {
            // Walks the tree for calls to external functions whose AddSqlErrArg is set. Each such
            // call is marked with UseSqlExceptionArg, and the method returns true if at least one
            // was found. Both operands are always visited, even after the first returns true, so
            // every qualifying call in the tree gets its flag. Leaves other than function calls
            // return false.
            Reference refFunc = null;
            bool bAnySqlErr = false;

            if (mSingleton != null)
            {
                if (mSingleton is FunctionCall)
                {
                    refFunc = (mSingleton as FunctionCall).FunctionRef;

                    // The 'as' cast yields null for other symbol kinds, which the first test
                    // excludes before AddSqlErrArg is read.
                    if (((refFunc.Symbol as ExternalFunction) != null) && 
                        ((refFunc.Symbol as ExternalFunction).AddSqlErrArg))
                    {
                        bAnySqlErr = true;
                        (Singleton as FunctionCall).UseSqlExceptionArg = true;
                    }
                }
            }
            else 
            {
                // Reached only for nodes without a leaf payload, that is, operator nodes.
                if (mOperand1 != null)
                {
                    if (mOperand1.AnySQLExceptionParam())
                    {
                        bAnySqlErr = true;
                    }
                }

                if (mOperand2 != null)
                {
                    if (mOperand2.AnySQLExceptionParam())
                    {
                        bAnySqlErr = true;
                    }
                }
            }

            return bAnySqlErr;
        }

        /// <summary>
        /// Sets the try branch flag.
        /// </summary>
        /// <param name="rootStatement">The root statement.</param>
        /// <param name="nTryCatchID">The n try catch ID.</param>
        public void SetTryBranchFlag(Statement rootStatement, short nTryCatchID)
        {
            // Hands the enclosing statement and try/catch id to every external call in the tree
            // whose AddSqlErrArg is set; these are the same calls AnySQLExceptionParam marks.
            // Unlike that method, the operand checks run for every node, leaf or operator, and
            // skip only null operands.
            Reference refFunc = null;

            if (mSingleton != null)
            {
                if (mSingleton is FunctionCall)
                {
                    refFunc = (mSingleton as FunctionCall).FunctionRef;

                    if (((refFunc.Symbol as ExternalFunction) != null) && 
                        ((refFunc.Symbol as ExternalFunction).AddSqlErrArg))
                    {
                        (Singleton as FunctionCall).RootStatement = rootStatement;
                        (Singleton as FunctionCall).TryCatchID = nTryCatchID;
                    }
                }
            }

            // Operands are visited after the leaf payload, so calls anywhere in the tree receive
            // the same statement and id.
            if (mOperand1 != null)
            {
                mOperand1.SetTryBranchFlag(rootStatement, nTryCatchID);
            }

            if (mOperand2 != null)
            {
                mOperand2.SetTryBranchFlag(rootStatement, nTryCatchID);
            }
        }

        /// <summary>
        /// Sets the refs when SQL child.
        /// </summary>
        public void SetRefsWhenSqlChild()
        {
            // Marks every reference in the tree with WhenSqlErrorChild. Function calls receive the
            // request and pass it on themselves, and operator nodes recurse into both operands.
            if (mSingleton != null)
            {
                if (mSingleton is Reference)
                {
                    (mSingleton as Reference).WhenSqlErrorChild = true;
                }
                else if (mSingleton is FunctionCall)
                {
                    (mSingleton as FunctionCall).SetRefsWhenSqlChild();
                }
            }
            else 
            {
                // Operator nodes have no payload, so the marking is carried down both operand
                // subtrees.
                if (mOperand1 != null)
                {
                    mOperand1.SetRefsWhenSqlChild();
                }

                if (mOperand2 != null)
                {
                    mOperand2.SetRefsWhenSqlChild();
                }
            }
        }

		/// <summary>
		/// Runs usage analysis on every reference and function call in the tree. The leaf payload
		/// and any set operands are all visited.
		/// </summary>
		internal void AnalyzeUsage()
		{
			if (mSingleton != null)
			{
				if (mSingleton is Reference)
				{
					(mSingleton as Reference).AnalyzeUsage();
				}
				else if (mSingleton is FunctionCall)
				{
					(mSingleton as FunctionCall).AnalyzeUsage();
				}
			}
			if (mOperand1 != null)
			{
				mOperand1.AnalyzeUsage();
			}
			if (mOperand2 != null)
			{
				mOperand2.AnalyzeUsage();
			}
		}

		/// <summary>
		/// Emits IL for the subtree by node kind. Every kind follows the same three steps: an
		/// optional Nop target marker when the masked TargetID is positive, the node's own code,
		/// then the frame branch when FrameInfo is set. emitAsTemplate reaches only a reference at
		/// this level; operators emit their operands with false. Analyze must have run first,
		/// because operators pick instructions from the recorded types.
		/// </summary>
		public void Emit(bool emitAsTemplate)
		{
			// Only the bits kept by TARGETMASK are used; zero or a negative result means no marker
			// is placed.
			int hElement = TargetID & MiniFrameInfo.TARGETMASK;
			switch(meExpressionType)
			{
				case ExpType.ExpTypeLiteral:
					// The Nop carries hElement and mhItem into the emit engine ahead of the
					// literal's load.
					if(hElement > 0)
					{
						CompilationContext.EmitEngine.AddTargetLine(System.Reflection.Emit.OpCodes.Nop, "", mhItem, hElement);
					}
					(mSingleton as Literal).EmitLoad();
					
					// The branch for a frame is emitted after the value is on the stack, so it
					// acts on this node's result.
					if(mMiniFrameInfo != null)
					{
						mMiniFrameInfo.EmitBranch(this);
					}
					break;
				case ExpType.ExpTypeReference:
					if(hElement > 0)
					{
						CompilationContext.EmitEngine.AddTargetLine(System.Reflection.Emit.OpCodes.Nop, "", mhItem, hElement);
					}
					(mSingleton as Reference).EmitLoad(false, emitAsTemplate);

					if(mMiniFrameInfo != null)
					{
						mMiniFrameInfo.EmitBranch(this);
					}
					break;
				// Operator nodes emit their operands and the operator itself through EmitOperation
				// before any frame branch.
				case ExpType.ExpTypeOp:
					if(hElement > 0)
					{
						CompilationContext.EmitEngine.AddTargetLine(System.Reflection.Emit.OpCodes.Nop, "", mhItem, hElement);
					}
					EmitOperation();
					if(mMiniFrameInfo != null)
					{
						mMiniFrameInfo.EmitBranch(this);
					}
					break;
				case ExpType.ExpTypeFunctionCall:
					if(hElement > 0)
					{
						CompilationContext.EmitEngine.AddTargetLine(System.Reflection.Emit.OpCodes.Nop, "", mhItem, hElement);
					}
					(mSingleton as FunctionCall).Emit();
					if(mMiniFrameInfo != null)
					{
						mMiniFrameInfo.EmitBranch(this);
					}
					break;
			}
		}

		/// <summary>
		/// Builds a SqlStatement from this expression's string value and leaves the statement on
		/// the evaluation stack. It first pops a value that must already be on the stack. Stack
		/// trace: [x] Pop gives []; Ldc_I4_1 and Newobj give [s]; Stloc and Ldloc keep s in a new
		/// Query local and give [s]; this.Emit gives [s, text]; set_SQLStatement consumes both,
		/// giving []; the final Ldloc gives [s].
		/// </summary>
		internal void EmitQueryCreation()
		{
			int iSqlStmtLocInx = 0;
			Datatype operand1Type = Datatype.NoneVoid;

            // A fresh Query local holds the statement, so it can be reloaded after
            // set_SQLStatement consumes the reference.
            CompilationContext.EmitEngine.AddLocalVar(Datatype.Query, ref iSqlStmtLocInx);

            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Pop, mhItem);
			CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I4_1, mhItem);

            // The constructor takes the bool pushed just before it, so Ldc_I4_1 and Newobj must
            // stay adjacent in this order.
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Newobj, "instance void [Elmerio.TD.Runtime.Database]Elmerio.TD.Runtime.Database.SqlStatement::.ctor(bool)", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Stloc, iSqlStmtLocInx.ToString(), mhItem);
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldloc, iSqlStmtLocInx.ToString(), mhItem);

			// The expression is emitted with emitAsTemplate false, so a reference here loads its
			// plain value.
			this.Emit(false);
			// Text-bearing controls are replaced by their field value, so set_SQLStatement(string)
			// receives the text rather than the control.
			if (mConvertedType == Datatype.TextBoxString || mConvertedType == Datatype.Multiline ||
                mConvertedType == Datatype.ColumnString || mConvertedType == Datatype.ComboBox)
			{
				EmitFieldValue(ref operand1Type);
			}

            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance void [Elmerio.TD.Runtime.Database]Elmerio.TD.Runtime.Database.SqlStatement::set_SQLStatement(string)", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldloc, iSqlStmtLocInx.ToString(), mhItem);
		}

		/// <summary>
		/// The value on the stack has type getType. For control types it is stored into the control
		/// this expression denotes, converted first when the control's value type differs. For
		/// plain Boolean, MessageParam or Decimal targets it is only converted. For a reference to
		/// a GUI symbol, ValuePropSource supplies the IL type used in the callvirt setter
		/// signatures. ComboBox, Radio, CheckBox, DateTimePicker and MonthCalendar use fixed
		/// runtime types instead. Pairs with no branch emit nothing.
		/// </summary>
		public void EmitTypeConversionGet(Datatype getType)
		{
			string szControlValIL = "";
			if (Singleton is Reference)
			{
				Reference refer = Singleton as Reference;
				ISymbol symb = refer.Symbol;
				if (symb is IGUISymbol)
				{
					szControlValIL = (symb as IGUISymbol).ValuePropSource;
				}
			}

			Datatype controlType;
			Datatype targetElementType;

			if(getType == Datatype.String)
			{
				// Text controls take the string directly through set_Value on the type named by
				// ValuePropSource.
				if (mConvertedType == Datatype.TextBoxString || mConvertedType == Datatype.Multiline)
				{
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance void " + szControlValIL + "::set_Value(" + getType.ToILString("") + ")", mhItem);
				}
				else if (mConvertedType == Datatype.ColumnString)
				{
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance void " + szControlValIL + "::set_Value(" + getType.ToILString("") + ")", mhItem);
				}
				else if(mConvertedType == Datatype.ComboBox)
				{
	                // The combo box setter is called on the runtime SalComboBox type directly, not
	                // through ValuePropSource.
	                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalComboBox::set_Value(" + getType.ToILString("") + ")", mhItem);
				}
			}
			else if(getType == Datatype.Decimal ||
                 getType == Datatype.AnyNum)
            {
                // Numeric controls store through set_NullableValue, whose parameter type is
                // written from getType.
                if (mConvertedType == Datatype.TextBoxDecimal)
                {
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance void " + szControlValIL + "::set_NullableValue(" + getType.ToILString("") + ")", mhItem);
                }
				else if (mConvertedType == Datatype.ColumnDecimal)
				{
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance void " + szControlValIL + "::set_NullableValue(" + getType.ToILString("") + ")", mhItem);				
				}
				else if(this.mConvertedType == Datatype.Radio)
				{
					// A Radio or CheckBox holds a truth value, so the incoming number is converted
					// to Boolean before set_Value(bool).
					getType.EmitTypeConversion(Datatype.Boolean, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalRadioButton::set_Value(" + Datatype.Boolean.ToILString("") + ")", mhItem);
                }
				else if(this.mConvertedType == Datatype.CheckBox)
				{
                    getType.EmitTypeConversion(Datatype.Boolean, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalCheckBox::set_Value(" + Datatype.Boolean.ToILString("") + ")", mhItem);
                }
				else if (mConvertedType == Datatype.Boolean)
				{
					getType.EmitTypeConversion(Datatype.Boolean, mhItem);
				}
				else if (mConvertedType == Datatype.MessageParam)
				{
					getType.EmitTypeConversion(Datatype.MessageParam, mhItem);
				}
            }
			else if(getType == Datatype.Date)
			{
                // Date controls store the value through set_NullableValue on their own setter
                // types.
                if (mConvertedType == Datatype.TextBoxDateTime)
                {
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance void " + szControlValIL + "::set_NullableValue(" + getType.ToILString("") + ")", mhItem);
                }
				else if (mConvertedType == Datatype.ColumnDateTime)
				{
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance void " + szControlValIL + "::set_NullableValue(" + getType.ToILString("") + ")", mhItem);
				}
				else if (mConvertedType == Datatype.DateTimePicker)
				{
                    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalDateTimePicker::set_NullableValue(" + getType.ToILString("") + ")", mhItem);
                }
				else if (mConvertedType == Datatype.MonthCalendar)
                {
                    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalMonthCalendar::set_NullableValue(" + getType.ToILString("") + ")", mhItem);
                }
			}
            else if(getType == Datatype.Boolean)
            {
                // A Boolean goes straight into a CheckBox or Radio. Toward a plain Decimal it is
                // only converted.
                if(mConvertedType == Datatype.CheckBox)
                {
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalCheckBox::set_Value(" + getType.ToILString("") + ")", mhItem);
				}
				else if (mConvertedType == Datatype.Radio)
				{
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalRadioButton::set_Value(" + getType.ToILString("") + ")", mhItem);
				}
				else if (mConvertedType == Datatype.Decimal)
				{
					getType.EmitTypeConversion(Datatype.Decimal, mhItem);
				}
            }
            else if(getType == Datatype.Long ||
                    getType == Datatype.LongNative || 
                    getType == Datatype.Integer)
            {
                // Integer-like values are converted to Decimal first. For decimal controls they
                // are then stored through set_NullableValue with a Decimal signature.
                if (mConvertedType == Datatype.Decimal)
                {
                    getType.EmitTypeConversion(Datatype.Decimal, mhItem);
                }
                else if (mConvertedType == Datatype.TextBoxDecimal)
                {
                    getType.EmitTypeConversion(Datatype.Decimal, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance void " + szControlValIL + "::set_NullableValue(" + Datatype.Decimal.ToILString("") + ")", mhItem);
                }
                else if (mConvertedType == Datatype.ColumnDecimal)
                {
                    getType.EmitTypeConversion(Datatype.Decimal, mhItem);
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Callvirt, "instance void " + szControlValIL + "::set_NullableValue(" + Datatype.Decimal.ToILString("") + ")", mhItem);
				}
				else if (this.mConvertedType == Datatype.Radio)
				{
					getType.EmitTypeConversion(Datatype.Boolean, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalRadioButton::set_Value(" + Datatype.Boolean.ToILString("") + ")", mhItem);
                }
				else if (this.mConvertedType == Datatype.CheckBox)
				{
					getType.EmitTypeConversion(Datatype.Boolean, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance void " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalCheckBox::set_Value(" + Datatype.Boolean.ToILString("") + ")", mhItem);
				}
            }
			else if(getType == Datatype.ObjectNative)
            {
                // For an object value, reference types need nothing and value types are unboxed. A
                // Decimal target is unboxed as Integer and then converted from Integer to Decimal.
                if (!mConvertedType.IsReferenceType)
                {
                    if (mConvertedType == Datatype.Decimal)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Unbox_Any, Datatype.Integer.ToILString(""), mhItem);
                        Datatype.Integer.EmitTypeConversion(Datatype.Decimal, mhItem);
                    }
                    else
                    {
                        CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Unbox_Any, mConvertedType.ToILString(""), mhItem);
                    }
                }
            }
            else if (getType.IsArray && mConvertedType.IsArray)
            {
                // Array conversion is emitted only for two element pairs: Integer elements into
                // Decimal elements, and StringNative elements into String elements.
                controlType = mConvertedType;
                targetElementType = getType;
                if(targetElementType.ElementType == Datatype.Integer && controlType.ElementType == Datatype.Decimal)
                {
                    getType.EmitTypeConversion(mConvertedType, mhItem);
                }
                else if(targetElementType.ElementType == Datatype.StringNative && controlType.ElementType == Datatype.String)
                {
                    getType.EmitTypeConversion(mConvertedType, mhItem);
					
                }
            }
		}


		/// <summary>
		/// Emits an operator node: first its operands with their conversions, then the operator
		/// itself, chosen from the converted operand types. OpNew skips the operand step, because
		/// EmitOperationNew emits its operand only when the class is not known at compile time. For
		/// a unary operator, operand2Type keeps its Object starting value.
		/// </summary>
		private void EmitOperation()
		{
			Datatype operand1Type = Datatype.Object;
			Datatype operand2Type = Datatype.Object;

			// The ref parameters come back holding the types actually on the stack, which may
			// differ from the operands' ConvertedType after widening or field reading.
			if(mOpType != OperatorType.OpNew)
			{
				EmitOperationOperands(ref operand1Type, ref operand2Type);
			}

			switch(mOpType)
			{
				case OperatorType.OpAdd:
					EmitOperationAdd(operand1Type, operand2Type);
					break;
				case OperatorType.OpBitOr:
					// Bitwise operators rely on EmitOperationOperands having converted both sides
					// to the LongNative minimum first.
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Or, mhItem);
					break;
				case OperatorType.OpBitAnd:
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.And, mhItem);
					break;
				case OperatorType.OpConcat:
					// Concat uses the framework String.Concat, so both stack values must already
					// be strings.
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "string [mscorlib]System.String::Concat(string,string)", mhItem);
					break;
				case OperatorType.OpDivide:
					EmitOperationDivide(operand1Type, operand2Type);
					break;
				case OperatorType.OpEquals:
					EmitOperationEquals(operand1Type, operand2Type);
					break;
				case OperatorType.OpGreaterThan:
					EmitOperationGreaterThan(operand1Type, operand2Type);
					break;
				case OperatorType.OpGTEquals:
					EmitOperationGTEquals(operand1Type, operand2Type);
					break;
				case OperatorType.OpLessThan:
					EmitOperationLessThan(operand1Type, operand2Type);
					break;
				case OperatorType.OpLTEquals:
					EmitOperationLTEquals(operand1Type, operand2Type);
					break;
				case OperatorType.OpMultiply:
					EmitOperationMultiply(operand1Type, operand2Type);
					break;
				case OperatorType.OpNew:
					EmitOperationNew();
					break;
				case OperatorType.OpNot:
					EmitOperationNot(operand1Type, operand2Type);
					break;
				case OperatorType.OpNotEquals:
					EmitOperationNotEquals(operand1Type, operand2Type);
					break;
				case OperatorType.OpSub:
					EmitOperationSubtraction(operand1Type, operand2Type);
					break;
				case OperatorType.OpUnaryMinus:
					// A negated literal was marked Negative during Analyze, so no negation is
					// emitted for it here.
					if(mOperand1.ExpressionType != ExpType.ExpTypeLiteral)
					{
						EmitOperationUnaryMinus(operand1Type);
					}
					break;
			}

		}

		/// <summary>
		/// For a compile-time class (a class reference or the enclosing class), emits newobj on the
		/// parameterless constructor. The class name is mConvertedClass without its first five
		/// characters. Otherwise the operand's string value is emitted, and SalObjCreateFromString
		/// creates the object by name at run time, returning a SalFunctionalClass.
		/// </summary>
		private void EmitOperationNew()
		{
			if(mOperand1.ExpressionType == ExpType.ExpTypeReference)
			{
				if ((mOperand1.Singleton as Reference).ConvertedReferenceType == Reference.ConvertedRefType.Class ||
					(mOperand1.Singleton as Reference).ConvertedReferenceType == Reference.ConvertedRefType.ThisSelf)
				{
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Newobj, "instance void " + this.mConvertedClass.Substring(5) + "::.ctor()", mhItem); 
				}
				else 
				{
					this.mOperand1.Emit(false);					
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalFunctionalClass [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.Flat.Sal::SalObjCreateFromString(string)", mhItem); 
				}
			}
			else 
			{
				this.mOperand1.Emit(false);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalFunctionalClass [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.Flat.Sal::SalObjCreateFromString(string)", mhItem); 
			}
		}

		/// <summary>
		/// Emits both operands and brings them to the types the operator code expects, returning
		/// the possibly changed types through the ref parameters. For each side, field-like
		/// controls are first read through EmitFieldValue. Then one conversion is chosen in
		/// priority order: date widening, numeric widening, FileHandle against a literal,
		/// DataObject against null, Boolean conversion, and finally the bitwise conversion.
		/// Example: Boolean + Boolean has minimum LongNative, so each side is converted and
		/// EmitOperationAdd emits a plain Add.
		/// </summary>
		private void EmitOperationOperands(ref Datatype operand1Type, ref Datatype operand2Type)
		{
			bool operandsAreTyped = true;

			// DelayEmit is set before the operand's own Emit, and EmitBranch is called only after
			// this operand's conversions, so the branch code follows the converted value.
			if (mOperand1.FrameInfo != null)
			{
				mOperand1.FrameInfo.DelayEmit = true;
			}
			mOperand1.Emit(false);
			operand1Type = mOperand1.ConvertedType;
            // For = and <> with an AnyWindow side, field reading is skipped on both sides, so
            // neither operand is replaced by its field value.
            if (this.OpType == OperatorType.OpEquals || this.OpType == OperatorType.OpNotEquals)
            {
                if (this.mOperand1.ConvertedType == Datatype.AnyWindow ||
                    (this.mOperand2 != null && this.mOperand2.ConvertedType == Datatype.AnyWindow))
                {
                    operandsAreTyped = false;
                }
            }
            if (operandsAreTyped)
			{
                if(operand1Type.IsField || operand1Type == Datatype.CheckBox || operand1Type == Datatype.Radio || operand1Type == Datatype.Option ||
                   operand1Type == Datatype.MonthCalendar || operand1Type == Datatype.DateTimePicker || operand1Type == Datatype.GroupBox ||
                   operand1Type == Datatype.Label)
                {
                    // EmitFieldValue updates operand1Type to the type the reference left on the
                    // stack, and the conversions below start from that type.
                    this.mOperand1.EmitFieldValue(ref operand1Type);
                }
            }
            // Date widening comes first. When it applies, none of the numeric rules run for this
            // operand.
            if (operand1Type.IsDate && mMinimumDateType != Datatype.NoneVoid && TypeIsLessThan(operand1Type, mMinimumDateType))
            {
                // Additional check here for a DateNative conversion
                Datatype cnvtType;
                cnvtType = mOperand1.ConvertedType;
                cnvtType.EmitTypeConversion(mMinimumDateType, mhItem);
                operand1Type = mMinimumDateType;
            }
			else 
			{
				// Enumeration values join numbers and Booleans in the widening test. Example: with
				// minimum LongNative, an Integer operand is converted and operand1Type becomes
				// LongNative.
				if((operand1Type.IsNumeric || operand1Type == Datatype.Boolean || operand1Type == Datatype.Enumeration) &&
					mMinimumNumericType != Datatype.NoneVoid && TypeIsLessThan(operand1Type, mMinimumNumericType))
				{
					operand1Type.EmitTypeConversion(mMinimumNumericType, mhItem);
					operand1Type = mMinimumNumericType;
				}
				else if(operand1Type == Datatype.FileHandle && mOperand2 != null && mOperand2.ExpressionType == ExpType.ExpTypeLiteral)
				{
					// A FileHandle compared with a literal is converted to the numeric minimum,
					// while operand1Type stays FileHandle for the operator methods.
					Datatype cnvtType = mOperand1.ConvertedType;
					cnvtType.EmitTypeConversion(mMinimumNumericType, mhItem);
				}
				else if(operand1Type == Datatype.DataObject && (mOperand2 == null || mOperand2.IsNull))
				{
					// A DataObject compared with null, or standing alone in a unary operator, is
					// turned into a Boolean before the comparison.
					Datatype cnvtType = mOperand1.ConvertedType;
					cnvtType.EmitTypeConversion(Datatype.Boolean, mhItem);
				}
				else if(mEmitAsBoolean)
				{
					// For And, Or and number-to-Boolean equality, each side is converted to
					// Boolean so the operator sees two truth values.
					operand1Type.EmitTypeConversion(Datatype.Boolean, mhItem);
					operand1Type = Datatype.Boolean;
				}
				else if(OpTypeCnvtNeeded(OpType, operand1Type))
				{
					// Bitwise operators convert Decimal, DecimalNative and Long operands to the
					// minimum, which the bit rules set to LongNative.
					Datatype cnvtType = mOperand1.ConvertedType;
					cnvtType.EmitTypeConversion(mMinimumNumericType, mhItem);
				}
			}

			// The left operand's branch is placed here, after its conversion and before the right
			// operand's code.
			if (mOperand1.FrameInfo != null)
			{
				mOperand1.FrameInfo.EmitBranch(mOperand1);
			}

			// The right operand follows the same sequence, so the two values sit on the stack in
			// left-then-right order when the operator code follows.
			if(mOperand2 != null)
			{
				if (mOperand2.FrameInfo != null)
				{
					mOperand2.FrameInfo.DelayEmit = true;
				}

				// A null right operand against a FileHandle or DataObject is pushed as the integer
				// 0. This matches the left side, which is turned into a Boolean above or
				// compared as a raw value, so Ceq sees two int32 values.
				if(mOperand2.IsNull)
				{
					if(operand1Type == Datatype.FileHandle || operand1Type == Datatype.DataObject)
					{
						CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I4_0, mhItem);
					}
					else
					{
						mOperand2.Emit(false);
					}
				}
				else
				{
					mOperand2.Emit(false);
				}
				// Taken from ConvertedType even when a null was pushed as 0, so a null right side
				// keeps its recorded type for the steps below.
				operand2Type = mOperand2.ConvertedType;

                if (operandsAreTyped)
				{
                    if (operand2Type.IsField || operand2Type == Datatype.CheckBox || operand2Type == Datatype.Radio || operand2Type == Datatype.Option ||
                        operand2Type == Datatype.MonthCalendar || operand2Type == Datatype.DateTimePicker || operand2Type == Datatype.GroupBox ||
                        operand2Type == Datatype.Label)
                    {
                        this.mOperand2.EmitFieldValue(ref operand2Type);
                    }
				}

				// As on the left, date widening excludes the numeric rules for this operand.
				if (operand2Type.IsDate && mMinimumDateType != Datatype.NoneVoid && TypeIsLessThan(operand2Type, mMinimumDateType))
				{
                    Datatype cnvtType;
                    cnvtType = mOperand2.ConvertedType;
                    cnvtType.EmitTypeConversion(mMinimumDateType, mhItem);
					operand2Type = mMinimumDateType;
				}
				else
				{
					// Numbers and Booleans on the right are widened to the same minimum as the
					// left, so both stack values share one type.
					if((operand2Type.IsNumeric || operand2Type == Datatype.Boolean) &&
						mMinimumNumericType != Datatype.NoneVoid && TypeIsLessThan(operand2Type, mMinimumNumericType))
					{
						operand2Type.EmitTypeConversion(mMinimumNumericType, mhItem);
						operand2Type = mMinimumNumericType;
					}
					else if(operand2Type == Datatype.FileHandle && mOperand1.ExpressionType == ExpType.ExpTypeLiteral)
					{
						// A FileHandle on the right compared with a literal on the left is
						// converted to the numeric minimum.
						Datatype cnvtType = mOperand2.ConvertedType;
						cnvtType.EmitTypeConversion(mMinimumNumericType, mhItem);
					}
					else if (mEmitAsBoolean)
					{
						operand2Type.EmitTypeConversion(Datatype.Boolean, mhItem);
						operand2Type = Datatype.Boolean;
					}
					else if (OpTypeCnvtNeeded(OpType, operand2Type))
					{
						mOperand2.ConvertedType.EmitTypeConversion(mMinimumNumericType, mhItem);
					}
				}

				if (mOperand2.FrameInfo != null)
				{
					mOperand2.FrameInfo.EmitBranch(mOperand1);
				}
			}
		}

		/// <summary>
		/// Picks the addition from the converted operand types: date overloads first, then
		/// SalDecimal, SalLong and System.Decimal, and a plain Add for the remaining native
		/// integers. The signatures built from ToILString name the types actually on the stack.
		/// Example: LongNative + LongNative passes every test and emits Add.
		/// </summary>
		private void EmitOperationAdd(Datatype operand1Type, Datatype operand2Type)
		{
			Datatype otherType;

			// first check for all possible date interactions
			if (this.EitherOperandIsType(Datatype.Date, operand1Type, operand2Type, out otherType))
			{
				// Two dates add through SalDate.op_Addition, which returns a System.Decimal.
				if (otherType == Datatype.Date)
				{
					// not much to do here, both are Dates
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::op_Addition(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate,valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate)", mhItem);
				}
				else if ((otherType == Datatype.Decimal) || (otherType == Datatype.LongNative) || (otherType == Datatype.DecimalNative))
				{
					// A date plus a number returns a SalDate, with the number's converted type
					// written into the signature.
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::op_Addition(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
				}
			}
			else if (this.EitherOperandIsType(Datatype.DateNative, operand1Type, operand2Type, out otherType))
			{
				// A native date plus a native long selects the SalDate overload taking
				// System.Decimal; a Decimal partner selects the overload taking SalDecimal.
				if (otherType == Datatype.LongNative)
				{
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::op_Addition(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate,valuetype [mscorlib]System.Decimal)", mhItem);
				}
				else if (otherType == Datatype.Decimal)
				{
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::op_Addition(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate,valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal)", mhItem);
				}
			}
			// now check for all possible decimal interactions
			else if(operand1Type == Datatype.Decimal || operand2Type == Datatype.Decimal)
			{
				// A decimal on either side uses SalDecimal.op_Addition typed by both operands, for
				// example (Decimal, LongNative) after an Integer was widened.
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Addition(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.Long || operand2Type == Datatype.Long)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "int64 [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong::op_Addition(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.DecimalNative || operand2Type == Datatype.DecimalNative)
			{
				// Two native decimals, or a native decimal with a converted long, add through
				// System.Decimal.op_Addition.
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [mscorlib]System.Decimal [mscorlib]System.Decimal::op_Addition(valuetype [mscorlib]System.Decimal, valuetype [mscorlib]System.Decimal)", mhItem);
			}
			// and, finally, perform a normal int add if all possibilties are exhausted
			else
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Add, mhItem);
			}
		}

		/// <summary>
		/// Division never uses a raw div. Decimal sides call SalDecimal, Long sides call SalLong,
		/// and everything else divides as System.Decimal. The DecimalNative minimum from
		/// AnalyzeOperationDivide is what puts two System.Decimal values on the stack for that last
		/// call.
		/// </summary>
		private void EmitOperationDivide(Datatype operand1Type, Datatype operand2Type)
		{
			if(operand1Type == Datatype.Decimal || operand2Type == Datatype.Decimal)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Division(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.Long || operand2Type == Datatype.Long)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong::op_Division(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [mscorlib]System.Decimal [mscorlib]System.Decimal::op_Division(valuetype [mscorlib]System.Decimal, valuetype [mscorlib]System.Decimal)", mhItem);
			}
		}

		/// <summary>
		/// Chooses the equality test from the converted types in the order Decimal, Long,
		/// DecimalNative, Date, DateNative, a String pair, then a Binary pair. Anything else is
		/// compared with Ceq. Example: Boolean = Boolean matches none of the typed branches and
		/// ends in Ceq.
		/// </summary>
		private void EmitOperationEquals(Datatype operand1Type, Datatype operand2Type)
		{
			if(operand1Type == Datatype.Decimal || operand2Type == Datatype.Decimal)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Equality(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.Long || operand2Type == Datatype.Long)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong::op_Equality(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.DecimalNative || operand2Type == Datatype.DecimalNative)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [mscorlib]System.Decimal::op_Equality(valuetype [mscorlib]System.Decimal, valuetype [mscorlib]System.Decimal)", mhItem);
			}
			else if(operand1Type == Datatype.Date || operand2Type == Datatype.Date)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::op_Equality(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(mOperand1.ConvertedType == Datatype.DateNative || mOperand2.ConvertedType == Datatype.DateNative)
			{
				// This branch reads the operands' ConvertedType for both the test and the DateTime
				// signature.
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [mscorlib]System.DateTime::op_Equality(" + mOperand1.ConvertedType.ToILString("") + ", " + mOperand2.ConvertedType.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.String && operand2Type == Datatype.String)
			{
				// String equality uses String.op_Equality, which compares contents.
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [mscorlib]System.String::op_Equality(string,string)", mhItem);
			}
			else if(operand1Type == Datatype.Binary && operand2Type == Datatype.Binary)
			{
				// Binary values compare through SalBinary.Equals on the two byte arrays.
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalBinary::Equals(uint8[],uint8[])", mhItem);
			}
			else
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
			}
		}

		/// <summary>
		/// The order differs from equality: DecimalNative is checked before Date, and Long only
		/// after the string case. Strings go through String.Compare and Cgt against 0, so a
		/// positive Compare result, meaning the first string orders after the second, gives true.
		/// </summary>
		private void EmitOperationGreaterThan(Datatype operand1Type, Datatype operand2Type)
		{
			if(operand1Type == Datatype.Decimal || operand2Type == Datatype.Decimal)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_GreaterThan(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.DecimalNative || operand2Type == Datatype.DecimalNative)
			{	
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [mscorlib]System.Decimal::op_GreaterThan(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.Date || operand2Type == Datatype.Date)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::op_GreaterThan(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.DateNative || operand2Type == Datatype.DateNative)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [mscorlib]System.DateTime::op_GreaterThan(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.String && operand2Type == Datatype.String)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "int32 [mscorlib]System.String::Compare(string,string)", mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I4_0, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Cgt, mhItem);
			}
			else if(operand1Type == Datatype.Long || operand2Type == Datatype.Long)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong::op_GreaterThan(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else 
			{
				// Remaining native values compare directly with Cgt, which pushes 1 when the first
				// is greater.
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Cgt, mhItem);
			}
		}

		private void EmitOperationGTEquals(Datatype operand1Type, Datatype operand2Type)
		{
			// Runtime overloads first, in the order Decimal, Long, DecimalNative, Date,
			// DateNative, then strings through CompilerUtil.StrGreaterThanOrEqual.
			if(operand1Type == Datatype.Decimal || operand2Type == Datatype.Decimal)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_GreaterThanOrEqual(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.Long || operand2Type == Datatype.Long)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong::op_GreaterThanOrEqual(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.DecimalNative || operand2Type == Datatype.DecimalNative)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [mscorlib]System.Decimal::op_GreaterThanOrEqual(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.Date || operand2Type == Datatype.Date)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::op_GreaterThanOrEqual(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.DateNative || operand2Type == Datatype.DateNative)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [mscorlib]System.DateTime::op_GreaterThanOrEqual(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.String && operand2Type == Datatype.String)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool " + Utils.GetIL(RuntimeAssembly.Common) + "Elmerio.TD.Common.CompilerUtil::StrGreaterThanOrEqual(string, string)", mhItem);
			}
			else 
			{
				// Plain values compute a >= b as not (a < b): for 5 and 3, Clt pushes 0, and
				// comparing 0 with 0 pushes 1.
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Clt, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I4_0, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
			}
		}

		private void EmitOperationLessThan(Datatype operand1Type, Datatype operand2Type)
		{
			// The order matches greater-than: Decimal, DecimalNative, Date, DateNative, strings,
			// then Long.
			if(operand1Type == Datatype.Decimal || operand2Type == Datatype.Decimal)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_LessThan(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.DecimalNative || operand2Type == Datatype.DecimalNative)
			{	
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [mscorlib]System.Decimal::op_LessThan(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.Date || operand2Type == Datatype.Date)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::op_LessThan(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.DateNative || operand2Type == Datatype.DateNative)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [mscorlib]System.DateTime::op_LessThan(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.String && operand2Type == Datatype.String)
			{
				// String.Compare followed by Clt against 0 gives true when the first string orders
				// before the second.
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "int32 [mscorlib]System.String::Compare(string,string)", mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I4_0, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Clt, mhItem);
			}
			else if(operand1Type == Datatype.Long || operand2Type == Datatype.Long)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong::op_LessThan(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else 
			{
				// Native values without a runtime overload use Clt directly.
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Clt, mhItem);
			}
		}

		private void EmitOperationLTEquals(Datatype operand1Type, Datatype operand2Type)
		{
			// Runtime overloads first, then strings through CompilerUtil.StrLessThanOrEqual.
			if(operand1Type == Datatype.Decimal || operand2Type == Datatype.Decimal)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_LessThanOrEqual(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.Long || operand2Type == Datatype.Long)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong::op_LessThanOrEqual(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.DecimalNative || operand2Type == Datatype.DecimalNative)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [mscorlib]System.Decimal::op_LessThanOrEqual(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.Date || operand2Type == Datatype.Date)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::op_LessThanOrEqual(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.DateNative || operand2Type == Datatype.DateNative)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [mscorlib]System.DateTime::op_LessThanOrEqual(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.String && operand2Type == Datatype.String)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool " + Utils.GetIL(RuntimeAssembly.Common) + "Elmerio.TD.Common.CompilerUtil::StrLessThanOrEqual(string, string)", mhItem);
			}
			else 
			{
				// Plain values compute a <= b as not (a > b): for 2 and 7, Cgt pushes 0, and
				// comparing it with 0 gives 1.
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Cgt, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I4_0, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
			}
		}

		/// <summary>
		/// Same selection as addition without the date cases: SalDecimal, SalLong, System.Decimal,
		/// or Mul for native integers.
		/// </summary>
		private void EmitOperationMultiply(Datatype operand1Type, Datatype operand2Type)
		{
			if(operand1Type == Datatype.Decimal || operand2Type == Datatype.Decimal)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Multiply(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.Long || operand2Type == Datatype.Long)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "int64 [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong::op_Multiply(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.DecimalNative || operand2Type == Datatype.DecimalNative)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [mscorlib]System.Decimal [mscorlib]System.Decimal::op_Multiply(valuetype [mscorlib]System.Decimal, valuetype [mscorlib]System.Decimal)", mhItem);
			}
			else
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Mul, mhItem);
			}
		}

		private void EmitOperationNot(Datatype operand1Type, Datatype operand2Type)
		{
			// When the unmasked TargetID equals UNARYTARGET, a Nop target marker is placed before
			// the test.
			if(this.TargetID == MiniFrameInfo.UNARYTARGET)
			{
				CompilationContext.EmitEngine.AddTargetLine(System.Reflection.Emit.OpCodes.Nop, "", mhItem, this.TargetID);
			}

            // handle MessageParam conversion
            if (operand1Type == Datatype.MessageParam)
            {
                // SalMsgUtils.ToDecimal takes the parameter as object and returns a SalDecimal,
                // after which the Decimal branch below applies.
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalMsgUtils::ToDecimal(object)", this.hItem);
                operand1Type = Datatype.Decimal;
            }

			// Tests the single operand for its false value according to its type. Example: a
			// Boolean operand reaches the last branch, so true (1) compared with 0 gives 0, and
			// false gives 1.
			if(operand1Type == Datatype.Decimal)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_False(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal)", mhItem);
			}
			else if(operand1Type == Datatype.DecimalNative)
			{
				// A native decimal is compared with Decimal.Zero through op_Equality, so 0.0 gives
				// true.
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldsfld, "valuetype [mscorlib]System.Decimal [mscorlib]System.Decimal::Zero", mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [mscorlib]System.Decimal::op_Equality(valuetype [mscorlib]System.Decimal, valuetype [mscorlib]System.Decimal)", mhItem);
			}
			else if(operand1Type == Datatype.AnyWindow)
			{
				// A window value is tested against null, so no window gives true.
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldnull, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
			}
			else if(operand1Type == Datatype.LongNative)
			{
				// The zero must be an int64, so that Ceq compares two values of the same width as
				// the LongNative operand.
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I8, "0", mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
			}
			else if (operand1Type == Datatype.String)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldstr, "\"\"", mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
			}
			else if(operand1Type == Datatype.Date)
			{
				// SalDate.IsNull is an instance property. The value is therefore stored in a new
				// local, and its address is loaded to call it; comparing the result with 1 leaves
				// the IsNull value as the answer.
				int iDateLocIndex = 0;

				CompilationContext.EmitEngine.AddLocalVar(Datatype.Date, ref iDateLocIndex);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Stloc, iDateLocIndex.ToString(), mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldloca, iDateLocIndex.ToString(), mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "instance bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::get_IsNull()", mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I4_1, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
			}				
			else
			{			
				// Remaining types are compared with the int32 constant 0.
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I4_0, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
			}
		}

		private void EmitOperationNotEquals(Datatype operand1Type, Datatype operand2Type)
		{
			// Inequality uses a runtime operator where one exists: SalDecimal, System.Decimal,
			// SalLong, SalDate, DateTime, String or SalBinary. Otherwise Ceq is negated by a Ceq
			// against 0. Example: for LongNative 4 <> 4, Ceq gives 1 and then 1 == 0 gives 0; for
			// 4 <> 5 it gives 0 and then 1.
			if(operand1Type == Datatype.Decimal || operand2Type == Datatype.Decimal)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Inequality(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.DecimalNative || operand2Type == Datatype.DecimalNative)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [mscorlib]System.Decimal::op_Inequality(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.Long || operand2Type == Datatype.Long)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong::op_Inequality(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.LongNative && operand2Type == Datatype.LongNative)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);			
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I4_0, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
			}
			else if(operand1Type == Datatype.Boolean || operand1Type == Datatype.Integer)
			{
				if(operand1Type == Datatype.Boolean || operand1Type == Datatype.Integer)
				{
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);			
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I4_0, mhItem);
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
				}
			}
			else if(operand1Type == Datatype.Date || operand2Type == Datatype.Date)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::op_Inequality(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.DateNative || operand2Type == Datatype.DateNative)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [mscorlib]System.DateTime::op_Inequality(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
			}
			else if(operand1Type == Datatype.String && operand2Type == Datatype.String)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [mscorlib]System.String::op_Inequality(string,string)", mhItem);

			}
			else if(operand1Type.IsWindow && operand2Type.IsWindow)
			{			
				// Window handles, data objects and mixed window/data-object pairs compare by
				// identity, negated through the second Ceq.
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I4_0, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
			}
			else if(operand1Type == Datatype.DataObject && operand2Type == Datatype.DataObject)
			{			
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I4_0, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
			}
			else if((operand1Type == Datatype.DataObject && operand2Type == Datatype.AnyWindow) ||
					(operand1Type == Datatype.AnyWindow && operand2Type == Datatype.DataObject))
			{			
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I4_0, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
			}
            else if (operand1Type == Datatype.Binary && operand2Type == Datatype.Binary)
            {
                // Byte arrays compare through SalBinary.NotEquals rather than by reference.
                CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalBinary::NotEquals(uint8[],uint8[])", mhItem);
            }
			else if((operand1Type == Datatype.FileHandle && mOperand2.IsNull) ||
				(operand1Type == Datatype.Column && mOperand2.IsNull))
			{ 
				// A FileHandle or Column against a null reference compares with the 0 pushed by
				// EmitOperationOperands, then the result is negated.
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I4_0, mhItem);
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
			}
			else if(operand1Type == Datatype.Object || operand1Type == Datatype.ComProxy || operand1Type == Datatype.ObjectNative)
			{
				// Object-like values compare by identity on both sides, negated with Ceq against
				// 0.
				if(operand2Type == Datatype.Object || operand2Type == Datatype.ComProxy || operand2Type == Datatype.ObjectNative)
				{
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ldc_I4_0, mhItem);
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Ceq, mhItem);
				}
			}
		}

		/// <summary>
		/// A Date on the left selects SalDate.op_Subtraction: with a date on the right it returns a
		/// System.Decimal difference, and with a number it returns a SalDate. Other types use
		/// SalDecimal, SalLong, System.Decimal or a plain Sub.
		/// </summary>
		private void EmitOperationSubtraction(Datatype operand1Type, Datatype operand2Type)
		{
			if(operand1Type == Datatype.Date)
			{
				if(operand2Type == Datatype.Date || operand2Type == Datatype.DateNative)
				{
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::op_Subtraction(" + operand1Type.ToILString("", true) + "," + operand2Type.ToILString("", true) + ")", mhItem);
				}
				else if(operand2Type == Datatype.Decimal || operand2Type == Datatype.LongNative || operand2Type == Datatype.DecimalNative)
				{
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::op_Subtraction(" + operand1Type.ToILString("", true) + "," + operand2Type.ToILString("", true) + ")", mhItem);
				} 
			}
			else if(operand1Type == Datatype.DateNative)
			{
				if(operand2Type == Datatype.Date)
				{
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::op_Subtraction(" + operand1Type.ToILString("", true) + "," + operand2Type.ToILString("", true) + ")", mhItem);
				}
				else if(operand2Type == Datatype.LongNative)
				{
					// DateNative minus LongNative converts the long to DecimalNative first, to
					// match the (SalDate, System.Decimal) overload named below.
					mOperand2.ConvertedType.EmitTypeConversion(Datatype.DecimalNative, mhItem);
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::op_Subtraction(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate,valuetype [mscorlib]System.Decimal)", mhItem);
				}
			}
			else
			{
				// Without a date on the left, decimal and long runtime operators are tried before
				// plain integer subtraction.
				if(operand1Type == Datatype.Decimal || operand2Type == Datatype.Decimal)
				{
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Subtraction(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
				}
				else if(operand1Type == Datatype.Long || operand2Type == Datatype.Long)
				{
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "int64 [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong::op_Subtraction(" + operand1Type.ToILString("") + ", " + operand2Type.ToILString("") + ")", mhItem);
				}
				else if(operand1Type == Datatype.DecimalNative || mOperand2.ConvertedType == Datatype.DecimalNative)
				{
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [mscorlib]System.Decimal [mscorlib]System.Decimal::op_Subtraction(valuetype [mscorlib]System.Decimal, valuetype [mscorlib]System.Decimal)", mhItem);
				}
				else if(operand1Type == Datatype.Date)
				{
					if(operand2Type == Datatype.Date)
					{
						CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::op_Subtraction(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate,valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate)", mhItem);
					}
					else if(operand2Type == Datatype.Decimal || operand2Type == Datatype.LongNative || operand2Type == Datatype.DecimalNative)
					{
						CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::op_Subtraction(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate,valuetype [mscorlib]System.Decimal)", mhItem);
					}				
				}
				else
				{
					// Native integers subtract with Sub on the two stack values.
					CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Sub, mhItem);
				}
			}


		}

		private void EmitOperationUnaryMinus(Datatype operand1Type)
		{
			// LongNative is negated in place with Neg, and the decimal kinds call their
			// op_UnaryNegation.
			if(operand1Type == Datatype.LongNative)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Neg, mhItem);
			}
			else if(operand1Type == Datatype.Decimal)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_UnaryNegation(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal)", mhItem);
			}
			else if(operand1Type == Datatype.DecimalNative)
			{
				CompilationContext.EmitEngine.AddCodeLine(System.Reflection.Emit.OpCodes.Call, "valuetype [mscorlib]System.Decimal [mscorlib]System.Decimal::op_UnaryNegation(valuetype [mscorlib]System.Decimal)", mhItem);
			}
		}

        public void EmitFieldValue(ref Datatype baseType)
        {
            // Resets baseType to this node's type, then lets a reference emit the read of its
            // control's field value and update baseType to the type now on the stack. For other
            // nodes only the reset happens. Callers continue their conversions from the updated
            // type.
            baseType = mConvertedType;
            if (this.meExpressionType == ExpType.ExpTypeReference)
            {
                (this.mSingleton as Reference).EmitGetFieldValue(ref baseType);
            }
        }

		private bool TypeIsLessThan(Datatype typeInQuestion, Datatype minimumType)
		{
			// Ranks an operand type against a minimum and returns true when a conversion is
			// needed. Decimal ranks everything except Decimal and Date below it. DecimalNative and
			// Long rank only LongNative below. String and LongNative rank fields, Integer,
			// MessageParam, Boolean and Enumeration below. Boolean ranks Decimal, DecimalNative,
			// LongNative and String below. Date ranks only DateNative below. Any other minimum
			// gives false. Example: (Integer, LongNative) is true, (Date, Decimal) is false.
			if(minimumType == Datatype.Decimal)
			{
				if(!((typeInQuestion == Datatype.Decimal) || (typeInQuestion == Datatype.Date)))
				{
					return true;
				}
			}
			else if(minimumType == Datatype.DecimalNative)
			{
				if(typeInQuestion == Datatype.LongNative)
				{
					return true;
				}
			}		
			else if(minimumType == Datatype.Long)
			{
				if(typeInQuestion == Datatype.LongNative)
				{
					return true;
				}
			}	
			else if(minimumType == Datatype.String || minimumType == Datatype.LongNative)
			{
				if(typeInQuestion.IsField ||
					 typeInQuestion == Datatype.Integer ||
					 typeInQuestion == Datatype.MessageParam ||
					 typeInQuestion == Datatype.Boolean ||
					 typeInQuestion == Datatype.Enumeration )
				{
					return true;
				}
			}
			else if(minimumType == Datatype.Boolean)
			{
				if(typeInQuestion == Datatype.Decimal 
					|| typeInQuestion == Datatype.DecimalNative
					|| typeInQuestion == Datatype.LongNative
					|| typeInQuestion == Datatype.String)
				{
					return true;
				}
			}
			else if(minimumType == Datatype.Date)
			{
				if(typeInQuestion == Datatype.DateNative)
				{
					return true;
				}
			}
			return false;
		}

		private bool OpTypeCnvtNeeded(OperatorType OpType, Datatype currentType)
		{
			// Expression requires a conversion type if:
			// this is a bitwise operation, and the expression type is
			// anything other than integer.
			if(OpType == OperatorType.OpBitOr || OpType == OperatorType.OpBitAnd)
			{
				// Example: in Decimal | LongNative, the Decimal side matches here and is converted
				// to the LongNative minimum, while the LongNative side is left as it is.
				if(currentType == Datatype.Decimal || currentType == Datatype.DecimalNative || currentType == Datatype.Long)
				{
					return true;
				}
			}
			return false;
		}

		public string ResolveConstant(Datatype constType, int hItem)
		{
			// Folds the expression to a constant string of the requested type. Literals and
			// references resolve themselves, and operator nodes go through
			// ResolveConstantExpression. The item handle is stored first, so diagnostics raised
			// while folding point at this item.
			mhItem = hItem;
			if(this.meExpressionType == ExpType.ExpTypeLiteral)
			{
				return (this.mSingleton as Literal).ResolveConstant(constType, hItem);
			}
			if(this.meExpressionType == ExpType.ExpTypeReference)
			{
				return (this.mSingleton as Reference).ResolveConstant(constType, hItem);
			}
			else if(this.meExpressionType == ExpType.ExpTypeOp)
			{
				return ResolveConstantExpression(constType, hItem);
			}
			return "";
		}

		/// <summary>
		/// Resolves both operands to strings first. For DecimalNative and LongNative constants, it
		/// parses them as decimals with NumberStyles.Any and en-US rules, so a period is the
		/// decimal separator whatever the compiler's culture. A text that does not parse raises
		/// SyntaxError with SevereError severity and stops the fold. Results are formatted with
		/// en-US too. Example: with LongNative, "6" * "7" returns "42", and "1.5" + "2" returns
		/// "3.5".
		/// </summary>
		internal string ResolveConstantExpression(Datatype constType, int hItem)
		{
			string operand1Value = "";
			string operand2Value = "";
			decimal operand1Number = 0;
			decimal operand2Number = 0;
			
			// Operands are folded recursively, so nested constant expressions such as (2 + 3) * 4
			// resolve from the leaves up: "5", then "20".
			operand1Value = this.mOperand1.ResolveConstant(constType, hItem);
			if(this.mOperand2 != null)
			{
				operand2Value = this.mOperand2.ResolveConstant(constType, hItem);
			}
			
			if(constType == Datatype.DecimalNative || constType == Datatype.LongNative)
			{
				if(!decimal.TryParse(operand1Value, NumberStyles.Any, new CultureInfo("en-US"), out operand1Number))
				{
					CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.SyntaxError, ErrorSeverity.SevereError, this.mhItem, operand1Value);
					return("");
				}
				if(this.mOperand2 != null)
				{
					if(!decimal.TryParse(operand2Value, NumberStyles.Any, new CultureInfo("en-US"), out operand2Number))
					{
						CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.SyntaxError, ErrorSeverity.SevereError, this.mhItem, operand2Value);
						return("");
					}
				}
			}

			// The operator decides how the parsed numbers or the raw texts are combined.
			switch (this.mOpType)
			{
				case OperatorType.OpSub:
					return(operand1Number - operand2Number).ToString(new CultureInfo("en-US"));
				case OperatorType.OpAdd:
					return(operand1Number + operand2Number).ToString(new CultureInfo("en-US"));
				case OperatorType.OpMultiply:
					return(operand1Number * operand2Number).ToString(new CultureInfo("en-US"));
				case OperatorType.OpDivide:
					return(operand1Number / operand2Number).ToString(new CultureInfo("en-US"));
				case OperatorType.OpUnaryMinus:
					// Unary minus uses only the first operand: "5" folds to "-5".
					return((-1 * operand1Number).ToString(new CultureInfo("en-US")));
				case OperatorType.OpBitOr:
					// The (long) casts drop any fraction, so "5.9" | "2" folds to 5 | 2, which is
					// "7". This result is formatted without an explicit culture.
					return (((long)operand1Number | (long)operand2Number)).ToString();
				case OperatorType.OpConcat:
					// Concatenation folds only for String constants, joining the two resolved
					// texts as they are.
					if(constType != Datatype.String)
					{
						CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileInvalidConcat, ErrorSeverity.SevereError, mhItem, "");
						return("");
					}
					return(operand1Value + operand2Value);
				case OperatorType.OpEquals:
					// Numeric constants compare as numbers and fold to "1" or "0", so "2.0" = "2"
					// gives "1". Other types compare the resolved texts exactly and fold to "TRUE"
					// or "FALSE".
					if(constType == Datatype.DecimalNative || constType == Datatype.LongNative)
					{
						if(operand1Number == operand2Number)
						{
							return "1";
						}
						else
						{
							return "0";
						}
					}
					else
					{
						if(operand1Value == operand2Value)
						{
							return "TRUE";
						}
						else
						{
							return "FALSE";
						}
					}
				default:
					return("");

			}
		}

		/// <summary>
		/// Either operands is type.
		/// </summary>
		/// <param name="targetType">Type of the target.</param>
		/// <param name="type1">The type1.</param>
		/// <param name="type2">The type2.</param>
		/// <param name="otherType">Type of the other.</param>
		/// <returns></returns>
		private bool EitherOperandIsType(Datatype targetType, Datatype type1, Datatype type2, out Datatype otherType)
		{
			// Reports whether either type, after normalisation, equals targetType, and returns the
			// other side's normalised type through otherType. TextBox and Column decimals become
			// Decimal, CheckBox and Radio become Boolean, and TextBox and Column date-times become
			// Date; the reassignments change only the local parameters. The left side is tested
			// first, so (CheckBox, Boolean) with target Boolean gives true and otherType Boolean.
			// When neither side matches, otherType is NoneVoid.
			if (type1 == Datatype.TextBoxDecimal || type1 == Datatype.ColumnDecimal)
			{
				type1 = Datatype.Decimal;
			}
			if (type2 == Datatype.TextBoxDecimal || type2 == Datatype.ColumnDecimal)
			{
				type2 = Datatype.Decimal;
			}
			if (type1 == Datatype.CheckBox)
			{
				type1 = Datatype.Boolean;
			}
			if (type2 == Datatype.CheckBox)
			{
				type2 = Datatype.Boolean;
			}
			if (type1 == Datatype.Radio)
			{
				type1 = Datatype.Boolean;
			}
			if (type2 == Datatype.Radio)
			{
				type2 = Datatype.Boolean;
			}
			if (type1 == Datatype.TextBoxDateTime || type1 == Datatype.ColumnDateTime)
			{
				type1 = Datatype.Date;
			}
			if (type2 == Datatype.TextBoxDateTime || type2 == Datatype.ColumnDateTime)
			{
				type2 = Datatype.Date;
			}

			if (type1 == targetType)
			{
				otherType = type2;
				return true;
			}
			else if (type2 == targetType)
			{
				otherType = type1;
				return true;
			}
			otherType = Datatype.NoneVoid;
			return false;
		}

        #region Internal properties and methods
        /// <summary>
        /// Gets a value indicating whether [zero comparison needed].
        /// </summary>
        /// <value>
        /// 	<c>true</c> if [zero comparison needed]; otherwise, <c>false</c>.
        /// </value>
        internal bool ZeroComparisonNeeded
        {
            get
            {
                // For >= and <=, the result is false only when both operands are Integer or
                // LongNative. For = and <>, it is true unless either operand is a null reference.
                // Every other operator gives true. It reads mOperand2 for these operators, so it
                // expects a binary node.
                if (this.mOpType == OperatorType.OpGTEquals || this.mOpType == OperatorType.OpLTEquals)
                {
                    if ((this.mOperand1.ConvertedType == Datatype.Integer ||
                         this.mOperand1.ConvertedType == Datatype.LongNative) &&
                         (this.mOperand2.ConvertedType == Datatype.Integer ||
                         this.mOperand2.ConvertedType == Datatype.LongNative))
                    {
                        return false;
                    }
                }
                else if (this.mOpType == OperatorType.OpEquals || this.mOpType == OperatorType.OpNotEquals)
                {
                    return (!this.mOperand1.IsNull && !this.mOperand2.IsNull);
                }
                return true;
            } 
        }
        #endregion Internal properties and methods


        /// <summary>
        /// Returns a <see cref="T:System.String"></see> that represents the current <see cref="T:System.Object"></see>.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.String"></see> that represents the current <see cref="T:System.Object"></see>.
        /// </returns>
        public override string ToString()
		{
			// Leaves print their payload. Operator nodes print the left operand, the OperatorType
			// value's text and the right operand, separated by spaces. A unary node prints only
			// its operand, without the operator. Example: a + b prints as a, then OpAdd's text,
			// then b.
			if(this.mSingleton != null)
			{
				return(this.mSingleton.ToString());
			}
			else if(this.mOperand1 != null)
			{
				string outputString = this.mOperand1.ToString();
				if(this.mOperand2 != null)
				{
					outputString = outputString + " " + this.mOpType + " " + this.mOperand2.ToString();
				}
				return(outputString);
			}            
			else
			{
				// A node with neither payload nor operand falls back to object's own ToString.
				return(base.ToString ());
			}
		}
	}
}
