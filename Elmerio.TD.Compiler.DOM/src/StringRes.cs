/*
 * Holds one string resource entry of a versioned binary block, built either from a key and value
 * or from raw bytes handled by the base class. Its overrides supply the base class's read, write
 * and size steps. All three must agree on the layout: UTF-16 text followed by a two-byte
 * terminator.
 */
using System;
using System.Text;
using System.IO;

namespace Elmerio.TD.Compiler.DOM
{
    class StringRes : VersionBase
    {
        string value = "";

        public StringRes(string key, string newValue)
        {
            szKey = key;
            value = newValue;
            // Length in characters including the terminator, e.g. "abc" gives 3+1 = 4.
            wValueLength = (UInt16)(newValue.Length + 1);
        }

        public StringRes(byte[] inData)
            : base(inData)
        {
        }

        public string Value
        {
            get
            {
                return value;
            }
        }

        protected override void PopulateChildren()
        {
            // wValueLength counts UTF-16 characters including the terminator, so twice that many
            // bytes are read. Any trailing NUL characters are trimmed off afterwards.
            Byte[] rgBytes = br.ReadBytes(wValueLength * 2);
            value = System.Text.Encoding.Unicode.GetString(rgBytes);
            while (value.EndsWith("\0"))
                value = value.Substring(0, value.Length - 1);
        }
        protected override void SaveChildren(BinaryWriter bw)
        {
            Byte[] rgBytes;
            Byte nul = 0;

            rgBytes = System.Text.Encoding.Unicode.GetBytes(value);
            bw.Write(rgBytes);
            bw.Write(nul);
            bw.Write(nul);
        }
        protected override void GetSizeChildren(ref int size)
        {
            // Matches SaveChildren: two bytes per character plus two for the terminator. For
            // example, "abc" gives 3*2+2 = 8.
            size += value.Length * 2 + 2;
        }
    }
}
