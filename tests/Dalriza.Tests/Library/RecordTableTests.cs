using System;
using System.Collections;
using System.Data;
using Dalriza.Record;
using Xunit;

namespace Dalriza.Tests.Library
{
	public class RecordTableTests
	{
		public class TaskRecord : DataRecord2
		{
			public TaskRecord(DataRow row) : base(row) { }
			protected override void InitializeDatabaseTable() { }
			public override object RecordId
			{
				get { return DataRow != null && DataRow.RowState != DataRowState.Deleted && DataRow.RowState != DataRowState.Detached ? DataRow["Id"] : null; }
				set { }
			}
		}

		private class Database : IDatabase
		{
			public int DirtyCount;
			private DatabaseStrategy strategy = new DatabaseStrategy();
			public DatabaseStrategy Strategy { get { return strategy; } }
			public void SetDirty() { DirtyCount++; }
		}

		private static DataTable MakeTable()
		{
			DataTable table = new DataTable("Tasks");
			table.Columns.Add("Id", typeof(int));
			table.Columns.Add("Name", typeof(string));
			table.Columns.Add(StringTable.NORMAL_DATABASE_COLUMN_ORDINAL, typeof(int));
			table.PrimaryKey = new DataColumn[] { table.Columns["Id"] };
			table.Rows.Add(1, "a", 0);
			table.Rows.Add(2, "b", 1);
			table.Rows.Add(3, "b", 2);
			return table;
		}

		private static ArrayList Ids(DataRecord3[] records)
		{
			ArrayList ids = new ArrayList();
			foreach (DataRecord3 record in records)
				ids.Add(record.RecordId);
			ids.Sort();
			return ids;
		}

		[Fact]
		public void TheTableFindsRecordsByKeyAndColumnAndKeepsItsIndexesOnChanges()
		{
			Database database = new Database();
			DataTable table = MakeTable();
			RecordTable records = new RecordTable(database, table, Guid.NewGuid(), null, "Id", typeof(TaskRecord));
			records.AddIndex("Name");
			RecordSelectCriteria byB = new RecordSelectCriteria(new RecordSelectFilter("Name", RecordSelectFilter.EqualOperator, "b"));
			ArrayList changed = new ArrayList();
			records.RecordChanged += delegate(object sender, RecordChangedEventArgs e) { changed.Add(e.Action); };

			Assert.Equal("a", records.GetBaseRecordWithId(1)["Name"]);
			Assert.Same(records.GetBaseRecordWithId(2), records.GetBaseRecordWithId(2));
			Assert.Null(records.GetBaseRecordWithId(9));
			Assert.Null(records.GetBaseRecordWithId(null));
			Assert.NotNull(records.GetMatchingIndex(byB));
			Assert.Equal(new object[] { 2, 3 }, Ids(records.SelectBase(byB)).ToArray());

			table.Rows.Add(4, "b", 3);
			table.Rows.Find(2)["Name"] = "c";
			table.Rows.Find(3).Delete();
			Assert.Equal(new object[] { 4 }, Ids(records.SelectBase(byB)).ToArray());
			Assert.Equal("b", records.GetBaseRecordWithId(4)["Name"]);
			Assert.Null(records.GetBaseRecordWithId(3));
			Assert.Equal(3, records.SelectBase(null).Length);
			Assert.Equal(new object[] { DataRowAction.Add, DataRowAction.Change, DataRowAction.Delete }, changed.ToArray());
			Assert.Equal(3, database.DirtyCount);
		}

		[Fact]
		public void WithoutAnIndexTheTableSelectsTheRowsOfEqualValueAndWritesOtherOperatorsAsTheyAre()
		{
			RecordTable records = new RecordTable(new Database(), MakeTable(), Guid.NewGuid(), null, "Id", typeof(TaskRecord));
			RecordSelectCriteria byB = new RecordSelectCriteria(new RecordSelectFilter("Name", RecordSelectFilter.EqualOperator, "b"));

			Assert.Null(records.GetMatchingIndex(byB));
			Assert.Equal(new object[] { 2, 3 }, Ids(records.SelectBase(byB)).ToArray());
			byB.GetFilters().Add(new RecordSelectFilter("Id", ">", 2));
			Assert.Equal(new object[] { 3 }, Ids(records.SelectBase(byB)).ToArray());
		}

		[Fact]
		public void ThePriorityManagersPriorityAndOrdinalChangeUndoesAndRedoes()
		{
			Database database = new Database();
			RecordTable records = new RecordTable(database, MakeTable(), Guid.NewGuid(), null, "Id", typeof(TaskRecord));
			DataRecord3 task = records.GetBaseRecordWithId(2);
			RecordPriorityManager manager = new RecordPriorityManager();
			UndoManager2 undo = new UndoManager2();

			task.SetPriority(100, false);
			undo.Record(manager.SetPriority(task, 102, 7, true));
			Assert.Equal(102, task.GetPriority());
			Assert.Equal(7, task.GetOrdinal());
			undo.Undo();
			Assert.Equal(100, task.GetPriority());
			Assert.Equal(1, task.GetOrdinal());
			undo.Redo();
			Assert.Equal(102, task.GetPriority());
			Assert.Equal(7, task.GetOrdinal());
		}

		[Fact]
		public void ImportingValuesWithTheKeysStrippedKeepsTheRecordsOwnKey()
		{
			DataTable table = MakeTable();
			DataTable other = MakeTable();
			other.Rows.Add(7, "z", 9);
			TaskRecord task = new TaskRecord(table.Rows.Find(1));

			task.ImportValues(other.Rows.Find(7), true);
			Assert.Equal(1, table.Rows[0]["Id"]);
			Assert.Equal("z", table.Rows[0]["Name"]);
			// a record without a row takes nothing
			new TaskRecord(null).ImportValues(other.Rows.Find(7), true);
		}

		private class ByIdDescending : IComparer
		{
			public int Compare(object x, object y)
			{
				return ((int)((DataRecord3)y).RecordId).CompareTo((int)((DataRecord3)x).RecordId);
			}
		}

		[Fact]
		public void TheCollectionSearchesItsRecordsInTheOrderOfTheComparerGiven()
		{
			RecordTable records = new RecordTable(new Database(), MakeTable(), Guid.NewGuid(), null, "Id", typeof(TaskRecord));
			RecordCollection collection = new RecordCollection(records, null);
			DataRecord3 last = records.GetBaseRecordWithId(3);

			Assert.Equal(0, collection.BinarySearch(last, new ByIdDescending()));
			// the default search is in the records' own (ordinal) order again, under the collection's own lock
			lock (collection.SyncRoot)
				Assert.Equal(2, collection.BinarySearch(last));
		}
	}
}
