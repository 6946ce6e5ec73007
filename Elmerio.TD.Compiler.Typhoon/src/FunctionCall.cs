/*
 * Type-checks one function-call term and turns it into IL text through
 * CompilationContext.EmitEngine. Analyze resolves FunctionRef, fills mArgInfo with the formal
 * parameters and checks each actual argument against them. It marks by-ref arguments that need a
 * temporary buffer and records how the window context is to be passed. AnalyzeUsage marks symbols
 * the call uses, such as bind variables named inside SQL literals. Emit then pushes the arguments,
 * builds the matching signature text with BuildArgList, issues call, callvirt or newobj, and
 * copies by-ref buffers back; SalCreateWindow, SalModalDialog and the class-message functions take
 * their own paths. Analyze must run before AnalyzeUsage and Emit, because mArgInfo and the context
 * flags only exist after it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Reflection.Emit;

namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// Detail class for an Expression term which is a function call
    /// </summary>
    public class FunctionCall
    {
        /// <summary>
        /// The callee reference. Analyze reads its resolved symbol, type, scope loads and
        /// ConvertedValue, and Emit builds the call instruction text from ConvertedValue and
        /// ConvertedReferenceType.
        /// </summary>
        private Reference mFunctionRef;
        /// <summary>
        /// Actual argument expressions. Index i here lines up with mArgInfo[i], so every
        /// per-argument loop reads both lists with the same index.
        /// </summary>
        private ExpressionList mcArgs;
        /// <summary>
        /// Copied from FunctionRef only when FunctionRef.Analyze succeeds; otherwise it keeps its
        /// default, and the AnyMenu and Resource checks at the end of Analyze see that default.
        /// </summary>
        private Datatype mConvertedType;
        private string mConvertedClass;
        /// <summary>
        /// Formal parameter descriptors, created fresh in each Analyze call and filled by
        /// FunctionRef.Analyze or by the form's LoadArgInfo. Entries are later replaced one at a
        /// time to carry cast and buffer flags. The list can hold one more entry than mcArgs when
        /// the callee takes a trailing Context parameter.
        /// </summary>
        private ArgInfoList mArgInfo;
        private int mhItem;
        /// <summary>
        /// Field specifications ("Type Name") that EmitSalSendClassMessageNamed loads one after
        /// another, starting from argument 0, to reach the object that receives a class message.
        /// The Analyze*Common methods rebuild this list.
        /// </summary>
        private IList<string> mClassMsgSource;

        /// <summary>
        /// Method name used for the class-message call. It is either bare, qualified with "$", or
        /// fully prefixed with "::" when no object chain is loaded first.
        /// </summary>
        private string mClassMsgEventName;
        /// <summary>
        /// Set when the host is neither inside a window, a GUI class nor a child grid, and is not a
        /// message or menu symbol. EmitWinContextArgLoad then forwards the incoming SAL$WinCtx
        /// argument, or a class item context.
        /// </summary>
        private bool mPassCtxArg;
        /// <summary>
        /// True for a top-level message-return host. EmitWinContextArgLoad then pushes null as the
        /// window context.
        /// </summary>
        private bool mIsStaticMsg;
        /// <summary>
        /// Symbol of the function that contains this call. Set by Analyze and used by every emit
        /// helper that needs to know where the call sits.
        /// </summary>
        private ISymbol mHostFunc;
        /// <summary>
        /// Set when the callee is reached through a single switch to an enum scope. Emit then uses
        /// Call instead of Callvirt.
        /// </summary>
        private bool mUseLocalCall;
        private bool mUseSqlExceptionArg;
        /// <summary>
        /// True when the host is a menu symbol inside a named menu. Both context loaders then take
        /// the menu's ParentForm instead of the normal window.
        /// </summary>
        private bool mIsNamedMenuHost;
        /// <summary>
        /// Set when the callee's parent class is a value type. It makes Emit pass true to EmitLoad
        /// and use Call, because Callvirt is not chosen for these calls.
        /// </summary>
        private bool mCallAgainstValueType;
        private bool mIsConstructorCall;
        /// <summary>
        /// Statement that receives the catch event when the call is wrapped in a try block. Used
        /// only when UseSqlExceptionArg is also set.
        /// </summary>
        private Statement mRootStatement;
        private short mTryCatchID;

        /// <summary>
        /// Characters that split SQL text into terms. The colon is not among them, so a bind such
        /// as ":x" stays one term. The period is not among them either, so ":s.f" also stays whole
        /// and is then skipped by the dot test.
        /// </summary>
        static char[] SqlDelimiters = new char[] { ' ', ',', '(', ')', '=' };

        /// <summary>
        /// Property RootStatement
        /// </summary>
        public Statement RootStatement
        {
            get { return mRootStatement; }
            set { mRootStatement = value; }
        }

        /// <summary>
        /// Property TryCatchID
        /// </summary>
        public short TryCatchID
        {
            get { return mTryCatchID; }
            set { mTryCatchID = value; }
        }

        /// <summary>
        /// Property Args
        /// </summary>
        public ExpressionList Args
        {
            get { return mcArgs; }
            set { mcArgs = value; }
        }

        internal string ConvertedClass
        {
            get { return mConvertedClass; }
        }

        internal Datatype ConvertedType
        {
            get { return mConvertedType; }
        }
        /// <summary>
        /// Property FunctionRef - must be set before analysis
        /// </summary>
        public Reference FunctionRef
        {
            get { return mFunctionRef; }
            set { mFunctionRef = value; }
        }

        /// <summary>
        /// Gets the host function symbol.  Available after called to Analize has completed
        /// </summary>
        public ISymbol HostFunction
        {
            get { return mHostFunc; }
        }

        /// <summary>
        /// True only when the host is an IFunctionSymbol whose SeparateVars is set. Analyze can
        /// turn that flag on, and Emit and EmitArgGetBuffers use it to choose frame-based stores
        /// and loads.
        /// </summary>
        public bool HostFunctionSepVars
        {
            get
            {
                if ((mHostFunc is IFunctionSymbol) && (mHostFunc as IFunctionSymbol).SeparateVars) {
                    return true;
                }
                return false;
            }
        }

        internal bool IsConstructorCall
        {
            get { return mIsConstructorCall; }
        }

        /// <summary>
        /// Reads mArgInfo, which Analyze creates, so this property is usable only after Analyze.
        /// </summary>
        public bool RequiresWinCtxArg
        {
            get { return mArgInfo.NeedsWincontextArg; }
        }

        public bool PassLocalCtxArg
        {
            get { return mPassCtxArg; }
        }

        public bool IsStaticMsg
        {
            get { return mIsStaticMsg; }
        }

        public bool UseSqlExceptionArg
        {
            get { return mUseSqlExceptionArg; }
            set { mUseSqlExceptionArg = value; }
        }

        /// <summary>
        /// Last step in analysis: Performs core analysis on descendent structures, gathers information on the needed structure of this item.
        /// Also, resolves symbols of variables and functions, and resolves class types via scope switches.  Must be called before Emit.
        /// </summary>
        public void Analyze(ISymbol hostFcn, int hItem)
        {
            // The host symbol and item handle are kept for all later analysis and emit steps.
            // Every error and code line this class adds is tagged with mhItem.
            mhItem = hItem;
            mHostFunc = hostFcn;

            // A new list on each call, so a repeated Analyze starts from empty formals instead of
            // adding to old ones.
            mArgInfo = new ArgInfoList();
            // FunctionRef.Analyze resolves the callee and fills mArgInfo. When it fails, the whole
            // block below is skipped: arguments are not checked and the converted type stays at
            // its default. The HARDCODE and context-flag steps after the block still run.
            if (mFunctionRef.Analyze(hostFcn, mArgInfo, hItem)) {
                mConvertedType = mFunctionRef.ConvertedType;
                mConvertedClass = mFunctionRef.ClassName;
                mIsConstructorCall = (mFunctionRef.ConvertedReferenceType == Reference.ConvertedRefType.Constructor);

                // Form-taking functions get their formal list from the form named by the first
                // argument, and this has to happen before AnalyzeArguments compares counts.
                if (mFunctionRef.FcnNeedsFormArgs) {
                    AddFormArguments();
                }
                // Calls emitted as a no-op skip argument analysis entirely, so no count or type
                // errors are raised for them and EmitAsNoOp never emits their arguments.
                if (!mFunctionRef.EmitAsNoOp) {
                    AnalyzeArguments(hostFcn);
                }

                // A local Call is chosen only for a call reached through exactly one scope load
                // that switches to an enum and whose symbol is not an ExternalFunction.
                // Double-dotted references are excluded as well.
                if (!mFunctionRef.IsDoubleDotted &&             //=> account for exp string.isEqual .. false positive
                    (mFunctionRef.ScopeLoads.Count == 1) &&
                    (mFunctionRef.ScopeLoads.First.Value.SwitchType == ScopeSwitchType.ToEnum) &&
                    !(mFunctionRef.Symbol is ExternalFunction)) {
                    mUseLocalCall = true;
                }

                // External functions marked deprecated are reported with the call's base text, but
                // the call is still analyzed and emitted as usual.
                if (mFunctionRef.Symbol is ExternalFunction && (mFunctionRef.Symbol as ExternalFunction).Deprecated) {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileDeprecatedFunction,
                        ErrorSeverity.Default, mhItem, mFunctionRef.BaseText);
                }

                // cannot call web service operations like functions
                if (mFunctionRef.Symbol is IFunctionSymbol && (mFunctionRef.Symbol as IFunctionSymbol).IsWSOperation) {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNoCallingOperations,
                        ErrorSeverity.Default, mhItem, "");
                }

                //  If the callee needs to separate its frame based on number of variables, the caller's frame must be at least as big
                if ((mFunctionRef.Symbol as IFunctionSymbol).BindProcess && (hostFcn is IFunctionSymbol) && hostFcn.DataType != Datatype.MessageReturn) {
                    (hostFcn as IFunctionSymbol).SeparateVars = true;
                }

                // A callee owned by a value-type class cannot be dispatched virtually. The flag
                // set here makes Emit load the target with its first argument set to true and
                // issue Call.
                IClass mActiveClass = mFunctionRef.Symbol.ParentSymbol as IClass;
                if (mActiveClass != null && mActiveClass.IsValueType) {
                    mCallAgainstValueType = true;
                }
            }

            // Hard-coded functions are analyzed by name after the generic steps. This check runs
            // even when FunctionRef.Analyze failed.
            if (mFunctionRef.ConvertedValue == "HARDCODE") {
                AnalyzeHardCoded(hostFcn);
            }

            // Menu and resource return types are reported here, after the hard-coded analysis. An
            // AnyMenu result is not also reported as a resource.
            if (mConvertedType == Datatype.AnyMenu) {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileTempNoMenuRefs,
                    ErrorSeverity.Default, hItem, "");
            }
            else if (mConvertedType == Datatype.Resource) {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileTempNoResources,
                    ErrorSeverity.Default, mhItem, "");
            }

            // Decides whether the context comes from SAL$WinCtx. For example, a function whose
            // parent is a plain class symbol, or that has no parent, sets mPassCtxArg unless it is
            // a message-return or menu symbol. A function inside a window or GUI class leaves it
            // false.
            if (hostFcn.ParentSymbol == null
                || ((hostFcn.ParentSymbol.SymbolType != SymbolType.WindowSymbol)
                    && (hostFcn.ParentSymbol.SymbolType != SymbolType.GUIClassSymbol)
                    && (hostFcn.ParentSymbol.DataType != Datatype.ChildGrid))) {
                if (hostFcn.DataType != Datatype.MessageReturn && hostFcn.SymbolType != SymbolType.MenuSymbol) {
                    mPassCtxArg = true;
                }
            }

            // A top-level message-return host returns early, so mIsNamedMenuHost is never set for
            // it.
            if (hostFcn.ParentSymbol == null && hostFcn.DataType == Datatype.MessageReturn) {
                mIsStaticMsg = true;
                return;
            }

            if (IsHostNamedMenu) {
                mIsNamedMenuHost = true;
            }
        }

        /// <summary>
        /// True when any menu in the host's parent chain is a named menu.
        /// </summary>
        private bool IsHostNamedMenu
        {
            get { return NamedMenuContainer != null; }
        }

        private IMenuSymbol NamedMenuContainer
        {
            get {
                // Walks up the parent chain as long as each parent is an IMenuSymbol and returns
                // the first one that is named. It stops at the first parent that is not a menu,
                // and returns null at once when the host itself is not a menu.
                IMenuSymbol mom = mHostFunc as IMenuSymbol;
                while (mom != null) {
                    if (mom.IsNamedMenu) {
                        return mom;
                    }
                    mom = mom.ParentSymbol as IMenuSymbol;
                }
                return null;
            }
        }

        /// <summary>
        /// Pulls the formal parameters from a global form whose name is the first argument's base
        /// text. If the first argument is not a Reference, or no global item has that name,
        /// mArgInfo keeps what FunctionRef.Analyze put there and the count check in
        /// AnalyzeArguments decides.
        /// </summary>
        private void AddFormArguments()
        {
            string sFirstArg = "";
            ISymbol form = null;

            // With no arguments there is no form name to look up, so only a wrong-count error is
            // raised.
            if (mcArgs.Count < 1) {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileWrongNumberOfArguments,
                    ErrorSeverity.Error, mhItem, "");
                return;
            }

            // Only a Reference first argument can name a form; literals and other expressions
            // leave the formal list untouched.
            if (mcArgs[0].Singleton is Reference) {
                sFirstArg = (mcArgs[0].Singleton as Reference).BaseText;
                if (sFirstArg != null) {
                    if (!CompilationContext.SymbolTable.FindGlobalItem(sFirstArg, out form)) {
                        return;
                    }
                    form.LoadArgInfo(mArgInfo);              
                }

            }
        }

        /// <summary>
        /// Analyze the functions arguments
        /// </summary>
        private void AnalyzeArguments(ISymbol hostFcn)
        {
            // Checks that the argument count matches, analyzes each actual argument, and compares
            // its type with the formal type. Mismatches become warnings or errors, and Object
            // arguments go on to AnalyzeParamObjects for a class check.
            int i;

            //  with window contexts, fcn args numbers can exceed 31 with non varargs functions
            int argInfoCount = mArgInfo.Count;
            // A trailing Context formal is pushed by EmitContextLoad and not supplied by the
            // caller, so it is not counted. For example, three formals ending in Context require
            // two actual arguments. Without a Context formal, more than 30 formals make the host
            // use a big stack.
            if (argInfoCount > 0) {
                if (mArgInfo[argInfoCount - 1].ArgType == Datatype.Context) {
                    argInfoCount--;
                }
                else if (argInfoCount > 30) {
                    if (hostFcn is IFunctionSymbol) {
                        (hostFcn as IFunctionSymbol).UseBigStack = true;
                    }
                }
            }

            // On a count mismatch no per-argument check runs, so each later step can index
            // mArgInfo[i] for every i below mcArgs.Count.
            if (mcArgs.Count != argInfoCount) {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileWrongNumberOfArguments,
                    ErrorSeverity.Default, mhItem, "");
                return;
            }

            for (i = 0; i < mcArgs.Count; i++) {
                // Only arguments whose own analysis succeeded are type-checked, so one bad
                // argument does not produce a cascade of follow-on errors.
                if (mcArgs[i].Analyze(hostFcn, mhItem)) {

                    //if op type is a comparison, set the OR nodes to goto the target for calling functions
                    if (mcArgs[i].ExpressionType == Expression.ExpType.ExpTypeOp) {
                        // For an operator argument, the analyzer marks jump nodes with
                        // PARAM_Target. EmitArgLoadByVal later emits a labelled Nop after any
                        // argument whose TargetID equals MiniFrameInfo.PARAMTARGET.
                        ExpressionAnalizer loEA = new ExpressionAnalizer();
                        loEA.JumpFirstChild = 0;
                        loEA.JumpItem = 0;
                        loEA.hItem = mhItem;
                        loEA.TargetType = MiniFrameInfo.JumpTargetType.PARAM_Target;
                        loEA.AnalyzeTree(mcArgs[i]);
                    }

                    // A menu-typed formal is reported for each such argument, on top of any menu
                    // result reported for the call.
                    if (mArgInfo[i].ArgType == Datatype.AnyMenu) {
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileTempNoMenuRefs,
                            ErrorSeverity.Default, mhItem, "");
                    }

                    // By-ref arguments are checked and may be marked for buffering before the type
                    // checks below run.
                    if (mArgInfo[i].IsByRef) {
                        AnalyzeByRefArgument(i);
                    }

                    // Any argument containing a constructor call is rejected as an error, whatever
                    // its type.
                    if (mcArgs[i].ContainsConstructorCall) {
                        //ReadOnly argument may not be used to call Constructor members.
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalConstructorUsage,
                            ErrorSeverity.Error, mhItem, "");
                    }

                    //  Check for proper types:
                    Datatype destType = mArgInfo[i].ArgType;
                    // Handle-like formals (FileHandle, DataObject, AnyWindow, Connection) get a
                    // transfer warning "formal->actual" when the actual is also one of these four,
                    // and an incompatible-type warning otherwise. Template formals accept string
                    // actuals without a message for the three window-creation functions.
                    // ClassDefinition and other formals are handled below.
                    if (!destType.CanBeAssigned(mcArgs[i].ConvertedType)) {
                        if ((mArgInfo[i].ArgType == Datatype.FileHandle) || (mArgInfo[i].ArgType == Datatype.DataObject)
                            || (mArgInfo[i].ArgType == Datatype.AnyWindow) || (mArgInfo[i].ArgType == Datatype.Connection)) {
                                
                            if ((mcArgs[i].ConvertedType == Datatype.FileHandle) || (mcArgs[i].ConvertedType == Datatype.DataObject)
                                || (mcArgs[i].ConvertedType == Datatype.AnyWindow) || (mcArgs[i].ConvertedType == Datatype.Connection)) {

                                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIncompatibleArgTypeTransfer,
                                ErrorSeverity.Warning, mhItem, mArgInfo[i].ArgType.ToSALString() + "->" + mcArgs[i].ConvertedType.ToSALString());
                            }
                            else {
                                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIncompatibleArgType,
                                    (mArgInfo[i].ArgType.IsWindow) ? ErrorSeverity.Warning : ErrorSeverity.Warning, mhItem, FunctionRef.BaseText, (i + 1).ToString(), mcArgs[i].ConvertedType.ToString(), mArgInfo[i].ArgType.ToString());
                            }
                        }
                  
                        else if (!(mArgInfo[i].ArgType == Datatype.Template && mcArgs[i].ConvertedType == Datatype.String
                            && (FunctionRef.BaseText == "SalCreateWindow" || FunctionRef.BaseText == "SalCreateWindowEx" || FunctionRef.BaseText == "SalModalDialog"))
                            ) {

                            // Class-definition formals accept a reference that resolves to a class
                            // or GUI class symbol. That reference is then rewritten to
                            // ConvertedRefType.Class. Argument 0 of SalSendClassMessageNamed is
                            // left to AnalyzeSalSendClassMessageNamed.
                            if (mArgInfo[i].ArgType == Datatype.ClassDefinition) {
                                if (!((i == 0) && (FunctionRef.BaseText == "SalSendClassMessageNamed"))) {
                                    // ok, either first arg of function, then reference can be class or type can be class or direct descendant
                                    if (mcArgs[i].ExpressionType == Expression.ExpType.ExpTypeReference &&
                                        ((mcArgs[i].Singleton as Reference).Symbol.SymbolType == SymbolType.ClassSymbol ||
                                         (mcArgs[i].Singleton as Reference).Symbol.SymbolType == SymbolType.GUIClassSymbol)) {
                                        (mcArgs[i].Singleton as Reference).ConvertedReferenceType = Reference.ConvertedRefType.Class;

                                    }
                                    else {
                                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIncompatibleArgType,
                                        (mArgInfo[i].ArgType.IsWindow) ? ErrorSeverity.Warning : ErrorSeverity.Warning,
                                        mhItem, FunctionRef.BaseText, (i + 1).ToString(), mcArgs[i].ConvertedType.ToString(), mArgInfo[i].ArgType.ToString());
                                    }
                                }
                            }

                            else {

                                // An ObjectNative formal accepts any type that cannot be assigned,
                                // without a message.
                                if (mArgInfo[i].ArgType != Datatype.ObjectNative)
                                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIncompatibleArgType,
                                        (mArgInfo[i].ArgType.IsWindow) ? ErrorSeverity.Warning : ErrorSeverity.Warning, mhItem, FunctionRef.BaseText, (i + 1).ToString(), mcArgs[i].ConvertedType.ToString(), mArgInfo[i].ArgType.ToString());
                            }
                        }
                    }
                    else if (((mArgInfo[i].ArgType == Datatype.Object) && (mcArgs[i].ConvertedType == Datatype.Object))
                        || ((mArgInfo[i].ArgType.ElementType == Datatype.Object) && (mcArgs[i].ConvertedType.ElementType == Datatype.Object))) {

                        // Both formal and actual are Object, or both are Object arrays, so the
                        // type check passed. The class check and the cast plan are made in
                        // AnalyzeParamObjects.
                        AnalyzeParamObjects(hostFcn, i);
                    }
                    else {
                        // Even an assignable argument is flagged when it is a classed
                        // ObjectNative, that is with a non-empty ConvertedClass, and the formal is
                        // not ObjectNative.
                        if (mArgInfo[i].ArgType != Datatype.ObjectNative &&
                            mcArgs[i].ConvertedType == Datatype.ObjectNative && mcArgs[i].ConvertedClass != "") {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIncompatibleArgType,
                                        (mArgInfo[i].ArgType.IsWindow) ? ErrorSeverity.Warning : ErrorSeverity.Warning, mhItem, FunctionRef.BaseText, (i + 1).ToString(), mcArgs[i].ConvertedType.ToString(), mArgInfo[i].ArgType.ToString());
                        }
                    }
                }
            }
        }

        private void AnalyzeParamObjects(ISymbol hostFcn, int paramIdx)
        {
            // Finds the actual argument's class symbol (callType), asks
            // Statement.AllowUDVAssignment whether it can be passed to the formal class, and
            // stores the result in mArgInfo as either a cast flag or a list of nested fields to
            // load.
            ISymbol formalType = null, callType = null, targetClassSymbol = null;
            List<ISymbol> castList;

            //If we call to external libs, we don't need to check the variables and classes
            if (FunctionRef.Symbol.ParentSymbol is ExternalClass){
                // The class check is skipped when the callee belongs to an ExternalClass.
                return;
            }
            // The formal's class comes from the formal parameter's ClassVar.
            formalType = mArgInfo[paramIdx].ClassVar.ClassSymbol;
            if (mcArgs[paramIdx].ExpressionType == Expression.ExpType.ExpTypeReference) {

                // For a reference, a class symbol is used directly; a variable contributes its
                // declared ClassSymbol. An unresolved symbol leaves callType null.
                Reference actualArgRef = mcArgs[paramIdx].Singleton as Reference;
                if (actualArgRef.Symbol == null) {
                    callType = null;
                }
                else if (actualArgRef.Symbol.SymbolType == SymbolType.ClassSymbol) {
                    callType = actualArgRef.Symbol;
                }
                else {
                    callType = actualArgRef.Symbol.ClassSymbol;
                }
            }

            else if(mcArgs[paramIdx].ExpressionType == Expression.ExpType.ExpTypeFunctionCall) 
            {
                // For a nested call, the class is the callee symbol's ClassSymbol.
                FunctionCall actualArgRef = mcArgs[paramIdx].Singleton as FunctionCall;
                callType = actualArgRef.FunctionRef.Symbol.ClassSymbol;

            }

            else if (mcArgs[paramIdx].ExpressionType == Expression.ExpType.ExpTypeOp) {

                // only hope is operator cast to object (typeinfo)
                if (mcArgs[paramIdx].OpType == OperatorType.OpNew) {
                    // A new-operator argument with a string operand is late bound, so callType
                    // stays null. An Object operand supplies its reference symbol. Any other
                    // operand type is a bad cast, as is any operator other than new.
                    if (mcArgs[paramIdx].Operand1.ConvertedType == Datatype.String) {
                        // late bound form (@) or ambiguous member name
                        callType = null;
                    }
                    else if(mcArgs[paramIdx].Operand1.ConvertedType == Datatype.Object){
                        callType = (mcArgs[paramIdx].Operand1.Singleton as Reference).Symbol;
                    }
                    else{
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileBadCast,
                            ErrorSeverity.Error, mhItem, new string [] {mcArgs[paramIdx].ConvertedClass, formalType.SymbolName});
                    }
                    
                }
                else {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileBadCast,
                        ErrorSeverity.Error, mhItem, new string[] { mcArgs[paramIdx].ConvertedClass, formalType.SymbolName });
                }
            }

            // AllowUDVAssignment returns either a target class, which leads to Castclass in
            // EmitArgLoadByVal, or a cast list, which leads to a chain of Ldfld. A failure reports
            // the class, or "Array of" plus the class name ("Null" when unknown), together with
            // the parameter number counted from 1.
            if (!Statement.AllowUDVAssignment(formalType, callType, mArgInfo[paramIdx].ArgType.IsArray, out targetClassSymbol, out castList)) {
                if (!mArgInfo[paramIdx].ArgType.IsArray) {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileBadCast,
                        ErrorSeverity.Error, mhItem, new string[]{mcArgs[paramIdx].ConvertedClass,
                        " parameter number: "+(paramIdx+1).ToString()});
                }
                else {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileBadCast,
                        ErrorSeverity.Error, mhItem, new string[]{"Array of "+ (callType == null ? "Null" : callType.SymbolName),
                            " parameter number: "+(paramIdx+1).ToString() });

                }
            }
            else if(targetClassSymbol != null){
                // The entry is replaced with a new FcnArgInfo built from the old one, carrying
                // IsCast.
                FcnArgInfo newArgInfo = new FcnArgInfo(mArgInfo[paramIdx]);
                newArgInfo.IsCast = true;
                mArgInfo[paramIdx] = newArgInfo;
            }
            else if (castList != null){
                // The cast list walks nested class fields at emit time.
                FcnArgInfo newArgInfo = new FcnArgInfo(mArgInfo[paramIdx]);
                newArgInfo.CastList = castList;
                mArgInfo[paramIdx] = newArgInfo;
            
            }
        }

        private void  AnalyzeByRefArgument(int idx)
        {
            // Reports by-ref arguments that cannot be passed directly, and marks those that need a
            // temporary buffer: the buffer is filled before the call and, unless it is one-way,
            // copied back afterwards by EmitArgGetBuffers.
            bool isOneWayBuffer = false;
            //  If arg is anything but a reference/array ref we must buffer into a variable
            if(mcArgs[idx].ExpressionType != Expression.ExpType.ExpTypeReference){
                //  With object typed arguments, the callee can change the class or define it,
                //   - so, must be buffered - unless function we are calling to is exactly the same
                //  Functions will not be buffered, of course, and also buffered if expression is itself a functioncall
                if(mArgInfo[idx].ArgType != Datatype.Object ||
                    mcArgs[idx].ExpressionType != Expression.ExpType.ExpTypeFunctionCall) {
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileBadByRefCoercion,
                            ErrorSeverity.Warning, mhItem, mcArgs[idx].ToString(), ToString());
                }
            }
            
            // A null literal cannot be passed by reference.
            if (mcArgs[idx].IsNull) {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNoByRefNullArgs,
                    ErrorSeverity.Default, mhItem, "");
            }

            // Buffering is needed for window controls, for variables whose type differs from the
            // formal type, for array elements, and for Object cases decided by
            // NeedsByRefObjectBuffering. For example, a Decimal variable passed to a by-ref
            // Integer formal is buffered, because IsBufferedVariableRef returns true.
            if (IsBufferedWindow(mcArgs[idx]) ||
                IsBufferedVariableRef(mcArgs[idx].ConvertedType, mArgInfo[idx].ArgType) ||
                mcArgs[idx].IsArrayElement ||
                NeedsByRefObjectBuffering(idx, ref isOneWayBuffer))
            {
                // Formals that ArgBufferNames does not accept are reported. A window control
                // passed to an AnyWindow formal gets its own error, naming the argument position
                // counted from 1.
                if (!ArgBufferNames.IsValidToBuffer(mArgInfo[idx].ArgType)) {
                    if (mArgInfo[idx].ArgType == Datatype.AnyWindow && mcArgs[idx].ConvertedType.IsWindow) {
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileByRefControl,
                            ErrorSeverity.Default, mhItem, (idx + 1).ToString());
                    }
                    else {
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileTempNoByrefFields,
                            ErrorSeverity.Default, mhItem, "");
                    }
                }

                // The buffer flags are set and the entry is stored back at idx, so the emit steps
                // see them.
                FcnArgInfo newArgInfo = mArgInfo[idx];
                newArgInfo.IsBuffered = true;
                newArgInfo.IsBufferedOneWay = isOneWayBuffer;

                //  String param with DataObject is expanded to binary to account for null chars
                if (newArgInfo.ArgType == Datatype.StringOrBinary) {
                    // After this narrowing, BuildArgList and the buffer local both use the String
                    // type.
                    newArgInfo.ArgType = Datatype.String;
                }

                mArgInfo[idx] = newArgInfo;
            }
            else if (mcArgs[idx].Singleton != null) {
                //  For any static property function call, it must be buffered (Emit takes care of this)
                Reference r = mcArgs[idx].Singleton as Reference;
                // Only Reference singletons can be static property calls; they are buffered
                // two-way.
                if (r != null) {
                    if (r.ConvertedReferenceType == Reference.ConvertedRefType.StaticPropertyCall) {
                        FcnArgInfo newArgInfo = mArgInfo[idx];
                        newArgInfo.IsBuffered = true;
                        mArgInfo[idx] = newArgInfo;
                    }
                    
                }

            }
        }

        private bool NeedsByRefObjectBuffering(int idx, ref bool oneWayOnly)
        {
            // Decides whether a by-ref Object or ObjectAny argument needs a buffer. Through
            // oneWayOnly it also reports whether the value is loaded in but never written back.
            oneWayOnly = false;
            // Buffering is needed if:
            //  - ByRef parameter is ObjectAny or Object
            //  - The buffer var is not exactly the same class as the expression / function return
            // 
            if (mArgInfo[idx].ArgType == Datatype.ObjectNative && mArgInfo[idx].ClassName == "") {
                // ObjectAny
                if (mcArgs[idx].ConvertedType != Datatype.ObjectNative || mcArgs[idx].ConvertedClass != "") {
                    // For an ObjectAny formal (ObjectNative with no class name), any actual other
                    // than a classless ObjectNative is buffered, and the value is copied back
                    // after the call.
                    return true;
                }
            }

            else if (mArgInfo[idx].ArgType == Datatype.Object && mcArgs[idx].ConvertedType == Datatype.Object) {
                // With both sides Object: the this pointer and function-call results are buffered
                // one-way; any other actual whose class differs from the formal class is buffered
                // two-way; an exact class match needs no buffer.
                if (mcArgs[idx].Singleton != null && mcArgs[idx].Singleton is Reference &&
                    (mcArgs[idx].Singleton as Reference).ConvertedReferenceType == Reference.ConvertedRefType.ThisSelf) {
                    // this pointer is a special case that, since it is processed last, it can safely be buffered one-way onlly
                    oneWayOnly = true;
                    return true;
                }
                if (mcArgs[idx].ExpressionType == Expression.ExpType.ExpTypeFunctionCall) {
                    // can be safely buffered one-way only
                    oneWayOnly = true;
                    return true;
                }
                else if (mArgInfo[idx].ClassName != mcArgs[idx].ConvertedClass) {
                    // Object but not exact match
                    return true;
                }
            }

            else if (mArgInfo[idx].ArgType == Datatype.ComProxy) {
                // COM proxy formals are always buffered one-way.
                oneWayOnly = true;
                return true;
            }

            // All other situations can be passed by recast of any type, as the type has been checked before.

            return false;
        }

        private void AnalyzeHardCoded(ISymbol hostFcn)
        {
            // Only the two class-message functions need extra analysis. The window-creation
            // functions are hard-coded only at emit time.
            if (mFunctionRef.BaseText == "SalSendClassMessageNamed") {
                AnalyzeSalSendClassMessageNamed(hostFcn);
            }
            else if (mFunctionRef.BaseText == "SalSendClassMessage") {
                AnalyzeSalSendClassMessage(hostFcn);
            }

        }

        private void AnalyzeSalSendClassMessage(ISymbol hostFcn)
        {
            // Sends a message to the host's own GUI class. Argument 0 is the message constant; it
            // is looked up in the inherited messages first and then in the embedded ones, and the
            // result picks the direct or the embedded form of the common analysis.
            string className = "";
            ScopeSwitchList switches = new ScopeSwitchList();
            FoundMsgSymbolInfo foundSymbol = null;
            InheritedMsgKind inhType = InheritedMsgKind.NotInherited;
            int msgInherited = 0;
            int msgNumber = 0;

            // args have different structures:
            if (hostFcn.ParentSymbol == null || hostFcn.ParentSymbol.SymbolType == SymbolType.ClassSymbol) {
                // must be GUI class or ancestor
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalSendClsMsgLocation,
                    ErrorSeverity.Default, mhItem, "");
            }

            // arg 1 - msg constant must exist and be integer value of literal
            if (mcArgs[0].ExpressionType != Expression.ExpType.ExpTypeReference) {
                // The message must be a plain undotted reference whose ConvertedValue parses as an
                // int. A parse failure is reported but analysis goes on with message number 0.
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileBadMsgConstant,
                    ErrorSeverity.Default, mhItem, "");
                return;
            }
            else {
                Reference r = mcArgs[0].Singleton as Reference;
                // must not be a dotted form(() expRef is just one piece);
                if (r.RefDotType != DotType.NoDot) {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileBadMsgConstant,
                        ErrorSeverity.Default, mhItem, "");
                    return;
                }
                else if (!int.TryParse(r.ConvertedValue, out msgNumber)) {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileBadMessage,
                     ErrorSeverity.Default, mhItem, "");
                    
                }
            }

            // An empty class name searches every inherited class. An external inherited handler is
            // an error, and when nothing is inherited the embedded messages are searched.
            inhType  = (hostFcn.ParentSymbol as IGUISymbol).FindInheritedMessageToUse("", msgNumber, false, ref foundSymbol, switches, ref msgInherited);
            if (inhType == InheritedMsgKind.InheritedExternal) {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNoExternClassMessages,
                    ErrorSeverity.Default, mhItem, "");
            }
            else if (inhType == InheritedMsgKind.NotInherited) {
                inhType =  (hostFcn.ParentSymbol as IGUISymbol).FindEmbeddedMessageToUse(msgNumber, false, ref foundSymbol,
                    switches, ref msgInherited);
            }
            
            // Not found or inherited too much ends analysis with an error. InheritDirect takes the
            // direct path; any other kind takes the embedded path. The host's parent name is
            // passed as the class name.
            if(inhType == InheritedMsgKind.NotInherited) {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileMsgNotInherited,
                    ErrorSeverity.Default, mhItem, "");
                return;
            }
            else if (inhType == InheritedMsgKind.InheritedTooMuch) {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileMsgInheritedTooMuch,
                    ErrorSeverity.Default, mhItem, "");
                return;
            }
            else {
                className = hostFcn.ParentSymbol.SymbolName;
                if (inhType == InheritedMsgKind.InheritDirect) {
                    AnalyzeSalSendClassMessageCommon(hostFcn, className, foundSymbol);
                }
                else {
                    AnalyzeSendEmbeddedMessageCommon(hostFcn, className, foundSymbol);
                }
            }
        }

        private void AnalyzeSalSendClassMessageNamed(ISymbol hostFcn)
        {
            // Same as the unnamed form, but the class whose handler is wanted comes from argument
            // 0, and the message, wparam and lparam move to arguments 1 to 3.
            string className = "";
            ISymbol classSymbol;
            FoundMsgSymbolInfo foundSymbol = null;
            int inheritedClasses = 0;
            int msgNumber = 0;

            ScopeSwitchList switches = new ScopeSwitchList();
            InheritedMsgKind inhType = InheritedMsgKind.NotInherited;

            // args have different structures:
            if (hostFcn.ParentSymbol == null || hostFcn.ParentSymbol.SymbolType == SymbolType.ClassSymbol) {
                // must be GUI class or ancestor
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalSendClsMsgLocation,
                    ErrorSeverity.Default, mhItem, "");
            }

            // arg 1 - class name must exist, be reference, and resolve to gui class symbol
            if (mcArgs[0].ExpressionType == Expression.ExpType.ExpTypeReference) {
                // must resolve to gui class symbol
                className = (mcArgs[0].Singleton as Reference).BaseText;
                // An external class, or a name that does not resolve to a GUI class symbol, is
                // reported, but analysis still continues to the message argument.
                ISymbol mySym = (mcArgs[0].Singleton as Reference).Symbol;
                if (mySym is ExternalClass) {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNoExternClassMsgNamed,
                        ErrorSeverity.Default, mhItem, className);
                }
                if (!CompilationContext.SymbolTable.FindItem(className, out classSymbol)) {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.ClassSymbolNotFound, ErrorSeverity.Default,
                        mhItem, className);
                }

                if (classSymbol.SymbolType != SymbolType.GUIClassSymbol) {

                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalSendClsMsgParamType,
                        ErrorSeverity.Default, mhItem, "");
                }
            }
            else {
                // missing parameter or not a class reference...
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalSendClsMsgClsParam,
                    ErrorSeverity.Default, mhItem, "");
            }

            // arg 2 - msg constant must exist and be integer value of literal
            if (mcArgs[1].ExpressionType != Expression.ExpType.ExpTypeReference) {
                // The message is argument 1 here and follows the same undotted-int rules as in the
                // unnamed form.
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileBadMsgConstant,
                    ErrorSeverity.Default, mhItem, "");
                return;
            }
            else {
                Reference r = mcArgs[1].Singleton as Reference;
                // must not be a dotted form(() expRef is just one piece);
                if (r.RefDotType != DotType.NoDot) {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileBadMsgConstant,
                        ErrorSeverity.Default, mhItem, "");
                    return;
                }
                else if (!int.TryParse(r.ConvertedValue, out msgNumber)) {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileBadMessage,
                     ErrorSeverity.Default, mhItem, "");

                }
            }

            // Passing the class name restricts the lookup to that class's handler. Unlike the
            // unnamed form, there is no separate check for external inheritance and no fallback to
            // embedded messages.
            inhType = (hostFcn.ParentSymbol as IGUISymbol).FindInheritedMessageToUse(className, msgNumber, false, ref foundSymbol,
                switches, ref inheritedClasses);
            if (inhType == InheritedMsgKind.NotInherited) {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileMsgNotInherited,
                    ErrorSeverity.Default, mhItem, "");
                return;
            }
            else if (inhType == InheritedMsgKind.InheritedTooMuch) {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileMsgInheritedTooMuch,
                    ErrorSeverity.Default, mhItem, "");
                return;
            }
            else {
                if (inhType == InheritedMsgKind.InheritDirect) {
                    AnalyzeSalSendClassMessageCommon(hostFcn, className, foundSymbol);
                }
                else {
                    AnalyzeSendEmbeddedMessageCommon(hostFcn, className, foundSymbol);
                }
            }
        }

        private void AnalyzeSalSendClassMessageCommon(ISymbol hostFcn, string sClassName, FoundMsgSymbolInfo foundSymbol)
        {
            // Builds mClassMsgEventName and mClassMsgSource for a handler found directly in a
            // class hierarchy. The method name gets qualified when the handler lives in another
            // class, and the field chain comes from the scope switches.
            ISymbol msgSymbol = null;
            string classtype = "";
            string guiformname = "";

            // Both outputs are reset here, so a repeated Analyze does not append to an older
            // chain.
            mClassMsgEventName = "";
            mClassMsgSource = new List<string>();

            if (foundSymbol.ScopeSwitches.Count > 0) {
                // The form name is taken from the last scope switch, as the text after the first
                // '.' and up to the next space. For example, "x.Name rest" gives "Name".
                guiformname = foundSymbol.ScopeSwitches.Last.Value.ScopeName;  // get last name
                guiformname = guiformname.Substring(guiformname.IndexOf(".") + 1);
                guiformname = guiformname.Substring(0, guiformname.IndexOf(" "));
                // When the handler's form differs from the requested class, the method is marked
                // class-qualified and called as "Parent$EventMethodName".
                if (guiformname != sClassName) {
                    msgSymbol = foundSymbol.Method;
                    if (msgSymbol.SymbolType != SymbolType.FunctionSymbol) {
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileIllegalTypeInteraction,
                            ErrorSeverity.Default, mhItem, "");
                    }
                    (foundSymbol.Method as IFunctionSymbol).ClassQualifiedFlag = true;
                    mClassMsgEventName = msgSymbol.ParentSymbol.SymbolName + "$" + (foundSymbol.Method as IFunctionSymbol).EventMethodName;

                }

            }
            // Otherwise the bare event method name is used.
            if (mClassMsgEventName.Length == 0) {
                mClassMsgEventName = (foundSymbol.Method as IFunctionSymbol).EventMethodName;
            }

            // In a GUI class with no scope switches there is no object chain to load. The name
            // gets the "Parent$" qualifier and the host parent's full name plus "::", so
            // EmitSalSendClassMessageNamed makes a direct Call.
            if (hostFcn.ParentSymbol.SymbolType == SymbolType.GUIClassSymbol) {
                if (foundSymbol.ScopeSwitches.Count == 0) {
                    (foundSymbol.Method as IFunctionSymbol).ClassQualifiedFlag = true;
                    mClassMsgEventName = foundSymbol.Method.ParentSymbol.SymbolName +
                            "$" + (foundSymbol.Method as IFunctionSymbol).EventMethodName;
                    mClassMsgEventName = hostFcn.ParentSymbol.FullName + "::" + mClassMsgEventName;
                }

            }
            else if (hostFcn.ParentSymbol.SymbolType == SymbolType.WindowSymbol) {
                // A control inside a window, other than a parent grid, first loads its own field:
                // "class " is stripped from TrueInheritedClass and the parent's full name is
                // appended. For example, "class X" becomes "X Owner.Name".
                if (hostFcn.ParentSymbol.DataType.IsControl && (hostFcn.ParentSymbol.DataType != Datatype.ParentGrid)) {

                    classtype = hostFcn.ParentSymbol.TrueInheritedClass.Substring("class ".Length);
                    //name[method]
                    classtype += " " + hostFcn.ParentSymbol.FullName;

                    mClassMsgSource.Add(classtype);

                }

                else if (foundSymbol.ScopeSwitches.Count == 0) {
                    // A non-control window host with no switches prefixes the event name with its
                    // own class, again without the "class " word.
                    mClassMsgEventName = hostFcn.ParentSymbol.TrueInheritedClass.Substring
                ("class ".Length) + "::" + mClassMsgEventName;
                }
            }

            // Scope switches are appended after any control field, so loads go from the host
            // outwards, in order.
            foreach (ScopeSwitchInfo scSw in foundSymbol.ScopeSwitches) {
                mClassMsgSource.Add(scSw.ScopeName);
            }
        }

        private void AnalyzeSendEmbeddedMessageCommon(ISymbol hostFcn, string sClassName, FoundMsgSymbolInfo foundSymbol)
        {
            // For an embedded message, no switches means the method's full name is called directly
            // and the source list stays empty. Otherwise the event method name is called on the
            // object reached through the switch chain.
            mClassMsgEventName = "";
            mClassMsgSource = new List<string>();

            if (foundSymbol.ScopeSwitches.Count == 0) {
                mClassMsgEventName = foundSymbol.Method.FullName;
                // this means the method has no class qualifier
                return;
            }

            mClassMsgEventName = (foundSymbol.Method as IFunctionSymbol).EventMethodName;

            foreach (ScopeSwitchInfo scSw in foundSymbol.ScopeSwitches) {
                mClassMsgSource.Add(scSw.ScopeName);
            }
        }

        public void SetRefsWhenSqlChild()
        {
            // Forwards the SQL-child marking to every argument expression.
            for (int i = 0; i < mcArgs.Count; i++) {
                mcArgs[i].SetRefsWhenSqlChild();
            }
        }

        internal void AnalyzeUsage()
        {
            // Marks the callee first, then, for a few known functions, symbols named inside
            // literal arguments, and last each argument.
            mFunctionRef.AnalyzeUsage();

            // Hard code for sql binds and intos
            if (mFunctionRef.BaseText == "SqlPrepareAndExecute" || mFunctionRef.BaseText == "SqlPrepare") {
                // The SQL text is argument 1 of SqlPrepare and SqlPrepareAndExecute.
                AnalyzeUsageOfBindsAndIntos(1);
            }

            else if (mFunctionRef.BaseText == "SalTrackPopupMenu" && mcArgs[1].ExpressionType == Expression.ExpType.ExpTypeLiteral) {
                // A literal menu name in argument 1 is looked up in the host scope first and then
                // among globals. Only the first match is marked used.
                string strMenu = (mcArgs[1].Singleton as Literal).Text;
                string strMinor = "";
                ISymbol formOrMenuSym = null;
                ScopeSwitchList switchList = new ScopeSwitchList();

                if (mHostFunc.FindItem(strMenu, ref strMinor, ref formOrMenuSym, switchList, true)) {
                    formOrMenuSym.MarkUsed();
                }
                else if (CompilationContext.SymbolTable.FindGlobalItem(strMenu, out formOrMenuSym)) {
                    formOrMenuSym.MarkUsed();
                }
            }

            for (int i = 0; i < mcArgs.Count; i++) {
                mcArgs[i].AnalyzeUsage();
            }
        }

        internal void AnalyzeUsageOfBindsAndIntos(int argIdx)
        {
            string sName = "";
            // Only literal SQL text can be scanned; SQL built at run time marks nothing here.
            if (mcArgs[argIdx].ExpressionType == Expression.ExpType.ExpTypeLiteral)
            {
                string sSql = (mcArgs[argIdx].Singleton as Literal).Text;
                // Scanning happens only when a colon appears after the first character of the
                // text.
                if (sSql.IndexOf(":") > 0)
                {
                    // Tabs and CRLF pairs become spaces, so a bind at the start of a line still
                    // splits off as its own term.
                    sSql = sSql.Replace("\t", " ").Replace("\r\n", " ").Trim();
                    // For example, "select a into :x from t where b=:y" yields the terms ":x" and
                    // ":y", because '=' is also a delimiter.
                    string[] terms = sSql.Split(SqlDelimiters);
                    for (int iterm = 0; iterm < terms.Length; iterm++)
                    {
                        if (terms[iterm].StartsWith(":"))
                        {
                            // hack for structs
                            string bindName = terms[iterm].Substring(1);
                            // Dotted binds are skipped. An undotted name found in the host scope
                            // is marked used; a name that is not found is ignored.
                            if (bindName.IndexOf(".") == -1)
                            {
                                ScopeSwitchList switchList = new ScopeSwitchList();
                                ISymbol iSym = null;
                                if (mHostFunc.FindItem(bindName, ref sName, ref iSym, switchList, true))
                                {
                                    iSym.MarkUsed();
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Emits code for this statement object
        /// </summary>
        public void Emit()
        {
            // Emits the call in one of three ways: a normal call, EmitAsNoOp, or the HARDCODE
            // path. For a normal call it loads the target or scopes, pushes the arguments, emits
            // the call text, and copies by-ref buffers back.
            LinkedListNode<ScopeSwitchInfo> lastSwitch = null;
            string argList = "";

            // A normal call needs both: a ConvertedValue other than "HARDCODE", and a reference
            // not marked to emit as a no-op.
            if (mFunctionRef.ConvertedValue != "HARDCODE" && !mFunctionRef.EmitAsNoOp)
            {
                // For non-constructors, EmitLoad pushes whatever object the call runs on;
                // value-type targets pass true.
                if (mFunctionRef.ConvertedReferenceType != Reference.ConvertedRefType.Constructor) {
                    mFunctionRef.EmitLoad(mCallAgainstValueType, false);
                }
                else {
                    // Constructor call stuff is done first
                    // we need to do a normal load here
                    // this must be skipped on object creation because the creation below does it
                    if (mFunctionRef.RefDotType == DotType.Dot && mFunctionRef.ScopeLoads.Count > 0) {
                        // For a dotted constructor, scope loads are emitted from the last down to,
                        // but not including, the first. For example, loads [A,B,C] emit C then B
                        // and leave lastSwitch at A, which then decides where the new object is
                        // stored.
                        lastSwitch = mFunctionRef.ScopeLoads.Last;

                        //we don't need the scope for creating new objects
                        while (lastSwitch != mFunctionRef.ScopeLoads.First) {
                            mFunctionRef.EmitScopeLoad(lastSwitch.Value, false);
                            lastSwitch = lastSwitch.Previous;
                        }

                        // When the host keeps variables in a separate frame, a local-object store
                        // becomes Stfld on that frame, so local 0 is pushed here as its owner.
                        if (mFunctionRef.ConvertedReferenceType == Reference.ConvertedRefType.Constructor &&
                            HostFunctionSepVars && lastSwitch != null && lastSwitch.Value.SwitchType == ScopeSwitchType.ToLocalObject) {
                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_0, mhItem);
                        }
                    }                
                }

                // handle -handle- variable
                if (mRootStatement != null && mUseSqlExceptionArg) {
                    // With the SQL exception argument, the call runs inside a try block numbered
                    // by mTryCatchID, and its result goes to the Boolean local catch$Return.
                    CompilationContext.EmitEngine.AddLocalVarNamed(Datatype.Boolean, "catch$Return");
                    CompilationContext.EmitEngine.BeginTry(mhItem, mTryCatchID);
                }

                //  Push arguments on stack
                EmitArgLoad(0,-1);


                // Construct arglist
                argList = BuildArgList(0);

                //  Emit the call statement

                if (mFunctionRef.ConvertedReferenceType == Reference.ConvertedRefType.GlobalFunction) {
                    // EmitArgLoad(0,-1) has already pushed every argument plus any context, window
                    // context and exception flag, and BuildArgList(0) lists the same entries in
                    // the same order. A global function is a static Call on ConvertedValue.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, mFunctionRef.ConvertedValue + "(" + argList + ")", mhItem);
                }
                else if (mFunctionRef.ConvertedReferenceType == Reference.ConvertedRefType.Constructor) {
                    // The constructor text comes from ConvertedValue.
                    string objectName = mFunctionRef.ConvertedValue;

                    // The leading word "class" (its first five characters) is replaced by
                    // "instance" to form the Newobj operand.
                    objectName = "instance" + objectName.Substring("class".Length);

                    // Newobj consumes the pushed arguments and leaves the new object on the stack.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, objectName + "(" + argList + ")", mhItem);

                    //  Need to save the new object first....

                    //ToLocalObj - actually at this time, all visible local vars have been setup, so we can use this directly
                    if (lastSwitch != null){
                        // With a dotted target, the new object is stored into the place named by
                        // the first scope load. Without one, lastSwitch is null and the object
                        // stays on the stack as the expression's value.
                        ScopeSwitchInfo lastScope = lastSwitch.Value;

                        switch (lastScope.SwitchType) {
                            case ScopeSwitchType.ToLocalObject:
                                if (HostFunctionSepVars) {
                                    ISymbol local;
                                    // In a separate-frame host, ScopeName holds the local
                                    // variable's position as text; it is parsed to find the
                                    // variable and store into its field.
                                    local = (mHostFunc as IFunctionSymbol).GetVariableAtPosition(int.Parse(lastScope.ScopeName));
                                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, local.TrueInheritedClass + " " + local.FullName, mhItem);
                                }
                                else {
                                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, lastScope.ScopeName, mhItem);
                                }
                                break;
                            case ScopeSwitchType.ToObject:
                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, lastScope.ScopeName, mhItem);
                                break;

                            case ScopeSwitchType.ToGlobalObject:
                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stsfld, lastScope.ScopeName, mhItem);
                                break;

                            case ScopeSwitchType.ToArrayElementObjectNative:
                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stelem_Ref, mhItem);
                                break;

                            default:
                                break;
                        }
                    }
                        
                }
                else {
                    // Calls through a local enum scope or on a value type use Call; all others use
                    // Callvirt.
                    OpCode callInstruction = (mUseLocalCall || mCallAgainstValueType) ? OpCodes.Call : OpCodes.Callvirt;
                    CompilationContext.EmitEngine.AddCodeLine(callInstruction, "instance " + mFunctionRef.ConvertedValue + "(" + argList + ")", mhItem);
                }

                // handle -handle- variable
                if (mRootStatement != null && mUseSqlExceptionArg) {
                    // The call's result is stored in catch$Return and the root statement emits its
                    // catch part. Only after that does EmitArgGetBuffers copy the by-ref buffers
                    // back.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, "catch$Return", mhItem);
                    mRootStatement.RaiseEmitCatchEvent();
                }

                //  get any by ref arguments from buffers.
                EmitArgGetBuffers(0);
            }
            else if (mFunctionRef.EmitAsNoOp) {
                // Nothing is emitted for the arguments; only a default result value is pushed.
                EmitAsNoOp();
            }
            else { // HARDCODE:
                // The HARDCODE path covers the window-creation and class-message functions.
                EmitHardCoded();
            }
        }

        /// <summary>
        /// The window context of a functional class's function, the item it passes on: GetItemContext
        /// of the context it was given and the class's root.
        /// </summary>
        internal static void EmitClassItemContext(string classFullName, int hItem)
        {
            //loading the variable of type SalWindow located within the systemmethod
            //using class this to cast
            string buff = Utils.GetInterfaceName(classFullName);
            // The three pushes are the instance for GetItemContext followed by its two arguments:
            // the incoming SAL$WinCtx and the class's SAL$myRoot field. The field's type name
            // comes from Utils.GetInterfaceName.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, hItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, "SAL$WinCtx", hItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, hItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class " +
                buff + " " +
                classFullName + "::SAL$myRoot", hItem);

            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                "instance object [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalFunctionalClass::GetItemContext(object, object)", hItem);
            // Without a window the context is the class's root, which is no window: null.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Isinst, Utils.GetIL(RuntimeAssembly.Windows) +
                "Elmerio.TD.Runtime.Windows.ISalWindow", hItem);
        }

        private void EmitAsNoOp()
        {
            // Pushes a default of the callee's return type, so the expression using the result
            // still finds a value. Decimal zero is built from a System.Decimal and converted to
            // SalDecimal. Return types not listed push nothing.
            if (mFunctionRef.ConvertedType == Datatype.Decimal) {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [mscorlib]System.Decimal::.ctor(int32)", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                    "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Implicit(valuetype [mscorlib]System.Decimal)", mhItem);
            }
            else if (mFunctionRef.ConvertedType == Datatype.String) {
                // An empty string literal.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"\"", mhItem);
            }
            else if (mFunctionRef.ConvertedType == Datatype.Boolean) {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
            }
            else if (mFunctionRef.ConvertedType == Datatype.Date) {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldsfld,
                    "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::Null", 
                    mhItem);
            }
            else if (mFunctionRef.ConvertedType == Datatype.NoneVoid || mFunctionRef.ConvertedType == Datatype.MessageReturn) {
                // Void and message-return calls leave nothing on the stack, so a Nop takes the
                // call's place.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, mhItem);
            }
            else if (mFunctionRef.ConvertedType == Datatype.FileHandle) {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
            }
            else if (mFunctionRef.ConvertedType == Datatype.AnyWindow || mFunctionRef.ConvertedType == Datatype.DataObject ||
                mFunctionRef.ConvertedType == Datatype.Connection || mFunctionRef.ConvertedType == Datatype.Object  ||
                mFunctionRef.ConvertedType == Datatype.ContextMenu) {
                // Window, data object, connection, object and context-menu results become null.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldnull, mhItem);
            }
        }

        private void EmitHardCoded()
        {
            // SalModalDialog and SalCreateWindow use the typed form only when argument 0 is a
            // reference of a type other than String. A literal, a String reference or any other
            // expression takes the string-based form.
            if (mFunctionRef.BaseText == "SalModalDialog") {
                if (mcArgs[0].ExpressionType == Expression.ExpType.ExpTypeLiteral) {
                    // alternate string form
                    EmitSalCreateWindowAlt();
                }
                else if (mcArgs[0].ExpressionType == Expression.ExpType.ExpTypeReference) {
                    if ((mcArgs[0].Singleton as Reference).ConvertedType == Datatype.String) {
                        EmitSalCreateWindowAlt();
                    }
                    else {
                        EmitSalModalDialog();
                    }
                }
                else {
                    // alternate string form
                    EmitSalCreateWindowAlt();
                }
            }
            else if (mFunctionRef.BaseText == "SalCreateWindow") {
                if (mcArgs[0].ExpressionType == Expression.ExpType.ExpTypeLiteral) {
                    // alternate string form
                    EmitSalCreateWindowAlt();
                }
                else if (mcArgs[0].ExpressionType == Expression.ExpType.ExpTypeReference) {
                    if ((mcArgs[0].Singleton as Reference).ConvertedType == Datatype.String) {
                        EmitSalCreateWindowAlt();
                    }
                    else {
                        EmitSalCreateWindowNormal();
                    }
                }
                else {
                    // alternate string form
                    EmitSalCreateWindowAlt();
                }
            }
            else if (mFunctionRef.BaseText == "SalCreateWindowEx") {      
                // SalCreateWindowEx always takes the string-based form.
                EmitSalCreateWindowAlt();
            }
            else if (mFunctionRef.BaseText == "SalSendClassMessageNamed") {
                // The flag tells the emitter whether argument 0 is a class name that shifts the
                // message arguments by one.
                EmitSalSendClassMessageNamed(true);
            }
            else if (mFunctionRef.BaseText == "SalSendClassMessage") {
                EmitSalSendClassMessageNamed(false);
            }
        }

        private void EmitSalModalDialog()
        {
            // Shows a form as a modal dialog by calling its static ShowDialog with arguments 1
            // onward.
            string formNameString = "";
            string sDotParsedFormName = "";

            bool runtimeModal;
            Reference formref = mcArgs[0].Singleton as Reference;
            // runtimeModal is true for a GUI form that is not declared as a modal dialog; such a
            // form is not shown and the call yields constant 0.
            runtimeModal = (formref.Symbol is IGUISymbol) && !(formref.Symbol as IGUISymbol).IsModalDlg;

            if (!runtimeModal) {
                EmitArgLoad(1, -1);

                sDotParsedFormName  = BuildArgList(1);
                // External forms use their full symbol name; other forms use the reference's
                // ConvertedValue.
                if (formref.Symbol is ExternalForm) {
                    formNameString = formref.Symbol.FullName;
                }
                else
                    formNameString = formref.ConvertedValue;

                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "int64 " + formNameString + "::ShowDialog(" +
                        sDotParsedFormName + ")", mhItem);
                    
            }
            else {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I8, "0", mhItem);
            }  
        }
        private void EmitSalCreateWindowNormal()
        {
            // Creates a form instance with its parameterless constructor and calls Show on it,
            // passing arguments 1 onward.
            string formNameString = "";
            string lastDot = "";
            string sDotParsedFormName = "";
            Reference formref;
            // this is called with:
            // SalCreateWindow(formname, parentname(optional))

            // set up to call : SalManagedForm::CreateWindow([classname.SALInstance], [parent])
            // formname must be With Quotes and must have been converted from . to ' and '
            // name isn't easy because of the scoping structure

            formref = mcArgs[0].Singleton as Reference;

            // check for modal dialog
            bool runtimeModal = false;
            // Here runtimeModal is true when the GUI symbol is declared as a modal dialog; such a
            // form is not created and the call yields null.
            if (formref.Symbol != null) {
                runtimeModal = (formref.Symbol is IGUISymbol) && (formref.Symbol as IGUISymbol).IsModalDlg;
            }

            // An external class's name is the text after the first space of ClassName.
            if (formref.Symbol != null && formref.Symbol is ExternalClass) {
                formNameString = formref.ClassName;
                formNameString = formNameString.Substring(formNameString.IndexOf(" ")+1);
            }
            else {
                formNameString = formref.ConvertedValue;
            }

            // now get the last part:
            lastDot = formNameString.Substring(formNameString.IndexOf(".") + 1).Replace("'", "");

            // lastDot is the form name after its first '.', with quotes removed. For example,
            // "'N'.Form1" gives "Form1", so the temporary local is "SAL$Temp_Form1".
            if (!runtimeModal) {
                // The new instance is stored in that local and loaded again, so it sits below the
                // arguments as the target of Callvirt Show.
                CompilationContext.EmitEngine.AddLocalVar(Datatype.Object, "SAL$Temp_" + lastDot+"",
                    "class " + formNameString);
                //Create child window
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void " + formNameString + "::.ctor()", mhItem);
                //Store the instance in a temporary var
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc_S, "'SAL$Temp_" + lastDot + "'", mhItem);
                //Load stored instance created in the previous steps
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_S, "'SAL$Temp_" + lastDot + "'", mhItem);
                // Arguments from index 1 are pushed, and BuildArgList(1) describes exactly those.
                EmitArgLoad(1, -1);

                sDotParsedFormName  = BuildArgList(1);

                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt,
                    "instance class " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalTopLevelWindow " + formNameString +
                    "::Show(" + sDotParsedFormName + ")", mhItem);
            }
            else {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldnull, mhItem);
            }  
        }

        private void EmitSalCreateWindowAlt()
        {
            // Emits the string-based creation calls to SalManagedForm. Only SalCreateWindowEx
            // needs the counter and temporary: arguments from index 7 onward are packed into an
            // object array.
            int i, j = 0;
            Datatype tempVarType = Datatype.ObjectNative;

            if (mFunctionRef.BaseText == "SalCreateWindow") {
                // push args on - first is formname, second is parent, third is variable args
                EmitArgLoad(0, -1);
                // An empty string fills the third parameter of CreateWindowFromStr after the
                // pushed form name and parent.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"\"", mhItem);                   // not used- was symbol table
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, Datatype.TopLevel.ToILString("") + " " + Utils.GetIL(RuntimeAssembly.Windows) +
                    "Elmerio.TD.Runtime.Windows.SalManagedForm::CreateWindowFromStr(string,class " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalWindow,string)",
                    mhItem);
            }
            else if (mFunctionRef.BaseText == "SalModalDialog") {
                // SalModalDialogStr takes the name string and a window, and returns an int64.
                EmitArgLoad(0, -1);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                    "int64 " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalManagedForm::SalModalDialogStr(string," +
                    Datatype.AnyWindow.ToILString("", true) + ")", mhItem);
            }
            else if (mFunctionRef.BaseText == "SalCreateWindowEx") {
                // loads the leading args - the variable args from #7 on are loaded later into an array
                EmitArgLoad(0, 6);

                // Arguments 0 to 6 are the fixed ones. With exactly seven arguments, null is
                // passed instead of an array. For example, nine arguments make a two-element array
                // holding arguments 7 and 8.
                if (mcArgs.Count == 7) {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldnull, mhItem);
                }
                else {
                    // First set up array
                    tempVarType.IsArray = true;
                    // AddLocalVar returns the new local's index in j, and that index is used for
                    // the array's Stloc and Ldloc.
                    CompilationContext.EmitEngine.AddLocalVar(tempVarType, ref j);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, (mcArgs.Count - 7).ToString(), mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newarr, "[mscorlib]System.Object", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, j.ToString(), mhItem);

                    // now Fill array
                    for (i = 7; i < mcArgs.Count; i++) {
                        // Each element store needs the array and the index (i - 7) on the stack
                        // before the value.
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, j.ToString(), mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, (i - 7).ToString(), mhItem);
                        // do no conversion to a different type
                        // regular conversion if a window type is being passed
                        mcArgs[i].Emit(mArgInfo[i].ArgType == Datatype.Template);
                        // Template formals are emitted push-only. Window and Messageable values
                        // are converted directly; others go through the field value and then
                        // conversion. Non-reference types are boxed before Stelem_Ref.
                        if (mArgInfo[i].ArgType.IsWindow || mArgInfo[i].ArgType == Datatype.Messageable) {

                            mcArgs[i].ConvertedType.EmitTypeConversion(mArgInfo[i].ArgType, mhItem);
                        }
                        else {
                            mcArgs[i].EmitFieldValue(ref tempVarType);
                            tempVarType.EmitTypeConversion(mArgInfo[i].ArgType, mhItem);
                        }
                        if (!mArgInfo[i].ArgType.IsReferenceType) {
                            // box the items
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Box, mArgInfo[i].ArgType.ToILString(""), mhItem);
                        }
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stelem_Ref, mhItem);
                    }
                    // And load the array
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, j.ToString(), mhItem);
                }

                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, Datatype.TopLevel.ToILString("") + " " + Utils.GetIL(RuntimeAssembly.Windows) +
                    "Elmerio.TD.Runtime.Windows.SalManagedForm::CreateWindowFromStrEx(string,class " + Utils.GetIL(RuntimeAssembly.Windows) +"Elmerio.TD.Runtime.Windows.ISalWindow," +
                    "valuetype [mscorlib]System.Decimal,valuetype [mscorlib]System.Decimal,valuetype [mscorlib]System.Decimal,valuetype [mscorlib]System.Decimal," +
                    "int64,object[])", mhItem);
            }

        }
        
        private void EmitSalSendClassMessageNamed(bool bClassNamed)
        {
            // Builds a WindowsMsgEventArgs from the message, wparam and lparam. It then loads this
            // and the field chain from mClassMsgSource, calls the handler, and leaves the args'
            // ReturnValueAlt on the stack as the call's result.
            int hArgNumber = 0;
            string className = "";


            //Locals are taken by methods in the user gui class, must avoid collision
             CompilationContext.EmitEngine.AddLocalVar(Datatype.Object, "SAL$msgargs",
                "class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs");

            // In the named form, argument 0 is the class, so the message moves to index 1, and
            // wparam and lparam to 2 and 3. The unnamed form uses indices 0 to 2.
            if (bClassNamed) {
                hArgNumber = 1;
            }
            //arg 1: message
            mcArgs[hArgNumber].Emit(false);
            // The message becomes Integer for the int32 constructor parameter.
            mcArgs[hArgNumber].ConvertedType.EmitTypeConversion(Datatype.Integer, mhItem);

            //arg 2: wparam
            hArgNumber++;
            mcArgs[hArgNumber].Emit(false);
            // wparam and lparam become MessageParam for the two object constructor parameters.
            mcArgs[hArgNumber].ConvertedType.EmitTypeConversion(Datatype.MessageParam, mhItem);

            //arg 3: lparam
            hArgNumber++;
            mcArgs[hArgNumber].Emit(false);
            mcArgs[hArgNumber].ConvertedType.EmitTypeConversion(Datatype.MessageParam, mhItem);

            //Build the message args obj
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj,
                "instance void [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs::.ctor(int32,object,object)", mhItem);
            // The args object is kept in the SAL$msgargs local, because it is needed twice: as the
            // handler's argument and for reading the return value.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, "SAL$msgargs", mhItem);

            //Load the container GUI class
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);

            //Always works but may be redundant
            foreach (string classname in mClassMsgSource) {
                // Each entry "Type Name" becomes an Ldfld of "class Type Name", stepping from this
                // through the nested objects.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class " + classname, mhItem);
            }
            //Add the msgargs obj
             CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, "SAL$msgargs", mhItem);

            //Add event invocation desired
            if (mClassMsgSource.Count > 0) {
                // The receiver's class is the last entry's text up to its first space. With an
                // empty chain, mClassMsgEventName already names its owner, so Call is used.
                className = mClassMsgSource[mClassMsgSource.Count -1].Substring(0, 
                    mClassMsgSource[mClassMsgSource.Count -1].IndexOf(" "));
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + className +
                    "::" + mClassMsgEventName +
                    "(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)", mhItem);
            }
            else {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void " + mClassMsgEventName +
                    "(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)", mhItem);
            }

            // The handler returns void, so the result is read back from the args object.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, "SAL$msgargs", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance object "+
                "[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs::get_ReturnValueAlt()", mhItem);

        }

        private void EmitArgLoad(int startArg, int endArg)
        {
            // Pushes arguments startArg to endArg by value or by reference. It then adds the
            // trailing context, the window context and the SQL exception flag, in the same order
            // as BuildArgList.
            int i;
            ArgBufferNames bufferNames = new ArgBufferNames();

            //  Two functions need access to this - Emit only emits within start and end args.

            if (endArg == -1) {
                // -1 stands for up to the last actual argument. SalCreateWindowEx passes 6 to load
                // only indices 0 to 6.
                endArg = mcArgs.Count - 1;
            }

            //  Emit load for each argument
            for (i = startArg; i <= endArg; i++) {
                // Each by-ref load asks the one ArgBufferNames created above for its buffer name,
                // in argument order.
                if (mArgInfo[i].IsByRef) {
                    EmitArgLoadByRef(i, bufferNames);
                }
                else {
                    EmitArgLoadByVal(i);
                }
            }

            // A Context formal just past the last actual argument is supplied by EmitContextLoad.
            if (mArgInfo.Count > mcArgs.Count && mArgInfo[mcArgs.Count].ArgType == Datatype.Context) {
                EmitContextLoad();
            }

            // The window context goes after any Context argument, matching the AnyWindow entry
            // that BuildArgList appends.
            if (mArgInfo.NeedsWincontextArg) {
                EmitWinContextArgLoad();
            }

            // The SQL exception argument is always the constant true.
            if (mUseSqlExceptionArg) {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_1, mhItem);
            }
        }

        private void EmitArgLoadByRef(int idx, ArgBufferNames bufferNames)
        {
            // Pushes a by-ref argument. A buffered argument is loaded and converted into a typed
            // local whose address is passed. An unbuffered one must be a Reference and is loaded
            // with its first flag set, unlike the value loads elsewhere in this class, which pass
            // false.
            Datatype bufType;
            string bufferName;
            Datatype sourceType = Datatype.NoneVoid;

            //  For functions and complex reference arguments, we stack them up in a buffer of equivalent object type
            // note in the case of dotted references with property functions they also are buffered
            if (mArgInfo[idx].IsBuffered) {
                // The buffer's type and class come from the formal parameter, not from the actual
                // argument.
                bufType = mArgInfo[idx].ArgType;

                string bufTypeClass = mArgInfo[idx].ClassName;
                bufferName = bufferNames.GetBufferVarName(bufType,ref bufTypeClass);
                
                // A local is declared only when a name comes back; Object buffers also carry the
                // formal's class name.
                if (bufferName != null) {
                    if (bufType == Datatype.Object) {
                        CompilationContext.EmitEngine.AddLocalVarNamed(bufType, bufferName, mArgInfo[idx].ClassName);
                    }
                    else {
                        CompilationContext.EmitEngine.AddLocalVarNamed(bufType, bufferName);
                    }
                }
                // Now emit the source as push (pop) / the buffer as a push
                if (mcArgs[idx].Singleton is Reference) {
                    (mcArgs[idx].Singleton as Reference).EmitLoad(false, false);
                }
                else if (mcArgs[idx].Singleton is FunctionCall) {
                    (mcArgs[idx].Singleton as FunctionCall).Emit();
                }

                // After the source value is pushed (by a Reference load or a nested call), an
                // ObjectNative buffer needs a boxed value. Decimals are converted to Integer and
                // boxed as Integer.
                if (bufType == Datatype.ObjectNative) {
                    // box references (for functions)
                    if (!mcArgs[idx].ConvertedType.IsReferenceType) {
                        if (mcArgs[idx].ConvertedType == Datatype.Decimal) {
                            //  Workaround to overcome addition of implicit operator ToInt16 on Double type
                            mcArgs[idx].ConvertedType.EmitTypeConversion(Datatype.Integer, mhItem);
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Box, Datatype.Integer.ToILString(""), mhItem);
                        }
                        else {
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Box, mcArgs[idx].ConvertedType.ToILString(""), mhItem);
                        }
                    }
                }
                else if (bufType == Datatype.Object && mcArgs[idx].ConvertedType == Datatype.Object) {
                    // Object buffers with a different class are cast to the formal's class, so
                    // Stloc gets the local's exact type.
                    if (mArgInfo[idx].ClassName != mcArgs[idx].ConvertedClass) {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Castclass, mArgInfo[idx].ClassName, mhItem);
                    }
                }
                else if (bufType.IsWindow) {
                    // Window types convert directly; all other types go through EmitFieldValue and
                    // then conversion to the buffer type.
                    mcArgs[idx].ConvertedType.EmitTypeConversion(bufType, mhItem);
                }
                else {
                    mcArgs[idx].EmitFieldValue(ref sourceType);
                    sourceType.EmitTypeConversion(bufType, mhItem);
                }
                // The value is stored and the buffer's address is pushed, so the callee writes
                // into the local and EmitArgGetBuffers copies the value out afterwards.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, bufferName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloca, bufferName, mhItem);
            }
            else {
                // just push the arg to be edited
                (mcArgs[idx].Singleton as Reference).EmitLoad(true, false);
            }
        }
        
        private void EmitArgLoadByVal(int idx) {
            // Pushes one by-value argument and converts it to the formal type.
            Datatype convType = Datatype.NoneVoid;

            // Template and ClassDefinition formals take a non-string actual as pushed, without its
            // value being taken.
            bool bPushOnly = ((mArgInfo[idx].ArgType == Datatype.Template ||
                        mArgInfo[idx].ArgType == Datatype.ClassDefinition) &&
                    mcArgs[idx].ConvertedType != Datatype.String);

            // Emit a loadArg for each Actual
            mcArgs[idx].Emit(bPushOnly);
            // The parameter target ID marks an argument that is a jump target, so a labelled Nop is
            // emitted after its load.
            if (mcArgs[idx].TargetID == MiniFrameInfo.PARAMTARGET) {
                // The labelled Nop gives jumps set up by AnalyzeArguments a place to land after
                // the argument's load.
                CompilationContext.EmitEngine.AddTargetLine(OpCodes.Nop, "", mcArgs[idx].hItem, mcArgs[idx].TargetID);
            }
            
            // Query formals get EmitQueryCreation instead of a value load.
            if (mArgInfo[idx].ArgType != Datatype.Query)
            {
                if (mArgInfo[idx].ArgType == Datatype.Object && mcArgs[idx].ConvertedType == Datatype.Object) {
                    //  If info is there on the parameter, we cast it to the exact type
                    if (mArgInfo[idx].IsCast) {
                        // Recast to base type whenever possible.
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Castclass, mArgInfo[idx].ClassName, mhItem);
                    }
                    //if it is not a type cast, can be a nested class
                    else if (mArgInfo[idx].CastList != null) {
                        // The chain starts at the actual's class, taken as the text from the first
                        // space of ConvertedClass, and at each step loads SAL$ plus the cast
                        // symbol's name. The field type becomes the owner of the next step. For
                        // example, [B, C] loads field SAL$B and then field SAL$C owned by B's full
                        // name.
                        List<ISymbol> castList = mArgInfo[idx].CastList;
                        string lastFullclassName = mcArgs[idx].ConvertedClass.Substring(mcArgs[idx].ConvertedClass.IndexOf(" "));
                        for (int i = 0; i < castList.Count; i++){
                            string loadField = "class " + castList[i].FullName + " " + lastFullclassName + "::SAL$"
                                + castList[i].SymbolName;
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, loadField, mhItem);
                            lastFullclassName = castList[i].FullName;
                        }
                    
                    }      
                }
                else {
                    // Ordinary formals take the field value and then conversion. A Decimal passed
                    // to an external function's ObjectNative formal goes through Integer first.
                    // Windows, Messageable and ClassDefinition convert straight from the actual's
                    // type.
                    if (!mArgInfo[idx].ArgType.IsWindow && mArgInfo[idx].ArgType != Datatype.Messageable && mArgInfo[idx].ArgType != Datatype.ClassDefinition) {
                        // Convert to field type
                        if (mArgInfo[idx].ArgType == Datatype.ObjectNative && mcArgs[idx].ConvertedType == Datatype.Decimal
                            && mFunctionRef.Symbol is ExternalFunction) {
                            //Workaround to overcome addition of implicit operator ToInt16 on Double type
                            mcArgs[idx].ConvertedType.EmitTypeConversion(Datatype.Integer, mhItem);
                            Datatype.Integer.EmitTypeConversion(Datatype.ObjectNative, mhItem);
                        }
                        else {
                            mcArgs[idx].EmitFieldValue(ref convType);
                            convType.EmitTypeConversion(mArgInfo[idx].ArgType, mhItem);
                        }
                    }
                    else {
                        // Ok, type is convertible at runtime - but we may need the implicit conversion still
                        mcArgs[idx].ConvertedType.EmitTypeConversion(mArgInfo[idx].ArgType, mhItem);
                    }
                }
            }
            else {
                // Strip off any dereferencing - we need the Query Object created not the contents.
                mcArgs[idx].EmitQueryCreation();
            }
        }

        private void EmitWinContextArgLoad()
        {
            // this is called after each specific argument has been emitted
            if (mIsStaticMsg) {
                // The checks run in a fixed order, and the first match decides. A static message
                // host has no window, so null is pushed.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldnull, mhItem);
            }
            else if (mIsNamedMenuHost) {
                // this comes in two forms:
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                // A named context menu gets its parent form from SalContextMenu. Any other named
                // menu uses ImageMenuItem, whose object result is cast to ISalWindow.
                IMenuSymbol menuSym = NamedMenuContainer;
                if (menuSym.IsNamedCtxMenu) {
                    // windows type
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class " +
                        Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalParentWindow " +
                        Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalContextMenu::get_ParentForm()", mhItem);
                }
                else {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance object " +
                        "[Elmerio.TD.Runtime.Wpf.Emulation]Elmerio.TD.Runtime.Wpf.Emulation.ImageMenuItem::get_ParentForm()", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Castclass, Utils.GetIL(RuntimeAssembly.Windows) +
                        "Elmerio.TD.Runtime.Windows.ISalWindow", mhItem);
                }
            }
            else if (mHostFunc.SymbolType == SymbolType.NamedToolbarSymbol) {
                // Named toolbars keep their parent form in the parentForm field.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class " + Utils.GetIL(RuntimeAssembly.Windows) +
                        "Elmerio.TD.Runtime.Windows.ISalParentWindow " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalNamedToolbar::parentForm", mhItem);
            }
            else if (mPassCtxArg) {

                // A class-member host derives the window from its class item context; other hosts
                // forward the SAL$WinCtx they received.
                if (mHostFunc.ParentSymbol != null && mHostFunc.ParentSymbol.SymbolType == SymbolType.ClassSymbol) {
                    EmitClassItemContext(mHostFunc.ParentSymbol.FullName, mhItem);
                }
                else {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, "SAL$WinCtx", mhItem);
                }
            }
            else {
                
                // This branch covers window hosts: this is the base for every case below.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);

                // message structures do not need to get the additional information, but others do
                if (mHostFunc.DataType != Datatype.MessageReturn && mHostFunc.DataType != Datatype.AnyMenu) {
                    //  Must add another stack push if its inside a GeneralWindow
                    if (mHostFunc.ParentSymbol != null && mHostFunc.ParentSymbol.DataType == Datatype.GeneralWindow) 
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class " +
                            Utils.GetInterfaceName(mHostFunc.ParentSymbol.FullName) + " " +
                            mHostFunc.ParentSymbol.FullName + "::SAL$myRoot", mhItem);
                    }

                    // For non-message, non-menu hosts, SalWindows.GetWindowItem is applied to
                    // this, or to the SAL$myRoot of a GeneralWindow parent.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                        "class " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalWindow " +
                        Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalWindows::GetWindowItem(class " +
                        Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalWindow)", mhItem);

                    
                }
                else {
                    if (mHostFunc.ParentSymbol != null) {
                        // For message or menu hosts, a control that is not a GUI class and not a
                        // grid passes either the SAL$myRoot of its nearest GUI class ancestor cast
                        // to ISalWindow, or, for column types or when there is no ancestor, its
                        // own field.
                        if ((mHostFunc.ParentSymbol.DataType.IsControl) &&
                            (mHostFunc.ParentSymbol.SymbolType != SymbolType.GUIClassSymbol) &&
                            (!mHostFunc.ParentSymbol.DataType.IsGrid)){

                                ISymbol ancGUIclass = Utils.GetParentOfType(mHostFunc, SymbolType.GUIClassSymbol);
                                if (ancGUIclass != null)
                                {
                                    if (!mHostFunc.ParentSymbol.DataType.IsDescendantOf(Datatype.Column)) {
                                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class " +
                                            Utils.GetInterfaceName(ancGUIclass.FullName) + " " +
                                            ancGUIclass.FullName +
                                            "::SAL$myRoot", mhItem);

                                        //must cast to winowinterface
                                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Castclass, Utils.GetIL(RuntimeAssembly.Windows) +
                                            "Elmerio.TD.Runtime.Windows.ISalWindow", mhItem);
                                        return;
                                    }
                                }
                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld,
                                    mHostFunc.ParentSymbol.TrueInheritedClass + " " +
                                    mHostFunc.ParentSymbol.FullName , mhItem);
                                return;
                        }
                    }

                    //  Must add another stack push if its inside a GeneralWindow
                    if (mHostFunc.ParentSymbol != null && mHostFunc.ParentSymbol.DataType == Datatype.GeneralWindow){

                        // Otherwise this is passed, or the SAL$myRoot of a GeneralWindow parent.
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class " +
                            Utils.GetInterfaceName(mHostFunc.ParentSymbol.FullName) + " " +
                            mHostFunc.ParentSymbol.FullName + "::SAL$myRoot", mhItem);
                    }
                }
            }
        }

        private void EmitContextLoad()
        {
            // Pushes the lookup object, and sometimes the window, and then builds a SalContext
            // whose constructor arity matches what was pushed. The separate-frame branch comes
            // first, so a separate-frame message host never sets bMsgReturnCtx.
            bool bMsgReturnCtx = false;
            // called at end of argument list for cur fcn (which we know to have, due to number of arguments)
            // pointer in last argument

            // cases:
            // message return:  not a member function; need to retrieve root and object, create custom window and ploink into a context
            // class member:  use default (arg0)
            // everything else: use last argument..

            if (mHostFunc is IFunctionSymbol && (mHostFunc as IFunctionSymbol).SeparateVars) {
                // Not using args in this case (buffers what's passed in)
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_0, mhItem);
                // A top-level separate-frame host adds a window: SAL$WinCtx, or null when
                // compiling a Library or WebService. The final branch then calls the two-argument
                // constructor.
                if (mHostFunc.ParentSymbol == null) {
                    if (CompilationContext.CompileTarget != CompileTarget.Library &&
                        CompilationContext.CompileTarget != CompileTarget.WebService)
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, "SAL$WinCtx", mhItem);
                    else
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldnull, mhItem);
                }
            }
            else if (mIsNamedMenuHost) {
                // this comes in two forms:
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                // Named menus reuse the same ParentForm logic as EmitWinContextArgLoad.
                IMenuSymbol menuSym = NamedMenuContainer;
                if (menuSym.IsNamedCtxMenu) {
                    // windows type
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class " +
                        Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalParentWindow " +
                        Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalContextMenu::get_ParentForm()", mhItem);
                }
                else {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance object " +
                        "[Elmerio.TD.Runtime.Wpf.Emulation]Elmerio.TD.Runtime.Wpf.Emulation.ImageMenuItem::get_ParentForm()", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Castclass, Utils.GetIL(RuntimeAssembly.Windows) +
                        "Elmerio.TD.Runtime.Windows.ISalWindow", mhItem);
                }
            }
            else if (mHostFunc.ParentSymbol != null) {
                // A member function's lookup is this. A control directly inside a window or grid
                // loads its own field instead.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);

                if ((mHostFunc.ParentSymbol.DataType.IsControl)
                    && (mHostFunc.ParentSymbol.DataType != Datatype.ParentGrid)
                   && (mHostFunc.ParentSymbol.ParentSymbol != null)
                   && (mHostFunc.ParentSymbol.ParentSymbol.SymbolType == SymbolType.WindowSymbol ||
                        mHostFunc.ParentSymbol.ParentSymbol.DataType.IsGrid))
                {
                    //  Control within window - passed by default
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld,
                        mHostFunc.ParentSymbol.TrueInheritedClass + " " + mHostFunc.ParentSymbol.FullName, mhItem);
                }
               
            }
            else if (mHostFunc.DataType == Datatype.MessageReturn) {
                // A message-return host pushes nothing here; the whole context is built below.
                bMsgReturnCtx = true;
            }
            else {
                // A top-level function passes its incoming window context as the lookup.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, "SAL$WinCtx", mhItem);
            }

            // The message-return context takes null lookup, null window, and the module of the
            // application's global class, obtained through a type token.
            if (bMsgReturnCtx) {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldnull, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldnull, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldtoken, "'" + CompilationContext.AppNamespace + "'." + CompilationContext.SalGlobalClass, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                    "class [mscorlib]System.Type [mscorlib]System.Type::GetTypeFromHandle(valuetype [mscorlib]System.RuntimeTypeHandle)", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt,
                    "instance class [mscorlib]System.Reflection.Module [mscorlib]System.Type::get_Module()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj,
                    "instance void [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalContext::.ctor(class " +
                    "[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.IVariableLookup, class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.IVarLookupWindow phWndItem, class [mscorlib]System.Reflection.Module pcxtModule)", mhItem);
            }
            else if (mHostFunc.ParentSymbol != null && mHostFunc.ParentSymbol.SymbolType == SymbolType.ClassSymbol
                        && CompilationContext.CompileTarget != CompileTarget.Library && CompilationContext.CompileTarget != CompileTarget.WebService) {

                //if the call is made from a class method, we need to use the window from
                // the requesting object
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, "SAL$WinCtx", mhItem);
                // A class member outside Library and WebService targets adds SAL$WinCtx as the
                // window, for the two-argument constructor.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj,
                    "instance void [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalContext::.ctor(class " +
                    "[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.IVariableLookup, class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.IVarLookupWindow phWndItem)", mhItem);
            }

            else if (mHostFunc.ParentSymbol != null) {
                // Other member hosts pushed only the lookup, so the one-argument constructor is
                // used.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj,
                    "instance void [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalContext::.ctor(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.IVariableLookup)", mhItem);
            }
            else {
                // The remaining hosts pushed a lookup and a window, so the two-argument
                // constructor is used.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj,
                    "instance void [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalContext::.ctor(class " +
                    "[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.IVariableLookup, class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.IVarLookupWindow phWndItem)", mhItem);
            
            }
        }

        private string BuildArgList(int startArg)
        {
            // Builds the comma-separated parameter types for the call text from mArgInfo,
            // including a trailing Context formal. It then appends the window and exception
            // parameters, so the signature matches exactly what EmitArgLoad pushed.
            StringBuilder argList = new StringBuilder();
            //   Ok now build actual arglist for compiler to test and to produce proper function call
            for (int i = startArg; i < mArgInfo.Count; i++)
            {
                // The separator goes before every entry except the first, which is startArg, not
                // 0.
                if (i > startArg) {
                    argList.Append(", ");
                }

                FcnArgInfo argInfo = mArgInfo[i];
                // A typed array (not the late-bound Array type) with a reference actual takes its
                // type from the actual's class name. Object and ObjectNative element types use
                // that class name as is.
                if (argInfo.ArgType.IsArray && argInfo.ArgType != Datatype.Array && mcArgs[i].Singleton is Reference)
                {
                    // Explicit Array types follow naming convention - and can only be declared on scalar types:
                    // Late-bound arrays just pass array
                    Expression expr = mcArgs[i];
                    // For Object, Enumeration and ComProxy formals, the formal's class name is
                    // used when present, else the generic object type.
                    if (argInfo.ArgType.IsObject) {
                        argList.Append((expr.Singleton as Reference).ClassName);
                    }
                    else if (argInfo.ArgType.ElementType == Datatype.ObjectNative) {
                        argList.Append((expr.Singleton as Reference).ClassName);
                    }
                    else {
                        argList.Append(argInfo.ArgType.ToILString((expr.Singleton as Reference).ClassName, true));  // expr as array type
                    }
                }

                else if (argInfo.ArgType == Datatype.Object || argInfo.ArgType == Datatype.Enumeration || argInfo.ArgType == Datatype.ComProxy) {
                    // Do any needed Object arg conversions
                    if (argInfo.ClassName != "")
                        argList.Append(argInfo.ClassName);
                    else
                        argList.Append(Datatype.Object.ToILString(""));
                }

                else if (argInfo.ArgType == Datatype.ObjectNative){
                    if (argInfo.ClassName != "")
                        argList.Append(argInfo.ClassName);
                    else
                        argList.Append(Datatype.ObjectNative.ToILString(""));
                }

                else if (argInfo.ArgType == Datatype.AnyNumNative) {
                    // AnyNumNative becomes DecimalNative for Decimal actuals and LongNative for
                    // everything else.
                    if ((mcArgs[i].ConvertedType == Datatype.Decimal) || (mcArgs[i].ConvertedType == Datatype.DecimalNative)) {
                        argList.Append(Datatype.DecimalNative.ToILString(""));
                    }
                    else {
                        argList.Append(Datatype.LongNative.ToILString(""));
                    }
                }
                else if (argInfo.ArgType == Datatype.Array) {
                    // The late-bound Array type becomes System.Array when the actual is an array
                    // of ObjectNative.
                    if (mcArgs[i].ConvertedType.IsArray  && mcArgs[i].ConvertedType.ElementType == Datatype.ObjectNative) {
                        argList.Append("class [mscorlib]System.Array");
                    }
                    else {
                        argList.Append(argInfo.ArgType.ToILString(""));
                    }

                }
                else if (argInfo.ArgType == Datatype.StringOrBinary) {
                    // String-like actuals (String, TextBoxString, ColumnString, Multiline,
                    // RichTextBox) select the String overload; any other actual selects Binary.
                    if ((mcArgs[i].ConvertedType == Datatype.String) || (mcArgs[i].ConvertedType == Datatype.TextBoxString) ||
                        (mcArgs[i].ConvertedType == Datatype.ColumnString) || (mcArgs[i].ConvertedType == Datatype.Multiline) ||
                        (mcArgs[i].ConvertedType == Datatype.RichTextBox)) {
                        argList.Append(Datatype.String.ToILString(""));
                    }
                    else {
                        argList.Append(Datatype.Binary.ToILString(""));
                    }
                }
                else {
                    argList.Append(argInfo.ArgType.ToILString(""));
                }

                // By-ref parameters get "&", matching the address pushed by EmitArgLoadByRef.
                if (argInfo.IsByRef) {
                    argList.Append( "&");
                }
            }

            // The length check keeps the list from starting with a comma when these are the only
            // parameters.
            if (mArgInfo.NeedsWincontextArg) {
                if (argList.Length != 0) {
                    argList.Append(", ");
                }
                argList.Append( Datatype.AnyWindow.ToILString(""));
            }

            if (mUseSqlExceptionArg) {
                if (argList.Length != 0) {
                    argList.Append(", ");
                }
                argList.Append( Datatype.Boolean.ToILString(""));
            }

            return argList.ToString();
        }

        private void EmitArgGetBuffers(int startArg)
        {
            // After the call, copies each two-way buffer back into the variable that was passed,
            // converting from the buffer type to the variable's type.
            int i;
            Reference mActual;
            ArgBufferNames bufferNames = new ArgBufferNames();

            // note that this is called from any argument list location

            // Emit code to recover buffered variable to the proper location (which varies)
            for (i = startArg; i < mcArgs.Count; i++)
            {
                // One-way buffers take their name, as in EmitArgLoadByRef, but are skipped,
                // because the callee's value is never written back. NeedsByRefObjectBuffering
                // marks the this-pointer, function-call results and COM proxies as one-way.
                if (mArgInfo[i].IsByRef && mArgInfo[i].IsBuffered)
                {
                    Datatype bufType = mArgInfo[i].ArgType;
                    string bufferName;

                    string bufTypeClass = mArgInfo[i].ClassName;
                    // The name is requested before the one-way test, so each buffered argument
                    // asks for a name in the same order as during loading.
                    bufferName = bufferNames.GetBufferVarName(bufType, ref bufTypeClass);
                    if (mArgInfo[i].IsBufferedOneWay) {
                        continue;
                    }
                    
                    // For a window control, the control reference and then the buffer are loaded,
                    // and EmitTypeConversionGet does the rest.
                    if (IsBufferedWindow(mcArgs[i])) {
                        (mcArgs[i].Singleton as Reference).EmitLoad(false, false);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, bufferName, mhItem);
                        mcArgs[i].EmitTypeConversionGet(bufType);
                    }
                    else if (mArgInfo[i].ArgType == Datatype.ObjectNative && mArgInfo[i].ClassName == "") {
                        // easy case: Non-boxed (primitive) types do not require re-assignment.
                        // other cases require re-assignment
                        if (!mcArgs[i].ConvertedType.IsReferenceType) {
                            (mcArgs[i].Singleton as Reference).EmitScopeSwitchesLoads(false);
                            // An ObjectAny buffer is copied back only when the actual is a value
                            // type, by reloading its scopes, converting the buffer and storing.
                            // Reference types get no copy-back.
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, bufferName, mhItem);
                            mcArgs[i].EmitTypeConversionGet(bufType);
                            (mcArgs[i].Singleton as Reference).EmitStore();
                        }
                    }
                    else {
                        // The general case reloads the target's scopes and then stores the
                        // converted buffer into the actual reference.
                        mActual = mcArgs[i].Singleton as Reference;
                        // ObjectAny has resulted in a buffered class - in which case we must store it in the correct variable
                        mActual.EmitScopeSwitchesLoads(false);
                        // Message parameters are reached through SalWindows.get_LastWinMsg.
                        if (mActual.ConvertedReferenceType == Reference.ConvertedRefType.MessageParameter) {
                            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
                                "class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs " +
                                Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalWindows::get_LastWinMsg()", mhItem);
                        }
                        else if (mActual.ConvertedReferenceType == Reference.ConvertedRefType.FunctionByRefParameter) {
                            // A by-ref parameter of the host itself, when the host has no separate
                            // frame and the type is Decimal, Object or Boolean, is loaded with its
                            // first flag set before the buffer.
                            if (!HostFunctionSepVars && (mActual.ConvertedType == Datatype.Decimal || mActual.ConvertedType == Datatype.Object
                                || mActual.ConvertedType == Datatype.Boolean)) {
                                mActual.EmitLoad(true, false);
                            }
                        }
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, bufferName, mhItem);
                        // Static property calls convert the buffer type straight to the actual's
                        // type instead of going through EmitTypeConversionGet.
                        if (mActual.ConvertedReferenceType != Reference.ConvertedRefType.StaticPropertyCall) {
                            mcArgs[i].EmitTypeConversionGet(bufType);
                        }
                        else {
                            // static property call: convert directly
                            bufType.EmitTypeConversion(mcArgs[i].ConvertedType, mhItem);
                        }
                        //if we assign two different objects, set the new type
                        if ((bufType == Datatype.Object) && (mcArgs[i].ConvertedType == Datatype.Object) &&
                            !mcArgs[i].IsArrayElement) {
                            // An Object buffer of a different class is cast back to the actual's
                            // class before the store; array elements skip this cast.
                            if (mArgInfo[i].ClassName != mcArgs[i].ConvertedClass) {
                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Castclass, mcArgs[i].ConvertedClass, mhItem);
                            }
                            
                        }
                        mActual.EmitStore();
                    }
                }
            }
        }

        /// <summary>
        /// Provides debugging output of the object
        /// </summary>
        public override string ToString()
        {
            return FunctionRef.ToString() + "()";
        }

        private bool IsBufferedWindow(Expression expression)
        {
            // A by-ref control of these types (text boxes, columns, combo, check, radio, date-time
            // picker, month calendar, multiline) is always buffered.
            Datatype dt = expression.ConvertedType;
            if ((dt.IsDescendantOf(Datatype.TextBox)) ||
                (expression.ConvertedType.IsDescendantOf(Datatype.Column)) ||
                (expression.ConvertedType == Datatype.ComboBox) ||
                (expression.ConvertedType == Datatype.CheckBox) ||
                (expression.ConvertedType == Datatype.Radio) ||
                (expression.ConvertedType == Datatype.DateTimePicker) ||
                (expression.ConvertedType == Datatype.MonthCalendar) ||
                (expression.ConvertedType == Datatype.Multiline)) {
                // Datatype of reference or buffered var is incompatible type
                return true;
            }

            return false;
        }

        private bool IsBufferedVariableRef(Datatype varType, Datatype argType)
        {
            // Decimal variables are buffered for Long, LongNative, Integer and Boolean formals.
            // For example, a Decimal passed to a Long formal returns true.
            if (varType == Datatype.Decimal) {
                if ((argType == Datatype.Long) || (argType == Datatype.LongNative) || (argType == Datatype.Integer)
                    || (argType == Datatype.Boolean)) {
                    return true;
                }
            }

            else if (varType.IsArray && varType.ElementType != Datatype.ObjectNative) {
                // Conversion only okay to same type of array
                if (!argType.ElementTypeEquals(Datatype.String) && !argType.ElementTypeEquals(Datatype.Decimal)
                    && !argType.ElementTypeEquals(Datatype.Date) && !argType.ElementTypeEquals(Datatype.Boolean)
                    && !argType.ElementTypeEquals(Datatype.LongString) && !argType.ElementTypeEquals(Datatype.DataObject)
                    && !argType.ElementTypeEquals(Datatype.Query) && !argType.ElementTypeEquals(Datatype.Object)
                    && !argType.ElementTypeEquals(Datatype.Connection) && !argType.ElementTypeEquals(Datatype.FileHandle)) {
                    // A typed array whose element type is not ObjectNative is buffered unless the
                    // formal's element type is one of the ten listed types.
                    return true;
                }
            }

            else if (varType == Datatype.Boolean) {
                // Boolean variables are buffered for numeric and AnyNum formals.
                if (argType.IsNumeric || argType == Datatype.AnyNum) {
                    return true;
                }
            }
            else if (varType == Datatype.MessageParam) {
                // MessageParam variables are always buffered, whatever the formal type.
                return true;
            }
            return false;
        }
    }
}
