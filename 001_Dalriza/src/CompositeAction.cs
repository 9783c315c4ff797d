using System;
using System.Collections;
using Dalriza;

/// <summary>
/// Groups several actions so they execute, undo and redo together.
/// </summary>
public class CompositeAction : ActionBase
{
	private ArrayList actions = new StrictArrayList(typeof(DataChangeSet));

	public CompositeAction()
	{
	}

	public CompositeAction(string name) : base(name)
	{
	}

	public override DataChangeSet GetAction(Type type)
	{
		DataChangeSet found = base.GetAction(type);
		if(found == null)
		{
			foreach(DataChangeSet action in actions)
			{
				found = action.GetAction(type);
				if(found != null)
				{
					break;
				}
			}
		}
		return found;
	}

	public virtual void AddAction(DataChangeSet action)
	{
		if(action != null)
		{
			actions.Add(action);
		}
	}

	public virtual void InsertAtHead(DataChangeSet action)
	{
		if(action != null)
		{
			actions.Insert(0, action);
		}
	}

	public override void Execute()
	{
		foreach(DataChangeSet action in actions)
		{
			action.Execute();
		}
	}

	public override bool CanUndo()
	{
		foreach(DataChangeSet action in actions)
		{
			if(!action.CanUndo())
			{
				return false;
			}
		}
		return true;
	}

	// undo in reverse order
	public override bool Undo()
	{
		bool result = false;
		if(CanUndo())
		{
			result = true;
			for(int i = actions.Count - 1; i >= 0; i--)
			{
				DataChangeSet action = (DataChangeSet)actions[i];
				if(!action.Undo())
				{
					result = false;
				}
			}
		}
		return result;
	}

	public override bool CanRedo()
	{
		foreach(DataChangeSet action in actions)
		{
			if(!action.CanRedo())
			{
				return false;
			}
		}
		return true;
	}

	public override bool Redo()
	{
		bool result = false;
		if(CanRedo())
		{
			result = true;
			foreach(DataChangeSet action in actions)
			{
				if(!action.Redo())
				{
					result = false;
				}
			}
		}
		return result;
	}

	public virtual int Count
	{
		get { return actions.Count; }
	}
}
