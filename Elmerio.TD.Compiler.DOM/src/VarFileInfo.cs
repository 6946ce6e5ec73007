/*
 * Version-resource node keyed "VarFileInfo" whose children are Var nodes. It is either built fresh
 * with one new Var or parsed from bytes, where all bytes left in the reader br become a single
 * Var. Saving writes each child in order.
 */
using System.IO;
using Elmerio.TD.Compiler.Typhoon;


namespace Elmerio.TD.Compiler.DOM
{
    class VarFileInfo : VersionBase
    {
        public VarFileInfo()
        {
            szKey = "VarFileInfo";
            Var varInfo = new Var();
            children.Add(varInfo);
        }

        public VarFileInfo(byte[] inData) : base(inData) { }
        protected override void PopulateChildren()
        {
            if (br.BaseStream.Position < br.BaseStream.Length)
            {
                byte[] childData = br.ReadBytes((int)(br.BaseStream.Length - br.BaseStream.Position));
                Var pair = new Var(childData);
                children.Add(pair);
            }
        }
        protected override void SaveChildren(BinaryWriter bw)
        {
            foreach (VersionBase v in children)
            {
                v.Save(bw);
            }
        }
    }
}
