/// <summary>
/// The documentation of a scenario of a diagram's body: its title and text, as printed and
/// exported after the diagram.
/// </summary>
public class BodyDocumentationNote
{
	private string m_title;
	private string m_description;

	public BodyDocumentationNote(string title, string description)
	{
		m_title = title == null ? string.Empty : title;
		m_description = description == null ? string.Empty : description;
	}

	public string Title
	{
		get {return m_title;}
	}

	public string Description
	{
		get {return m_description;}
	}

	public string Name
	{
		get {return m_title;}
	}

	public string ElementName
	{
		get {return m_title;}
	}

	public string Value
	{
		get {return m_description;}
	}

	/// <summary>
	/// True for the documentation of an element (a scenario's brace), false for the body's own.
	/// </summary>
	public bool IsElementDocumentation()
	{
		return true;
	}

	public string DocumentationStatement
	{
		get {return m_description;}
	}
}
