using System;
using System.Collections;
using System.Drawing;
using System.IO;
using Dalriza.Common;
using Dalriza.Model.Persistence;
using Xunit;

namespace Dalriza.Tests.Library
{
	public class ObjectStoreTests
	{
		[PersistentType("{6A0C3A51-33F5-4D27-9B3B-6E4A4C0B1F10}", 0, StoreStructureLayout.Variable)]
		public class Shape
		{
			[Field("Name", 0)] public string Name;
			[Field("Bounds", 0)] public Rectangle Bounds;
			[Field("Fill", 0)] public Color Fill;
			[Field("Style", 0)] public DayOfWeek Style;
			[Field("Points", 0)] public int[] Points;
			[Field("Items", 0)] public ArrayList Items;
			[Field("Table", 0)] public Hashtable Table;
			[Field("Partner", 0)] public Shape Partner;
			[Field("Tags", 0)] [ItemType(typeof(ListFieldSerializer))] public ArrayList Tags;
		}

		private static MemoryStream Saved(object graph)
		{
			MemoryStream stream = new MemoryStream();
			new BinaryStoreFormatter().Save(stream, graph);
			stream.Position = 0;
			return stream;
		}

		[Fact]
		public void AGraphOfStoredObjectsLoadsBackEqual()
		{
			MRUListItem recent = new MRUListItem("k", "c:\\a.sdx", 7);
			Shape shape = new Shape();
			shape.Name = "lifeline";
			shape.Bounds = new Rectangle(1, 2, 3, 4);
			shape.Fill = Color.FromArgb(10, 20, 30);
			shape.Style = DayOfWeek.Friday;
			shape.Points = new int[] { 5, 6, 7 };
			shape.Items = new ArrayList(new object[] { recent, "text", recent });
			shape.Table = new Hashtable();
			shape.Table["one"] = 1;
			shape.Partner = new Shape();
			shape.Partner.Name = "partner";
			shape.Partner.Partner = shape;
			shape.Partner.Tags = new ArrayList();
			shape.Tags = new ArrayList(new object[] { "a", 2 });

			BinaryStoreFormatter formatter = new BinaryStoreFormatter();
			Shape loaded = (Shape)formatter.Load(Saved(shape));

			Assert.Equal("lifeline", loaded.Name);
			Assert.Equal(new Rectangle(1, 2, 3, 4), loaded.Bounds);
			Assert.Equal(shape.Fill.ToArgb(), loaded.Fill.ToArgb());
			Assert.Equal(DayOfWeek.Friday, loaded.Style);
			Assert.Equal(new int[] { 5, 6, 7 }, loaded.Points);
			Assert.Equal(3, loaded.Items.Count);
			MRUListItem item = (MRUListItem)loaded.Items[0];
			Assert.True(item.MatchesItem(recent, true));
			Assert.Equal(7, item.GetTag());
			Assert.Same(item, loaded.Items[2]);
			Assert.Equal(1, loaded.Table["one"]);
			Assert.Equal("partner", loaded.Partner.Name);
			Assert.Same(loaded, loaded.Partner.Partner);
			Assert.Equal(new object[] { "a", 2 }, loaded.Tags.ToArray());
			// the same formatter loads another stream, whose objects are numbered from the start again
			Assert.True(((MRUListItem)formatter.Load(Saved(recent))).MatchesItem(recent, true));
		}

		[Fact]
		public void AForeignStreamGivesStoreFormatExceptionATruncatedOneEndOfStream()
		{
			MemoryStream stream = new MemoryStream();
			new BinaryStoreFormatter().Save(stream, new MRUListItem("k", "v"));
			byte[] data = stream.ToArray();

			Assert.Throws<StoreFormatException>(() => new BinaryStoreFormatter().Load(new MemoryStream(new byte[] { 0x1F, 0x09 })));
			Assert.Throws<StoreFormatException>(() => new BinaryStoreFormatter().Load(new MemoryStream(new byte[] { 26, 0x7E })));
			Exception truncated = Xunit.Record.Exception(() => new BinaryStoreFormatter().Load(new MemoryStream(data, 0, data.Length - 3)));
			Assert.IsType<EndOfStreamException>(truncated);
		}
	}
}
