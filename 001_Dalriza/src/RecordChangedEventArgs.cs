using System;
using System.Data;

/// <summary>
/// Tells which record of a table changed and how (for a detail record, also its master's id and the record type).
/// </summary>
public class RecordChangedEventArgs : EventArgs
{
	private DataRecord3 record;
	private DataRowAction action;
	private object masterId;
	private int recordType;

	public RecordChangedEventArgs(DataRecord3 record, DataRowAction action)
	{
		this.record = record;
		this.action = action;
	}

	public RecordChangedEventArgs(DataRecord3 record, DataRowAction action, int recordType) : this(record, action)
	{
		this.recordType = recordType;
	}

	public RecordChangedEventArgs(DataRecord3 record, DataRowAction action, object masterId, int recordType) : this(record, action, recordType)
	{
		this.masterId = masterId;
	}

	public DataRecord3 Record
	{
		get { return record; }
	}

	public DataRowAction Action
	{
		get { return action; }
	}

	public object MasterId
	{
		get { return masterId; }
	}

	public int RecordType
	{
		get { return recordType; }
	}
}

/// <summary>
/// Handles a record change of a table.
/// </summary>
public delegate void RecordChangedHandler(object sender, RecordChangedEventArgs e);
