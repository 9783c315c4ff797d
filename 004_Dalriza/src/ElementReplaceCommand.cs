using Dalriza.SDB;

/// <summary>
/// Undoable replacement of an element by another in its container (an edit that changes the
/// element's kind): undo puts the old element back in the new one's place, redo the new one again.
/// </summary>
public class ElementReplaceCommand : ActionBase
{
	private DiagramElement m_container;
	private DiagramElement m_oldElement;
	private DiagramElement m_newElement;

	public ElementReplaceCommand(DiagramElement container, DiagramElement oldElement, DiagramElement newElement, string name) : base(name)
	{
		m_container = container;
		m_oldElement = oldElement;
		m_newElement = newElement;
	}

	public override bool CanUndo()
	{
		return m_container != null;
	}

	public override bool Undo()
	{
		m_container.ReplaceElement(m_newElement, m_oldElement);
		// One step: the undo manager goes on undoing (redoing) while a step returns true.
		return false;
	}

	public override bool CanRedo()
	{
		return m_container != null;
	}

	public override bool Redo()
	{
		m_container.ReplaceElement(m_oldElement, m_newElement);
		return false;
	}
}
