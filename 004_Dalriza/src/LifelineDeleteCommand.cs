using Dalriza.SDB;

/// <summary>
/// Undoable removal of a lifeline from the diagram's header: undo puts it back at its place
/// among the lifelines; redo removes it again.
/// </summary>
public class LifelineDeleteCommand : ActionBase
{
	private ModelNode m_document;
	private ElementData m_lifeline;
	private int m_index;

	public LifelineDeleteCommand(ModelNode document, ElementData lifeline, int index, string name) : base(name)
	{
		m_document = document;
		m_lifeline = lifeline;
		m_index = index;
	}

	public ElementData Lifeline
	{
		get {return m_lifeline;}
	}

	private SequenceHeader Header
	{
		get {return m_document == null || m_document.Content == null ? null : m_document.Content.Header;}
	}

	public override bool CanUndo()
	{
		return Header != null;
	}

	public override bool Undo()
	{
		SequenceHeader header = Header;
		if (header == null || header.SubElements.Contains(m_lifeline))
			return false;
		header.SubElements.Insert(System.Math.Min(m_index, header.SubElements.Count), m_lifeline);
		m_lifeline.Parent = header;
		header.SetDirty(ModelUpdateEventType.StructuralChange);
		// One step: the undo manager goes on undoing (redoing) while a step returns true.
		return false;
	}

	public override bool CanRedo()
	{
		return Header != null;
	}

	public override bool Redo()
	{
		SequenceHeader header = Header;
		if (header == null || !header.SubElements.Contains(m_lifeline))
			return false;
		header.RemoveElement(m_lifeline);
		return false;
	}
}

/// <summary>
/// Undoable insertion of a lifeline into the diagram's header: the removal turned round
/// (undo takes it out again, redo puts it back at its place).
/// </summary>
public class LifelineInsertCommand : LifelineDeleteCommand
{
	public LifelineInsertCommand(ModelNode document, ElementData lifeline, int index, string name) : base(document, lifeline, index, name)
	{
	}

	public override bool Undo()
	{
		return base.Redo();
	}

	public override bool Redo()
	{
		return base.Undo();
	}
}
