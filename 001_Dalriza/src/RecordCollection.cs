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
	private DataRecord3 deleting;

	public RecordCollection(IDataTable table, RecordSelectCriteria criteria)
	{
		this.table = table;
		this.criteria = criteria;
		if (table != null)
			table.RecordChanged += new RecordChangedHandler(OnTableRecordChanged);
	}

	/// <summary>Stops following the table's changes.</summary>
	public void Detach()
	{
		if (table != null)
			table.RecordChanged -= new RecordChangedHandler(OnTableRecordChanged);
	}

	/// <summary>A record of the table changed: the records are read again, and the change reported.</summary>
	private void OnTableRecordChanged(object sender, RecordChangedEventArgs e)
	{
		InvalidateCache();
		// A delete is reported before the row goes: the record is left out until the next change.
		deleting = e.Action == System.Data.DataRowAction.Delete ? e.Record : null;
		ListChangedType type = ListChangedType.Reset;
		if (e.Action == System.Data.DataRowAction.Add)
			type = ListChangedType.ItemAdded;
		else if (e.Action == System.Data.DataRowAction.Delete)
			type = ListChangedType.ItemDeleted;
		else if (e.Action == System.Data.DataRowAction.Change)
			type = ListChangedType.ItemChanged;
		OnListChanged(new ListChangedEventArgs(type, -1));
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
			if (deleting != null && record.Matches(deleting))
				continue;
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
