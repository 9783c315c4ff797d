/// <summary>
/// The page's combo editors for the lifelines and names it offers, and the diagram view it edits
/// in (which knows the header's lifelines and the classifiers).
/// </summary>
public partial class MessagePropertiesPage
{
	private OptionComboEditor sourceBox;
	private OptionComboEditor destinationBox;
	private OptionComboEditor nameBox;
	private OptionComboEditor attributesBox;
	private DiagramView2 gEditForm;

	/// <summary>
	/// Creates the page's combo editors (before the page is shown).
	/// </summary>
	protected void CreateComboEditors()
	{
		if (sourceBox != null)
			return;
		sourceBox = new OptionComboEditor();
		sourceBox.Name = "sourceBox";
		sourceBox.Location = new System.Drawing.Point(88, 8);
		sourceBox.Width = 200;
		Controls.Add(sourceBox);
		destinationBox = new OptionComboEditor();
		destinationBox.Name = "destinationBox";
		destinationBox.Location = new System.Drawing.Point(88, 36);
		destinationBox.Width = 200;
		Controls.Add(destinationBox);
		sourceBox.SelectedIndexChanged += new System.EventHandler(sourceBox_SelectedIndexChanged);
		sourceBox.TextChanged += new System.EventHandler(sourceBox_TextChanged);
		destinationBox.SelectedIndexChanged += new System.EventHandler(destinationBox_SelectedIndexChanged);
		destinationBox.TextChanged += new System.EventHandler(destinationBox_TextChanged);
		nameBox = new OptionComboEditor();
		nameBox.Name = "nameBox";
		nameBox.Location = new System.Drawing.Point(88, 64);
		nameBox.Width = 200;
		Controls.Add(nameBox);
		attributesBox = new OptionComboEditor();
		attributesBox.Name = "attributesBox";
		attributesBox.Location = new System.Drawing.Point(88, 92);
		attributesBox.Width = 200;
		Controls.Add(attributesBox);
	}

	/// <summary>
	/// The diagram view the page edits the elements of.
	/// </summary>
	public DiagramView2 DiagramView
	{
		get {return gEditForm;}
		set
		{
			gEditForm = value;
			CreateComboEditors();
		}
	}
}
