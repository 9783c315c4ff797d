/*
 * Edit page with two text boxes, one for a simple element's text and one for its documentation.
 * ShowElement fills them from an element and StoreModelInformation writes them back.
 * CompleteElementEdit or CompleteElementCreate then records the change with the edit context and
 * raises an update event. The page accepts only SimpleElementUI views and creates a SimpleElement
 * for item type 14.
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

public class SimpleElementEditPage : ElementEditorBase
{
	private System.Windows.Forms.Label _label;
	private UltraTextEditor _popupEditMsgText; 
	private System.Windows.Forms.Label _descriptionLabel;
	private UltraTextEditor _popupEditMsgDescription; 
	
	private System.ComponentModel.Container components = null;

	public SimpleElementEditPage()
	{
		InitializeComponent();
	}

	public override int GetFirstLabelOffset()
	{
		return _label.Left;
	}

	public override int GetFirstEditOffset()
	{
		return _popupEditMsgText.Left;
	}

	public override int GetLastTabIndex()
	{
		return _popupEditMsgDescription.TabIndex;
	}

	public override int GetRequiredHeight(int maxWidth)
	{
		// Fixed height: maxWidth is ignored and the designed client height is returned.
		return ClientSize.Height;
	}

	public override void ResetPage()
	{
		_popupEditMsgText.Clear();
		_popupEditMsgDescription.Clear();
	}

	public void ShowElement(SimpleElement msgElement)
	{
		_popupEditMsgText.Text = msgElement.Text;
		_popupEditMsgDescription.Text = msgElement.Documentation;

		// Focus moves only when it is already inside an ancestor, but the text is selected in
		// every case.
		if (AncestorContainsFocus)
			_popupEditMsgText.Focus();

		_popupEditMsgText.SelectAll();
	}

	protected override bool IsCompatibleElementType(DiagramElementUI element, long itemType)
	{
		return element is SimpleElementUI;
	}

	protected override void StoreModelInformation(Element2 modelElement, EditContext model)
	{
		// A direct cast, so an element that is not a SimpleElement throws InvalidCastException.
		SimpleElement elem = (SimpleElement) modelElement;

		elem.Text = _popupEditMsgText.Text;
		elem.Documentation = _popupEditMsgDescription.Text;
	}

	protected override void CompleteElementEdit(Element2 elem, Element2 oldElem, EditContext model)
	{
		string desc = StringDecoder.DecodeString("\u0012?;>?(z\u001D(5/*");
		// Old and new elements go into one command added to the context, and then an update event
		// is raised.
		ElementEditCommand mod = new ElementEditCommand(elem, oldElem, desc);
		model.AddCommandAction(mod, true);
		model.GenerateUpdateEvent();
	}
	
	protected override void CompleteElementCreate(Element2 modelEle, DropTarget uiEle, EditContext model)
	{
		// After inserting at the drop location, the page is cleared and the text box focused for
		// the next entry.
		model.InsertElement((DiagramElement) modelEle, uiEle.Location, true);
		model.GenerateUpdateEvent();

		ResetPage();
		if (!_popupEditMsgText.ContainsFocus)
			_popupEditMsgText.Focus();
	}

	protected override Element2 CreateElementFromItemType(long itemType)
	{
		// Any item type other than 14 yields null.
		if (itemType == 14L)
			return new SimpleElement();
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
		this._label = new System.Windows.Forms.Label();
		this._popupEditMsgText = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
		this._descriptionLabel = new System.Windows.Forms.Label();
		this._popupEditMsgDescription = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
		((System.ComponentModel.ISupportInitialize)(this._popupEditMsgText)).BeginInit();
		((System.ComponentModel.ISupportInitialize)(this._popupEditMsgDescription)).BeginInit();
		this.SuspendLayout();
		// 
		// _label
		// 
		this._label.Location = new System.Drawing.Point(4, 4);
		this._label.Name = StringDecoder.DecodeString("7\u0014;7?\u0016;8?6");
		this._label.Size = new System.Drawing.Size(52, 21);
		this._label.TabIndex = 0;
		this._label.Text = StringDecoder.DecodeString("\u000E?|\".`");
		this._label.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		// 
		// _popupEditMsgText
		// 
		this._popupEditMsgText.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
			| System.Windows.Forms.AnchorStyles.Right)));
		this._popupEditMsgText.Location = new System.Drawing.Point(64, 4);
		this._popupEditMsgText.Name = StringDecoder.DecodeString("7\u0014;7?\u001F>3.5(");
		this._popupEditMsgText.Size = new System.Drawing.Size(404, 21);
		this._popupEditMsgText.TabIndex = 1;
		// 
		// _descriptionLabel
		// 
		this._descriptionLabel.Location = new System.Drawing.Point(4, 32);
		this._descriptionLabel.Name = StringDecoder.DecodeString("7\u001E59\u0016;8?6");
		this._descriptionLabel.Size = new System.Drawing.Size(60, 21);
		this._descriptionLabel.TabIndex = 2;
		this._descriptionLabel.Text = StringDecoder.DecodeString("|\u001E59`");
		this._descriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		// 
		// _popupEditMsgDescription
		// 
		this._popupEditMsgDescription.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
			| System.Windows.Forms.AnchorStyles.Right)));
		this._popupEditMsgDescription.Location = new System.Drawing.Point(64, 32);
		this._popupEditMsgDescription.Name = StringDecoder.DecodeString("7\u001E59\u001F>3.5(");
		this._popupEditMsgDescription.Size = new System.Drawing.Size(404, 21);
		this._popupEditMsgDescription.TabIndex = 3;
		// 
		// SimpleElementEditPage
		// 
		this.Controls.Add(this._popupEditMsgDescription);
		this.Controls.Add(this._descriptionLabel);
		this.Controls.Add(this._popupEditMsgText);
		this.Controls.Add(this._label);
		this.Name = StringDecoder.DecodeString("\u0012?;>?(\u001D(5/*\u001C5(7\n;=?\u000F\u0013");
		this.Size = new System.Drawing.Size(472, 60);
		((System.ComponentModel.ISupportInitialize)(this._popupEditMsgText)).EndInit();
		((System.ComponentModel.ISupportInitialize)(this._popupEditMsgDescription)).EndInit();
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
			// Documentation is always supported and backed by the description box.
			return true;
		}
	}

	public override string ElementDocumentation
	{
		get
		{
			return _popupEditMsgDescription.Text;
		}

		set
		{
			_popupEditMsgDescription.Text = value;
		}
	}
}
