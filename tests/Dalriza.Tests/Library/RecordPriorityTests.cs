using System.Collections;
using Xunit;

namespace Dalriza.Tests.Library
{
	public class RecordPriorityTests
	{
		private class Task : DataRecord3
		{
			private Hashtable values = new Hashtable();
			public Task(int id, int priority, int ordinal)
			{
				RecordId = id;
				SetPriority(priority, false);
				SetOrdinal(ordinal, false);
			}
			public override object this[string name] { get { return values[name]; } set { values[name] = value; } }
			public override object this[int index] { get { return values[index]; } set { values[index] = value; } }
		}

		[Fact]
		public void ThePriorityManagerRanksShiftsAndOrdersRecords()
		{
			RecordPriorityManager manager = new RecordPriorityManager();
			Task a1 = new Task(1, 1, 0);
			Task a2 = new Task(2, 2, 0);
			Task b = new Task(3, 100, 5);
			Task done = new Task(4, 1, 0);
			done.SetPriorityCompleted(true);

			Assert.True(manager.IsRankPrioritized(a1));
			Assert.False(manager.IsRankPrioritized(b));
			Assert.False(manager.IsRankPrioritized(done));
			Assert.True(manager.EqualRankedPriority(a1, new Task(5, 1, 9)));
			Assert.False(manager.EqualRankedPriority(a1, done));

			manager.ShiftPriorityDown(a2, a1, 99, true);
			Assert.Equal(3, a2.GetPriority());
			manager.ShiftPriorityDown(a1, b, 99, true);
			Assert.Equal(1, a1.GetPriority());
			manager.ShiftPriorityDown(b, new Task(6, 100, 2), 99, true);
			Assert.Equal(6, b.GetOrdinal());
			manager.ShiftOrdinalDown(b, new Task(7, 100, 9), true);
			Assert.Equal(6, b.GetOrdinal());

			ArrayList tasks = new ArrayList(new object[] { b, a2, new Task(8, 1, 3), a1 });
			tasks.Sort(new RecordComparer(manager));
			Assert.Equal(new object[] { 1, 8, 2, 3 }, new object[] { ((Task)tasks[0]).RecordId, ((Task)tasks[1]).RecordId, ((Task)tasks[2]).RecordId, ((Task)tasks[3]).RecordId });
		}
	}
}
