using System;

using System.ComponentModel;
using System.Windows.Forms;
using System.Xml.Serialization;

using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinToolbars;

/// <summary>
/// Edit page for lifeline elements.
/// </summary>
public partial class LifelineEditPage : ElementEditorBase
{
	private System.ComponentModel.Container components = null;
	
	#region WinForms Designer UI Controls
	private System.Windows.Forms.Label MemberNameLabel;
	private System.Windows.Forms.Label MemberTypeLabel;
	private System.Windows.Forms.CheckBox IsAbstractCheckbox;
	private System.Windows.Forms.Label SourceLabel;
	private System.Windows.Forms.TextBox DocumentationEditor;
	private System.Windows.Forms.CheckBox CaptionVisibleCheckbox;
	# endregion

	#region Public Properties and Methods

	public override int GetFirstLabelOffset()
	{
		return MemberNameLabel.Location.X;
	}
		
	public override int GetFirstEditOffset()
	{
		return SourceEditor.Location.X;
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
		SourceEditor.ResetSelection();
		NameEditor.ResetSelection();
		DocumentationEditor.Clear();
		IsAbstractCheckbox.Checked = false;
	}

	/// <summary>
	/// Calls the item to load it's UI.
	/// </summary>
	/// <param name="itemElement">The item the UI is loaded for</param>
	/// <param name="itemType">The ItemType of the element we are loading (this is only applicable when itemElement == null)</param>
	public override void LoadElementUI(LayoutElement itemElement, long itemType)
	{
		if (itemElement != null)
		{
			itemElement.LoadInputForm(this, itemType);
		}
	}

	/// <summary>
	/// Fills the source list with the names of the header's elements.
	/// </summary>
	public void GetFirstTabStop()
	{
		if (_Diagram != null && _Diagram.HeaderUI != null)
		{
			this.SourceEditor.Items.Clear();
			this.SourceEditor.ResetItems();

			ElementUIList listNames = _Diagram.HeaderUI.GetAllLifelinedElements();
			int index = 0;
			ElementUIList.ElementUIListEnumerator enumerator = listNames.GetElementUIEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					ElementUI elementUI = enumerator.CurrentElementUI;
					string name = elementUI.GetElementName();
					if (name != null)
					{
						this.SourceEditor.Items.Add(index, name);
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

	/// <summary>
	/// Fills the name list with the state names of the selected source.
	/// </summary>
	public void GetLastTabStop()
	{
		this.NameEditor.Items.Clear();
		this.NameEditor.ResetItems();

		if (_Diagram != null)
		{
			IClassifier classifier = _Diagram.FindClassifier(this.SourceEditor.Text);
			if (classifier != null)
			{
				string[] stateNames = classifier.GetStateNames();
				int index = 0;
				foreach (string stateName in stateNames)
				{
					this.NameEditor.Items.Add(index++, stateName);
				}
			}
		}

		//make sure we have at least something in there
		if (this.NameEditor.Items.Count == 0)
		{
			this.NameEditor.Items.Add(0, StringDecoder.DecodeString(""));
		}
	}

	/// <summary>
	/// Loads the page from the lifeline definition.
	/// </summary>
	/// <param name="element">The lifeline definition shown by this page</param>
	public void LoadElement(LifelineDefinition element)
	{
		if (element != null)
		{
			this.NameEditor.Text = element.Name;
			this.IsAbstractCheckbox.Checked = element.IsAbstractState;
			this.DocumentationEditor.Text = element.Documentation;
			this.SourceEditor.Text = element.Source != null ? element.Source.GetElementName() : StringDecoder.DecodeString("");
			this.CaptionVisibleCheckbox.Checked = element.CaptionCanBeVisible;
			GetLastTabStop();
			if (AncestorContainsFocus)
			{
				this.SourceEditor.Focus();
			}
			this.SourceEditor.SelectAll();
		}
	}

	/// <summary>
	/// Prepares the page with the source of the previous element.
	/// </summary>
	/// <param name="previous">The previous element</param>
	public override void PreparePageFromPreviousElement(DiagramElementUI previous)
	{
		ResetPage();
		if (previous != null && previous.ElementModel is EndpointElement2)
		{
			EndpointElement2 endpoint = (EndpointElement2)previous.ElementModel;
			string source = string.Empty;
			if (endpoint.Source != null)
			{
				source = endpoint.Source.GetElementName();
			}
			SetSourceEditor(source);
			return;
		}
		SetSourceEditor(string.Empty);
	}
	
	#endregion

	#region Dispose Method
	/// <summary>
	/// Clean up any resources being used.
	/// </summary>
	protected override void Dispose( bool disposing )
	{
		if( disposing && components != null)
		{
			components.Dispose();
		}
		base.Dispose( disposing );
	}
	#endregion

	#region Overrides

	protected override bool IsCompatibleElementType(DiagramElementUI elementUI, long itemType)
	{
		return elementUI is LifelineNodeItem;
	}
	
	/// <summary>
	/// Fills the element passed with information from the page.
	/// </summary>
	/// <param name="dest">The destination element we fill with data from the UI</param>
	/// <param name="DID">The active diagram element we use to find our source off of.</param>
	protected override void StoreModelInformation(Element2 dest, EditContext DID)
	{
		LifelineDefinition destState = (LifelineDefinition)dest;

		destState.Name = this.NameEditor.Text;
		destState.Documentation = this.DocumentationEditor.Text;
		destState.CaptionCanBeVisible = this.CaptionVisibleCheckbox.Checked;
		destState.IsAbstractState = this.IsAbstractCheckbox.Checked;
		if (DID.Header != null)
		{
			destState.Source = DID.FindElementData(this.SourceEditor.Text);
		}
		else
		{
			destState.Source = null;
		}
	}
	/// <summary>
	/// Makes sure that the element passed in is valid and all the required information has been filled in.
	/// </summary>
	/// <param name="item">The element we are validating</param>
	/// <returns>Whether it is valid or not.</returns>
	protected override bool ValidateElement(Element2 item)
	{
		LifelineDefinition stateItem = item as LifelineDefinition;

		if ( stateItem != null )
		{
			if (stateItem.Source != null)
			{
				return true;
			}
			GenerateInvalidHeaderElementError(this.SourceEditor.Text);
			this.SourceEditor.Focus();
			this.SourceEditor.SelectAll();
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
		LifelineDefinition state = (LifelineDefinition)element;
		if (state.Source.Classifier != null && state.Name != null && state.Name.Length > 0)
		{
			state.Source.Classifier.AddStateName(state.Name);
		}

		ElementEditCommand stateAction = new ElementEditCommand(state, prototype, StringDecoder.DecodeString("\t.;.?"));
		DID.AddCommandAction(stateAction, true);
		DID.GenerateUpdateEvent();
		GetLastTabStop();
	}

	/// <summary>
	/// Called when we are creating a new element.  This allows anything specific to the type of element to be set up before we create the element.
	/// </summary>
	/// <param name="element">The element we need to setup</param>
	/// <param name="parent">The parent of the element we setup</param>
	/// <param name="DID">The active diagram</param>
	protected override void CompleteElementCreate(Element2 element, DropTarget parent, EditContext DID)
	{
		LifelineDefinition state = (LifelineDefinition)element;
		DID.InsertElement((DiagramElement)element, parent.Location, true);

		if (state.Source.Classifier != null && state.Name != null && state.Name.Length > 0)
		{
			state.Source.Classifier.AddStateName(state.Name);
		}

		SourceEditor.ResetSelection();
		NameEditor.ResetSelection();
		DocumentationEditor.Clear();
		if (!SourceEditor.ContainsFocus)
		{
			SourceEditor.Focus();
		}
		DID.GenerateUpdateEvent();
		GetLastTabStop();
	}

   
	/// <summary>
	///	Generates an empty element of the given item type.
	/// </summary>
	/// <param name="itemType"></param>
	/// <returns>The generated element</returns>
	protected override Element2 CreateElementFromItemType(long itemType)
	{
		if (itemType == 5)
		{
			return new LifelineDefinition();
		}
		return null;
	}
	#endregion
	
	/// <summary>
	/// Allows us to know when to rebuild the name list.
	/// </summary>
	/// <param name="sender"></param>
	/// <param name="e"></param>
	private void OnDiagramUpdated(object sender, EventArgs e)
	{
		this.GetLastTabStop();
	}

	/// <summary>
	/// Sets the SourceEditor's text based on passed in selection.
	/// </summary>
	/// <param name="selection"></param>
	protected override void SetSourceEditor(String selection)
	{
		this.SourceEditor.Text = selection;
		if (AncestorContainsFocus) 
		{
			this.SourceEditor.Focus();
			this.SourceEditor.SelectAll();
		}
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
			return this.DocumentationEditor.Text;
		}
		set
		{
			this.DocumentationEditor.Text = value;
		}
	}
	#endregion
}
