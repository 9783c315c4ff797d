using System.Collections;
using Xunit;

namespace Dalriza.Tests.Library
{
	public class ValueTableTests
	{
		[Fact]
		public void ValuesBySubTablesAndChangeEventsWithTheParentsMapping()
		{
			ValueTable root = new ValueTable();
			ValueTable page = new ValueTable();
			root.AddTable(new PropertyMapping("Page"), page);
			ArrayList changes = new ArrayList();
			root.AddValueChanged(delegate(object sender, ChangeArgs args)
			{
				changes.Add(args.Mapping.Name + ":" + args.OldValue + ">" + args.NewValue);
			});

			root.SetValue("Title", "A");
			root.SetValue("Title", "B");
			page.SetValue("Width", 10);

			Assert.Equal("B", root.GetValue("Title"));
			Assert.Equal(10, page.GetValue("Width"));
			Assert.Same(page, root.GetTable("Page"));
			Assert.Same(page, root["Page"]);
			Assert.Equal(new object[] { "Title:>A", "Title:A>B", "Page:>10" }, changes.ToArray());

			root.ClearValues();
			Assert.Null(root.GetValue("Title"));
			Assert.Null(page.GetValue("Width"));
			Assert.Same(page, root["Page"]);
		}
	}
}
