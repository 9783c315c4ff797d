using System.Windows.Forms;


public class ElementEditorBase : ControlPage
{
    private System.ComponentModel.Container components = null;
    protected bool diagramIsModified = true;

    public ElementEditorBase()
    {
    }

    public ElementEditorBase(string name, long itemType) : base(name, itemType)
    {
        InitializeComponent();
    }

    #region Overrides

    public override int GetFirstLabelOffset()
    {
        return 0;
    }

    public override int GetFirstEditOffset()
    {
        return 0;
    }

    public override int GetLastTabIndex()
    {
        return 0;
    }

    public override int GetRequiredHeight(int descenderDelta)
    {
        return 0;
    }

    public override void LoadElementUI(LayoutElement elementUI, long itemType)
    {
        if (elementUI != null)
        {
            elementUI.LoadInputForm(this, itemType);
        }
    }

    #endregion

    public virtual bool HandleEnterRequest(EditContext sd, DiagramElementUI hit, 
        DropTarget requestInfo, long itemType, out bool created)
    {
        created = false;

        if (hit != null)
        {
            if (itemType != hit.ItemType && IsCompatibleElementType(hit, hit.ItemType))
            {
                // another kind asked of an element the page edits (Change Element Type): a new one takes its place
                ReplaceEditElement(sd, hit, itemType);
            }
            else if (IsCompatibleElementType(hit, itemType))
            {
                return EditElement(sd, hit, itemType);
            }
        }
        else
        {
            return CreateNewElement(sd, requestInfo, itemType, ref created);
        }

        return true;
    }

    /// <summary>
    /// True when the page edits the element view's kind of element.
    /// </summary>
    public bool CanEdit(DiagramElementUI element, long itemType)
    {
        return element != null && IsCompatibleElementType(element, itemType);
    }

    public virtual void PreparePageFromPreviousElement(DiagramElementUI activeElement)
    {
        ResetPage();

        if(activeElement != null && (activeElement.ElementModel is EndpointElement2))
        {
            EndpointElement2 uiTrigger = (EndpointElement2) activeElement.ElementModel;

            string headerName = string.Empty;

            LinkElement recvHeader = uiTrigger as LinkElement;

            if(recvHeader != null && recvHeader.Destination != null
                && !recvHeader.UseSourceAsNewElementSource)
            {
                headerName = recvHeader.Destination.GetElementName();
            }
            else if(uiTrigger.Source != null)
            {
                headerName = uiTrigger.Source.GetElementName();
            }

            SetSourceEditor(headerName);
        }
        else
        {
            SetSourceEditor(string.Empty);
        }
    }

    /// <summary>
    /// A new element of the kind the item type names, when the page makes that kind; else null.
    /// </summary>
    public Element2 CreateElement(long itemType)
    {
        return CreateElementFromItemType(itemType);
    }

    protected virtual bool IsCompatibleElementType(DiagramElementUI test, long itemType)
    {
        return false;
    }

    protected virtual bool EditElement(EditContext sd, DiagramElementUI hit, long itemType)
    {
        if (hit != null && sd != null)
        {
            diagramIsModified = sd.IsModified;

            Element2 element = hit.Element;
            Element2 toRestore = element.SaveContents();

            StoreModelInformation(element, sd);

            if (!ValidateElement(element))
            {
                element.Restore(toRestore);

                if (!diagramIsModified)
                    ((DocumentInfoBase) sd).IsModified = false;

                return false;
            }

            CompleteElementEdit(element, toRestore, sd);
            diagramIsModified = true;
        }

        return true;
    }

    protected virtual void ReplaceEditElement(EditContext sd, DiagramElementUI hit, long itemType)
    {
        Element2 element = CreateElementFromItemType(itemType);

        if (element == null)
        {
            ResetPage();
            return;
        }

        ((DiagramElement) element).InitializeFromCompatibleElement((DiagramElement) hit.Element);
        StoreModelInformation(element, sd);

        if (ValidateElementReplace(element, hit.Element))
        {
            CompleteElementReplace(hit.Element, element, sd);
        }
    }

    protected virtual bool CreateNewElement(EditContext sd, DropTarget requestInfo, long itemType, ref bool created)
    {
        created = false;

        Element2 element = CreateElementFromItemType(itemType);

        if (element == null)
        {
            ResetPage();
            return false;
        }

        StoreModelInformation(element, sd);

        if (ValidateElement(element))
        {
            CompleteElementCreate(element, requestInfo, sd);
            created = true;
            return true;
        }

        return false;
    }

    protected virtual void StoreModelInformation(Element2 toStore, EditContext model)
    {
    }

    protected virtual bool ValidateElement(Element2 element)
    {
        return true;
    }

    protected virtual bool ValidateElementReplace(Element2 element, Element2 toReplace)
    {
        return ValidateElement(element);
    }

    protected virtual void CompleteElementEdit(Element2 element, Element2 toRestore, EditContext model)
    {
    }

    protected virtual void CompleteElementReplace(Element2 toReplace, Element2 element, EditContext model)
    {
        model.ReplaceElement((DiagramElement) toReplace, (DiagramElement) element, true);
        model.GenerateUpdateEvent();
    }

    protected virtual void CompleteElementCreate(Element2 element, DropTarget requestInfo, EditContext model)
    {
    }

    protected virtual Element2 CreateElementFromItemType(long itemType)
    {
        return null;
    }

    protected virtual void GenerateInvalidHeaderElementError(string headerName)
    {
        DrawingHelpers.ShowMessage(headerName + StringDecoder.DecodeString(""), StringDecoder.DecodeString(""),
            MessageBoxButtons.OK, MessageBoxIcon.Error);
    }

    protected virtual void SetSourceEditor(string headerName)
    {
    }

    #region Dispose

    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
            components.Dispose();

        base.Dispose(disposing);
    }

    #endregion

    #region Designer Code

    private void InitializeComponent()
    {
        components = new System.ComponentModel.Container();
    }

    #endregion

    public virtual bool HasElementDocumentation
    {
        get
        {
            return false;
        }
    }

    public virtual string ElementDocumentation
    {
        get
        {
            return null;
        }

        set
        {
        }
    }

    protected virtual bool DiagramIsModifiedBeforeEdit
    {
        get
        {
            return diagramIsModified;
        }

        set
        {
            diagramIsModified = value;
        }
    }
}
