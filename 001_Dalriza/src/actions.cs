/*
 * Records grid and data-record edits as undoable actions, so that each action can put back an
 * earlier value and then reapply the later one. The actions fall into two groups. Most capture the
 * old state when they are built and the new state only inside their first Undo, so Redo has
 * something to reapply only after an Undo has run. Some look their record up again by id at undo
 * time, and others keep a reference to the record itself. The ADO.NET row actions use DataRow
 * state changes (Deleted, Detached, RejectChanges) to remove rows and bring them back.
 */
using System;
using System.Data;
using System.Reflection;
using Infragistics.Win.UltraWinGrid;

/// <summary>
/// Wraps another change set so that its undo and redo run inside one grid update block, with the
/// grid's layout saved before and restored after. If the grid is null or disposed, the inner action
/// runs with no layout handling.
/// </summary>
public class GridStateUndo : ActionWrapper
{
    GridControl ultraGrid;

    public GridStateUndo(DataChangeSet changes, GridControl ultraGrid) : base(changes)
    {
        this.ultraGrid = ultraGrid;
    }
    public override bool Undo()
    {
        GridState ls = null;
        bool needRestore = false;

        if (this.ultraGrid != null && !this.ultraGrid.IsDisposed)
        {
            needRestore = true;
            // The layout is taken before BeginUpdate and before the inner action changes any data,
            // so RestoreState can put back the scroll, sort or expansion layout that the data
            // change would otherwise disturb.
            ls = this.ultraGrid.SaveLayoutState();
            this.ultraGrid.BeginUpdate();
        }

        bool retVal = false;
        try
        {
            retVal = base.Undo();

            // The restore is skipped if base.Undo throws, but the finally block still closes the
            // update block, so the grid is never left stuck in BeginUpdate.
            if (needRestore)
                this.ultraGrid.RestoreState(ls, true);
        }
        finally
        {
            if (needRestore == true)
                this.ultraGrid.EndUpdate();
        }

        return retVal;
    }

    /// <summary>
    /// Mirrors Undo step for step, but around base.Redo.
    /// </summary>
    public override bool Redo()
    {
        GridState ls = null;
        bool needRestore = false;

        if (this.ultraGrid != null && !this.ultraGrid.IsDisposed)
        {
            needRestore = true;
            ls = this.ultraGrid.SaveLayoutState();
            this.ultraGrid.BeginUpdate();
        }

        bool retVal = false;
        try
        {
            retVal = base.Redo();

            if (needRestore)
                this.ultraGrid.RestoreState(ls, true);
        }
        finally
        {
            if (needRestore == true)
                this.ultraGrid.EndUpdate();
        }

        return retVal;
    }

}

/// <summary>
/// Sets one cell back to a stored value. The record is found by id and column name each time, and
/// is not held by reference.
/// </summary>
public class CellValueUndo : ActionBase
{
    GridControl ultraGrid;
    object recordId;
    object oldValue;
    object newValue;
    string colName;

    public CellValueUndo(GridControl ultraGrid, object recordId, string colName, object oldValue, object newValue, int level) : base(StringTable.Get("\u0019?66z\u001F>3."))
    {
        this.recordId = recordId;
        this.ultraGrid = ultraGrid;
        this.colName = colName;
        this.oldValue = oldValue;
        this.newValue = newValue;
        this.ActionLevel = level;
    }

    /// <summary>
    /// Undo is offered only while the grid is alive, the id is valid, a column is named and a
    /// record with that id still exists. A record deleted after the edit therefore makes the action
    /// unavailable instead of failing.
    /// </summary>
    public override bool CanUndo()
    {
        return this.ultraGrid != null && !this.ultraGrid.IsDisposed
            && DataRecord3.IsValidRecordId(recordId)
            && colName != null
            && this.ultraGrid.GetBaseRecordWithId(recordId) != null;
    }

    public override bool Undo()
    {
        bool skipErrorDisplay = false;

        // Actions at level 10 or higher restore quietly: skipErrorDisplay is passed as true, so a
        // level of 12 suppresses error display and a level of 3 does not.
        if (this.ActionLevel >= 10L)
            skipErrorDisplay = true;

        this.ultraGrid.RestoreCellValue(recordId, colName, this.oldValue, skipErrorDisplay);

        // The return value is false whatever RestoreCellValue does.
        return false;
    }


    public override bool CanRedo()
    {
        return this.ultraGrid != null && !this.ultraGrid.IsDisposed
            && DataRecord3.IsValidRecordId(recordId)
            && colName != null
            && this.ultraGrid.GetBaseRecordWithId(recordId) != null;
    }

    /// <summary>
    /// Same as Undo, but writes newValue, which was fixed at construction, so Redo works even
    /// without a prior Undo.
    /// </summary>
    public override bool Redo()
    {
        bool skipErrorDisplay = false;

        if (this.ActionLevel >= 10L)
            skipErrorDisplay = true;

        this.ultraGrid.RestoreCellValue(recordId, colName, this.newValue, skipErrorDisplay);

        return false;
    }


}

/// <summary>
/// Snapshots a chosen set of reflected properties of a record and swaps them back and forth. Values
/// are stored in arrays whose indexes match propInfo.
/// </summary>
public class PropertyValuesUndo : ActionBase
{
    DataRecord3 mainInstance;
    DataRecord3 record;
    System.Reflection.PropertyInfo[] propInfo;
    object[] oldValue;
    object[] newValue;
    bool performOnChild = false;

    public PropertyValuesUndo(string actionName, DataRecord3 record, System.Reflection.PropertyInfo[] propInfo)
        : base(actionName)
    {
        // record is dereferenced here, so it must be non-null. Both the main instance and the
        // record are kept so that either can serve later if the other becomes invalid.
        this.mainInstance = record.MainInstance;
        this.record = record;
        this.propInfo = propInfo;
        // The old values are read at construction. The caller must build the action before
        // changing the properties.
        this.oldValue = this.SaveValues();
    }
    /// <summary>
    /// With PerformOnChildren false, a non-null reference is enough. With it true, at least one of
    /// the two records must also be valid.
    /// </summary>
    public override bool CanUndo()
    {
        return ((this.mainInstance != null || this.record != null) &&
            (!performOnChild || ((this.mainInstance != null && this.mainInstance.IsValid) || (this.record != null && this.record.IsValid))));
    }
    public override bool Undo()
    {
        if (this.mainInstance != null && this.mainInstance.IsValid)
        {
            this.mainInstance.BeginEdit();
            // The current values are read just before the old ones are written back. This is the
            // only place newValue is filled, so Redo before any Undo passes null to SetValues,
            // which does nothing.
            this.newValue = this.SaveValues();
            this.SetValues(this.oldValue);
            this.mainInstance.EndEdit();
        }
        else if (this.record != null && record.IsValid)
        {
            this.record.BeginEdit();
            this.newValue = this.SaveValues();
            this.SetValues(this.oldValue);
            this.record.EndEdit();
        }

        return false;
    }

    public override bool CanRedo()
    {
        return ((this.mainInstance != null || this.record != null) &&
            (!performOnChild || ((this.mainInstance != null && this.mainInstance.IsValid) || (this.record != null && this.record.IsValid))));
    }
    /// <summary>
    /// Reapplies the values captured by the last Undo. The main instance is preferred when valid,
    /// the same choice SaveValues and SetValues make.
    /// </summary>
    public override bool Redo()
    {
        if (this.mainInstance != null && this.mainInstance.IsValid)
        {
            this.mainInstance.BeginEdit();
            this.SetValues(this.newValue);
            this.mainInstance.EndEdit();
        }
        else if (this.record != null && record.IsValid)
        {
            this.record.BeginEdit();
            this.SetValues(this.newValue);
            this.record.EndEdit();
        }

        return false;
    }

    /// <summary>
    /// Reads every property in propInfo order from the main instance if valid, otherwise from the
    /// record. The result is null when neither is valid, and SetValues treats a null array as
    /// nothing to restore.
    /// </summary>
    protected virtual object[] SaveValues()
    {
        DataRecord3 rec = null;

        if (this.mainInstance != null && this.mainInstance.IsValid)
            rec = this.mainInstance;
        else if (this.record != null && this.record.IsValid)
            rec = this.record;

        if (rec != null)
        {
            object[] vals = new object[this.propInfo.Length];
            int i = 0;
            foreach (System.Reflection.PropertyInfo pi in this.propInfo)
                vals[i++] = pi.GetValue(rec, null);

            return vals;

        }

        return null;
    }

    /// <summary>
    /// Writes vals back by position onto the same record choice as SaveValues.
    /// </summary>
    protected virtual void SetValues(object[] vals)
    {
        if (vals == null)
            return;

        DataRecord3 rec = null;
        if (this.mainInstance != null && this.mainInstance.IsValid)
            rec = this.mainInstance;
        else if (this.record != null && this.record.IsValid)
            rec = this.record;

        if (rec != null)
        {
            int i = 0;
            foreach (System.Reflection.PropertyInfo pi in this.propInfo)
            {
                // Read-only properties are skipped, but i still advances, so vals[2] always goes
                // to propInfo[2] even when propInfo[1] cannot be written.
                if (pi.CanWrite)
                    pi.SetValue(rec, vals[i], null);
                i++;
            }
        }
    }

    /// <summary>
    /// Only changes how strict CanUndo and CanRedo are, and is not set by the constructor.
    /// </summary>
    public bool PerformOnChildren
    {
        get
        {
            return this.performOnChild;
        }
        set
        {
            this.performOnChild = value;
        }
    }
}

/// <summary>
/// Undoes a priority change on a record's main instance.
/// </summary>
public class PriorityUndo : ActionBase
{
    DataRecord3 record;
    int oldVal;
    int newVal;
    bool performOnChild = false;

    public PriorityUndo(string actionName, DataRecord3 record)
        : base(actionName)
    {
        // Only the main instance is kept. If it is missing or invalid, the starting priority is
        // read from the passed record instead, but undo will still act on the main instance alone.
        this.record = record.MainInstance;

        if (this.record != null && this.record.IsValid)
            this.oldVal = this.record.GetPriority();
        else if (record != null)
            this.oldVal = record.GetPriority();
    }
    public override bool CanUndo()
    {
        return (this.record != null &&
            (!performOnChild || (this.record.IsValid)));
    }
    /// <summary>
    /// Captures the current priority as newVal and then restores oldVal. For example, if it was
    /// built at 3 and later set to 7, Undo stores 7 and writes 3, and Redo writes 7 back.
    /// </summary>
    public override bool Undo()
    {
        if (this.record != null && this.record.IsValid)
        {
            this.record.BeginEdit();
            this.newVal = this.record.GetPriority();
            this.record.SetPriority(this.oldVal, false);
            this.record.EndEdit();
        }

        return false;
    }

    public override bool CanRedo()
    {
        return (this.record != null &&
            (!performOnChild || this.record.IsValid));
    }
    /// <summary>
    /// Before any Undo, newVal is still 0, so Redo would write 0.
    /// </summary>
    public override bool Redo()
    {
        if (this.record != null && this.record.IsValid)
        {
            this.record.BeginEdit();
            this.record.SetPriority(this.newVal, false);
            this.record.EndEdit();
        }

        return false;
    }

    public bool PerformOnChildren
    {
        get
        {
            return this.performOnChild;
        }
        set
        {
            this.performOnChild = value;
        }
    }
}

/// <summary>
/// Same pattern as PriorityUndo, applied to a record's ordinal instead of its priority.
/// </summary>
public class OrdinalUndo : ActionBase
{
    DataRecord3 record;
    int oldVal;
    int newVal;
    bool performOnChild = false;

    public OrdinalUndo(string actionName, DataRecord3 record)
        : base(actionName)
    {
        // Falls back to the passed record only to read the starting ordinal, and the stored target
        // stays the main instance.
        this.record = record.MainInstance;

        if (this.record != null && this.record.IsValid)
            this.oldVal = this.record.GetOrdinal();
        else if (record != null)
            this.oldVal = record.GetOrdinal();
    }
    public override bool CanUndo()
    {
        return (this.record != null &&
            (!performOnChild || (this.record.IsValid)));
    }
    /// <summary>
    /// Swaps in the constructor's ordinal and remembers the current one for Redo.
    /// </summary>
    public override bool Undo()
    {
        if (this.record != null && this.record.IsValid)
        {
            this.record.BeginEdit();
            this.newVal = this.record.GetOrdinal();
            this.record.SetOrdinal(this.oldVal, false);
            this.record.EndEdit();
        }

        return false;
    }

    public override bool CanRedo()
    {
        return (this.record != null &&
            (!performOnChild || this.record.IsValid));
    }
    public override bool Redo()
    {
        if (this.record != null && this.record.IsValid)
        {
            this.record.BeginEdit();
            this.record.SetOrdinal(this.newVal, false);
            this.record.EndEdit();
        }

        return false;
    }

    public bool PerformOnChildren
    {
        get
        {
            return this.performOnChild;
        }
        set
        {
            this.performOnChild = value;
        }
    }
}

/// <summary>
/// Restores a record's saved parent state, finding the record again through its table and id at
/// each undo or redo.
/// </summary>
public class ParentStateUndo : ActionBase
{
    IDataTable db;
    object childId;
    object oldVal;
    object newVal;

    /// <summary>
    /// Uses the parameterless base constructor, so no action name is set here.
    /// </summary>
    public ParentStateUndo(DataRecord3 record)
    {
        this.db = record.DatabaseTable;
        this.childId = record.RecordId;
        this.oldVal = record.SaveParentState();
    }
    public override bool CanUndo()
    {
        return (this.db != null && DataRecord3.IsValidRecordId(this.childId));
    }
    public override bool Undo()
    {
        if (CanUndo())
        {
            // The record is looked up again here because the original object may have been
            // replaced since the action was created. A missing or invalid record is skipped
            // without error.
            DataRecord3 rec = this.db.GetBaseRecordWithId(this.childId);

            if (rec != null && rec.IsValid)
            {
                // Whatever the parent state is now becomes the Redo target. Redo before any Undo
                // therefore passes null to RestoreParentState.
                this.newVal = rec.SaveParentState();
                rec.RestoreParentState(this.oldVal);
            }
        }

        return false;
    }

    public override bool CanRedo()
    {
        return (this.db != null && DataRecord3.IsValidRecordId(this.childId));
    }
    public override bool Redo()
    {
        if (CanRedo())
        {
            DataRecord3 rec = this.db.GetBaseRecordWithId(this.childId);

            if (rec != null && rec.IsValid)
            {
                rec.RestoreParentState(this.newVal);
            }
        }

        return false;
    }
}

/// <summary>
/// A named composite whose Execute does nothing. Undo and redo behavior comes entirely from the
/// base class and any child actions.
/// </summary>
public class NoOpAction : CompositeAction
{
    public NoOpAction(string actionName)
        : base(actionName)
    {
    }

    public override void Execute()
    {
    }
}

/// <summary>
/// Reverses a reparenting of a grid record by setting its parent id back. It does not override
/// Redo.
/// </summary>
public class RecordParentUndo : ActionBase
{
    GridControl db;
    object oldParent;
    object newParent;
    object childId;

    public RecordParentUndo(GridControl db, DataRecord3 record, long level)
        : base(StringTable.Get("\u0015/.>?4."))
    {
        this.db = db;
        this.childId = record.RecordId;
        this.oldParent = record.ParentId;
        this.newParent = null;

        this.ActionLevel = level;
    }

    public override void Execute()
    {
    }
    public override bool CanUndo()
    {
        return (this.db != null && !this.db.IsDisposed &&
            DataRecord3.IsValidRecordId(this.childId) && this.db.GetBaseRecordWithId(this.childId) != null);

    }
    public override bool Undo()
    {
        if (CanUndo())
        {
            // The grid leaves edit mode before the record's parent changes and the collection
            // refreshes.
            this.db.PerformAction(UltraGridAction.ExitEditMode);

            DataRecord3 rec = this.db.GetBaseRecordWithId(this.childId);
            this.newParent = rec.ParentId;
            rec.SetParentRecordId(this.oldParent);
            // Refreshes the grid's record collection so that the row appears under its restored
            // parent.
            this.db.RefreshRecordCollection(true);
        }

        return false;
    }
}

/// <summary>
/// Holds a DataRow and a copy of its column values so that a deleted or detached row can be put
/// back.
/// </summary>
public class RowRestoreAction : DataChangeSet
{
    DataRow row;
    DataTable table;
    object[] colValues;

    public RowRestoreAction(DataRow row)
    {
        this.row = row;
        this.table = row.Table;
        // ItemArray returns a fresh array, so later edits to the row do not change this snapshot.
        this.colValues = row.ItemArray;
    }

    public void Execute()
    {
    }
    public bool CanUndo()
    {
        return !(this.row == null);
    }
    /// <summary>
    /// A row only marked Deleted is restored by RejectChanges. A Detached row gets its saved values
    /// back and is re-added to its table. Any other row state is left as it is.
    /// </summary>
    public bool Undo()
    {
        if (this.row.Table != null && this.row.RowState == DataRowState.Deleted)
        {
            this.row.RejectChanges();

        }
        else if (this.row.Table != null && this.row.RowState == DataRowState.Detached)
        {
            this.row.BeginEdit();
            this.row.ItemArray = this.colValues;
            this.row.EndEdit();

            this.row.Table.Rows.Add(this.row);
        }

        return false;
    }

    public bool CanRedo()
    {
        return !(this.row == null);
    }
    /// <summary>
    /// AcceptChanges first makes the row Unchanged, so Delete leaves it marked Deleted and not
    /// detached. A later Undo can then revive it through RejectChanges.
    /// </summary>
    public bool Redo()
    {
        this.row.AcceptChanges();
        this.row.Delete();
        return false;
    }

    public string GetName()
    {
        return string.Empty;
    }

    /// <summary>
    /// True when type is this class or one of its base types or interfaces, and false for a null
    /// type.
    /// </summary>
    public virtual bool Matches(System.Type type)
    {
        return (type != null && type.IsAssignableFrom(GetType()));
    }

    public virtual DataChangeSet GetAction(System.Type type)
    {
        if (type != null && type.IsAssignableFrom(GetType()))
            return this;
        return null;
    }

    /// <summary>
    /// Fixed at 0. Assignments are ignored, as they are for Tag (always null) and
    /// RequireTransaction (always true).
    /// </summary>
    public long ActionLevel
    {
        get
        {
            return 0;
        }
        set
        {

        }
    }

    public object Tag
    {
        get
        {
            return null;
        }
        set
        {

        }
    }

    public bool RequireTransaction
    {
        get
        {
            return true;
        }
        set
        {
        }
    }
}

/// <summary>
/// Removes a row on Undo and brings it back on Redo, using a RowRestoreAction made at the moment of
/// removal.
/// </summary>
public class RowDeleteAction : DataChangeSet
{
    DataRow row;
    RowRestoreAction addRowAction;

    public RowDeleteAction(DataRow row)
    {
        this.row = row;
    }

    public void Execute()
    {
    }
    public bool CanUndo()
    {
        return !(this.row == null);
    }
    /// <summary>
    /// AcceptChanges comes before the snapshot and the delete, so the row is Unchanged before it is
    /// marked Deleted. This keeps RejectChanges able to return it to that state.
    /// </summary>
    public bool Undo()
    {
        this.row.AcceptChanges();
        this.addRowAction = new RowRestoreAction(this.row);
        this.row.Delete();

        return false;
    }

    public bool CanRedo()
    {
        return !(this.addRowAction == null);
    }
    /// <summary>
    /// Redo is available only after an Undo has created addRowAction. It delegates to that
    /// snapshot's Undo.
    /// </summary>
    public bool Redo()
    {
        this.addRowAction.Undo();
        return false;
    }

    public string GetName()
    {
        return string.Empty;
    }

    public virtual bool Matches(System.Type type)
    {
        return (type != null && type.IsAssignableFrom(GetType()));
    }

    public virtual DataChangeSet GetAction(System.Type type)
    {
        if (type != null && type.IsAssignableFrom(GetType()))
            return this;
        return null;
    }

    public long ActionLevel
    {
        get
        {
            return 0;
        }
        set
        {

        }
    }

    public object Tag
    {
        get
        {
            return null;
        }
        set
        {

        }
    }

    public bool RequireTransaction
    {
        get
        {
            return true;
        }
        set
        {
        }
    }
}

/// <summary>
/// Groups row restore actions and runs an optional callback after each undo or redo of the whole
/// group.
/// </summary>
public class RowActionGroup : CompositeAction
{
    SimpleEventHandler tCallback = null;

    public RowActionGroup(string actionName) : base(actionName)
    {
    }

    public void AddRowAction(DataRow row)
    {
        this.AddAction(new RowRestoreAction(row));
    }

    /// <summary>
    /// The callback runs after all child actions have finished. The method returns false whatever
    /// base.Undo returned.
    /// </summary>
    public override bool Undo()
    {
        base.Undo();

        if (tCallback != null)
            tCallback();

        return false;
    }

    public override bool Redo()
    {
        base.Redo();

        if (tCallback != null)
            tCallback();

        return false;
    }

    public SimpleEventHandler Callback
    {
        get
        {
            return this.tCallback;
        }
        set
        {
            this.tCallback = value;
        }
    }

}

/// <summary>
/// Undoes the creation of a record by deleting it, and redoes it with the restore action that the
/// delete returns. It can also run an inner action and a callback.
/// </summary>
public class RecordCompositeUndo : ActionBase
{
    DataRecord3 record;
    SimpleEventHandler callback;
    DataChangeSet restoreAction;
    DataChangeSet innerAction;

    public RecordCompositeUndo(string actionName, DataRecord3 record, SimpleEventHandler callback, long level)
        : this(actionName, record, callback, level, null)
    {
    }

    /// <summary>
    /// Calls the parameterless base constructor and then sets Name and ActionLevel directly.
    /// </summary>
    public RecordCompositeUndo(string actionName, DataRecord3 record, SimpleEventHandler callback, long level, DataChangeSet innerAction)
    {
        this.Name = actionName;
        this.ActionLevel = level;
        this.callback = callback;
        this.record = record;
        this.innerAction = innerAction;
    }

    /// <summary>
    /// Leaves callback and innerAction null, so Undo and Redo only delete and restore the record.
    /// </summary>
    public RecordCompositeUndo(string actionName, DataRecord3 record)
        : base(actionName)
    {
        this.record = record;
    }

    public virtual bool Matches(DataRecord3 other)
    {
        return (this.record != null && this.record.Matches(other));
    }

    public override bool CanUndo()
    {
        return (this.record != null && (this.innerAction == null || this.innerAction.CanUndo()));
    }
    public override bool Undo()
    {
        if (CanUndo())
        {
            // A record still marked new has its edit ended before any deletion.
            if (this.record.IsNew)
                this.record.EndEdit(true);

            // The inner action is undone before the record is deleted, and Redo redoes it only
            // after the record is restored, so the two steps mirror each other.
            if (this.innerAction != null)
                this.innerAction.Undo();

            // DeleteRecord hands back the change set that Redo replays. Until this runs, CanRedo
            // is false.
            this.restoreAction = this.record.DeleteRecord(true);

            if (this.callback != null)
                this.callback();
        }

        return false;
    }

    public override bool CanRedo()
    {
        return (this.restoreAction != null && (this.innerAction == null || this.innerAction.CanRedo()));
    }
    public override bool Redo()
    {
        if (CanRedo())
        {
            // Calling Undo on the stored delete change set brings the record back.
            this.restoreAction.Undo();

            if (this.innerAction != null)
                this.innerAction.Redo();

            if (this.callback != null)
                this.callback();
        }

        return false;
    }
}

/// <summary>
/// Restores a record's expanded or collapsed state.
/// </summary>
public class ExpansionStateUndo : ActionBase
{
    DataRecord3 record;
    bool expanded;
    bool oldExpanded;

    public ExpansionStateUndo(DataRecord3 record)
    {
        this.record = record;
        // expanded holds the state at construction. oldExpanded is filled by Undo with the state
        // current at that time.
        this.expanded = record.GetExpansionState();
    }

    public override bool CanUndo()
    {
        return (this.record != null);
    }
    public override bool Undo()
    {
        if (CanUndo() && this.record.IsValid)
        {
            this.record.BeginEdit();
            // For example, built while expanded (true) and collapsed later: Undo saves false into
            // oldExpanded and expands the record, and Redo collapses it again.
            this.oldExpanded = this.record.GetExpansionState();
            this.record.SetExpansionState(this.expanded);
            this.record.EndEdit();
        }

        return false;
    }

    public override bool CanRedo()
    {
        return (this.record != null);
    }
    public override bool Redo()
    {
        if (CanRedo() && this.record.IsValid)
        {
            this.record.BeginEdit();
            // Before any Undo, oldExpanded is false, so Redo would collapse the record.
            this.record.SetExpansionState(this.oldExpanded);
            this.record.EndEdit();
        }

        return false;
    }
}

/// <summary>
/// A property-only attribute that carries a label string, which is exposed unchanged through Label.
/// </summary>
[AttributeUsage(System.AttributeTargets.Property)]
public class LabelAttribute : Attribute
{
    public LabelAttribute(string name)
    {
        this.name = name;
    }

    public string Label
    {
        get
        {
            return this.name;
        }
    }

    string name;
}
