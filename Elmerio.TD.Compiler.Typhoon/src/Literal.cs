using System;
using System.Globalization;
using System.Reflection.Emit;
using System.Text;

namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// A constant written in the code: a string, a number (a whole number or hex number is a
    /// native long, one with a fraction or exponent a native decimal; the operator rules widen
    /// them) or a date (yyyy-MM-dd[-HH.mm.ss[.ffffff]]).
    /// </summary>
    public class Literal
    {
        static readonly CultureInfo invariant = CultureInfo.InvariantCulture;

        private TokenDataType mDataType;
        private int mhItem;

        public Literal(string text, TokenDataType dataType)
        {
            Text = text;
            mDataType = dataType;
        }

        /// <summary>
        /// The text as the tokenizer read it: without quotes for strings, where an embedded
        /// backslash, quote or double quote stands as \\, \' or \".
        /// </summary>
        public string Text { get; private set; }

        /// <summary>
        /// Set when the literal is the operand of a unary minus; it then loads its negative value.
        /// </summary>
        public bool Negative { get; set; }

        public Datatype ConvertedType { get; private set; }

        public void Analyze(int hItem, bool asTemplate)
        {
            mhItem = hItem;
            switch (mDataType)
            {
                case TokenDataType.TokenDatastring:
                    ConvertedType = Datatype.String;
                    break;
                case TokenDataType.TokenDataDate:
                    ConvertedType = Datatype.Date;
                    break;
                case TokenDataType.TokenDataHex:
                    ConvertedType = Datatype.LongNative;
                    break;
                case TokenDataType.TokenDataint:
                    long whole;
                    ConvertedType = long.TryParse(Text, NumberStyles.None, invariant, out whole) ? Datatype.LongNative : Datatype.DecimalNative;
                    NumberValue();
                    break;
                default:
                    ConvertedType = Datatype.DecimalNative;
                    NumberValue();
                    break;
            }
        }

        /// <summary>
        /// The value as a number; one that does not fit a decimal is reported.
        /// </summary>
        private decimal NumberValue()
        {
            decimal value;
            if (mDataType == TokenDataType.TokenDataHex)
                return long.Parse(Text.Substring(2), NumberStyles.HexNumber, invariant);
            if (!decimal.TryParse(Text, NumberStyles.Float, invariant, out value))
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileNumericLiteralTooBig, ErrorSeverity.Default, mhItem, Text);
            return Negative ? -value : value;
        }

        public void EmitLoad()
        {
            EmitEngine emit = CompilationContext.EmitEngine;
            if (ConvertedType == Datatype.String)
            {
                emit.AddCodeLine(OpCodes.Ldstr, QuoteIL(Text), mhItem);
            }
            else if (ConvertedType == Datatype.LongNative)
            {
                emit.AddCodeLine(OpCodes.Ldc_I8, ((long)NumberValue()).ToString(invariant), mhItem);
            }
            else if (ConvertedType == Datatype.Date)
            {
                emit.AddCodeLine(OpCodes.Ldc_I8, ParseDate(Text).Ticks.ToString(invariant), mhItem);
                emit.AddCodeLine(OpCodes.Newobj, "instance void [mscorlib]System.DateTime::.ctor(int64)", mhItem);
                emit.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::op_Implicit(valuetype [mscorlib]System.DateTime)", mhItem);
            }
            else
            {
                EmitDecimal(NumberValue(), mhItem);
            }
        }

        /// <summary>
        /// The value as constant text: numbers in invariant form, strings unchanged.
        /// </summary>
        public string ResolveConstant(Datatype constType, int hItem)
        {
            mhItem = hItem;
            if (mDataType == TokenDataType.TokenDatastring || mDataType == TokenDataType.TokenDataDate)
                return Text;
            return NumberValue().ToString(invariant);
        }

        /// <summary>
        /// Pushes a System.Decimal built from its bits, so no precision is lost.
        /// </summary>
        internal static void EmitDecimal(decimal value, int hItem)
        {
            int[] bits = decimal.GetBits(value);
            EmitEngine emit = CompilationContext.EmitEngine;
            emit.AddCodeLine(OpCodes.Ldc_I4, bits[0].ToString(invariant), hItem);
            emit.AddCodeLine(OpCodes.Ldc_I4, bits[1].ToString(invariant), hItem);
            emit.AddCodeLine(OpCodes.Ldc_I4, bits[2].ToString(invariant), hItem);
            emit.AddCodeLine(value < 0 ? OpCodes.Ldc_I4_1 : OpCodes.Ldc_I4_0, hItem);
            emit.AddCodeLine(OpCodes.Ldc_I4, ((bits[3] >> 16) & 0xFF).ToString(invariant), hItem);
            emit.AddCodeLine(OpCodes.Newobj, "instance void [mscorlib]System.Decimal::.ctor(int32, int32, int32, bool, uint8)", hItem);
        }

        /// <summary>
        /// A string in the tokenizer's form (a backslash, quote or double quote stands escaped by a
        /// backslash, as IL writes them too) as an IL string literal in double quotes.
        /// </summary>
        internal static string QuoteIL(string value)
        {
            StringBuilder sb = new StringBuilder("\"");
            foreach (char c in value)
            {
                switch (c)
                {
                    case '\n': sb.Append("\\n"); break;
                    case '\r': sb.Append("\\r"); break;
                    case '\t': sb.Append("\\t"); break;
                    default:
                        if (c < 32)
                            sb.Append("\\").Append(Convert.ToString(c, 8).PadLeft(3, '0'));
                        else
                            sb.Append(c);
                        break;
                }
            }
            return sb.Append('"').ToString();
        }

        private static DateTime ParseDate(string text)
        {
            string[] formats = { "yyyy-MM-dd", "yyyy-MM-dd-HH.mm.ss", "yyyy-MM-dd-HH.mm.ss.ffffff" };
            return DateTime.ParseExact(text, formats, invariant, DateTimeStyles.None);
        }
    }
}
