/*
 * Defines the types the explorer and bridge tests work on. Their members cover overloads, ref and
 * out parameters, object parameters and returns, arrays, enums, dates, statics, a constant and a
 * field.
 */
using System;

namespace Elmerio.TD.DotNetExplorer.GAIL.Tests.Samples
{
	// The small assembly that the explorer and the bridge work on: this test assembly's own types.
	public enum Color { Red, Green, Blue = 5 }
	/// <summary>
	/// An enum with a long underlying type and a negative item, which the explorer tests read as
	/// -1.
	/// </summary>
	public enum Offset : long { Before = -1, At = 0 }

	public class Sample
	{
		public const int Limit = 10;
		public int Count;

		public Sample() { Name = "none"; }
		public Sample(string name) { Name = name; }

		public string Name { get; set; }
		public Color Shade { get; set; }

		public int Add(int a, int b) { return a + b; }
		public string Add(string a, string b) { return a + "|" + b; }
		/// <summary>
		/// b is built from a before a is doubled: with a=7, b becomes "was 7" and a becomes 14.
		/// </summary>
		public void Swap(ref int a, out string b) { b = "was " + a; a = a * 2; }
		public Sample Child() { return new Sample(Name + ".child"); }
		public string NameOf(Sample other) { return other.Name; }
		public bool Is(object other) { return other == this; }
		public int Sum(int[] values) { int s = 0; foreach (int v in values) s += v; return s; }
		public int[] Range(int n) { int[] r = new int[n]; for (int i = 0; i < n; i++) r[i] = i; return r; }
		public Color Next(Color c) { return c == Color.Red ? Color.Blue : Color.Red; }
		public DateTime NextDay(DateTime d) { return d.AddDays(1); }
		public static int Twice(int n) { return n * 2; }
		public static void Nothing() { }
	}
}
