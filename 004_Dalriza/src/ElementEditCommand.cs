/// <summary>
/// Undoable change of an element's content through its edit page: it keeps the element's state
/// from before the edit; undo and redo swap the element between that state and the edited one.
/// </summary>
public class ElementEditCommand : ActionBase
{
	private Element2 m_element;
	private Element2 m_otherState;

	/// <param name="element">The element that was edited.</param>
	/// <param name="previous">A copy of the element as it was before the edit.</param>
	public ElementEditCommand(Element2 element, Element2 previous, string name) : base(name)
	{
		m_element = element;
		m_otherState = previous;
	}

	public Element2 Element
	{
		get {return m_element;}
	}

	public override bool CanUndo()
	{
		return m_element != null && m_otherState != null;
	}

	public override bool Undo()
	{
		Swap();
		// One step: the undo manager goes on undoing (redoing) while a step returns true.
		return false;
	}

	public override bool CanRedo()
	{
		return CanUndo();
	}

	public override bool Redo()
	{
		Swap();
		return false;
	}

	private bool Swap()
	{
		if (!CanUndo())
			return false;
		Element2 current = m_element.SaveContents();
		m_element.Restore(m_otherState);
		m_element.SetDirty(Dalriza.SDB.ModelUpdateEventType.ContentChange);
		m_otherState = current;
		return true;
	}
}
