using System;
using System.Collections;

namespace Dalriza.Common
{
	/// <summary>
	/// The most recently used entries (files), newest first, at most a given number; stored with the settings.
	/// </summary>
	[PersistentType("{9F95A9B1-E45B-4C5C-BC4B-7C31C1C6910C}", 0, Dalriza.Model.Persistence.StoreStructureLayout.Variable)]
	[Serializable()]
	public class MRUItemList
	{
		[Field("MaxItems", 0)]
		private int mMaxItems;
		[Field("Items", 0)]
		private ArrayList mItems = new ArrayList();

		/// <summary>
		/// Parameterless constructor left for the persistence layer.
		/// </summary>
		protected MRUItemList() {}

		public MRUItemList(int maxItems)
		{
			mMaxItems = maxItems;
		}

		public int Count
		{
			get { return mItems.Count; }
		}

		public int MaxItems
		{
			get { return mMaxItems; }
		}

		/// <summary>A list that may keep no items is turned off.</summary>
		public bool IsDisabled
		{
			get { return mMaxItems <= 0; }
		}

		/// <summary>Gets the entry at the index (0 is the newest).</summary>
		public MRUListItem GetItem(int index)
		{
			return (MRUListItem)mItems[index];
		}

		/// <summary>
		/// Puts an entry first; an entry that matches it (by value, and by key when compareKey) is taken out, and the
		/// oldest entries beyond the maximum are dropped.
		/// </summary>
		public void Insert(string key, string value, object tag, bool compareKey)
		{
			MRUListItem item = new MRUListItem(key, value, tag);
			Remove(item, compareKey);
			mItems.Insert(0, item);
			while (mItems.Count > mMaxItems && mItems.Count > 0)
				mItems.RemoveAt(mItems.Count - 1);
		}

		/// <summary>Takes out the entries that match the given one.</summary>
		public void Remove(MRUListItem item, bool compareKey)
		{
			for (int i = mItems.Count - 1; i >= 0; i--)
				if (((MRUListItem)mItems[i]).MatchesItem(item, compareKey))
					mItems.RemoveAt(i);
		}

		public void Clear()
		{
			mItems.Clear();
		}
	}
}
