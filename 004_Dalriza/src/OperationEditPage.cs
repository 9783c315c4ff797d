/*
 * Edits a BlockStart element. The page lists the header's lifelined elements as sources, lists the
 * block texts known to the chosen source's classifier, and maps the element's text, documentation,
 * three flags, optional state, length and offset onto its controls. ShowElement loads a BlockStart
 * into the controls; StoreModelInformation writes them back and resolves the source name to a
 * header element, which ValidateElement requires to be non-null. Committing an edit or a creation
 * records the block text with the source's classifier and then rebuilds the block-text list
 * through GetLastTabStop, so newly used texts become choices. OnSourceChanged rebuilds that list
 * as well.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win.UltraWinEditors;

public partial class OperationEditPage : ElementEditorBase
{
    private Label blockTextLabel;
    /// <summary>
    /// The left and right radio buttons together show TertiaryFlag: left checked means true.
    /// </summary>
    private RadioButton leftRadioButton;
    private RadioButton rightRadioButton;
    /// <summary>
    /// primaryCheckBox, secondaryCheckBox and optionalCheckBox mirror PrimaryFlag, SecondaryFlag
    /// and IsOptional.
    /// </summary>
    private CheckBox primaryCheckBox;
    private Label lengthLabel;
    private Label offsetLabel;
    private CheckBox secondaryCheckBox;
    private Label documentationLabel;
    private Label sourceLabel;
    /// <summary>
    /// Length and offset are typed as text, and an empty field stands for the default value.
    /// </summary>
    private UltraTextEditor lengthEditor;
    private UltraTextEditor offsetEditor;
    private UltraTextEditor documentationEditor;
    private CheckBox optionalCheckBox;
    private System.ComponentModel.Container components;
    /// <summary>
    /// RecalcLayout returns at once while this is false.
    /// </summary>
    private bool layoutReady;
    private int sourceSpacing;
    private int labelSpacing;
    private int rightMargin;

    public override int GetFirstLabelOffset()
    {
        return sourceLabel.Location.X;
    }

    public override int GetFirstEditOffset()
    {
        return sourceEditorBox.Location.X;
    }

    public override int GetLastTabIndex()
    {
        return documentationEditor.TabIndex;
    }

    /// <summary>
    /// The width offered is ignored; the page always asks for its current client height.
    /// </summary>
    public override int GetRequiredHeight(int width)
    {
        return ClientSize.Height;
    }

    /// <summary>
    /// Clears selections and text fields only; the check boxes and radio buttons keep their state.
    /// </summary>
    public override void ResetPage()
    {
        sourceEditorBox.ClearSelection();
        blockTextEditorBox.ClearSelection();
        documentationEditor.Clear();
        lengthEditor.Clear();
        offsetEditor.Clear();
    }

    public override void LoadElementUI(LayoutElement elementUI, long itemType)
    {
        // The element fills this page through its own LoadInputForm; a null element leaves the
        // page unchanged.
        if (elementUI != null)
        {
            elementUI.LoadInputForm(this, itemType);
        }
    }

    /// <summary>
    /// Rebuilds the source editor's items from the names of the header's lifelined elements. Null
    /// names are skipped, so indices stay consecutive; without a diagram or header, the items stay
    /// as they were.
    /// </summary>
    public void GetFirstTabStop()
    {
        if (diagram != null && diagram.HeaderUI != null)
        {
            sourceEditorBox.Items.Clear();
            sourceEditorBox.ResetItems();
            ElementUIList elementUIs = diagram.HeaderUI.GetAllLifelinedElements();
            int index = 0;
            ElementUIList.ElementUIListEnumerator enumerator = elementUIs.GetElementUIEnumerator();
            try
            {
                while (enumerator.MoveNext())
                {
                    ElementUI elementUI = enumerator.CurrentElementUI;
                    string name = elementUI.GetElementName();
                    if (name != null)
                    {
                        sourceEditorBox.Items.Add(index, name);
                        index++;
                    }
                }
            }
            finally
            {
                IDisposable disposable = enumerator as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
            }
        }
    }

    public void GetLastTabStop()
    {
        // The list is cleared even when there is no diagram. If nothing is added afterwards, one
        // entry goes in at index 0, so the list never ends up empty.
        blockTextEditorBox.Items.Clear();
        blockTextEditorBox.ResetItems();
        if (diagram != null)
        {
            // The classifier is found from the current source text, so this must run again
            // whenever the source changes, as OnSourceChanged and both commit methods do.
            IClassifier classifier = diagram.FindClassifier(sourceEditorBox.Text);
            if (classifier != null)
            {
                string[] blockTexts = classifier.GetBlockTexts();
                int index = 0;
                foreach (string blockText in blockTexts)
                {
                    blockTextEditorBox.Items.Add(index++, blockText);
                }
            }
        }
        if (blockTextEditorBox.Items.Count == 0)
        {
            blockTextEditorBox.Items.Add(0, StringDecoder.DecodeString(""));
        }
    }

    public void ShowElement(BlockStart blockStart)
    {
        // A null block leaves every control unchanged.
        if (blockStart != null)
        {
            blockTextEditorBox.Text = blockStart.Text;
            if (blockStart.Source != null)
            {
                sourceEditorBox.Text = blockStart.Source.GetElementName();
            }
            else
            {
                sourceEditorBox.Text = string.Empty;
            }
            // Exactly one radio button ends up checked: TertiaryFlag true selects left, false
            // selects right. Unchecking one before checking the other sets both states explicitly.
            if (blockStart.TertiaryFlag)
            {
                rightRadioButton.Checked = false;
                leftRadioButton.Checked = true;
            }
            else
            {
                leftRadioButton.Checked = false;
                rightRadioButton.Checked = true;
            }
            primaryCheckBox.Checked = blockStart.PrimaryFlag;
            secondaryCheckBox.Checked = blockStart.SecondaryFlag;
            documentationEditor.Text = blockStart.Documentation;
            optionalCheckBox.Checked = blockStart.IsOptional;
            // A negative length shows as empty, and OperationShape treats a negative length as a
            // request for its default active or passive length. An offset of exactly zero also
            // shows as empty.
            if (blockStart.Length.Value < 0d)
            {
                lengthEditor.Text = string.Empty;
            }
            else
            {
                lengthEditor.Text = blockStart.Length.ToString();
            }
            if (blockStart.Offset.Value == 0d)
            {
                offsetEditor.Text = string.Empty;
            }
            else
            {
                offsetEditor.Text = blockStart.Offset.ToString();
            }
            // Focus moves only when focus is already inside the page's ancestors.
            if (AncestorContainsFocus)
            {
                sourceEditorBox.Focus();
            }
            sourceEditorBox.SelectAll();
        }
    }

    protected override bool IsCompatibleElementType(DiagramElementUI elementUI, long itemType)
    {
        // Both OperationShape and ReservedSegment elements are edited here; itemType is not
        // consulted.
        return elementUI is OperationShape || elementUI is ReservedSegment;
    }

    protected override void StoreModelInformation(Element2 element, EditContext context)
    {
        // The cast assumes a BlockStart; any other element throws InvalidCastException.
        BlockStart blockStart = (BlockStart)element;
        blockStart.Text = blockTextEditorBox.Text;
        blockStart.Documentation = documentationEditor.Text;
        // Left checked stores TertiaryFlag true, matching how ShowElement reads it.
        blockStart.TertiaryFlag = leftRadioButton.Checked;
        blockStart.PrimaryFlag = primaryCheckBox.Checked;
        blockStart.SecondaryFlag = secondaryCheckBox.Checked;
        blockStart.IsOptional = optionalCheckBox.Checked;
        // Non-empty text is parsed, with BlockStart.DefaultLength passed as Parse's second
        // argument. Empty text stores DefaultLength directly. Offset below follows the same
        // pattern with DefaultOffset.
        if (lengthEditor.Text != string.Empty)
        {
            blockStart.Length = Colour.Parse(lengthEditor.Text, BlockStart.DefaultLength);
        }
        else
        {
            blockStart.Length = BlockStart.DefaultLength;
        }
        if (offsetEditor.Text != string.Empty)
        {
            blockStart.Offset = Colour.Parse(offsetEditor.Text, BlockStart.DefaultOffset);
        }
        else
        {
            blockStart.Offset = BlockStart.DefaultOffset;
        }
        // The source is resolved last; without a diagram it is cleared, so validation will fail.
        if (context.Diagram != null)
        {
            blockStart.Source = context.Diagram.FindHeaderElement(sourceEditorBox.Text);
            return;
        }
        blockStart.Source = null;
    }

    protected override bool ValidateElement(Element2 element)
    {
        // An element that is not a BlockStart fails without a message. A block without a Source
        // reports the typed source text and returns the cursor to the source editor.
        BlockStart blockStart = element as BlockStart;
        if (blockStart != null)
        {
            if (blockStart.Source != null)
            {
                return true;
            }
            GenerateInvalidHeaderElementError(sourceEditorBox.Text);
            sourceEditorBox.Focus();
            sourceEditorBox.SelectAll();
        }
        return false;
    }

    protected override void CompleteElementEdit(Element2 element, Element2 originalElement, EditContext context)
    {
        BlockStart blockStart = (BlockStart)element;
        // The text is recorded only when the source has a classifier and the text is non-empty.
        // Blocks that reach here have a non-null Source, because ValidateElement rejects those
        // without one.
        if (blockStart.Source.Classifier != null && blockStart.Text != null && blockStart.Text.Length > 0)
        {
            blockStart.Source.Classifier.AddBlockText(blockStart.Text);
        }
        // The command keeps the edited and original elements, and its description text comes from
        // StringDecoder.
        ElementEditCommand command = new ElementEditCommand(blockStart, originalElement, StringDecoder.DecodeString("\u00186591"));
        context.AddCommandAction(command, true);
        context.GenerateUpdateEvent();
        // Rebuilding after the text is recorded lets the new text appear as a choice.
        GetLastTabStop();
    }

    protected override void CompleteElementCreate(Element2 element, DropTarget dropTarget, EditContext context)
    {
        BlockStart blockStart = (BlockStart)element;
        // The element is inserted before its text is recorded with the classifier.
        context.InsertElement((DiagramElement)element, dropTarget.Location, true);
        if (blockStart.Source.Classifier != null && blockStart.Text != null && blockStart.Text.Length > 0)
        {
            blockStart.Source.Classifier.AddBlockText(blockStart.Text);
        }
        // Text fields are cleared and focus returns to the source editor for the next block; flags
        // and radio buttons keep their values.
        sourceEditorBox.ClearSelection();
        blockTextEditorBox.ClearSelection();
        documentationEditor.Clear();
        lengthEditor.Clear();
        offsetEditor.Clear();
        if (!sourceEditorBox.ContainsFocus)
        {
            sourceEditorBox.Focus();
        }
        context.GenerateUpdateEvent();
        GetLastTabStop();
    }

    protected override Element2 CreateElementFromItemType(long itemType)
    {
        // Item type 7, the same value as OperationShape.ItemType, yields a BlockStart; item type
        // 18 yields a TextCaption; any other type returns null.
        if (itemType == 7L)
        {
            return new BlockStart();
        }
        if (itemType == 18L)
        {
            return new TextCaption();
        }
        return null;
    }

    protected override void SetSourceEditor(string source)
    {
        // The source text is selected only when focus is already within the page's ancestors.
        sourceEditorBox.Text = source;
        if (AncestorContainsFocus)
        {
            sourceEditorBox.Focus();
            sourceEditorBox.SelectAll();
        }
    }

    protected override void RecalcLayout()
    {
        if (!layoutReady)
        {
            return;
        }
        // Uses ClientRectangle.Right. For example, Right 500, source editor left 100 and gaps
        // 6+70+4+12 leave 400-92 = 308, so both editors are 154 wide. The block-text editor takes
        // the label's top, so the label and editor share one row.
        int available = ClientRectangle.Right - sourceEditorBox.Left;
        available -= sourceSpacing + blockTextLabel.Width + labelSpacing + rightMargin;
        int editorWidth = available / 2;
        sourceEditorBox.Width = editorWidth;
        blockTextEditorBox.Width = editorWidth;
        blockTextLabel.Location = new Point(sourceEditorBox.Right + sourceSpacing, blockTextLabel.Top);
        blockTextEditorBox.Location = new Point(blockTextLabel.Right + labelSpacing, blockTextLabel.Top);
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
        {
            components.Dispose();
        }
        base.Dispose(disposing);
    }

    /// <summary>
    /// This page always offers documentation, and the property reads and writes the documentation
    /// editor directly.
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
            return documentationEditor.Text;
        }
        set
        {
            documentationEditor.Text = value;
        }
    }

    /// <summary>
    /// A new source means a new classifier, so the block-text choices are rebuilt.
    /// </summary>
    private void OnSourceChanged(object sender, EventArgs e)
    {
        GetLastTabStop();
    }
}
