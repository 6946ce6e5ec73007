/*
 * Carries what a UI needs when the debugger stops: the stop reason, an error list, and where
 * execution stopped. The location is read at construction from the debugger's active thread, as a
 * file name, a line (hItemLow) and a column (hItemHigh). The second constructor also records a
 * variable name. File, position and variable name stay settable afterwards.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Microsoft.Samples.Debugging.CorDebug;

namespace Elmerio.TD.Compiler.Debugger
{
    public class DebuggerStoppedEventArgs : EventArgs
    {
        List<string> errors;

        string file;
        int hItemLow;
        int hItemHigh;

        StopReason stopReason;

        string variableName;

        public DebuggerStoppedEventArgs(TDDebugger debugger, StopReason stopReason, List<string> errors)
        {
            this.stopReason = stopReason;
            this.errors = errors;

            // Any exception while reading the active thread's position is caught and ignored. File
            // is then left null and both numbers zero.
            try
            {
                Microsoft.Samples.Debugging.MdbgEngine.MDbgThread thread = debugger.ActiveProcess.Threads.Active;
                Microsoft.Samples.Debugging.MdbgEngine.MDbgSourcePosition position = thread.CurrentSourcePosition;

                // With no source position, the file becomes an empty string rather than null, and
                // the line and column are zero.
                if (position != null)
                {
                    // Only the file name is kept, so "dir/main.td" becomes "main.td".
                    this.file = Path.GetFileName(position.Path);
                    this.hItemLow = position.StartLine;
                    // hItemHigh holds the start column, not a second line number.
                    this.hItemHigh = position.StartColumn;
                }
                else
                {
                    this.file = "";
                    this.hItemLow = 0;
                    this.hItemHigh = 0;
                }
            }
            catch
            {
            }
        }

        public DebuggerStoppedEventArgs(TDDebugger debugger, StopReason stopReason, List<string> errors, string variableName)
            : this(debugger, stopReason, errors)
        {
            this.variableName = variableName;
        }

        public List<string> Errors { get { return errors; } }
        public string File { get { return this.file; } set { this.file = value; } }
        public int HItemLow { get { return this.hItemLow; } set { this.hItemLow = value; } }
        public int HItemHigh { get { return this.hItemHigh; } set { this.hItemHigh = value; } }
        public StopReason StopReason { get { return this.stopReason; } }
        public string VariableName { get { return this.variableName; } set { this.variableName = value; } }
    }
}
