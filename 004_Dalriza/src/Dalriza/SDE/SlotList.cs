/*
 * Keeps SlotRecord entries in insertion order, building each from raw geometry and flags and
 * handing back any entry by position or the latest one.
 */
using System.Collections;

namespace Dalriza.SDE
{
	public class SlotList
	{
		private ArrayList items = new StrictArrayList(typeof(SlotRecord));

		public SlotList()
		{
		}

		public void Add(int x, int y, int width, int height, int depth, bool visible, bool locked)
		{
			// Index is read before the add, so the first record gets 0 and each record's Index
			// matches the position ItemAt uses.
			int index = items.Count;
			SlotRecord record = new SlotRecord(index, x);
			record.Height = height;
			record.Depth = depth;
			record.Y = y;
			record.Width = width;
			record.Visible = visible;
			record.Locked = locked;

			items.Add(record);
		}

		public SlotRecord ItemAt(int index)
		{
			return (SlotRecord)items[index];
		}

		public SlotRecord Last()
		{
			int count = items.Count;
			// An empty list yields null here rather than an exception.
			if ( count > 0 )
			{
				return (SlotRecord)items [count - 1];
			}
			return null;
		}
	}
}
