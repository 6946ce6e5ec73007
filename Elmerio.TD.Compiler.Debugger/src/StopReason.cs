/*
 * Lists the reasons execution can stop, each with a fixed int value from 0 through 14.
 */
namespace Elmerio.TD.Compiler.Debugger {

    /// <summary>
    /// Each member's number is set explicitly, so reordering the members does not change their
    /// values.
    /// </summary>
    public enum StopReason : int {

        BreakpointHit = 0,


        StepComplete = 1,


        ProcessExited = 2,
        ExceptionThrown = 3,
        UserBreak = 4,
        DebuggerError = 5,


        EvalComplete = 6,


        UserError = 7,


        AttachComplete = 8,


        FileNotFound = 9,
        FirstChanceException = 10,
        FirstChanceUserException = 11,
        ExceptionCaught = 12,
        ModuleLoaded = 13,


        AsyncStop = 14
    }
}
