using System;
using System.Collections;
using System.Reflection;
using Dalriza.Record;

/// <summary>
/// Base of the records: a record has an id, belongs to a record collection and a table, is edited in
/// Begin/End/CancelEdit brackets, has a priority (range and rank) and an ordinal, and a parent record.
/// A priority value is range * 100 + rank: ranges 0 to 3 are A to D, rank 0 is unranked within its range, and a
/// value below 0 or of 400 and above is unprioritized.
/// </summary>
public abstract class DataRecord3 : IComparable
{
	/// <summary>The id of a record that has none.</summary>
	public static readonly object InvalidId = null;

	/// <summary>Priorities per range.</summary>
	public const int PriorityRangeSize = 100;

	/// <summary>Set when the record stands for a row that is stored in a database table.</summary>
	protected bool bInDatabase = false;

	private object recordId = InvalidId;
	private RecordCollectionBase parentCollection;
	private bool editing;
	private int priority = -1;
	private int ordinal;
	private bool priorityCompleted;
	private object parentId = InvalidId;
	private bool expanded = true;

	protected DataRecord3()
	{
	}

	/// <summary>Tells whether the id names a record.</summary>
	public static bool IsValidRecordId(object id)
	{
		return id != null && !(id is DBNull);
	}

	/// <summary>Tells whether the priority has no rank within its range (or no range).</summary>
	public static bool IsUnranked(int priority)
	{
		return GetPriorityRange(priority) == PriorityRange.Unprioritized || priority % PriorityRangeSize == 0;
	}

	/// <summary>Gets the range of the priority.</summary>
	public static PriorityRange GetPriorityRange(int priority)
	{
		if (priority < 0 || priority >= 4 * PriorityRangeSize)
			return PriorityRange.Unprioritized;
		return (PriorityRange)(priority / PriorityRangeSize);
	}

	/// <summary>Fills the map of column name to property of the record class (its public instance properties).</summary>
	public static void FillPropertyCache(Hashtable cache, Type recordClass)
	{
		if (recordClass == null)
			return;
		foreach (PropertyInfo property in recordClass.GetProperties(BindingFlags.Public | BindingFlags.Instance))
			if (property.GetIndexParameters().Length == 0)
				cache[property.Name] = property;
	}

	public virtual object RecordId
	{
		get { return recordId; }
		set { recordId = value; }
	}

	/// <summary>The collection the record was read into.</summary>
	protected internal RecordCollectionBase ParentCollection
	{
		get { return parentCollection; }
		set
		{
			parentCollection = value;
			ParentChanged();
		}
	}

	public abstract object this[string name] { get; set; }

	public abstract object this[int index] { get; set; }

	/// <summary>Gets the value of the named field.</summary>
	public virtual object GetFieldValue(string name)
	{
		return this[name];
	}

	public virtual bool IsValid
	{
		get { return true; }
	}

	public virtual bool IsNew
	{
		get { return false; }
	}

	public virtual bool IsEdit
	{
		get { return editing; }
	}

	public virtual void BeginEdit()
	{
		editing = true;
	}

	/// <summary>Ends the edit (restore: the values were put back before).</summary>
	public virtual void EndEdit(bool restore)
	{
		editing = false;
	}

	/// <summary>Ends the edit.</summary>
	public void EndEdit()
	{
		EndEdit(false);
	}

	public virtual void CancelEdit()
	{
		editing = false;
	}

	/// <summary>Tells whether the other record stands for the same data.</summary>
	public virtual bool Matches(DataRecord3 other)
	{
		return EqualId(other);
	}

	/// <summary>Tells whether the other record has the same id.</summary>
	public bool EqualId(DataRecord3 other)
	{
		return other != null && IsValidRecordId(RecordId) && RecordId.Equals(other.RecordId);
	}

	/// <summary>Deletes the record; returns the step that undoes it, when asked for.</summary>
	public DataChangeSet DeleteRecord(bool createHistory)
	{
		return DeleteRecord(createHistory, false);
	}

	/// <summary>Deletes the record; returns the step that undoes it, when asked for (here: none).</summary>
	public virtual DataChangeSet DeleteRecord(bool createHistory, bool normalizeContext)
	{
		return null;
	}

	public virtual int GetPriority()
	{
		return priority;
	}

	/// <summary>Sets the priority; returns the step that undoes it (a PriorityUndo), when asked for.</summary>
	public virtual DataChangeSet SetPriority(int value, bool createHistory)
	{
		DataChangeSet step = createHistory ? new PriorityUndo(string.Empty, this) : null;
		priority = value;
		NotifyChanged();
		return step;
	}

	/// <summary>Whether the record counts as done (its priority no longer ranks).</summary>
	public virtual bool GetPriorityCompleted()
	{
		return priorityCompleted;
	}

	public virtual void SetPriorityCompleted(bool value)
	{
		priorityCompleted = value;
	}

	public virtual int GetOrdinal()
	{
		return ordinal;
	}

	/// <summary>Sets the ordinal; returns the step that undoes it, when asked for (here: none).</summary>
	public virtual DataChangeSet SetOrdinal(int value, bool createHistory)
	{
		ordinal = value;
		NotifyChanged();
		return null;
	}

	/// <summary>The position of the record in its collection, or -1.</summary>
	public virtual int GetOrdinalIndex()
	{
		return parentCollection != null ? parentCollection.CachedRecords.IndexOf(this) : -1;
	}

	/// <summary>The record this one stands for in the table (itself, here).</summary>
	public virtual DataRecord3 MainInstance
	{
		get { return this; }
	}

	/// <summary>The table the record belongs to, or null.</summary>
	public virtual IDataTable DatabaseTable
	{
		get { return null; }
	}

	public virtual object ParentId
	{
		get { return parentId; }
	}

	public virtual void SetParentRecordId(object id)
	{
		parentId = id;
		ParentChanged();
	}

	/// <summary>Gets what RestoreParentState needs to put the parent back.</summary>
	public virtual object SaveParentState()
	{
		return ParentId;
	}

	public virtual void RestoreParentState(object state)
	{
		SetParentRecordId(state);
	}

	/// <summary>Tells whether the record's parent is in the same collection.</summary>
	public virtual bool HasPotentialParentInCollection()
	{
		if (!IsValidRecordId(ParentId) || parentCollection == null)
			return false;
		foreach (DataRecord3 record in parentCollection.CachedRecords)
			if (ParentId.Equals(record.RecordId))
				return true;
		return false;
	}

	public virtual bool GetExpansionState()
	{
		return expanded;
	}

	public virtual void SetExpansionState(bool value)
	{
		expanded = value;
	}

	/// <summary>Records sort by their ordinal.</summary>
	public virtual int CompareTo(object obj)
	{
		return GetOrdinal().CompareTo(((DataRecord3)obj).GetOrdinal());
	}

	/// <summary>Called when the record's parent or collection changed.</summary>
	protected internal virtual void ParentChanged()
	{
	}

	/// <summary>Raised when the record's values changed (its table reports a change).</summary>
	public event EventHandler Changed;

	/// <summary>Tells the record's listeners that its values changed.</summary>
	public virtual void NotifyChanged()
	{
		if (Changed != null)
			Changed(this, EventArgs.Empty);
	}

	/// <summary>A record shown in a tree: it has an outline level, children and an expansion state.</summary>
	public abstract class TreeRecord : DataRecord3
	{
		/// <summary>The name the tree shows and edits.</summary>
		public abstract string Name { get; set; }

		public abstract int OutlineLevel { get; }

		public abstract bool HasChildren { get; }

		public virtual bool IsExpanded
		{
			get { return GetExpansionState(); }
		}

		/// <summary>Gets what the grid shows as the record's notifications (an IRecordGridNotifier), or null.</summary>
		public virtual object GetNotifier()
		{
			return null;
		}
	}
}
