using System;
using System.Collections;
using System.Data;
using System.Reflection;
using System.Runtime.CompilerServices;
using Dalriza.Record;

public
class RecordTable : IDataTable {
    // Handlers of the parent-child changed event.
    private EventHandler parentChildChangedHandler;
    // Handlers of the record changed event.
    private RecordChangedHandler recordChangedHandler;
    // Handlers of the data set changed notification.
    private EventHandler dataSetChangedHandler;
    // Handlers of the master and detail record changed events.
    private RecordChangedHandler masterRecordChangedHandler;
    private RecordChangedHandler detailRecordChangedHandler;

    // Protected fields that hold the table state.
    protected IDatabase recordDatabase;
    protected Guid tableId;
    protected long revision = 0;
    protected DataTable dataTable;
    protected DatabaseStrategy strategy;
    private ArrayList indexes = new ArrayList();
    protected Hashtable propertyCache;

    // Field used for column to use for getting ordinal column.
    protected DataColumn ordinalColumn;

    // Mapped data columns by index.
    protected DataColumn[] columnMappings;

    // Key column name passed to the strategy when looking up records.
    protected string keyName;

    private PrimaryKeyIndex primaryKeyIndex;
    private Type recordClass;
    private DatabaseStrategy.AccessMode accessMode;

    // Set while data is being loaded.
    private bool loading = false;

    // Parent column watched for changes.
    private DataColumn parentColumn;

    // Column of parent to use to identify parent.
    private string parentColumnName;

    // Constructors
    public RecordTable(IDatabase dbToUse, DataTable table, Guid recordTypeId, string orderdinalMapTableName, string ordinalColumn, Type recType) {
        recordDatabase = dbToUse;
        strategy = dbToUse.Strategy;

        tableId = recordTypeId;
        SetTable(table);

        if (table.PrimaryKey.Length == 1) {
            BuildPrimaryKeyIndex(table);
        }

        keyName = ordinalColumn;

        recordClass = recType;
    }

    // Property: Name - Provides access to the table's name.
    public virtual string Name {
        get {
            if (dataTable == null) {
                return string.Empty;
            }

            return dataTable.TableName;
        }
    }

    // Property: TableId - Gets us the id of the table.
    public virtual Guid TableId {
        get { return tableId; }
    }

    // Method GetRecordWithId - Retrieves the row with the specified ID.
    public DataRecord3 GetBaseRecordWithId(object recordId) {
        if (!DataRecord3.IsValidRecordId(recordId)) {
            return null;
        }

        DatabaseStrategy strat = strategy;
        if (strat == null) {
            return null;
        }

        DataRecord3 retVal = strat.GetRecordWithId(this, keyName, recordId, recordClass, accessMode);

        return retVal;
    }

    // Method SelectBase() - Selects records from the server for this database.
    public DataRecord3[] SelectBase(RecordSelectCriteria selectCriteria) {
        DatabaseStrategy strat = strategy;
        Array records;

        if (strat != null) {
            records = strat.Select(this, selectCriteria, recordClass, accessMode);
            if (records != null) {
                return (DataRecord3[]) records;
            }
        }

        DataRecord3[] retVal = new DataRecord3[0];
        return retVal;
    }

    // Method GetRecordCollection - Retrieves the record collection from the table.
    public virtual RecordCollection GetRecordCollection(RecordSelectCriteria selCriteria) {
        return null;
    }

    // Method NotifyParentChanged - Fires the parent-child changed event.
    public void NotifyParentChanged(DataRecord3 record) {
        OnParentChildChanged(EventArgs.Empty);
    }

    // Imports a record from somewhere outside the database through the strategy.
    public DataRecord3 ImportRecord(DataRecord3 record, bool pullData) {
        DatabaseStrategy strat = strategy;

        if (strat != null) {
            return strat.ImportRecord(record, this, recordClass, accessMode, pullData);
        }
        return null;
    }

    // Event: This is the event that is fired when the parent children changes.
    public event EventHandler ParentChildChanged {
        [MethodImpl(MethodImplOptions.Synchronized)]
        add {
            parentChildChangedHandler += value;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        remove {
            parentChildChangedHandler -= value;
        }
    }

    protected virtual void OnParentChildChanged(EventArgs e) {
        if (parentChildChangedHandler != null) {
            parentChildChangedHandler(this, e);
        }
    }

    // Property: Table - Returns the underlying data table for a table.
    public DataTable Table {
        get { return dataTable; }
    }

    // Property: Database - Retreives the database for the table.
    public IDatabase Database {
        get { return recordDatabase; }
    }

    // Property: TableVersion - Provides the ability to version the table.
    public virtual int TableVersion {
        get { return 0; }
    }

    /** Returns the number of records that are in the table.   */

    public int Count {
        get { return dataTable.Rows.Count; }
    }

    // Notifies the indexes that edits on a record were cancelled.
    public virtual void EditCancelled(DataRecord3 rec) {
        if (primaryKeyIndex != null) {
            primaryKeyIndex.UpdateRecordIndex(rec);
        }

        foreach (IRecordIndex rim in indexes) {
            rim.EditCancelled(rec);
        }

        rec.ParentChanged();
        OnParentChildChanged(EventArgs.Empty);
    }

    // Event: RecordChanged 
    public event RecordChangedHandler RecordChanged {
        [MethodImpl(MethodImplOptions.Synchronized)]
        add {
            recordChangedHandler += value;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        remove {
            recordChangedHandler -= value;
        }
    }

    //
    // Fires the record changed event with the specified info.
    //
    protected void RaiseRecordChanged(DataRecord3 rec, DataRowAction action) {
        IncrementRevision();

        recordDatabase.SetDirty();

        if (recordChangedHandler != null) {
            recordChangedHandler(this, new RecordChangedEventArgs(rec, action));
        }

        if (rec != null && action == DataRowAction.Change) {
            rec.NotifyChanged();
        }
    }

    //
    // Registers and removes listeners of the data set changed notification.
    //

    [MethodImpl(MethodImplOptions.Synchronized)]
    public void AddDataSetChangedHandler(EventHandler handler) {
        dataSetChangedHandler += handler;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    public void RemoveDataSetChangedHandler(EventHandler handler) {
        dataSetChangedHandler -= handler;
    }

    //
    // Fires the data changed event with the specified args.
    //

    protected void RaiseDataSetChanged(EventArgs args) {
        IncrementRevision();

        if (dataSetChangedHandler != null) {
            dataSetChangedHandler(this, args);
        }
    }

    // 
    // Event:	MasterRecordChanged - Implements the event for the record changed
    // event details.
    //			
    public event RecordChangedHandler MasterRecordChanged {
        [MethodImpl(MethodImplOptions.Synchronized)]
        add {
            masterRecordChangedHandler += value;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        remove {
            masterRecordChangedHandler -= value;
        }
    }

    protected void RaiseMasterRecordChanged(DataRecord3 rec, DataRowAction change, int recType) {
        if (masterRecordChangedHandler != null) {
            masterRecordChangedHandler(this, new RecordChangedEventArgs(rec, change, recType));
        }
    }

    //
    // Event:	DetailRecordChanged - Implements the event for the record changed
    // event details.
    //			
    public event RecordChangedHandler DetailRecordChanged {
        [MethodImpl(MethodImplOptions.Synchronized)]
        add {
            detailRecordChangedHandler += value;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        remove {
            detailRecordChangedHandler -= value;
        }
    }

    protected void RaiseDetailRecordChanged(DataRecord3 rec, DataRowAction change, object masterId, int recType) {
        if (detailRecordChangedHandler != null) {
            detailRecordChangedHandler(this, new RecordChangedEventArgs(rec, change, masterId, recType));
        }

        if (change == DataRowAction.Change) {
            DataRecord3 masterRow = GetBaseRecordWithId(masterId);
            if (masterRow != null) {
                masterRow.NotifyChanged();
            }
        }
    }

    // Property RecordType - Returns the type code of the record object.
    public virtual int RecordType {
        get { return 0; }
    }

    /** This method returns the property info for a given data column. It maintains an internal 
     *  map of PropertyInfo objects keyed by column name. */
    public PropertyInfo GetPropertyInfo(string colName) {
        if (propertyCache == null) {
            propertyCache = new Hashtable();
            InitPropertyCache();
        }

        return (PropertyInfo) propertyCache[colName];
    }

    public PropertyInfo[] GetPropertyInfos(params string[] colNames) {
        PropertyInfo[] retVal = new PropertyInfo[colNames.Length];

        for (int i = 0; i < colNames.Length; i++) {
            retVal[i] = GetPropertyInfo(colNames[i]);
        }

        return retVal;
    }

    /** Returns the ordinal of the mapped data column, or -1 if there is none. */

    public int GetColumnIndex(int i) {
        DataColumn col = GetDataColumn(i);
        if (col != null) {
            return col.Ordinal;
        }

        return -1;
    }

    /** This method returns the mapped data column for an index, building it on first use. */

    public DataColumn GetDataColumn(int i) {
        try {
            DataColumn col = columnMappings[i];
            if (col == null) {
                col = BuildDataColumnMappingTable(dataTable, i);
                columnMappings[i] = col;
            }
            return col;
        } catch (Exception) {
            return null;
        }
    }

    public DataColumn GetOrdinalColumn() {
        return ordinalColumn;
    }


    /** This method returns an existing index that supports the provided selection criteria. Returns Null if no
	 *  criteria does. */
    public virtual IRecordIndex GetMatchingIndex(RecordSelectCriteria sc) {
        if (indexes.Count == 0) {
            return null;
        }

        foreach (IRecordIndex index in indexes) {
            if (index.CanSelect(sc)) {
                return index;
            }
        }

        return null;
    }

    /** This method returns the indexes for a table. */
    public ArrayList GetIndexes() {
        return indexes;
    }

    /** This method sets the indexes for a table. */
    public void SetIndexes(ArrayList idx) {
        indexes = idx;
    }

    /** This method tells all the indexes to update the datatable. */
    public void UpdateIndexTable(DataTable upd) {
        if (primaryKeyIndex != null) {
            primaryKeyIndex.SetTable(upd);
        }

        foreach (IRecordIndex index in indexes) {
            index.UpdateDataTable(upd);
        }
    }

    public void RebuildIndexes() {
        if (primaryKeyIndex != null) {
            primaryKeyIndex.Rebuild();
        }

        foreach (IRecordIndex index in indexes) {
            index.Rebuild();
        }
    }

    /** This method allows the caller to force the index builders to use this datatable instead of the one on the underlying object. */
    
    public void BuildPrimaryKeyIndex(DataTable tab) {
        if (primaryKeyIndex == null) {
            primaryKeyIndex = new PrimaryKeyIndex(tab);
            return;
        }

        primaryKeyIndex.SetTable(tab);
    }

    /** This method selects the record that has the provided OID from this DataTable */
    public virtual DataRow FindRowByPrimaryKey(DataTable tab, object id) {
        if (id is Array) {
            return tab.Rows.Find((object[]) id);
        } else if (primaryKeyIndex != null) {
            return primaryKeyIndex.FindRow(id);
        } else {
            return tab.Rows.Find(id);
        }
    }

    /** This method is placed in the rows modifiable state. */
    public void BeginLoad() {
        loading = true;

        if (dataTable != null) {
            dataTable.BeginLoadData();
        }

        // Next, clear our indexes out
        if (primaryKeyIndex != null) {
            primaryKeyIndex.SetTable(null);
        }

        // Clear the clear property's data tables out. When we reset this index, it 
        // will get the records from us
        foreach (ColumnIndex ci in indexes) {
            ci.UpdateDataTable(null);
        }
    }

    /** This method is triggered at the end of the load data sequence. We want to do a couple of things here. 
	 *  Firstly, we want to tell the data table that we want a load data, and then we want to fire a 
	 *  relink event down through the indexes in order to get the table optimized. */
    public void EndLoad() {
        loading = false;

        if (dataTable != null) {
            dataTable.EndLoadData();

            if (primaryKeyIndex != null) {
                primaryKeyIndex.SetTable(dataTable);
            }

            // Clear the clear property's data tables out. When we reset this index, it 
            // will get the records from us
            foreach (ColumnIndex ci in indexes) {
                ci.UpdateDataTable(dataTable);
            }
        }		
	}

    /** This method adds a shared index to the datatable for the specified column */
    public void AddIndex(string columnName) {
        ColumnIndex idx = new ColumnIndex(columnName, dataTable);
        indexes.Add(idx);
    }

    /** This method notifies the indexes of a row id change. */
    protected void UpdateKeyIndexForRow(DataRow rww) {
        if (primaryKeyIndex != null) {
            primaryKeyIndex.IndexRow(rww);
        }
    }

    // Method SubscribeTableEvents - Subscribes to the row and column change events 
    // of the underlying table.
    protected void SubscribeTableEvents() {
        if (dataTable != null) {
            dataTable.RowChanged += new DataRowChangeEventHandler(this.OnRowChanged);
            dataTable.RowDeleting += new DataRowChangeEventHandler(this.OnRowChanged);
            dataTable.ColumnChanged += new DataColumnChangeEventHandler(this.OnColumnChanged);
        }
    }

    private void OnColumnChanged(object sender, DataColumnChangeEventArgs e) {
        if (parentColumn != null && e.Column.Equals(parentColumn) && !loading) {
            DataRecord3 recordObj = GetBaseRecord(e.Row);
            recordObj.ParentChanged();
            NotifyParentChanged(recordObj);
        }
    }

    // Method - OnRowChanged - This method fires whenever a row of the underlying table changes.
    protected void OnRowChanged(object sender, DataRowChangeEventArgs e) {
        if (e.Action == DataRowAction.Nothing) {
            return;
        }

        if (e.Action == DataRowAction.Commit) {
            return;
        }

        // Don't fire the event if we're not attached. That's just silly.
        if (e.Row.RowState != DataRowState.Detached) {
            DataRecord3 rec = GetBaseRecord(e.Row);
            RaiseRecordChanged(rec, e.Action);
        } else {
            // Increment the revision number so that clients know that we changed.
            IncrementRevision();
        }

        OnDataChanged();
    }

    protected virtual DataRecord3 GetBaseRecord(DataRow row) {
        DataRecord3 retVal = strategy.GetRecord(row);
        if (retVal == null) {
            retVal = CreateRecordObject(row);
        }

        return retVal;
    }

    protected virtual DataRecord3 CreateRecordObject(DataRow row) {
        return strategy.CreateRecord(row, recordClass, accessMode);
    }

    // This method is a virtual method that can be overridden by any destcendant of this class.
    // It is used to provide notification to derived classes about the state of the underlying 
    // datatable.
    protected virtual void OnDataChanged() {
    }

    protected void SetTable(DataTable newTable) {
        if (dataTable != null) {
            dataTable.RowChanged -= new DataRowChangeEventHandler(this.OnRowChanged);
            dataTable.RowDeleting -= new DataRowChangeEventHandler(this.OnRowChanged);
            dataTable.ColumnChanged -= new DataColumnChangeEventHandler(this.OnColumnChanged);
        }

        // Store the new table.
        dataTable = newTable;

        // Subscribe to the table and point the indexes at it.
        SubscribeTableEvents();
        UpdateIndexTable(dataTable);

        // Reset the data column mapping table.
        ResetColumnMappings();

        // Build the ordinal column
        ResolveOrdinalColumn();

        if (dataTable != null && parentColumnName != null) {
            parentColumn = dataTable.Columns[parentColumnName];
        }

        RaiseDataSetChanged(EventArgs.Empty);
    }

    // Method: ResetColumnMappings - This method creates an empty map of the virtual
    // column indexes to the actual data table columns.
    protected void ResetColumnMappings() {
        columnMappings = new DataColumn[ColumnMappingTableSize];
    }

    protected virtual DataColumn BuildDataColumnMappingTable(DataTable currTable, int colIndex) {
        return null;
    }

    // This method increments the revision number of the table as a whole.
    protected void IncrementRevision() {
        if (revision < long.MaxValue) {
            revision++;
        } else {
            revision = long.MinValue;
        }
    }

    protected void ResolveOrdinalColumn() {
        if (dataTable != null) {
            ordinalColumn = dataTable.Columns[StringTable.a("")];
        }
    }

    // Method: InitPropertyCache - This method fills the map of column names to
    // property infos held in the propertyCache variable.
    protected void InitPropertyCache() {
        DataRecord3.FillPropertyCache(propertyCache, recordClass);
    }

    protected void SetParentColumnName(string columnName) {
        parentColumnName = columnName;

        if (columnName != null && dataTable!=null) {
            parentColumn = dataTable.Columns[parentColumnName];
        }
    }

    public string TableName {
        get { return dataTable.TableName; }
    }

    public long TableRevision {
        get { return revision; }
    }

    public bool EventsAreSubscribed {
        get { return (detailRecordChangedHandler != null); }
    }

    public DatabaseStrategy.AccessMode GetAccessMode() {
        return accessMode;
    }

    public void SetAccessMode(DatabaseStrategy.AccessMode value) {
        accessMode = value;
    }

    protected virtual int ColumnMappingTableSize {
        get {
            if (dataTable == null) {
                return 1;
            }

            return dataTable.Columns.Count;
        }
    }
}
