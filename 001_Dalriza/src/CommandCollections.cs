using System;
using System.Collections;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Dalriza.Command;
using Dalriza.Model;
using Dalriza.Model.Persistence;

public abstract class ActionBase : DataChangeSet
{
	protected string Name = null;
	protected long Level = 0;
	protected object TagData = null;

	public ActionBase()
	{
	}

	public ActionBase(string name)
	{
		Name = name;
	}

	virtual public void Execute()
	{
	}

	virtual public bool CanUndo()
	{
		return false;
	}

	virtual public bool Undo()
	{
		return false;
	}

	virtual public bool CanRedo()
	{
		return false;
	}

	virtual public bool Redo()
	{
		return false;
	}

	virtual public string GetName()
	{
		return Name;
	}

	virtual public bool Matches(Type type)
	{
		return type.IsAssignableFrom(this.GetType());
	}

	virtual public DataChangeSet GetAction(Type actionType)
	{
		if(actionType.IsAssignableFrom(this.GetType()))
		{
			return this;
		}

		return null;
	}

	virtual public long ActionLevel
	{
		get
		{
			return Level;
		}
		set
		{
			if(Level < value)
				Level = value;
		}
	}

	virtual public object Tag
	{
		get
		{
			return TagData;
		}
		set
		{
			TagData = value;
		}
	}
}

/// <summary>
/// Keeps the undo and redo stacks of actions.
/// </summary>
public sealed class UndoManager2
{
	private System.Collections.Stack m_undo = new System.Collections.Stack();
	private System.Collections.Stack m_redo = new System.Collections.Stack();

	private bool m_frozen = false;
	private int m_frozenUndoCount = 0;

	public UndoManager2()
	{
		BeginGrouping();
	}

	public void ResetAll()
	{
		ClearUndo();
		ClearRedo();
	}

	public void ClearUndo()
	{
		EndGrouping();
		m_undo.Clear();
	}

	public void ClearRedo()
	{
		if(m_frozen && (m_frozenUndoCount > m_undo.Count))
			EndGrouping();
		m_redo.Clear();
	}

	public void Record(DataChangeSet action)
	{
		long actionLevel = action.ActionLevel;

		if(action.CanUndo())
		{
			// Update all current actions to latest action level.
			foreach(DataChangeSet existAction in m_undo)
			{
				existAction.ActionLevel = actionLevel;
			}

			if(m_undo.Count > 0)
			{
				if(HasUndo == false)
					ClearUndo();
			}

			if(m_frozen && (m_frozenUndoCount > m_undo.Count))
				EndGrouping();
			
			m_undo.Push(action);
		}
		else
		{
			ClearUndo();
		}

		ClearRedo();
	}

	public DataChangeSet Undo()
	{
		DataChangeSet action = null;
		bool undone = false;

		do
		{
			undone = false;

			if(m_undo.Count > 0)
			{
				action = (DataChangeSet)m_undo.Pop();
				if(action.CanUndo())
				{
					undone = action.Undo();

					if(action.CanRedo())
					{
						long actionLevel = action.ActionLevel;
						foreach(DataChangeSet redoAction in m_redo)
							redoAction.ActionLevel = actionLevel;

						if(m_redo.Count > 0)
						{
							if(HasRedo == false) ClearRedo();
						}

						m_redo.Push(action);
					}
					else
					{
						ClearRedo();
					}
				}
				else
				{
					action = null;
					ClearUndo();
				}
			}
		}
		while(undone == true);

		return action;
	}

	public DataChangeSet Redo()
	{
		DataChangeSet action = null;
		bool redone = false;
		do
		{
			redone = false;
			if(m_redo.Count > 0)
			{
				action = (DataChangeSet)m_redo.Pop();
				if(action.CanRedo())
				{
					redone = action.Redo();
					if(action.CanUndo())
					{
						if(m_undo.Count > 0)
						{
							if(HasUndo == false) ClearUndo();
						}
						m_undo.Push(action);
					}
					else
					{
						ClearUndo();
					}
				}
				else
				{
					ClearRedo();
				}

			}
		}
		while(redone == true);

		return action;
	}

	public void SetActionLevel(long act)
	{
		foreach(DataChangeSet action in m_undo)
		{
			action.ActionLevel = act;
		}

		foreach(DataChangeSet action in m_redo)
		{
			action.ActionLevel = act;
		}
	}

	public DataChangeSet PopUntil(ActionFilter handler)
	{
		int stackCount = m_undo.Count;
		if(stackCount > 0)
		{
			DataChangeSet retAction = null;
			System.Collections.Stack tmpstack = new System.Collections.Stack();
			while(m_undo.Count > 0)
			{
				DataChangeSet curraction = (DataChangeSet)m_undo.Peek();
				if(handler(curraction))
				{
					retAction = curraction;
					break;
				}
				tmpstack.Push(m_undo.Pop());
			}

			while(tmpstack.Count > 0)
			{
				m_undo.Push(tmpstack.Pop());
			}

			if(retAction != null)
				RemoveAction(retAction);

			return retAction;
		}
		return null;
	}

	public void RemoveAction(DataChangeSet action)
	{
		if(m_undo.Contains(action) == true)
		{
			System.Collections.Stack tmpstack = new System.Collections.Stack();
			object curAction = null;

			while(curAction != (object)action)
			{
				curAction = m_undo.Pop();
				tmpstack.Push(curAction);
			}

			if((m_frozen == true) && (m_frozenUndoCount > m_undo.Count))
				--m_frozenUndoCount;

			if(tmpstack.Count > 0)
			{
				curAction = (DataChangeSet)tmpstack.Pop();
			}
			while(tmpstack.Count > 0)
			{
				m_undo.Push(tmpstack.Pop());
			}
		}
	}

	public void Group(int count, string name)
	{
		long actionLevel = long.MinValue;
		//	Aggregate actions
		if(count > 1)
		{
			// Make sure that if the action count needs to reduce that it reduces when the edit
			// place and frozen point are the same.
			if((m_frozen == true) && (m_frozenUndoCount >= m_undo.Count))
				m_frozenUndoCount -= count - 1;
			else if((m_frozen == true) && (m_frozenUndoCount > m_undo.Count - count))
				EndGrouping();

			CompositeAction aggregate = new CompositeAction(name);
			while((count > 0) && (m_undo.Count > 0))
			{
				DataChangeSet undoaction = (DataChangeSet)m_undo.Pop();
				aggregate.InsertAtHead(undoaction);
				actionLevel = Math.Max(actionLevel, undoaction.ActionLevel);
				--count;
			}
			aggregate.ActionLevel = actionLevel;
			m_undo.Push(aggregate);
		}
	}

	public void BeginGrouping()
	{
		m_frozen = true;
		m_frozenUndoCount = m_undo.Count;
	}

	public void EndGrouping()
	{
		m_frozen = false;
		m_frozenUndoCount = 0;
	}

	public bool HasUndo
	{
		get
		{
			if(m_undo.Count > 0)
			{
				DataChangeSet action = (DataChangeSet)m_undo.Peek();
				if(action.CanUndo())
					return true;
				else
					return false;
			}
			else
				return false;
		}
	}

	public bool HasRedo
	{
		get
		{
			if(m_redo.Count > 0)
			{
				DataChangeSet action = (DataChangeSet)m_redo.Peek();
				if(action.CanRedo())
					return true;
				else
					return false;
			}
			else
				return false;
		}
	}

	public DataChangeSet UndoTopAction
	{
		get
		{
			if(HasUndo == true)
			{
				return m_undo.Peek() as DataChangeSet;
			}
			return null;
		}
	}

	public DataChangeSet PeekRedo
	{
		get
		{
			if(HasRedo == true)
			{
				return m_redo.Peek() as DataChangeSet;
			}
			return null;
		}
	}

	public System.Collections.ICollection UndoStack
	{
		get
		{
			return m_undo;
		}
	}

	public bool IsAtGroupStart
	{
		get
		{
			if(m_frozen == true)
				if(m_undo.Count == m_frozenUndoCount)
					return true;
			return false;
		}
	}

	public delegate bool ActionFilter(DataChangeSet action);
}

/// <summary>
/// Wraps another action and passes all calls on to it.
/// </summary>
public class ActionWrapper : ActionBase
{
	private DataChangeSet m_action;

	public ActionWrapper(DataChangeSet action)
	{
		m_action = action;
		Name = action.GetName();
		Level = action.ActionLevel;
		TagData = action.Tag;
	}

	public ActionWrapper()
	{
		m_action = null;
	}

	public override bool Matches(Type type)
	{
		return base.Matches(type) || (m_action != null && m_action.Matches(type));
	}

	public override DataChangeSet GetAction(Type actionType)
	{
		DataChangeSet result = base.GetAction(actionType);
		if(result == null && m_action != null)
		{
			result = m_action.GetAction(actionType);
		}
		return result;
	}

	public override void Execute()
	{
		if(m_action != null)
		{
			m_action.Execute();
		}
	}

	public override bool CanUndo()
	{
		return m_action == null || m_action.CanUndo();
	}

	public override bool Undo()
	{
		return m_action != null && m_action.Undo();
	}

	public override bool CanRedo()
	{
		return m_action == null || m_action.CanRedo();
	}

	public override bool Redo()
	{
		return m_action != null && m_action.Redo();
	}

	protected virtual DataChangeSet Action
	{
		get
		{
			return m_action;
		}
		set
		{
			m_action = value;
		}
	}
}

/// <summary>
/// Named node with an id and an optional parent node.
/// </summary>
public sealed class ActionNode : IComparable
{
	private string m_strName;
	private long m_id;
	private ActionNode m_context;

	private ActionNode()
	{
	}

	public ActionNode(ActionNode context, string name, long id)
	{
		m_context = context;
		m_strName = name;
		m_id = id;
	}

	public int CompareTo(Object obj)
	{
		ActionNode rhs = obj as ActionNode;
		if((obj == null) || (rhs == null))
			return 1;
		return Name.CompareTo(rhs.Name);
	}

	public bool IsAncestorOf(ActionNode e, ref bool equiv)
	{
		equiv = false;

		if(Equals(e))
		{
			equiv = true;
			return true;
		}

		return m_context != null && m_context.HasAncestor(e);
	}

	public bool HasAncestor(ActionNode e)
	{
		if(Equals(e))
		{
			return true;
		}

		return m_context != null && m_context.HasAncestor(e);
	}

	public override string ToString()
	{
		return Name;
	}

	public void ReplaceText(Regex regex, string value)
	{
		if(!StringHelper.IsBlank(m_strName) && regex.IsMatch(m_strName))
			m_strName = regex.Replace(m_strName, value);
	}

	public string Name
	{
		get
		{
			return m_strName;
		}
		set
		{
			m_strName = value;
		}
	}

	public string Title
	{
		get
		{
			return Name;
		}
	}

	public long Level
	{
		get
		{
			return m_id;
		}
	}

	public ActionNode Parent
	{
		get
		{
			return m_context;
		}
		set
		{
			m_context = value;
		}
	}
}

/// <summary>
/// Event data passed when a command event is routed.
/// </summary>
public class CommandEvent
{
	private CommandDefinition m_mdlObjectRef;
	private Dalriza.Command.CommandEventCode m_commandEvent;
	private System.Windows.Forms.KeyEventArgs m_kea;
	private System.Windows.Forms.KeyPressEventArgs m_kpea;

	private string m_message;
	private object m_messageParam;

	private object m_messageContext;
	private bool m_listed = false;
	private bool m_isSet = false;

	public CommandEvent(CommandDefinition mdlObjectRef, Dalriza.Command.CommandEventCode commandEvent)
	{
		m_mdlObjectRef = mdlObjectRef;
		m_commandEvent = commandEvent;
	}

	public CommandEvent(CommandDefinition mdlObjectRef, Dalriza.Command.CommandEventCode commandEvent, System.Windows.Forms.KeyEventArgs kea)
	{
		m_mdlObjectRef = mdlObjectRef;
		m_commandEvent = commandEvent;
		m_kea = kea;
	}

	public CommandEvent(CommandDefinition mdlObjectRef, Dalriza.Command.CommandEventCode commandEvent, System.Windows.Forms.KeyPressEventArgs kpea)
	{
		m_mdlObjectRef = mdlObjectRef;
		m_commandEvent = commandEvent;
		m_kpea = kpea;
	}

	public CommandEvent(CommandDefinition mdlObjectRef, Dalriza.Command.CommandEventCode commandEvent, string message, object messageParam)
	{
		m_mdlObjectRef = mdlObjectRef;
		m_commandEvent = commandEvent;
		m_message = message;
		m_messageParam = messageParam;
	}

	public bool TryGetToolArgs(out string message, out object messageParam)
	{
		if(m_messageContext is Infragistics.Win.UltraWinToolbars.ToolBase)
		{
			CommandRouter router = CommandRouter.Instance;
			if(router != null)
			{
				router.GetToolValue((Infragistics.Win.UltraWinToolbars.ToolBase)m_messageContext, 
					out message, 
					out messageParam);
				return true;
			}
		}

		message = null;
		messageParam = null;
		return false;
	}

	#region properties accessors

	public CommandDefinition Command
	{
		get
		{
			return m_mdlObjectRef;
		}
		set
		{
			m_mdlObjectRef = value;
		}
	}

	public Dalriza.Command.CommandEventCode EventCode
	{
		get
		{
			return m_commandEvent;
		}
		set
		{
			m_commandEvent = value;
		}
	}

	public System.Windows.Forms.KeyEventArgs KeyArgs
	{
		get
		{
			return m_kea;
		}
		set
		{
			m_kea = value;
		}
	}

	public System.Windows.Forms.KeyPressEventArgs KeyPressArgs
	{
		get
		{
			return m_kpea;
		}
		set
		{
			m_kpea = value;
		}
	}

	public string ArgText
	{
		get
		{
			return m_message;
		}
		set
		{
			m_message = value;
		}
	}

	public object ArgValue
	{
		get
		{
			return m_messageParam;
		}
		set
		{
			m_messageParam = value;
		}
	}

	public object Target
	{
		get
		{
			return m_messageContext;
		}
		set
		{
			m_messageContext = value;
		}
	}

	public bool Handled
	{
		get
		{
			return m_listed;
		}
		set
		{
			m_listed = value;
		}
	}

	public bool Consumed
	{
		get
		{
			return m_isSet;
		}
		set
		{
			m_isSet = value;
		}
	}

	#endregion
}

/// <summary>
/// Method attribute holding an order value.
/// </summary>
[AttributeUsage(AttributeTargets.Method,AllowMultiple=true,Inherited=false)]
public sealed class OrderAttribute : Attribute
{
	private long m_conditionID = 0;

	public OrderAttribute(long cond)
	{
		m_conditionID = cond;
	}

	public long Order
	{
		get
		{
			return m_conditionID;
		}
	}
}

/// <summary>
/// Method attribute holding a value and a flag.
/// </summary>
[AttributeUsage(AttributeTargets.Method,AllowMultiple=true,Inherited=false)]
public sealed class ValueFlagAttribute : Attribute
{
	private long m_eventID = 0;
	private bool m_isKeyedNull = false;

	public ValueFlagAttribute(long id)
	{
		m_eventID = id;
	}

	public ValueFlagAttribute(long id, bool forKeyedNull)
	{
		m_eventID = id;
		m_isKeyedNull = forKeyedNull;
	}

	public long Id
	{
		get
		{
			return m_eventID;
		}
	}

	public bool Flag
	{
		get
		{
			return m_isKeyedNull;
		}
	}
}

/// <summary>
/// Method attribute holding two values and a flag.
/// </summary>
[AttributeUsage(AttributeTargets.Method,AllowMultiple=true,Inherited=false)]
public sealed class RangeAttribute : Attribute
{
	private long m_OptionID = 0;
	private long m_CommandID = 0;
	private bool m_tabular = false;

	public RangeAttribute(long optionID, long commandID)
	{
		m_OptionID = optionID;
		m_CommandID = commandID;
	}

	public RangeAttribute(long optionID, long commandID, bool tabular)
	{
		m_OptionID = optionID;
		m_CommandID = commandID;
		m_tabular = tabular;
	}

	public long OptionID
	{
		get
		{
			return m_OptionID;
		}
	}

	public long Maximum
	{
		get
		{
			return m_CommandID;
		}
	}

	public bool Inclusive
	{
		get
		{
			return m_tabular;
		}
	}
}

/// <summary>
/// Represents a single keyboard shortcut.  Instances of this class are
/// members of the CommandDefinition class.
/// </summary>
[PersistentType("{234394A8-3B5C-4113-B920-6EC4EBB35F83}", 0, StoreStructureLayout.Fixed)]
public sealed class ShortcutKey : IObjectDataPersister, IObjectDataBinder
{													
	[Field("ContextId", 0)]
	private long m_contextId;
	[Field("ShortcutKeys1", 0)]
	private System.Windows.Forms.Keys m_shortcutKey1 = System.Windows.Forms.Keys.None;
	[Field("ShortcutKeys2", 0)]
	private System.Windows.Forms.Keys m_shortcutKey2 = System.Windows.Forms.Keys.None;
	private ActionNode m_context = null;
	[Field("ShortcutString", 0)]
	private string m_shortcutString = null;

	private ShortcutKey()
	{
	}

	// Create a single key shortcut.
	public ShortcutKey(System.Windows.Forms.Keys key)
	{
		m_shortcutKey1 = key;
		m_shortcutKey2 = System.Windows.Forms.Keys.None;
	}
	// create a shortcut of 2 keys
	public ShortcutKey(System.Windows.Forms.Keys key, System.Windows.Forms.Keys key2)
	{
		m_shortcutKey1 = key;
		m_shortcutKey2 = key2;
	}

	// create a shortcut of 2 keys and associated with a context
	public ShortcutKey(System.Windows.Forms.Keys key, System.Windows.Forms.Keys key2, ActionNode context)
	{
		m_shortcutKey1 = key;
		m_shortcutKey2 = key2;
		m_context = context;
	}

	public ShortcutKey Clone()
	{
		return new ShortcutKey(m_shortcutKey1, m_shortcutKey2, m_context);
	}

	// this is for checking if the shortcut is matched
	public bool MatchesWithScope(int key, System.Windows.Forms.Keys key2, ActionNode theContext, out bool equiv)
	{
		equiv = false;
		System.Windows.Forms.Keys number = (System.Windows.Forms.Keys)((System.Int32)key | (System.Int32)key2);
	
		if(number == m_shortcutKey1)
		{
			bool isNullContext = theContext == null;
			bool isNullDocContext = m_context == null;

			if(isNullContext && isNullDocContext)
			{
				return true;
			}

			// Context instance must agree for the event to be the same.
			if(!isNullContext && !isNullDocContext)
			{
				return theContext.IsAncestorOf(m_context, ref equiv);
			}
		}

		return false;
	}

	// Checks if the second key of the shortcut is equal.
	public bool MatchesSecondary(int key, System.Windows.Forms.Keys key2)
	{
		System.Windows.Forms.Keys number = (System.Windows.Forms.Keys)(key | (int)key2);
		return (number == m_shortcutKey2);
	}

	// Checks if the key shortcut is equal.
	public bool IsSameAs(ShortcutKey shortcut)
	{
		if((m_shortcutKey1 == shortcut.m_shortcutKey1) && (m_shortcutKey2 == shortcut.m_shortcutKey2))
		{

			bool isNullContext = shortcut.m_context == null;
			bool isNullDocContext = m_context == null;

			if(isNullContext && isNullDocContext)
			{
				return true;
			}

			// Context instance must agree for the event to be the same.
			if(!isNullContext && !isNullDocContext)
			{
				return m_context.Equals(shortcut.m_context);
			}
		}
		return false;
	}

	public bool MatchesScope(ActionNode theContext)
	{
		bool isNullContext = theContext == null;
		bool isNullDocContext = m_context == null;

		if(isNullContext && isNullDocContext)
		{
			return true;
		}

		// Context instance must agree for the event to be the same.
		if(!isNullContext && !isNullDocContext)
		{
			return theContext.HasAncestor(m_context);
		}

		return false;
	}

	public bool HasSameKeys(ShortcutKey shortcut)
	{
		return KeyShortcut == shortcut.KeyShortcut && (!HasSecondary || !shortcut.HasSecondary || KeyShortcutTwo == shortcut.KeyShortcutTwo);
	}

	#region IObjectDataPersister Members

	bool IObjectDataPersister.PreSaveObjectData(StoredObject data)
	{
		data.AddFieldData("ShortcutKeys1", 0, m_shortcutKey1);
		data.AddFieldData("ShortcutKeys2", 0, m_shortcutKey2);
		data.AddFieldData("ShortcutString", 0, m_shortcutString);

		return false;
	}

	void IObjectDataPersister.PostSaveObjectData(StoredObject data)
	{
		m_contextId = m_context != null ? m_context.Level : -1;

		data.AddFieldData("ContextId", 0, m_contextId);
	}

	#endregion

	#region IObjectDataBinder Members

	bool IObjectDataBinder.PerformAutomaticBinding(StructureDescriptorId bindings, string fieldName, int fieldVersion)
	{
		return false;
	}

	void IObjectDataBinder.SetObjectData(StructureDescriptorId bindings, string fieldName, int fieldVersion, object objectData, bool isNull)
	{
		switch(fieldName)
		{
			case "ContextId":
				m_contextId = (long)objectData;
				CommandRouter ui = CommandRouter.Instance;
				ActionNode context = ui.GetContext(m_contextId);
				m_context = context;
				break;

			case "ShortcutKeys1":
				m_shortcutKey1 = (Keys)objectData;
				break;

			case "ShortcutKeys2":
				m_shortcutKey2 = (Keys)objectData;
				break;

			case "ShortcutString":
				m_shortcutString = (string)objectData;
				break;
		}
	}

	#endregion

	#region properties accessors

	public int KeyShortcutOne
	{
		get
		{
			return (int)m_shortcutKey1 & 0x0000FFFF;
		}
	}

	public Keys KeyShortcut
	{
		get
		{
			return m_shortcutKey1;
		}
	}

	public Keys KeyShortcutTwo
	{
		get
		{
			return m_shortcutKey2;
		}
	}

	public ActionNode Context
	{
		get
		{
			return m_context;
		}
		set
		{
			m_context = value;
		}
	}

	// Returns the shortcut in a presentable string format for display purposes.
	public string Text
	{
		get
		{
			string shortCutString;

			if(m_shortcutString == null)
			{
				shortCutString = StringHelper.GetKeyDisplayString(m_shortcutKey1);

				if(HasSecondary)
				{
					shortCutString = string.Concat(shortCutString, " + ", StringHelper.GetKeyDisplayString(m_shortcutKey2));
				}

				m_shortcutString = shortCutString;
			}

			return m_shortcutString;
		}
		set
		{
			m_shortcutString = value;
		}
	}

	// returns the shortcut string with the context name for better tooltips.
	public string DisplayText
	{
		get
		{
			string shortcutString = Text;

			if(Context != null)
			{
				string description = Context.Title;
					
				return string.Format("{0}: {1}", shortcutString, description);
			}

			return shortcutString;
		}
	}

	public bool HasSecondary
	{
		get
		{
			return (int)m_shortcutKey2 != 0;
		}
	}

	#endregion
}

/// <summary>
/// Defines a command with its texts, its KeyShortcuts and the contexts it applies to.
/// </summary>
public sealed class CommandDefinition
{
	private string m_moduleName = null;
	private long m_moduleID = -1;
	private String m_strFileName = null;
	private string m_Description = null;
	private bool m_requireFileExists = true;
	private System.Collections.ArrayList m_keyShortcuts = new System.Collections.ArrayList();

	// key shortcuts can have a context associated with, so here is the context list.
	private System.Collections.ArrayList m_contexts = new System.Collections.ArrayList();

	private string m_category = null;

	public CommandDefinition(string moduleName, long ModuleID)
	{
		m_moduleName = moduleName;
		m_moduleID = ModuleID;
	}

	public CommandDefinition(string moduleName, long ModuleID, string fileName)
	{
		m_moduleName = moduleName;
		m_moduleID = ModuleID;
		m_strFileName = fileName;
		m_Description = fileName;
	}

	public CommandDefinition(string moduleName, long ModuleID, string fileName, string description)
	{
		m_moduleName = moduleName;
		m_moduleID = ModuleID;
		m_strFileName = fileName;
		m_Description = description;
	}

	public void AddShortcut(ShortcutKey ks)
	{
		if(ks != null)
			m_keyShortcuts.Add(ks);
	}

	public void ClearShortcuts()
	{
		m_keyShortcuts.Clear();
	}

	public void AddScope(ActionNode context)
	{
		if(!m_contexts.Contains(context))
			m_contexts.Add(context);
	}

	public void RemoveScope(ActionNode context)
	{
		m_contexts.Remove(context);
	}

	// Builds the description followed by the shortcuts that apply in the given context.
	public string BuildShortcutText(ActionNode context)
	{
		if(m_keyShortcuts.Count == 0)
			return Description;

		System.Text.StringBuilder descriptionBuilder = new System.Text.StringBuilder();

		descriptionBuilder.Append(Description);

		bool firstContext = true;

		ArrayList matches = new ArrayList();
		// add to the keylist only if the context matches
		foreach(ShortcutKey ks in m_keyShortcuts)
		{
			if(ks.MatchesScope(context))
			{
				foreach(ShortcutKey match in matches)
				{
					match.HasSameKeys(ks);
				}

				matches.Add(ks);

				if(!firstContext)
				{
					descriptionBuilder.Append(Utilities.Separator);
				}
				firstContext = false;
				descriptionBuilder.Append(" + ");
				descriptionBuilder.Append(ks.Text);
				descriptionBuilder.Append(" " + Utilities.EndToken);
			}
		}

		return descriptionBuilder.ToString();
	}

	public ShortcutKey FindShortcut(ActionNode context)
	{
		if(m_keyShortcuts.Count > 0)
		{
			foreach(ShortcutKey match in m_keyShortcuts)
			{
				if(match.MatchesScope(context))
				{
					return match;
				}
			}
		}
		return null;
	}

	public override string ToString()
	{
		return m_moduleName;
	}

	// Apply a regex replace to all strings in this instance.
	public void ReplaceText(Regex regex, string value)
	{
		if(!StringHelper.IsBlank(m_moduleName) && regex.IsMatch(m_moduleName))
			m_moduleName = regex.Replace(m_moduleName, value);

		if(!StringHelper.IsBlank(m_strFileName) && regex.IsMatch(m_strFileName))
			m_strFileName = regex.Replace(m_strFileName, value);

		if(!StringHelper.IsBlank(m_Description) && regex.IsMatch(m_Description))
			m_Description = regex.Replace(m_Description, value);
	}

	#region properties accessors

	public long CommandId
	{
		get
		{
			return m_moduleID;
		}
	}

	public string ModuleName
	{
		get
		{
			return m_moduleName;
		}
		set
		{
			m_moduleName = value;
		}
	}

	public string DisplayName
	{
		get
		{
			return ModuleName;
		}
	}

	public String Caption
	{
		get
		{
			return m_strFileName;
		}
		set
		{
			m_strFileName = value;
		}
	}

	public string Description
	{
		get
		{
			return m_Description;
		}
		set
		{
			m_Description = value;
		}
	}

	public bool Visible
	{
		set
		{
			m_requireFileExists = value;
		}
		get
		{
			return m_requireFileExists;
		}
	}

	public bool HasKeyShortcuts
	{
		get
		{
			return (m_keyShortcuts.Count > 0);
		}
	}

	public System.Collections.ArrayList KeyShortcuts
	{
		get
		{
			return m_keyShortcuts;
		}
	}

	public bool HasContexts
	{
		get
		{
			return (m_contexts.Count > 0);
		}
	}

	public System.Collections.ArrayList Contexts
	{
		get
		{
			return System.Collections.ArrayList.ReadOnly(m_contexts);
		}
	}

	public string Category
	{
		get
		{
			return m_category;
		}
		set
		{
			m_category = value;
		}
	}

	#endregion
}

/// <summary>
/// Holds the enabled, checked and text state of a command's UI element.
/// </summary>
public class ToolState : ICheckableControl
{
	/// <summary>
	/// This enabled state of the command-map component.
	/// </summary>
	private bool m_enabled = true;

	/// <summary>
	/// This checked state of the command-map component.
	/// </summary>
	private bool m_check = false;

	private string m_text = string.Empty;

	public ToolState()
	{
	}

	virtual public void ApplyChanges()
	{
	}

	virtual public bool Enabled
	{
		get
		{
			return m_enabled;
		}
		set
		{
			m_enabled = value;
		}
	}

	virtual public bool Checked
	{
		get
		{
			return m_check;
		}
		set
		{
			m_check = value;
		}
	}

	virtual public string Text
	{
		get
		{
			return m_text;
		}
		set
		{
			m_text = value;
		}
	}

	virtual public void SelectIndex(int index)
	{
	}

	virtual public bool SelectValue(object obj)
	{
		return false;
	}

	virtual public void SetValue(object obj)
	{
	}

	virtual public bool IsEnabled
	{
		get
		{
			return m_enabled;
		}
	}
}

/// <summary>
/// Ultra UI Command map component.
/// </summary>
public class ToolBinding : ToolState
{
	private Infragistics.Win.UltraWinToolbars.ToolBase m_ultraTool = null;

	public ToolBinding(Infragistics.Win.UltraWinToolbars.ToolBase ultraTool)
	{
		m_ultraTool = ultraTool;

		Enabled = Tool.EnabledResolved;

		Infragistics.Win.UltraWinToolbars.StateButtonTool menuStateButtonTool = 
			Tool.UnderlyingTool as Infragistics.Win.UltraWinToolbars.StateButtonTool;

		if(menuStateButtonTool != null)
		{
			Checked = menuStateButtonTool.Checked;
		}
		Text = Tool.CaptionResolved;
	}

	public override void ApplyChanges()
	{
		if(Tool.SharedProps.Enabled != Enabled)
		{
			Tool.SharedProps.Enabled = Enabled;
		}

		if(Tool.UnderlyingTool != null && Tool.UnderlyingTool.SharedProps.Enabled != Enabled)
		{
			Tool.UnderlyingTool.SharedProps.Enabled = Enabled;
		}

		Infragistics.Win.UltraWinToolbars.StateButtonTool menuStateButtonTool = 
			Tool.UnderlyingTool as Infragistics.Win.UltraWinToolbars.StateButtonTool;

		if(menuStateButtonTool != null)
		{
			if(menuStateButtonTool.Checked != Checked)
				menuStateButtonTool.Checked = Checked;
		}
		
		if(Text != Tool.CaptionResolved)
		{
			Tool.SharedProps.Caption = Text;
			if(Tool.UnderlyingTool != null && Tool.UnderlyingTool.CaptionResolved != Text)
			{
				Tool.UnderlyingTool.SharedProps.Caption = Text;
			}
		}
	}

	#region properties accessors

	public Infragistics.Win.UltraWinToolbars.ToolBase Tool
	{
		get
		{
			return m_ultraTool;
		}
	}

	#endregion
}

/// <summary>
/// Ultra UI Command map component for text entry.
/// </summary>
public class TextToolBinding : ToolBinding
{
	private string m_oldValue;

	public TextToolBinding(Infragistics.Win.UltraWinToolbars.ToolBase ultraTool) : base(ultraTool)
	{
	}

	public override void ApplyChanges()
	{
		base.ApplyChanges();
		if(Tool is Infragistics.Win.UltraWinToolbars.TextBoxTool)
		{
			if(m_oldValue != null && !m_oldValue.Equals(((Infragistics.Win.UltraWinToolbars.TextBoxTool)Tool).Text))
			{
				((Infragistics.Win.UltraWinToolbars.TextBoxTool)Tool).Text = m_oldValue;
			}
		}
	}

	public override void SetValue(object obj)
	{
		base.SetValue(obj);
		m_oldValue = obj as string;
	}

	#region properties accessors

	public string PendingText
	{
		set
		{
			m_oldValue = value;
		}
		get
		{
			return m_oldValue;
		}
	}

	#endregion
}

/// <summary>
/// Ultra UI Command map component for combo entry.
/// </summary>
public class ComboToolBinding : TextToolBinding
{
	private int m_itemIndex = -1;

	public ComboToolBinding(Infragistics.Win.UltraWinToolbars.ToolBase ultraTool) : base(ultraTool)
	{
	}

	public override void ApplyChanges()
	{
		base.ApplyChanges();
		Infragistics.Win.UltraWinToolbars.ComboBoxTool combo = Combo;
		if(combo != null)
		{
			if(m_itemIndex >= 0 && m_itemIndex < combo.ValueList.ValueListItems.Count)
			{
				if(combo.SelectedIndex != m_itemIndex)
				{
					combo.SelectedIndex = m_itemIndex;
				}
			}
			else if(combo.DropDownStyle == Infragistics.Win.DropDownStyle.Default && PendingText != null)
			{
				if(!PendingText.Equals(combo.Value))
				{
					((Infragistics.Win.UltraWinToolbars.TextBoxTool)combo).Text = PendingText;
					combo.Value = PendingText;
				}
			}
		}
	}

	public override void SelectIndex(int index)
	{
		base.SelectIndex(index);
		m_itemIndex = index;
	}

	public override bool SelectValue(object obj)
	{
		base.SelectValue(obj);
		Infragistics.Win.UltraWinToolbars.ComboBoxTool combo = Combo;
		bool selected = false;
		if(combo != null)
		{
			int cnt = 0;
			foreach(Infragistics.Win.ValueListItem item in combo.ValueList.ValueListItems)
			{
				if(item.DataValue != null && item.DataValue.Equals(obj))
				{
					m_itemIndex = cnt;
					selected = true;
					break;
				}
				++cnt;
			}
		}
		return selected;
	}

	#region properties accessors

	public int PendingIndex
	{
		set
		{
			m_itemIndex = value;
		}
		get
		{
			return m_itemIndex;
		}
	}

	public Infragistics.Win.UltraWinToolbars.ComboBoxTool Combo
	{
		get
		{
			return Tool as Infragistics.Win.UltraWinToolbars.ComboBoxTool;
		}
	}

	#endregion
}

/// <summary>
/// Ultra UI Command map component for color entry.
/// </summary>
public class ColorToolBinding : ToolBinding
{
	private System.Drawing.Color m_color = System.Drawing.Color.Empty;

	public ColorToolBinding(Infragistics.Win.UltraWinToolbars.ToolBase ultraTool) : base(ultraTool)
	{
	}

	public override void ApplyChanges()
	{
		base.ApplyChanges();
		if(Tool is Infragistics.Win.UltraWinToolbars.PopupColorPickerTool)
		{
			if(m_color != System.Drawing.Color.Empty)
			{
				Infragistics.Win.UltraWinToolbars.PopupColorPickerTool colorPicker = 
					(Infragistics.Win.UltraWinToolbars.PopupColorPickerTool)Tool;
				if(!m_color.Equals(colorPicker.SelectedColor))
				{
					colorPicker.SelectedColor = m_color;
				}
			}
		}
	}

	public override void SetValue(object obj)
	{
		base.SetValue(obj);
		if(obj is System.Drawing.Color)
		{
			m_color = (System.Drawing.Color)obj;
		}
	}

	#region properties accessors

	public System.Drawing.Color PendingColor
	{
		set
		{
			m_color = value;
		}
		get
		{
			return m_color;
		}
	}

	#endregion
}

/// <summary>
/// Ultra UI Command map for sub-menu components.
/// </summary>
public class PopupMenuBinding : ToolState
{
	private Infragistics.Win.UltraWinToolbars.PopupMenuTool m_parentMenu;
	private ToolBinding m_subUltraMenu;

	public PopupMenuBinding(Infragistics.Win.UltraWinToolbars.PopupMenuTool parentMenu, ToolBinding subMenu)
	{
		m_parentMenu = parentMenu;
		m_subUltraMenu = subMenu;
	}

	#region properties accessors

	public Infragistics.Win.UltraWinToolbars.PopupMenuTool PopupMenu
	{
		get
		{
			return m_parentMenu;
		}
	}

	public Infragistics.Win.UltraWinToolbars.ToolBase UltraTool
	{
		get
		{
			return m_subUltraMenu.Tool;
		}
	}

	#endregion

	// overrides
	#region override methods

	public override void ApplyChanges()
	{
		m_subUltraMenu.ApplyChanges();
	}

	public override bool Enabled
	{
		get
		{
			return m_subUltraMenu.Enabled;
		}
		set
		{
			m_subUltraMenu.Enabled = value;
		}
	}

	public override bool Checked
	{
		get
		{
			return m_subUltraMenu.Checked;
		}
		set
		{
			m_subUltraMenu.Checked = value;
		}
	}

	public override string Text
	{
		get
		{
			return m_subUltraMenu.Text;
		}
		set
		{
			m_subUltraMenu.Text = value;
		}
	}

	public override bool IsEnabled
	{
		get
		{
			return m_subUltraMenu.IsEnabled;
		}
	}

	#endregion
}
