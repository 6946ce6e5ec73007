/*
 * Checks the FastInvoke, FastGetValue and FastSetValue extensions on Sample's constructor,
 * methods, property and field. It also checks that the shared property cache returns the same
 * accessor object for the same PropertyInfo.
 */
using System.Reflection;
using Elmerio.TD.DotNetExplorer.GAIL.Tests.Samples;
using FastReflectionLib;
using Xunit;

namespace Elmerio.TD.DotNetExplorer.GAIL.Tests
{
	// The fast reflection extension methods and their caches.
	public class FastReflectionTests
	{
		[Fact]
		public void InvokesConstructsAndAccessesMembers()
		{
			Sample sample = (Sample)typeof(Sample).GetConstructor(new[] { typeof(string) }).FastInvoke("eve");
			Assert.Equal("eve", sample.Name);
			Assert.Equal(5, typeof(Sample).GetMethod("Add", new[] { typeof(int), typeof(int) }).FastInvoke(sample, 2, 3));
			// A static method is invoked with null as the instance.
			Assert.Equal(8, typeof(Sample).GetMethod("Twice").FastInvoke(null, 4));

			PropertyInfo name = typeof(Sample).GetProperty("Name");
			name.FastSetValue(sample, "ivy");
			Assert.Equal("ivy", name.FastGetValue(sample));
			sample.Count = 3;
			// Count is a field, so it is set directly and then read through the field accessor.
			Assert.Equal(3, typeof(Sample).GetField("Count").FastGetValue(sample));

			// one invoker per member, built once
			Assert.Same(FastReflectionCaches.PropertyAccessorCache.Get(name), FastReflectionCaches.PropertyAccessorCache.Get(name));
		}
	}
}
