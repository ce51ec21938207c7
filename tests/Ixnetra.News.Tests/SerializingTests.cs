/*
 * Round-trips objects through Serializator, once in memory and once through a file. The checks are
 * that a shared reference stays shared, boxed values and dates come back equal, and a type listed
 * in ManagedTypes returns with its field values.
 */
using System;
using System.Collections;
using System.IO;
using Ixnetra.News.Serializing;
using Xunit;

namespace Ixnetra.News.Tests
{
	/// <summary>
	/// A plain type with public fields that the second test adds to ManagedTypes.
	/// </summary>
	[Serializable]
	public class SurrogatedNode
	{
		public string Name;
		public int Count;
	}

	public class SerializingTests
	{
		[Fact]
		public void RoundTripKeepsTheObjectGraph()
		{
			ArrayList shared = new ArrayList(new object[] { 1, "two", 3.5 });
			Hashtable graph = new Hashtable();
			graph["a"] = shared;
			graph["b"] = shared;
			graph["when"] = new DateTime(2026, 12, 15);

			Serializator s = new Serializator();
			MemoryStream m = new MemoryStream();
			s.Serialize(m, graph);
			m.Position = 0;
			Hashtable back = (Hashtable)s.Deserialize(m);

			Assert.Equal(new object[] { 1, "two", 3.5 }, ((ArrayList)back["a"]).ToArray());
			// The list stored under two keys comes back as one object, not two copies.
			Assert.Same(back["a"], back["b"]);
			Assert.Equal(new DateTime(2026, 12, 15), back["when"]);
		}

		[Fact]
		public void ManagedTypesAreReadThroughTheSurrogateFromAFile()
		{
			// ManagedTypes is static and shared by all Serializators in the process, so the type
			// is added only when absent and a repeated run does not add it twice.
			if (!Serializator.ManagedTypes.Contains(typeof(SurrogatedNode)))
				Serializator.ManagedTypes.Add(typeof(SurrogatedNode));
			string file = Path.GetTempFileName();
			Serializator s = new Serializator();
			s.SerializeToFile(file, new SurrogatedNode { Name = "cube", Count = 7 });
			SurrogatedNode back = (SurrogatedNode)s.DeserializeFromFile(file);
			File.Delete(file);

			Assert.Equal("cube", back.Name);
			Assert.Equal(7, back.Count);
		}
	}
}
