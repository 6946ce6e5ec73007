using System.Collections.Generic;
using System.Text;
using System.IO;
using Microsoft.Win32;

using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
	#region Classes used for read/save


	/// <summary>
	/// Base class which is responsible for reading from
	/// and writing vesion resources
	/// </summary>
	class VersionBase
	{
		#region members
		protected string szKey ="";
		protected byte[] source;
		protected ushort wLength;	
		protected ushort wValueLength;
		protected ushort wType;
		protected MemoryStream ms;
		protected BinaryReader br;
		protected List<VersionBase> children = new List<VersionBase>();
		#endregion

		#region constructor
		/// <summary>
		/// Build a version Base
		/// </summary>
		public VersionBase()
		{
			wValueLength = 0;
			// New nodes default to type 1 with no value.
			wType = 1;
		}


		/// <summary>
		/// Build a version base and initialize state from
		/// raw byte, by setting up reader
		/// </summary>
		public VersionBase(byte[] inData)
		{			
			this.source = inData;
			ms = new MemoryStream(source);
			br = new BinaryReader(ms);

			// The header must be read first, because PopulateChildren continues from the reader's
			// position after the key.
			Populate();
			PopulateChildren();			
		}
		#endregion

		#region properties
		public List<VersionBase> Children
		{
			get { return this.children;}
		}

		public string Key
		{
			get {return szKey;}
		}
		#endregion

		/// <summary>
		/// Discover the true total size of this object by performing
		/// a recurisve sweep of all its children.
		/// This allows us to build the raw chunk we need
		/// to write
		/// </summary>
		public void GetSize(ref int size)
		{
			//base := length/valuelength/type/key/padding
			int answer = 3 * sizeof(ushort);
			answer += ((szKey.Length*2)+ sizeof(ushort));
			
			
			if (answer % 4 != 0)
				answer += answer % 4;
		
			GetSizeChildren(ref answer);

			if (answer % 4 != 0)
				answer += answer % 4;

			
			size += answer; //pass along size, just keep adding stuff to it.
		}

		/// <summary>
		/// Allow each node to see the size of children
		/// </summary>
		protected virtual void GetSizeChildren(ref int size)
		{
			//only needed by parents, notifies them that they
			//should aggregate the size across the children
			foreach (VersionBase child in children)
			{
				child.GetSize(ref size);
				if (size % 4 != 0)				
					size = size + (size % 4);								
			}			
		}

		/// <summary>
		/// read in the header data for the section
		/// </summary>
        protected void Populate()
        {
            string nextChar = "";

            // check if we are at the end of byte buffer
            if (br.BaseStream.Position >= br.BaseStream.Length)
                return;

         
            wLength = br.ReadUInt16();
            wValueLength = br.ReadUInt16();
            wType = br.ReadUInt16();

            while (1==1)
            {
                nextChar = Encoding.Unicode.GetString(br.ReadBytes(sizeof(char)));
                if (nextChar == "\0")
                    break;
                szKey += nextChar;
            }
            RealignBoundary(br);
        }

		/// <summary>
		/// Build out any children of this node
		/// </summary>
		protected virtual void PopulateChildren()
		{
			//no additional data here
		}

		/// <summary>
		/// write the section
		/// </summary>
	    public void Save(BinaryWriter bw)
		{			
			//we need to deal with all of our child objects, before
			//we can write anything... so call visitor pattern
			//on us
			byte[] key;
			byte b = 0;
			int size = 0;
			// The stored length is recomputed before writing, so added or removed children change
			// the written wLength. Sizes over 65535 are cut down by the ushort cast.
			this.GetSize(ref size);

			if (wLength != size)
				wLength = (ushort)size;

			//write our header data
			bw.Write(wLength);
			bw.Write(wValueLength);
			bw.Write(wType);

			//write our key
			key = Encoding.Unicode.GetBytes(szKey);
			bw.Write(key);			
			// These two zero bytes are the UTF-16 null terminator of the key.
			bw.Write(b);
			bw.Write(b);
			
			
			//realign for next output
			RealignBoundary(bw);

			SaveChildren(bw);

			RealignBoundary(bw);															
		}

		/// <summary>
		/// write out any children of this node
		/// </summary>
		protected virtual void SaveChildren(BinaryWriter bw)
		{
			//no default base behavior			
		}

		/// <summary>
		/// All nodes need to padded to make sure they are in 32bit chunks
		/// </summary>
		protected static void RealignBoundary(BinaryReader br)
		{
			//realign to 32bit boundary, if needed
			if ((br.BaseStream.Position % sizeof(int)) != 0 )
				br.ReadBytes((int)(br.BaseStream.Position % sizeof(int)));
		}

		/// <summary>
		/// All nodes need to padded to make sure they are in 32bit chunks
		/// </summary>
		protected static void RealignBoundary( BinaryWriter bw )
		{
			//realign to 32bit boundary, if needed
			if ((bw.BaseStream.Position % sizeof(int)) != 0)
				bw.Write(new byte[(bw.BaseStream.Position % sizeof(int))]);					
		}


		/// <summary>
		/// look ahead in the byte stream to find stuff
		/// that will help up determine what kind
		/// of node we are looking at.
		/// </summary>
		protected string PeekKey(ref int childSize)
		{
			string answer="";
			string nextChar = "";
			MemoryStream ms = new MemoryStream(source);
			BinaryReader br = new BinaryReader(ms);
			// Advances the separate reader to the main reader's current position.
			br.ReadBytes((int)this.br.BaseStream.Position);

			childSize= br.ReadUInt16();
			br.ReadBytes(2 * sizeof(ushort));
			
			while (1==1)
			{
				nextChar = Encoding.Unicode.GetString(br.ReadBytes(sizeof(char)));
				if (nextChar == "\0")
					break;
				answer += nextChar;
			}


			br.Close();
			ms.Close();
			return answer;
		}
	}

	/// <summary>
	///		Represents a stringtable section
	///		this is mostly a holder for stringfileinfo lvl nodes
	///		but this is not guarunteed.
	/// </summary>
	class StringTable : VersionBase 
	{
		#region constructors
		public StringTable()
		{
			szKey="000004b0";
		}

		public StringTable(byte[] inData)
			: base(inData)
		{			
		}
		#endregion


		protected override void PopulateChildren()
		{
            int childSize = 0;
            // Each child is cut out using the wLength from PeekKey and parsed on its own byte
            // array. The peeked key itself is not used.
            while (br.BaseStream.Position < br.BaseStream.Length)
            {

                PeekKey(ref childSize);
                byte[] childBytes = br.ReadBytes(childSize);			
                StringRes child = new StringRes(childBytes);
                children.Add(child);         
               

                RealignBoundary(br); //at end of a child, we need to realign,
		        //we should technically be able to rely on other items to get it right!
            }
		}


		/// <summary>
		/// write out the child nodes
		/// </summary>
		protected override void SaveChildren(BinaryWriter bw)
		{			
			foreach (VersionBase vb in children)
			{
				vb.Save(bw);
				// Padding after each child keeps the next child on a 4-byte boundary.
				VersionBase.RealignBoundary(bw);
			}
		}
	}
	#endregion
}
