/// <summary>
/// The page's combo editors for the lifelines and names it offers, and the diagram view it edits
/// in (which knows the header's lifelines and the classifiers).
/// </summary>
public partial class LifelineEditPage
{
	private OptionComboEditor NameEditor;
	private OptionComboEditor SourceEditor;
	private DiagramView2 _Diagram;

	/// <summary>
	/// Creates the page's combo editors (before the page is shown).
	/// </summary>
	protected void CreateComboEditors()
	{
		if (NameEditor != null)
			return;
		NameEditor = new OptionComboEditor();
		NameEditor.Name = "NameEditor";
		NameEditor.Location = new System.Drawing.Point(108, 8);
		NameEditor.Width = 200;
		Controls.Add(NameEditor);
		SourceEditor = new OptionComboEditor();
		SourceEditor.Name = "SourceEditor";
		SourceEditor.Location = new System.Drawing.Point(108, 36);
		SourceEditor.Width = 200;
		Controls.Add(SourceEditor);
	}

	/// <summary>
	/// The diagram view the page edits the elements of.
	/// </summary>
	public DiagramView2 DiagramView
	{
		get {return _Diagram;}
		set
		{
			_Diagram = value;
			CreateComboEditors();
		}
	}
}
