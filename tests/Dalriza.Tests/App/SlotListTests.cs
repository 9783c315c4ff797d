using Dalriza.SDE;
using Xunit;

namespace Dalriza.Tests.App
{
	public class SlotListTests
	{
		[Fact]
		public void SlotsKeepTheirInsertionOrderAndLastIsTheNewest()
		{
			SlotList slots = new SlotList();
			Assert.Null(slots.Last());

			slots.Add(10, 20, 30, 40, 1, true, false);
			slots.Add(50, 60, 70, 80, 2, false, true);

			SlotRecord first = slots.ItemAt(0);
			Assert.Equal(0, first.Index);
			Assert.Equal(10, first.X);
			Assert.Equal(20, first.Y);
			Assert.True(first.Visible);

			SlotRecord last = slots.Last();
			Assert.Same(slots.ItemAt(1), last);
			Assert.Equal(1, last.Index);
			Assert.Equal(2, last.Depth);
			Assert.True(last.Locked);
			Assert.Throws<System.ArgumentOutOfRangeException>(() => slots.ItemAt(2));
		}
	}
}
