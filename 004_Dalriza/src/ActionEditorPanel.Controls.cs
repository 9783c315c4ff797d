/// <summary>
/// The page's combo editors for the lifelines and names it offers, and the diagram view it edits
/// in (which knows the header's lifelines and the classifiers).
/// </summary>
public partial class ActionEditorPanel
{
	private OptionComboEditor sourceEdit;
	private OptionComboEditor destinationEdit;
	private DiagramView2 diagramUI;

	/// <summary>
	/// Creates the page's combo editors (before the page is shown).
	/// </summary>
	protected void CreateComboEditors()
	{
		if (sourceEdit != null)
			return;
		sourceEdit = new OptionComboEditor();
		sourceEdit.Name = "sourceEdit";
		sourceEdit.Location = new System.Drawing.Point(108, 8);
		sourceEdit.Width = 200;
		Controls.Add(sourceEdit);
		sourceEdit.SelectionChanged += new System.EventHandler(SourceEdit_ValueChanged);
		destinationEdit = new OptionComboEditor();
		destinationEdit.Name = "destinationEdit";
		destinationEdit.Location = new System.Drawing.Point(108, 36);
		destinationEdit.Width = 200;
		Controls.Add(destinationEdit);
	}

	/// <summary>
	/// The diagram view the page edits the elements of.
	/// </summary>
	public DiagramView2 DiagramView
	{
		get {return diagramUI;}
		set
		{
			diagramUI = value;
			CreateComboEditors();
		}
	}
}
