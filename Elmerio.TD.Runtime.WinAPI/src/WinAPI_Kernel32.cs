/*
 * Provides a Kernel32-style environment-variable lookup backed by System.Environment, returning
 * the value through a ref parameter and its length as the result.
 */
using System;
using Elmerio.TD.Runtime.SalSystem;

namespace Elmerio.TD.Runtime.WinAPI
{
	/// <summary> 
	/// This class provides the built-in functions for API functions in the Kernel32.dll library.
	/// </summary>
	public class WinAPI_Kernel32
	{
		private WinAPI_Kernel32()
		{
		}

		public static long GetEnvironmentVariableA(string variableName, ref string variableValue, long maxVariableSize)
        {
			// Cleared first, so a null variableName, which makes GetEnvironmentVariable throw,
			// leaves an empty value and a result of 0.
			variableValue = String.Empty;
			long nSize = 0;
            try
            {
				variableValue = System.Environment.GetEnvironmentVariable(variableName);
				if (variableValue == null)
					variableValue = string.Empty;
				nSize = variableValue.Length;
				// The full length is returned even when the value is too long; the value is then
				// cleared, e.g. a 7-character value with maxVariableSize 5 gives an empty string
				// and 7.
				if (variableValue.Length > maxVariableSize)
					variableValue = string.Empty;
			}
            catch(System.ArgumentNullException ex)
            {
				SalTrace.WriteLine("WinAPI_Kernel32", "GetEnvironmentVariableA", ex.Message,  System.Diagnostics.TraceLevel.Error);
			}
			catch(System.Security.SecurityException sex)
            {
				SalTrace.WriteLine("WinAPI_Kernel32", "GetEnvironmentVariableA", sex.Message, System.Diagnostics.TraceLevel.Error);
			}
			return nSize;
        }
	}
}
