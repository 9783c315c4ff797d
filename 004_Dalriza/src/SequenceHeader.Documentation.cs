using System.Collections;

/// <summary>
/// The documentation of the diagram's header: a name and text for each lifeline that has some.
/// </summary>
public partial class SequenceHeader
{
	public void GetHeaderDocumentation(ArrayList documentation)
	{
		foreach (Element2 element in SubElements)
		{
			if (element.HasDocumentation)
				documentation.Add(new NameValuePair(element.GetElementName(), element.Documentation));
		}
	}
}
