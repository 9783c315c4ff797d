/*
 * Holds a string key and value plus an optional tag object, persisted with a fixed store layout;
 * MatchesItem decides whether two entries count as equal.
 */
using System;

namespace Dalriza.Common
{
	[PersistentType("{1370DCCE-3D32-4a53-A9E9-63DF6A00D4F3}", 0, Dalriza.Model.Persistence.StoreStructureLayout.Fixed)]
	[Serializable()]
	public class MRUListItem
	{
		#region Protected members
		[Field("Key", 0)]
		private string mKey;
		[Field("Value", 0)]
		private string mValue;
		[Field("Tag", 0)]
		private object mTag;
		#endregion

		#region Constructor and destructor
		/// <summary>
		/// Leaves key, value and tag all null.
		/// </summary>
		protected MRUListItem() {}

		public MRUListItem(string key, string value)
		{
			mKey = key;
			mValue = value;
			mTag = null;
		}

		public MRUListItem(string key, string value, object tag)
		{
			mKey = key;
			mValue = value;
			mTag = tag;
		}
		#endregion

		public bool MatchesItem(MRUListItem other, bool compareKey)
		{
			// The value is always compared, the key only when compareKey is true, and the tag
			// never; e.g. ("a","x") and ("b","x") match only with compareKey false. The other item
			// must not be null.
			return (!compareKey || (mKey == other.GetKey())) && (mValue == other.GetValue());
		}

		#region Public accessors
		public string GetKey()
		{
			return mKey;
		}
		public void SetKey(string value)
		{
			mKey = value;
		}
		public string GetValue()
		{
			return mValue;
		}
		public void SetValue(string value)
		{
			mValue = value;
		}
		public object GetTag()
		{
			return mTag;
		}
		public void SetTag(object value)
		{
			mTag = value;
		}
		#endregion

	}
}
