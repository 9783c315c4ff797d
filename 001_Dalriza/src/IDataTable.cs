using System.Data;

/// <summary>
/// A table of records over a data table (see RecordTable).
/// </summary>
public interface IDataTable
{
	string Name { get; }
	DataTable Table { get; }
	IDatabase Database { get; }
	DataRecord3 GetBaseRecordWithId(object recordId);
	DataRecord3[] SelectBase(Dalriza.Record.RecordSelectCriteria selectCriteria);
	void EditCancelled(DataRecord3 record);
	DataColumn GetDataColumn(int index);
	DataColumn GetOrdinalColumn();
	long TableRevision { get; }
	event RecordChangedHandler RecordChanged;
	DataRow FindRowByPrimaryKey(DataTable table, object id);
	IRecordIndex GetMatchingIndex(Dalriza.Record.RecordSelectCriteria criteria);
}
