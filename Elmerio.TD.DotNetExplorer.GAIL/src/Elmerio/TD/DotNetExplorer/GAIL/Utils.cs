/*
 * Static helpers shared by the wrapper classes. They turn .NET names into SAL-safe identifiers and
 * nested display names, and convert values into the runtime's decimal and date types. They also
 * move strings across unmanaged memory, collect files from a directory tree and decide which
 * reflected types class loading leaves out.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using System.Linq;
using System.IO;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
    public static class Utils
    {
        /// <summary>
        /// Applies each replacement in turn, e.g. a.b:c-d[] becomes a_b_COL_c_DASH_d; null gives an
        /// empty string.
        /// </summary>
        public static string ConvertToTDString(string value)
        {
            
            if (value != null){
                
            
                if (value.IndexOf(".") > -1)
                {
                    value = value.Replace(".", "_");
                }
                if (value.IndexOf(":") > -1)
                {
                    value = value.Replace(":", "_COL_");
                }
                if (value.IndexOf("-") > -1)
                {
                    value = value.Replace("-", "_DASH_");
                }
                if (value.IndexOf("$") > -1)
                {
                    value = value.Replace("$", "_");
                }
                if (value.IndexOf("[]") > -1)
                {
                    value = value.Replace("[]", "");
                }
                if (value.IndexOf("&") > -1)
                {
                    value = value.Replace("&", "_");
                }
                if (value.IndexOf("+") > -1)
                {
                    value = value.Replace("+", "_");
                }

                return value;
            }

            return string.Empty;
        }

        public static void Log(string value)
        {
        }

        /// <summary>
        /// Handles only SalDecimal and SalDate, through Convert.ToDecimal and Convert.ToDateTime;
        /// any other type throws, and so do values those conversions reject.
        /// </summary>
        public static object ConvertTDRuntimeType(Type type, object value)
        {
            if (type == typeof(Elmerio.TD.Runtime.SalSystem.SalDecimal))
            {

                Decimal d;
                d = Convert.ToDecimal(value);
                return new Elmerio.TD.Runtime.SalSystem.SalDecimal(d);
            }
            else if (type == typeof(Elmerio.TD.Runtime.SalSystem.SalDate))
            {
                DateTime dt = Convert.ToDateTime(value);
                return new Elmerio.TD.Runtime.SalSystem.SalDate(dt);
            }
            else
            {
                throw new Exception(type.Name + " is not a runtime type");
            }

        }


        /// <summary>
        /// Keeps the part after the last dot and swaps plus signs for slashes, e.g. Ns.Outer+Inner
        /// gives Outer/Inner; without a plus sign, sName comes back unchanged.
        /// </summary>
        public static string GetNestedName(string sName, string sFullName)
        {
            if (sFullName.Contains("+"))
            {
                string sNestedName = sFullName.Substring(sFullName.LastIndexOf(".") + 1);
                return sNestedName.Replace("+", "/");
            }

            return sName;
        }

        public static string ConvertIntPtrToString(System.IntPtr value)
        {
            return Marshal.PtrToStringAuto(value);
        }
        /// <summary>
        /// StringToHGlobalUni allocates unmanaged memory that the caller owns and must release with
        /// Marshal.FreeHGlobal.
        /// </summary>
        public static IntPtr ConvertStringToIntPtr(string value)
        {
            return System.Runtime.InteropServices.Marshal.StringToHGlobalUni(value);
        }


        /// <summary>
        /// Returns a value from 0 up to Int32.MaxValue minus one, because Next treats its bound as
        /// exclusive.
        /// </summary>
        public static int GetRandomNumber()
        {
            Random random = new Random();
            return random.Next(Int32.MaxValue);
        }

        /// <summary>
        /// Walks the tree depth first with an explicit stack and appends matches to the caller's
        /// list. Each directory's files are added before its subdirectories are queued, and those
        /// are visited in reverse of the order GetDirectories returns them.
        /// </summary>
        public static void SearchFiles(String path, string pattern, List<String> fileList)
        {
            Stack<String> stack = new Stack<string>();
            
            stack.Push(path);
            
            while (stack.Count > 0)
            {
                String dir = stack.Pop();

                try
                {
                    fileList.AddRange(System.IO.Directory.GetFiles(dir, pattern));

                    foreach (String item in System.IO.Directory.GetDirectories(dir))
                    {
                        stack.Push(item);
                    }
                }
                catch 
                {
                    // On an access error the directory that failed is logged and its subdirectories
                    // are not visited.
                    Log(dir);
                }
            }
        }


        /// <summary>
        /// Returns true for void, System.Type, anything in the System.Reflection namespace, names
        /// containing a dollar sign, and interfaces matched by IsCompilerGeneratedInterface.
        /// </summary>
        public static Boolean IsFilteredType(Type type)
        {
            if (type == typeof(void))
                return true;

            
            if (type == typeof(System.Type))
                return true;

            if (type.Namespace == "System.Reflection")
                return true;

            if (type.Name.Contains("$"))
                return true;
           

            if (IsCompilerGeneratedInterface(type))
                return true;

            return false;

        }

        private static Boolean IsCompilerGeneratedInterface(Type type)
        {
            if (type.IsInterface)
            {
                // GetInterface matches by name, so any inherited interface called
                // IVarLookupFunClass counts.
                Type implementsVarLookupFunClass = type.GetInterface("IVarLookupFunClass");

                if (implementsVarLookupFunClass != null)
                    return true;
                
            }
              
            return false;
        }
    }
}
