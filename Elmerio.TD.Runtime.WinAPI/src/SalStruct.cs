/*
 * Reads and writes fixed-width values and length-prefixed strings at byte offsets inside a byte
 * array owned by the caller, treating it like a C struct. Each Put method casts its argument to
 * the target width, turns it into bytes through the BinaryWriter-based conversion helpers, and
 * copies them in with InsertBytes. Each Get method slices bytes out with GetBytes and decodes them
 * with the matching BinaryReader helper. Both helpers use little-endian order, so a value written
 * by PutInt at an offset reads back through GetInt at the same offset. Failures are logged through
 * SalTrace and reported as false or 0 instead of being thrown.
 */
using System;
using System.IO;
using Elmerio.TD.Runtime.SalSystem;

namespace Elmerio.TD.Runtime.WinAPI
{
	/// <summary> 
	/// This class provides built-ins for dealing with SPAT data types similar to a struct in the "C" programming language.
	/// </summary>
	public class SalStruct
	{
		/// <summary>
		/// Byte widths of the struct field types; the getters pass them to GetBytes, and they equal
		/// the sizes BinaryWriter produces for the cast types the setters use.
		/// </summary>
		internal const int BYTES_FOR_INT = 4;
		internal const int BYTES_FOR_WORD = 2;
		internal const int BYTES_FOR_LONG = 4;
		internal const int BYTES_FOR_FLOAT = 4;
		internal const int BYTES_FOR_DOUBLE = 8;
		internal const int BYTES_FOR_FARPOINTER = 4;

		/// <summary>
		/// Private constructor: every member is static, so callers cannot create instances.
		/// </summary>
		private SalStruct()
		{
		}
		
		public static bool PutByte(Byte[] strBuffer, long nOffset, long nInsert)
        {
			try
			{
				// An offset outside the array throws IndexOutOfRangeException, which the catch
				// turns into a logged false.
				strBuffer[nOffset] = (byte)nInsert;
				return true;
			}
			catch (Exception ex)
			{
				SalTrace.WriteLine("SalStruct", "PutByte", ex.Message, System.Diagnostics.TraceLevel.Error);
				return false;
			}
		}

		public static byte GetByte(Byte[] strBuffer, long nOffset)
		{
			try
			{
				return strBuffer[nOffset];
			}
			catch (Exception ex)
			{
				SalTrace.WriteLine("SalStruct", "GetByte", ex.Message, System.Diagnostics.TraceLevel.Error);
				// Zero is also the failure result, so a stored zero byte and a bad offset look the
				// same to the caller.
				return 0;
			}
		}

		public static bool PutInt(Byte[] strBuffer, long nOffset, long nInsert)
		{
			try
			{
				// The long argument is narrowed to 32 bits before writing, so the field always
				// takes 4 bytes whatever the caller passes.
				Int32 r = (Int32) nInsert;
				Byte[] intArray = IntToByteArray(r);
				return InsertBytes(strBuffer, intArray, nOffset);
			}
			catch (Exception ex)
			{
				SalTrace.WriteLine("SalStruct", "PutInt", ex.Message, System.Diagnostics.TraceLevel.Error);
				return false;
			}

		}

		public static long GetInt(Byte[] strBuffer, long nOffset)
		{
			try
			{
				Byte[] bytes4 = GetBytes(strBuffer, nOffset, BYTES_FOR_INT);
				// GetBytes returns null when the 4 bytes would run past the buffer end, e.g.
				// offset 6 in an 8-byte buffer, and that case yields 0.
				if(bytes4 != null)
                {
					return ByteArrayToInt(bytes4);
                }
				else
					return 0;
			}
			catch (Exception ex)
			{
				SalTrace.WriteLine("SalStruct", "GetInt", ex.Message, System.Diagnostics.TraceLevel.Error);
				return 0;
			}
		}

		public static bool PutWord(Byte[] strBuffer, long nOffset, long nInsert)
		{
			try
			{
				// Narrowed to an unsigned 16-bit value and stored in 2 bytes.
				UInt16 r = (UInt16)nInsert;
				Byte[] wordArray = WordToByteArray(r);
				return InsertBytes(strBuffer, wordArray, nOffset);
			}
			catch (Exception ex)
			{
				SalTrace.WriteLine("SalStruct", "PutWord", ex.Message, System.Diagnostics.TraceLevel.Error);
				return false;
			}
		}

		public static long GetWord(Byte[] strBuffer, long nOffset)
		{
			try
			{
				Byte[] wordArray = GetBytes(strBuffer, nOffset, BYTES_FOR_WORD);
				if (wordArray != null)
                {
					// The word is decoded as unsigned, so the result lies in 0 to 65535; bytes FF
					// FF read back as 65535, not -1.
					return ByteArrayToWord(wordArray);
                }
				else
					return 0;
			}
			catch (Exception ex)
			{
				SalTrace.WriteLine("SalStruct", "GetWord", ex.Message, System.Diagnostics.TraceLevel.Error);
				return 0;
			}
		}

		public static bool PutLong(Byte[] strBuffer, long nOffset, long nInsert)
		{
			try
			{
				// Stored in the same 4-byte form as PutInt, so GetLong and GetInt return the same
				// value at any offset.
				Int32 r = (Int32) nInsert;
				Byte[] lngArray = IntToByteArray(r);
				return InsertBytes(strBuffer, lngArray, nOffset);
			}
			catch (Exception ex)
			{
				SalTrace.WriteLine("SalStruct", "PutLong", ex.Message, System.Diagnostics.TraceLevel.Error);
				return false;
			}
		}

		public static long GetLong(Byte[] strBuffer, long nOffset)
		{
			try
			{
				Byte[] bytes4 = GetBytes(strBuffer, nOffset, BYTES_FOR_INT);
				if (bytes4 != null)
				{
					return ByteArrayToInt(bytes4);
				}
				else
					return 0;
			}
			catch (Exception ex)
			{
				SalTrace.WriteLine("SalStruct", "GetLong", ex.Message, System.Diagnostics.TraceLevel.Error);
				return 0;
			}
		}

		public static bool PutFloat(Byte[] strBuffer, long nOffset, decimal nInsert)
		{
			try
			{
				// Narrowing to float keeps only about 7 significant digits, so a long decimal such
				// as 1.23456789 reads back through GetFloat rounded.
				float r = (float) nInsert;
				Byte[] fltArray = FloatToByteArray(r);
				return InsertBytes(strBuffer, fltArray, nOffset);
			}
			catch (Exception ex)
			{
				SalTrace.WriteLine("SalStruct", "PutFloat", ex.Message, System.Diagnostics.TraceLevel.Error);
				return false;
			}
		}

		public static decimal GetFloat(Byte[] strBuffer, long nOffset)
		{
			try
			{
				Byte[] fltArray = GetBytes(strBuffer, nOffset, BYTES_FOR_FLOAT);
				if (fltArray != null)
				{
					float flt = ByteArrayToFloat(fltArray);
					// The float is formatted with the round-trip "R" specifier and parsed back as
					// decimal, so the decimal carries the digits the float prints, e.g. 0.1f
					// becomes 0.1; NaN or infinity cannot be parsed as decimal and ends in the
					// catch, returning 0.
					return decimal.Parse(flt.ToString("R"), System.Globalization.NumberStyles.Float);
					}
				else
					return 0;
			}
			catch (Exception ex)
			{
				SalTrace.WriteLine("SalStruct", "GetFloat", ex.Message, System.Diagnostics.TraceLevel.Error);
				return 0;
			}
		}

		public static bool PutDouble(Byte[] strBuffer, long nOffset, decimal nInsert)
		{
			try
			{
				double r = (double) nInsert;
				Byte[] dblArray = DoubleToByteArray(r);
				return InsertBytes(strBuffer, dblArray, nOffset);
			}
			catch (Exception ex)
			{
				SalTrace.WriteLine("SalStruct", "PutDouble", ex.Message, System.Diagnostics.TraceLevel.Error);
				return false;
			}
		}

		public static decimal GetDouble(Byte[] strBuffer, long nOffset)
		{
			try
			{
				Byte[] dblArray = GetBytes(strBuffer, nOffset, BYTES_FOR_DOUBLE);
				if (dblArray != null)
				{
					double dbl = ByteArrayToDouble(dblArray);
					// Same round-trip through "R"; a double beyond decimal's range, such as 1E+30,
					// makes decimal.Parse throw and the method returns 0.
					return decimal.Parse(dbl.ToString("R"), System.Globalization.NumberStyles.Float);
				}
				else
					return 0;
			}
			catch (Exception ex)
			{
				SalTrace.WriteLine("SalStruct", "GetDouble", ex.Message, System.Diagnostics.TraceLevel.Error);
				return 0;
			}
		}

		public static bool PutBFloat(Byte[] strBuffer, long nOffset, decimal nInsert)
		{
			SalTrace.WriteLine("SalStruct", "PutBFloat", "This function is not yet implemented.", System.Diagnostics.TraceLevel.Warning);
			return false;
		}

		public static decimal GetBFloat(Byte[] strBuffer, long nOffset)
		{
			SalTrace.WriteLine("SalStruct", "GetBFloat", "This function is not yet implemented.", System.Diagnostics.TraceLevel.Warning);
			return 0;
		}

		public static bool PutFarPointer(Byte[] strBuffer, long nOffset, long nInsert)
		{
			try
			{
				UInt32 r = (UInt32) nInsert;
				Byte[] fpArray = FarPointerToByteArray(r);
				return InsertBytes(strBuffer, fpArray, nOffset);
			}
			catch (Exception ex)
			{
				SalTrace.WriteLine("SalStruct", "PutFarPointer", ex.Message, System.Diagnostics.TraceLevel.Error);
				return false;
			}
		}

		public static long GetFarPointer(Byte[] strBuffer, long nOffset)
		{
			try
			{
				Byte[] bytes4 = GetBytes(strBuffer, nOffset, BYTES_FOR_FARPOINTER);
				if (bytes4 != null)
				{
					// The 4 bytes are decoded as unsigned, so the long result is never negative
					// and ranges from 0 to 4294967295.
					return ByteArrayToFarPointer(bytes4);
				}
				else
					return 0;
			}
			catch (Exception ex)
			{
				SalTrace.WriteLine("SalStruct", "GetFarPointer", ex.Message, System.Diagnostics.TraceLevel.Error);
				return 0;
			}
		}

		public static bool PutString(Byte[] strBuffer, long nOffset, long nMaxLen, string strInsert)
		{
			try
			{
				// Strings longer than nMaxLen are cut to nMaxLen-1 characters, e.g. "HELLO" with
				// nMaxLen 3 becomes "HE"; a string exactly nMaxLen long is kept whole. A null
				// string throws here and returns false.
				if (strInsert.Length > nMaxLen)
					strInsert = strInsert.Substring(0, (int)nMaxLen-1);

				// BinaryWriter stores a 7-bit encoded length prefix followed by UTF-8 bytes, so
				// "HE" occupies 3 bytes (prefix 2, then H and E); the space used is bounded by the
				// buffer end in InsertBytes, not by nMaxLen.
				Byte[] strArray = StringToByteArray(strInsert);
				return InsertBytes(strBuffer, strArray, nOffset);
			}
			catch (Exception ex)
			{
				SalTrace.WriteLine("SalStruct", "PutString", ex.Message, System.Diagnostics.TraceLevel.Error);
				return false;
			}
		}

		public static long GetString(Byte[] strBuffer, long nOffset, long nMaxLen, ref string strExtract)
		{
			try
			{
				// Everything from nOffset to the end of the buffer is handed to the string reader,
				// which reads the length prefix written by PutString and consumes only that many
				// bytes, ignoring what follows.
				Byte[] strArray = GetBytes(strBuffer, nOffset, strBuffer.Length - (int)nOffset);
				if (strArray != null)
				{
					strExtract = ByteArrayToString(strArray);
					if (strExtract.Length > nMaxLen)
						strExtract = strExtract.Substring(0, (int)nMaxLen-1);
					return strExtract.Length;
				}
				else
					return 0;
			}
			catch (Exception ex)
			{
				SalTrace.WriteLine("SalStruct", "GetString", ex.Message, System.Diagnostics.TraceLevel.Error);
				return 0;
			}

		}

		public static bool CopyBuffer(Byte[] strDest, long nDestOffset, Byte[] strSrc, long nSrcOffset, long nCopyLen)
		{
			try
			{

				// If the source range runs past strSrc, GetBytes returns null, and InsertBytes
				// then throws on its Length inside its own try and reports false; the destination
				// range follows the same bounds rule.
				Byte[] sourceArray = GetBytes(strSrc, nSrcOffset, (int)nCopyLen);
				return InsertBytes(strDest, sourceArray, nDestOffset);
			}
			catch (Exception ex)
			{
               SalTrace.WriteLine("SalStruct", "CopyBuffer", ex.Message, System.Diagnostics.TraceLevel.Error);
                return false;
			}
		}

		public static long AllocFarMem(long nBytes)
		{
			SalTrace.WriteLine("SalStruct", "AllocFarMem", "Function not implemented.", System.Diagnostics.TraceLevel.Warning);
			return 0;
		}

		public static bool FreeFarMem(long nFarPointer)
        {
			SalTrace.WriteLine("SalStruct", "FreeFarMem", "Function not implemented.", System.Diagnostics.TraceLevel.Warning);
			return false;
		}

		public static bool CopyToFarMem(long nFarPointer, Byte[] strData, long nDataLen)
		{
			SalTrace.WriteLine("SalStruct", "CopyToFarMem", "Function not implemented.", System.Diagnostics.TraceLevel.Warning);
			return false;
		}

		public static bool CopyFromFarMem(long nFarPointer, Byte[] strData, long nDataLen)
		{
			SalTrace.WriteLine("SalStruct", "CopyFromFarMem", "Function not implemented.", System.Diagnostics.TraceLevel.Warning);
			return false;
		}

		#region conversion functions
		/// <summary>
		/// Each helper serializes through a fresh MemoryStream with BinaryWriter or BinaryReader,
		/// which use little-endian order and a width fixed by the parameter type, e.g.
		/// IntToByteArray(1) gives 01 00 00 00.
		/// </summary>
		internal static Byte[] WordToByteArray(UInt16 wrd)
		{
			MemoryStream stream = new MemoryStream();
			BinaryWriter writer = new BinaryWriter(stream);
			writer.Write(wrd);
			return stream.ToArray();
		}

		internal static UInt16 ByteArrayToWord(Byte[] byteArray)
		{
			// Reading starts at index 0 of the given array; an array shorter than the type width
			// makes the reader throw EndOfStreamException.
			MemoryStream stream = new MemoryStream(byteArray);
			BinaryReader reader = new BinaryReader(stream);
			return reader.ReadUInt16();
		}

		internal static Byte[] DoubleToByteArray(double dbl)
		{
			MemoryStream stream = new MemoryStream();
			BinaryWriter writer = new BinaryWriter(stream);
			writer.Write(dbl);
			return stream.ToArray();
		}

		internal static double ByteArrayToDouble(Byte[] byteArray)
		{
			MemoryStream stream = new MemoryStream(byteArray);
			BinaryReader reader = new BinaryReader(stream);
			return reader.ReadDouble();
		}

		internal static Byte[] FloatToByteArray(float flt)
		{
			MemoryStream stream = new MemoryStream();
			BinaryWriter writer = new BinaryWriter(stream);
			writer.Write(flt);
			return stream.ToArray();
		}

		internal static float ByteArrayToFloat(Byte[] byteArray)
		{
			MemoryStream stream = new MemoryStream(byteArray);
			BinaryReader reader = new BinaryReader(stream);
			return reader.ReadSingle();
		}

		internal static Byte[] IntToByteArray(Int32 intgr)
		{
			MemoryStream stream = new MemoryStream();
			BinaryWriter writer = new BinaryWriter(stream);
			writer.Write(intgr);
			return stream.ToArray();
		}

		internal static Int32 ByteArrayToInt(Byte[] byteArray)
		{
			MemoryStream stream = new MemoryStream(byteArray);
			BinaryReader reader = new BinaryReader(stream);
			return reader.ReadInt32();
		}

		internal static Byte[] LongToByteArray(Int64 lng)
		{
			MemoryStream stream = new MemoryStream();
			BinaryWriter writer = new BinaryWriter(stream);
			writer.Write(lng);
			return stream.ToArray();
		}

		internal static Int64 ByteArrayToLong(Byte[] byteArray)
		{
			MemoryStream stream = new MemoryStream(byteArray);
			BinaryReader reader = new BinaryReader(stream);
			return reader.ReadInt64();
		}

		internal static Byte[] FarPointerToByteArray(UInt32 fp)
		{
			MemoryStream stream = new MemoryStream();
			BinaryWriter writer = new BinaryWriter(stream);
			writer.Write(fp);
			return stream.ToArray();
		}

		internal static UInt32 ByteArrayToFarPointer(Byte[] byteArray)
		{
			MemoryStream stream = new MemoryStream(byteArray);
			BinaryReader reader = new BinaryReader(stream);
			return reader.ReadUInt32();
		}

		internal static Byte[] StringToByteArray(string str)
		{
			MemoryStream stream = new MemoryStream();
			BinaryWriter writer = new BinaryWriter(stream);
			writer.Write(str);
			return stream.ToArray();
		}

		internal static string ByteArrayToString(Byte[] byteArray)
		{
			MemoryStream stream = new MemoryStream(byteArray);
			BinaryReader reader = new BinaryReader(stream);
			// ReadString expects the 7-bit length prefix written by StringToByteArray; if the
			// prefix claims more bytes than remain, it throws and GetString returns 0.
			return reader.ReadString();
		}
		#endregion

		#region private functions
		internal static bool InsertBytes(Byte[] bufferArray, Byte[] ArrayToAdd, long nOffSet)
		{
			try
			{
				// Rejects data that would run past the buffer end without copying anything: 4
				// bytes at offset 6 of an 8-byte buffer fail (10 > 8), while offset 4 fits exactly
				// and fills indices 4 to 7.
				if (ArrayToAdd.Length + nOffSet > bufferArray.Length)
				{
					SalTrace.WriteLine("SalStruct", "InsertBytes", "Data input request exceeds capacity of buffer array.", System.Diagnostics.TraceLevel.Warning);
					return false;
				}

				// A negative offset passes the check above but throws on the first write, ending
				// in the catch.
				int start = (int)nOffSet ;
				int end = start + (ArrayToAdd.Length-1);
				for (int i = start; i <= end; i++)
				{
					bufferArray[i] = ArrayToAdd[i-start];
				}
			}
			catch (Exception ex)
			{
				SalTrace.WriteLine("SalStruct", "InsertBytes", ex.Message, System.Diagnostics.TraceLevel.Error);
				return false;
			}
			return true;
		}

		internal static Byte[] GetBytes(Byte[] bufferArray, long nOffset, int bytesToGet)
        {
            try
            {
				// Same bounds rule as InsertBytes; null means out of range or failure, and each
				// getter maps null to 0.
				if(nOffset + bytesToGet > bufferArray.Length)
                {
					SalTrace.WriteLine("SalStruct", "GetBytes", "Location of requested bytes exceeds capacity of buffer array.", System.Diagnostics.TraceLevel.Warning);
					return null;
				}

				// A new array is returned, so later changes to bufferArray do not affect the bytes
				// handed to the decoders.
				Byte[] newArray = new Byte[bytesToGet];
				int start = (int)nOffset ;
				int end = start + (bytesToGet-1);
				for (int i = start; i <= end ; i++)
				{
					newArray[i - start] = bufferArray[i];	
				}
				return newArray;
			}
			catch (Exception ex)
            {
				SalTrace.WriteLine("SalStruct", "GetBytes", ex.Message, System.Diagnostics.TraceLevel.Error);
				return null;
			}
        }
		#endregion

	}


}
