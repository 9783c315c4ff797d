/// <summary>
/// The page's combo editors for the lifelines and names it offers, and the diagram view it edits
/// in (which knows the header's lifelines and the classifiers).
/// </summary>
public partial class MessageEditPage
{
	private OptionComboEditor FromEntityEditor;
	private OptionComboEditor Role1Combo;
	private DiagramView2 _Diagram;

	/// <summary>
	/// Creates the page's combo editors (before the page is shown).
	/// </summary>
	protected void CreateComboEditors()
	{
		if (FromEntityEditor != null)
			return;
		FromEntityEditor = new OptionComboEditor();
		FromEntityEditor.Name = "FromEntityEditor";
		FromEntityEditor.Location = new System.Drawing.Point(108, 8);
		FromEntityEditor.Width = 200;
		Controls.Add(FromEntityEditor);
		Role1Combo = new OptionComboEditor();
		Role1Combo.Name = "Role1Combo";
		Role1Combo.Location = new System.Drawing.Point(108, 36);
		Role1Combo.Width = 200;
		Controls.Add(Role1Combo);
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
