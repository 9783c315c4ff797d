using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using Dalriza.Record;

public
class ColumnIndex : IRecordIndex {
    private string indexName;
    private int indexColumn;
    private DataTable currTable;
    private Hashtable indexes = new Hashtable();

    public ColumnIndex(string colName, DataTable tab) {
        indexName = colName;
        UpdateDataTable(tab);
    }

    public virtual bool CanSelect(Dalriza.Record.RecordSelectCriteria sc) {
        if (sc == null) {
            return false;
        }

        ArrayList filters = sc.GetFilters();

        if (filters.Count == 1 && sc.GetSorts().Count == 0 && sc.GetRelations().Count == 0) {
            RecordSelectFilter filt = (RecordSelectFilter) filters[0];
            if (filt.ColumnName == indexName && filt.Operator == StringTable.a("g")) {
                return true;
            }
        }

        return false;
    }

    public virtual DataRow[] Select(Dalriza.Record.RecordSelectCriteria sc) {
        if (sc == null) {
            return null;
        }

        ICollection rows = GetRowsForValue(sc.GetFilter(0).Value);
        if (rows != null) {
            bool all = true;
            foreach (DataRow row in rows) {
                if (row.Table != currTable || row.RowState == DataRowState.Deleted ||
                    row.RowState == DataRowState.Detached) {

                    all = false;
                    break;
                }
            }

            if (all) {
                DataRow[] retVal = new DataRow[rows.Count];
                rows.CopyTo(retVal, 0);
                return retVal;
            }

            return null;
        }

        DataRow[] erow = new DataRow[0];

        return erow;
    }

	/** This method re-initializes the index to the new data table. */
	public virtual void UpdateDataTable(DataTable newTable) {
		if (currTable != null) {
			currTable.ColumnChanging     -= new DataColumnChangeEventHandler(this.HandleColumnChanging);
			currTable.RowDeleting        -= new DataRowChangeEventHandler(HandleRowDeleting);
			currTable.RowChanged         -= new DataRowChangeEventHandler(this.HandleRowChanged);
		}

		currTable = newTable;
		if (newTable != null) {
			newTable.ColumnChanging     += new DataColumnChangeEventHandler(this.HandleColumnChanging);
			newTable.RowDeleting        += new DataRowChangeEventHandler(HandleRowDeleting);
			newTable.RowChanged         += new DataRowChangeEventHandler(this.HandleRowChanged);

            indexColumn = newTable.Columns[indexName].Ordinal;
        }

		RebuildMap();
	}

    public virtual void Rebuild() {
        RebuildMap();
    }

    /** Notifies the index that the caller has cancelled edits on the current rowview. As a result, the value of the 
	  * column in the datarow may no longer match that of the map in this index. If it does not, 
	  * the mapping will be adjusted. */
	public void EditCancelled(DataRecord3 rowView) { 
		DataRecord2 rse = rowView as DataRecord2;
		if (rse != null) {
			DataRow row = rse.DataRow;
			object val = row[indexColumn];
            ICollection map = GetRowsForValue(val);
			bool isMapped = false;

			foreach (DataRow mru in map) {
				if (mru.Equals(row)) {
					isMapped = true;
					break;
				}
			}

			if (!isMapped) {
				RemoveRowFromAll(row);
				AddRowForValue(row, row[indexColumn]);
			}
		}
	}

    protected void RebuildMap() {
        indexes.Clear();

        if (currTable != null) {
            foreach (DataRow rww in currTable.Rows) {
                object o = rww[indexColumn];
                AddRowForValue(rww, o);
            }
        }
    }

    protected ICollection GetRowsForValue(object index) {
        HybridDictionary dict = (HybridDictionary) indexes[index];
        if (dict != null) {
            return dict.Keys;
        }

        return null;
    }

    protected void AddRowForValue(DataRow row, object index) {
        HybridDictionary dic = (HybridDictionary) indexes[index];
        if (dic == null) {
            dic = new HybridDictionary();
            indexes[index] = dic;
        }

        if (!dic.Contains(row)) {
            dic.Add(row, true);
        }
    }

    protected void RemoveRowForValue(DataRow row, object index) {
        HybridDictionary dic = (HybridDictionary) indexes[index];
        if (dic != null) {
            dic.Remove(row);
        }
    }

    protected void RemoveRowFromAll(DataRow row) {
        foreach (HybridDictionary dic in indexes.Values) {
            dic.Remove(row);
        }
    }

    private void HandleColumnChanging(object sender, DataColumnChangeEventArgs e) {
        if (e.Column.Ordinal == indexColumn) {
            RemoveRowForValue(e.Row, e.Row[e.Column]);
            AddRowForValue(e.Row, e.ProposedValue);
        }
    }

    private void HandleRowDeleting(object sender, DataRowChangeEventArgs e) {
        if (e.Action == DataRowAction.Delete) {
            RemoveRowForValue(e.Row, e.Row[indexColumn]);
        }
    }

    private void HandleRowChanged(object sender, DataRowChangeEventArgs e) {
        if (e.Action == DataRowAction.Add) {
            AddRowForValue(e.Row, e.Row[indexColumn]);
            return;
        }

        if (e.Action == DataRowAction.Rollback || e.Action == DataRowAction.Commit) {
            if (e.Row != null) {
                switch (e.Row.RowState) {
                    case DataRowState.Modified:
                    case DataRowState.Unchanged:
                    case DataRowState.Added:
                        AddRowForValue(e.Row, e.Row[indexColumn]);
                        break;
                    case DataRowState.Detached:
                    case DataRowState.Deleted:
                        RemoveRowFromAll(e.Row);
                        break;
                }
            }
        }
    }
}
