using System.Collections;
using Dalriza.SDB;

/// <summary>
/// Undoable insertion of a list of elements into a diagram's body at a drop target (a paste or a
/// drop). Undo takes them out again; redo puts them back at the same place.
/// </summary>
public class InsertCommand : ActionBase
{
	private EditContext m_source;
	private ModelNode m_target;
	private SequenceElementList m_elements;
	private DropTarget m_location;

	public InsertCommand(EditContext source, ModelNode target, SequenceElementList elements, DropTarget location, long level, string name) : base(name)
	{
		m_source = source;
		m_target = target;
		m_elements = elements.CreateCopy();
		m_location = location;
		ActionLevel = level;
	}

	public SequenceElementList Elements
	{
		get {return m_elements;}
	}

	public DropTarget Location
	{
		get {return m_location;}
	}

	private SequenceBody Body
	{
		get {return m_target == null || m_target.Content == null ? null : m_target.Content.Body;}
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
		foreach (DiagramElement element in m_elements.Elements)
		{
			bool deleted = false;
			body.DeleteElement(element, ref deleted, false);
		}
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
		int location = m_location.Location;
		foreach (DiagramElement element in m_elements.Elements)
		{
			body.InsertElementAtLocation(location, element);
			location += element.TotalInsertionPositions;
		}
		return false;
	}
}
