using System.Collections;

/// <summary>
/// A model node that is edited in a window of its own (a diagram, a container): its windows
/// record the changes made in them for undo.
/// </summary>
public abstract class ModelElement : ModelNode
{
	/// <summary>
	/// Records a replacement that search and replace made in the element in the model's undo history.
	/// </summary>
	public void AddUndoReplaceAction(object replacement)
	{
		AddCommandAction(new ReplaceCommand((ReplaceMatch)replacement, "Replace"), true);
		SetDirty(Dalriza.SDB.ModelUpdateEventType.ContentChange);
	}

	public override bool CanOpen
	{
		get {return true;}
	}
}
