/*
 * An editor page for sequence-diagram messages that fills its lists from the diagram and moves
 * values between its controls and a MessageBase model. GetFirstTabStop fills the source and
 * destination lists with the lifeline element names. GetLastTabStop fills the name and attribute
 * suggestions from the destination classifier, and any change to the source or destination runs it
 * again. ShowMessage and PreparePageFromPreviousMessageSource fill the controls, and
 * StoreModelInformation writes them back. ValidateElement rejects a message that lacks a source or
 * a destination. The completion methods then record new names with the classifier, add undo
 * commands and reset the page for the next message.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Dalriza.SDB;

public partial class MessagePropertiesPage : ElementEditorBase
{
	private System.Windows.Forms.Label sourceLabel;
	private System.Windows.Forms.Label destinationLabel;
	private System.Windows.Forms.Label nameLabel;
	private System.Windows.Forms.Label attributesLabel;
	private System.Windows.Forms.Label documentationLabel;
	private System.Windows.Forms.TextBox documentationBox;
	private System.Windows.Forms.CheckBox synchronousCheckBox;
	private System.Windows.Forms.CheckBox asynchronousCheckBox;
	private System.Windows.Forms.CheckBox returnableCheckBox;
	private System.Windows.Forms.CheckBox embeddedReturnCheckBox;
	private System.Windows.Forms.Label returnTextLabel;
	private System.Windows.Forms.TextBox returnTextBox;
	/// <summary> 
	/// Required designer variable.
	/// </summary>
	private System.ComponentModel.IContainer components = null;

	/// <summary>
	/// RecalcLayout does nothing until this is true, so the gap fields below must be set before it
	/// is raised.
	/// </summary>
	private bool layoutInitialized = false;
	/// <summary>
	/// These spacings are kept fixed when RecalcLayout splits the free width between each pair of
	/// boxes.
	/// </summary>
	private int sourceToLabelGap;
	private int labelToDestinationGap;
	private int destinationMargin;
	private int nameToLabelGap;
	private int labelToAttributesGap;

	private bool suppressUpdate = false;

	/// <summary>
	/// Rebuilds the source and destination lists from the elements that gEditForm.HeaderUI reports
	/// as lifelined, and does nothing when either gEditForm or HeaderUI is null.
	/// </summary>
	public void GetFirstTabStop()
	{
		if (gEditForm != null &&
			gEditForm.HeaderUI != null)
		{
			sourceBox.Items.Clear();
			destinationBox.Items.Clear();

			sourceBox.RefreshItems();
			destinationBox.RefreshItems();

			ElementUIList items = gEditForm.HeaderUI.GetLifelinedElements(true);

			// The index counts only the names that are added, so elements without a name leave no
			// gaps in the list indices.
			int i = 0;

			ElementUIList.ElementUIListEnumerator enumerator = items.GetElementUIEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					ElementUI item = enumerator.CurrentElementUI;
					string element = item.GetElementName();

					if (element != null)
					{
						sourceBox.Items.Add(i, element);
						destinationBox.Items.Add(i, element);

						++i;
					}
				}
			}
			finally
			{
				// The enumerator is disposed only when it implements IDisposable, and the finally
				// block ensures this also happens when reading the items throws.
				IDisposable disposable = enumerator as IDisposable;
				if (disposable != null)
				{
					disposable.Dispose();
				}
			}

			sourceBox.RefreshItems();
			destinationBox.RefreshItems();
		}
	}

	public override int GetFirstLabelOffset()
	{
		return sourceLabel.Location.X;
	}

	public override int GetFirstEditOffset()
	{
		return sourceBox.Location.X;
	}

	public override int GetLastTabIndex()
	{
		return synchronousCheckBox.TabIndex;
	}

	/// <summary>
	/// The max argument is ignored, so the page always asks for its current client height.
	/// </summary>
	public override int GetRequiredHeight(int max)
	{
		return ClientSize.Height;
	}

	/// <summary>
	/// The asynchronous and returnable check boxes are not touched here; SetActiveItem sets the
	/// returnable default from the item type.
	/// </summary>
	public override void ResetPage()
	{
		documentationBox.Clear();

		sourceBox.ClearValue();
		destinationBox.ClearValue();
		nameBox.ClearValue();
		attributesBox.ClearValue();

		synchronousCheckBox.Checked = false;

		returnTextBox.Clear();

		embeddedReturnCheckBox.Checked = false;
	}

	/// <summary>
	/// The element fills this page through its own LoadInputForm; a null element leaves the page
	/// unchanged.
	/// </summary>
	public override void LoadElementUI(LayoutElement aElement, long aItemTag)
	{
		if (aElement != null)
		{
			aElement.LoadInputForm(this, aItemTag);
		}
	}

	/// <summary>
	/// Refills the name and attribute suggestions from the classifier that the destination text
	/// names, passing the source classifier so the suggestions fit that pair. When no destination
	/// classifier is found, both lists are still cleared.
	/// </summary>
	public void GetLastTabStop()
	{
		if (gEditForm != null)
		{
			nameBox.Items.Clear();
			nameBox.RefreshItems();

			attributesBox.Items.Clear();
			attributesBox.RefreshItems();

			IClassifier destinationClassifier = gEditForm.FindClassifier(destinationBox.Text);
			IClassifier sourceClassifier = gEditForm.FindClassifier(sourceBox.Text);

			if(destinationClassifier != null)
			{
				string[] names = destinationClassifier.GetMessageNames(sourceClassifier);

				int i = 0;
				foreach (string name in names)
				{
					nameBox.Items.Add(i++, name);
				}

				names = destinationClassifier.GetMessageAttributeNames(sourceClassifier);

				i = 0;
				foreach (string name in names)
				{
					attributesBox.Items.Add(i++, name);
				}
			}
		}

		// An empty list gets one entry at index 0, so neither list is left with no items after a
		// refresh.
		if(nameBox.Items.Count == 0)
		{
			nameBox.Items.Add(0, StringDecoder.DecodeString(""));
		}

		if(attributesBox.Items.Count == 0)
		{
			attributesBox.Items.Add(0, StringDecoder.DecodeString(""));
		}

		nameBox.RefreshItems();
		attributesBox.RefreshItems();
	}

	/// <summary>
	/// Copies a message into the controls and ignores null. A return message disables the return
	/// controls and clears the return text, but it leaves the returnable and embedded check states
	/// as they were.
	/// </summary>
	public void ShowMessage(MessageBase aElement)
	{
		if (aElement != null)
		{
			nameBox.Text = aElement.Name;
			attributesBox.Text = aElement.Attributes;
			documentationBox.Text = aElement.Documentation;
			sourceBox.Text = (aElement.Source != null) ? aElement.Source.GetElementName() : StringDecoder.DecodeString("");
			destinationBox.Text = (aElement.Destination != null) ? aElement.Destination.GetElementName() : StringDecoder.DecodeString("");

			synchronousCheckBox.Checked = aElement.IsSynchronous;
			asynchronousCheckBox.Checked = aElement.IsAsynchronous;

			if (aElement.IsReturnMessage)
			{
				returnableCheckBox.Enabled = false;
				embeddedReturnCheckBox.Enabled = false;
				returnTextBox.Clear();
				returnTextBox.Enabled = false;
			}
			else
			{
				returnableCheckBox.Enabled = true;
				embeddedReturnCheckBox.Enabled = true;
				returnTextBox.Enabled = true;

				returnableCheckBox.Checked = aElement.IsReturnable;
				embeddedReturnCheckBox.Checked = aElement.EmbeddedReturn;
				returnTextBox.Text = aElement.ReturnText;
			}

			// Focus is moved only when the page's ancestor already holds focus, but the source
			// text is selected in every case.
			if (AncestorContainsFocus)
			{
				sourceBox.Focus();
			}

			sourceBox.SelectAll();

		}
	}

	/// <summary>
	/// Pre-fills the page for a new message that follows aPreviousElement, after clearing it with
	/// ResetPage. With syncAction, the previous endpoints are swapped: after A to B, the new source
	/// is B, the destination is A and the name is set to a fixed value. Without syncAction, only
	/// the source is set, from the previous source or the previous destination as
	/// UseSourceAsNewElementSource selects.
	/// </summary>
	public virtual void PreparePageFromPreviousMessageSource(DiagramElementUI aPreviousElement,
		bool syncAction)
	{
		ResetPage();

		EndpointElement aMsgBox = aPreviousElement as EndpointElement;
		if (aMsgBox != null &&
			aMsgBox.ElementModel != null)
		{
			MessageBase msgLayout = aMsgBox.ElementModel;
			if (syncAction)
			{
				sourceBox.Text = (msgLayout.Destination != null) ? msgLayout.Destination.GetElementName() : StringDecoder.DecodeString("");
				destinationBox.Text = (msgLayout.Source != null) ? msgLayout.Source.GetElementName() : StringDecoder.DecodeString("");
				nameBox.Text = StringDecoder.DecodeString("(?./(4");
				
				if (AncestorContainsFocus)
				{
					sourceBox.Focus();
					sourceBox.SelectAll();
				}
			}
			else
			{
				if (msgLayout.UseSourceAsNewElementSource)
				{
					sourceBox.Text = (msgLayout.Source != null) ? msgLayout.Source.GetElementName() : StringDecoder.DecodeString("");
				}
				else
				{
					sourceBox.Text = (msgLayout.Destination != null) ? msgLayout.Destination.GetElementName() : StringDecoder.DecodeString("");
				}

				if (AncestorContainsFocus)
				{
					sourceBox.Focus();
					sourceBox.SelectAll();
				}
			}
		}
		else if (aPreviousElement != null &&
			aPreviousElement.ElementModel != null)
		{
			string strName = String.Empty;
			
			// A LinkElement model is checked first and supplies its destination. Only when that
			// does not apply is an EndpointElement2 model checked, and it supplies its source.
			EndpointElement2 aPrevGen = aPreviousElement.ElementModel as EndpointElement2;
			LinkElement aPrevReply = aPreviousElement.ElementModel as LinkElement;
			if (aPrevReply != null &&
				aPrevReply.Destination != null)
			{
				strName = aPrevReply.Destination.GetElementName();
			}
			else if (aPrevGen != null &&
				aPrevGen.Source != null)
			{
				strName = aPrevGen.Source.GetElementName();
			}

			// When neither model type yields a name, the source box keeps the empty value from
			// ResetPage.
			if (strName.Length > 0)
			{
				sourceBox.Text = strName;

				if (AncestorContainsFocus)
				{
					sourceBox.Focus();
					sourceBox.SelectAll();
				}
			}
		}
		else
		{
			// Unlike the branches above, this focus call does not check AncestorContainsFocus.
			sourceBox.Focus();
		}
	}

	/// <summary>
	/// Item tag 4 creates a ReturnMessage in CreateElementFromItemType, so the return controls are
	/// disabled for it. Other tags enable them, and unless retainValues is true, returnable
	/// defaults to checked only for tags 3, 25 and 2, which create CallMessage, ResolvedMessage and
	/// MessageBase.
	/// </summary>
	public override void SetActiveItem(long aItemTag,
		bool retainValues)
	{
		base.SetActiveItem(aItemTag, retainValues);

		if (aItemTag == 4L)
		{
			returnableCheckBox.Enabled = false;
			returnTextBox.Enabled = false;
			embeddedReturnCheckBox.Enabled = false;
		}
		else
		{
			returnableCheckBox.Enabled = true;
			returnTextBox.Enabled = true;
			embeddedReturnCheckBox.Enabled = true;
			if (!retainValues)
			{
				if (aItemTag == 3L ||
					aItemTag == 25L ||
					aItemTag == 2L)
				{
					returnableCheckBox.Checked = true;
				}
				else
				{
					returnableCheckBox.Checked = false;
				}
			}
		}
	}

	/// <summary>
	/// Only EndpointElement instances can be edited here; the item tag plays no part in the check.
	/// </summary>
	protected override bool IsCompatibleElementType(DiagramElementUI aElement,
		long aItemTag)
	{
		return aElement is EndpointElement;
	}

	/// <summary>
	/// The cast throws for any element that is not a MessageBase. An empty attributes text is
	/// stored as null rather than as an empty string.
	/// </summary>
	protected override void StoreModelInformation(Element2 aElement,
		EditContext anEditForm)
	{
		MessageBase bLayout = (MessageBase)aElement;

		bLayout.Name = nameBox.Text;

		bLayout.Documentation = documentationBox.Text;

		bLayout.IsSynchronous = synchronousCheckBox.Checked;
		bLayout.IsAsynchronous = asynchronousCheckBox.Checked;

		if (attributesBox.Text.Length > 0)
		{
			bLayout.Attributes = attributesBox.Text;
		}
		else
		{
			bLayout.Attributes = null;
		}

		// Return messages keep their existing return settings, matching the controls that
		// ShowMessage and SetActiveItem disable.
		if (!bLayout.IsReturnMessage)
		{
			bLayout.IsReturnable = returnableCheckBox.Checked;
			bLayout.EmbeddedReturn = embeddedReturnCheckBox.Checked;
			bLayout.ReturnText = returnTextBox.Text;
		}

		// Source and destination are looked up by their displayed names only when an edit form
		// with a header exists; otherwise the element keeps its previous endpoints.
		if (anEditForm != null &&
			anEditForm.Header != null)
		{
			bLayout.Source = anEditForm.FindElementData(sourceBox.Text);
			bLayout.Destination = anEditForm.FindElementData(destinationBox.Text);
		}
	}

	/// <summary>
	/// Source is checked before destination, so only the first missing endpoint is reported and
	/// focused. A non-MessageBase element always fails.
	/// </summary>
	protected override bool ValidateElement(Element2 aElement)
	{
		MessageBase bLayout = aElement as MessageBase;
		if (bLayout != null)
		{
			if (bLayout.Source == null)
			{
				GenerateInvalidHeaderElementError(sourceBox.Text);
				sourceBox.Focus();
				sourceBox.SelectAll();
			}
			else if (bLayout.Destination == null)
			{
				GenerateInvalidHeaderElementError(destinationBox.Text);
				destinationBox.Focus();
				destinationBox.SelectAll();
			}
			else
			{
				return true;
			}
		}

		return false;
	}

	/// <summary>
	/// Source and Destination are dereferenced with no null check, so both must be set, which
	/// ValidateElement requires. The name and attributes are recorded with the destination
	/// classifier for this source, so GetLastTabStop offers them again later. The edit then goes
	/// onto the command list together with the old element.
	/// </summary>
	protected override void CompleteElementEdit(Element2 aNewElement,
		Element2 aOldElement,
		EditContext anEditForm)
	{
		MessageBase newLayout = (MessageBase)aNewElement;

		if (newLayout.Destination.Classifier != null &&
			newLayout.Name != null &&
			newLayout.Name.Length > 0)
		{
			newLayout.Destination.Classifier.AddMessageName(newLayout.Name, newLayout.Source.Classifier);
		}

		if (newLayout.Destination.Classifier != null &&
			newLayout.Attributes != null &&
			newLayout.Attributes.Length > 0)
		{
			newLayout.Destination.Classifier.AddMessageAttributeName(newLayout.Attributes, newLayout.Source.Classifier);
		}

		ElementEditCommand aChangeAction = new ElementEditCommand(newLayout, aOldElement,
			StringDecoder.DecodeString("\u0017?));=?"));
		anEditForm.AddCommandAction(aChangeAction, true);

		anEditForm.GenerateUpdateEvent();

		GetLastTabStop();
	}

	/// <summary>
	/// After the element is inserted at the drop location, the page is reset for the next message
	/// in a chain. Unless embedded return is both enabled and checked, the old destination becomes
	/// the new source: after creating A to B, the page starts again at B with an empty destination.
	/// </summary>
	protected override void CompleteElementCreate(Element2 aNewElement,
		DropTarget aPosition,
		EditContext anEditForm)
	{
		MessageBase newBoxLayout = (MessageBase)aNewElement;

		anEditForm.InsertElement((DiagramElement)(object)aNewElement, aPosition.Location, true);

		if (newBoxLayout.Destination.Classifier != null &&
			newBoxLayout.Name != null &&
			newBoxLayout.Name.Length > 0)
		{
			newBoxLayout.Destination.Classifier.AddMessageName(newBoxLayout.Name, newBoxLayout.Source.Classifier);
		}

		if (newBoxLayout.Destination.Classifier != null &&
			newBoxLayout.Attributes != null &&
			newBoxLayout.Attributes.Length > 0)
		{
			newBoxLayout.Destination.Classifier.AddMessageAttributeName(newBoxLayout.Attributes, newBoxLayout.Source.Classifier);
		}

		if (!embeddedReturnCheckBox.Enabled ||
			!embeddedReturnCheckBox.Checked)
		{
			sourceBox.Text = destinationBox.Text;
		}

		destinationBox.ClearValue();
		nameBox.ClearValue();
		attributesBox.ClearValue();

		documentationBox.Clear();
		returnTextBox.Clear();

		// Focus is requested only when the destination box does not already contain it.
		if (!destinationBox.ContainsFocus)
		{
			destinationBox.Focus();
		}

		anEditForm.GenerateUpdateEvent();

		GetLastTabStop();
	}

	/// <summary>
	/// Each supported item tag maps to one message class; any other tag, including 21, returns
	/// null.
	/// </summary>
	protected override Element2 CreateElementFromItemType(long aItemTag)
	{
		if (aItemTag == 3L)
		{
			return new CallMessage();
		}
		else if (aItemTag == 2L)
		{
			return new MessageBase();
		}
		else if (aItemTag == 4L)
		{
			return new ReturnMessage();
		}
		else if (aItemTag == 17L)
		{
			return new CreationMessage();
		}
		else if (aItemTag == 25L)
		{
			return new ResolvedMessage();
		}
		else if (aItemTag == 26L)
		{
			return new DestructionMessage();
		}

		return null;
	}

	/// <summary>
	/// The free width between sourceBox and the synchronous check box, minus the fixed gaps and the
	/// label width, is split in half. For example, with a check box at x 400, a sourceBox at x 80,
	/// gaps of 8, 4 and 8 and a label width of 60, the free width is 320 - 80 = 240, so each box is
	/// 120 wide. The label then moves to x 208 and destinationBox to x 272.
	/// </summary>
	protected override void RecalcLayout()
	{ 
		if (!layoutInitialized)
		{
			return;
		}

		int width = synchronousCheckBox.Location.X - sourceBox.Location.X;
		width -= (sourceToLabelGap + destinationLabel.Width + labelToDestinationGap + destinationMargin);

		// Integer division drops an odd pixel, so the row may end one pixel short.
		int modWidth = width / 2;

		sourceBox.Width = modWidth;
		destinationBox.Width = modWidth;

		destinationLabel.Location = new Point(sourceBox.Right + sourceToLabelGap, destinationLabel.Location.Y);
		destinationBox.Location = new Point(destinationLabel.Right + labelToDestinationGap, destinationBox.Location.Y);

		// This row is measured to the check box's right edge and has no margin term, so the name
		// and attribute row reaches further than the source and destination row.
		width = synchronousCheckBox.Right - nameBox.Location.X;
		width -= (nameToLabelGap + attributesLabel.Width + labelToAttributesGap);

		modWidth = width / 2;

		nameBox.Width = modWidth;
		attributesBox.Width = modWidth;

		attributesLabel.Location = new Point(nameBox.Right + nameToLabelGap, attributesLabel.Location.Y);
		attributesBox.Location = new Point(attributesLabel.Right + labelToAttributesGap, attributesBox.Location.Y);
	}

	protected override void Dispose( bool disposing )
	{
		if( disposing )
		{
			if (components != null) 
			{
				components.Dispose();
			}
		}
		base.Dispose( disposing );
	}

	/// <summary>
	/// Always true, so the host can rely on ElementDocumentation, which reads and writes the
	/// documentation box directly.
	/// </summary>
	public override bool HasElementDocumentation
	{
		get
		{
			return true;
		}
	}

	#region Designer Code
	public override string ElementDocumentation
	{
		get
		{
			return documentationBox.Text;
		}

		set
		{
			documentationBox.Text = value;
		}
	}

	/// <summary>
	/// Any change to the source or destination, whether chosen from the list or typed, rebuilds the
	/// name and attribute suggestions, because those depend on both classifiers.
	/// </summary>
	private void sourceBox_SelectedIndexChanged(object sender, System.EventArgs e)
	{
		// Update classifiers
		GetLastTabStop();
	}

	private void destinationBox_SelectedIndexChanged(object sender, System.EventArgs e)
	{
		// Update classifiers
		GetLastTabStop();
	}

	private void sourceBox_TextChanged(object sender, System.EventArgs e)
	{
		// Update classifiers
		GetLastTabStop();
	}

	private void destinationBox_TextChanged(object sender, System.EventArgs e)
	{
		// Update classifiers
		GetLastTabStop();
	}
	#endregion

}
