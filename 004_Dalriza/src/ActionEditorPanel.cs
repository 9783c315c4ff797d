/*
 * Provides an editor page for an ActionElement. The page has a source combo listing the names of
 * the header's lifelined elements, a destination combo listing the action names of the classifier
 * found for the chosen source, a documentation box and two check boxes. ShowElement copies an
 * element into the controls. The base class's edit and create paths then call
 * StoreModelInformation to copy the controls back, ValidateElement to reject a source that did not
 * resolve, and CompleteElementEdit or CompleteElementCreate to record the action name on the
 * source's classifier and commit. The destination list is rebuilt whenever the source value
 * changes or an edit or create finishes.
 */
using System;
using System.Windows.Forms;


public partial class ActionEditorPanel : ElementEditorBase
{
    private System.ComponentModel.Container components;
    private Label sourceLabel;
    private Label actionLabel;
    private CheckBox alignCheckBox;
    private TextBox triggerComments;
    private Label documentationLabel;
    private CheckBox secondaryOptionCheckBox;

    #region Overrides

    /// <summary>
    /// The offset is read from the source label's actual x position rather than a fixed value.
    /// </summary>
    public override int GetFirstLabelOffset()
    {
        return sourceLabel.Location.X;
    }

    public override int GetFirstEditOffset()
    {
        return sourceEdit.Location.X;
    }

    /// <summary>
    /// The secondary option check box closes the page's tab order, so its tab index is the one
    /// reported.
    /// </summary>
    public override int GetLastTabIndex()
    {
        return secondaryOptionCheckBox.TabIndex;
    }

    /// <summary>
    /// descenderDelta is ignored; the required height is whatever client height the page currently
    /// has.
    /// </summary>
    public override int GetRequiredHeight(int descenderDelta)
    {
        return this.ClientSize.Height;
    }

    /// <summary>
    /// Clears the source, destination and documentation, but leaves both check boxes as they were.
    /// </summary>
    public override void ResetPage()
    {
        sourceEdit.ResetText();
        destinationEdit.ResetText();
        this.triggerComments.Clear();
    }

    #endregion

    /// <summary>
    /// Refills the source combo by clearing it and then adding each lifelined element name from the
    /// header UI. Null or empty names are skipped and indices count only the names added, so names
    /// A, empty, B get indices 0 and 1. With no diagram or header UI nothing is cleared, and the
    /// old list stays.
    /// </summary>
    public new void GetFirstTabStop()
    {
        if (diagramUI != null && diagramUI.HeaderUI != null)
        {
            sourceEdit.Items.Clear();
            sourceEdit.ResetSelection();

            ElementUIList headerUIs = diagramUI.HeaderUI.GetAllLifelinedElements();
            int index = 0;

            ElementUIList.ElementUIListEnumerator enumerator = headerUIs.GetElementUIEnumerator();

            try
            {
                while (enumerator.MoveNext())
                {
                    string headerName = enumerator.CurrentElementUI.GetElementName();

                    if (headerName != null && headerName != string.Empty)
                    {
                        sourceEdit.Items.Add(index, headerName);
                        index++;
                    }
                }
            }
            finally
            {
                // The enumerator is disposed in finally, when it implements IDisposable, so an
                // exception while reading names still releases it, as foreach would.
                IDisposable disposable = enumerator as IDisposable;

                if (disposable != null)
                    disposable.Dispose();
            }
        }
    }

    /// <summary>
    /// Rebuilds the destination combo from the action names of the classifier the diagram finds for
    /// the current source text. The list is cleared even when there is no diagram. If nothing was
    /// added (no diagram, no classifier or no names), one decoded entry is put at index 0, so after
    /// this call the combo always holds at least one item.
    /// </summary>
    public new void GetLastTabStop()
    {
        destinationEdit.Items.Clear();
        destinationEdit.ResetSelection();

        if (diagramUI != null)
        {
            IClassifier classifier = diagramUI.FindClassifier(sourceEdit.Text);

            if (classifier != null)
            {
                string[] actionNames = classifier.GetActionNames();
                int index = 0;

                foreach (string actionName in actionNames)
                {
                    destinationEdit.Items.Add(index++, actionName);
                }
            }
        }

        if (destinationEdit.Items.Count == 0)
        {
            destinationEdit.Items.Add(0, StringDecoder.DecodeString(""));
        }
    }

    /// <summary>
    /// A null element is ignored and the controls keep their values. A null Source shows as an
    /// empty source text. The destination list is rebuilt after the source text is set, so it lists
    /// the actions of this element's source.
    /// </summary>
    public void ShowElement(ActionElement element)
    {
        if (element != null)
        {
            destinationEdit.Text = element.Name;
            alignCheckBox.Checked = element.AlignWithGuideline;
            triggerComments.Text = element.Documentation;
            sourceEdit.Text = element.Source != null ? element.Source.GetElementName() : string.Empty;
            secondaryOptionCheckBox.Checked = element.SecondaryOption;

            GetLastTabStop();

            // Focus moves to the source only when AncestorContainsFocus is set; the source text is
            // selected either way.
            if (AncestorContainsFocus)
                sourceEdit.Focus();

            sourceEdit.SelectAll();
        }
    }

    #region FreeSelection

    /// <summary>
    /// Only MessageElementUI views count, and itemType is ignored. The base class's type-change
    /// test and its edit test therefore both accept any message view.
    /// </summary>
    protected override bool IsCompatibleElementType(DiagramElementUI test, long itemType)
    {
        return (test is MessageElementUI);
    }

    /// <summary>
    /// The destination text becomes the element's Name. The source is looked up by its text only
    /// when the context has a header; otherwise Source is set to null, which ValidateElement then
    /// rejects.
    /// </summary>
    protected override void StoreModelInformation(Element2 toStore, EditContext model)
    {
        ActionElement hRouteUI = (ActionElement) toStore;

        hRouteUI.Name               = this.destinationEdit.Text;
        hRouteUI.Documentation      = this.triggerComments.Text;
        hRouteUI.AlignWithGuideline = this.alignCheckBox.Checked;
        hRouteUI.SecondaryOption    = this.secondaryOptionCheckBox.Checked;

        if (model.Header != null)
        {
            hRouteUI.Source = model.FindElementData(this.sourceEdit.Text);
        }
        else
        {
            hRouteUI.Source = null;
        }
    }

    /// <summary>
    /// Fails when the source text did not resolve to an element. It shows the invalid-header
    /// message and puts the selected source text back in focus. On false the base class restores
    /// the saved contents on edit, or does not insert or replace the element.
    /// </summary>
    protected override bool ValidateElement(Element2 element)
    {
        ActionElement route = (ActionElement) element;

        if (route.Source == null)
        {
            GenerateInvalidHeaderElementError(sourceEdit.Text);
            sourceEdit.Focus();
            sourceEdit.SelectAll();
            return false;
        }

        return true;
    }

    /// <summary>
    /// Runs only after ValidateElement passed, so Source is set here. A non-empty name is added to
    /// the source classifier's action names. The edit is then pushed as an ElementEditCommand
    /// carrying the pre-edit contents, an update event is raised, and the destination list is
    /// rebuilt so the new name can appear in it.
    /// </summary>
    protected override void CompleteElementEdit(Element2 element, Element2 toRestore, EditContext model)
    {
        ActionElement hRouteUI = (ActionElement) element;

        if (hRouteUI.Source.Classifier != null && hRouteUI.Name != null && hRouteUI.Name.Length > 0)
        {
            hRouteUI.Source.Classifier.AddActionName(hRouteUI.Name);
        }

        ElementEditCommand cmd = new ElementEditCommand(
                                        hRouteUI, 
                                        toRestore, 
                                        StringDecoder.DecodeString("\u001B9.354"));

        model.AddCommandAction(cmd, true);
        model.GenerateUpdateEvent();

        GetLastTabStop();
    }

    /// <summary>
    /// Inserts the element at the drop location and registers its name with the source classifier,
    /// as the edit path does. It then clears source, destination and documentation (the check boxes
    /// keep their values) and focuses the source text.
    /// </summary>
    protected override void CompleteElementCreate(Element2 element, DropTarget requestInfo, EditContext model)
    {
        ActionElement hRouteUI = (ActionElement) element;

        model.InsertElement((DiagramElement) element, requestInfo.Location, true);

        if (hRouteUI.Source.Classifier != null && hRouteUI.Name != null && hRouteUI.Name.Length > 0)
        {
            hRouteUI.Source.Classifier.AddActionName(hRouteUI.Name);
        }

        sourceEdit.ResetText();
        destinationEdit.ResetText();
        this.triggerComments.Clear();

        if(!sourceEdit.ContainsFocus)
            sourceEdit.Focus();

        model.GenerateUpdateEvent();

        GetLastTabStop();
    }

    /// <summary>
    /// Only item type 6, the value MessageElementUI.ItemType reports, yields a new ActionElement;
    /// any other type returns null, and the base class then resets the page.
    /// </summary>
    protected override Element2 CreateElementFromItemType(long itemType)
    {
        if(itemType == 6)
        {
            return new ActionElement();
        }

        return null;
    }

    #endregion


    #region Reused Methods

    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
            components.Dispose();

        base.Dispose(disposing);
    }
    #endregion

    /// <summary>
    /// Unlike ShowElement, this selects the text only when it also takes focus.
    /// </summary>
    protected override void SetSourceEditor(string headerName)
    {
        sourceEdit.Text = headerName;

        if (AncestorContainsFocus)
        {
            sourceEdit.Focus();
            sourceEdit.SelectAll();
        }
    }

    /// <summary>
    /// Reporting true means ElementDocumentation reads and writes the documentation box below.
    /// </summary>
    public override bool HasElementDocumentation
    {
        get
        {
            return true;
        }
    }

    public override string ElementDocumentation
    {
        get
        {
            return triggerComments.Text;
        }

        set
        {
            triggerComments.Text = value;
        }
    }

    /// <summary>
    /// Keeps the destination list in step with the source by rebuilding it on every source value
    /// change.
    /// </summary>
    private void SourceEdit_ValueChanged(object sender, EventArgs e)
    {
        GetLastTabStop();
    }
}
