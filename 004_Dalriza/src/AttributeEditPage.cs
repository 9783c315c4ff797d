/*
 * Edits an attribute element: the page fills its source list from the names of the diagram
 * header's lifelined elements and shows an Attribute2's source, name and text in three editors. On
 * commit it writes them back, turning the typed source name into a header element. ValidateElement
 * checks only the Source that StoreModelInformation resolved, so its answer means something only
 * after that call. CompleteElementEdit records an ElementEditCommand holding the edited and
 * original elements. CompleteElementCreate inserts the new element at the drop location and clears
 * the editors for the next entry.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win.UltraWinEditors;

public partial class AttributeEditPage : ElementEditorBase
{
    private Label sourceLabel;
    private UltraTextEditor nameEditor;
    private Label nameLabel;
    private Label textLabel;
    private TextBox textBox;
    private System.ComponentModel.Container components;
    /// <summary>
    /// RecalcLayout returns at once while this is false.
    /// </summary>
    private bool layoutReady;
    /// <summary>
    /// Gaps used by RecalcLayout: sourceSpacing before the name label, labelSpacing between the
    /// name label and its editor, and rightMargin after the name editor.
    /// </summary>
    private int sourceSpacing;
    private int labelSpacing;
    private int rightMargin;

    /// <summary>
    /// The source label and source editor head the page, so their X positions are reported as the
    /// first label and first edit offsets.
    /// </summary>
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
        return textBox.TabIndex;
    }

    /// <summary>
    /// The width offered is ignored; the page always asks for its current client height.
    /// </summary>
    public override int GetRequiredHeight(int width)
    {
        return ClientSize.Height;
    }

    public override void ResetPage()
    {
        sourceEditorBox.ClearSelection();
        nameEditor.Clear();
        textBox.Clear();
    }

    /// <summary>
    /// Rebuilds the source editor's items from the names of all lifelined header elements. Null
    /// names are skipped, and index grows only when an item is added, so indices stay consecutive.
    /// With no diagram or header, the existing items are left as they are.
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
                // The enumerator is disposed only if it implements IDisposable, as a foreach loop
                // would do.
                IDisposable disposable = enumerator as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
            }
        }
    }

    public void ShowElement(Attribute2 attribute)
    {
        // A null attribute leaves every editor unchanged, and a null Source shows an empty source
        // field.
        if (attribute != null)
        {
            if (attribute.Source != null)
            {
                sourceEditorBox.Text = attribute.Source.GetElementName();
            }
            else
            {
                sourceEditorBox.Text = string.Empty;
            }
            nameEditor.Text = attribute.Name;
            textBox.Text = attribute.Text;
            // Focus moves only when focus is already inside the page's ancestors. The text box is
            // focused first and the source editor last, so the source editor ends up focused and
            // both contents are selected.
            if (AncestorContainsFocus)
            {
                textBox.Focus();
            }
            textBox.SelectAll();
            if (AncestorContainsFocus)
            {
                sourceEditorBox.Focus();
            }
            sourceEditorBox.SelectAll();
        }
    }

    /// <summary>
    /// Only AttributeShape elements are edited on this page; itemType is not consulted.
    /// </summary>
    protected override bool IsCompatibleElementType(DiagramElementUI elementUI, long itemType)
    {
        return elementUI is AttributeShape;
    }

    protected override void StoreModelInformation(Element2 element, EditContext context)
    {
        // The cast assumes an Attribute2; any other element throws InvalidCastException.
        Attribute2 attribute = (Attribute2)element;
        if (context.Diagram != null)
        {
            // The typed name is looked up among the header elements. If no match is found and null
            // comes back, ValidateElement rejects the attribute.
            attribute.Source = context.Diagram.FindHeaderElement(sourceEditorBox.Text);
        }
        else
        {
            // Without a diagram nothing can be resolved, so the source is cleared and validation
            // will fail.
            attribute.Source = null;
        }
        attribute.Name = nameEditor.Text;
        attribute.Text = textBox.Text;
    }

    protected override bool ValidateElement(Element2 element)
    {
        // An element that is not an Attribute2 fails without a message. An attribute without a
        // Source reports the typed text as an invalid header element and puts the cursor back in
        // the source editor.
        Attribute2 attribute = element as Attribute2;
        if (attribute != null)
        {
            if (attribute.Source != null)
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
        Attribute2 attribute = (Attribute2)element;
        // The command's description text comes from StringDecoder.
        ElementEditCommand command = new ElementEditCommand(attribute, originalElement, StringDecoder.DecodeString("\u00186591z\u001F4>"));
        context.AddCommandAction(command, true);
        context.GenerateUpdateEvent();
    }

    protected override void CompleteElementCreate(Element2 element, DropTarget dropTarget, EditContext context)
    {
        // After the insert, the editors are cleared and focus goes to the source editor, ready for
        // another attribute.
        context.InsertElement((DiagramElement)element, dropTarget.Location, true);
        sourceEditorBox.ClearSelection();
        nameEditor.Clear();
        textBox.Clear();
        if (!sourceEditorBox.ContainsFocus)
        {
            sourceEditorBox.Focus();
        }
        context.GenerateUpdateEvent();
    }

    /// <summary>
    /// Only item type 8, the same value as AttributeShape.ItemType, yields an element; any other
    /// type returns null.
    /// </summary>
    protected override Element2 CreateElementFromItemType(long itemType)
    {
        if (itemType == 8L)
        {
            return new Attribute2();
        }
        return null;
    }

    protected override void RecalcLayout()
    {
        if (!layoutReady)
        {
            return;
        }
        // The two editors share what is left after the fixed gaps. For example, width 400, source
        // editor at 80 and gaps 8+60+4+10 leave 400-80-82 = 238, so each editor is 119 wide.
        // Integer division drops an odd pixel. The name label then goes 8 past the source editor's
        // right edge and the name editor 4 past the label.
        int available = ClientSize.Width - sourceEditorBox.Left;
        available -= sourceSpacing + nameLabel.Width + labelSpacing + rightMargin;
        int editorWidth = available / 2;
        sourceEditorBox.Width = editorWidth;
        nameEditor.Width = editorWidth;
        nameLabel.Location = new Point(sourceEditorBox.Right + sourceSpacing, nameLabel.Top);
        nameEditor.Location = new Point(nameLabel.Right + labelSpacing, nameEditor.Top);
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
    /// Unlike ShowElement, this selects the source text only when focus is already within the
    /// page's ancestors.
    /// </summary>
    protected override void SetSourceEditor(string source)
    {
        sourceEditorBox.Text = source;
        if (AncestorContainsFocus)
        {
            sourceEditorBox.Focus();
            sourceEditorBox.SelectAll();
        }
    }
}
