/*
 * Checks the SalStruct helpers, which write C-typed values into a byte buffer at a given offset
 * and read them back, and the WinAPI_Kernel32 environment-variable lookup. Each test writes with a
 * Put method, checks its success flag, and reads back with the matching Get method.
 */
using System;
using Elmerio.TD.Runtime.WinAPI;
using Xunit;

namespace Elmerio.TD.Runtime.WinAPI.Tests
{
    public class SalStructTests
    {
        [Fact]
        public void PacksTheCTypesLittleEndianAtTheirOffsets()
        {
            byte[] buffer = new byte[20];
            Assert.True(SalStruct.PutInt(buffer, 0, 0x01020304));
            // A word read back is unsigned 16-bit, so -1 returns as 0xFFFF, which is 65535.
            Assert.True(SalStruct.PutWord(buffer, 4, -1));
            // Only the low byte is kept: 300 is 0x12C, so 0x2C, which is 44, is stored.
            Assert.True(SalStruct.PutByte(buffer, 6, 300));
            Assert.True(SalStruct.PutDouble(buffer, 8, 2.5m));

            Assert.Equal(new byte[] { 4, 3, 2, 1 }, new[] { buffer[0], buffer[1], buffer[2], buffer[3] });
            Assert.Equal(0x01020304, SalStruct.GetInt(buffer, 0));
            Assert.Equal(65535, SalStruct.GetWord(buffer, 4));
            Assert.Equal(44, SalStruct.GetByte(buffer, 6));
            Assert.Equal(2.5m, SalStruct.GetDouble(buffer, 8));
        }

        [Fact]
        public void ReadsBackFloatsAndDoublesThatFormatWithAnExponent()
        {
            byte[] buffer = new byte[12];
            Assert.True(SalStruct.PutFloat(buffer, 0, 10000000m));
            Assert.True(SalStruct.PutDouble(buffer, 4, 1000000000000000m));
            Assert.Equal(10000000m, SalStruct.GetFloat(buffer, 0));
            Assert.Equal(1000000000000000m, SalStruct.GetDouble(buffer, 4));
        }

        [Fact]
        public void RefusesToWriteOrReadPastTheBuffer()
        {
            byte[] buffer = new byte[10];
            Assert.True(SalStruct.PutInt(buffer, 6, 7));
            // Offset 7 plus 4 bytes would end at 11, beyond the 10-byte buffer, so the write is
            // refused.
            Assert.False(SalStruct.PutInt(buffer, 7, 0x7F7F7F7F));
            // The value at offset 6 is still 7, so the refused write changed no bytes.
            Assert.Equal(7, SalStruct.GetInt(buffer, 6));
            Assert.Equal(0, SalStruct.GetInt(buffer, 7));
        }

        [Fact]
        public void StringsRoundTripAndAreCutToTheMaximumLength()
        {
            byte[] buffer = new byte[32];
            Assert.True(SalStruct.PutString(buffer, 2, 10, "abc"));
            string text = null;
            Assert.Equal(3, SalStruct.GetString(buffer, 2, 10, ref text));
            Assert.Equal("abc", text);

            Assert.True(SalStruct.PutString(buffer, 0, 4, "abcdefgh"));
            // Reading with a larger maximum still yields 3 characters, so the earlier limit of 4
            // stored only 3.
            Assert.Equal(3, SalStruct.GetString(buffer, 0, 10, ref text));
            Assert.Equal("abc", text);
        }
    }

    public class WinAPIKernel32Tests
    {
        [Fact]
        public void GetEnvironmentVariableAReturnsTheValueOrOnlyItsLengthWhenTooLong()
        {
            Environment.SetEnvironmentVariable("ELMERIO_SALWINAPI_TEST", "value12");
            string value = null;
            Assert.Equal(7, WinAPI_Kernel32.GetEnvironmentVariableA("ELMERIO_SALWINAPI_TEST", ref value, 50));
            Assert.Equal("value12", value);

            // A 3-character limit is too small for the 7-character value, so only the needed
            // length comes back.
            Assert.Equal(7, WinAPI_Kernel32.GetEnvironmentVariableA("ELMERIO_SALWINAPI_TEST", ref value, 3));
            Assert.Equal(string.Empty, value);

            Assert.Equal(0, WinAPI_Kernel32.GetEnvironmentVariableA("ELMERIO_SALWINAPI_MISSING", ref value, 50));
            Assert.Equal(string.Empty, value);
        }
    }
}
