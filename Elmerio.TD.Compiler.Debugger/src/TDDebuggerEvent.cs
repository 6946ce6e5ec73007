/*
 * Handles a debugger-stopped event by copying its error collection into a string array and passing
 * it, with the event's other fields, to Seneo.DebuggerStop.
 */
namespace Elmerio.TD.Compiler.Debugger
{
    public class TDDebuggerEvent
    {
        public void TDDebugger_DebuggerStopped(object sender, DebuggerStoppedEventArgs eventArgs)
        {
            int nErrors = eventArgs.Errors.Count;
            // The native side takes a plain array plus its length, sized here from Count.
            string[] errorArray = new string[nErrors];

            int n = 0;
            foreach(string sError in eventArgs.Errors)
            {
                errorArray[n] = sError;
                n++;
            }

            Seneo.DebuggerStop(errorArray, nErrors, eventArgs.VariableName, eventArgs.File, eventArgs.StopReason, eventArgs.HItemLow, eventArgs.HItemHigh);
        }
    }
}
