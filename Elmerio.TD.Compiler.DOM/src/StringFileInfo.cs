using System.IO;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// The StringFileInfo block of a version resource; its children are string tables, one per
    /// language and code page.
    /// </summary>
    class StringFileInfo : VersionBase
    {
        public StringFileInfo()
        {
            szKey = "StringFileInfo";
            children.Add(new StringTable());
        }

        public StringFileInfo(byte[] inData) : base(inData) { }

        protected override void PopulateChildren()
        {
            int childSize = 0;
            while (br.BaseStream.Position < br.BaseStream.Length)
            {
                PeekKey(ref childSize);
                children.Add(new StringTable(br.ReadBytes(childSize)));
                RealignBoundary(br);
            }
        }

        protected override void SaveChildren(BinaryWriter bw)
        {
            foreach (VersionBase vb in children)
                vb.Save(bw);
        }
    }
}
