using System.IO;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// The Translation entry of VarFileInfo: the language and code page of the string table
    /// (neutral language, Unicode code page 1200, as the table key "000004b0" says).
    /// </summary>
    class Var : VersionBase
    {
        private ushort mLanguage;
        private ushort mCodePage = 0x04B0;

        public Var()
        {
            szKey = "Translation";
            wType = 0;
            wValueLength = 4;
        }

        public Var(byte[] inData) : base(inData) { }

        public ushort Language
        {
            get { return mLanguage; }
        }

        public ushort CodePage
        {
            get { return mCodePage; }
        }

        protected override void PopulateChildren()
        {
            mLanguage = br.ReadUInt16();
            mCodePage = br.ReadUInt16();
        }

        protected override void SaveChildren(BinaryWriter bw)
        {
            bw.Write(mLanguage);
            bw.Write(mCodePage);
        }

        protected override void GetSizeChildren(ref int size)
        {
            size += 4;
        }
    }
}
