/*
 * Tests the conversion between ObjectValue lists and the bridge's XML payloads in both directions.
 * It also tests TypeMap, which maps .NET types to SAL type names and kinds and converts payload
 * values to parameter types. Serialize writes a Parameter element with one child per value.
 * Deserialize reads a Parameters element into an ObjectValueList, and reports malformed XML by
 * returning false with a null list.
 */
using System;
using Elmerio.TD.DotNetExplorer.GAIL.Tests.Samples;
using SalCDK;
using Xunit;

namespace Elmerio.TD.DotNetExplorer.GAIL.Tests
{
	// The bridge's XML payloads both ways, and the type map between .NET and SAL.
	public class SerializerTests
	{
		[Fact]
		public void SerializesValuesArraysObjectsAndNull()
		{
			LibManager lib = new LibManager();
			ObjectValueList values = new ObjectValueList
			{
				new ObjectValue { Prefix = "BOOLEAN", Value = true },
				new ObjectValue { Prefix = "STRING", Value = "a<b" },
				new ArrayValue { Items = new ObjectValueList { new ObjectValue { Prefix = "NUMBER", Value = 1 } } },
				new ObjectValue { IsComplexObject = true, Value = 7, ClassName = "X.Y" },
				NullValue.Value
			};
			string payLoad = null;
			// Strings are escaped (a<b becomes a&lt;b), booleans are written in upper case, and
			// arrays carry their length. Objects are written by ID and class, and a null value
			// becomes ObjectNull.
			Assert.True(lib.Serialize(values, ref payLoad));
			Assert.Equal("<Parameter><BOOLEAN>TRUE</BOOLEAN><STRING>a&lt;b</STRING><ARRAY length=\"1\"><NUMBER>1</NUMBER></ARRAY>"
				+ "<ObjectInstance><ObjectID>7</ObjectID><Class>X.Y</Class></ObjectInstance><ObjectNull /></Parameter>", payLoad);
			// the shared writer starts each payload afresh
			Assert.True(lib.Serialize(new ObjectValue { Prefix = "NUMBER", Value = 2 }, ref payLoad));
			Assert.Equal("<Parameter><NUMBER>2</NUMBER></Parameter>", payLoad);
		}

		[Fact]
		public void DeserializesEveryKindOfElement()
		{
			LibManager lib = new LibManager();
			ObjectValueList values;
			Assert.True(lib.Deserialize("<Parameters><Number numtype=\"Int64\" byref=\"true\">5</Number>"
				+ "<Enum><Value>2</Value><Type>T.E</Type></Enum>"
				+ "<Array byref=\"true\"><ArrayType>System.String</ArrayType><ArrayValues><String>x</String><String>y</String></ArrayValues></Array>"
				+ "<Binary binarytype=\"Byte[]\">AQI=</Binary>"
				+ "<ObjectNull Type=\"T.C\" Assembly=\"A\"/>"
				+ "<ObjectInstance><ObjectID>9</ObjectID><Class>T.C</Class><ByRef>true</ByRef></ObjectInstance></Parameters>", out values));
			Assert.Equal(6, values.Count);
			// A deserialized number keeps its text and its numtype, and the byref attribute sets
			// IsRefValue.
			Assert.Equal(new object[] { "5", "Int64", true }, new object[] { values[0].Value, values[0].NumType, values[0].IsRefValue });
			Assert.True(values[1].IsEnum && values[1].IsComplexObject && "T.E" == values[1].ClassName && "2".Equals(values[1].Value));
			ArrayValue array = Assert.IsType<ArrayValue>(values[2]);
			Assert.True(array.IsRefValue);
			Assert.Equal("System.String", array.ClassName);
			Assert.Equal(new object[] { "x", "y" }, array.Items.GetValues());
			// Binary element content is decoded from Base64 into the bytes listed in the
			// assertion.
			Assert.Equal(new byte[] { 1, 2 }, values[3].Value);
			Assert.True(values[4].IsNull && values[4].IsComplexObject && values[4].Assembly == "A");
			Assert.True(values[5].IsRefValue && "9".Equals(values[5].Value));

			// Truncated XML fails with a null list. An empty payload succeeds but also gives a
			// null list, so callers must check for null even on success.
			Assert.False(lib.Deserialize("<Parameters><Number>", out values));
			Assert.Null(values);
			Assert.True(lib.Deserialize("", out values));
			Assert.Null(values);
		}

		[Fact]
		public void DeserializesStringsAndBinary()
		{
			LibManager lib = new LibManager();
			string text = "a &amp; b";
			Assert.True(lib.DeserializeString(ref text));
			Assert.Equal("a & b", text);
			text = "a < b";
			// Text that is not valid escaped XML makes DeserializeString return false and leaves
			// the string unchanged.
			Assert.False(lib.DeserializeString(ref text));
			Assert.Equal("a < b", text);

			byte[] bytes = null;
			Assert.True(lib.DeserializeBinary("AQID", ref bytes));
			Assert.Equal(new byte[] { 1, 2, 3 }, bytes);
			Assert.False(lib.DeserializeBinary("not base64!", ref bytes));
		}

		[Fact]
		public void MapsTypesBetweenNetAndSal()
		{
			// An int array maps to Number like its element type, and an enum maps to Number. A
			// by-ref byte array is still Binary.
			Assert.Equal(SalDataType.Number, TypeMap.ToSalType(typeof(int[])));
			Assert.Equal(SalDataType.Number, TypeMap.ToSalType(typeof(Color)));
			Assert.Equal(SalDataType.Binary, TypeMap.ToSalType(typeof(byte[]).MakeByRefType()));
			Assert.Equal(SalDataType.Number, TypeMap.ToSalType(typeof(byte)));
			// These name lookups ignore case: both "Date/Time" and "number" are matched.
			Assert.Equal(SalDataType.DateTime, TypeMap.ToSalType("Date/Time"));
			// object types are neither simple kinds: ClassId and ADK name the same value
			Assert.Equal(SalDataType.ClassId, TypeMap.ToSalType(typeof(Sample)));
			Assert.Equal("DATE/TIME", TypeMap.MapToSalType(typeof(DateTime)));
			Assert.Equal("BINARY", TypeMap.MapToSalType(typeof(sbyte[])));
			Assert.Equal("Elmerio_TD_DotNetExplorer_GAIL_Tests_Samples_Sample", TypeMap.MapToSalType(typeof(Sample)));
			Assert.Equal(typeof(long), TypeMap.MapNumberType("Int64"));
			Assert.Equal(typeof(int), TypeMap.ToNETType("number"));
			// ToNETType has no .NET type for BINARY and throws a plain Exception.
			Assert.Throws<Exception>(() => TypeMap.ToNETType("BINARY"));
		}

		[Fact]
		public void ConvertsPayloadValuesToParameterTypes()
		{
			object[] converted = TypeMap.ConvertToType(
				new[] { typeof(Color), typeof(int[]), typeof(long).MakeByRefType(), typeof(bool), typeof(int), typeof(DateTime), typeof(double) },
				new object[] { "5", new ObjectValueList { new ObjectValue { Value = "3" }, new ObjectValue { Value = "4" } }, "6", "True", "", "", "" });
			Assert.Equal(Color.Blue, converted[0]);
			Assert.Equal(new[] { 3, 4 }, converted[1]);
			Assert.Equal(6L, converted[2]);
			Assert.Equal(true, converted[3]);
			// an empty string stands for the kind's default
			Assert.Equal(0, converted[4]);
			Assert.Equal(new DateTime(), converted[5]);
			Assert.Equal(0d, converted[6]);
			// A non-empty string that does not parse is not replaced by a default; it throws
			// FormatException.
			Assert.Throws<FormatException>(() => TypeMap.ConvertToType(new[] { typeof(int) }, new object[] { "x" }));
		}
	}
}
