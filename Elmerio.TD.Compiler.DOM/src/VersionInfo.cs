/*
 * Reads and writes the root VS_VERSION_INFO block of a Windows version resource: a 52-byte fixed
 * file info followed by aligned child blocks. Parsing fills the fixed info and then reads children
 * until the stream ends. Saving and sizing follow the same order.
 */
using System.IO;


namespace Elmerio.TD.Compiler.DOM
{
	#region VersionInfo Class
	internal class VersionInfo : VersionBase
	{
		//This class represents a ver file
		FixedFileInfo ffi = new FixedFileInfo();
		
		public VersionInfo()
		{
			wType = 0;
			// 52 is the size of the fixed file info that SaveChildren writes and GetSizeChildren
			// counts.
			wValueLength = 52;
			szKey = "VS_VERSION_INFO";

		}

		public VersionInfo(byte[] inData)
			: base(inData)
		{}

		public FixedFileInfo FFI
		{
			get
			{
				return ffi;
			}
		}

		protected override void PopulateChildren()
		{
			int nameLength = 0;
			byte[] data;
            VarFileInfo vFileInfo;
            StringFileInfo sFileInfo;
			string name;

			if(this.wValueLength>0)
				//Get the FFI data
				ffi.Populate(br);

			//Realign if needed
			VersionBase.RealignBoundary(br);

			//Begin reading the children
			while(br.BaseStream.Position<br.BaseStream.Length)
			{
				name = PeekKey(ref nameLength);
				data = br.ReadBytes(nameLength);

				// Only a block keyed VarFileInfo is parsed as that type; every other key is parsed
				// as StringFileInfo.
				if(name == "VarFileInfo")
				{
					vFileInfo = new VarFileInfo(data);
					this.children.Add(vFileInfo);
				}
				else //Default to string info
				{
					sFileInfo = new StringFileInfo(data);
					this.children.Add(sFileInfo);
				}
			}

			//Realign at the end
			VersionBase.RealignBoundary(br);

		}
		
		protected override void SaveChildren(BinaryWriter bw)
		{
			ffi.Save(bw);
			VersionBase.RealignBoundary(bw);
			foreach(VersionBase vb in this.children)
				vb.Save(bw);

		}

		protected override void GetSizeChildren(ref int size)
		{
			size+=52;
			if(size%4!=0)
				size += (size%4);
			foreach(VersionBase vb in this.children)
				vb.GetSize(ref size);

		}
	}
	#endregion
}
