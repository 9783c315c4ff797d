using System.Data;

/// <summary>
/// The records of the rows of a data view, in the view's order.
/// </summary>
public class DataViewRecordList : RecordCollection
{
	private DataView view;

	public DataViewRecordList(IDataTable table, DataView view) : base(table, null)
	{
		this.view = view;
	}

	public DataView GetDataView()
	{
		return view;
	}

	protected override long GetRecords()
	{
		foreach (DataRowView rowView in view)
		{
			DataColumn[] key = rowView.Row.Table.PrimaryKey;
			DataRecord3 record = key.Length == 1 ? Table.GetBaseRecordWithId(rowView.Row[key[0]]) : null;
			if (record != null)
			{
				Records.Add(record);
				AssociateRecord(record);
			}
		}
		return Records.Count;
	}
}
