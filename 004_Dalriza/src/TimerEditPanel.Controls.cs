/// <summary>
/// The page's combo editors for the lifelines and names it offers, and the diagram view it edits
/// in (which knows the header's lifelines and the classifiers).
/// </summary>
public partial class TimerEditPanel
{
	private OptionComboEditor sourceComboEditor;
	private OptionComboEditor nameComboEditor;
	private DiagramView2 diagramView;

	/// <summary>
	/// Creates the page's combo editors (before the page is shown).
	/// </summary>
	protected void CreateComboEditors()
	{
		if (sourceComboEditor != null)
			return;
		sourceComboEditor = new OptionComboEditor();
		sourceComboEditor.Name = "sourceComboEditor";
		sourceComboEditor.Location = new System.Drawing.Point(64, 8);
		sourceComboEditor.Width = 200;
		Controls.Add(sourceComboEditor);
		nameComboEditor = new OptionComboEditor();
		nameComboEditor.Name = "nameComboEditor";
		nameComboEditor.Location = new System.Drawing.Point(64, 36);
		nameComboEditor.Width = 200;
		Controls.Add(nameComboEditor);
	}

	/// <summary>
	/// The diagram view the page edits the elements of.
	/// </summary>
	public DiagramView2 DiagramView
	{
		get {return diagramView;}
		set
		{
			diagramView = value;
			CreateComboEditors();
		}
	}
}
