/*
 * Keeps a Win32 .res file as an ordered list of Win32Resource entries and writes it back in binary
 * form. Entries come from Populate reading an existing file, from Initialize, from AddVersionInfo,
 * or from AddIconFile, which turns an .ico file into one Icon resource per image plus a GroupIcon
 * directory. Save writes the entries in list order, padding after each one to a 4-byte boundary.
 * IconInfo parses one directory entry of an .ico file and later reads that image's bytes.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace Elmerio.TD.Compiler.DOM
{
    class Win32ResFile
    {

 
        private List<Win32Resource> myResources = new List<Win32Resource>();
        public List<Win32Resource> Resources
        {
            get { return myResources; }
        }
        /// <summary>
        /// Adds an entry of HeaderType.None, matching the empty first entry of the .res format;
        /// call it before adding other resources.
        /// </summary>
        public void Initialize()
        {
            Win32Resource res = new Win32Resource();
            res.ResType = HeaderType.None;
            myResources.Add(res);
        }

        /// <summary>
        /// Appends to the current list and does not replace it. Each Win32Resource.Populate reads
        /// one entry from the shared reader until the stream position reaches the file length.
        /// </summary>
        public void Populate(String sourceFile)
        {
            FileStream fsSource;
            BinaryReader brSource;
            Win32Resource res;

            fsSource = new FileStream(sourceFile, FileMode.Open, FileAccess.Read);
            brSource = new BinaryReader(fsSource);
            while (fsSource.Position < fsSource.Length)
            {
                res = new Win32Resource();
                res.Populate(brSource);
                myResources.Add(res);
            }
            brSource.Close();
            fsSource.Close();
        }

        /// <summary>
        /// FileMode.Create overwrites an existing file. Padding example: after an entry ending at
        /// offset 22, 22 % 4 = 2, so 2 zero bytes are written and the next entry starts at 24.
        /// </summary>
        public void Save(String destFile)
        {
            FileStream fsDest;
            BinaryWriter bwDest;
           

            fsDest = new FileStream(destFile, FileMode.Create, FileAccess.Write);
            bwDest = new BinaryWriter(fsDest);
            foreach (Win32Resource res in myResources)
            {
                res.Save(bwDest);
                if (bwDest.BaseStream.Position % 4 != 0)
                    bwDest.Write(new byte[4 - bwDest.BaseStream.Position % 4]);
            }

            bwDest.Close();
            fsDest.Close();
        }

        /// <summary>
        /// The resource is added before its VersionInfo is filled in. The version strings go both
        /// into the fixed info and into the string table. Strings go into the first child of
        /// StringFileInfo, so that child must exist after construction; nine fixed keys are
        /// written.
        /// </summary>
        public void AddVersionInfo(string companyName, string productName, string description, string fileVersion,
                                   string productVersion, string internalName, string originalFileName,
                                   string legalCopyright, string legalTrademarks)
        {
            Win32Resource res = new Win32Resource();
            VersionInfo vi;
            StringFileInfo sfi;
            VarFileInfo vfi;

            res.ResType = HeaderType.VersionInfo;
            myResources.Add(res);

            vi = new VersionInfo();
            vi.FFI.FileVersion = fileVersion;
            vi.FFI.ProductVersion = productVersion;
            vfi = new VarFileInfo();
            vi.Children.Add(vfi);
            sfi = new StringFileInfo();
            vi.Children.Add(sfi);
            sfi.Children[0].Children.Add(new StringRes("CompanyName", companyName));
            sfi.Children[0].Children.Add(new StringRes("FileDescription", description));
            sfi.Children[0].Children.Add(new StringRes("FileVersion", fileVersion));
            sfi.Children[0].Children.Add(new StringRes("InternalName", internalName));
            sfi.Children[0].Children.Add(new StringRes("LegalCopyright", legalCopyright));
            sfi.Children[0].Children.Add(new StringRes("LegalTrademarks", legalTrademarks));
            sfi.Children[0].Children.Add(new StringRes("OriginalFilename", originalFileName));
            sfi.Children[0].Children.Add(new StringRes("ProductName", productName));
            sfi.Children[0].Children.Add(new StringRes("ProductVersion", productVersion));

            res.VersionInfo = vi;
        }

        #region Icon Methods
        /// <summary>
        /// A missing file returns without change, and any exception is swallowed. The header is
        /// read as reserved, type and count; only type 1 (icon) is processed. IDs start at 2, so 3
        /// images get IDs 2, 3 and 4. Resources are added only after all images are read, so a read
        /// failure adds nothing.
        /// </summary>
        public void AddIconFile(String iconFile)
        {
            FileStream fsSource;
            BinaryReader brSource;
            UInt16 reserved;
            UInt16 type;
            UInt16 iconCount;
            List<IconInfo> icons = new List<IconInfo>();

            try
            {
                if (!File.Exists(iconFile))
                    return;

                fsSource = new FileStream(iconFile, FileMode.Open, FileAccess.Read);
                brSource = new BinaryReader(fsSource);
                reserved = brSource.ReadUInt16();
                type = brSource.ReadUInt16();
                if (type == 1)
                {
                    iconCount = brSource.ReadUInt16();
                    for (int i = 1; i <= iconCount; i++)
                        icons.Add(new IconInfo(brSource, i + 1));
                    // LoadData reads from the current stream position, not from dataLoc. It
                    // therefore assumes the images follow the directory in order.
                    foreach (IconInfo ii in icons)
                        ii.LoadData(brSource);

                    foreach (IconInfo ii in icons)
                        AddSingleIcon(ii);
                    AddGroupIcon(icons);
                }
                brSource.Close();
                fsSource.Close();
            }
            catch
            {
            }
        }

        private void AddSingleIcon(IconInfo ii)
        {
            Win32Resource res = new Win32Resource();

            res.ResType = HeaderType.Icon;
            res.NameID = (UInt16)ii.id;
            res.RawData = ii.RawData;
            myResources.Add(res);
        }

        /// <summary>
        /// A group directory is a 6-byte header plus a 14-byte entry per image; 3 images give 48
        /// bytes. Each entry ends with the image's resource ID instead of a file offset, which
        /// links it to the Icon resource with the matching NameID.
        /// </summary>
        private void AddGroupIcon(List<IconInfo> icons)
        {
            Win32Resource res;
            byte[] binData = new byte[6 + icons.Count * 14];
            MemoryStream ms=new MemoryStream(binData);
            BinaryWriter bwData=new BinaryWriter(ms);

            res = new Win32Resource();
            res.ResType = HeaderType.GroupIcon;
            bwData.Write((UInt16)0);  // reserved, must be 0
            bwData.Write((UInt16)1);  // type, must be 1
            bwData.Write((UInt16)icons.Count);
            foreach (IconInfo ii in icons)
            {
                bwData.Write((byte)ii.Width);
                bwData.Write((byte)ii.Height);
                bwData.Write((byte)ii.depth);
                bwData.Write((byte)0);  // reserved, must be 0
                bwData.Write((UInt16)ii.colorPlanes);
                bwData.Write((UInt16)ii.bitsPerPixel);
                bwData.Write((UInt32)ii.dataSize);
                bwData.Write((UInt16)ii.id);
            }
            res.RawData = binData;
            bwData.Close();
            ms.Close();
            myResources.Add(res);
        }

       

        #endregion
    }

    /// <summary>
    /// Holds one 16-byte .ico directory entry. It is read sequentially, so instances must be
    /// constructed in directory order from the position just after the header.
    /// </summary>
    class IconInfo
    {
        internal int width;
        internal int height;
        internal int depth;
        internal int colorPlanes;
        internal int bitsPerPixel;
        internal int dataSize;
        internal int dataLoc;
        private byte[] rawData;
        internal int id;

        public IconInfo(BinaryReader br, int newID)
        {
            id = newID;
            width = br.ReadByte();
            height = br.ReadByte();
            depth = br.ReadByte();
            // Skips the reserved byte.
            br.ReadByte();
            colorPlanes = br.ReadUInt16();
            bitsPerPixel = br.ReadUInt16();
            dataSize = (int)br.ReadUInt32();
            dataLoc = (int)br.ReadUInt32();
        }

        internal int Height
        {
            get { return height; }
        }

        internal byte[] RawData
        {
            get { return rawData; }
        }

        internal int Width
        {
            get { return width; }
        }

        internal void LoadData(BinaryReader br)
        {
            // BinaryReader.ReadBytes returns fewer than dataSize bytes if the stream ends early.
            rawData = br.ReadBytes(dataSize);
        }

    }



}
