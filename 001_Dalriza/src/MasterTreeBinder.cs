using System;
using WinTree = Infragistics.Win.UltraWinTree;
using WinMisc = Infragistics.Win.Misc;

/// <summary>
/// Binds one record collection to an optional drop-down tree, an optional type-ahead combo and an
/// optional button, keeping the host's selected ID in step with them. Collection changes rebuild
/// the controls unless a batch is open, in which case one refresh runs when the last batch ends.
/// </summary>
public class MasterTreeBinder
{
    //FIELDS
    private System.ComponentModel.CancelEventHandler droppingDownHandler = null;
    private System.ComponentModel.CancelEventHandler masterTreeLoadingHandler = null;
    private EventHandler masterTreeLoadedHandler = null;
    private string titleColumn = string.Empty;
    private SelectionHost container;
    private RecordCollection collection;
    private int recordType;
    private WinMisc.UltraButtonBase treeButton;
    private WinTree.UltraTree uiTree;
    private TypeAheadComboEditor comboBox;
    private MasterTreeBinder.RecordPredicate recordFilter = null;
    /// <summary>
    /// Set while this class is pushing values into the controls or the host, so the control event
    /// handlers ignore the changes it causes itself.
    /// </summary>
    private bool updating = false;
    /// <summary>
    /// Set while a user-driven handler runs, so nested events raised by that handler's own changes
    /// are ignored.
    /// </summary>
    private bool callback = false;
    private System.Collections.ArrayList specialEntries = new System.Collections.ArrayList();
    /// <summary>
    /// Nesting depth of BeginBatch calls; the value never goes below zero.
    /// </summary>
    private int updateLockCount = 0;
    /// <summary>
    /// Records that a collection change arrived during a batch, so EndBatch knows a refresh is
    /// still owed.
    /// </summary>
    private bool pendingUpdate = false;
    private object selectedId;
    private string displayField;

    //CONSTRUCTORS
    public MasterTreeBinder(string title, SelectionHost parent, RecordCollection coll, int recordType, WinMisc.UltraButtonBase treeButton, WinTree.UltraTree uiTree, TypeAheadComboEditor comboBox, string desiredFieldName)
    {
        this.titleColumn = title;

        this.container = parent;
        this.collection = coll;
        this.recordType = recordType;
        this.treeButton = treeButton;
        this.uiTree = uiTree;
        this.comboBox = comboBox;
        this.displayField = desiredFieldName;

        // The binder subscribes to the collection here; Detach is the only place that
        // unsubscribes.
        coll.ListChanged += new System.ComponentModel.ListChangedEventHandler(this.OnCollectionListChanged);

        if (this.uiTree != null) {
            // The tree starts hidden and this class never shows it, so the host decides when it
            // appears.
            this.uiTree.Visible = false;
            this.uiTree.AfterActivate += new Infragistics.Win.UltraWinTree.AfterNodeChangedEventHandler(this.OnTreeAfterActivate);
            this.uiTree.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnTreeKeyDown);
            this.uiTree.MouseUp += new System.Windows.Forms.MouseEventHandler(this.OnUITreeMouseUp);
            // Keeps the active node highlighted while focus is on the button or the combo.
            this.uiTree.HideSelection = false;

            this.uiTree.Override.ActiveNodeAppearance.BackColor = System.Drawing.SystemColors.Highlight;
            this.uiTree.Override.ActiveNodeAppearance.ForeColor = System.Drawing.SystemColors.HighlightText;
            // Sorting is turned off so nodes keep their insertion order, which keeps special
            // entries above the records.
            this.uiTree.Override.Sort = Infragistics.Win.UltraWinTree.SortType.None;
            this.uiTree.Override.SelectionType = Infragistics.Win.UltraWinTree.SelectType.None;
        }

        if (this.treeButton is WinMisc.UltraDropDownButton) {
            WinMisc.UltraDropDownButton button = (WinMisc.UltraDropDownButton)this.treeButton;
            button.DroppingDown += new System.ComponentModel.CancelEventHandler(this.OnTreeButtonDroppingDown);
            button.KeyUp += new System.Windows.Forms.KeyEventHandler(this.OnTreeButtonKeyUp);
        }

        if (this.comboBox != null) {
            this.comboBox.SelectionChanged += new EventHandler(this.OnComboBoxSelectionChanged);
        }

    }

    //PROPERTIES
    //--Title of the master information shown by this lookup
    public string MasterName
    {
        get { return this.titleColumn; }
        set { this.titleColumn = value; }
    }

    //--ID of the currently selected record
    public object SelectedId
    {
        get { return this.selectedId; }
        set { this.selectedId = value; }
    }

    //--Record type this lookup is responsible for
    public int MasterId
    {
        get { return this.recordType; }
        set { this.recordType = value; }
    }

    //--Special entries shown at the top of the list
    public System.Collections.ArrayList SpecialEntries
    {
        get { return this.specialEntries; }
    }

    //--Checks whether the updating status is locked to prevent any changes
    public bool HasUpdateLock
    {
        get { return (this.updateLockCount > 0); }
    }

    //--Filter deciding which records appear in the lookup
    public MasterTreeBinder.RecordPredicate RecordFilter
    {
        get { return this.recordFilter; }
        set { this.recordFilter = value; }
    }

    //--Tree control showing the records
    public WinTree.UltraTree Tree
    {
        get { return this.uiTree; }
        set { this.uiTree = value; }
    }

    //--Combo box showing the records
    public TypeAheadComboEditor ListBox
    {
        get { return this.comboBox; }
        set { this.comboBox = value; }
    }

    //--Name of the field used as display text
    public string DisplayField
    {
        get { return this.displayField; }
        set { this.displayField = value; }
    }

    //METHODS
    //--Checks whether this lookup is responsible for the given record type
    public virtual bool MatchesRecordType(int recordType) { return this.recordType == recordType; }

    //--Checks whether a record with the given ID exists in the lookup
    public virtual bool HasRecordId(object testId)
    {
        // Special entries are checked before the collection, so an ID used by both counts as
        // present even when no record has it.
        foreach (RecordEntry specialEntry in this.specialEntries)
        {
            if (specialEntry.Id.Equals(testId))
            {
                return true;
            }
        }
        return (this.collection.FindRecordMatchingId(testId) != null);
    }

    //--Retrieves the list of records from the collection, and displays them in the lookup controls
    //Also restores any existing selection if possible
    public void Refresh() { this.Rebuild(true); }
    /// <summary>
    /// Clears and refills both controls, then reselects selectedId in each of them if a matching
    /// item still exists. With restoreSelection false, the host is not told about the selection
    /// again.
    /// </summary>
    public void Rebuild(bool restoreSelection)
    {
        // The flag stays set for the whole rebuild, because clearing and refilling the controls
        // raises selection events that must not reach the host.
        this.updating = true;
        try
        {
            if (this.uiTree != null)
            {
                this.uiTree.BeginUpdate();

                try
                {
                    this.uiTree.Nodes.Clear();

                    // The selection type set in the constructor is overwritten here on every
                    // rebuild.
                    this.uiTree.Override.SelectionType = WinTree.SelectType.ExtendedAutoDrag;

                    System.ComponentModel.CancelEventArgs e = new System.ComponentModel.CancelEventArgs();
                    this.OnMasterInformationTreeLoading(e);
                    // A cancelling subscriber leaves the tree empty, but MasterTreeLoaded is still
                    // raised and the combo is still filled.
                    if (!e.Cancel)
                    {
                        //Add special generated items to the tree first, to help guarantee they're at the top
                        WinTree.UltraTreeNode specialNode = null;
                        foreach (RecordEntry entry in this.specialEntries)
                        {
                            specialNode = this.uiTree.Nodes.Add(entry.Id.ToString(), entry.Label);
                            specialNode.Expanded = true;
                            specialNode.Tag = entry.Id;
                        }

                        //Add real items next
                        foreach (DataRecord3 rec in this.collection)
                        {
                            // Records are added under the last special node when special entries
                            // exist, and at the root otherwise.
                            this.AddRecordNode(specialNode, rec, true);
                        }
                        this.uiTree.RefreshSort();
                    }
                    this.OnMasterInformationTreeLoaded(System.EventArgs.Empty);

                    if (this.uiTree.Nodes.Count > 0)
                    {
                        this.uiTree.TopNode = this.uiTree.Nodes[0];
                    }

                    //Restore any previously selected item
                    if (this.selectedId != null)
                    {
                        // Node keys are the record IDs as strings, so an ID and a different object
                        // with the same ToString() text find the same node.
                        WinTree.UltraTreeNode targetNode = this.uiTree.GetNodeByKey(this.selectedId.ToString());
                        if (targetNode != null)
                        {
                            this.uiTree.ActiveNode = targetNode;
                            targetNode.BringIntoView();

                            if (this.treeButton != null)
                            {
                                this.treeButton.Text = targetNode.Text;
                            }
                        }
                    }
                }
                finally
                {
                    this.uiTree.EndUpdate();
                }
            }

            if (this.comboBox != null)
            {
                // Unlike the tree, the combo holds only a flat list: every record that passes the
                // filter becomes one item, whatever its parent.
                this.comboBox.Items.Clear();

                foreach (RecordEntry entry in this.specialEntries)
                {
                    this.comboBox.Items.Add(entry.Id, entry.Label);
                }

                foreach (DataRecord3 rec in this.collection)
                {
                    bool validItem = true;
                    if (this.recordFilter != null)
                    {
                        validItem = this.recordFilter(rec);
                    }

                    if (validItem)
                    {
                        // A null display value falls back to the record ID text, and a value that
                        // is not a string falls back to its ToString().
                        object fieldValue = rec.GetFieldValue(this.displayField);
                        if (fieldValue is string)
                        {
                            this.comboBox.Items.Add(rec.RecordId, (string)fieldValue);
                        }
                        else if (fieldValue != null)
                        {
                             this.comboBox.Items.Add(rec.RecordId, fieldValue.ToString());
                         }
                        else
                        {
                            this.comboBox.Items.Add(rec.RecordId, rec.RecordId.ToString());
                        }
                    }
                }

                this.comboBox.ReactivateValueList();

                if (this.selectedId != null)
                {
                    string label = null;
                    foreach (Infragistics.Win.ValueListItem item in this.comboBox.Items)
                    {
                        // Items are matched by Equals on the stored value rather than by string
                        // key as in the tree, so a boxed ID must be of the same type as selectedId
                        // to match.
                        if (item.DataValue != null && item.DataValue.Equals(this.selectedId))
                        {
                            label = item.DisplayText;
                            this.comboBox.SelectedItem = item;
                            break;
                        }
                    }

                    if (label != null)
                    {
                        if (this.treeButton != null)
                        {
                            this.treeButton.Text = label;
                        }
                    }
                }
            }
        }
        finally { this.updating = false; }

        // This runs after the finally block has cleared updating, and Reapply sets the flag again
        // itself.
        if (restoreSelection)
        {
            this.Reapply();
        }
    }

    //--Restores the container's selected master ID
    public virtual void Reapply()
    {
        this.updating = true;
        try
        {
            // Passes false where the handlers below use the one-argument call, so the host is
            // given the stored ID again in that mode.
            this.container.SetSelectedMasterId(new MasterSelection(this.recordType, this.selectedId), false);
        }
        finally { this.updating = false; }
    }

    //--Adds a special entry that will always appear at the top of the list
    //(Useful for "All Categories" entries and such)
    public virtual void AddSpecialEntry(string label, object id, bool doUpdate)
    {
        RecordEntry entry = new RecordEntry(label, id);
        // Entries with duplicate IDs are all kept. The tree cannot look up by key beyond one of
        // them, but HasRecordId still matches.
        this.specialEntries.Add(entry);
        if (doUpdate)
        {
            this.Refresh();
        }
    }

    //--Increments the update lock count, which will cause updates from the collection to be deferred
    //This prevents excessive refreshes from occurring when you're manually performing the same actions in the collection
    public void BeginBatch()
    {
        if (this.updateLockCount == 0)
        {
            // A change left pending from before is dropped when a new outer batch starts, so only
            // changes made inside this batch can cause the closing refresh.
            this.pendingUpdate = false;
        }
        this.updateLockCount += 1;
    }

    //--Decrements the update lock count
    public void EndBatch()
    {
        if (this.updateLockCount > 0)
        {
            this.updateLockCount -= 1;
        }
        else
        {
            // An EndBatch call with no open batch is ignored, and the count stays at zero.
            this.updateLockCount = 0;
        }

        //If we've hit zero, we can check to see if we need an update
        if (this.updateLockCount == 0 && this.pendingUpdate)
        {
            // This runs only at the outermost EndBatch and uses a full Refresh, even when the
            // deferred changes were only additions or edits.
            this.Refresh();
            this.pendingUpdate = false;
        }
    }

    //--Adds a new node to the tree at the given index
    public Infragistics.Win.UltraWinTree.UltraTreeNode InsertNode(Infragistics.Win.UltraWinTree.UltraTreeNode parentNode, int index, string nodeText, object nodeId)
    {
        Infragistics.Win.UltraWinTree.UltraTreeNode node;
        if (parentNode == null)
        {
            // The node key is the ID text and the Tag is the ID itself, the same layout Rebuild
            // uses, so nodes inserted here are found by the same lookups.
            node = this.uiTree.Nodes.Insert(index, nodeId.ToString(), nodeText);
        }
        else
        {
            node = parentNode.Nodes.Insert(index, nodeId.ToString(), nodeText);
        }
        node.Tag = nodeId;
        return node;
    }

    //--Detaches this lookup from the master information collection
    public void Detach()
    {
        if (this.collection != null)
        {
            // The collection is set to null after this, so calling Refresh or HasRecordId
            // afterwards throws NullReferenceException.
            this.collection.ListChanged -= new System.ComponentModel.ListChangedEventHandler(this.OnCollectionListChanged);
            this.collection = null;
        }
    }

    //--Event raised when the tree button pops open its dropdown
    public event System.ComponentModel.CancelEventHandler DroppingDown
    {
        // Synchronized accessors let handlers be added and removed from other threads without
        // losing one of them during Combine or Remove.
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        add { this.droppingDownHandler = (System.ComponentModel.CancelEventHandler)System.Delegate.Combine(this.droppingDownHandler, value); }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        remove { this.droppingDownHandler = (System.ComponentModel.CancelEventHandler)System.Delegate.Remove(this.droppingDownHandler, value); }
    }
    protected virtual void OnDroppingDown(System.ComponentModel.CancelEventArgs e)
    {
        if (this.droppingDownHandler != null) { this.droppingDownHandler(this, e); }
    }

    //--Event raised when the tree is about to be loaded with a list of master information
    //Allows subscribers to cancel the load
    public event System.ComponentModel.CancelEventHandler MasterTreeLoading
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        add { this.masterTreeLoadingHandler = (System.ComponentModel.CancelEventHandler)System.Delegate.Combine(this.masterTreeLoadingHandler, value); }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        remove { this.masterTreeLoadingHandler = (System.ComponentModel.CancelEventHandler)System.Delegate.Remove(this.masterTreeLoadingHandler, value); }
    }
    protected virtual void OnMasterInformationTreeLoading(System.ComponentModel.CancelEventArgs e)
    {
        if (this.masterTreeLoadingHandler != null) { this.masterTreeLoadingHandler(this, e); }
    }

    //--Event raised when the tree has been loaded with a list of master information
    public event EventHandler MasterTreeLoaded
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        add { this.masterTreeLoadedHandler = (EventHandler)System.Delegate.Combine(this.masterTreeLoadedHandler, value); }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        remove { this.masterTreeLoadedHandler = (EventHandler)System.Delegate.Remove(this.masterTreeLoadedHandler, value); }
    }
    protected virtual void OnMasterInformationTreeLoaded(System.EventArgs e)
    {
        if (this.masterTreeLoadedHandler != null)
        {
            this.masterTreeLoadedHandler(this, e);
        }
    }

    //--Adds a node to the lookup's tree representing the selected record (and any children)
    protected void AddRecordNode(Infragistics.Win.UltraWinTree.UltraTreeNode parent, DataRecord3 record, bool handleChildren)
    {
        // A record that fails the filter is skipped together with its whole subtree, even when
        // some of its children would pass.
        if (this.recordFilter != null && !this.recordFilter(record))
        {
            return;
        }

        // Unlike the combo, a display value that is not a string falls back to the ID text here
        // rather than to its ToString().
        string recordText = record.GetFieldValue(this.displayField) as string;
        if (recordText == null)
        {
            recordText = record.RecordId.ToString();
        }

        bool validParent = record.HasPotentialParentInCollection();
        // Called at the top level with handleChildren true, a record that may have a parent in the
        // collection is skipped here and is added only below that parent. Children are passed
        // handleChildren false, so they are always added, and the recursion adds each node's
        // descendants from there.
        if (!this.collection.SupportsParentChildRelationships || !handleChildren || !validParent)
        {
            Infragistics.Win.UltraWinTree.UltraTreeNode node = new Infragistics.Win.UltraWinTree.UltraTreeNode(record.RecordId.ToString(), recordText);
            node.Expanded = true;
            node.Tag = record.RecordId;

            try
            {
                if (parent != null)
                {
                    parent.Nodes.Add(node);
                }
                else
                {
                    this.uiTree.Nodes.Add(node);
                }

                if (this.collection.SupportsParentChildRelationships)
                {
                    System.Collections.ArrayList children = this.collection.GetChildrenInCollection(record);
                    if (children != null)
                    {
                        foreach (DataRecord3 childRecord in children)
                        {
                            this.AddRecordNode(node, childRecord, false);
                        }
                    }
                }
            }
            catch (Exception) { }
        }
    }

    //--Event handler for when a key is pressed in the uiTree
    private void OnTreeKeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
    {
        if (this.updating || this.callback) { return; }

        //Store current callback flag, and ensure that we don't handle any events while we're making changes
        bool previousCallback = this.callback;
        this.callback = true;

        try
        {
            //Handle the enter key to confirm the selection, and close the parent if needed
            if (e.KeyCode == System.Windows.Forms.Keys.Enter)
            {
                // Setting Handled keeps Enter from reaching the form, where it could trigger the
                // default button.
                e.Handled = true;//prevent parent control from eating enter key

                //Confirm the selection
                if (this.uiTree.ActiveNode != null)
                {
                    object id = this.uiTree.ActiveNode.Tag;

                    //Update parent with new selection
                    if (this.treeButton != null)
                    {
                        this.treeButton.Text = this.uiTree.ActiveNode.Text;
                    }
                    // The button text is set before the host is notified, so the host sees the new
                    // text when it reacts.
                    this.container.SetSelectedMasterId(new MasterSelection(this.recordType, id));
                    this.container.RestoreClientFocus();
                }
            }

            //Escape key closes the dropdown if it's open
            else if (e.KeyCode == System.Windows.Forms.Keys.Escape)
            {
                //If the parent control is the tree button, close the dropdown
                if (this.treeButton is WinMisc.UltraDropDownButton)
                {
                    ((WinMisc.UltraDropDownButton)this.treeButton).CloseUp();
                }
                this.container.RestoreClientFocus();
            }

        }
        finally { this.callback = previousCallback; }
    }

    private void OnTreeAfterActivate(object sender, WinTree.NodeEventArgs e)
    {
        if (this.updating || this.callback) { return; }

        //Store current callback flag, and ensure that we don't handle any events while we're making changes
        bool previousCallback = this.callback;
        this.callback = true;
        // The flag is put back at once, so this handler has no effect.
        this.callback = previousCallback;
    }

    //--Event handler for when the mouse is released in the uiTree
    private void OnUITreeMouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
    {
        //Get the most deeply nested element under the location of the mouse
        Infragistics.Win.UIElement aheObject = this.uiTree.UIElement.ElementFromPoint(new System.Drawing.Point(e.X, e.Y), true);

        //If a list element was clicked on handle the selection change
        if (aheObject is WinTree.NodeClientAreaUIElement ||
            aheObject is WinTree.NodeConnectorUIElement ||
            aheObject is WinTree.PreNodeAreaUIElement ||
            aheObject is WinTree.NodeSelectableAreaUIElement ||
            aheObject is WinTree.NodeCheckBoxUIElement ||
            aheObject is WinTree.NodeOptionButtonUIElement ||
            aheObject is WinTree.NodeTextUIElement ||
            aheObject is WinTree.TreeNodeUIElement)
        {
            //Confirm the selection, and raise event
            if (this.uiTree.ActiveNode != null)
            {
                if (this.treeButton != null)
                {
                    this.treeButton.Text = this.uiTree.ActiveNode.Text;
                }

                object id = this.uiTree.ActiveNode.Tag;
                this.container.SetSelectedMasterId(new MasterSelection(this.recordType, id));
                this.container.RestoreClientFocus();
            }
        }
    }

    //--Event handler for when the combo box selection changes
    private void OnComboBoxSelectionChanged(object sender, System.EventArgs e)
    {
        // Without the updating guard, filling the combo in Rebuild would report each intermediate
        // selection to the host.
        if (this.updating || this.callback) { return; }

        //Store current callback flag, and ensure that we don't handle any events while we're making changes
        bool previousCallback = this.callback;
        this.callback = true;

        try
        {
            if (this.treeButton != null && this.comboBox.SelectedItem != null)
            {
                this.treeButton.Text = this.comboBox.SelectedItem.DisplayText;
            }

            object newItem = this.comboBox.SelectedDataValue;
            // Clearing the combo selection is never passed on to the host.
            if (newItem != null)
            {
                this.container.SetSelectedMasterId(new MasterSelection(this.recordType, newItem));
            }
        }
        finally { this.callback = previousCallback; }
    }

    //--Event handler for when the master information collection changes
    private void OnCollectionListChanged(object sender, System.ComponentModel.ListChangedEventArgs e)
    {
        switch (e.ListChangedType)
        {
            case System.ComponentModel.ListChangedType.Reset:
            case System.ComponentModel.ListChangedType.ItemDeleted:
                if (!this.HasUpdateLock)
                {
                    // A reset or deletion may have removed the selected record, so a full Refresh
                    // runs and the host is given the selection again.
                    this.Refresh();
                }
                else { this.pendingUpdate = true; }
                break;

            case System.ComponentModel.ListChangedType.ItemAdded:
            case System.ComponentModel.ListChangedType.ItemMoved:
            case System.ComponentModel.ListChangedType.ItemChanged:
                if (!this.HasUpdateLock)
                {
                    // An addition, move or edit leaves the selection in place, so the rebuild
                    // skips Reapply and the host is not notified.
                    this.Rebuild(false);
                }
                else { this.pendingUpdate = true; }
                break;
        }
    }

    //--Event handler for when the tree button is about to be dropped down
    private void OnTreeButtonDroppingDown(object sender, System.ComponentModel.CancelEventArgs e)
    {
        // Subscribers run only if the button has not already cancelled, and a subscriber can
        // cancel the drop-down itself.
        if (!e.Cancel) { this.OnDroppingDown(e); }

        //Automatically attempt to select the correct item if we're dropping down and have a selection
        if (!e.Cancel && this.uiTree != null)
        {
            if (this.selectedId != null)
            {
                if (this.uiTree.ActiveNode != null) { this.uiTree.ActiveNode.Selected = true; }
                if (!this.uiTree.ContainsFocus) { this.uiTree.Focus(); }
            }
        }
    }

    //--Event handler for when a key is released in the tree button
    private void OnTreeButtonKeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
    {
        //Give focus to the tree if the down key is fired
        if (e.KeyCode == System.Windows.Forms.Keys.Down)
        {
            WinMisc.UltraDropDownButton button = sender as WinMisc.UltraDropDownButton;
            if (button != null && button.IsDroppedDown)
            {
                // The tree is used without a null check, so a drop-down button paired with no tree
                // throws NullReferenceException when Down is pressed while it is open.
                if (!this.uiTree.ContainsFocus)
                {
                    this.uiTree.Focus();
                }
            }
        }
    }

    //--Defines how the lookup filters out undesirable entries
    public delegate bool RecordPredicate(DataRecord3 record);
}
