/// <summary>
/// What an editor window works on: the edited entity, and whether it is shown as a diagram.
/// </summary>
public class EditorContext
{
	private object m_entity;
	private bool m_diagramState;

	public EditorContext(object entity)
	{
		m_entity = entity;
	}

	public object Entity
	{
		get {return m_entity;}
	}

	public bool DiagramState
	{
		get {return m_diagramState;}
		set {m_diagramState = value;}
	}
}
