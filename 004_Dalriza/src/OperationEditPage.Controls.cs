/// <summary>
/// The page's combo editors for the lifelines and names it offers, and the diagram view it edits
/// in (which knows the header's lifelines and the classifiers).
/// </summary>
public partial class OperationEditPage
{
	private OptionComboEditor sourceEditorBox;
	private OptionComboEditor blockTextEditorBox;
	private DiagramView2 diagram;

	/// <summary>
	/// Creates the page's combo editors (before the page is shown).
	/// </summary>
	protected void CreateComboEditors()
	{
		if (sourceEditorBox != null)
			return;
		sourceEditorBox = new OptionComboEditor();
		sourceEditorBox.Name = "sourceEditorBox";
		sourceEditorBox.Location = new System.Drawing.Point(108, 8);
		sourceEditorBox.Width = 200;
		Controls.Add(sourceEditorBox);
		blockTextEditorBox = new OptionComboEditor();
		blockTextEditorBox.Name = "blockTextEditorBox";
		blockTextEditorBox.Location = new System.Drawing.Point(108, 36);
		blockTextEditorBox.Width = 200;
		Controls.Add(blockTextEditorBox);
	}

	/// <summary>
	/// The diagram view the page edits the elements of.
	/// </summary>
	public DiagramView2 DiagramView
	{
		get {return diagram;}
		set
		{
			diagram = value;
			CreateComboEditors();
		}
	}
}
