/// <summary>
/// The edit page of a note, in the flow or free: its text.
/// </summary>
public class NoteInputForm : TextEditPage
{
	public NoteInputForm() : base(true)
	{
	}

	/// <summary>
	/// Shows the element in the page.
	/// </summary>
	public void SetData(ElementBase element)
	{
		ShowText(element);
	}

	protected override bool Edits(Element2 element)
	{
		return element is NoteElement2 || element is FreeNote;
	}

	protected override Element2 CreateElementFromItemType(long itemType)
	{
		return new NoteElement2();
	}
}
