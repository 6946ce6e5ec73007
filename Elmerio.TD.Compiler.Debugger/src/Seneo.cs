/*
 * Forwards a debugger stop to the native callback, passing the stop reason as its integer value
 * and all other arguments unchanged.
 */
namespace Elmerio.TD.Compiler.Debugger
{
    public class Seneo
    {

        public static void DebuggerStop(string[] Errors, int nErrors, string VariableName, string sFile, StopReason eStopReason, int hItemLow, int hItemHigh)
        {
            SeneoCallBack.SalDebuggerStopCallBack(Errors, nErrors, VariableName, sFile, (int)eStopReason, hItemLow, hItemHigh);
        }

    }
}
