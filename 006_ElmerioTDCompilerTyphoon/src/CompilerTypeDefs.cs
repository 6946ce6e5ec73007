using Elmerio.TD.Compiler.Typhoon.Internal;

namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// No explicit values are given, so inserting a member in the middle renumbers every member
    /// after it.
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
        Automation
    }

    /// <summary>
    /// The values follow declaration order: V_20 = 0, V_40 = 1, V_4 = 2. Adding or reordering
    /// members changes the number stored for each target.
    /// </summary>
    public enum NetRuntimeTarget
    {
        V_20,
        V_40,
        V_4
    }

    public enum WPFApplicationType
    {
        Desktop,
        Browser
    }

    /// <summary>
    /// TokenDataNone is 0, so default(TokenDataType) is TokenDataNone.
    /// </summary>
    public enum TokenDataType
    {
        TokenDataNone,
        TokenDatastring,
        TokenDataint,
        TokenDataDecimal,
        TokenDataHex,
        TokenDataDate,
        TokenDataFloat
    }

    /// <summary>
    /// Numbering starts at 1, so default(OperatorType), which is 0, matches no named operator.
    /// </summary>
    public enum OperatorType 
    {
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
        OpUnaryPlus,
        OpNew
    }

    /// <summary>
    /// This also starts at 1, so a zero-initialised StatementType is not a valid statement kind.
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
        StateError,
        StateWhenException,
        StateEndException,
        StateReThrow
    }

    /// <summary>
    /// The members follow the order of a try block: begin try, begin catch, then end.
    /// </summary>
    public enum TryCatchAction
    {
        BeginTry,
        BeginCatch,
        EndTryCatch
    }

    /// <summary>
    /// The values are implicit from 0, so inserting a member renumbers every member after it.
    /// </summary>
    public enum ScopeSwitchType
    {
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
        ToMessageEmbedded       
    }
 
}
