/// <summary>
/// The edit page of a double bar: its text.
/// </summary>
public class BarEditorPage : TextEditPage
{
	public BarEditorPage() : base(false)
	{
	}

	/// <summary>
	/// Shows the element in the page.
	/// </summary>
	public void Reload(BarElement element)
	{
		ShowText(element);
	}

	protected override bool Edits(Element2 element)
	{
		return element is BarElement;
	}

	protected override Element2 CreateElementFromItemType(long itemType)
	{
		return new BarElement();
	}
}
