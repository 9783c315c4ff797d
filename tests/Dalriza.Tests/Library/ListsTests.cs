using System;
using System.IO;
using Dalriza;
using Dalriza.Common;
using Xunit;

namespace Dalriza.Tests.Library
{
	public class ListsTests
	{
		[Fact]
		public void AStrictListTakesOnlyItsElementTypeAndWhenUniqueNoSecondCopy()
		{
			StrictArrayList list = new StrictArrayList(typeof(string));
			list.IsUniqueElements = true;
			string a = "a";
			Assert.Equal(0, list.Add(a));
			Assert.Equal(0, list.Add(a));
			list.Insert(0, "b");
			list.Insert(0, a);
			Assert.Equal(new object[] { "b", "a" }, list.ToArray());
			Assert.Throws<ArgumentException>(() => list.Add(1));

			StrictArrayList copies = new StrictArrayList(typeof(string), new object[] { "x", "x" });
			Assert.Equal(2, copies.Count);
		}

		[Fact]
		public void TheRecentFileListKeepsTheNewestFirstWithoutRepeatsAndIsStored()
		{
			MRUItemList list = new MRUItemList(2);
			list.Insert("one", "c:\\a.sdx", null, false);
			list.Insert("two", "c:\\b.sdx", null, false);
			list.Insert("again", "c:\\a.sdx", 5, false);
			list.Insert("three", "c:\\c.sdx", null, false);
			Assert.Equal(2, list.Count);
			Assert.Equal("c:\\c.sdx", list.GetItem(0).GetValue());
			Assert.Equal("again", list.GetItem(1).GetKey());

			MemoryStream stream = new MemoryStream();
			new BinaryStoreFormatter().Save(stream, list);
			stream.Position = 0;
			MRUItemList loaded = (MRUItemList)new BinaryStoreFormatter().Load(stream);
			Assert.Equal(2, loaded.Count);
			Assert.True(loaded.GetItem(1).MatchesItem(list.GetItem(1), true));
			Assert.Equal(5, loaded.GetItem(1).GetTag());
		}
	}
}
