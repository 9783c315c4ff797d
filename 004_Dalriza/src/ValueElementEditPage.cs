/*
 * Edit page for a value element, with boxes for name, documentation, shrink amount and expand
 * amount. ShowElement loads the element and leaves an amount box blank when its value is negative.
 * StoreModelInformation writes the boxes back, storing ElementData.ElementAppearance.NoId for a
 * blank box and otherwise a Colour built from the text. Edits and creations become commands or
 * insertions on the edit context, followed by an update event. The page pairs with
 * MessageElementUI2 views and item type 28.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;
using Infragistics.Shared;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinTabbedMdi;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinTabControl;
using UltraTree = Infragistics.Win.UltraWinTree.UltraTree;
using UltraTreeNode = Infragistics.Win.UltraWinTree.UltraTreeNode;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

public class ValueElementEditPage : ElementEditorBase
{
	private System.Windows.Forms.Label _populateEditLabel;
	private UltraTextEditor _populateEditLifeLineName; 
	private System.Windows.Forms.Label _descriptionLabel;
	private UltraTextEditor _descriptionEditLifeLine; 
	private System.Windows.Forms.Label _shrinkLabel;
	private System.Windows.Forms.TextBox _populateEditBoxShrink;
	private System.Windows.Forms.Label _expandLabel;

	private System.Windows.Forms.TextBox _populateEditBoxExpand;

	private System.ComponentModel.Container components = null;

	public ValueElementEditPage()
	{
		InitializeComponent();
	}

	public override int GetFirstLabelOffset()
	{
		return _populateEditLabel.Left;
	}

	public override int GetFirstEditOffset()
	{
		return _populateEditLifeLineName.Left;
	}
	
	public override int GetLastTabIndex()
	{
		return _descriptionEditLifeLine.TabIndex;
	}

	public override int GetRequiredHeight(int maxWidth)
	{
		// Fixed height: maxWidth is ignored.
		return ClientSize.Height;
	}

	public override void ResetPage()
	{
		_populateEditLifeLineName.Clear();
		_populateEditBoxShrink.Clear();
		_populateEditBoxExpand.Clear();
		_descriptionEditLifeLine.Clear();
	}

	public void ShowElement(ValueElement lifeLine)
	{

		_populateEditLifeLineName.Text = lifeLine.Text;
		_descriptionEditLifeLine.Text = lifeLine.Documentation;
		// A negative amount is shown as a blank box; any other value is shown through its
		// ToString.
		if (lifeLine.ShrinkAmount.ToDouble() < 0d)
		{
			_populateEditBoxShrink.Clear();
		}
		else
		{
			_populateEditBoxShrink.Text = lifeLine.ShrinkAmount.ToString();
		}
		if (lifeLine.ExpandAmount.ToDouble() < 0d)
		{
			_populateEditBoxExpand.Clear();
		}
		else
		{
			_populateEditBoxExpand.Text = lifeLine.ExpandAmount.ToString();
		}
		if (AncestorContainsFocus)
			_populateEditLifeLineName.Focus();

		_populateEditLifeLineName.SelectAll();
	}

	protected override bool IsCompatibleElementType(DiagramElementUI element, long itemType)
	{
		// Only MessageElementUI2 views are edited here.
		return element is MessageElementUI2;
	}

	protected override void StoreModelInformation(Element2 modelElement, EditContext model)
	{
		ValueElement elem = (ValueElement) modelElement;

		// An empty box stores NoId; any other text goes to Colour.Create with NoId as its second
		// argument.
		Colour shrink = (_populateEditBoxShrink.Text != string.Empty) ? Colour.Create(_populateEditBoxShrink.Text, ElementData.ElementAppearance.NoId) : ElementData.ElementAppearance.NoId;
		Colour expand = (_populateEditBoxExpand.Text != string.Empty) ? Colour.Create(_populateEditBoxExpand.Text, ElementData.ElementAppearance.NoId) : ElementData.ElementAppearance.NoId;

		// Both amounts are built before any field is assigned, so the element stays untouched if
		// building one fails.
		elem.Text = _populateEditLifeLineName.Text;
		elem.Documentation = _descriptionEditLifeLine.Text;
		elem.SetShrinkAmount(shrink);
		elem.SetExpandAmount(expand);
	}

	protected override void CompleteElementEdit(Element2 elem, Element2 oldElem, EditContext model)
	{
		string desc = StringDecoder.DecodeString("\u0012?;>?(z\t?*;(;.5(");
		// Old and new elements go into one command added to the context, and then an update event
		// is raised.
		ElementEditCommand mod = new ElementEditCommand(elem, oldElem, desc);
		model.AddCommandAction(mod, true);
		model.GenerateUpdateEvent();
	}



	protected override void CompleteElementCreate(Element2 modelEle, DropTarget uiEle, EditContext model)
	{
		model.InsertElement((DiagramElement) modelEle, uiEle.Location, true);
		model.GenerateUpdateEvent();

		// After insertion, all four boxes are cleared and the name box is focused.
		ResetPage();
		if (!_populateEditLifeLineName.ContainsFocus)
			_populateEditLifeLineName.Focus();
	}

	protected override Element2 CreateElementFromItemType(long itemType)
	{
		// Any item type other than 28 yields null.
		if (itemType == 28L)
			return new ValueElement();
		else
			return null;
	}

	#region Component Designer generated code
	/// <summary> 
	/// Required method for Designer support - do not modify 
	/// the contents of this method with the code editor.
	/// </summary>
	private void InitializeComponent()
	{
		this._populateEditLabel = new System.Windows.Forms.Label();
		this._populateEditLifeLineName = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
		this._descriptionLabel = new System.Windows.Forms.Label();
		this._descriptionEditLifeLine = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
		this._shrinkLabel = new System.Windows.Forms.Label();
		this._populateEditBoxShrink = new System.Windows.Forms.TextBox();
		this._expandLabel = new System.Windows.Forms.Label();
		this._populateEditBoxExpand = new System.Windows.Forms.TextBox();
		((System.ComponentModel.ISupportInitialize)(this._populateEditLifeLineName)).BeginInit();
		((System.ComponentModel.ISupportInitialize)(this._descriptionEditLifeLine)).BeginInit();
		this.SuspendLayout();
		// 
		// _populateEditLabel
		// 
		this._populateEditLabel.Location = new System.Drawing.Point(4, 4);
		this._populateEditLabel.Name = StringDecoder.DecodeString("7\u000E?\".\u0016;8?6");
		this._populateEditLabel.Size = new System.Drawing.Size(52, 21);
		this._populateEditLabel.TabIndex = 0;
		this._populateEditLabel.Text = StringDecoder.DecodeString("\u000E?|\".`");
		this._populateEditLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		// 
		// _populateEditLifeLineName
		// 
		this._populateEditLifeLineName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
			| System.Windows.Forms.AnchorStyles.Right)));
		this._populateEditLifeLineName.Location = new System.Drawing.Point(64, 4);
		this._populateEditLifeLineName.Name = StringDecoder.DecodeString("7\u000E?\".\u001F>3.5(");
		this._populateEditLifeLineName.Size = new System.Drawing.Size(176, 21);
		this._populateEditLifeLineName.TabIndex = 1;
		// 
		// _descriptionLabel
		// 
		this._descriptionLabel.Location = new System.Drawing.Point(4, 32);
		this._descriptionLabel.Name = StringDecoder.DecodeString("7\u001E59\u0016;8?6");
		this._descriptionLabel.Size = new System.Drawing.Size(60, 21);
		this._descriptionLabel.TabIndex = 6;
		this._descriptionLabel.Text = StringDecoder.DecodeString("|\u001E59`");
		this._descriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		// 
		// _descriptionEditLifeLine
		// 
		this._descriptionEditLifeLine.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
			| System.Windows.Forms.AnchorStyles.Right)));
		this._descriptionEditLifeLine.Location = new System.Drawing.Point(64, 32);
		this._descriptionEditLifeLine.Name = StringDecoder.DecodeString("7\u001E59\u001F>3.5(");
		this._descriptionEditLifeLine.Size = new System.Drawing.Size(428, 21);
		this._descriptionEditLifeLine.TabIndex = 7;
		// 
		// _shrinkLabel
		// 
		this._shrinkLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
		this._shrinkLabel.Location = new System.Drawing.Point(248, 4);
		this._shrinkLabel.Name = "_shrinkLabel";
		this._shrinkLabel.Size = new System.Drawing.Size(72, 20);
		this._shrinkLabel.TabIndex = 2;
		this._shrinkLabel.Text = StringDecoder.DecodeString("|\u0016?<.z\n;>>34=`");
		this._shrinkLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		// 
		// _populateEditBoxShrink
		// 
		this._populateEditBoxShrink.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
		this._populateEditBoxShrink.Location = new System.Drawing.Point(320, 4);
		this._populateEditBoxShrink.Name = StringDecoder.DecodeString("7\u0016?<.\n;>>34=\u001F>3.5(");
		this._populateEditBoxShrink.Size = new System.Drawing.Size(64, 20);
		this._populateEditBoxShrink.TabIndex = 3;
		this._populateEditBoxShrink.Text = "";
		// 
		// _expandLabel
		// 
		this._expandLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
		this._expandLabel.Location = new System.Drawing.Point(392, 4);
		this._expandLabel.Name = "_expandLabel";
		this._expandLabel.Size = new System.Drawing.Size(36, 20);
		this._expandLabel.TabIndex = 4;
		this._expandLabel.Text = StringDecoder.DecodeString("|\u00083=2.`");
		this._expandLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		// 
		// _populateEditBoxExpand
		// 
		this._populateEditBoxExpand.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
		this._populateEditBoxExpand.Location = new System.Drawing.Point(428, 4);
		this._populateEditBoxExpand.Name = StringDecoder.DecodeString("7\u00083=2.\n;>>34=\u001F>3.5(");
		this._populateEditBoxExpand.Size = new System.Drawing.Size(64, 20);
		this._populateEditBoxExpand.TabIndex = 5;
		this._populateEditBoxExpand.Text = "";
		// 
		// ValueElementEditPage
		// 
		this.Controls.Add(this._populateEditBoxExpand);
		this.Controls.Add(this._expandLabel);
		this.Controls.Add(this._populateEditBoxShrink);
		this.Controls.Add(this._shrinkLabel);
		this.Controls.Add(this._descriptionEditLifeLine);
		this.Controls.Add(this._descriptionLabel);
		this.Controls.Add(this._populateEditLifeLineName);
		this.Controls.Add(this._populateEditLabel);
		this.Name = StringDecoder.DecodeString("\u0012?;>?(\t?*;(;.5(\u001C5(7\n;=?\u000F\u0013");
		this.Size = new System.Drawing.Size(496, 60);
		((System.ComponentModel.ISupportInitialize)(this._populateEditLifeLineName)).EndInit();
		((System.ComponentModel.ISupportInitialize)(this._descriptionEditLifeLine)).EndInit();
		this.ResumeLayout(false);
	}
	#endregion

	protected override void Dispose( bool disposing )
	{
		if( disposing )
		{
			if(components != null)
			{
				components.Dispose();
			}
		}
		base.Dispose( disposing );
	}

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
			// Documentation is read from and written to the description box.
			return _descriptionEditLifeLine.Text;
		}

		set
		{
			_descriptionEditLifeLine.Text = value;
		}
	}
}
