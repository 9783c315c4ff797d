/// <summary>
/// The lifeline page's stereotype editor and the diagram view it edits in.
/// </summary>
public partial class ElementEditorPage
{
	private OptionComboEditor mStereotype;
	private DiagramView2 mDialogRequest;

	/// <summary>
	/// The diagram view the page edits the lifelines of (its classifiers fill the type list).
	/// </summary>
	public DiagramView2 DiagramView
	{
		get {return mDialogRequest;}
		set
		{
			mDialogRequest = value;
			if (mStereotype == null)
			{
				mStereotype = new OptionComboEditor();
				mStereotype.Name = "mStereotype";
				mStereotype.Location = new System.Drawing.Point(8, 284);
				mStereotype.Width = 200;
				Controls.Add(mStereotype);
			}
			GetFirstTabStop();
		}
	}
}
