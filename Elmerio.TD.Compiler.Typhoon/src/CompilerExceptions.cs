using System;

namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// Base of the exceptions ErrorEngine throws for an error above Warning; the phase that catches
    /// it reads why it failed and how badly.
    /// </summary>
    public abstract class CompilePhaseException : Exception
    {
        protected CompilePhaseException(ErrorCode code, ErrorSeverity severity, string itemName)
            : base(code.ToString() + (string.IsNullOrEmpty(itemName) ? "" : ": " + itemName))
        {
            FailureReason = code;
            FailureSeverity = severity;
            ErrorItem = itemName;
        }

        public ErrorCode FailureReason { get; private set; }
        public ErrorSeverity FailureSeverity { get; private set; }
        public string ErrorItem { get; private set; }
    }

    public class LoadException : CompilePhaseException
    {
        public LoadException(ErrorCode code, ErrorSeverity severity, string itemName) : base(code, severity, itemName) { }
    }

    public class AnalyzeException : CompilePhaseException
    {
        public AnalyzeException(ErrorCode code, ErrorSeverity severity, string itemName) : base(code, severity, itemName) { }
    }

    public class EmitException : CompilePhaseException
    {
        public EmitException(ErrorCode code, ErrorSeverity severity, string itemName) : base(code, severity, itemName) { }
    }

    /// <summary>
    /// The symbol import schema or a symbol document failed validation.
    /// </summary>
    public class SymbolImportException : Exception
    {
        public SymbolImportException(string message) : base(message) { }
    }
}
