using System;
using Elmerio.Framework;

namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// Codes are grouped by value: the low range covers parser, load, analysis and emission
    /// diagnostics, 500 to 512 cover constructs marked Temp, and 1000 and up use upper-case names.
    /// Several names share one value, so converting a code back to its name does not always give
    /// the name it was raised with. Existing values should stay fixed, since a number can only be
    /// mapped back to its meaning while it keeps the same value.
    /// </summary>
    public enum ErrorCode
    {
        ClassSymbolNotFound=1,
        SyntaxError=2,
        ParserErrMissingParen=3,
        ParserErrLeftExpNotRef=4,
        ParserErrMissingEQIn=5,
        ParserErrExtraTokens=6,
        ParserErrMissingOperand=7,
        ParserErrMissingCloseBrack=8,
        ParserErrMissingIntegerAfterPound=9,
        ParserErrMissingIDInRef=10,
        ParserErrMissingDot=11,
        ParserErrMisc=12,
        CompileUnsupportedReference=13,
        CompileReferenceUnknown=15,

        CompileNoReturnValueSpecified=16,
        CompileIllegalTypeInteraction=17,
        CompileWrongNumberOfArguments=18,
        CompileNonReferencePassedByRef=19,
        CompileInvalidConstantType=20,
        CompileInvalidConstantRef=21,
        CompileInvalidConcat=22,
        CompileNumericRequired=23,
        CompileIllegalComparison=24,
        CompileInvalidAssignment=25,
        CompileInvalidArgType=26,
        CompileUnsupportedSalFcn=27,
        CompileMustQualifyRef=28,
        CompileUndefinedFunction=29,
        BranchElseNoMatchingIf=30,
        BranchBreakWithNoLoop=31,
        BranchBreakWithNoLoopForLabel=30,
        BranchCaseWithNoSelect=31,
        CompileUnknownMessage=32,
        CompileMsgNotSupported=33,
        CompileDuplicateMessage=35,
        CompileMsgNotNumeric=36,
        CompileInvalidReturnValue=37,
        CompileReturnFromMenu=38,

        /// <summary>
        /// The numbering runs on from the compile group without a gap, so load, internal and emit
        /// codes are told apart by name, not by range.
        /// </summary>
        InternalExceptionThrown=39,
        CompileNoLooseHandles=40,
        CompilePropertyConvertErr=41,
        LoadSymbolsTooManyClasses=42,
        LoadSymbolsIllegalParent=43,
        CompileBadMsgConstant=44,
        CompileIllegalSendClsMsgLocation=45,
        CompileMsgNotInherited=46,
        CompileMsgInheritedTooMuch=47,
        CompileNoRenamingEmbedded=48,
        CompileBadEmbedRef=49,
        CompileBoolInBitOperation=50,
        LoadInvalidArrayDimension=51,
        LoadBadDynamicArray=52,
        CompileInvalidNumber=53,
        CompileAssemblyStartsNumeric=54,
        CompileAssemblyInvalidChar=55,
        CompileIllegalIdentifier=56,
        CompileAssigningNullToFile=57,
        CompilePicTabsNotAllowed=58,
        CompileInvalidInitialValue=59,
        CompileIncorrectInitialValue=60,
        CompileQuestWindowNotAllowed=61,
        CompileIllegalSendClsMsgClsParam=62,
        CompileIllegalSendClsMsgParamType=63,
        CompileInvalidClassName=64,
        CompileResourceNotFound=65, 
        CompileResourceWrongFormat=66  ,
        CompileResourceXamlBad=67  ,
        CompileInvalidInternalPic=68,
        CompileChildControlNotFound=69,
        CompileInvalidNamedMenu=70,
        CompileDuplicateSymbol=71,
        CompileDuplicateExtSymbol = 72,
        LoadFailedInitializeInheritance=73,
        LoadMissingExternalClassInheritance=74,
        LoadFailedLoadClassLinks=75,
        LoadFailedLoadSymbols=76,
        LoadFailedLoadEmbeddedLinks=77,
        LoadFailedInheritProperties=78,

        /// <summary>
        /// Emission failures follow the load failures directly, from 79 through 84.
        /// </summary>
        EmitFailedILEmission = 79,
        EmitFailedXAMLEmission=80,
        EmitFailedXAMLSave=81,
        EmitFailedResourceGeneration = 82,
        EmitBadXaml=83,
        EmitCantDeleteXamlFolder=84,

        CompilePropertyBadFont=85,
        CompilePropertyBadFontEnhance=86,
        CompileBaseClassNotImplemented=87,
        CompileDeprecatedFunction=88,
        CompileDeprecatedProperty=89,
        CompileNoWMMessages=90,
        CompileInvalidFontSpecified=91,

        CompileBadMessage=92,
        EmitCantCreateTempDir=93,
        CompileNoFormsInLibary=94,

        CompileInvalidDateTime=95,
        CompileByRefControl=96,

        CompileBadElseElseIf=97,

        SymbolLoadFromResource=98,
        SymbolLoadFromFile=99,
        SymbolResourceException=100,
        SymbolResourceIsNotString=101,
        SymbolValidation=102,
        CompileNoHwndInLibs=103,
        CompileNoHwndAssignment=104,
        CompileBadTabSetup=105,
        CompileNoGUIBuildSetting=106,
        NoActiveXFunctions=107,

        CompileNoExternClassMsgNamed=108,
        CompileNoExternClassMessages=109,
        CompileCircularDependencies=110,
        CompileNoCaseCallingFcn=111,
        EmitCantReplaceAXL=112,
        /// <summary>
        /// PEVerifySuccess is listed as an ErrorCode even though it reports success, so not every
        /// code marks a failure.
        /// </summary>
        PEVerifyError=113,
        PEVerifySuccess=114,
        CompileMultipleControlInherit=115,
        CompileMismatchingAccessLevel = 116,
        InvalidVersionResource=117,
        CompileMismatchingArgAccessLevel = 118,
        CompileInvalidIndentedCode=119,
        CompileIllegalClassQualifier=120,
        CompileIllegalClassQualifierInGblFcn=121,
        CompileWhenExceptionFollowedByWhen=122,
        CompileWhenExceptionNoTryBlock=123,
        CompileWhenExceptionTryBlockNoEnd=124,
        CompileNoWhenExceptionForReThrow=125,
         CompileEndExceptionNoWhen = 126,
        CompileNativeArraysOnly1Dim=127,
        CompileNativeArraysNoAltStart=128,
        LoadInvalidAXLFormat=129,

        CompileInvalidArrayReference = 130,
        CompileIllegalConstructorUsage = 131,
        LoadInvalidClassParent=132,
        CompileNumericLiteralTooBig = 133,
        CompilePropertyNotSupported = 134,
        CompileDuplicateTabPageSymbol = 135,
        CompileWSonlyInWS = 136,
        CompileNoCallingOperations = 137,

        CompileNoSqlConnectOptions = 138,
        CompileNoByRefNullArgs = 139,
        CompileFunctionRequiredForCall=140,
        /// <summary>
        /// This block starts at 500, leaving room for the main numbering to grow below it.
        /// </summary>
        CompileTempNoActiveX=500, 
        CompileTempNoResources = 501, 
        CompileTempNoUnqualifiedRefs = 502, 
        CompileTempNoByrefFields = 503,  
        CompileTempNoMenuRefs = 504, 
        CompileTempNoUnknownControls = 505,
        CompileTempNo4PlusDimArrays = 506,
        CompileTempUnsupportedKeyword = 507,
        CompileTempUnsupportedMilliValue = 508,
        CompileTempExtFcnTypeNotSupported=509,
        CompileTempVisualToolchestClassUnsupported = 510,
        CompileTempClassDatatypeSwitched=511,
        CompileTempNoModalsOnStartup=512,
        /// <summary>
        /// From here on the values start at 1000, apart from the numbered groups above.
        /// </summary>
        UKNOWNERROR=1000,
        DOMPARENT_INVALID=1001,
        DOMSETCURRENT_INVALID=1002,
        DOMCURRENT_INVALID=1003,
        MEMORY=1004,
        PARENT_MISMATCH =1005,
        NOTCODECOMPLETE=1006,
        CONSTANTNULL=1007,
        ILLEGAL_SYMBOL=1008,
        NOCLASSNAME=1009,
        SYNTAXERROR=1010,
        COMPILEREXCEPTION=1011,
        LOADSYMBOLSEXCEPTION=1012,
        EMITEXCEPTION=1013,
        EMITOPEN=1014,
        ASSEMBLE_EXCEPTION=1015,
        ASSEMBLE_ERROR =1016,
        NOPROPERTIES_LIST=1017,
        NOVALUES_LIST=1018,
        CELLTYPE=1019,
        UNKNOWNCELLTYPE=1020,
        ADDTABCONTROLS=1021,
        ADDARRAYDIM=1022,
        WPF_MANIFEST=1023,
        COPYREQUIREDLIBS=1024,
        BUILDCANCELED=1025,
        ATTRIBUTELOOKUP=1026,
        UNSUPPORTED_CLASS=1027,
        UNSUPPORTED_LIB=1028,
        UNSUPPORTED_OBJECTTYPE=1029,
        INVALIDDATATYPE=1030,
        ASSIGNCLASSREFID=1031,
        WINDOWSMENUS_NOTSUPPORTED = 1032,
        UNSUPPORTED_TDLIB = 1033,
        SALSYSTEM_DLL = 1034,
        SYMBOL_FILE_PATH = 1035,
        COM_ACTIVEX_CLASS=1036,
        COM_ACTIVEX_OBJECT = 1037, 
        UPGRADERPT_ANALYZESTRUCT=1038,
        UPGRADERPT_ANALYZECODE=1039,
	    UPGRADERPT_LOADSYMBOLS=1040,
        UPGRADERPT_LOADDOM=1041,
        ID_ILINFO_TEMPEXTFCNTYPEWILLNOP=1042,
        COMPILE_SYMBOL_APP = 1043
    }

    /// <summary>
    /// One entry per code. DefaultSeverity holds the level used when no other level is given, and
    /// IsMigrationIssue marks an entry as a migration issue.
    /// </summary>
    public struct ErrorLookupItem
    {
        public ErrorSeverity DefaultSeverity;
        public string Message;
        public string LongMessage;
        public bool IsMigrationIssue;
    }

    /// <summary>
    /// The values are fixed explicitly, so their order of declaration does not change them.
    /// </summary>
    public enum ErrorPhase
    {
        Load = 0,
        Analyze = 1,
        Emit = 2
    }

    /// <summary>
    /// Each level is one bit, so levels combine as a mask. AllErrors is 4|8|16 = 28 and All is
    /// 1|2|4|8|16 = 31.
    /// </summary>
    [Flags]
    public enum ErrorSeverity
    {
        Info = 1,
        Warning = 2,
        Error = 4,
        SevereError = 8,
        InternalError = 16,
        /// <summary>
        /// Default (32) is a separate bit and is left out of both All and AllErrors.
        /// </summary>
        Default = 32,
        AllErrors = Error | SevereError | InternalError,
        All = Info | Warning | Error | SevereError | InternalError
    }
}  
