/*
 * Reads and writes the 52-byte fixed version block. Populate checks the signature and then fills
 * the fields from a reader, and Save writes them back in the same order. Versions are kept as
 * dotted strings and are packed into, and unpacked from, two 32-bit words of 16-bit parts. Save
 * writes the structure version and the flags mask from constants, while Populate reads past those
 * two words.
 */
using System;
using System.IO;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// The fixed part of a version resource (VS_FIXEDFILEINFO, 52 bytes): the file and product
    /// versions as numbers, and the file's flags, OS and type.
    /// </summary>
    class FixedFileInfo
    {
        private const uint SIGNATURE = 0xFEEF04BD;
        private const uint STRUC_VERSION = 0x00010000;
        private const uint FLAGS_MASK = 0x3F;
        private const uint OS_NT_WINDOWS32 = 0x00040004;
        private const uint TYPE_APP = 1;

        private string mFileVersion = "0.0.0.0";
        private string mProductVersion = "0.0.0.0";
        private uint mFileFlags;
        private uint mFileOS = OS_NT_WINDOWS32;
        private uint mFileType = TYPE_APP;
        private uint mFileSubtype;
        private ulong mFileDate;

        /// <summary>
        /// Dotted form, e.g. "1.2.3.4"; missing parts count as 0.
        /// </summary>
        public string FileVersion
        {
            get { return mFileVersion; }
            set { mFileVersion = value; }
        }

        public string ProductVersion
        {
            get { return mProductVersion; }
            set { mProductVersion = value; }
        }

        private static void WriteVersion(BinaryWriter bw, string version)
        {
            ushort[] parts = new ushort[4];
            // The text splits on dots or commas, and only the first four parts are used. A part
            // that fails to parse or is above 65535 stays 0, so "1,2.x" becomes 1.2.0.0.
            string[] texts = (version ?? "").Split('.', ',');
            for (int i = 0; i < 4 && i < texts.Length; i++)
                ushort.TryParse(texts[i].Trim(), out parts[i]);
            bw.Write((uint)(parts[0] << 16 | parts[1]));
            bw.Write((uint)(parts[2] << 16 | parts[3]));
        }

        private static string ReadVersion(BinaryReader br)
        {
            uint ms = br.ReadUInt32();
            uint ls = br.ReadUInt32();
            return (ms >> 16) + "." + (ms & 0xFFFF) + "." + (ls >> 16) + "." + (ls & 0xFFFF);
        }

        public void Populate(BinaryReader br)
        {
            // A wrong signature throws before any field is assigned, so the old field values
            // remain.
            if (br.ReadUInt32() != SIGNATURE)
                throw new InvalidDataException("Not a fixed file info block");
            br.ReadUInt32();
            mFileVersion = ReadVersion(br);
            mProductVersion = ReadVersion(br);
            br.ReadUInt32();
            mFileFlags = br.ReadUInt32();
            mFileOS = br.ReadUInt32();
            mFileType = br.ReadUInt32();
            mFileSubtype = br.ReadUInt32();
            mFileDate = br.ReadUInt64();
        }

        public void Save(BinaryWriter bw)
        {
            bw.Write(SIGNATURE);
            bw.Write(STRUC_VERSION);
            WriteVersion(bw, mFileVersion);
            WriteVersion(bw, mProductVersion);
            bw.Write(FLAGS_MASK);
            bw.Write(mFileFlags);
            bw.Write(mFileOS);
            bw.Write(mFileType);
            bw.Write(mFileSubtype);
            bw.Write(mFileDate);
        }
    }
}
