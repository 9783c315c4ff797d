using Dalriza.SDB;

/// <summary>
/// Undoable deletion of a body element: undo puts it back at its place and gives the elements
/// that depended on it their state back; redo deletes it again.
/// </summary>
public class DeleteCommand : ActionBase
{
	private ModelNode m_document;
	private DiagramElement m_element;
	private int m_location;
	private object m_dependencies;

	public DeleteCommand(ModelNode document, DiagramElement element, int location, object dependencies, long level, string name) : base(name)
	{
		m_document = document;
		m_element = element;
		m_location = location;
		m_dependencies = dependencies;
		ActionLevel = level;
	}

	public DiagramElement Element
	{
		get {return m_element;}
	}

	private SequenceBody Body
	{
		get {return m_document == null || m_document.Content == null ? null : m_document.Content.Body;}
	}

	public override bool CanUndo()
	{
		return Body != null;
	}

	public override bool Undo()
	{
		SequenceBody body = Body;
		if (body == null)
			return false;
		body.InsertElementAtLocation(m_location, m_element);
		body.RestoreDeleteDependencies(m_element, m_dependencies);
		// One step: the undo manager goes on undoing (redoing) while a step returns true.
		return false;
	}

	public override bool CanRedo()
	{
		return Body != null;
	}

	public override bool Redo()
	{
		SequenceBody body = Body;
		if (body == null)
			return false;
		bool deleted = false;
		// A move's delete (recorded with no dependencies) breaks none: a note anchored to the element keeps it.
		m_dependencies = body.DeleteElement(m_element, ref deleted, m_dependencies != null);
		return false;
	}
}
