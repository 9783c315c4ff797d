using System;
using System.Collections;
using System.Data;
using Dalriza.Record;

/// <summary>
/// Reads and makes the records of a table: one record object per data row, made of the table's record class (which
/// takes the row in its constructor); finds records by id and by select criteria.
/// </summary>
public class DatabaseStrategy
{
	/// <summary>How records are read.</summary>
	public enum AccessMode
	{
		Default,
		ReadOnly,
	}

	private Hashtable recordsByRow = new Hashtable();

	/// <summary>Gets the record made for the row, or null.</summary>
	public virtual DataRecord3 GetRecord(DataRow row)
	{
		return row == null ? null : (DataRecord3)recordsByRow[row];
	}

	/// <summary>Makes the record of the row (of the record class) and remembers it.</summary>
	public virtual DataRecord3 CreateRecord(DataRow row, Type recordClass, AccessMode mode)
	{
		DataRecord3 record = (DataRecord3)Activator.CreateInstance(recordClass, new object[] { row });
		recordsByRow[row] = record;
		return record;
	}

	/// <summary>Gets the record of the row whose key is the id, or null.</summary>
	public virtual DataRecord3 GetRecordWithId(IDataTable table, string keyName, object id, Type recordClass, AccessMode mode)
	{
		DataRow row = table.FindRowByPrimaryKey(table.Table, id);
		if (row == null || row.RowState == DataRowState.Deleted || row.RowState == DataRowState.Detached)
			return null;
		DataRecord3 record = GetRecord(row);
		return record != null ? record : CreateRecord(row, recordClass, mode);
	}

	/// <summary>Gets the records that the criteria select (all when there are none), through a matching index where the table has one.</summary>
	public virtual Array Select(IDataTable table, RecordSelectCriteria criteria, Type recordClass, AccessMode mode)
	{
		DataRow[] rows = null;
		if (criteria != null)
		{
			IRecordIndex index = table.GetMatchingIndex(criteria);
			if (index != null)
				rows = index.Select(criteria);
		}
		if (rows == null)
			rows = table.Table.Select(criteria == null ? null : criteria.ToFilterExpression());
		ArrayList records = new ArrayList(rows.Length);
		foreach (DataRow row in rows)
		{
			if (criteria != null && !criteria.Matches(row))
				continue;
			DataRecord3 record = GetRecord(row);
			records.Add(record != null ? record : CreateRecord(row, recordClass, mode));
		}
		return records.ToArray(typeof(DataRecord3));
	}

	/// <summary>Adds a row for a record from elsewhere (with its values when pullData) and returns its record.</summary>
	public virtual DataRecord3 ImportRecord(DataRecord3 record, IDataTable table, Type recordClass, AccessMode mode, bool pullData)
	{
		DataRow row = table.Table.NewRow();
		if (pullData)
			foreach (DataColumn column in table.Table.Columns)
			{
				object value = record[column.ColumnName];
				if (value != null)
					row[column] = value;
			}
		table.Table.Rows.Add(row);
		DataRecord3 imported = GetRecord(row);
		return imported != null ? imported : CreateRecord(row, recordClass, mode);
	}
}
