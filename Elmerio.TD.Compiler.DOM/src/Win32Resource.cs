/*
 * Reads and writes one entry of a .res file. Populate parses a header whose type and name may be
 * numeric or strings, maps the numeric type through mTypeIds, and reads the data and the padding
 * after it. A version resource is also parsed into a VersionInfo. Save writes a fixed 32-byte
 * header with numeric type and name, taking the data from the VersionInfo when one is set and from
 * RawData otherwise.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// One entry of a .res file: a header with the resource type, its numeric name, memory flags
    /// and language, then the data. A version resource carries a VersionInfo that is written as
    /// its data.
    /// </summary>
    class Win32Resource
    {
        /// <summary>
        /// Numeric resource type IDs. Populate maps an ID back to its HeaderType and gives None for
        /// any ID not listed here.
        /// </summary>
        private static readonly Dictionary<HeaderType, ushort> mTypeIds = new Dictionary<HeaderType, ushort>
        {
            { HeaderType.None, 0 }, { HeaderType.Cursor, 1 }, { HeaderType.Bitmap, 2 }, { HeaderType.Icon, 3 },
            { HeaderType.Menu, 4 }, { HeaderType.Dialog, 5 }, { HeaderType.StringTable, 6 },
            { HeaderType.FontDirectory, 7 }, { HeaderType.Font, 8 }, { HeaderType.GroupIcon, 14 },
            { HeaderType.VersionInfo, 16 }, { HeaderType.RT_MANIFEST, 24 }
        };

        private HeaderType mResType = HeaderType.None;
        private ushort mNameID = 1;
        private byte[] mRawData = new byte[0];
        private VersionInfo mVersionInfo;
        private ushort mMemoryFlags;
        private ushort mLanguage;

        public HeaderType ResType
        {
            get { return mResType; }
            set
            {
                mResType = value;
                // The empty first entry has type and name 0; icons are discardable.
                if (value == HeaderType.None)
                    mNameID = 0;
                // Icons and group icons get 0x0030 plus the 0x1000 bit. Populate sets mResType
                // directly, so flags read from a file are kept rather than recomputed.
                mMemoryFlags = (ushort)(value == HeaderType.None ? 0 :
                    value == HeaderType.Icon || value == HeaderType.GroupIcon ? 0x1030 : 0x0030);
            }
        }

        public ushort NameID
        {
            get { return mNameID; }
            set { mNameID = value; }
        }

        public byte[] RawData
        {
            get { return mRawData; }
            set { mRawData = value ?? new byte[0]; }
        }

        internal VersionInfo VersionInfo
        {
            get { return mVersionInfo; }
            set { mVersionInfo = value; }
        }

        /// <summary>
        /// A 0xFFFF marker means a numeric ID follows. Otherwise the value is a zero-terminated
        /// UTF-16 name, which is read to its end so the stream lands after it, and 0 is returned.
        /// </summary>
        private static ushort ReadId(BinaryReader br)
        {
            ushort first = br.ReadUInt16();
            if (first == 0xFFFF)
                return br.ReadUInt16();
            // A named entry: skip the rest of the string.
            while (first != 0)
                first = br.ReadUInt16();
            return 0;
        }

        private static void Align(BinaryReader br)
        {
            // Pads to the next 4-byte boundary unless the stream is at its end: at position 70, 70
            // % 4 = 2, so 2 bytes are read to reach 72.
            if (br.BaseStream.Position % 4 != 0 && br.BaseStream.Position < br.BaseStream.Length)
                br.ReadBytes((int)(4 - br.BaseStream.Position % 4));
        }

        /// <summary>
        /// Reads one entry, its padding included.
        /// </summary>
        public void Populate(BinaryReader br)
        {
            long start = br.BaseStream.Position;
            int dataSize = br.ReadInt32();
            int headerSize = br.ReadInt32();
            ushort typeId = ReadId(br);
            mNameID = ReadId(br);
            mResType = HeaderType.None;
            foreach (KeyValuePair<HeaderType, ushort> pair in mTypeIds)
                if (pair.Value == typeId)
                    mResType = pair.Key;
            // The last 16 bytes of every header are DataVersion, flags, language, Version and
            // Characteristics (4+2+2+4+4). Seeking back from start+headerSize reaches them
            // whatever the length of any string names.
            br.BaseStream.Position = start + headerSize - 16;
            br.ReadUInt32();
            mMemoryFlags = br.ReadUInt16();
            mLanguage = br.ReadUInt16();
            br.ReadUInt32();
            br.ReadUInt32();
            mRawData = br.ReadBytes(dataSize);
            if (mResType == HeaderType.VersionInfo)
                mVersionInfo = new VersionInfo(mRawData);
            Align(br);
        }

        public void Save(BinaryWriter bw)
        {
            byte[] data = mRawData;
            // A VersionInfo replaces RawData. It is first serialized into memory so that its
            // length is known for the header, which is written before the data.
            if (mVersionInfo != null)
            {
                using (MemoryStream ms = new MemoryStream())
                {
                    BinaryWriter dataWriter = new BinaryWriter(ms);
                    mVersionInfo.Save(dataWriter);
                    dataWriter.Flush();
                    data = ms.ToArray();
                }
            }
            bw.Write(data.Length);
            // 32 = 4 + 4 for the two sizes, 4 each for type and name (0xFFFF plus the ID), and the
            // 16 trailing bytes.
            bw.Write(32);
            bw.Write((ushort)0xFFFF);
            bw.Write(mTypeIds[mResType]);
            bw.Write((ushort)0xFFFF);
            bw.Write(mNameID);
            bw.Write((uint)0);
            bw.Write(mMemoryFlags);
            bw.Write(mLanguage);
            bw.Write((uint)0);
            bw.Write((uint)0);
            bw.Write(data);
        }
    }
}
