/*
 * Edit panel for timer set, reset and signal elements. The source combo lists named lifelined
 * elements from the diagram header. The name combo lists the timer names of the classifier found
 * for the chosen source, and it is reloaded whenever the source changes or an element is loaded,
 * edited or created. Load methods copy a model into the controls, and StoreModelInformation writes
 * them back, resolving the source by name through the diagram. ValidateElement rejects elements
 * without a source, and the Complete methods record the change and register the timer name with
 * the source's classifier.
 */
using System;
using System.Windows.Forms;

public partial class TimerEditPanel : ElementEditorBase
{
	private Label nameLabel;
	private Label valueLabel;
	private TextBox valueTextBox;
	private Label documentationLabel;
	private TextBox documentationTextBox;
	private CheckBox optionCheckBox;
	private Label sourceLabel;
	private System.ComponentModel.Container components;

	public override int GetFirstLabelOffset()
	{
		return sourceLabel.Location.X;
	}

	public override int GetFirstEditOffset()
	{
		return sourceComboEditor.Location.X;
	}

	public override int GetLastTabIndex()
	{
		return optionCheckBox.TabIndex;
	}

	/// <summary>
	/// The width is ignored; the current client height is always reported.
	/// </summary>
	public override int GetRequiredHeight(int width)
	{
		return ClientSize.Height;
	}

	public override void ResetPage()
	{
		// Only the combos and the documentation are cleared. The value text and the option box
		// keep their contents.
		sourceComboEditor.Reset();
		nameComboEditor.Reset();
		documentationTextBox.Clear();
	}

	public void GetFirstTabStop()
	{
		// Without a view or header, the old source list is left as it is.
		if (diagramView != null && diagramView.HeaderUI != null)
		{
			sourceComboEditor.Items.Clear();
			sourceComboEditor.ClearValue();
			ElementUIList headerElements = diagramView.HeaderUI.GetAllLifelinedElements();
			// Only named elements get an index, so the indices have no gaps. For example, names A,
			// empty and B become entries 0 and 1.
			int index = 0;
			ElementUIList.ElementUIListEnumerator enumerator = headerElements.GetElementUIEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					ElementUI headerElement = enumerator.CurrentElementUI;
					string elementName = headerElement.GetElementName();
					if (elementName != null && elementName != string.Empty)
					{
						sourceComboEditor.Items.Add(index, elementName);
						index++;
					}
				}
			}
			finally
			{
				// The enumerator is disposed if it supports it, as a foreach loop would do.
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
		nameComboEditor.Items.Clear();
		nameComboEditor.ClearValue();
		if (diagramView != null)
		{
			// The classifier is looked up by the text now in the source combo, so that text must
			// be set before this runs.
			IClassifier classifier = diagramView.FindClassifier(sourceComboEditor.Text);
			if (classifier != null)
			{
				string[] timerNames = classifier.GetTimerNames();
				int index = 0;
				foreach (string timerName in timerNames)
				{
					nameComboEditor.Items.Add(index++, timerName);
				}
			}
		}
		// With no classifier or no timer names, a single entry is added at index 0, so the list is
		// never left empty.
		if (nameComboEditor.Items.Count == 0)
		{
			nameComboEditor.Items.Add(0, StringDecoder.DecodeString(""));
		}
	}

	public void LoadTimerSet(TimerSet timerSet)
	{
		if (timerSet != null)
		{
			nameComboEditor.Text = timerSet.Name;
			valueTextBox.Text = timerSet.Value;
			documentationTextBox.Text = timerSet.Documentation;
			// A timer without a source shows an empty source text.
			sourceComboEditor.Text = timerSet.Source != null ? timerSet.Source.GetElementName() : string.Empty;
			optionCheckBox.Checked = timerSet.IsOptionSet();
			// The source text is set first so that the name list is built for the loaded source.
			GetLastTabStop();
			if (AncestorContainsFocus)
			{
				sourceComboEditor.Focus();
			}
			// The focus moves only when an ancestor already holds it, but the source text is
			// always selected.
			sourceComboEditor.SelectAll();
		}
	}

	public void LoadTimerReset(TimerReset timerReset)
	{
		if (timerReset != null)
		{
			nameComboEditor.Text = timerReset.Name;
			documentationTextBox.Text = timerReset.Documentation;
			sourceComboEditor.Text = timerReset.Source != null ? timerReset.Source.GetElementName() : string.Empty;
			optionCheckBox.Checked = timerReset.IsOptionSet();
			GetLastTabStop();
			if (AncestorContainsFocus)
			{
				sourceComboEditor.Focus();
			}
			sourceComboEditor.SelectAll();
		}
	}

	public void LoadTimerSignal(TimerSignal timerSignal)
	{
		if (timerSignal != null)
		{
			nameComboEditor.Text = timerSignal.Name;
			documentationTextBox.Text = timerSignal.Documentation;
			sourceComboEditor.Text = timerSignal.Source != null ? timerSignal.Source.GetElementName() : string.Empty;
			optionCheckBox.Checked = timerSignal.IsOptionSet();
			GetLastTabStop();
			if (AncestorContainsFocus)
			{
				sourceComboEditor.Focus();
			}
			sourceComboEditor.SelectAll();
		}
	}

	public void HideValueFields()
	{
		valueTextBox.Visible = false;
		valueLabel.Visible = false;
		// The name combo is stretched to the hidden value box's right edge, taking over its space.
		nameComboEditor.Width = valueTextBox.Right - nameComboEditor.Left;
	}

	protected override bool IsCompatibleElementType(DiagramElementUI elementUI, long itemType)
	{
		// Any timer view is accepted, whatever the item type.
		return elementUI is TimerElementBase;
	}

	protected override void StoreModelInformation(Element2 element, EditContext context)
	{
		if (element is TimerSet)
		{
			TimerSet timerSet = (TimerSet)element;
			timerSet.Name = nameComboEditor.Text;
			timerSet.Value = valueTextBox.Text;
			timerSet.Documentation = documentationTextBox.Text;
			timerSet.SetOption(optionCheckBox.Checked);
			if (context.Diagram != null)
			{
				// The source is found by the name typed in the combo. Without a diagram it becomes
				// null, which ValidateElement then rejects.
				timerSet.Source = context.Diagram.FindElementData(sourceComboEditor.Text);
				return;
			}
			timerSet.Source = null;
			return;
		}
		// Only TimerSet has a value field. Reset and signal store the name, documentation, option
		// and source.
		if (element is TimerReset)
		{
			TimerReset timerReset = (TimerReset)element;
			timerReset.Name = nameComboEditor.Text;
			timerReset.Documentation = documentationTextBox.Text;
			timerReset.SetOption(optionCheckBox.Checked);
			if (context.Diagram != null)
			{
				timerReset.Source = context.Diagram.FindElementData(sourceComboEditor.Text);
				return;
			}
			timerReset.Source = null;
			return;
		}
		if (element is TimerSignal)
		{
			TimerSignal timerSignal = (TimerSignal)element;
			timerSignal.Name = nameComboEditor.Text;
			timerSignal.Documentation = documentationTextBox.Text;
			timerSignal.SetOption(optionCheckBox.Checked);
			if (context.Diagram != null)
			{
				timerSignal.Source = context.Diagram.FindElementData(sourceComboEditor.Text);
				return;
			}
			timerSignal.Source = null;
		}
	}

	protected override bool ValidateElement(Element2 element)
	{
		ElementData source = null;
		// Only EndpointElement2 elements can supply a source, so any other element fails
		// validation.
		EndpointElement2 endpoint = element as EndpointElement2;
		if (endpoint != null)
		{
			source = endpoint.Source;
		}
		if (source == null)
		{
			GenerateInvalidHeaderElementError(sourceComboEditor.Text);
			sourceComboEditor.Focus();
			sourceComboEditor.SelectAll();
			return false;
		}
		return true;
	}

	protected override void CompleteElementEdit(Element2 newElement, Element2 oldElement, EditContext context)
	{
		string commandName = string.Empty;
		// The command name depends on the timer type and stays empty for any other element.
		if (newElement is TimerSet)
		{
			commandName = StringDecoder.DecodeString("\u000E37?(z\t.;(.");
			TimerSet timerSet = (TimerSet)newElement;
			RegisterTimerName(timerSet.Source, timerSet.Name);
		}
		else if (newElement is TimerReset)
		{
			commandName = StringDecoder.DecodeString("\u000E37?(z\t.5*");
			TimerReset timerReset = (TimerReset)newElement;
			RegisterTimerName(timerReset.Source, timerReset.Name);
		}
		else if (newElement is TimerSignal)
		{
			commandName = StringDecoder.DecodeString("");
			TimerSignal timerSignal = (TimerSignal)newElement;
			RegisterTimerName(timerSignal.Source, timerSignal.Name);
		}
		// The command holds both the new and the old element and is handed to the context's
		// command list.
		ElementEditCommand command = new ElementEditCommand(newElement, oldElement, commandName);
		context.AddCommandAction(command, true);
		context.GenerateUpdateEvent();
		// Reloads the name list so that a newly registered timer name shows up.
		GetLastTabStop();
	}

	protected override void CompleteElementCreate(Element2 element, DropTarget dropTarget, EditContext context)
	{
		// The element is placed at the drop location before its name is registered.
		context.InsertElement((DiagramElement)element, dropTarget.Location, true);
		if (element is TimerSet)
		{
			TimerSet timerSet = (TimerSet)element;
			RegisterTimerName(timerSet.Source, timerSet.Name);
		}
		else if (element is TimerReset)
		{
			TimerReset timerReset = (TimerReset)element;
			RegisterTimerName(timerReset.Source, timerReset.Name);
		}
		else if (element is TimerSignal)
		{
			TimerSignal timerSignal = (TimerSignal)element;
			RegisterTimerName(timerSignal.Source, timerSignal.Name);
		}
		// Inputs are cleared for the next entry, and the focus returns to the source combo.
		sourceComboEditor.Reset();
		nameComboEditor.Reset();
		documentationTextBox.Clear();
		if (!sourceComboEditor.ContainsFocus)
		{
			sourceComboEditor.Focus();
		}
		context.GenerateUpdateEvent();
		GetLastTabStop();
	}

	private void RegisterTimerName(ElementData source, string timerName)
	{
		// Empty or null names and sources without a classifier are skipped.
		if (source.Classifier != null && timerName != null && timerName.Length > 0)
		{
			source.Classifier.AddTimerName(timerName);
		}
	}

	protected override Element2 CreateElementFromItemType(long itemType)
	{
		// Item types 22, 23 and 24 give set, reset and signal, the same codes the timer views
		// report. Any other code gives null.
		if (itemType == 22L)
		{
			return new TimerSet();
		}
		if (itemType == 23L)
		{
			return new TimerReset();
		}
		if (itemType == 24L)
		{
			return new TimerSignal();
		}
		return null;
	}

	protected override void Dispose(bool disposing)
	{
		if (disposing && components != null)
		{
			components.Dispose();
		}
		base.Dispose(disposing);
	}

	protected override void SetSourceEditor(string sourceName)
	{
		sourceComboEditor.Text = sourceName;
		// The source text is always set, but focus and selection change only when an ancestor
		// holds the focus.
		if (AncestorContainsFocus)
		{
			sourceComboEditor.Focus();
			sourceComboEditor.SelectAll();
		}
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
			return documentationTextBox.Text;
		}
		set
		{
			documentationTextBox.Text = value;
		}
	}

	private void OnSourceChanged(object sender, EventArgs e)
	{
		// Reloads the timer names for the newly chosen source.
		GetLastTabStop();
	}
}
