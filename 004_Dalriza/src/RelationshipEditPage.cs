using System;

using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml.Serialization;

using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinEditors;

/// <summary>
/// Edit page for relationship elements.
/// </summary>
public partial class RelationshipEditPage : ElementEditorBase
{
	private System.Windows.Forms.Label MemberNameLabel;
	private System.Windows.Forms.Label FromRole_Label;
	private System.Windows.Forms.Label ToRole_Label;
	private System.Windows.Forms.CheckBox MandatoryCheckbox;
	private System.Windows.Forms.Button CorrectiveReferenceButton;
	private System.Windows.Forms.Label DocumentationLabel;
	private System.Windows.Forms.Label CorrectiveReferenceLabel;
	private Infragistics.Win.UltraWinEditors.UltraTextEditor TransitionNameEditor;
	private Infragistics.Win.UltraWinEditors.UltraTextEditor TransitionDocEditor;
	private Infragistics.Win.UltraWinEditors.UltraTextEditor m_editCorrectiveReference;
	private System.Windows.Forms.CheckBox CaptionVisibleCheckbox;
	private System.ComponentModel.Container components = null;

	private bool _mustRecalc;
	private int _widthWidth;
	private int _widthSpacer;
	private int _subRight;
	private ModelNode _currentNode;
	private Guid m_correctActivity = Guid.Empty;

	/// <summary>
	/// Fills the source and destination lists with the names of the header's elements.
	/// </summary>
	public void GetFirstTabStop()
	{
		//find the header element
		if (_Diagram != null && _Diagram.HeaderUI != null)
		{
			this.FromEntityEditor.Items.Clear();
			this.Role1Combo.Items.Clear();
			this.FromEntityEditor.ResetItems();
			this.Role1Combo.ResetItems();

			ElementUIList listNames = this._Diagram.HeaderUI.GetAllLifelinedElements();
			int i = 0;
			ElementUIList.ElementUIListEnumerator enumerator = listNames.GetElementUIEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					ElementUI cDE = enumerator.CurrentElementUI;
					string eName = cDE.GetElementName();
					if (eName == null)
						continue;
					this.FromEntityEditor.Items.Add(i, eName);
					this.Role1Combo.Items.Add(i, eName);
					i++;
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

			this.FromEntityEditor.SetCompanion(this.Role1Combo);
			this.Role1Combo.SetCompanion(this.FromEntityEditor);
		}
	}

	public override int GetFirstLabelOffset()
	{
		return MemberNameLabel.Location.X;
	}
		
	public override int GetFirstEditOffset()
	{
		return FromEntityEditor.Location.X;
	}
	
	public override int GetLastTabIndex()
	{
		return CaptionVisibleCheckbox.TabIndex;
	}

	public override int GetRequiredHeight(int groupHeight)
	{
		return this.ClientSize.Height;
	}

	/// <summary>
	/// Clears all the elements we use.
	/// </summary>
	public override void ResetPage()
	{
		this.FromEntityEditor.ResetSelection();
		this.Role1Combo.ResetSelection();
		this.TransitionNameEditor.Clear();
		this.TransitionDocEditor.Clear();
		this.m_editCorrectiveReference.Clear();
		this.m_editCorrectiveReference.Text = StringDecoder.DecodeString("\u00145z\u0016341");
		this.m_correctActivity = Guid.Empty;
		this.MandatoryCheckbox.Checked = false;
	}

	public override void LoadElementUI(LayoutElement itemElement, long itemType)
	{
		if (itemElement != null)
		{
			itemElement.LoadInputForm(this, itemType);
		}
	}

	/// <summary>
	/// Loads the page from the relationship definition.
	/// </summary>
	/// <param name="dp">The relationship this page represents</param>
	public void LoadElement(RelationshipDefinition dp)
	{
		this.TransitionNameEditor.Text = dp.Text;
		this.TransitionDocEditor.Text = dp.Documentation;
		MandatoryCheckbox.Checked = dp.Mandatory;
		this.CaptionVisibleCheckbox.Checked = dp.CaptionCanBeVisible;
		this.m_correctActivity = dp.CorrectiveActivity;
		ModelNode pli = dp.FindCorrectiveActivity();
		if (pli != null)
			this.m_editCorrectiveReference.Text = pli.GetDisplayName();	// user friendly display name
		else
			this.m_editCorrectiveReference.Text = StringDecoder.DecodeString("\u00145z\u0016341");
		this.FromEntityEditor.ResetSelection();
		if (dp.Source != null)
		{
			this.FromEntityEditor.Text = dp.Source.GetElementName();
		}
		this.Role1Combo.ResetSelection();
		if (dp.Destination != null)
		{
			this.Role1Combo.Text = dp.Destination.GetElementName();
		}
				   
		if (this.AncestorContainsFocus)
		{
			this.TransitionNameEditor.Focus();
		}
		this.TransitionNameEditor.SelectAll();
	}

	protected override bool IsCompatibleElementType(DiagramElementUI elementUI, long itemType)
	{
		return elementUI is RelationshipItem;
	}

	/// <summary>
	/// Stores the information we are passed into the element set to us.
	/// </summary>
	/// <param name="element">The relationship we need to set the information for</param>
	/// <param name="DID">The active diagram element</param>
	protected override void StoreModelInformation(Element2 element, EditContext DID)
	{
		RelationshipDefinition dp = (RelationshipDefinition)element;
		dp.Text = this.TransitionNameEditor.Text;
		dp.Documentation = this.TransitionDocEditor.Text;
		dp.CorrectiveActivity = this.m_correctActivity;	// correct activity
		dp.Reference = this.m_editCorrectiveReference.Text;
		dp.Mandatory = this.MandatoryCheckbox.Checked;
		dp.CaptionCanBeVisible = this.CaptionVisibleCheckbox.Checked;
		if (DID != null && DID.Header != null)
		{
			if (this.FromEntityEditor.Text.Length > 0)
			{
				dp.Source = DID.FindElementData(this.FromEntityEditor.Text);
			}
			else
			{
				dp.Source = null;
			}

			if (this.Role1Combo.Text.Length > 0)
			{
				dp.Destination = DID.FindElementData(this.Role1Combo.Text);
				return;
			}
			dp.Destination = null;
		}
	}
	
	/// <summary>
	/// Makes sure the item passed in is a proper element.
	/// </summary>
	/// <param name="item">The element we are validating</param>
	/// <returns>Whether it is valid or not.</returns>
	protected override bool ValidateElement(Element2 item)
	{
		RelationshipDefinition transItem = item as RelationshipDefinition;

		if ( transItem != null )
		{
			return true;
		}
		
		return false;
	}
	

	/// <summary>
	/// Called when we are editing an element. This allows us to create any Actions we need in order to maintain the element edit history.
	/// </summary>
	/// <param name="element">The element we are editing</param>
	/// <param name="prototype">The new copy of element with all our edited information</param>
	/// <param name="DID">The active diagram</param>
	protected override void CompleteElementEdit(Element2 element, Element2 prototype, EditContext DID)
	{
		RelationshipDefinition relationship = (RelationshipDefinition)element;
		ElementEditCommand dpAction = new ElementEditCommand(relationship, prototype, StringDecoder.DecodeString(""));
		DID.AddCommandAction(dpAction, true);
		DID.GenerateUpdateEvent();
	}

	/// <summary>
	/// Called when we are creating a new element.  This allows anything specific to the type of element to be set up before we create the element.
	/// </summary>
	/// <param name="element">The element we need to setup</param>
	/// <param name="parent">The parent of the element we setup</param>
	/// <param name="DID">The active diagram</param>
	protected override void CompleteElementCreate(Element2 element, DropTarget parent, EditContext DID)
	{
		RelationshipDefinition transItem = (RelationshipDefinition)element;

		DID.InsertElement((DiagramElement)element, parent.Location, true);

		ResetPage();
		this.TransitionNameEditor.Focus();
		DID.GenerateUpdateEvent();
	}

	/// <summary>
	/// Called to create a new element based in the ItemType passed in.
	/// </summary>
	/// <param name="itemType"></param>
	/// <returns></returns>
	protected override Element2 CreateElementFromItemType(long itemType)
	{
		if( itemType == 16)
		{
			return new RelationshipDefinition();
		}
		return null;
	}	   

	/// <summary>
	/// Calculates our layout in a ui friendly way.
	/// </summary>
	protected override void RecalcLayout()
	{
		if (_mustRecalc == false )
			return;

		
		int width = this.ClientSize.Width - FromEntityEditor.Left;

		width -= _widthWidth + FromRole_Label.Width + _widthSpacer + _subRight;
		int sWidth = width / 2;

		this.FromEntityEditor.Width = sWidth;					
		this.Role1Combo.Width = sWidth;					

		this.FromRole_Label.Location = new Point( this.FromEntityEditor.Right + _widthWidth, this.FromRole_Label.Location.Y);
		this.Role1Combo.Location = new Point(this.FromRole_Label.Right + _widthSpacer, this.Role1Combo.Location.Y);
	}

	/// <summary>
	/// Whether the node can be offered as a link target.
	/// </summary>
	/// <param name="node">The node to check</param>
	/// <returns>True when the node is another linkable container.</returns>
	protected bool IsLinkCandidate(ModelNode node)
	{
		if (node != _currentNode && node.CanLinkTo && node is ContainerElement)
		{
			return true;
		}
		return false;
	}
   
	/// <summary>
	/// Disposes of the component on control.
	/// </summary>
	/// <param name="disposing">Whether we are disposing.</param>
	protected override void Dispose( bool disposing )
	{
		if( disposing && components != null)
		{
			components.Dispose();
		}
		base.Dispose( disposing );
	}

	#region Public Methods & Properties
	/// <summary>
	/// Whether this UI will ever need documentation.
	/// </summary>
	public override bool HasElementDocumentation
	{
		get{ return true;}
	}
	
	/// <summary>
	/// Modifies the documentation that is filled for the current element.
	/// </summary>
	public override string ElementDocumentation
	{
		get
		{
			return this.TransitionDocEditor.Text;
		}
		set
		{
			this.TransitionDocEditor.Text = value;
		}
	}
	#endregion
}
