using System.Collections;

/// <summary>
/// The documentation of the diagram's body: a note for each shown element that has some, in the
/// order the body shows them.
/// </summary>
public partial class BodyElementUI
{
	public ArrayList GetBodyDocumentation()
	{
		ArrayList notes = new ArrayList();
		foreach (DiagramElementUI elementUI in SubElementUIs)
		{
			Element2 element = elementUI.Element;
			if (element != null && element.HasDocumentation)
				notes.Add(new BodyDocumentationNote(element.GetElementName(), element.Documentation));
		}
		return notes;
	}
}
