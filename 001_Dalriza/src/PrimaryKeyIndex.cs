using System;
using System.Collections;
using System.Data;

public
class PrimaryKeyIndex {
    private DataTable sourceTable;
    private int implicitIndex = -1;
    private Hashtable indexes = new Hashtable();

    // This is the column that we use to match up indexes
    private DataColumn idx;

    public PrimaryKeyIndex(DataTable tab) {
        SetTable(tab);
    }

    public DataRow FindRow(object index) {
        return (DataRow) indexes[index];
    }

    public void SetTable(DataTable table) {
        // Disconnect the events we need to watch.
        if (sourceTable != null) {
            sourceTable.ColumnChanging     -= new DataColumnChangeEventHandler(this.HandleColumnChanging);
            sourceTable.RowDeleting        -= new DataRowChangeEventHandler(this.HandleRowDelete);
            sourceTable.RowChanged         -= new DataRowChangeEventHandler(this.HandleRowChange);
        }

        sourceTable = table;

        if (table != null) {
            sourceTable.ColumnChanging     += new DataColumnChangeEventHandler(this.HandleColumnChanging);
            sourceTable.RowDeleting        += new DataRowChangeEventHandler(this.HandleRowDelete);
            sourceTable.RowChanged         += new DataRowChangeEventHandler(this.HandleRowChange);

            idx = table.PrimaryKey[0];
            implicitIndex = idx.Ordinal;
        }

        IndexAllRows();
    }

    public void Rebuild() {
        IndexAllRows();
    }

    internal void IndexRow(DataRow row) {
        if (sourceTable == null && implicitIndex >= 0) {
            AddKey(row, row[implicitIndex]);
        }
    }

    public void UpdateRecordIndex(DataRecord3 rowView) {
        DataRecord2 rse = rowView as DataRecord2;
        if (rse != null) {
            DataRow row = rse.DataRow;
            object indexVal = rowView.RecordId;
            DataRow recordToBeMappedToIndex = FindRow(indexVal);

            // If we're pointing to the correct record, then do nothing. If not, then we must be pointing 
            // to the wrong spot, in which case we'll remap it with a bit of effort.
            if (recordToBeMappedToIndex == null || !recordToBeMappedToIndex.Equals(row)) {
                RemoveRowEntries(row);
                AddKey(row, indexVal);
            }
        }
    }

    protected void IndexAllRows() {
        indexes.Clear();

        if (sourceTable != null) {
            foreach (DataRow row in sourceTable.Rows) {
                object val = row[idx];
                AddKey(row, val);
            }
        }
    }

    protected void AddKey(DataRow row, object index) {
        indexes[index] = row;
    }

    protected void RemoveKey(DataRow row, object index) {
        indexes.Remove(index);
    }

    protected void RemoveRowEntries(DataRow row) {
        ArrayList lst = new ArrayList();
        foreach (DictionaryEntry entry in indexes) {
            if (row.Equals(entry.Value)) {
                lst.Add(entry.Key);
            }
        }

        foreach (object index in lst) {
            indexes.Remove(index);
        }
    }

    public DataTable GetTable() {
        return sourceTable;
    }

    private void HandleColumnChanging(object sender, DataColumnChangeEventArgs e) {
        if (e.Column.Equals(idx)) {
            RemoveKey(e.Row, e.Row[e.Column]);
            AddKey(e.Row, e.ProposedValue);
        }
    }

    private void HandleRowDelete(object sender, DataRowChangeEventArgs e) {
        if (e.Action == DataRowAction.Delete) {
            RemoveKey(e.Row, e.Row[idx]);
        }
    }

    private void HandleRowChange(object sender, DataRowChangeEventArgs e) {
        if (e.Action == DataRowAction.Add) {
            AddKey(e.Row, e.Row[idx]);
            return;
        }

        if (e.Action == DataRowAction.Rollback || e.Action == DataRowAction.Commit) {
            if (e.Row != null) {
                switch (e.Row.RowState) {
                    case DataRowState.Modified:
                    case DataRowState.Unchanged:
                    case DataRowState.Added:
                        AddKey(e.Row, e.Row[idx]);
                        break;
                    case DataRowState.Detached:
                    case DataRowState.Deleted:
                        RemoveRowEntries(e.Row);
                        break;
                }
            }
        }
    }
}
