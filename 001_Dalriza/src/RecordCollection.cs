using System.Collections;
using System.ComponentModel;
using Dalriza.Record;

/// <summary>
/// The records of a table that select criteria pick (all of them without criteria), read again when the table changed;
/// it reports changes of its list.
/// </summary>
public class RecordCollection : RecordCollectionBase
{
	private IDataTable table;
	private RecordSelectCriteria criteria;
	private long revision = -1;

	public RecordCollection(IDataTable table, RecordSelectCriteria criteria)
	{
		this.table = table;
		this.criteria = criteria;
	}

	public event ListChangedEventHandler ListChanged;

	public IDataTable Table
	{
		get { return table; }
	}

	/// <summary>Whether the records have parents among each other.</summary>
	public virtual bool SupportsParentChildRelationships
	{
		get { return false; }
	}

	/// <summary>Gets the record of the id, or null.</summary>
	public virtual DataRecord3 FindRecordMatchingId(object id)
	{
		foreach (DataRecord3 record in this)
			if (id != null && id.Equals(record.RecordId))
				return record;
		return null;
	}

	/// <summary>Gets the records whose parent is the given record.</summary>
	public virtual ArrayList GetChildrenInCollection(DataRecord3 parent)
	{
		ArrayList children = new ArrayList();
		foreach (DataRecord3 record in this)
			if (parent.RecordId != null && parent.RecordId.Equals(record.ParentId))
				children.Add(record);
		return children;
	}

	protected override long GetRecords()
	{
		foreach (DataRecord3 record in table.SelectBase(criteria))
		{
			Records.Add(record);
			AssociateRecord(record);
		}
		revision = TableRevision();
		return Records.Count;
	}

	protected override void AssociateRecord(DataRecord3 record)
	{
		record.ParentCollection = this;
	}

	protected override void BreakAssociation(DataRecord3 record)
	{
		if (record.ParentCollection == this)
			record.ParentCollection = null;
	}

	/// <summary>Drops the cached records when the table changed since they were read; tells whether they were current.</summary>
	public override bool VerifyTableRevision()
	{
		if (CacheLoaded && revision != TableRevision())
		{
			InvalidateCache();
			OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
			return false;
		}
		return true;
	}

	protected virtual void OnListChanged(ListChangedEventArgs e)
	{
		if (ListChanged != null)
			ListChanged(this, e);
	}

	private long TableRevision()
	{
		return table.TableRevision;
	}
}
