using System;
using System.Collections;
using System.Drawing;
using Infragistics.Win.UltraWinGrid;

/// <summary>
/// The grid that shows the records of a record collection: it reads them again on request, finds a record by id,
/// puts a cell value back (the undo steps do), keeps and restores which record is active, and hands out the images of
/// the records' notifications.
/// </summary>
public class GridControl : UltraGrid
{
	private RecordCollection records;
	private Hashtable notificationImages = new Hashtable();
	private int gridLineCount = 1;

	public GridControl()
	{
	}

	/// <summary>The records shown.</summary>
	public RecordCollection Records
	{
		get { return records; }
		set
		{
			records = value;
			RefreshRecordCollection(false);
		}
	}

	/// <summary>The images shown for notifications, by notification guid.</summary>
	public Hashtable NotificationImages
	{
		get { return notificationImages; }
	}

	/// <summary>The number of text lines a row shows.</summary>
	public int GridLineCount
	{
		get { return gridLineCount; }
		set { gridLineCount = value; }
	}

	public int GetGridLineCount()
	{
		return gridLineCount;
	}

	public Image GetNotificationImage(Guid notification)
	{
		return notificationImages[notification] as Image;
	}

	/// <summary>Reads the records again and shows them; keepState keeps the active record.</summary>
	public void RefreshRecordCollection(bool keepState)
	{
		GridState state = keepState ? SaveLayoutState() : null;
		if (records != null)
		{
			records.CacheValid = false;
			DataSource = records.GetRecordList();
		}
		else
		{
			DataSource = null;
		}
		if (state != null)
			RestoreState(state, true);
	}

	/// <summary>Gets the record of the id from the records' table (or the records), or null.</summary>
	public DataRecord3 GetBaseRecordWithId(object id)
	{
		if (records == null || !DataRecord3.IsValidRecordId(id))
			return null;
		if (records.Table != null)
			return records.Table.GetBaseRecordWithId(id);
		return records.FindRecordMatchingId(id);
	}

	/// <summary>Puts a value back into a column of the record of the id; a failure is shown unless skipErrorDisplay.</summary>
	public void RestoreCellValue(object id, string columnName, object value, bool skipErrorDisplay)
	{
		DataRecord3 record = GetBaseRecordWithId(id);
		if (record == null)
			return;
		try
		{
			record.BeginEdit();
			record[columnName] = value;
			record.EndEdit();
		}
		catch (Exception e)
		{
			record.CancelEdit();
			if (!skipErrorDisplay)
				ErrorPolicy.GetInstance().ReportError(e, false);
		}
		Refresh();
	}

	/// <summary>Keeps which record is active.</summary>
	public GridState SaveLayoutState()
	{
		GridState state = new GridState();
		UltraGridRow row = ActiveRow;
		if (row != null)
		{
			state.ActiveRowIndex = row.Index;
			DataRecord3 record = row.ListObject as DataRecord3;
			if (record != null)
				state.ActiveRecordId = record.RecordId;
		}
		return state;
	}

	/// <summary>Makes the kept record (or, if it is gone, the kept row position) active again.</summary>
	public void RestoreState(GridState state, bool activate)
	{
		if (state == null || !activate)
			return;
		UltraGridRow found = null;
		for (int i = 0; i < Rows.Count && found == null; i++)
		{
			DataRecord3 record = Rows[i].ListObject as DataRecord3;
			if (record != null && state.ActiveRecordId != null && state.ActiveRecordId.Equals(record.RecordId))
				found = Rows[i];
		}
		if (found == null && state.ActiveRowIndex >= 0 && state.ActiveRowIndex < Rows.Count)
			found = Rows[state.ActiveRowIndex];
		if (found != null)
			ActiveRow = found;
	}
}

/// <summary>
/// What a GridControl keeps of its state across a change: the active record and row.
/// </summary>
public class GridState
{
	public object ActiveRecordId;
	public int ActiveRowIndex = -1;
}
