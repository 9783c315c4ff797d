/*
 * Caches a collection's records in an ArrayList and loads them lazily. Most accessors call
 * CheckCache first, which has the derived class verify its revision, drops the cache if any record
 * has become invalid, and reloads through GetRecords. RemoveAt and Clear break associations
 * through the derived class and then invalidate the cache rather than editing the list, so the
 * next access reloads it.
 */
using System;
using System.Collections;

public abstract class RecordCollectionBase : ICollection, IEnumerable {
	
	protected ArrayList Records;

	// number of records loaded into the cache
	protected long TotalRecords = 0;

	// valid cache
	protected bool CacheLoaded = false;

	// auto sort
	protected bool SortedFlag = false;

	#region Constructors
	public RecordCollectionBase() {
		Records = new ArrayList();
		CacheLoaded = false;
	}

	#endregion

	#region Cache Operations & Utility functions

	protected abstract long GetRecords();
	protected abstract void BreakAssociation(DataRecord3 aDBRecord);
	protected abstract void AssociateRecord(DataRecord3 aDBRecord);

	public abstract bool VerifyTableRevision();

	/// <summary>
	/// The bool from VerifyTableRevision is not used here; only its side effects count.
	/// </summary>
	public virtual void CheckCache() {
		// verify revision is correct
		VerifyTableRevision();

		// if already cached confirm that every record is still valid
		if (CacheLoaded == true) {
			foreach (DataRecord3 aRec in Records) {
				if (aRec.IsValid == false) {
					InvalidateCache();
					// One invalid record forces a full reload, and break stops iterating a list
					// that InvalidateCache has just emptied.
					break;
				}
			}
		}

		if (CacheLoaded == false) {
			TotalRecords = GetRecords();
			CacheLoaded = true;
			
			if (this.Sorted == true) {
				Records.Sort();
			}
		}
	}

	public ArrayList GetRecordList() {
		CheckCache();
		// Callers get a copy they can change freely; CachedRecords returns the live list.
		return new ArrayList(Records);
	}
	#endregion

	#region ICollection methods

	public long GetTotalRecords() {
		return TotalRecords;
	}

	/// <summary>
	/// iIndex refers to the cached order, which reflects any sorting done so far.
	/// </summary>
	public virtual void RemoveAt(int iIndex) {
		CheckCache();
		DataRecord3 aRec = (DataRecord3) Records[iIndex];
		BreakAssociation(aRec);
		InvalidateCache();
	}

	public virtual void Clear() {
		CheckCache();

		// break the association of every loaded record
		object[] cDBRecords = new object[this.Records.Count];
		Records.CopyTo(cDBRecords);

		foreach (DataRecord3 aRec in cDBRecords) {
			BreakAssociation(aRec);
		}

		InvalidateCache();
	}

	public virtual void CopyTo(Array Arr, int iBase) {
		CheckCache();

		foreach (DataRecord3 aObj in Records) {
			Arr.SetValue(aObj, iBase++);
		}
	}

	public virtual System.Collections.IEnumerator GetEnumerator() {
		CheckCache();
		return Records.GetEnumerator();
	}

	public virtual int BinarySearch(object aObj) {
		CheckCache();

		// auto sort
		if (Sorted == false) {
			// Setting Sorted runs the setter, which sorts the loaded cache before the search; a
			// miss returns the bitwise complement of the insertion point.
			Sorted = true;
		}

		return Records.BinarySearch(aObj);
	}

	public virtual int BinarySearch(object aObj, System.Collections.IComparer IComp) {
		CheckCache();

		// sort by the comparer searched with; the next default search sorts by default order again
		Records.Sort(IComp);
		// Clearing the flag makes the next default BinarySearch re-sort by default order through
		// the setter.
		SortedFlag = false;

		return Records.BinarySearch(aObj, IComp);
	}

	protected virtual void InvalidateCache() {
		CacheLoaded = false;
		Records.Clear();
	}

	public bool IsSynchronized
	{
		get
		{
			return false;
		}
	}

	public int Count
	{
		get
		{
			// recordset count
			CheckCache();
			return Records.Count;
		}
	}

	public object SyncRoot
	{
		get
		{
			return this;
		}
	}
	public virtual bool CacheValid
	{
		get
		{
			return CacheLoaded;
		}
		set
		{
			CacheLoaded = value;
		}
	}

	public virtual bool Sorted  {
		get {
			return SortedFlag;
		}
		set {
			// Sorting happens only on a false-to-true change with the cache loaded; setting false
			// leaves the order as it is.
			if (CacheValid == true && SortedFlag == false) {
				// sort the loaded cache
				Records.Sort();
			}
			SortedFlag = value;
		}
	}
	public virtual System.Collections.ArrayList CachedRecords {
		get {
			CheckCache();
			return Records;
		}
	}
	#endregion
}
