using System.Data;

/// <summary>
/// An index of a record table that selects rows for some select criteria.
/// </summary>
public interface IRecordIndex
{
	bool CanSelect(Dalriza.Record.RecordSelectCriteria criteria);
	DataRow[] Select(Dalriza.Record.RecordSelectCriteria criteria);
	void UpdateDataTable(DataTable table);
	void Rebuild();
	void EditCancelled(DataRecord3 record);
}
