/*
 * Declares the native callback in Seneo.dll that receives debugger stops, with strings marshalled
 * as Unicode; the returned pointer goes unused by the caller.
 */
using System;
using System.Runtime.InteropServices;


namespace Elmerio.TD.Compiler.Debugger
{
    public class SeneoCallBack
    {
        
        [DllImport("Seneo.dll", CharSet = CharSet.Unicode)]
        public static extern IntPtr SalDebuggerStopCallBack(string[] Errors, int nErrors, string VariableName, string psFile, int stopReason, int hItemLow, int hItemHigh);

    }
}
