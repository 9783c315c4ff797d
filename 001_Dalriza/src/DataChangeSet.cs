/// <summary>
/// A step that can be executed, undone and redone (the undo manager keeps them).
/// </summary>
public interface DataChangeSet
{
	void Execute();
	bool CanUndo();
	bool Undo();
	bool CanRedo();
	bool Redo();
	string GetName();
	bool Matches(System.Type type);
	DataChangeSet GetAction(System.Type type);
	long ActionLevel { get; set; }
	object Tag { get; set; }
}
