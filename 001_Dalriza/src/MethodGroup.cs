using System.Reflection;
using System.Collections;
using Dalriza;

/// <summary>
/// Methods registered for one command id
/// </summary>
public class HandlerMethodList
{
	private ArrayList queryMethods = new StrictArrayList(typeof(MethodInfo));
	private ArrayList queryWithDataMethods = new StrictArrayList(typeof(MethodInfo));
	private ArrayList commandMethods = new StrictArrayList(typeof(MethodInfo));
	private ArrayList notifyMethods = new StrictArrayList(typeof(MethodInfo));

	public HandlerMethodList()
	{
	}

	public void AddQueryMethod(MethodInfo method)
	{
		this.queryMethods.Add(method);
	}
	
	public void AddQueryWithDataMethod(MethodInfo method)
	{
		this.queryWithDataMethods.Add(method);
	}

	public void AddCommandMethod(MethodInfo method)
	{
		this.commandMethods.Add(method);
	}

	public void AddNotifyMethod(MethodInfo method)
	{
		this.notifyMethods.Add(method);
	}

	/// <summary>
	/// Invokes the command methods; a method that does not return a bool counts as handled
	/// </summary>
	public bool Query(object sender, MethodInvokeHandler invoker, CommandDefinition command, object param)
	{
		bool handled = false;
		foreach(MethodInfo mInfo in queryMethods)
		{
			object result = null;
			if(invoker != null)
			{
				result = invoker(sender, mInfo, new object[] { command });
			}
			else
			{
				result = mInfo.Invoke(sender, new object[] { command });
			}
			handled = handled || (result is bool ? (bool)result : true);
		}
		foreach(MethodInfo mInfo in queryWithDataMethods)
		{
			object result = null;
			if(invoker != null)
			{
				result = invoker(sender, mInfo, new object[] { command, param });
			}
			else
			{
				result = mInfo.Invoke(sender, new object[] { command, param });
			}
			handled = handled || (result is bool ? (bool)result : true);
		}
		return handled;
	}

	/// <summary>
	/// Routine intended to handle update UI calls
	/// </summary>
	public bool Execute(object sender, MethodInvokeHandler invoker, CommandDefinition command, object param)
	{
		CommandContext impl = new CommandContext(command, param);
		foreach(MethodInfo mInfo in commandMethods)
		{
			if(invoker != null)
			{
				invoker(sender, mInfo, new object[] { impl });
			}
			else
			{
				mInfo.Invoke(sender, new object[] { impl });
			}
		}
		return impl.Handled;
	}

	public bool Notify(object sender, MethodInvokeHandler invoker, CommandDefinition command, object param)
	{
		CommandEvent payload = param as CommandEvent;
		foreach(MethodInfo mInfo in notifyMethods)
		{
			if(invoker != null)
			{
				invoker(sender, mInfo, new object[] { payload });
			}
			else
			{
				mInfo.Invoke(sender, new object[] { payload });
			}
		}
		return payload.Handled;
	}
}

/// <summary>
/// used to allow updateUI to return results
/// </summary>
public class CommandContext
{
	CommandDefinition m_command = null;
	object m_param = null;
	bool m_handled = false;
	#region ctor
	public CommandContext(CommandDefinition p_command, object p_param)
	{
		m_command = p_command;
		m_param = p_param;
	}
	#endregion

	#region public members
	public CommandDefinition Command
	{
		get { return m_command; }
	}
	public object Parameter
	{
		get { return m_param; }
	}
	/// <summary>
	/// returns the parameter if it is a checkable control
	/// </summary>
	public ICheckableControl CheckableControl
	{
		get { return m_param as ICheckableControl; }
	}
	public bool Handled
	{
		get { return m_handled; }
		set { m_handled = value; }
	}
	#endregion
}
