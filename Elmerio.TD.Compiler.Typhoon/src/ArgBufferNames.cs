using System.Collections.Generic;

namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// Names the locals that hold by-reference arguments which cannot be passed by address. Each
    /// call of GetBufferVarName gives the next buffer of that type ("buf$String$0", "buf$String$1"
    /// ...), so a new instance walking the same arguments gives the same names. A name is returned
    /// every time; declaring it twice is harmless because EmitEngine keeps one local per name.
    /// </summary>
    public class ArgBufferNames
    {
        private Dictionary<string, int> mUsed = new Dictionary<string, int>();

        public static bool IsValidToBuffer(Datatype argType)
        {
            return !argType.IsWindow && argType != Datatype.AnyWindow;
        }

        public string GetBufferVarName(Datatype bufType, ref string bufTypeClass)
        {
            string key = bufType.ToString() + (string.IsNullOrEmpty(bufTypeClass) ? "" : "$" + Utils.MakeValidIdentifier(bufTypeClass));
            int count;
            mUsed.TryGetValue(key, out count);
            mUsed[key] = count + 1;
            return "buf$" + key + "$" + count.ToString();
        }
    }
}
