/// <summary>
/// The edit page of a note: its text.
/// </summary>
public class NoteInputForm : TextEditPage
{
	public NoteInputForm() : base(true)
	{
	}

	/// <summary>
	/// Shows the element in the page.
	/// </summary>
	public void SetData(NoteElement2 element)
	{
		ShowText(element);
	}

	protected override bool Edits(Element2 element)
	{
		return element is NoteElement2;
	}

	protected override Element2 CreateElementFromItemType(long itemType)
	{
		return new NoteElement2();
	}
}
