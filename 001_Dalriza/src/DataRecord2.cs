/*
 * Wraps one System.Data DataRow as a record and exposes its fields by column name, by index
 * through the table object given to SetDatabaseTable, or through the nested PropertyDescriptor
 * used for binding. A record is built from a DataRowView of a parent DataViewRecordList or from a
 * bare DataRow, or is rebound later with AssociateRow, and each of these paths calls
 * InitializeDatabaseTable last. A cached position in the parent's DataView lets FindInView check
 * one slot before it scans the whole view. When bInDatabase is set, BeginEdit only raises a flag,
 * and the row's own edit starts on the first column write.
 */
using System;
using System.Collections;
using System.Data;

public abstract class DataRecord2 : DataRecord3 {
	/// <summary>
	/// Table object used for index-based column lookup and for the ordinal column; it is assigned
	/// only through SetDatabaseTable.
	/// </summary>
	private IDataTable dB;

	protected abstract void InitializeDatabaseTable();

	private DataRow dataRow = null;
	/// <summary>
	/// Position of this row's DataRowView in the parent view, or -1 when unknown; it is only a hint
	/// and FindInView checks it before relying on it.
	/// </summary>
	private int iViewIndex = -1;

	/// <summary>
	/// Set by BeginEdit when bInDatabase is set, so that DataRow.BeginEdit waits for the first
	/// write in SetColumnValue; that write, EndEdit and CancelEdit clear it.
	/// </summary>
	private bool EditVersion = false;
	/// <summary>
	/// Set when a normal read throws; while it is set, deleted rows read as DBNull without being
	/// touched, and the next successful read clears it.
	/// </summary>
	private bool HasBadConnection = false;

	public DataRecord2() {
	}

	public DataRecord2(DataRowView v, DataViewRecordList TableReference) {
		dataRow = v.Row;
		ParentCollection = TableReference;

		DataView vi = TableReference.GetDataView();
		IList iList = vi;
		if (iList != null) {
			// The view's IList.IndexOf gives the position of v, which is cached so FindInView can
			// try it first.
			iViewIndex = iList.IndexOf(v);
		}
		InitializeDatabaseTable();
	}

	public DataRecord2(DataRow r) {
		dataRow = r;
		InitializeDatabaseTable();
	}

	#region IDataRow & Conversions
	/// <summary>
	/// Values come back in Table.PrimaryKey column order; a table without a key yields an empty
	/// array.
	/// </summary>
	public static object[] GetPrimaryKey(DataRow aRow) {
		object[] PrimaryKeys = new object[aRow.Table.PrimaryKey.Length];

		int i = 0;
		foreach (DataColumn Col in aRow.Table.PrimaryKey) {
			PrimaryKeys[i++] = aRow[Col];
		}
		return PrimaryKeys;
	}
	public virtual void InitializeRowPk(DataRow aRow) {
	}
	public virtual void AssociateRow(DataRow r) {
		dataRow = r;
		// The new row's place in any view is unknown, so the cached index is dropped.
		iViewIndex = -1;
		InitializeDatabaseTable();
	}

	/// <summary>
	/// True only when the given view is the parent's view; a record with no DataViewRecordList
	/// parent never validates.
	/// </summary>
	public virtual bool Validate(DataView aDataView) {
		DataViewRecordList aParentCollection = ParentBase;
		if (aParentCollection != null) {
			return aDataView.Equals(aParentCollection.GetDataView());
		}
		return false;
	}

	public virtual bool Matches(DataRowView v) {
		// A match needs bInDatabase, the same DataRow, and a view that is the parent's view by
		// reference.
		if (bInDatabase == true && v.Row.Equals(dataRow)) {
			DataViewRecordList aParentCollection = ParentBase;
			if (aParentCollection != null) {
				return aParentCollection.GetDataView() == v.DataView;
			}
		}
		return false;
	}

	public virtual bool Matches(DataRow v) {
		return v.Equals(dataRow);
	}

	public override bool Matches(DataRecord3 o) {
		DataRecord2 oWrapper = o as DataRecord2;
		if ((oWrapper != null) && (oWrapper.dataRow != null))
			return (oWrapper.dataRow.Equals(dataRow));
		return false;
	}

	public override DataChangeSet DeleteRecord(bool CreateHistory, bool NormalizeContext) {
		// delete this object if valid status
		if (IsValid) {
			RowActionGroup DeleteStack = null;

			// terminate edits if neccesary
			if (IsNew == true || IsEdit == true) {
				EndEdit(true);
			}

			DataRow Row = DataRow;
			// Accepting pending changes first makes the row Unchanged, so Delete marks it Deleted
			// and keeps it in the table for the history entry, instead of removing an Added row
			// outright.
			Row.AcceptChanges();
			if (CreateHistory == true) {
				DeleteStack = new RowActionGroup(StringTable.Get("\u001E?6?.?"));
				DeleteStack.AddRowAction(Row);
			}

			try {
				Row.Delete();
			} catch (System.NullReferenceException) {
				return null;
			}
			return DeleteStack;
		}
		return null;
	}

	public override void BeginEdit() {
		base.BeginEdit();

		if (bInDatabase == true) {
			// the row's edit is started on the first write
			EditVersion = true;
		} else {
			if (dataRow != null) {
				dataRow.BeginEdit();
			}
		}
	}

	public override void EndEdit(bool Restore) {
		base.EndEdit(Restore);
		EditVersion = false;

		if (dataRow != null) {
			dataRow.EndEdit();
		}
	}

	public override void CancelEdit() {
		base.CancelEdit();
		EditVersion = false;

		if (dataRow != null) {
			dataRow.CancelEdit();
		}
		// notify the table
		IDataTable DBTable = DatabaseTable;
		if (DBTable != null) {
			// The table object is told after the row's values have been rolled back.
			DBTable.EditCancelled(this);
		}
	}
	/// <summary>
	/// Copies each column of this row's table whose same-named column in ImportSrc has an identical
	/// DataType. For example, with target Id(int, key), Name(string), Qty(int) and source
	/// Name(string), Qty(long), StripKeys copies only Name. StripKeys also resets RecordId to the
	/// invalid id.
	/// </summary>
	public virtual void ImportValues(DataRow ImportSrc, bool StripKeys) {
		DataColumn[] PrimaryKey = DataTable != null ? DataTable.PrimaryKey : null;

		if (StripKeys) {
			RecordId = DataRecord3.InvalidId;
		}

		DataTable importTable = DataTable;
		DataRow aRow = DataRow;
		if (importTable != null && aRow != null) {
			// If an edit is already open, the copies join it and stay uncommitted; otherwise the
			// import is wrapped in its own BeginEdit/EndEdit so it commits as one change.
			bool In = aRow.HasVersion(DataRowVersion.Proposed);

			if (In == false) {
				aRow.BeginEdit();
			}

			// copies columns of matching name and type
			foreach (DataColumn Col in importTable.Columns) {
				DataTable ColPo = ImportSrc.Table;

				// The key array is searched only when StripKeys is set, so a null key array is
				// never passed to Array.IndexOf.
				if (StripKeys == false || Array.IndexOf(PrimaryKey, Col) < 0) {
					DataColumn FoldededCopy = ColPo.Columns[Col.ColumnName];
					// type check
					if (FoldededCopy != null && FoldededCopy.DataType.Equals(Col.DataType)) {
						aRow[Col] = ImportSrc[FoldededCopy];
					}
				}
			}
			if (In == false) {
				aRow.EndEdit();
			}
		}
	}

	public virtual void ImportVersionedRow(DataRow row, int dwFlags, int iDepth) {
		// Default does nothing
	}
	public virtual void ResetDataRowView(DataRowView aDataRowView) {
		DataViewRecordList CRaw = ParentBase;
		if (CRaw != null) {
			DataView aDataview = CRaw.GetDataView();
			if (aDataview != null) {
				iViewIndex = ((IList) aDataview).IndexOf(aDataRowView);
			}
		}
	}

	public override int GetOrdinal() {
		return GetOrdinalValue();
	}
	public override DataChangeSet SetOrdinal(int iOrd, bool CreateHistory) {
		DataChangeSet ex = null;
		if (CreateHistory == true) {
			DataRecord3 aMainObject = MainInstance;
			if (aMainObject != null) {
				// The undo entry is created before SetOrdinalValue writes the new ordinal.
				ex = new OrdinalUndo(StringTable.Get("\t?.\u0015(>34;6"), aMainObject);
			}
		}
		SetOrdinalValue(iOrd);
		return ex;
	}

	/// <summary>
	/// Walks the table's Rows linearly: the third row gives 2, and a row not found in the table
	/// gives Rows.Count.
	/// </summary>
	public override int GetOrdinalIndex() {
		DataRow selectedRow = dataRow;
		if (selectedRow != null) {
			DataTable dt = selectedRow.Table;
			DataRowCollection v = dt.Rows;
			int iWalk = 0;
			foreach (DataRow row in v) {
				if (selectedRow.Equals(row)) {
					return iWalk;
				}
				iWalk++;
			}
			return v.Count;
		}
		return base.GetOrdinalIndex();
	}

	/// <summary>
	/// True when the row appears in dvView and dvView is the parent's view. The cached index is
	/// tried first, then the whole view is scanned and the index is refreshed. If the scan finds
	/// nothing, the record leaves its parent collection.
	/// </summary>
	internal bool FindInView(DataView dvView) {
		// assume failure
		bool blB = false;

		DataViewRecordList CRaw = ParentBase;
		if (dvView != null && dataRow != null && CRaw != null) {
			if (dvView.Equals(CRaw.GetDataView()) == true) {
				IList iList = (IList) dvView;
				// fast access through the cached view index
				if (iViewIndex >= 0 && iViewIndex < dvView.Count) {
					DataRowView aDebug = dvView[iViewIndex];
					if (Matches(aDebug.Row) == true) {
						blB = true;
					}
				}

				if (blB == false) {
					// search the view for this row
					bool bUnsavory = false;
					foreach (DataRowView drv in dvView) {
						if (dataRow.Equals(drv.Row) == true) {
							bUnsavory = true;
							// remember the index for the next lookup
							iViewIndex = iList.IndexOf(drv);
							blB = true;
						}
					}

					// row is no longer in the view
					if (bUnsavory == false) {
						// After this, ParentBase is null, so later calls return false without
						// scanning.
						DetachFromCollection();
					}
				}
			}
		}
		return blB;
	}

	protected object GetFieldValue(string strColumnName) {
		if (dataRow != null) {
			DataColumn Col = dataRow.Table.Columns[strColumnName];
			return GetColumnValue(Col);
		}
		return DBNull.Value;
	}

	/// <summary>
	/// Reads the Default version, which is Proposed during an edit and Current otherwise. Reading a
	/// deleted row's Default version throws, which is why deleted rows are skipped in the flagged
	/// mode.
	/// </summary>
	protected object GetColumnValue(DataColumn aCol) {
		if (HasBadConnection == true) {
			if (dataRow != null && aCol != null) {
				DataRowState rs = dataRow.RowState;
				if (rs != DataRowState.Deleted) {
					try {
						object o = dataRow[aCol, DataRowVersion.Default];
						HasBadConnection = false;
						return o;
					} catch (Exception) {
						if (ErrorPolicy.BreakOnFirstChanceExceptions()) {
							throw;
						}
					}
				} else if (ErrorPolicy.BreakOnFirstChanceExceptions()) {
					// With the error policy set, the read is attempted anyway so its exception
					// surfaces.
					return dataRow[aCol, DataRowVersion.Default];
				}
			}
			// Also reached when the row or the column is null.
			return DBNull.Value;
		} else {
			try {
				// A null dataRow lands in the catch as well: it sets HasBadConnection and returns
				// DBNull.
				return dataRow[aCol, DataRowVersion.Default];
			} catch (Exception c) {
				HasBadConnection = true;
				if (ErrorPolicy.BreakOnFirstChanceExceptions()) {
					throw c;
				}
			}
			return DBNull.Value;
		}
	}

	protected void SetFieldValue(string strColumnName, object oVal) {
		if (dataRow != null) {
			DataColumn Col = dataRow.Table.Columns[strColumnName];
			SetColumnValue(Col, oVal);
		}
	}

	protected void SetColumnValue(DataColumn aCol, object oVal) {
		if (dataRow != null) {
			DataRowState rs = dataRow.RowState;
			// deleted rows are not written to
			if (rs != DataRowState.Deleted || ErrorPolicy.BreakOnFirstChanceExceptions()) {
				try {
					// The edit deferred by BeginEdit opens here on the first write. A record in
					// edit mode that is never written leaves the row untouched. Clearing the flag
					// first stops later writes from calling BeginEdit again.
					if (EditVersion == true) {
						EditVersion = false;
						dataRow.BeginEdit();
					}
					// Conversion, read-only and constraint errors are swallowed unless the error
					// policy rethrows them.
					dataRow[aCol] = oVal;
				} catch (Exception x) {
					if (ErrorPolicy.BreakOnFirstChanceExceptions()) {
						throw x;
					}
				}
			}
		}
	}

	protected virtual void SetDatabaseTable(IDataTable databaseTable) {
		dB = databaseTable;
	}
	protected internal override void ParentChanged() {
		base.ParentChanged();
	}

	protected internal void DetachFromCollection() {
		ParentCollection = null;
		iViewIndex = -1;
	}

	public override object this[string strColumnName] {
		get {
			return GetFieldValue(strColumnName);
		}
		set {
			SetFieldValue(strColumnName, value);
		}
	}

	public override object this[int index] {
		get {
			return GetColumnValue(dB.GetDataColumn(index));
		}
		set {
			DataColumn Col = DatabaseTable.GetDataColumn(index);
			SetColumnValue(Col, value);
		}
	}
	#endregion

	#region Properties
	public override bool IsNew {
		get {
			// Always false here, so DeleteRecord ends an edit only when IsEdit is true.
			return false;
		}
	}
	public override bool IsEdit {
		get {
			// True while the row holds a Proposed version or while an edit is deferred through
			// EditVersion.
			return (dataRow != null) && (dataRow.HasVersion(DataRowVersion.Proposed) || EditVersion);
		}
	}

	protected internal virtual DataTable DataTable {
		get {
			try {
				// A record with no row returns null here because the NullReferenceException is
				// caught.
				return dataRow.Table;
			} catch (NullReferenceException) {
				return null;
			}
		}
	}

	protected internal virtual DataSet DataSet {
		get {
			try {
				return dataRow.Table.DataSet;
			} catch (NullReferenceException) {
				return null;
			}
		}
	}

	public DataViewRecordList ParentBase {
		get {
			return ParentCollection as DataViewRecordList;
		}
	}

	public virtual DataRow DataRow {
		get {
			return dataRow;
		}
	}

	/// <summary>
	/// A record with no row counts as valid; only the Deleted and Detached row states make it
	/// invalid.
	/// </summary>
	public override bool IsValid {
		get {
			DataRow row = dataRow;
			if (row != null) {
				DataRowState rs = row.RowState;
				if (rs == DataRowState.Deleted || rs == DataRowState.Detached) {
					return false;
				}
			}
			return true;
		}
	}

	/// <summary>
	/// A record that is not bInDatabase is its own main instance; a bound record with no table
	/// yields null.
	/// </summary>
	public override DataRecord3 MainInstance {
		get {
			// records bound to the database resolve to the table's base record
			if (bInDatabase == true) {
				IDataTable Tbl = DatabaseTable;
				if (Tbl != null) {
					return Tbl.GetBaseRecordWithId(RecordId);
				}
				return null;
			}
			return this;
		}
	}

	public virtual IDatabase DatabaseBase {
		get {
			IDataTable dbTable = DatabaseTable;
			if (dbTable != null) {
				return dbTable.Database;
			}
			return null;
		}
	}

	public override IDataTable DatabaseTable  {
		get {
			return dB;
		}
	}

	/// <summary>
	/// Any failure gives 0, and so does DBNull. For example, a boxed long 5 fails the Int32 unbox
	/// and returns 0.
	/// </summary>
	protected int GetOrdinalValue()
	{
		try {
			object oValue = DBNull.Value;
			if (dB != null) {
				// the table knows its ordinal column
				DataColumn Col = dB.GetOrdinalColumn();
				oValue = GetColumnValue(Col);
			} else {
				oValue = this[StringTable.NORMAL_DATABASE_COLUMN_ORDINAL];
			}

			if (oValue is DBNull) {
				return 0;
			} else {
				return (Int32) oValue;
			}
		} catch {
			return 0;
		}
	}

	/// <summary>
	/// The write goes through SetColumnValue, so the deferred-edit and deleted-row rules apply.
	/// </summary>
	protected void SetOrdinalValue(int value)
	{
		if (dB != null) {
			DataColumn Col = dB.GetOrdinalColumn();
			SetColumnValue(Col, value);
		} else {
			this[StringTable.NORMAL_DATABASE_COLUMN_ORDINAL] = value;
		}
	}
	#endregion
	#region ColumnDescriptor
	/// <summary>
	/// Exposes one DataColumn of a DataRecord2 under the column's name. Equality and hash use the
	/// column, so two descriptors over the same DataColumn are interchangeable.
	/// </summary>
	public class ColumnDescriptor:  System.ComponentModel.PropertyDescriptor {
		public ColumnDescriptor(Type rowType, DataColumn columnSchema) : 
			base(columnSchema.ColumnName, null) {
			
			nComponentType = rowType;
			aDataColumn = columnSchema;
		}
		public override bool Equals(object aObj) {
			ColumnDescriptor edpi = aObj as ColumnDescriptor;
			if (edpi != null) {
				return edpi.aDataColumn.Equals(this.aDataColumn);
			}
			return false;
		}
		public override int GetHashCode() {
			return this.aDataColumn.GetHashCode();
		}
		/// <summary>
		/// Reset is offered only when the current value is not DBNull, because ResetValue writes
		/// DBNull.
		/// </summary>
		public override bool CanResetValue(System.Object component) {
			DataRecord2 dbE = (component as DataRecord2);
			if (dbE != null) {
				object o;
				try {
					o = !(dbE.GetColumnValue(this.aDataColumn) is System.DBNull);
				} catch (System.Exception) {
					o = false;
				}
				return (bool) o;
			}
			return false;
		}
		public override System.Type ComponentType {
			get {
				return this.nComponentType;
			}
		}
		public override System.Object GetValue(System.Object component) {
			DataRecord2 dbE = (component as DataRecord2);
			if (dbE != null) {
				object oRet = (System.DBNull.Value);
				DataRow r = dbE.DataRow;
				// Deleted rows read as DBNull without touching the row.
				if (r != null && r.RowState != DataRowState.Deleted) {
					oRet = dbE.GetColumnValue(this.aDataColumn);
				}

				return oRet;
			}
			return System.DBNull.Value;
		}
		public override void SetValue(System.Object component, System.Object val) {
			DataRecord2 dbE = component as DataRecord2;
			if (dbE != null) {
				DataRow r = dbE.DataRow;
				if (r != null && r.RowState != DataRowState.Deleted) {
					dbE.SetColumnValue(this.aDataColumn, val);
					// ValueChanged is raised after any write attempt on a live row, even one whose
					// error SetColumnValue swallowed.
					OnValueChanged(component, System.EventArgs.Empty);
				}
			}
		}
		public override bool IsReadOnly {
			get {
				return this.aDataColumn.ReadOnly;
			}
		}
		public override System.Type PropertyType {
			get {
				return this.aDataColumn.DataType;
			}
		}
		public override void ResetValue(System.Object component) {
			SetValue(component, System.DBNull.Value);
		}
		public override bool ShouldSerializeValue(System.Object component) {
			return false;
		}
		private DataColumn	aDataColumn;
		private Type		nComponentType = null;
	}
	#endregion
}
