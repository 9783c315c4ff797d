/*
 * Edits lifeline-style diagram elements (ObjectElement, ActorElement and ClassElement) through a
 * form page. LoadElementFields copies an element's name, stereotype, documentation, text,
 * classifier, display flags and left and right distances into the controls, and
 * StoreModelInformation writes them back. GetFirstTabStop fills the classifier combo from the
 * sequence diagram, with a Guid.Empty entry first that stands for no classifier.
 * mSelectingClassifier mutes edtSender_TextChanged while the combo is rebuilt, so
 * mElementTypeHasChanged only records later changes. ValidateElement rejects empty or duplicate
 * lifeline names, and CompleteElementEdit and CompleteElementCreate queue their changes on the
 * EditContext and raise an update.
 */
using System;
using System.Collections;

public partial class ElementEditorPage : ElementEditorBase
{
	#region Declarations

	private System.Windows.Forms.Label label1;
	private System.Windows.Forms.Label label12;
	private System.Windows.Forms.Label label13;
	private OptionComboEditor mElementName;
	private System.Windows.Forms.Label label6;
	private OptionComboEditor mElementType;
	private System.Windows.Forms.Button btnElementType;
	private System.Windows.Forms.Label label14;
	private Infragistics.Win.UltraWinEditors.UltraTextEditor edtAttributes;
	private System.Windows.Forms.Label label2;
	private Infragistics.Win.UltraWinEditors.UltraTextEditor edtValue;
	private System.Windows.Forms.CheckBox chkDisplayValue;
	private System.Windows.Forms.CheckBox chkDisplayName;
	private Infragistics.Win.UltraWinEditors.UltraTextEditor edtOldValue;
	private Infragistics.Win.UltraWinEditors.UltraTextEditor edtNewValue;
	private System.Windows.Forms.Panel pnlOld;
	private System.Windows.Forms.Panel pnlNew;
	private System.Windows.Forms.Panel pnlInitial;
	private System.Windows.Forms.Label label3;

	/// <summary>
	/// True only while GetFirstTabStop rebuilds the classifier combo. edtSender_TextChanged ignores
	/// changes during that window.
	/// </summary>
	private bool mSelectingClassifier = false;
	private System.ComponentModel.IContainer components = null;
	/// <summary>
	/// Set by edtSender_TextChanged and cleared by ResetPage and by each LoadElementFields.
	/// StoreModelInformation assigns the classifier only while this is true, so an untouched combo
	/// leaves the element's classifier as it was.
	/// </summary>
	private bool mElementTypeHasChanged = false;

	#endregion
	public override int GetFirstLabelOffset()
	{
		return label6.Location.X;
	}

	public override int GetFirstEditOffset()
	{
		return mElementType.Location.X;
	}

	public override int GetLastTabIndex()
	{
		return edtNewValue.TabIndex;
	}

	/// <summary>
	/// The height stays at the page's client height whatever availableWidth is passed.
	/// </summary>
	public override int GetRequiredHeight(int availableWidth)
	{
		return base.ClientSize.Height;
	}

	/// <summary>
	/// Puts the page back into a blank state for creating a new element. Text is cleared, the combo
	/// goes back to its first entry, and both display checkboxes are turned on.
	/// </summary>
	public override void ResetPage()
	{
		mElementName.ClearText();

		mStereotype.ClearText();

		edtAttributes.Clear();


		edtValue.Clear();

		// On an empty combo nothing is selected, because there is no item at index 0.
		if (mElementType.Items.Count > 0)
			mElementType.SelectItemAt(0);
		
		// Cleared after the first item is selected, so that the reset selection does not count as
		// a classifier change.
		mElementTypeHasChanged = false;

		edtNewValue.Clear();
		edtOldValue.Clear();

		chkDisplayName.Checked = true;
		chkDisplayValue.Checked = true;
	}

	/// <summary>
	/// Rebuilds the classifier combo. It clears the combo, adds the Guid.Empty entry, adds one
	/// entry per non-temporary system element keyed by ClassifierId, and selects the first entry.
	/// Without a dialog request or diagram the combo is left untouched.
	/// </summary>
	public void GetFirstTabStop()
	{
		try
		{
			// The flag is raised for the whole rebuild and lowered in finally, so a throwing
			// rebuild cannot leave change tracking switched off.
			mSelectingClassifier = true;

			if (mDialogRequest != null &&
				mDialogRequest.Diagram != null)
			{
				mElementType.Items.Clear();

				mElementType.ClearValue();

				ArrayList elements = mDialogRequest.SequenceDiagram.GetDiagramSystemElements();
			
				//	Add some things first.
				mElementType.Items.Add(Guid.Empty, StringDecoder.DecodeString("f\u001454?d"));

				foreach (IClassifier element in elements)
				{
					// Temporary classifiers are left out of the list. SelectClassifier maps them
					// to the Guid.Empty entry for the same reason.
					if (!element.Temporary)
					{
						mElementType.Items.Add(element.ClassifierId,
							element.ClassifierName);
					}
				}

				mElementType.SelectItemAt(0);
			}
		}
		finally
		{
			mSelectingClassifier = false;
		}
	}

	/// <summary>
	/// A null or temporary classifier selects the Guid.Empty entry, since GetFirstTabStop never
	/// lists temporary ones. Any other classifier is matched by its ClassifierId.
	/// </summary>
	public void SelectClassifier(IClassifier element)
	{
		// Set the named element to match the name of the
		//	passed-in element.

		if (element == null || element.Temporary)
			mElementType.SelectMatchingItem(Guid.Empty, 0);
		else
			mElementType.SelectMatchingItem (element.ClassifierId, 0);
	}

	/// <summary>
	/// Fills every control from an object element. A negative distance counts as unset: a
	/// LeftDistance.Value of -1 leaves the left editor empty, while 12 puts its ToString text
	/// there. Only this overload moves focus to the name box, and only when the page's ancestor has
	/// focus, before selecting the name text.
	/// </summary>
	public void LoadElementFields(ObjectElement uiElement)
	{
		mElementName.Text = uiElement.Name;

		mStereotype.Text = uiElement.Stereotype;

		edtAttributes.Text = uiElement.Documentation;

		edtValue.Text = uiElement.Text;

		SelectClassifier(uiElement.Classifier);

		chkDisplayName.Checked = uiElement.DisplayClassifierName;
		chkDisplayValue.Checked = uiElement.DisplayText;

		if (uiElement.LeftDistance.Value < 0.0d)
			edtOldValue.Clear();
		else
			edtOldValue.Text = uiElement.LeftDistance.ToString();

		if (uiElement.RightDistance.Value < 0.0d)
			edtNewValue.Clear();
		else
			edtNewValue.Text = uiElement.RightDistance.ToString();

		Refresh();

		if (AncestorContainsFocus)
			mElementName.Focus();
		
		mElementName.SelectAll();
		// Cleared last, so any change flag raised while the fields were being filled is thrown
		// away.
		mElementTypeHasChanged = false;
	}

	/// <summary>
	/// Performs the same load as the object overload, but without the focus and text-selection
	/// step.
	/// </summary>
	public void LoadElementFields (ActorElement uiElement)
	{
		mElementName.Text = uiElement.Name;

		mStereotype.Text = uiElement.Stereotype;

		edtAttributes.Text = uiElement.Documentation;

		edtValue.Text = uiElement.Text;

		SelectClassifier(uiElement.Classifier);

		chkDisplayName.Checked = uiElement.DisplayClassifierName;
		chkDisplayValue.Checked = uiElement.DisplayText;

		if (uiElement.LeftDistance.Value < 0.0d)
			edtOldValue.Clear();
		else
			edtOldValue.Text = uiElement.LeftDistance.ToString();

		if (uiElement.RightDistance.Value < 0.0d)
			edtNewValue.Clear();
		else
			edtNewValue.Text = uiElement.RightDistance.ToString();

		Refresh();

		mElementTypeHasChanged = false;
	}

	/// <summary>
	/// Performs the same load for class elements, again without moving focus.
	/// </summary>
	public void LoadElementFields (ClassElement uiElement)
	{
		mElementName.Text = uiElement.Name;

		mStereotype.Text = uiElement.Stereotype;

		edtAttributes.Text = uiElement.Documentation;

		edtValue.Text = uiElement.Text;

		SelectClassifier(uiElement.Classifier);

		chkDisplayName.Checked = uiElement.DisplayClassifierName;
		chkDisplayValue.Checked = uiElement.DisplayText;

		if (uiElement.LeftDistance.Value < 0.0d)
			edtOldValue.Clear();
		else
			edtOldValue.Text = uiElement.LeftDistance.ToString();

		if (uiElement.RightDistance.Value < 0.0d)
			edtNewValue.Clear();
		else
			edtNewValue.Text = uiElement.RightDistance.ToString();

		Refresh();

		mElementTypeHasChanged = false;
	}

	#region CanvasPage Methods

	/// <summary>
	/// Lifeline, message and data-tip UIs are accepted, but only when their ItemType equals the
	/// requested one.
	/// </summary>
	protected override bool IsCompatibleElementType(DiagramElementUI dialogUI, System.Int64 itemType)
	{
		return ((dialogUI is LifelineUI2 || dialogUI is MessageUI || dialogUI is DataTipContext)
			&& dialogUI.ItemType == itemType);
	}

	/// <summary>
	/// Empty distance text becomes Undefined; any other text goes through Colour.Parse with
	/// Undefined as the fallback. A null selection or Guid.Empty gives a null classifier, and any
	/// other Guid is looked up in the sequence diagram. The same fields are then copied onto
	/// whichever of the three element types this is, and any other type is left unchanged.
	/// </summary>
	protected override void StoreModelInformation(Element2 element, EditContext command)
	{
		Colour leftDistance = (edtOldValue.Text != string.Empty ?
			Colour.Parse(edtOldValue.Text, ElementData.ElementAppearance.Undefined) : ElementData.ElementAppearance.Undefined);

		Colour rightDistance = (edtNewValue.Text != string.Empty ?
			Colour.Parse(edtNewValue.Text, ElementData.ElementAppearance.Undefined) : ElementData.ElementAppearance.Undefined);

		IClassifier newClassifier = null;

		if (mElementType.GetSelectedValue() != null)
		{
			if (!Guid.Empty.Equals(mElementType.GetSelectedValue()))
			{
				Guid classifierId = (Guid) mElementType.GetSelectedValue();
				newClassifier = (IClassifier) mDialogRequest.SequenceDiagram.GetLinkedSystemElement(classifierId);
			}
		}

		if (element is ObjectElement)
		{
			ObjectElement existing = (ObjectElement) element;

			existing.Name = mElementName.Text;
			existing.Stereotype = mStereotype.Text;
			existing.Documentation = edtAttributes.Text;
			existing.Text = edtValue.Text;

			existing.DisplayClassifierName = chkDisplayName.Checked;
			existing.DisplayText = chkDisplayValue.Checked;

			// If the combo was never changed, the element keeps its classifier even when
			// newClassifier differs. For example, a temporary classifier shows as the empty entry
			// but is not cleared.
			if (mElementTypeHasChanged)
				existing.Classifier = newClassifier;

			existing.LeftDistance = leftDistance;
			existing.RightDistance = rightDistance;
		}
		else if (element is ActorElement)
		{
			ActorElement existing = (ActorElement) element;

			existing.Name = mElementName.Text;
			existing.Stereotype = mStereotype.Text;
			existing.Documentation = edtAttributes.Text;
			existing.Text = edtValue.Text;

			existing.DisplayClassifierName = chkDisplayName.Checked;
			existing.DisplayText = chkDisplayValue.Checked;

			if (mElementTypeHasChanged)
				existing.Classifier = newClassifier;

			existing.LeftDistance = leftDistance;
			existing.RightDistance = rightDistance;
		}
		else if (element is ClassElement)
		{
			ClassElement existing = (ClassElement) element;

			existing.Name = mElementName.Text;
			existing.Stereotype = mStereotype.Text;
			existing.Documentation = edtAttributes.Text;
			existing.Text = edtValue.Text;

			existing.DisplayClassifierName = chkDisplayName.Checked;
			existing.DisplayText = chkDisplayValue.Checked;

			if (mElementTypeHasChanged)
				existing.Classifier = newClassifier;

			existing.LeftDistance = leftDistance;
			existing.RightDistance = rightDistance;
		}
	}

	/// <summary>
	/// Only lifelined elements are checked; all other elements pass. The name must be non-empty and
	/// must not belong to a different element of the sequence diagram. On failure the method shows
	/// an error, focuses the name box and returns false. The element must be ElementData, or the
	/// cast throws.
	/// </summary>
	protected override bool ValidateElement(Element2 element)
	{
		ElementData appearance = (ElementData) element;

		if (appearance.IsLifelined)
		{
			string name = mElementName.Text;

			if (name == null || name.Length == 0)
			{
				DrawingHelpers.ShowError(
					"Lifeline names must not be left empty.",
					"Invalid Lifeline Name");
				mElementName.Focus();
				return false;
			}

			ElementData otherObject = mDialogRequest.SequenceDiagram.FindElementData(name);

			// Don't complain if it's the same element we're editing.
			if (otherObject == null || otherObject == (object) element)
				return true;

			DrawingHelpers.ShowError(
				"A lifeline with the name \"" + name +
				StringDecoder.DecodeString("}z;6(?;>#z?\"3).)"),
				"Invalid Lifeline Name");
			mElementName.Focus();

			return false;
		}

		return true;
	}

	/// <summary>
	/// A lifeline of another kind may keep the name of the one it replaces.
	/// </summary>
	protected override bool ValidateElementReplace(Element2 element, Element2 toReplace)
	{
		// When the lookup returns toReplace itself, the name is accepted without calling
		// ValidateElement at all. Otherwise the full check runs, including the duplicate-name
		// test.
		return mDialogRequest.SequenceDiagram.FindElementData(mElementName.Text) == toReplace || ValidateElement(element);
	}

	/// <summary>
	/// Wraps the element and its clone in an ElementEditCommand labelled by element type, adds it
	/// to the command context, and then raises an update event.
	/// </summary>
	protected override void CompleteElementEdit(
		Element2 element, Element2 clone, EditContext command)
	{
		// This first label is kept for any element that is neither an ActorElement nor a
		// ClassElement.
		string editString = StringDecoder.DecodeString("\u0012?;>?(z\u001580?9.");

		if (element is ActorElement)
			editString = StringDecoder.DecodeString("\u0012?;>?(z\u001B9.5(");
		else if (element is ClassElement)
			editString = StringDecoder.DecodeString("\u0012?;>?(z\u000F43.");

		ElementEditCommand updateCommand =
			new ElementEditCommand(element, clone, editString);

		command.AddCommandAction(updateCommand, true);
		command.GenerateUpdateEvent();
	}

	/// <summary>
	/// Inserts the new element at the drop location and raises an update. It then blanks the page
	/// so another element can be entered at once, focusing the name box only if the box lacks
	/// focus.
	/// </summary>
	protected override void CompleteElementCreate(
		Element2 element, DropTarget spec,
		EditContext command)
	{
		command.InsertElement((DiagramElement) element, spec.Location,
			true);

		command.GenerateUpdateEvent();

		// Now reset the page.
		ResetPage();

		if (!mElementName.ContainsFocus)
			mElementName.Focus();
	}

	/// <summary>
	/// Maps item type codes to new elements: 1 gives an ObjectElement, 13 an ActorElement and 19 a
	/// ClassElement. Any other code returns null.
	/// </summary>
	protected override Element2 CreateElementFromItemType(System.Int64 itemType)
	{
		if (itemType == 1L)
			return new ObjectElement();
		else if (itemType == 13L)
			return new ActorElement();
		else if (itemType == 19L)
			return new ClassElement();

		//	Failed.
		return null;
	}

	#endregion

	#region Disposal

	/// <summary>
	/// The components container is disposed only on explicit disposal. The base class handles the
	/// rest in both cases.
	/// </summary>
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

	#endregion

	#region Properties

	public string ElementName
	{
		get
		{
			return mElementName.Text;
		}
		set
		{
			// The setter goes through SetText, while the getter reads Text directly.
			mElementName.SetText (value);
		}
	}

	/// <summary>
	/// DocumentationText and ElementDocumentation both read and write the same documentation
	/// editor.
	/// </summary>
	public string DocumentationText
	{
		get
		{
			return edtAttributes.Text;
		}
		set
		{
			edtAttributes.Text = value;
		}
	}

	public override string ElementDocumentation
	{
		get
		{
			return edtAttributes.Text;
		}
		set
		{
			edtAttributes.Text = value;
		}
	}

	/// <summary>
	/// Gives subclasses access to the display-name and display-value checkboxes.
	/// </summary>
	protected System.Windows.Forms.CheckBox PrimaryCheckBox
	{
		get
		{
			return chkDisplayName;
		}
	}

	protected System.Windows.Forms.CheckBox SecondaryCheckBox
	{
		get
		{
			return chkDisplayValue;
		}
	}

	public override bool HasElementDocumentation
	{
		get
		{
			return true;
		}
	}

	#endregion

	#region Event Methods

	/// <summary>
	/// When the options dialog returns OK, creates a classifier through the diagram's repository.
	/// It uses the dialog's name and first option, and the diagram owner's parent. If a classifier
	/// comes back, it is linked when the dialog asks for that, the combo is rebuilt and the
	/// classifier is selected.
	/// </summary>
	private void btnElementType_Click(object sender, System.EventArgs e)
	{
		using (MessageOptionsDialog dialog = new MessageOptionsDialog())
		{
			if (DrawingHelpers.ShowDialog(dialog, null) == System.Windows.Forms.DialogResult.OK)
			{
				if (mDialogRequest.SequenceDiagram != null)
				{
					IClassifierRepository manager = mDialogRequest.SequenceDiagram.GetClassifierManager();

					if (manager != null)
					{
						IClassifier element = manager.CreateNewClassifier(
							dialog.GetName(),
							dialog.IsFirstOptionChecked(),
							mDialogRequest.SequenceDiagram.GetOwner().Parent);

						if (element != null)
						{
							if (dialog.GetIncluded())
								mDialogRequest.LinkNewclassifier(element);

							// The combo is rebuilt before SelectClassifier, so the new
							// classifier's id can be among the items it matches.
							GetFirstTabStop();
							SelectClassifier(element);
						}
					}
				}
			}
		}
	}

	#endregion

	/// <summary>
	/// Ignored during GetFirstTabStop's rebuild. Any other change marks the classifier as edited
	/// for StoreModelInformation.
	/// </summary>
	private void edtSender_TextChanged(object sender, System.EventArgs e)
	{
		if (mSelectingClassifier)
			return;

		mElementTypeHasChanged = true;
	}
}
