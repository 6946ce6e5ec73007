/*
 * Writes a Win32 .res file with version and icon resources for an application, using a one-pixel
 * icon built in memory. It then reads the file back with Win32ResFile and checks the resource
 * order, the version strings and the icon bytes. A raw byte search also checks how a string's
 * value length is counted in the file.
 */
using System;
using System.IO;
using System.Linq;
using Elmerio.TD.Compiler.Typhoon;
using Xunit;

namespace Elmerio.TD.Compiler.DOM.Tests
{
    public class Win32ResourceTests
    {
        /// <summary>
        /// A 1x1 32-bit icon: the ICO header, one directory entry and its image data.
        /// </summary>
        private static byte[] OneIcon()
        {
            MemoryStream ms = new MemoryStream();
            BinaryWriter bw = new BinaryWriter(ms);
            // The image is a 40-byte bitmap header, then 4 bytes for the one 32-bit pixel and 4
            // for its mask row. The height field is 2 because it counts both.
            byte[] image = new byte[40 + 4 + 4];
            BitConverter.GetBytes(40).CopyTo(image, 0);
            BitConverter.GetBytes(1).CopyTo(image, 4);
            BitConverter.GetBytes(2).CopyTo(image, 8);
            BitConverter.GetBytes((short)1).CopyTo(image, 12);
            BitConverter.GetBytes((short)32).CopyTo(image, 14);
            bw.Write((ushort)0); bw.Write((ushort)1); bw.Write((ushort)1);
            bw.Write((byte)1); bw.Write((byte)1); bw.Write((byte)0); bw.Write((byte)0);
            // The image starts at offset 22: the 6-byte header written as three ushorts plus the
            // 16-byte directory entry.
            bw.Write((ushort)1); bw.Write((ushort)32); bw.Write((uint)image.Length); bw.Write((uint)22);
            bw.Write(image);
            return ms.ToArray();
        }

        [Fact]
        public void WritesVersionAndIconResourcesThatReadBack()
        {
            string dir = Path.Combine(Path.GetTempPath(), "domres" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string icon = Path.Combine(dir, "app.ico");
            File.WriteAllBytes(icon, OneIcon());
            CompilationContext.InitializeContext(CompileTarget.WinForm, WPFApplicationType.Desktop);
            CompilationContext.AppVersion = new Version(1, 2, 3, 4);
            Application app = new Application();
            app.Name = "ResApp";
            string resFile = Path.Combine(dir, "ResApp.res");

            app.WriteWin32ResFile(resFile, icon, "Elmerio", "Res Product", "A test", "(c) 2026", "TM");

            // Entries in a .res file are aligned to four bytes, so the total length is a multiple
            // of four.
            Assert.Equal(0, new FileInfo(resFile).Length % 4);
            Win32ResFile read = new Win32ResFile();
            read.Populate(resFile);
            // A .res file opens with an empty entry, which is why None comes before the version
            // and the icon pair.
            Assert.Equal(new[] { HeaderType.None, HeaderType.VersionInfo, HeaderType.Icon, HeaderType.GroupIcon },
                read.Resources.Select(r => r.ResType).ToArray());
            VersionInfo version = read.Resources[1].VersionInfo;
            Assert.Equal("1.2.3.4", version.FFI.FileVersion);
            StringFileInfo strings = version.Children.OfType<StringFileInfo>().Single();
            StringRes[] table = strings.Children[0].Children.Cast<StringRes>().ToArray();
            Assert.Equal("Elmerio", table.Single(s => s.Key == "CompanyName").Value);
            // OriginalFilename comes out from the application name even though no file name is
            // passed.
            Assert.Equal("ResApp.exe", table.Single(s => s.Key == "OriginalFilename").Value);
            // A string's value length counts its characters with the terminator, not its bytes.
            byte[] bytes = File.ReadAllBytes(resFile);
            byte[] key = System.Text.Encoding.Unicode.GetBytes("CompanyName\0");
            int at = Enumerable.Range(0, bytes.Length - key.Length).First(i => bytes.Skip(i).Take(key.Length).SequenceEqual(key));
            // In the String entry, the value-length word sits four bytes before the key, right
            // after the total length. Here it is 8, where a byte count would give 16.
            Assert.Equal("Elmerio".Length + 1, BitConverter.ToUInt16(bytes, at - 4));
            Assert.Equal(0x04B0, version.Children.OfType<VarFileInfo>().Single().Children.Cast<Var>().Single().CodePage);
            // The icon resource holds the image alone, without the 22 bytes of header and
            // directory.
            Assert.Equal(OneIcon().Skip(22).ToArray(), read.Resources[2].RawData);
        }
    }
}
