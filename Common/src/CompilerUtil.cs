using System.Collections;
using System.Text;

namespace Elmerio.TD.Common
{
    /// <summary>Helpers the compiled program calls where SAL needs more than one IL instruction.</summary>
    public static class CompilerUtil
    {
        /// <summary>The items of the list as an array of the element type.</summary>
        public static T[] ConvertListToArray<T>(IList list)
        {
            if (list == null)
                return new T[0];
            var array = new T[list.Count];
            list.CopyTo(array, 0);
            return array;
        }

        /// <summary>SAL's string &gt;=, ordered as String.Compare orders them, like its &gt; and &lt;.</summary>
        public static bool StrGreaterThanOrEqual(string left, string right)
        {
            return string.Compare(left, right) >= 0;
        }

        public static bool StrLessThanOrEqual(string left, string right)
        {
            return string.Compare(left, right) <= 0;
        }

        /// <summary>
        /// The buffer a string is passed in to a native function by reference: it holds the string
        /// and is as long as the string, which is the buffer the program set aside for the result.
        /// </summary>
        public static StringBuilder GetNativeBuffer(string value)
        {
            value = value ?? string.Empty;
            return new StringBuilder(value, System.Math.Max(value.Length, 1));
        }
    }
}
