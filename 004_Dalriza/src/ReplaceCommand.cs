/// <summary>
/// Undoable replacement that search and replace made in an element: undo puts back the text it replaced.
/// </summary>
public class ReplaceCommand : ActionBase
{
	private ReplaceMatch m_match;

	/// <param name="match">The replaced match.</param>
	public ReplaceCommand(ReplaceMatch match, string name) : base(name)
	{
		m_match = match;
	}

	public override bool CanUndo()
	{
		return m_match != null;
	}

	public override bool Undo()
	{
		m_match.UndoReplace();
		// One step: the undo manager goes on undoing while a step returns true.
		return false;
	}
}
