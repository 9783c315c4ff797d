/*
 * Edit page for a DocumentedElement, with a title box, a documentation box, a radio pair setting
 * ToProceed and a check box for ToCreate. LoadElement copies a model into the controls, and
 * BraceElementView.LoadInputForm calls it. StoreModelInformation copies the controls back into the
 * model. The Complete methods record an edit or insert a new element, then raise an update event.
 * The page accepts only BraceElementView targets and creates elements only for item type 10.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

using Dalriza.SDB;

using Dalriza.SDB.Sequence;


public class DocumentedElementEditor : ElementEditorBase
{
    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.Container components = null;
    private Label TitleLabel;
    private UltraTextEditor TitleEdit;
    private RadioButton AlternateButton;
    private RadioButton ProceedButton;
    private UltraTextEditor DocumentationEdit;
    private Label DocumentationLabel;
    private CheckBox ToCreateCheckBox;

    public DocumentedElementEditor()
	{
		// This call is required by the Windows.Forms Designer.
		InitializeComponent();

	}

	public override int GetFirstLabelOffset()
	{
		return this.TitleLabel.Left;
	}

	public override int GetFirstEditOffset()
	{
		return this.TitleEdit.Left;
	}

	public override int GetLastTabIndex()
	{
		// The check box has tab index 6, the highest on the page.
		return ToCreateCheckBox.TabIndex;
	}

	public override int GetRequiredHeight(int width)
	{
		// The height doesn't depend on width; it is always the page's client height.
		return ClientSize.Height;
	}

    /// <summary>
    /// Resets the radio pair to Proceed; the ToCreate check box keeps its state.
    /// </summary>
    public override void ResetPage()
    {
        TitleEdit.Clear();
        DocumentationEdit.Clear();
        ProceedButton.Checked = true;
        AlternateButton.Checked = false;
    }

    public void LoadElement(DocumentedElement element)
    {
        // A null element leaves the controls as they are.
        if (element != null)
        {
            TitleEdit.Text = element.Text;
            DocumentationEdit.Text = element.Documentation;
            ProceedButton.Checked = element.ToProceed;
            AlternateButton.Checked = !element.ToProceed;
            ToCreateCheckBox.Checked = element.ToCreate;
            // Focus moves only when an ancestor already holds it, so loading doesn't pull focus
            // from elsewhere; the title is selected either way so typing replaces it.
            if (AncestorContainsFocus)
                TitleEdit.Focus();
            TitleEdit.SelectAll();
        }
    }		

    #region Inplementation for SequenceFormUI

    protected override bool IsCompatibleElementType(DiagramElementUI diagramElement, long typeOfChild)
    {
        return diagramElement is BraceElementView;
    }

    protected override void StoreModelInformation(Element2 modelElem, EditContext actions)
    {
        if(modelElem != null)
        {
            // The cast throws if modelElem is not a DocumentedElement; only ProceedButton is read
            // because the radio pair is exclusive.
            DocumentedElement elem = (DocumentedElement) modelElem;

            elem.Text = TitleEdit.Text;
            elem.Documentation = DocumentationEdit.Text;
            elem.ToProceed = ProceedButton.Checked;
            elem.ToCreate = ToCreateCheckBox.Checked;
        }
    }

    protected override void CompleteElementEdit(Element2 prevModel, Element2 elem, EditContext actions)
    {

        // The command holds both the prior and the edited element before it is added to the edit
        // context.
        ElementEditCommand anAction = new ElementEditCommand(prevModel, elem,
                                                             StringDecoder.DecodeString(""));
        actions.AddCommandAction(anAction, true);

        actions.GenerateUpdateEvent();
    }

    protected override void CompleteElementCreate(Element2 anElement, DropTarget aDiagramElement,
                                            EditContext actions)
    {
        actions.InsertElement((DiagramElement)anElement, aDiagramElement.Location, true);

        // After the insert, the text boxes clear and the title takes focus, ready for another
        // element; the radio and check box settings carry over.
        TitleEdit.Clear();
        DocumentationEdit.Clear();

        if (!TitleEdit.ContainsFocus) 
            TitleEdit.Focus();
        

        actions.GenerateUpdateEvent();
    }

    protected override Element2 CreateElementFromItemType(long itemType)
    {
        // 10 is the value BraceElementView.ItemType returns; any other type yields null.
        if(itemType == 10L)
        {
            return new DocumentedElement();
        }
        else
        {
            return null;
        }
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
        {
            components.Dispose();
        }
        base.Dispose(disposing);
    }

    public override bool HasElementDocumentation
    {
        get { return true; }
    }

    public override String ElementDocumentation
    {
        get
        {
            return this.DocumentationEdit.Text;
        }

        set
        {
            this.DocumentationEdit.Text = value;
        }
    }
    #endregion

    #region Custom Shared Methods
    /// <summary>
    /// Designer layout in two rows: title and radio pair at y 4, documentation and check box at y
    /// 32. The text editors stretch with the page width, while the right-anchored buttons stay
    /// against the right edge.
    /// </summary>
    private void InitializeComponent()
    {
        this.TitleLabel = new System.Windows.Forms.Label();
        this.TitleEdit = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
        this.ProceedButton = new System.Windows.Forms.RadioButton();
        this.AlternateButton = new System.Windows.Forms.RadioButton();
        this.DocumentationLabel = new System.Windows.Forms.Label();
        this.DocumentationEdit = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
        this.ToCreateCheckBox = new System.Windows.Forms.CheckBox();
        ((System.ComponentModel.ISupportInitialize)(this.TitleEdit)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.DocumentationEdit)).BeginInit();
        this.SuspendLayout();
        // 
        // TitleLabel
        // 
        this.TitleLabel.Location = new System.Drawing.Point(4, 4);
        this.TitleLabel.Name = StringDecoder.DecodeString("7\u000E?\".\u0016;8?6");
        this.TitleLabel.Size = new System.Drawing.Size(36, 20);
        this.TitleLabel.TabIndex = 0;
        this.TitleLabel.Text = StringDecoder.DecodeString("\u000E?|\".`");
        this.TitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
        // 
        // TitleEdit
        // 
        this.TitleEdit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
        this.TitleEdit.Location = new System.Drawing.Point(44, 4);
        this.TitleEdit.Name = StringDecoder.DecodeString("7\u000E?\".\u001F>3.5(");
        this.TitleEdit.Size = new System.Drawing.Size(284, 24);
        this.TitleEdit.TabIndex = 1;
        // 
        // ProceedButton
        // 
        this.ProceedButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
        this.ProceedButton.Checked = true;
        this.ProceedButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
        this.ProceedButton.Location = new System.Drawing.Point(336, 4);
        this.ProceedButton.Name = StringDecoder.DecodeString("7\u0016?<.\u00185\"");
        this.ProceedButton.Size = new System.Drawing.Size(44, 24);
        this.ProceedButton.TabIndex = 2;
        this.ProceedButton.TabStop = true;
        this.ProceedButton.Text = StringDecoder.DecodeString("|\u0016?<.");
        // 
        // AlternateButton
        // 
        this.AlternateButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
        this.AlternateButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
        this.AlternateButton.Location = new System.Drawing.Point(384, 4);
        this.AlternateButton.Name = StringDecoder.DecodeString("7\u00083=2.\u00185\"");
        this.AlternateButton.Size = new System.Drawing.Size(56, 24);
        this.AlternateButton.TabIndex = 3;
        this.AlternateButton.Text = StringDecoder.DecodeString("|\u00083=2.");
        // 
        // DocumentationLabel
        // 
        this.DocumentationLabel.Location = new System.Drawing.Point(4, 32);
        this.DocumentationLabel.Name = StringDecoder.DecodeString("7\u001E59/7?4.;.354\u0016;8?6");
        this.DocumentationLabel.Size = new System.Drawing.Size(40, 21);
        this.DocumentationLabel.TabIndex = 4;
        this.DocumentationLabel.Text = StringDecoder.DecodeString("|\u001E59`");
        this.DocumentationLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
        // 
        // DocumentationEdit
        // 
        this.DocumentationEdit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
        this.DocumentationEdit.Location = new System.Drawing.Point(44, 32);
        this.DocumentationEdit.Name = StringDecoder.DecodeString("7\u001E59/7?4.;.354\u001F>3.5(");
        this.DocumentationEdit.Size = new System.Drawing.Size(284, 24);
        this.DocumentationEdit.TabIndex = 5;
        // 
        // ToCreateCheckBox
        // 
        this.ToCreateCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
        this.ToCreateCheckBox.FlatStyle = System.Windows.Forms.FlatStyle.System;
        this.ToCreateCheckBox.Location = new System.Drawing.Point(336, 32);
        this.ToCreateCheckBox.Name = StringDecoder.DecodeString("7\t25-\u001E59\u00185\"");
        this.ToCreateCheckBox.Size = new System.Drawing.Size(104, 21);
        this.ToCreateCheckBox.TabIndex = 6;
        this.ToCreateCheckBox.Text = StringDecoder.DecodeString("|\t25-z\u001E59");
        // 
        // DocumentedElementEditor
        // 
        this.Controls.Add(this.ToCreateCheckBox);
        this.Controls.Add(this.DocumentationEdit);
        this.Controls.Add(this.DocumentationLabel);
        this.Controls.Add(this.AlternateButton);
        this.Controls.Add(this.ProceedButton);
        this.Controls.Add(this.TitleEdit);
        this.Controls.Add(this.TitleLabel);
        this.Name = StringDecoder.DecodeString("\t9?4;(35\u0019;)?\u001C5(7\n;=?\u000F\u0013");
        this.Size = new System.Drawing.Size(448, 60);
        ((System.ComponentModel.ISupportInitialize)(this.TitleEdit)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.DocumentationEdit)).EndInit();
        this.ResumeLayout(false);

    }

    #endregion
}
