
/*
 * Shared enumerations the compiler uses for runtime assemblies, .NET targets, token data kinds,
 * operators, statement kinds, try/catch steps and scope switches. Several enums give one value
 * more than one name, so those names compare equal, and Enum.ToString on such a value may return
 * any of its names. A switch cannot have case labels for two names of one value, because they are
 * duplicate constants.
 */
namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// Members are numbered from 0 in order, so Common is the default. The aliases below add no new
    /// values: for example, Wpf and Emulation are both Forms, 2.
    /// </summary>
    public enum RuntimeAssembly 
    {
        Common,
        Database,
        Forms,
        Mail,
        NumberDate,
        Report,
        System, 
        Windows,
        WindowsAPI,
        WindowsCS,
        WPF,
        Automation,
        // The names the assembly tables and the DOM use for the members above.
        Emulation = Forms,
        SalWinAPI = WindowsAPI,
        CompilerLinked = WindowsCS,
        WinSupport = Windows,
        Win = Windows,
        TD = Windows,
        SalCore = System,
        Wpf = Forms
    }

    public enum NetRuntimeTarget
    {
        V_20,
        V_40,
        V_4,
        /// <summary>
        /// FourX shares the value of V_4, 2, while V_40 is a distinct value, 1.
        /// </summary>
        FourX = V_4
    }

    public enum WPFApplicationType
    {
        Desktop,
        Browser,
        /// <summary>
        /// Normal equals Desktop, 0, which is also the default value of this enum.
        /// </summary>
        Normal = Desktop
    }

    public enum TokenDataType
    {
        /// <summary>
        /// TokenDataNone is 0, the default for an unset TokenDataType.
        /// </summary>
        TokenDataNone,
        TokenDatastring,
        TokenDataint,
        TokenDataDecimal,
        TokenDataHex,
        TokenDataDate,
        TokenDataFloat
    }

    /// <summary>
    /// The operators are numbered from 1; default(OperatorType), 0, is OpNone.
    /// </summary>
    public enum OperatorType 
    {
        OpNone = 0,
        OpMultiply = 1,
        OpDivide,
        OpAdd,
        OpSub,
        OpUnaryMinus,
        OpBitAnd,
        OpBitOr,
        OpAnd,
        OpOr,
        OpNot,
        OpConcat,
        OpEquals,
        OpNotEquals,
        OpLessThan,
        OpGreaterThan,
        OpLTEquals,
        OpGTEquals,
        /// <summary>
        /// OpUnaryPlus comes after the comparisons, so it is 18 rather than sitting next to
        /// OpUnaryMinus, 5.
        /// </summary>
        OpUnaryPlus,
        OpNew
    }

    /// <summary>
    /// The statement kinds start at 1; a zero-initialised StatementType is None, no statement.
    /// </summary>
    public enum StatementType
    {
        StateCall = 1,
        StateSet,
        StateWhile,
        StateLoop,
        StateIf,
        StateElse,
        StateElseIf,
        StateBreak,
        StateWhen,
        StateReturn,
        StateSelect,
        StateCase,
        StateDefault,
        StateOn,
        StateComment,
        /// <summary>
        /// StateError, 16, has no alias below.
        /// </summary>
        StateError,
        StateWhenException,
        StateEndException,
        StateReThrow,
        // Kinds only the DOM uses: constant values, blocks and lines that emit no statement.
        None = 0,
        /// <summary>
        /// Starting at 100 keeps these apart from the statement kinds, which end at StateReThrow,
        /// 19. AdjustStack follows as 101, up to TryStatement, 108.
        /// </summary>
        ConstantAssign = 100,
        AdjustStack,
        Assignment,
        ExitCatch,
        ExitTry,
        Expression,
        Goto,
        NonTerminalCode,
        TryStatement,
        // The DOM's and the debugger's names for the kinds above.
        Call = StateCall,
        Set = StateSet,
        While = StateWhile,
        Loop = StateLoop,
        If = StateIf,
        Else = StateElse,
        ElseIf = StateElseIf,
        Break = StateBreak,
        /// <summary>
        /// SqlCatch names the value of StateWhen, 9.
        /// </summary>
        SqlCatch = StateWhen,
        Return = StateReturn,
        Select = StateSelect,
        Case = StateCase,
        Default = StateDefault,
        On = StateOn,
        Comment = StateComment,
        WhenCatch = StateWhenException,
        EndCatch = StateEndException,
        RethrowCatch = StateReThrow
    }

    public enum TryCatchAction
    {
        /// <summary>
        /// BeginTry is 0 and the default.
        /// </summary>
        BeginTry,
        BeginCatch,
        EndTryCatch
    }

    public enum ScopeSwitchType
    {
        /// <summary>
        /// Members carry no explicit values, so each one's value is its position counted from
        /// ToDirectForm, 0. Inserting a member renumbers every member after it.
        /// </summary>
        ToDirectForm,
        ToRemoteForm,
        ToDirectMDI,
        ToMDIChild,
        ToRemoteMDI,
        ToActiveMDIChild,  
        ToGlobal,
        ToLinkedGridForm,
        ToContextForm,
        ToContextItem,
        ToObject,
        ToGlobalObject,
        ToLocalObject,
        ToArrayElement,      
        ToArrayElementObject,
        ToArrayElementObjectNative,
        ToArgument,
        ToRefArgument,
        ToLateLookup,
        ToProperty,
        ToQualifiedReference,
        ToFunctionCall,
        ToDynamicColumn,
        ToMessageDirect,
        ToMessageIndirect,
        ToMessageEmbedded,
        // Steps named by the DOM's FindItem and the keywords: Reference.EmitScopeLoad emits them.
        PushOn,
        ToEnum,
        ParentType,
        ParentObject,
        Parent,
        This,
        Field,
        DirectField,
        Class,
        EmbeddedClass,
        Delegate,
        DelegateScoped,
        ExtentParent,
        Message,
        MDIToForm,
        Scoped,
        StaticOrFormClass,
        FunctionParameter,
        ByValFunctionParameter,
        ByRefFunctionParameter,
        FunctionLocalVariable,
        LoadConstantAddress,
        /// <summary>
        /// Enum.Parse without ignoreCase must be given cast in lower case.
        /// </summary>
        cast
    }
 
}
